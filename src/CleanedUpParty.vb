''' <summary>
''' Holds one party name for a document number, with integer type and sort order.
''' </summary>
Public Class CleanedUpParty
    Public Property DocNumber As String
    Public Property PartyName As String
    Public Property PartyType As Integer
    Public Property SortOrder As Integer
End Class
