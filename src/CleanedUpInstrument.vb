''' <summary>
''' Returned by InstrumentTextCleaner.Clean; both strings become the stored instrument's Name and
''' Code.
''' </summary>
Public Class CleanedUpInstrument
    Public Property InstName As String
    Public Property InstCode As String
End Class
