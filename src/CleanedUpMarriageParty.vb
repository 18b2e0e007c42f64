''' <summary>
''' Holds one applicant's details for a marriage license. PartyType and MarriageCount are integers,
''' DOB and DateEnded are nullable dates, and HasFelonyConviction is a Boolean. Everything else is a
''' string, including the alternate and previous first, middle and last names.
''' </summary>
Public Class CleanedUpMarriageParty
    Public Property PartyType As Integer
    Public Property BirthName As String
    Public Property SSN As String
    Public Property Street As String
    Public Property City As String
    Public Property State As String
    Public Property POB As String
    Public Property DOB As Date?
    Public Property DateEnded As Date?
    Public Property BirthPlace As String
    Public Property PreviousMarriageLocation As String
    Public Property PreviousEndReason As String
    Public Property County As String
    Public Property Race As String
    Public Property MarriageCount As Integer
    Public Property AltFirstName As String
    Public Property AltMiddleName As String
    Public Property AltLastName As String
    Public Property PrevFirstName As String
    Public Property PrevMiddleName As String
    Public Property PrevLastName As String
    Public Property HasFelonyConviction As Boolean
End Class
