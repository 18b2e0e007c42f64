' Migrates title transactions from an OLE DB clerk source into the SQL Server document store,
' creating one destination document for each source row whose ReceivingNumber starts with "12-".
' For each row, raw column values are gathered into a list of typed DirtyFieldData entries,
' DocumentTextCleaner.Clean turns that list into a CleanedUpDocument, and the cleaned values plus
' a few raw ones fill the Document stored through DataController. After each store, the new
' identity is read back with IDENT_CURRENT and reused to link the other records. These are the
' ConversionKey row, the Converted and Created event logs, and the DocumentInstrument link; when
' the transaction total is positive, they also include a receipt, its single receipt item and a
' balancing pair of transactions. The source reader stays open for the whole loop while a second
' command on the same source connection fetches each row's item descriptions.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports ConversionStorage
Imports ConversionStorage.Domain
Imports ConversionStorage.Domain.Document

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the whole conversion in one pass over a data reader. ExecuteReader and the
    ''' ExecuteScalar calls need conSrc and conDest already open, and neither connection is closed
    ''' here, so the caller owns both.
    ''' </summary>
    Public Sub ConvertTitleDocs(ByVal conSrc As OleDbConnection, ByVal conDest As SqlConnection)
        Dim cmdSrc As New OleDbCommand
        Dim cmdSrc2 As New OleDbCommand
        Dim cmdDest As New SqlCommand
        Dim dadSrc As New OleDbDataAdapter
        Dim dtSrc As New DataTable
        Dim intTotalRecords As Integer

        Dim strSQL As String

        Dim strDepartment As String
        Dim intDeptID As Integer

        Dim drSrc As OleDbDataReader

        Dim doc As CleanedUpDocument

        Dim evImport As EventLog
        Dim evCreate As EventLog

        Dim dirtyData As DirtyFieldData
        Dim originalDataList As List(Of DirtyFieldData)

        Dim dbDoc As Document
        Dim dbDocIns As DocumentInstrument
        Dim docList As List(Of Document)

        Dim dtCreation As DateTime
        Dim dtModified As DateTime

        Dim dtSrc2 As DataTable
        Dim dValidateDate As Date? = Nothing


        Dim intDocID As Integer

#Region " Declare Field Variables "
        Dim intUserID As Integer
        Dim intTransactionID As Integer
        Dim intPages As Integer
        Dim strDocNumber As String
        Dim strDocDate As String
        Dim strReceiptNumber As String = String.Empty

#End Region

        ' cmdSrc and cmdSrc2 share conSrc, so the per-row item queries run on the same connection
        ' that holds the open reader.
        cmdSrc.Connection = conSrc
        cmdSrc2.Connection = conSrc
        cmdDest.Connection = conDest

        ' Resets the form-level mWarning flag at the start of each run.
        mWarning = False

        ' The key table, which stores the doc pro key values, is created only when missing, so
        ' reruns append to the existing key rows instead of replacing them.
        CreateKeyTable(conDest)

        strDepartment = cboDepartments.Text
        ' The department is looked up once from the combo box text, so a single department ID is
        ' applied to every converted document.
        intDeptID = GetDepartmentID(conDest, strDepartment)

        ' ReceivingNumber is text, so ORDER BY sorts it as strings: "12-10" comes before "12-9",
        ' and documents are inserted and receive their identity values in that order.
        strSQL = _
            "SELECT * FROM TBL_TRANSACTIONS_CLERK " & _
            "WHERE ReceivingNumber LIKE '12-%' " & _
            "ORDER BY ReceivingNumber"

        cmdSrc.CommandText = strSQL
        dadSrc.SelectCommand = cmdSrc
        ' The same query runs twice. This fill supplies the row count in intTotalRecords, while
        ' the reader below drives the conversion.
        dadSrc.Fill(dtSrc)
        intTotalRecords = dtSrc.Rows.Count

        drSrc = cmdSrc.ExecuteReader

        ' Each iteration builds a fresh originalDataList, so no field values carry over from the
        ' previous row.
        While drSrc.Read
            originalDataList = New List(Of DirtyFieldData)

            strDocNumber = String.Empty

            If Not IsDBNull(drSrc("ReceivingNumber")) Then
                strDocNumber = Trim(CStr(drSrc("ReceivingNumber")))
            End If

            ' A null or blank number falls back to "C-" plus the TransactionID, so TransactionID
            ' 57 gives "C-57". A null TransactionID makes Val return 0, giving "C-0".
            If String.IsNullOrEmpty(strDocNumber) Then
                Dim number As Integer = CInt(Val(drSrc("TransactionID") & ""))
                strDocNumber = "C-" & number.ToString()
            End If
            ' Pads the digits after "12-" to seven places when the whole number is at most ten
            ' characters. "12-345" becomes "12-0000345", a ten-character number is left as it is,
            ' and longer numbers pass unchanged.
            If strDocNumber.StartsWith("12-") AndAlso strDocNumber.Length() <= 10 Then
                strDocNumber = Microsoft.VisualBasic.Left(strDocNumber, 3) & strDocNumber.Substring(3, strDocNumber.Length() - 3).PadLeft(7, "0"c)
            End If

            ' Each entry carries the raw value as a string together with its field name and the
            ' type it should be read as. The complete list goes to DocumentTextCleaner.Clean once
            ' all columns are read.
            dirtyData = New DirtyFieldData
            dirtyData.DataType = ConvertedDataType.String
            dirtyData.FieldName = "DocNumber"
            dirtyData.SingleValue = strDocNumber
            originalDataList.Add(dirtyData)

            Dim strDocDateName As String = "InstrumentDate"
            strDocDate = String.Empty

            ' Unlike the record date, the instrument date is not checked with IsDate here, so an
            ' empty or unparseable value is passed on as it is.
            If Not IsDBNull(drSrc(strDocDateName)) Then
                strDocDate = Trim(CStr(drSrc(strDocDateName)))
            End If

            dirtyData = New DirtyFieldData
            dirtyData.DataType = ConvertedDataType.Date
            dirtyData.FieldName = "DocumentDate"
            dirtyData.SingleValue = strDocDate
            originalDataList.Add(dirtyData)

            Dim recordDateName As String = "ReceivingDate"
            Dim recordDefaultDate As String = "1/1/1900"

            ' A null ReceivingDate leaves RecordDate empty. A present but blank or unparseable one
            ' becomes the 1/1/1900 default, and a valid one is rebuilt as its date part, a space
            ' and its time part, e.g. "3/5/2012 2:30:00 PM".
            Dim strRecordDate As String = String.Empty
            If Not IsDBNull(drSrc(recordDateName)) Then
                strRecordDate = Trim(CStr(drSrc(recordDateName)))

                If Not String.IsNullOrEmpty(strRecordDate) AndAlso IsDate(strRecordDate) Then
                    strRecordDate = DateValue(Trim(CStr(drSrc(recordDateName)))) & " " & TimeValue(Trim(CStr(drSrc(recordDateName))))
                Else
                    strRecordDate = DateValue(recordDefaultDate)
                End If
            End If


            dirtyData = New DirtyFieldData
            dirtyData.DataType = ConvertedDataType.Date
            dirtyData.FieldName = "RecordDate"
            dirtyData.SingleValue = strRecordDate
            originalDataList.Add(dirtyData)


            Dim strReceivedFromName As String = "ReceiveFrom"
            Dim strReceivedFromValue As String = String.Empty
            ' The column-name check passes for every non-empty constant. Here the entry is added
            ' after the If, so blanking the name still sends an empty ReceivedFrom value rather
            ' than omitting the field.
            If Not String.IsNullOrEmpty(strReceivedFromName) Then
                If Not IsDBNull(drSrc(strReceivedFromName)) Then
                    strReceivedFromValue = Trim(CStr(drSrc(strReceivedFromName)))
                End If
            End If

            dirtyData = New DirtyFieldData
            dirtyData.DataType = ConvertedDataType.String
            dirtyData.FieldName = "ReceivedFrom"
            dirtyData.SingleValue = strReceivedFromValue
            originalDataList.Add(dirtyData)

            ' The three source return lines shift down one field: ReturnTo1 feeds ReturnTo,
            ' ReturnTo2 feeds ReturnAdd1 and ReturnTo3 feeds ReturnAdd2.
            Dim strReturnToName As String = "ReturnTo1"
            Dim strReturnToValue As String = String.Empty
            If Not String.IsNullOrEmpty(strReturnToName) Then
                If Not IsDBNull(drSrc(strReturnToName)) Then
                    strReturnToValue = Trim(CStr(drSrc(strReturnToName)))
                End If
            End If


            dirtyData = New DirtyFieldData
            dirtyData.DataType = ConvertedDataType.String
            dirtyData.FieldName = "ReturnTo"
            dirtyData.SingleValue = strReturnToValue
            originalDataList.Add(dirtyData)

            Dim strReturnToName2 As String = "ReturnTo2"
            Dim strReturnToValue2 As String = String.Empty
            If Not String.IsNullOrEmpty(strReturnToName2) Then
                If Not IsDBNull(drSrc(strReturnToName2)) Then
                    strReturnToValue2 = Trim(CStr(drSrc(strReturnToName2)))
                End If
            End If


            dirtyData = New DirtyFieldData
            dirtyData.DataType = ConvertedDataType.String
            dirtyData.FieldName = "ReturnAdd1"
            dirtyData.SingleValue = strReturnToValue2
            originalDataList.Add(dirtyData)

            Dim strReturnToName3 As String = "ReturnTo3"
            Dim strReturnToValue3 As String = String.Empty
            If Not String.IsNullOrEmpty(strReturnToName3) Then
                If Not IsDBNull(drSrc(strReturnToName3)) Then
                    strReturnToValue3 = Trim(CStr(drSrc(strReturnToName3)))
                End If
            End If

            dirtyData = New DirtyFieldData
            dirtyData.DataType = ConvertedDataType.String
            dirtyData.FieldName = "ReturnAdd2"
            dirtyData.SingleValue = strReturnToValue3
            originalDataList.Add(dirtyData)

            ' For city, state and zip the entry is added inside the If, so with these blank column
            ' names no ReturnCity, ReturnState or ReturnZip entry reaches the cleaner at all.
            Dim strReturnCityName As String = ""
            Dim strReturnCityValue As String = String.Empty
            If Not String.IsNullOrEmpty(strReturnCityName) Then
                If Not IsDBNull(drSrc(strReturnCityName)) Then
                    strReturnCityValue = Trim(CStr(drSrc(strReturnCityName)))
                End If
                dirtyData = New DirtyFieldData
                dirtyData.DataType = ConvertedDataType.String
                dirtyData.FieldName = "ReturnCity"
                dirtyData.SingleValue = strReturnCityValue
                originalDataList.Add(dirtyData)
            End If

            Dim strReturnStateName As String = ""
            Dim strReturnStateValue As String = String.Empty
            If Not String.IsNullOrEmpty(strReturnStateName) Then
                If Not IsDBNull(drSrc(strReturnStateName)) Then
                    strReturnStateValue = Trim(CStr(drSrc(strReturnStateName)))
                End If
                dirtyData = New DirtyFieldData
                dirtyData.DataType = ConvertedDataType.String
                dirtyData.FieldName = "ReturnState"
                dirtyData.SingleValue = strReturnStateValue
                originalDataList.Add(dirtyData)
            End If

            Dim strReturnZipName As String = ""
            Dim strReturnZipValue As String = String.Empty
            If Not String.IsNullOrEmpty(strReturnZipName) Then
                If Not IsDBNull(drSrc(strReturnZipName)) Then
                    strReturnZipValue = Trim(CStr(drSrc(strReturnZipName)))
                End If
                dirtyData = New DirtyFieldData
                dirtyData.DataType = ConvertedDataType.String
                dirtyData.FieldName = "ReturnZip"
                dirtyData.SingleValue = strReturnZipValue
                originalDataList.Add(dirtyData)
            End If

            ' With userName blank, every document gets the "docupro" user value and a user ID of
            ' 1. A column name here would instead look the ID up with GetUserID, and a null in
            ' that column would look up "docupro".
            Dim userName As String = ""
            Dim userValue As String = String.Empty
            If Not String.IsNullOrEmpty(userName) Then
                If Not IsDBNull(drSrc(userName)) Then
                    userValue = (drSrc(userName) & String.Empty)
                Else
                    userValue = "docupro"
                End If
                intUserID = GetUserID(conDest, userValue)
            Else
                userValue = "docupro"
                intUserID = 1
            End If

            dirtyData = New DirtyFieldData
            dirtyData.DataType = ConvertedDataType.Numeric
            dirtyData.FieldName = "UserID"
            dirtyData.SingleValue = CType(intUserID, String)
            originalDataList.Add(dirtyData)

            ' strItemIDValue keeps the raw trimmed ItemID and is reused later for the instrument
            ' lookup, so that lookup sees the source code rather than the cleaned InstrumentCode.
            ' A null ItemID leaves it empty.
            Dim strItemIDName As String = "ItemID"
            Dim strItemIDValue As String = String.Empty
            If Not String.IsNullOrEmpty(strItemIDName) Then
                If Not IsDBNull(drSrc(strItemIDName)) Then
                    strItemIDValue = Trim(CStr(drSrc(strItemIDName)))
                End If
                dirtyData = New DirtyFieldData
                dirtyData.DataType = ConvertedDataType.Numeric
                dirtyData.FieldName = "InstrumentCode"
                dirtyData.SingleValue = strItemIDValue
                originalDataList.Add(dirtyData)
            End If
            Dim strInstrumentName As String = ""
            Dim strInstrumentValue As String = String.Empty
            If Not String.IsNullOrEmpty(strInstrumentName) Then
                If Not IsDBNull(drSrc(strInstrumentName)) Then
                    strInstrumentValue = Trim(CStr(drSrc(strInstrumentName)))
                End If
                dirtyData = New DirtyFieldData
                dirtyData.DataType = ConvertedDataType.String
                dirtyData.FieldName = "InstrumentName"
                dirtyData.SingleValue = strInstrumentValue
                originalDataList.Add(dirtyData)
            End If

            Dim strLienAmountName As String = "LienAmount"
            Dim strLienAmountValue As String = String.Empty
            Dim decConsideration As Decimal = 0D

            If Not String.IsNullOrEmpty(strLienAmountName) Then
                If Not IsDBNull(drSrc(strLienAmountName)) Then
                    strLienAmountValue = Trim(CStr(drSrc(strLienAmountName)))
                    ' Val reads only the leading numeric part: "1500.50" gives 1500.5, "1,500"
                    ' gives 1 and "$1,500" gives 0. A null amount keeps the 0 default.
                    decConsideration = CDec(Val(strLienAmountValue & String.Empty))
                End If
            End If

            dirtyData = New DirtyFieldData
            dirtyData.DataType = ConvertedDataType.Numeric
            dirtyData.FieldName = "Consideration"
            dirtyData.SingleValue = CType(decConsideration, String)
            originalDataList.Add(dirtyData)

            Dim strNotesName As String = "Notes"
            ' Val maps a null TransactionID to 0, and as an integer the ID is concatenated
            ' directly into the items query.
            intTransactionID = CInt(Val(drSrc("TransactionID") & ""))
            Dim strAllNotes As String = String.Empty

            dtSrc2 = New DataTable

            strSQL = "SELECT Description FROM tbl_TransactionItems_CLERK" & _
                    " WHERE TransactionID = " & intTransactionID
            cmdSrc2.CommandText = strSQL
            ' The same adapter is pointed at cmdSrc2, so it now fills from the per-transaction
            ' query instead of the main select.
            dadSrc.SelectCommand = cmdSrc2
            dadSrc.Fill(dtSrc2)

            ' Item descriptions are joined with line breaks in the order the query returns them,
            ' and the row's own Notes column is appended last. Descriptions "A" and "B" with Notes
            ' "C" give A, B and C on three lines. Null descriptions are skipped without adding a
            ' blank line.
            For Each row In dtSrc2.Rows
                If Not IsDBNull(row("Description")) Then
                    If String.IsNullOrEmpty(strAllNotes) Then
                        strAllNotes &= Trim(CStr(row("Description")))
                    Else
                        strAllNotes &= Environment.NewLine & Trim(CStr(row("Description")))
                    End If
                End If
            Next row
            dtSrc2.Clear()

            If Not String.IsNullOrEmpty(strNotesName) Then
                If Not IsDBNull(drSrc(strNotesName)) Then
                    If String.IsNullOrEmpty(strAllNotes) Then
                        strAllNotes &= Trim(CStr(drSrc(strNotesName)))
                    Else
                        strAllNotes &= Environment.NewLine & Trim(CStr(drSrc(strNotesName)))
                    End If
                End If
            End If

            dirtyData = New DirtyFieldData
            dirtyData.DataType = ConvertedDataType.String
            dirtyData.FieldName = "Notes"
            dirtyData.SingleValue = strAllNotes
            originalDataList.Add(dirtyData)

            Dim strPagecountName As String = ""
            ' With no page-count column named, every document is stored with one page.
            intPages = 1
            If Not String.IsNullOrEmpty(strPagecountName) Then
                If Not IsDBNull(drSrc(strPagecountName)) Then
                    intPages = CType(Val(drSrc(strPagecountName) & String.Empty), Integer)
                End If
            End If

            'Return Date
            Dim strReturnDateName As String = "ReturnDate"
            Dim strReturnDateValue As String = String.Empty
            ' Only a value that IsDate accepts is kept, reduced by DateValue to its date part. A
            ' null or unparseable ReturnDate stays an empty string.
            If Not String.IsNullOrEmpty(strReturnDateName) Then
                If Not IsDBNull(drSrc(strReturnDateName)) Then
                    If IsDate(drSrc(strReturnDateName)) Then
                        strReturnDateValue = CStr(DateValue(CStr(drSrc(strReturnDateName))))
                    End If

                End If
            End If

            dirtyData = New DirtyFieldData
            dirtyData.DataType = ConvertedDataType.Date
            dirtyData.FieldName = "ReturnDate"
            dirtyData.SingleValue = strReturnDateValue
            originalDataList.Add(dirtyData)

            ' From here on the document fields come from the cleaned doc, while the status line,
            ' log entries, key row and event text still use the raw strDocNumber.
            doc = DocumentTextCleaner.Clean(originalDataList)
            UpdateStatus("Converting doc " & strDocNumber, False)


            Dim dTransactionTotal As Decimal = 0
            If Not IsDBNull(drSrc("TransactionTotal")) Then
                dTransactionTotal = CDec(Val(drSrc("TransactionTotal") & ""))
            End If
            Dim intNewReceiptID As Integer = 0
            strReceiptNumber = String.Empty

            ' Only a positive TransactionTotal gets a receipt. Otherwise intNewReceiptID stays 0,
            ' and that 0 is stored as the document's ReceiptID.
            If dTransactionTotal > 0 Then
                ' Numbering continues from the destination's current receipt count, so 41 existing
                ' receipts give "CO000042" and reruns keep counting upward.
                Dim receiptCount As Integer = GetReceiptCount(conDest) + 1

                strReceiptNumber = "CO" & receiptCount.ToString.PadLeft(6, "0"c)

                Dim dbReceipt As New Receipt
                dbReceipt.ReceiptNumber = strReceiptNumber
                dbReceipt.ReceiptDateTime = doc.RecordDateTime
                dbReceipt.Memo = String.Empty
                dbReceipt.CustomeriD = 0
                dbReceipt.CustomerName = String.Empty
                dbReceipt.Amount = dTransactionTotal
                DataController.receipt.StoreReceipt(dbReceipt)
                'Get the receiptID for future use
                strSQL = "SELECT IDENT_CURRENT('Receipts')"
                cmdDest.CommandText = strSQL
                intNewReceiptID = CInt(Val(cmdDest.ExecuteScalar() & ""))

            End If

            ' Both stamps are the current local time, taken by separate Now calls. They become
            ' DateCreated, DateModified and the Created event time.
            dtCreation = DateTime.Now.Date + DateTime.Now.TimeOfDay
            dtModified = DateTime.Now.Date + DateTime.Now.TimeOfDay

            Dim intIsModified As Integer = 0

            'Check and validate return state and return zipcode before creating the document class
            Dim strReturnState As String = doc.ReturnState
            Dim strReturnZipcode As String = doc.ReturnZip

            'Validate state
            If strReturnState.Length <> 2 Then
                strReturnState = GetStateAbbrev(conDest, strReturnState)
                If strReturnState = "" Then
                    WriteLogEntry(strDocNumber & "> invalid return state " & doc.ReturnState)
                End If
            End If

            'Validate zipcode
            If strReturnZipcode.Length > 10 Then
                WriteLogEntry(strDocNumber & "> truncating return zip " & strReturnZipcode)
                strReturnZipcode = strReturnZipcode.Substring(0, 10)
            End If

            docList = New List(Of Document)

            dbDoc = New Document
            dbDoc.DocNum = doc.DocNumber
            dbDoc.DocDate = doc.DocDate
            dbDoc.RecDateTime = doc.RecordDateTime
            dbDoc.DeptID = intDeptID
            dbDoc.Consideration = doc.Consideration
            dbDoc.Notes = doc.Notes
            dbDoc.CreatorID = doc.UserID
            dbDoc.DateCreated = dtCreation
            dbDoc.DateModified = dtModified
            dbDoc.DateReturned = doc.ReturnDate
            ' dValidateDate is not assigned in the loop, so DateValidated is stored as Nothing.
            dbDoc.DateValidated = dValidateDate
            dbDoc.Pages = intPages
            dbDoc.CustID = 0
            dbDoc.UCCDesc = String.Empty
            dbDoc.ReturnTo = doc.ReturnTo
            dbDoc.ReturnAddress1 = doc.ReturnAdd1
            dbDoc.ReturnAddress2 = doc.ReturnAdd2
            dbDoc.ReturnCity = doc.ReturnCity
            dbDoc.ReturnState = strReturnState
            dbDoc.ReturnZip = strReturnZipcode
            dbDoc.FileNumber = String.Empty
            dbDoc.OldDocNumber = String.Empty
            dbDoc.Paid = 0D
            dbDoc.eVendorID = 0
            dbDoc.ReceivedFrom = doc.ReceivedFrom
            dbDoc.TitleNumber = String.Empty
            dbDoc.ReleasedBy = String.Empty
            ' Ties the document to the receipt created above, or to 0 when there was none.
            dbDoc.ReceiptID = intNewReceiptID

            docList.Add(dbDoc)
            DataController.Documents.StoreDocument(dbDoc)

            'Get the DocID of the saved document.
            strSQL = "SELECT IDENT_CURRENT('Documents')"
            cmdDest.CommandText = strSQL
            ' As with receipts, the identity is read right after StoreDocument. intDocID then keys
            ' the key-table row, the events, the instrument link, the receipt item and the
            ' transactions.
            intDocID = CInt(cmdDest.ExecuteScalar())

            'Log the ID in our key table.
            strSQL = "INSERT INTO ConversionKey ([DocID], [DocumentID], [AttachmentID]) VALUES (" & _
                    intDocID & ", '" & modConversion.SqlSafe(strDocNumber) & "', '')"
            cmdDest.CommandText = strSQL
            cmdDest.ExecuteNonQuery()

            'Create the event log entries for later import.
            Dim lsEvents As New List(Of EventLog)
            'Create the first event entry for the conversion of the doc.
            evImport = New EventLog
            evImport.Title = "Converted"
            evImport.Details = "Document " & strDocNumber & " was converted into Document Pro."
            evImport.ItemType = EventLog.DefinedType.DocItm
            ' The Converted event time is the moment of conversion, rebuilt from the long time and
            ' short date strings through CDate. The Created event uses dtCreation instead.
            evImport.EventDateTime = CDate(Now.ToLongTimeString & " " & Now.ToShortDateString)
            evImport.UserID = 1
            evImport.ItemID = intDocID
            evImport.WorkStation = GetMachineName()
            lsEvents.Add(evImport)

            'Create the second event entry for the creation of the doc.
            evCreate = New EventLog
            evCreate.Title = "Created"
            evCreate.Details = "Document " & strDocNumber & " created."
            evCreate.ItemType = EventLog.DefinedType.DocItm
            evCreate.EventDateTime = dtCreation
            evCreate.ItemID = intDocID
            evCreate.UserID = 1
            evCreate.WorkStation = GetMachineName()
            lsEvents.Add(evCreate)

            'Create the third event entry if the item has been modified
            If intIsModified > 0 Then
                Dim evModified As EventLog = New EventLog()
                evModified.Title = "Modified"
                evModified.Details = "Document " & strDocNumber & " was modified."
                evModified.ItemType = EventLog.DefinedType.DocItm
                evModified.EventDateTime = dtCreation
                evModified.ItemID = intDocID
                evModified.UserID = 1
                evModified.WorkStation = String.Empty
                lsEvents.Add(evModified)
            End If

            ' All events for the document are stored in one call, after the document ID is known.
            DataController.EventLogProvider.StoreEventLogs(lsEvents)

            'Check and create a new instrument if the doc has no instrument 
            Dim intInstID As Integer = GetInstIDByCode(conDest, strItemIDValue)

            If intInstID = 0 Then
                Dim dbInst As Instrument = New Instrument
                dbInst.Name = strItemIDValue
                dbInst.Code = strItemIDValue
                dbInst.BookTypeID = 0
                dbInst.Party1 = String.Empty
                dbInst.Party2 = String.Empty
                DataController.Instruments.StoreInstrument(dbInst)
                intInstID = GetInstIDByCode(conDest, strItemIDValue)
                WriteLogEntry(strDocNumber & "> Instrument not found. Added new " & _
                    "instrument using code " & strItemIDValue & " for the name and code fields.")
            End If

            ' Book and page are copied as text from the source row, and null values become empty
            ' strings.
            Dim strBook As String = String.Empty
            If Not IsDBNull(drSrc("BookNumber")) Then
                strBook = drSrc("BookNumber") & String.Empty
            End If
            Dim strPage As String = String.Empty
            If Not IsDBNull(drSrc("PageNumber")) Then
                strPage = drSrc("PageNumber") & String.Empty
            End If

            dbDocIns = New DocumentInstrument
            dbDocIns.DocumentId = intDocID
            dbDocIns.InstrumentId = intInstID
            dbDocIns.Book = strBook
            dbDocIns.Page = strPage

            DataController.DocumentInstruments.StoreDocumentInstrument(dbDocIns)

            'Create receipt items and transactions if the document has a receipt.
            If dTransactionTotal > 0 Then
                Dim dbReceiptItems As List(Of ReceiptItem) = New List(Of ReceiptItem)
                Dim dbReceiptItem As ReceiptItem = New ReceiptItem()

                dbReceiptItem.ReceiptID = intNewReceiptID
                dbReceiptItem.DocID = intDocID
                dbReceiptItem.InstrumentID = intInstID
                dbReceiptItem.ChargeTotal = dTransactionTotal

                dbReceiptItems.Add(dbReceiptItem)
                DataController.receiptitem.StoreReceiptItems(dbReceiptItems)

                Dim intNewReceiptItemID As Integer = 0
                strSQL = "SELECT IDENT_CURRENT('ReceiptItems')"
                cmdDest.CommandText = strSQL
                intNewReceiptItemID = CInt(cmdDest.ExecuteScalar())

                Dim dbTrans As Transaction
                Dim lsTrans As List(Of Transaction) = New List(Of Transaction)

                ' The charge and the cash payment cancel out: a 25.00 total gives -25.00 on
                ' account 1 as "Charge" and +25.00 on account 0 as "Cash".
                dbTrans = New Transaction
                dbTrans.ReceiptID = intNewReceiptID
                dbTrans.ReceiptItemID = intNewReceiptItemID
                dbTrans.DocID = intDocID
                dbTrans.AccountID = 1
                dbTrans.Amount = dTransactionTotal * -1
                dbTrans.PaymentType = "Charge"
                lsTrans.Add(dbTrans)

                dbTrans = New Transaction
                dbTrans.ReceiptID = intNewReceiptID
                dbTrans.ReceiptItemID = intNewReceiptItemID
                dbTrans.DocID = intDocID
                dbTrans.AccountID = 0
                dbTrans.Amount = dTransactionTotal
                dbTrans.PaymentType = "Cash"
                lsTrans.Add(dbTrans)

                DataController.transaction.StoreTransactions(lsTrans)
            End If
            ' Lets the form process pending messages between rows, so status updates repaint
            ' during a long run.
            Application.DoEvents()
        End While

        ' Only the reader and commands are released here; both connections stay open for the
        ' caller.
        drSrc.Close()

        cmdSrc.Dispose()
        cmdSrc2.Dispose()

        cmdDest.Dispose()
    End Sub

End Class
