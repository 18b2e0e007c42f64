''' <summary>
''' Turns a list of named raw field values into one CleanedUpLegal, reading each by name in a single
''' pass and storing it, often cut to a fixed length with a log entry when trimmed. Three locals
''' carry state across fields: the document number for log prefixes, the notes text that a Legal
''' value of PART appends to, and a string that gathers quarter codes in the order their fields
''' arrive. Notes must come before a PART legal, since a later Notes field replaces the notes
''' outright. After the pass, the quarter string becomes the legal when no Legal field left text.
''' </summary>
Public Class LegalTextCleaner
    'legal cleaning
    '      CityName, SubdivisionName, Block, lot, PLSSArea
    'QtrQtrQtr, QtrQtr, Qtr, twp, rge, Sec
    'look for legals with PT or Part in legal desc 
    'Add part of the legal in notes
    Public Shared Function Clean(ByVal dirtyFields As List(Of DirtyFieldData)) As CleanedUpLegal
        Dim cleanedLegal As New CleanedUpLegal
        Dim legalNotes As String = String.Empty
        Dim docNumber As String = String.Empty
        Dim qtrq As String = String.Empty
        For Each dirtyField As DirtyFieldData In dirtyFields
            Dim newLegal As String
            Select Case dirtyField.FieldName
                Case "DocNumber"
                    docNumber = dirtyField.SingleValue
                    cleanedLegal.DocNumber = docNumber

                Case "City"
                    Dim city As String
                    city = dirtyField.SingleValue
                    cleanedLegal.CityName = city
                Case "Subdivision"
                    Dim subd As String
                    subd = dirtyField.SingleValue
                    cleanedLegal.SubdivisionName = subd
                Case "Block"
                    Dim block As String
                    block = dirtyField.SingleValue & String.Empty

                    ' Block is cut to its first three characters and Lot below to ten; the
                    ' concatenation with String.Empty keeps a missing value from failing the
                    ' length check.
                    If block.Length > 3 Then
                        frmMain.WriteLogEntry(docNumber & "> truncating Block " & block)
                        block = block.Substring(0, 3)
                    End If
                    cleanedLegal.Block = block
                Case "Lot"
                    Dim lot As String
                    lot = dirtyField.SingleValue & String.Empty

                    If lot.Length > 10 Then
                        frmMain.WriteLogEntry(docNumber & "> truncating Lot " & lot)
                        lot = lot.Substring(0, 10)
                    End If
                    cleanedLegal.Lot = lot
                Case "Twp"
                    Dim twp As String
                    twp = dirtyField.SingleValue & String.Empty
                    ' Numeric text is rewritten through a Double to drop leading zeros and
                    ' trailing fraction zeros, so 007 becomes 7 and 7.0 becomes 7. Text such as 7N
                    ' fails IsNumeric and is kept as given.
                    If IsNumeric(twp) Then
                        Dim newtwp As Double = Val(twp & "")
                        twp = newtwp.ToString
                    End If
                    ' A zero township, whether given as 0 or 000, ends up as 0 after the rewrite
                    ' and is cleared.
                    If twp = "0" Then twp = String.Empty
                    If twp.Length > 7 Then
                        frmMain.WriteLogEntry(docNumber & "> truncating Twp " & twp)
                        twp = twp.Substring(0, 7)
                    End If
                    cleanedLegal.Twp = twp
                Case "Rge"
                    ' Range follows the same rules as township: numeric text normalized, zero
                    ' cleared, cut to seven characters.
                    Dim rge As String = dirtyField.SingleValue & String.Empty
                    If IsNumeric(rge) Then
                        Dim newrge As Double = Val(rge & "")
                        rge = newrge.ToString
                    End If
                    If rge = "0" Then rge = String.Empty
                    If rge.Length > 7 Then
                        frmMain.WriteLogEntry(docNumber & "> truncating Rge " & rge)
                        rge = rge.Substring(0, 7)
                    End If
                    cleanedLegal.Rge = rge
                Case "Sec"
                    Dim sec As String = dirtyField.SingleValue & String.Empty
                    ' Sections are padded to two digits, so 5 becomes 05; a section of 00 is
                    ' cleared instead, and anything over two characters keeps its first two.
                    If sec <> "00" Then
                        sec = sec.PadLeft(2, "0"c)
                    Else
                        sec = String.Empty
                    End If
                    If sec.Length > 2 Then
                        frmMain.WriteLogEntry(docNumber & "> truncating Sec " & sec)
                        sec = sec.Substring(0, 2)
                    End If
                    cleanedLegal.Sec = sec

                Case "Notes"
                    ' Kept in legalNotes as well so a later PART legal can append to it.
                    legalNotes = dirtyField.SingleValue
                    cleanedLegal.Notes = legalNotes
                Case "QtrQtrQtr"
                    Dim qtrqtrqtr As String

                    qtrqtrqtr = dirtyField.SingleValue
                    ' A one-character quarter code gets 2 appended and a two-character one gets 4;
                    ' longer codes pass unchanged, and an empty or missing one adds nothing. NE
                    ' arriving as QtrQtr then S as Qtr gives NE4S2, with no separator.
                    If Not String.IsNullOrEmpty(qtrqtrqtr) Then
                        If qtrqtrqtr.Length = 1 Then
                            qtrqtrqtr += "2"
                        ElseIf qtrqtrqtr.Length = 2 Then
                            qtrqtrqtr += "4"
                        End If
                    End If
                    qtrq += qtrqtrqtr
                Case "QtrQtr"
                    Dim qtrqtr As String
                    qtrqtr = dirtyField.SingleValue
                    If Not String.IsNullOrEmpty(qtrqtr) Then
                        If qtrqtr.Length = 1 Then
                            qtrqtr += "2"
                        ElseIf qtrqtr.Length = 2 Then
                            qtrqtr += "4"
                        End If
                    End If

                    qtrq += qtrqtr
                Case "Qtr"
                    Dim qtr As String
                    qtr = dirtyField.SingleValue
                    If Not String.IsNullOrEmpty(qtr) Then
                        If qtr.Length = 1 Then
                            qtr += "2"
                        ElseIf qtr.Length = 2 Then
                            qtr += "4"
                        End If
                    End If

                    qtrq += qtr
                Case "Legal"
                    newLegal = dirtyField.SingleValue
                    ' Only the exact uppercase text PART counts as a partial legal: it goes onto
                    ' its own line in the notes, and Legal is emptied so the quarter codes may
                    ' fill it after the pass.
                    If newLegal = "PART" Then
                        If Not String.IsNullOrEmpty(legalNotes) Then
                            legalNotes = legalNotes & Environment.NewLine & newLegal
                        Else
                            legalNotes &= newLegal
                        End If
                        cleanedLegal.Notes = legalNotes
                        cleanedLegal.Legal = String.Empty
                    ElseIf newLegal <> "ALL" Then
                        newLegal = FormatQuarters(newLegal)
                        cleanedLegal.Legal = newLegal
                    Else
                        cleanedLegal.Legal = newLegal
                    End If
                    ' The 80-character limit applies to whichever branch set Legal, after
                    ' FormatQuarters has run.
                    If cleanedLegal.Legal.Length > 80 Then
                        frmMain.WriteLogEntry(cleanedLegal.DocNumber & "> truncating Legal Desc " & cleanedLegal.Legal)
                        cleanedLegal.Legal = cleanedLegal.Legal.Substring(0, 80)
                    End If
                Case "Custom1"
                    cleanedLegal.Custom1 = dirtyField.SingleValue
                    ' Len counts a missing value as zero, so Nothing passes this check without
                    ' error; each custom field is cut to 20 characters.
                    If Len(cleanedLegal.Custom1) > 20 Then
                        frmMain.WriteLogEntry(cleanedLegal.DocNumber & "> truncating Custom 1 " & cleanedLegal.Custom1)
                        cleanedLegal.Custom1 = cleanedLegal.Custom1.Substring(0, 20)
                    End If
                Case "Custom2"
                    cleanedLegal.Custom2 = dirtyField.SingleValue
                    If Len(cleanedLegal.Custom2) > 20 Then
                        frmMain.WriteLogEntry(cleanedLegal.DocNumber & "> truncating Custom 2 " & cleanedLegal.Custom2)
                        cleanedLegal.Custom2 = cleanedLegal.Custom2.Substring(0, 20)
                    End If
                Case "Custom3"
                    cleanedLegal.Custom3 = dirtyField.SingleValue
                    If Len(cleanedLegal.Custom3) > 20 Then
                        frmMain.WriteLogEntry(cleanedLegal.DocNumber & "> truncating Custom 3 " & cleanedLegal.Custom3)
                        cleanedLegal.Custom3 = cleanedLegal.Custom3.Substring(0, 20)
                    End If
                Case "Sort"
                    Dim sort As Integer
                    ' Assigning text to an Integer converts it implicitly. Fractional text rounds
                    ' to even, so "2.5" gives 2, and text that is not a number leaves 0.
                    If IsNumeric(dirtyField.SingleValue) Then sort = dirtyField.SingleValue
                    cleanedLegal.Sort = sort
                Case "SurveyName"
                    cleanedLegal.SurveyName = dirtyField.SingleValue
                    ' Survey names allow up to 256 characters before being cut.
                    If Len(cleanedLegal.SurveyName) > 256 Then
                        frmMain.WriteLogEntry(cleanedLegal.DocNumber & "> truncating Survey Name " & cleanedLegal.SurveyName)
                        cleanedLegal.SurveyName = cleanedLegal.SurveyName.Substring(0, 256)
                    End If
            End Select
        Next
        ' The quarter codes are the legal only when no Legal field gave it text.
        If String.IsNullOrEmpty(cleanedLegal.Legal) Then cleanedLegal.Legal = qtrq
        ' Properties whose field never appeared keep whatever CleanedUpLegal starts with.
        Return cleanedLegal
    End Function

End Class
