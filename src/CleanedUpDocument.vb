''' <summary>
''' Holds one document's cleaned values, returned by DocumentTextCleaner.Clean and copied by
''' ConvertDocs into a Domain.Document, with RecordDateTime also used as the receipt time.
''' ReturnState must be non-null there, since its Length is read.
''' </summary>
Public Class CleanedUpDocument
    Public Property DocNumber As String
    Public Property Instrument As String
    Public Property InstrumentName As String
    Public Property DocDate As Date?
    Public Property RecordDateTime As Date
    Public Property ReceivedFrom As String
    Public Property ReturnTo As String
    Public Property ReturnAdd1 As String
    Public Property ReturnAdd2 As String
    Public Property ReturnCity As String
    Public Property ReturnState As String
    Public Property ReturnZip As String
    Public Property Consideration As Decimal
    Public Property Notes As String
    Public Property ReturnDate As Date?
    Public Property UserID As Integer
End Class
