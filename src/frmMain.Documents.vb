' Converts clerk transaction records from an OLE DB source into documents, receipts, instruments
' and event logs in a SQL Server destination. ConvertDocs reads the source rows one at a time and
' turns each column into a DirtyFieldData entry. It passes that list to DocumentTextCleaner.Clean,
' and the cleaned values fill the Domain objects handed to the DataController stores. After each
' store, the code reads IDENT_CURRENT on the destination connection to learn the new row's ID, so
' each store must come before its ID query. The resulting document ID ties together the key-table
' row, the event logs, the instrument link, the receipt item and the transactions.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports ConversionStorage
Imports ConversionStorage.Domain

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Converts each source row selected by the ReceivingNumber filter into one destination
    ''' document. When the row's TransactionTotal is positive, it also adds a receipt, a receipt
    ''' item and a balancing pair of transactions. Both connections must already be open, and they
    ''' are neither opened nor closed here.
    ''' </summary>
    Public Sub ConvertDocs(ByVal conSrc As OleDbConnection, ByVal conDest As SqlConnection)
        Dim comm As New OleDbCommand
        Dim dscomm As New OleDbCommand
        Dim sqlComm As New SqlCommand
        Dim dataAdapter As OleDbDataAdapter
        Dim drCur As OleDbDataReader
        Dim dt As DataTable
        Dim docCount As Integer
        Dim deptID As Integer
        Dim sqlDesc, docNotes As String
        Dim cleanDoc As CleanedUpDocument
        Dim eventDoc As Domain.EventLog
        Dim eventNew As Domain.EventLog
        Dim consid As Decimal
        Dim field As DirtyFieldData
        Dim dirtyDoc As List(Of DirtyFieldData)
        Dim thisDoc As Domain.Document
        Dim docInst As DocumentInstrument
        Dim docList As List(Of Domain.Document)
        Dim dtCreated, dtModified As DateTime
        Dim dtDetails As DataTable
        Dim eventLogs As List(Of Domain.EventLog)
        Dim amt As Decimal
        Dim rcptID, docID, userID, instID, pages, modCount As Integer

        Dim instName, receiptNumb, code As String
        Dim codeCol, instNameCol As String
        Dim recDteTme, recDteCol As String
        Dim docDte As String
        Dim pagesCol, docNumber, retDteCol, retDteVal As String
        Dim deptName, dteDef As String
        Dim retTo1, retAdd2, retAdd1, retCity, retState, retZip, colName, retTo As String
        Dim rcvFrm As String
        Dim userCol As String
        Dim currUser As String

        Dim iID As Integer
        Dim instBook As String
        Dim instPg As String
        Dim row As Object
        Dim recCount As Integer
        Dim rcpt As Receipt
        Dim theInst As Instrument
        Dim receiptItems As List(Of ReceiptItem)
        Dim recItem As ReceiptItem
        Dim receiptitemid As Integer
        Dim transactions As List(Of Transaction)
        Dim t As Transaction

        comm.Connection = conSrc
        dscomm.Connection = conSrc
        sqlComm.Connection = conDest
        mWarning = False

        ' The key table must exist before the loop, because every converted row inserts a
        ' ConversionKey row that maps the new DocID to the source document number.
        CreateKeyTable(conDest)

        ' The department is taken from the combo box text, and its ID is looked up once on the
        ' destination, so every document in this run gets the same DeptID.
        deptName = cboDepartments.Text
        deptID = GetDepartmentID(conDest, deptName)
        ' The explicit IS NULL test keeps rows with no ReceivingNumber, because NOT LIKE on a NULL
        ' value is not true in SQL. Those rows get a "C-" number from their TransactionID further
        ' down.
        sqlDesc = "SELECT * FROM TBL_TRANSACTIONS_CLERK WHERE (ReceivingNumber NOT LIKE '12-%' OR ReceivingNumber IS NULL) ORDER BY ReceivingNumber"
        comm.CommandText = sqlDesc
        dataAdapter = New OleDbDataAdapter
        dataAdapter.SelectCommand = comm
        dt = New DataTable
        ' The table is filled with the same query and its row count is kept in docCount. The loop
        ' itself reads the rows again through a data reader on the same command.
        dataAdapter.Fill(dt)
        docCount = dt.Rows.Count

        drCur = comm.ExecuteReader()
        While drCur.Read
            dirtyDoc = New List(Of DirtyFieldData)

            colName = "ReceivingNumber"
            docNumber = String.Empty
            If Not IsDBNull(drCur.Item(colName)) Then
                docNumber = Trim(drCur.Item(colName))
            End If

            ' A null, empty or all-blank ReceivingNumber falls back to "C-" plus the
            ' TransactionID: TransactionID 42 gives "C-42", and a null TransactionID goes through
            ' Val("") to give "C-0".
            If (String.IsNullOrEmpty(docNumber)) Then
                docNumber = "C-" & CInt(Val(drCur.Item("TransactionID") & "")).ToString
            End If

            ' Left-pads the part after a "12-" prefix to seven digits, provided the whole number
            ' is at most ten characters: "12-345" becomes "12-" plus "0000345", giving
            ' "12-0000345".
            If docNumber.StartsWith("12-") AndAlso docNumber.Length <= 10 Then
                docNumber = Microsoft.VisualBasic.Left(docNumber, 3) & docNumber.Substring(3, docNumber.Length - 3).PadLeft(7, "0"c)
            End If

            field = New DirtyFieldData
            field.DataType = ConvertedDataType.String
            field.FieldName = "DocNumber"
            field.SingleValue = docNumber
            dirtyDoc.Add(field)

            colName = "InstrumentDate"
            docDte = String.Empty
            If Not IsDBNull(drCur.Item(colName)) Then
                docDte = Trim(drCur.Item(colName))
            End If

            field = New DirtyFieldData
            field.DataType = ConvertedDataType.Date
            field.FieldName = "DocumentDate"
            field.SingleValue = docDte
            dirtyDoc.Add(field)

            recDteCol = "ReceivingDate"
            dteDef = "1/1/1900"
            'Get receiving date
            recDteTme = String.Empty
            ' A null ReceivingDate leaves RecordDate empty. A non-null value that is not a date
            ' becomes 1/1/1900. A valid value is rebuilt as its date part, a space and its time
            ' part.
            If Not IsDBNull(drCur.Item(recDteCol)) Then
                recDteTme = Trim(drCur.Item(recDteCol))

                If (Not String.IsNullOrEmpty(recDteTme) AndAlso IsDate(recDteTme)) Then
                    recDteTme = DateValue(Trim(drCur.Item(recDteCol))) & " " & TimeValue(Trim(drCur.Item(recDteCol)))
                Else
                    recDteTme = DateValue(dteDef)
                End If
            End If

            field = New DirtyFieldData
            field.DataType = ConvertedDataType.Date
            field.FieldName = "RecordDate"
            field.SingleValue = recDteTme
            dirtyDoc.Add(field)

            colName = "ReceiveFrom"
            rcvFrm = String.Empty
            ' Each text column is trimmed, and a DBNull becomes an empty string, so the cleaner
            ' always receives a string value for these fields.
            If Not String.IsNullOrEmpty(colName) AndAlso Not IsDBNull(drCur.Item(colName)) Then
                rcvFrm = Trim(drCur.Item(colName))
            End If

            field = New DirtyFieldData
            field.DataType = ConvertedDataType.String
            field.FieldName = "ReceivedFrom"
            field.SingleValue = rcvFrm
            dirtyDoc.Add(field)

            retTo1 = "ReturnTo1"
            retTo = String.Empty
            If Not String.IsNullOrEmpty(retTo1) AndAlso Not IsDBNull(drCur.Item(retTo1)) Then
                retTo = Trim(drCur.Item(retTo1))
            End If

            field = New DirtyFieldData
            field.DataType = ConvertedDataType.String
            field.FieldName = "ReturnTo"
            field.SingleValue = retTo
            dirtyDoc.Add(field)

            colName = "ReturnTo2"
            retAdd1 = String.Empty
            If Not String.IsNullOrEmpty(colName) AndAlso Not IsDBNull(drCur.Item(colName)) Then
                retAdd1 = Trim(drCur.Item(colName))
            End If

            field = New DirtyFieldData
            field.DataType = ConvertedDataType.String
            field.FieldName = "ReturnAdd1"
            field.SingleValue = retAdd1
            dirtyDoc.Add(field)

            colName = "ReturnTo3"
            retAdd2 = String.Empty
            If Not String.IsNullOrEmpty(colName) AndAlso Not IsDBNull(drCur.Item(colName)) Then
                retAdd2 = Trim(drCur.Item(colName))
            End If

            field = New DirtyFieldData
            field.DataType = ConvertedDataType.String
            field.FieldName = "ReturnAdd2"
            field.SingleValue = retAdd2
            dirtyDoc.Add(field)

            ' The ReturnCity field is sent to the cleaner only when a source column name is set.
            ' With the name empty, the block is skipped and no ReturnCity entry is added.
            colName = ""
            retCity = String.Empty
            If Not String.IsNullOrEmpty(colName) Then
                If Not IsDBNull(drCur.Item(colName)) Then
                    retCity = Trim(drCur.Item(colName))
                End If

                field = New DirtyFieldData
                field.DataType = ConvertedDataType.String
                field.FieldName = "ReturnCity"
                field.SingleValue = retCity
                dirtyDoc.Add(field)
            End If

            colName = ""
            retState = String.Empty
            If Not String.IsNullOrEmpty(colName) Then
                If Not IsDBNull(drCur.Item(colName)) Then
                    retState = Trim(drCur.Item(colName))
                End If

                field = New DirtyFieldData
                field.DataType = ConvertedDataType.String
                field.FieldName = "ReturnState"
                field.SingleValue = retState
                dirtyDoc.Add(field)
            End If

            colName = ""
            retZip = String.Empty
            If Not String.IsNullOrEmpty(colName) Then
                If Not IsDBNull(drCur.Item(colName)) Then
                    retZip = Trim(drCur.Item(colName))
                End If

                field = New DirtyFieldData
                field.DataType = ConvertedDataType.String
                field.FieldName = "ReturnZip"
                field.SingleValue = retZip
                dirtyDoc.Add(field)
            End If

            ' With no user column named, the creator is "docupro" with user ID 1. A named column
            ' would instead be read, defaulting to "docupro" on DBNull, and resolved through
            ' GetUserID on the destination.
            userCol = ""
            currUser = String.Empty
            If Not String.IsNullOrEmpty(userCol) Then
                If Not IsDBNull(drCur.Item(userCol)) Then
                    currUser = drCur.Item(userCol) & String.Empty
                Else
                    currUser = "docupro"
                End If

                userID = GetUserID(conDest, currUser)
            Else
                currUser = "docupro"
                userID = 1
            End If
            field = New DirtyFieldData
            field.DataType = ConvertedDataType.Numeric
            field.FieldName = "UserID"
            ' The ID is passed as text, like every SingleValue, even though the field is marked
            ' Numeric.
            field.SingleValue = CStr(userID)
            dirtyDoc.Add(field)

            ' ItemID is kept in code after this block, because it is used later to look up or
            ' create the instrument.
            codeCol = "ItemID"
            code = String.Empty
            If Not String.IsNullOrEmpty(codeCol) Then
                If Not IsDBNull(drCur.Item(codeCol)) Then
                    code = Trim(drCur.Item(codeCol))
                End If

                field = New DirtyFieldData
                field.DataType = ConvertedDataType.Numeric
                field.FieldName = "InstrumentCode"
                field.SingleValue = code
                dirtyDoc.Add(field)
            End If

            instNameCol = ""
            instName = String.Empty
            If Not String.IsNullOrEmpty(instNameCol) Then
                If Not IsDBNull(drCur.Item(instNameCol)) Then
                    instName = Trim(drCur.Item(instNameCol))
                End If

                field = New DirtyFieldData
                field.DataType = ConvertedDataType.String
                field.FieldName = "InstrumentName"
                field.SingleValue = instName
                dirtyDoc.Add(field)
            End If

            colName = "LienAmount"
            consid = 0.0D
            If Not String.IsNullOrEmpty(colName) Then
                If Not IsDBNull(drCur.Item(colName)) Then
                    ' Val parses leading numeric characters, so "1500.50" gives 1500.5 and
                    ' non-numeric text gives 0.
                    consid = Val(Trim(drCur.Item(colName)))
                End If
            End If

            field = New DirtyFieldData
            field.DataType = ConvertedDataType.Numeric
            field.FieldName = "Consideration"
            field.SingleValue = CStr(consid)
            dirtyDoc.Add(field)

            colName = "Notes"
            iID = Val(drCur.Item("TransactionID") & "")
            docNotes = String.Empty

            'get the operator notes
            dtDetails = New DataTable
            ' The operator notes are the Description values of this transaction's item rows,
            ' joined by newlines. The row's own Notes column is then appended after them. For
            ' example, descriptions "A" and "B" with Notes "N" give "A", "B" and "N" on three
            ' lines.
            sqlDesc = "SELECT Description FROM tbl_TransactionItems_CLERK WHERE TransactionID = " & iID
            dscomm.CommandText = sqlDesc
            ' Repointing the adapter is safe here because the main table was already filled
            ' through comm before the reader opened.
            dataAdapter.SelectCommand = dscomm
            dataAdapter.Fill(dtDetails)

            For Each row In dtDetails.Rows
                If Not IsDBNull(row("Description")) Then
                    If String.IsNullOrEmpty(docNotes) Then
                        docNotes = docNotes & Trim(row("Description"))
                    Else
                        docNotes = docNotes & Environment.NewLine & Trim(row("Description"))
                    End If
                End If
            Next
            dtDetails.Clear()

            'get the doc notes
            If Not String.IsNullOrEmpty(colName) Then
                If Not IsDBNull(drCur.Item(colName)) Then
                    If (String.IsNullOrEmpty(docNotes)) Then
                        docNotes = docNotes & Trim(drCur.Item(colName))
                    Else
                        docNotes = docNotes & Environment.NewLine & Trim(drCur.Item(colName))
                    End If
                End If
            End If

            field = New DirtyFieldData
            field.DataType = ConvertedDataType.String
            field.FieldName = "Notes"
            field.SingleValue = docNotes
            dirtyDoc.Add(field)

            pagesCol = ""
            ' Pages defaults to 1 and is replaced only when a pages column is named and holds a
            ' value.
            pages = 1

            If Not String.IsNullOrEmpty(pagesCol) Then
                If Not IsDBNull(drCur.Item(pagesCol)) Then
                    pages = Val(drCur.Item(pagesCol) & String.Empty)
                End If
            End If

            retDteCol = "ReturnDate"
            retDteVal = String.Empty
            If Not String.IsNullOrEmpty(retDteCol) Then
                If Not IsDBNull(drCur.Item(retDteCol)) Then
                    ' Only values that pass IsDate become a return date. Anything else leaves
                    ' ReturnDate empty.
                    If IsDate(drCur.Item(retDteCol)) Then
                        retDteVal = DateValue(drCur.Item(retDteCol))
                    End If
                End If
            End If

            field = New DirtyFieldData
            field.DataType = ConvertedDataType.Date
            field.FieldName = "ReturnDate"
            field.SingleValue = retDteVal
            dirtyDoc.Add(field)

            ' From here on, the document fields come from the cleaned result, except docNumber,
            ' code, pages and the amount, which are still taken from the raw values.
            cleanDoc = DocumentTextCleaner.Clean(dirtyDoc)

            UpdateStatus("Converting doc " & docNumber, False)

            'insert the receipt
            amt = 0.0D
            If Not IsDBNull(drCur.Item("TransactionTotal")) Then
                ' A null TransactionTotal leaves amt at 0. Zero or negative totals skip the
                ' receipt, the receipt item and the transactions entirely.
                amt = Val(drCur.Item("TransactionTotal") & String.Empty)
            End If
            rcptID = 0
            receiptNumb = String.Empty
            If amt > 0 Then
                ' The receipt number is the current receipt count plus one, padded to six digits:
                ' a count of 41 gives "CO000042".
                recCount = modConversion.GetReceiptCount(conDest) + 1
                receiptNumb = "CO" & recCount.ToString.PadLeft(6, "0"c)

                rcpt = New Receipt
                rcpt.ReceiptNumber = receiptNumb
                rcpt.ReceiptDateTime = cleanDoc.RecordDateTime
                rcpt.Memo = String.Empty
                rcpt.CustomeriD = 0
                rcpt.CustomerName = String.Empty
                rcpt.Amount = amt
                DataController.receipt.StoreReceipt(rcpt)

                ' Must run after StoreReceipt, since it reads the latest identity value of the
                ' Receipts table as this receipt's ID. Without a receipt, rcptID stays 0 on the
                ' document.
                sqlDesc = "SELECT IDENT_CURRENT('Receipts')"
                sqlComm.CommandText = sqlDesc
                rcptID = Val(sqlComm.ExecuteScalar & "")
            End If

            dtCreated = Now.Date + Now.TimeOfDay
            dtModified = Now.Date + Now().TimeOfDay
            modCount = 0

            retState = cleanDoc.ReturnState
            retZip = cleanDoc.ReturnZip

            ' Any state that is not two characters long is sent to GetStateAbbrev. An empty result
            ' is logged against the document number with the original cleaned state, and the empty
            ' value is what gets stored.
            If retState.Length <> 2 Then
                retState = modConversion.GetStateAbbrev(conDest, retState)
                If retState = "" Then
                    WriteLogEntry(docNumber & "> invalid return state " & cleanDoc.ReturnState)
                End If
            End If
            ' Zip codes longer than ten characters are logged and cut to the first ten:
            ' "12345-67890X" becomes "12345-6789".
            If retZip.Length > 10 Then
                WriteLogEntry(docNumber & "> truncating return zip " & retZip)
                retZip = retZip.Substring(0, 10)
            End If

            docList = New List(Of Domain.Document)

            'insert the document
            thisDoc = New Domain.Document
            thisDoc.DocNum = cleanDoc.DocNumber
            thisDoc.DocDate = cleanDoc.DocDate
            thisDoc.RecDateTime = cleanDoc.RecordDateTime
            thisDoc.DeptID = deptID
            thisDoc.Consideration = cleanDoc.Consideration
            thisDoc.Notes = cleanDoc.Notes
            thisDoc.CreatorID = cleanDoc.UserID
            thisDoc.DateCreated = dtCreated
            thisDoc.DateModified = dtModified
            thisDoc.DateReturned = cleanDoc.ReturnDate
            thisDoc.DateValidated = Nothing
            thisDoc.Pages = pages
            thisDoc.CustID = 0
            thisDoc.UCCDesc = String.Empty
            thisDoc.ReturnTo = cleanDoc.ReturnTo
            thisDoc.ReturnAddress1 = cleanDoc.ReturnAdd1
            thisDoc.ReturnAddress2 = cleanDoc.ReturnAdd2
            thisDoc.ReturnCity = cleanDoc.ReturnCity
            thisDoc.ReturnState = retState
            thisDoc.ReturnZip = retZip
            thisDoc.FileNumber = String.Empty
            thisDoc.OldDocNumber = String.Empty
            thisDoc.Paid = 0.0D
            thisDoc.eVendorID = 0
            thisDoc.ReceivedFrom = cleanDoc.ReceivedFrom
            thisDoc.TitleNumber = String.Empty
            thisDoc.ReleasedBy = String.Empty
            thisDoc.ReceiptID = rcptID
            docList.Add(thisDoc)

            DataController.Documents.StoreDocument(thisDoc)

            ' Must follow StoreDocument. The latest Documents identity becomes docID, and every
            ' later row for this document refers to it.
            sqlDesc = "SELECT IDENT_CURRENT('Documents')"
            sqlComm.CommandText = sqlDesc
            docID = CInt(sqlComm.ExecuteScalar)

            ' The document number goes through SqlSafe before it is placed inside the quoted SQL
            ' literal. AttachmentID is stored as an empty string.
            sqlDesc = "INSERT INTO ConversionKey ([DocID], [DocumentID], [AttachmentID]) VALUES (" & docID & ", '" & modConversion.SqlSafe(docNumber) & "', '')"
            sqlComm.CommandText = sqlDesc
            sqlComm.ExecuteNonQuery()

            eventLogs = New List(Of Domain.EventLog)

            'Add the event log
            eventDoc = New Domain.EventLog
            eventDoc.Title = "Converted"
            eventDoc.Details = "Document " & docNumber & " was converted into Document Pro."
            eventDoc.ItemType = EventLogItemType.DocumentEvent
            ' The event time is built from the long time and short date strings and parsed back
            ' with CDate, so it carries whole seconds only.
            eventDoc.EventDateTime = CDate(Now.ToLongTimeString & " " & Now.ToShortDateString)
            eventDoc.UserID = 1
            eventDoc.ItemID = docID
            eventDoc.WorkStation = GetMachineName()
            eventLogs.Add(eventDoc)

            ' The "Created" event uses dtCreated, the time the row was converted, because the
            ' source row supplies no creation time.
            eventNew = New Domain.EventLog
            eventNew.Title = "Created"
            eventNew.Details = "Document " & docNumber & " created."
            eventNew.ItemType = EventLogItemType.DocumentEvent
            eventNew.EventDateTime = dtCreated
            eventNew.ItemID = docID
            eventNew.UserID = 1
            eventNew.WorkStation = GetMachineName()
            eventLogs.Add(eventNew)

            'update the event log
            If modCount > 0 Then
                eventDoc = New Domain.EventLog
                eventDoc.Title = "Modified"
                eventDoc.Details = "Document " & docNumber & " was modified."
                eventDoc.ItemType = EventLogItemType.DocumentEvent
                eventDoc.EventDateTime = dtCreated
                eventDoc.ItemID = docID
                eventDoc.UserID = 1
                eventDoc.WorkStation = String.Empty
                    eventLogs.Add(eventDoc)
            End If

            ' All events for the document are stored together, once docID is known, because each
            ' event's ItemID is that ID.
            DataController.EventLogProvider.StoreEventLogs(eventLogs)

            'add the instrument
            instID = GetInstIDByCode(conDest, code)
            If instID = 0 Then
                'since there is no instID, add a new instrument.
                theInst = New Instrument
                theInst.Name = code
                theInst.Code = code
                theInst.BookTypeID = 0
                theInst.Party1 = String.Empty
                theInst.Party2 = String.Empty
                DataController.Instruments.StoreInstrument(theInst)
                instID = GetInstIDByCode(conDest, code)
                WriteLogEntry(docNumber & "> Instrument not found. Added new instrument using code " & code & " for the name and code fields.")
            End If

            instBook = String.Empty
            ' Book and page are kept as text, with DBNull becoming an empty string.
            If Not IsDBNull(drCur.Item("BookNumber")) Then
                instBook = drCur.Item("BookNumber") & String.Empty
            End If

            instPg = String.Empty
            If Not IsDBNull(drCur.Item("PageNumber")) Then
                instPg = drCur.Item("PageNumber") & String.Empty
            End If

            ' The link row ties the new document to its instrument along with the source book and
            ' page.
            docInst = New Domain.DocumentInstrument
            docInst.DocumentId = docID
            docInst.InstrumentId = instID
            docInst.Book = instBook
            docInst.Page = instPg
            DataController.DocumentInstruments.StoreDocumentInstrument(docInst)

            'if the amount is missing or zero there is no need to add a receipt
            If amt > 0 Then
                'insert the receipt item
                receiptItems = New List(Of ReceiptItem)
                recItem = New ReceiptItem
                recItem.ReceiptID = rcptID
                recItem.DocID = docID
                recItem.InstrumentID = instID
                recItem.ChargeTotal = amt
                receiptItems.Add(recItem)
                ' Must run after the receipt and document exist, because the item carries both
                ' IDs. The following IDENT_CURRENT read then takes this item's ID for the
                ' transactions.
                DataController.receiptitem.StoreReceiptItems(receiptItems)

                sqlDesc = "SELECT IDENT_CURRENT('ReceiptItems')"
                sqlComm.CommandText = sqlDesc
                receiptitemid = CInt(sqlComm.ExecuteScalar)

                transactions = New List(Of Transaction)
                ' The two transactions cancel each other out: a charge of minus the total on
                ' account 1 and a cash payment of plus the total on account 0. A total of 25 gives
                ' -25 and +25.
                t = New Transaction
                t.ReceiptID = rcptID
                t.ReceiptItemID = receiptitemid
                t.DocID = docID
                t.AccountID = 1
                t.Amount = amt * -1
                t.PaymentType = "Charge"
                transactions.Add(t)

                t = New Transaction
                t.ReceiptID = rcptID
                t.ReceiptItemID = receiptitemid
                t.DocID = docID
                t.AccountID = 0
                t.Amount = amt
                t.PaymentType = "Cash"
                transactions.Add(t)

                DataController.transaction.StoreTransactions(transactions)
            End If

            ' Lets the form process pending messages, such as the status text set by UpdateStatus,
            ' between rows of this long-running loop.
            System.Windows.Forms.Application.DoEvents()
        End While

        ' Only the reader and the commands created here are released. The two connections stay
        ' open for the caller.
        drCur.Close()
        comm.Dispose()
        dscomm.Dispose()
        sqlComm.Dispose()
    End Sub

End Class
