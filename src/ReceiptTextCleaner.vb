''' <summary>
''' Walks a list of named fields and matches each one against receipt field names such as
''' ReceiptNumber and Grantee, then returns a new CleanedUpReceipt.
''' </summary>
Public Class ReceiptTextCleaner

    Public Shared Function Clean(ByVal dirtyFields As List(Of DirtyFieldData)) As CleanedUpReceipt
        Dim cleanedUpReceipt As New CleanedUpReceipt
        For Each fdata In dirtyFields
            Select Case fdata.FieldName
                Case "ReceiptNumber"
                Case "DocNumber"
                Case "ReceiptDate"
                Case "ReceiptTime"
                Case "FileNo"
                Case "Instrument"
                Case "Creator"
                Case "CustomerName"
                Case "ReturnName"
                Case "Grantor"
                Case "Grantee"

            End Select
        Next

        ' The result is created before the loop, so an empty list still returns a new
        ' CleanedUpReceipt.
        Return cleanedUpReceipt

    End Function
End Class
