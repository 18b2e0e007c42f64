''' <summary>
''' Builds a CleanedUpInstrument from name/value field records in one pass, cutting InstrumentName
''' and InstrumentCode to fixed widths and logging each cut through frmMain.WriteLogEntry with the
''' full original value.
''' </summary>
Public Class InstrumentTextCleaner
    ''' <summary>
    ''' InstrumentName is cut to 50 characters and InstrumentCode to 15. Log lines carry no record
    ''' prefix. Fields with other names are ignored.
    ''' </summary>
    Public Shared Function Clean(ByVal dirtyFields As List(Of DirtyFieldData)) As CleanedUpInstrument
        Dim cleanedInst As New CleanedUpInstrument
        ' A repeated field name overwrites the earlier value, and unset properties keep the new
        ' object's starting values.
        For Each dirtyField As DirtyFieldData In dirtyFields
            Select Case dirtyField.FieldName

                Case "InstrumentName"
                    Dim instName As String
                    instName = dirtyField.SingleValue
                    If instName.Length > 50 Then
                        frmMain.WriteLogEntry("Truncating Instrument name " & instName)
                        instName = instName.Substring(0, 50)
                    End If
                    cleanedInst.InstName = instName
                Case "InstrumentCode"
                    Dim instCode As String
                    instCode = dirtyField.SingleValue
                    ' An 18-character code keeps its first 15 characters; a Nothing SingleValue
                    ' would throw at this Length test.
                    If instCode.Length > 15 Then
                        frmMain.WriteLogEntry("Truncating instrument code " & instCode)
                        instCode = instCode.Substring(0, 15)
                    End If
                    cleanedInst.InstCode = instCode
            End Select


        Next
        Return cleanedInst
    End Function
End Class
