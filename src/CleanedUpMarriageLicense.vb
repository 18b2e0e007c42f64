''' <summary>
''' Holds one marriage license's details as plain properties. Its four dates are nullable, so a
''' missing date stays Nothing rather than taking a default. AreApplicantsRelated is the only
''' Boolean, and everything else is a string.
''' </summary>
Public Class CleanedUpMarriageLicense
    Public Property LicenseNumber As String
    Public Property ApplicationDate As Date?
    Public Property MarriageDate As Date?
    Public Property CeremonyType As String
    Public Property HowRelated As String
    Public Property AreApplicantsRelated As Boolean
    Public Property CeremonyCity As String
    Public Property CeremonyState As String
    Public Property IssuedByCounty As String
    Public Property RecordedDate As Date?
    Public Property ReturnedDate As Date?
    Public Property ResidenceStreet As String
    Public Property ResidenceCity As String
    Public Property ResidenceState As String
    Public Property ResidenceZip As String
End Class
