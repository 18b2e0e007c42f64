' Copies grantor and grantee names from the source clerk transaction table into party records, one
' document at a time. ConvertTitleParties takes rows whose ReceivingNumber starts with "12-", and
' ConvertParties takes all the others; apart from that, both run the same steps. For each row, the
' trimmed receiving number is looked up on the destination connection through GetKeyId. The
' resulting ID is stamped on every party built from that row. Up to four grantor columns become
' type 1 parties and up to four grantee columns become type 2 parties, and StoreParties receives
' them as two separate batches per row.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports ConversionStorage

Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Converts the rows whose ReceivingNumber matches '12-%'. conSrc must already be open: Fill
    ''' would open and reclose a closed connection, but ExecuteReader afterwards needs it open, and
    ''' neither connection is opened or closed here.
    ''' </summary>
    Public Sub ConvertTitleParties(ByVal conSrc As OleDbConnection, ByVal conDest As SqlConnection)
        Dim cmdSrc As OleDbCommand
        Dim cmdDest As SqlCommand
        Dim daSrc As OleDbDataAdapter
        Dim dtSrc As DataTable
        Dim drSrc As OleDbDataReader
        Dim sSQL As String
        Dim oPrimes As List(Of ConversionStorage.Domain.Party)
        Dim oSeconds As List(Of ConversionStorage.Domain.Party)
        Dim oParty As ConversionStorage.Domain.Party
        Dim iDocID As Integer
        Dim iSortOrder As Integer
        Dim iRowCount As Integer
        Dim oCDF As List(Of DirtyFieldData)
        Dim oData As DirtyFieldData
        Dim sDocNum As String
        Dim sField As String
        Dim sParty As String
        Dim sGroupName As String


        cmdSrc = New OleDbCommand
        cmdDest = New SqlCommand
        daSrc = New OleDbDataAdapter
        dtSrc = New DataTable
        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest
        ' mWarning is reset at the start of the run and is not set again anywhere in this method.
        mWarning = False

        sSQL = "SELECT ReceivingNumber, Grantor1, Grantor2, Grantor3, Grantor4, Grantee1, Grantee2, Grantee3, Grantee4 FROM tbl_Transactions_clerk WHERE ReceivingNumber LIKE '12-%'"
        cmdSrc.CommandText = sSQL
        daSrc.SelectCommand = cmdSrc
        ' Fill buffers every matching row into dtSrc only so that iRowCount can take its count.
        ' The reader below executes the same command a second time and streams the rows that are
        ' actually converted.
        daSrc.Fill(dtSrc)

        iRowCount = dtSrc.Rows.Count
        drSrc = cmdSrc.ExecuteReader

        Do While drSrc.Read
            ' The per-row lists are recreated on each pass, so the parties of one document never
            ' carry over into the batches of the next.
            oCDF = New List(Of DirtyFieldData)

            oPrimes = New List(Of ConversionStorage.Domain.Party)
            oSeconds = New List(Of ConversionStorage.Domain.Party)

            sField = "ReceivingNumber"
            ' A null ReceivingNumber leaves sDocNum empty. That empty string is still passed to
            ' GetKeyId and used in the log and status text.
            sDocNum = String.Empty
            If Not String.IsNullOrEmpty(sField) Then
                If Not IsDBNull(drSrc(sField)) Then sDocNum = Trim(CStr(drSrc(sField)))
            End If
            ' The document number is also wrapped in a string-typed DirtyFieldData entry under the
            ' field name DocNumber.
            oData = New DirtyFieldData
            oData.DataType = ConvertedDataType.String
            oData.FieldName = "DocNumber"
            oData.SingleValue = sDocNum
            oCDF.Add(oData)

            ' One lookup per row. The returned iDocID becomes the DocumentID of all eight possible
            ' parties of this row.
            iDocID = GetKeyId(conDest, sDocNum)

            sGroupName = ""

            ' grantor
            sParty = String.Empty

            ' Only DBNull skips a column. An empty or all-blank name trims to an empty string and
            ' is still built into a party and stored.
            If Not IsDBNull(drSrc("Grantor1")) Then
                sParty = Trim(CStr(drSrc("Grantor1")))
                ' The limit is checked after trimming, and the untruncated name is logged before
                ' it is cut. For example, a 75-character name is logged in full and stored as its
                ' first 70 characters. A 72-character name with two trailing spaces trims to 70
                ' and passes untouched.
                If sParty.Length > 70 Then
                    WriteLogEntry(sDocNum & "> truncating grantor " & sParty)
                    sParty = sParty.Substring(0, 70)
                End If
                ' SortOrder comes from the column number, not from a running count, so gaps
                ' survive. If Grantor1 is null and Grantor2 holds a name, that lone grantor is
                ' stored with SortOrder 2.
                iSortOrder = 1
                oParty = New ConversionStorage.Domain.Party
                oParty.DocumentID = iDocID
                oParty.PartyName = sParty
                ' PartyType 1 marks every party built from a Grantor column; the grantee blocks
                ' below use 2.
                oParty.PartyType = 1
                oParty.SortOrder = iSortOrder
                oPrimes.Add(oParty)
            End If

            If Not IsDBNull(drSrc("Grantor2")) Then
                sParty = Trim(CStr(drSrc("Grantor2")))
                If sParty.Length > 70 Then
                    WriteLogEntry(sDocNum & "> truncating grantor " & sParty)
                    sParty = sParty.Substring(0, 70)
                End If
                iSortOrder = 2
                oParty = New ConversionStorage.Domain.Party
                oParty.DocumentID = iDocID
                oParty.PartyName = sParty
                oParty.PartyType = 1
                oParty.SortOrder = iSortOrder
                oPrimes.Add(oParty)
            End If

            If Not IsDBNull(drSrc("Grantor3")) Then
                sParty = Trim(CStr(drSrc("Grantor3")))
                If sParty.Length > 70 Then
                    WriteLogEntry(sDocNum & "> truncating grantor " & sParty)
                    sParty = sParty.Substring(0, 70)
                End If
                iSortOrder = 3
                oParty = New ConversionStorage.Domain.Party
                oParty.DocumentID = iDocID
                oParty.PartyName = sParty
                oParty.PartyType = 1
                oParty.SortOrder = iSortOrder
                oPrimes.Add(oParty)
            End If

            ' The query selects only Grantor1 to Grantor4, so at most four grantors are built per
            ' document, with SortOrder 1 to 4.
            If Not IsDBNull(drSrc("Grantor4")) Then
                sParty = Trim(CStr(drSrc("Grantor4")))
                If sParty.Length > 70 Then
                    WriteLogEntry(sDocNum & "> truncating grantor " & sParty)
                    sParty = sParty.Substring(0, 70)
                End If
                iSortOrder = 4
                oParty = New ConversionStorage.Domain.Party
                oParty.DocumentID = iDocID
                oParty.PartyName = sParty
                oParty.PartyType = 1
                oParty.SortOrder = iSortOrder
                oPrimes.Add(oParty)
            End If

            ' grantee
            If Not IsDBNull(drSrc("Grantee1")) Then
                sParty = Trim(CStr(drSrc("Grantee1")))
                If sParty.Length > 70 Then
                    WriteLogEntry(sDocNum & "> truncating grantee " & sParty)
                    sParty = sParty.Substring(0, 70)
                End If
                ' Grantee sort orders restart at 1. A grantor and a grantee of the same document
                ' can therefore share a SortOrder and are told apart only by PartyType.
                iSortOrder = 1
                oParty = New ConversionStorage.Domain.Party
                oParty.DocumentID = iDocID
                oParty.PartyName = sParty
                oParty.PartyType = 2
                oParty.SortOrder = iSortOrder
                oSeconds.Add(oParty)
            End If

            If Not IsDBNull(drSrc("Grantee2")) Then
                sParty = Trim(CStr(drSrc("Grantee2")))
                If sParty.Length > 70 Then
                    WriteLogEntry(sDocNum & "> truncating grantee " & sParty)
                    sParty = sParty.Substring(0, 70)
                End If
                iSortOrder = 2
                oParty = New ConversionStorage.Domain.Party
                oParty.DocumentID = iDocID
                oParty.PartyName = sParty
                oParty.PartyType = 2
                oParty.SortOrder = iSortOrder
                oSeconds.Add(oParty)
            End If

            If Not IsDBNull(drSrc("Grantee3")) Then
                sParty = Trim(CStr(drSrc("Grantee3")))
                If sParty.Length > 70 Then
                    WriteLogEntry(sDocNum & "> truncating grantee " & sParty)
                    sParty = sParty.Substring(0, 70)
                End If
                iSortOrder = 3
                oParty = New ConversionStorage.Domain.Party
                oParty.DocumentID = iDocID
                oParty.PartyName = sParty
                oParty.PartyType = 2
                oParty.SortOrder = iSortOrder
                oSeconds.Add(oParty)
            End If

            ' Last of the four grantee columns, mirroring the grantor side, so a document yields
            ' at most four type 2 parties.
            If Not IsDBNull(drSrc("Grantee4")) Then
                sParty = Trim(CStr(drSrc("Grantee4")))
                If sParty.Length > 70 Then
                    WriteLogEntry(sDocNum & "> truncating grantee " & sParty)
                    sParty = sParty.Substring(0, 70)
                End If
                iSortOrder = 4
                oParty = New ConversionStorage.Domain.Party
                oParty.DocumentID = iDocID
                oParty.PartyName = sParty
                oParty.PartyType = 2
                oParty.SortOrder = iSortOrder
                oSeconds.Add(oParty)
            End If

            ' The status message is posted for every row, including rows whose eight columns are
            ' all null and produce no parties.
            UpdateStatus("Converting parties for doc " & sDocNum, False)

            ' Each side is stored in its own call, and only when it holds at least one party, so
            ' an empty list never reaches StoreParties. Grantors are passed before grantees for
            ' each row.
            If oPrimes.Count > 0 Then ConversionStorage.DataController.Parties.StoreParties(oPrimes)

            If oSeconds.Count > 0 Then ConversionStorage.DataController.Parties.StoreParties(oSeconds)
        Loop
        ' The reader is closed once every row has been read. The commands are then disposed, while
        ' both connections stay with the caller.
        drSrc.Close()

        cmdSrc.Dispose()
        cmdDest.Dispose()

    End Sub

    ''' <summary>
    ''' Applies the same steps as ConvertTitleParties to the complementary rows, those whose
    ''' ReceivingNumber does not match '12-%'. Any change to column handling, truncation or sort
    ''' order in one method has to be repeated in the other to keep both sets converted alike.
    ''' </summary>
    Public Sub ConvertParties(ByVal conSrc As OleDbConnection, ByVal conDest As SqlConnection)
        Dim cmdSrc As OleDbCommand
        Dim cmdDest As SqlCommand
        Dim daSrc As OleDbDataAdapter
        Dim dtSrc As DataTable
        Dim drSrc As OleDbDataReader
        Dim sSQL As String
        Dim oPrimes As List(Of ConversionStorage.Domain.Party)
        Dim oSeconds As List(Of ConversionStorage.Domain.Party)
        Dim oParty As ConversionStorage.Domain.Party
        Dim iDocID As Integer
        Dim iSortOrder As Integer
        Dim iRowCount As Integer
        Dim oCDF As List(Of DirtyFieldData)
        Dim oData As DirtyFieldData
        Dim sDocNum As String
        Dim sField As String
        Dim sParty As String
        Dim sGroupName As String


        cmdSrc = New OleDbCommand
        cmdDest = New SqlCommand
        daSrc = New OleDbDataAdapter
        dtSrc = New DataTable
        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest
        mWarning = False

        ' Every receiving number that matches the '12-%' pattern is converted by
        ' ConvertTitleParties, and every one that fails it is converted here.
        sSQL = "SELECT ReceivingNumber, Grantor1, Grantor2, Grantor3, Grantor4, Grantee1, Grantee2, Grantee3, Grantee4 FROM tbl_Transactions_clerk WHERE ReceivingNumber NOT LIKE '12-%'"
        cmdSrc.CommandText = sSQL
        daSrc.SelectCommand = cmdSrc
        ' As in ConvertTitleParties, Fill only supplies the row count; conversion reads from the
        ' reader opened next.
        daSrc.Fill(dtSrc)

        iRowCount = dtSrc.Rows.Count
        drSrc = cmdSrc.ExecuteReader

        Do While drSrc.Read
            oCDF = New List(Of DirtyFieldData)

            oPrimes = New List(Of ConversionStorage.Domain.Party)
            oSeconds = New List(Of ConversionStorage.Domain.Party)

            sField = "ReceivingNumber"
            sDocNum = String.Empty
            If Not String.IsNullOrEmpty(sField) Then
                ' A null ReceivingNumber gives an empty sDocNum, which still goes to GetKeyId and
                ' into the status text.
                If Not IsDBNull(drSrc(sField)) Then sDocNum = Trim(CStr(drSrc(sField)))
            End If
            oData = New DirtyFieldData
            oData.DataType = ConvertedDataType.String
            oData.FieldName = "DocNumber"
            oData.SingleValue = sDocNum
            oCDF.Add(oData)

            ' One lookup per row; its result is copied into the DocumentID of every party built
            ' below.
            iDocID = GetKeyId(conDest, sDocNum)

            sGroupName = ""

            ' grantor
            sParty = String.Empty

            ' Grantor columns become PartyType 1 with SortOrder equal to the column number, so a
            ' null Grantor1 leaves the next grantor at SortOrder 2. A blank but non-null value
            ' still yields a party with an empty name.
            If Not IsDBNull(drSrc("Grantor1")) Then
                sParty = Trim(CStr(drSrc("Grantor1")))
                ' The same 70-character limit is applied after Trim, with the full name logged
                ' before it is cut.
                If sParty.Length > 70 Then
                    WriteLogEntry(sDocNum & "> truncating grantor " & sParty)
                    sParty = sParty.Substring(0, 70)
                End If
                iSortOrder = 1
                oParty = New ConversionStorage.Domain.Party
                oParty.DocumentID = iDocID
                oParty.PartyName = sParty
                oParty.PartyType = 1
                oParty.SortOrder = iSortOrder
                oPrimes.Add(oParty)
            End If

            If Not IsDBNull(drSrc("Grantor2")) Then
                sParty = Trim(CStr(drSrc("Grantor2")))
                If sParty.Length > 70 Then
                    WriteLogEntry(sDocNum & "> truncating grantor " & sParty)
                    sParty = sParty.Substring(0, 70)
                End If
                iSortOrder = 2
                oParty = New ConversionStorage.Domain.Party
                oParty.DocumentID = iDocID
                oParty.PartyName = sParty
                oParty.PartyType = 1
                oParty.SortOrder = iSortOrder
                oPrimes.Add(oParty)
            End If

            If Not IsDBNull(drSrc("Grantor3")) Then
                sParty = Trim(CStr(drSrc("Grantor3")))
                If sParty.Length > 70 Then
                    WriteLogEntry(sDocNum & "> truncating grantor " & sParty)
                    sParty = sParty.Substring(0, 70)
                End If
                iSortOrder = 3
                oParty = New ConversionStorage.Domain.Party
                oParty.DocumentID = iDocID
                oParty.PartyName = sParty
                oParty.PartyType = 1
                oParty.SortOrder = iSortOrder
                oPrimes.Add(oParty)
            End If

            If Not IsDBNull(drSrc("Grantor4")) Then
                sParty = Trim(CStr(drSrc("Grantor4")))
                If sParty.Length > 70 Then
                    WriteLogEntry(sDocNum & "> truncating grantor " & sParty)
                    sParty = sParty.Substring(0, 70)
                End If
                iSortOrder = 4
                oParty = New ConversionStorage.Domain.Party
                oParty.DocumentID = iDocID
                oParty.PartyName = sParty
                oParty.PartyType = 1
                oParty.SortOrder = iSortOrder
                oPrimes.Add(oParty)
            End If

            ' grantee
            If Not IsDBNull(drSrc("Grantee1")) Then
                ' Grantees get PartyType 2 and restart SortOrder at 1, again taken from the column
                ' number rather than counted.
                sParty = Trim(CStr(drSrc("Grantee1")))
                If sParty.Length > 70 Then
                    WriteLogEntry(sDocNum & "> truncating grantee " & sParty)
                    sParty = sParty.Substring(0, 70)
                End If
                iSortOrder = 1
                oParty = New ConversionStorage.Domain.Party
                oParty.DocumentID = iDocID
                oParty.PartyName = sParty
                oParty.PartyType = 2
                oParty.SortOrder = iSortOrder
                oSeconds.Add(oParty)
            End If

            If Not IsDBNull(drSrc("Grantee2")) Then
                sParty = Trim(CStr(drSrc("Grantee2")))
                If sParty.Length > 70 Then
                    WriteLogEntry(sDocNum & "> truncating grantee " & sParty)
                    sParty = sParty.Substring(0, 70)
                End If
                iSortOrder = 2
                oParty = New ConversionStorage.Domain.Party
                oParty.DocumentID = iDocID
                oParty.PartyName = sParty
                oParty.PartyType = 2
                oParty.SortOrder = iSortOrder
                oSeconds.Add(oParty)
            End If

            If Not IsDBNull(drSrc("Grantee3")) Then
                sParty = Trim(CStr(drSrc("Grantee3")))
                If sParty.Length > 70 Then
                    WriteLogEntry(sDocNum & "> truncating grantee " & sParty)
                    sParty = sParty.Substring(0, 70)
                End If
                iSortOrder = 3
                oParty = New ConversionStorage.Domain.Party
                oParty.DocumentID = iDocID
                oParty.PartyName = sParty
                oParty.PartyType = 2
                oParty.SortOrder = iSortOrder
                oSeconds.Add(oParty)
            End If

            If Not IsDBNull(drSrc("Grantee4")) Then
                sParty = Trim(CStr(drSrc("Grantee4")))
                If sParty.Length > 70 Then
                    WriteLogEntry(sDocNum & "> truncating grantee " & sParty)
                    sParty = sParty.Substring(0, 70)
                End If
                iSortOrder = 4
                oParty = New ConversionStorage.Domain.Party
                oParty.DocumentID = iDocID
                oParty.PartyName = sParty
                oParty.PartyType = 2
                oParty.SortOrder = iSortOrder
                oSeconds.Add(oParty)
            End If

            ' Posted once per row, whether or not any party was built.
            UpdateStatus("Converting parties for doc " & sDocNum, False)

            ' Grantors and grantees go to StoreParties in separate calls, each skipped when its
            ' list is empty.
            If oPrimes.Count > 0 Then ConversionStorage.DataController.Parties.StoreParties(oPrimes)

            If oSeconds.Count > 0 Then ConversionStorage.DataController.Parties.StoreParties(oSeconds)
        Loop
        ' The reader is closed after the last row, before the commands are disposed; the
        ' connections remain open for the caller.
        drSrc.Close()

        cmdSrc.Dispose()
        cmdDest.Dispose()

    End Sub
End Class
