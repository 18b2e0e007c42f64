''' <summary>
''' Holds one legal description keyed by DocNumber, with city, subdivision, block, lot, Twp, Rge,
''' Sec, survey and three custom text fields. Sort is its only non-string member.
''' </summary>
Public Class CleanedUpLegal
    Public Property DocNumber As String
    Public Property CityName As String
    Public Property SubdivisionName As String
    Public Property Block As String
    Public Property Lot As String
    Public Property Twp As String
    Public Property Rge As String
    Public Property Sec As String
    Public Property Notes As String
    Public Property Legal As String
    Public Property Custom1 As String
    Public Property Custom2 As String
    Public Property Custom3 As String
    Public Property Sort As Integer
    Public Property SurveyName As String
End Class
