''' <summary>
''' Turns a list of named raw field values into one CleanedUpDocument, reading each field by its
''' name in a single pass and copying, checking or splitting its value into the matching property.
''' Names that match no case are skipped, and a repeated name overwrites what an earlier one set.
''' The document number is kept in a local as soon as it arrives and prefixes every log entry, so
''' fields checked before a DocNumber field are logged with no prefix. Rejected dates and amounts
''' are written to frmMain.WriteLogEntry and the pass goes on.
''' </summary>
Public Class DocumentTextCleaner
    Public Shared Function Clean(ByVal dirtyFields As List(Of DirtyFieldData)) As CleanedUpDocument
        Dim cleanedDocument As New CleanedUpDocument
        'document identifier
        Dim docNumber As String
        For Each dirtyField As DirtyFieldData In dirtyFields
            Select Case dirtyField.FieldName
                Case "DocNumber"
                    docNumber = dirtyField.SingleValue
                    cleanedDocument.DocNumber = docNumber
                Case "InstrumentCode"
                    Dim instCode As String
                    instCode = dirtyField.SingleValue
                    ' Concatenating with String.Empty turns a Nothing value into an empty string,
                    ' so this case never leaves Instrument as Nothing.
                    cleanedDocument.Instrument = instCode & String.Empty
                Case "InstrumentName"
                    Dim instName As String
                    instName = dirtyField.SingleValue
                    cleanedDocument.InstrumentName = instName


                Case "DocumentDate"
                    If dirtyField.SingleValue IsNot Nothing Then
                        Dim docDate As String = dirtyField.SingleValue
                        ' A missing value skips this check and leaves DocDate as it was. AndAlso
                        ' means Year runs only on text IsDate accepts, so 3/15/1750 parses but
                        ' fails the year test, is logged, and DocDate becomes Nothing.
                        If IsDate(docDate) AndAlso Year(docDate) > 1800 Then
                            cleanedDocument.DocDate = dirtyField.SingleValue
                        Else
                            frmMain.WriteLogEntry(docNumber & "> Invalid document date " & docDate)
                            cleanedDocument.DocDate = Nothing
                        End If
                    End If
                Case "RecordDate"
                    ' Unlike DocumentDate, a missing value is not skipped: the concatenation makes
                    ' it an empty string, IsDate rejects it, and the record date falls back to
                    ' 1/1/1900 with a log entry.
                    Dim recDate As String = dirtyField.SingleValue & String.Empty
                    If IsDate(recDate) AndAlso Year(recDate) > 1800 Then
                        cleanedDocument.RecordDateTime = dirtyField.SingleValue
                    Else
                        frmMain.WriteLogEntry(docNumber & "> Invalid record date " & recDate & ". Defaulting to 1/1/1900.")
                        cleanedDocument.RecordDateTime = DateValue("1/1/1900")
                    End If


                Case "ReceivedFrom"
                    Dim rec As String
                    rec = dirtyField.SingleValue
                    cleanedDocument.ReceivedFrom = rec
                Case "ReturnTo"
                    Dim returnto As String
                    returnto = dirtyField.SingleValue
                    cleanedDocument.ReturnTo = returnto

                Case "ReturnAdd1"
                    Dim returnAdd1 As String
                    returnAdd1 = dirtyField.SingleValue
                    cleanedDocument.ReturnAdd1 = returnAdd1
                Case "ReturnAdd2"
                    Dim returnAdd2 As String
                    returnAdd2 = dirtyField.SingleValue

                    'now check if the string contains both a state zip and city
                    Dim returnState As String = String.Empty
                    Dim returnZip As String = String.Empty
                    Dim returnCity As String = String.Empty
                    Dim lastWord As String = String.Empty
                    Dim returnAdd2Temp As String
                    returnAdd2Temp = returnAdd2
                    ' The slice starts at the last space, so lastWord keeps that space until
                    ' trimmed and its full length is cut from the end. For SPRINGFIELD IL 62704,
                    ' lastWord becomes 62704 and the rest is SPRINGFIELD IL.
                    If returnAdd2Temp.Contains(" ") Then
                        lastWord = returnAdd2Temp.Substring(returnAdd2Temp.LastIndexOf(" "), returnAdd2Temp.Length - returnAdd2Temp.LastIndexOf(" "))
                        returnAdd2Temp = returnAdd2Temp.Substring(0, returnAdd2Temp.Length - lastWord.Length)
                        lastWord = Trim(lastWord)
                        returnAdd2Temp = Trim(returnAdd2Temp)
                        ' Only the last four characters must be numeric, so both 62704 and
                        ' 62704-1234 count as a zip.
                        If IsNumeric(Right(lastWord, 4)) Then
                            returnZip = lastWord
                            lastWord = String.Empty
                        End If
                    End If
                    If Not String.IsNullOrEmpty(returnZip) Then
                        ' With a zip found, the next word back becomes the state, with periods
                        ' removed so N.Y. becomes NY, and all text before it becomes the city,
                        ' which may hold several words, as in SAN JOSE.
                        If returnAdd2Temp.Contains(" ") Then
                            lastWord = returnAdd2Temp.Substring(returnAdd2Temp.LastIndexOf(" "), returnAdd2Temp.Length - returnAdd2Temp.LastIndexOf(" "))
                            returnAdd2Temp = returnAdd2Temp.Substring(0, returnAdd2Temp.Length - lastWord.Length)
                            lastWord = Trim(Replace(lastWord, ".", ""))
                            returnAdd2Temp = Trim(returnAdd2Temp)
                            returnState = lastWord
                            lastWord = String.Empty
                            returnCity = returnAdd2Temp
                            returnAdd2Temp = String.Empty
                        End If

                    End If


                    ' The split is used only when all three parts were found; otherwise the whole
                    ' line stays in ReturnAdd2. IL 62704 leaves no city once the state is taken,
                    ' so it stays unsplit.
                    If Not String.IsNullOrEmpty(returnCity) AndAlso
                    Not String.IsNullOrEmpty(returnState) AndAlso
                    Not String.IsNullOrEmpty(returnZip) Then
                        cleanedDocument.ReturnCity = returnCity
                        cleanedDocument.ReturnState = returnState
                        cleanedDocument.ReturnZip = returnZip
                        cleanedDocument.ReturnAdd2 = String.Empty
                    Else
                        cleanedDocument.ReturnAdd2 = returnAdd2
                        cleanedDocument.ReturnCity = String.Empty
                        cleanedDocument.ReturnState = String.Empty
                        cleanedDocument.ReturnZip = String.Empty
                    End If

                ' Matching these names makes them set nothing; the return city, state and zip come
                ' only from splitting ReturnAdd2.
                Case "ReturnCity", "ReturnState", "ReturnZip"
                    'deprecated
                Case "Consideration"
                    ' CDec parses with the current culture. Text that is not a number is logged
                    ' and leaves Consideration unset.
                    If IsNumeric(dirtyField.SingleValue) Then
                        cleanedDocument.Consideration = CDec(dirtyField.SingleValue)
                    Else
                        frmMain.WriteLogEntry(docNumber & "> Invalid consideration " & dirtyField.SingleValue)
                    End If
                Case "Notes"
                    cleanedDocument.Notes = dirtyField.SingleValue
                ' Same rules as DocumentDate: a missing value leaves ReturnDate as it was, and a
                ' rejected one is logged and set to Nothing.
                Case "ReturnDate"
                    If dirtyField.SingleValue IsNot Nothing Then
                        Dim returnDate As String = dirtyField.SingleValue
                        If IsDate(returnDate) AndAlso Year(returnDate) > 1800 Then
                            cleanedDocument.ReturnDate = dirtyField.SingleValue
                        Else
                            frmMain.WriteLogEntry(docNumber & "> Invalid document date " & returnDate)
                            cleanedDocument.ReturnDate = Nothing
                        End If
                    End If


                Case "UserID"
                    cleanedDocument.UserID = dirtyField.SingleValue
            End Select
        Next
        ' Properties whose field never appeared keep whatever CleanedUpDocument starts with.
        Return cleanedDocument
    End Function

End Class
