''' <summary>
''' Plain property bag for one customer: a name, two address lines, city, state, zip, phone, fax,
''' email and an external ID, all strings.
''' </summary>
Public Class CleanedUpCustomer
    Public Property CustName As String
    Public Property Address1 As String
    Public Property Address2 As String
    Public Property City As String
    Public Property State As String
    Public Property Zip As String
    Public Property Phone As String
    Public Property Fax As String
    Public Property Email As String
    Public Property ExternalID As String
End Class
