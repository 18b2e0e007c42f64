' Converts marriage license records from an OLE DB source database into a SQL Server destination,
' one source row at a time. ConvertMarriageLicenses reads each license joined to its officer,
' ceremony type, race and officiant lookups. It gathers the row's raw values into DirtyFieldData
' lists, which MarriageLicenseTextCleaner and MarriagePartyTextCleaner turn into cleaned objects
' that the ConversionStorage data controllers store. A Document, its ConversionKey row, two event
' logs and an instrument index are created only when no index with the same book and page exists.
' The license and both parties are then written for every row, plus parents, witnesses and the
' officiant where the source has names. Each new identity is read back with IDENT_CURRENT right
' after its store and used as the foreign key of the next rows, so the order of the stores within
' a row matters.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Deployment.Application
Imports ConversionStorage.Domain
Imports ConversionStorage.DataController

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Marriage License Conversion Region"

    ''' <summary>
    ''' Both connections must already be open, because ExecuteReader and the destination
    ''' ExecuteScalar and ExecuteNonQuery calls run on them directly and this method never calls
    ''' Open or Close on them. The department is read from cboDepartments once, before the loop, so
    ''' every document created in one run gets the same DeptID. No transaction is opened and no
    ''' exception is caught here. A failure partway through a license leaves that license's earlier
    ''' writes and every previous license in the destination, and the exception reaches the caller.
    ''' </summary>
    Public Sub ConvertMarriageLicenses(ByVal conSrc As System.Data.OleDb.OleDbConnection, ByVal conDest As System.Data.SqlClient.SqlConnection)

        Dim cmdSrc As New OleDbCommand
        ' One SqlCommand serves every destination statement: CommandText is replaced before each
        ' ExecuteScalar or ExecuteNonQuery. It carries no parameters, so each statement is built
        ' as complete text, with string values passed through SqlSafe before they are placed
        ' inside quotes.
        Dim cmdDest As New SqlClient.SqlCommand
        Dim daSrc As New OleDb.OleDbDataAdapter
        Dim drSrc As OleDbDataReader
        Dim dtSrc As New DataTable
        Dim sSQL As String = ""
        ' iExists first holds the DocID of an existing instrument index with the same instrument,
        ' book and page, or 0 when there is none. After a new document is stored it holds that
        ' document's new ID. Either way it is the DocID the Parties lookups and inserts use later
        ' in the same row.
        Dim iExists As Integer = 0
        Dim dtStoreDate As DateTime
        Dim sDepartmentCode As String = ""
        Dim iDeptID As Integer
        Dim sSwornOnDate As String = ""
        Dim sSwornOnTime As String = ""
        ' These are the fallbacks for the recorded date. A sworn-on date that is present but fails
        ' IsDate becomes 1/1/1900, and a missing sworn-on time becomes midnight. Both are assigned
        ' again at the start of every row before use.
        Dim sDefaultDate As String = "1/1/1900"
        Dim sDefaultTime As String = "12:00:00 AM"
        Dim iInstID As Integer = 0
        Dim sDocNumber As String = ""
        Dim sDateString As String = ""

        Dim dtModifiedDate As DateTime

        ' GetDepartmentID resolves the department code shown in the combo box to the destination's
        ' ID; that single ID goes into DeptID of each Document created during this call.
        sDepartmentCode = cboDepartments.Text
        iDeptID = modConversion.GetDepartmentID(conDest, sDepartmentCode)

        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest

        ' Each license's document is keyed in ConversionKey, so the table is created when a run
        ' without Documents finds it missing.
        CreateKeyTable(conDest)

        ' The LEFT JOINs keep every license even when its officer, ceremony type, race or
        ' officiant has no matching lookup row; those columns then come back as DBNull, and the
        ' IsDBNull checks below turn them into empty strings. The bracketed aliases such as
        ' [Ceremony Type], [Bride Race] and [Officiant Title] are the exact names later passed to
        ' drSrc.Item. The race table is joined twice under separate aliases so each party gets its
        ' own race text. The derived table moff attaches each officiant's title text before it is
        ' joined on mld.Officient.
        sSQL = "SELECT mld.*, mo.OfficerTitle AS [Officer], ct.CeremonyType AS [Ceremony Type] , br.Race AS [Bride Race], gr.Race AS [Groom Race] , moff.Name AS Officiant, moff.TitleDisc AS [Officiant Title] FROM tbl_MarriageLicenseData mld LEFT JOIN tbl_lk_MarriageOfficer mo ON mld.OfficerTitle = mo.OfficerID LEFT JOIN tbl_MarriageCeremonyType ct ON mld.CeremonyType = ct.CeremonyTypeID LEFT JOIN tbl_lk_Race br ON mld.BrideRaceID = br.RaceID LEFT JOIN tbl_lk_Race gr ON mld.GroomRaceID = gr.RaceID LEFT JOIN (SELECT tbl_MarriageOfficient.*, tbl_lk_MarriageOfficientTitle.TitleDisc FROM tbl_MarriageOfficient LEFT JOIN tbl_lk_MarriageOfficientTitle ON tbl_MarriageOfficient.TitleID = tbl_lk_MarriageOfficientTitle.TitleID) AS moff ON mld.Officient = moff.OfficientID"
        cmdSrc.CommandText = sSQL
        daSrc.SelectCommand = cmdSrc

        daSrc.Fill(dtSrc)

        drSrc = cmdSrc.ExecuteReader

        ' Each pass converts one source license completely, from its document through its
        ' officiant, before Read moves to the next row. An exception in any step ends the loop and
        ' the method, since the reader is only closed after the loop finishes normally.
        Do While drSrc.Read

            ' In VB a local declared inside a loop body without an initializer keeps its value
            ' from the previous pass, while one declared with an initializer or As New is reset on
            ' every pass. Each uninitialized local here is assigned before it is read, so no value
            ' leaks from one license into the next.
            Dim sBookNumber As String = ""
            Dim sPageNumber As String = ""
            ' Each entry pairs a FieldName and a ConvertedDataType with the raw text read from the
            ' source. The list is handed whole to MarriageLicenseTextCleaner.Clean only after
            ' every license field has been added.
            Dim DirtyMarriageLicFields As New List(Of DirtyFieldData)
            Dim iLicenseRecordID As Integer = Val(drSrc.Item("MarriageLicenseID") & "")
            Dim CleanMarriageLic As CleanedUpMarriageLicense
            Dim DirtyMarriagePartyFields As List(Of DirtyFieldData)


            Dim sSwornOnDateRefined As String
            Dim sSwornOnTimeRefined As String
            Dim sMarriageDateString As String
            Dim sIssueDateString As String
            Dim sReceivedDateString As String
            Dim sCeremonyTypeString As String
            Dim sHowRelatedString As String
            Dim sCeremonyCountyString As String
            Dim sCeremonyCityString As String
            Dim sResidenceStreetString As String
            Dim sResidenceCityString As String
            Dim sResidenceStateString As String
            Dim sResidenceZipString As String


            Dim tempMarriagePartyBride As ConversionStorage.Domain.MarriageParty
            Dim theMarriageParties As List(Of ConversionStorage.Domain.MarriageParty)
            Dim BrideClean As CleanedUpMarriageParty
            Dim GroomClean As CleanedUpMarriageParty

            Dim BrideCounty As String
            Dim BrideBirthPlace As String
            Dim BrideBirthDate As String
            Dim BrideSSN As String
            Dim BrideStreet As String
            Dim BrideCity As String
            Dim BrideState As String
            Dim BridePlaceOfBirth As String
            Dim BrideRace As String
            Dim BrideNumberOfPrevMarriages As String
            Dim BrideDateEnded As String
            Dim BrideReasonEnded As String
            Dim BridePrevMarriageCity As String
            Dim BrideLastName As String
            Dim BrideFirstName As String
            Dim BrideMiddleName As String
            Dim BrideMaidenName As String
            Dim BrideAltLastName As String
            Dim BrideAltFirstName As String
            Dim BrideAltMiddleName As String
            Dim BrideFelonyConvictionState As String
            Dim BrideFelonyLocation As String

            Dim iLicenseID As Integer
            Dim iParentPartyID As Integer = 0

            Dim Bride_s_Father_First_Name As String = ""
            Dim Bride_s_Father_Middle_Name As String = ""
            Dim Bride_s_Father_Last_Name As String = ""
            Dim Bride_s_Father_Name As String = ""
            Dim Bride_s_Father_Pob As String = ""
            Dim Bride_s_Father_Pob_ID As Integer = 0

            Dim Bride_s_Mother_First_Name As String = ""
            Dim Bride_s_Mother_Middle_Name As String = ""
            Dim Bride_s_Mother_Surname As String = ""
            Dim Bride_s_Mother_Name As String = ""
            Dim Bride_s_Mother_Pob As String = ""
            Dim Bride_s_Mother_Pob_ID As Integer = 0

            Dim Groom_s_Father_First_Name As String = ""
            Dim Groom_s_Father_Middle_Name As String = ""
            Dim Groom_s_Father_Last_Name As String = ""
            Dim Groom_s_Father_Name As String = ""
            Dim Groom_s_Father_Pob As String = ""
            Dim Groom_s_Father_Pob_ID As Integer = 0

            Dim Groom_s_Mother_First_Name As String = ""
            Dim Groom_s_Mother_Middle_Name As String = ""
            Dim Groom_s_Mother_Surname As String = ""
            Dim Groom_s_Mother_Name As String = ""
            Dim Groom_s_Mother_Pob As String = ""
            Dim Groom_s_Mother_Pob_ID As Integer = 0

            Dim Witness_1 As String = ""
            Dim Witness_1_City As String = ""
            Dim Witness_1_State As String = ""
            Dim Witness_1_State_ID As Integer = 0

            Dim Witness_2 As String = ""
            Dim Witness_2_City As String = ""
            Dim Witness_2_State As String = ""
            Dim Witness_2_State_ID As Integer = 0

            Dim Officiant As String = ""
            Dim Officiant_First_Name As String = ""
            Dim Officiant_Last_Name As String = ""
            Dim Officiant_Title As String = ""


            Dim iBrideApplicantDBId As Integer = 0
            Dim iGroomApplicantDBId As Integer = 0

            sDocNumber = String.Empty
            Dim tempDocNumber As New DirtyFieldData
            tempDocNumber.DataType = ConvertedDataType.String
            tempDocNumber.FieldName = "DocNumber"
            ' The source MarriageLicenseID, trimmed, becomes the DocNumber field; a null ID leaves
            ' it empty. The same text is what the status line shows for this row.
            If Not IsDBNull(drSrc.Item("MarriageLicenseID")) Then
                sDocNumber = Trim(drSrc.Item("MarriageLicenseID"))
            End If
            tempDocNumber.SingleValue = sDocNumber
            DirtyMarriageLicFields.Add(tempDocNumber)

            sSwornOnDateRefined = "SwornOnDate"
            sSwornOnTimeRefined = "SwornOnTime"
            sDefaultDate = "1/1/1900"
            sDefaultTime = "12:00:00 AM"
            sSwornOnDate = String.Empty
            sSwornOnTime = String.Empty
            ' A present SwornOnTime is parsed by TimeValue and written back with ToLongTimeString,
            ' which drops any date part the stored value carries. For example, a stored 2:30 PM
            ' becomes 2:30:00 PM under a US culture. A null time becomes the 12:00:00 AM default.
            If Not IsDBNull(drSrc.Item(sSwornOnTimeRefined)) Then
                Dim dtTime As Date
                dtTime = TimeValue(drSrc.Item(sSwornOnTimeRefined))
                sSwornOnTime = dtTime.ToLongTimeString
            Else
                sSwornOnTime = sDefaultTime
            End If
            ' A present SwornOnDate that IsDate accepts goes through DateValue, and the resulting
            ' Date is turned back into text by the implicit conversion to String, so its format
            ' follows the current culture. A present value that fails IsDate becomes 1/1/1900. A
            ' null date leaves sSwornOnDate empty, so the recorded value is just a space and the
            ' time, for example " 12:00:00 AM" when both columns are null.
            If Not IsDBNull(drSrc.Item(sSwornOnDateRefined)) Then
                sSwornOnDate = Trim(drSrc.Item(sSwornOnDateRefined))
                If Not String.IsNullOrEmpty(sSwornOnDate) AndAlso IsDate(sSwornOnDate) Then
                    sSwornOnDate = DateValue(Trim(drSrc.Item(sSwornOnDateRefined)))
                Else
                    sSwornOnDate = DateValue(sDefaultDate)
                End If
            End If

            Dim tempRecordedDate As New DirtyFieldData
            tempRecordedDate.DataType = ConvertedDataType.Date
            tempRecordedDate.FieldName = "RecordedDate"
            ' RecordedDate is the date text and time text joined by one space. For example,
            ' 3/5/2001 and 2:30:00 PM give "3/5/2001 2:30:00 PM". It is sent with the Date type,
            ' and the cleaned RecordedDate later fills both the document's RecDateTime and the
            ' license's RecordedDate.
            tempRecordedDate.SingleValue = sSwornOnDate & " " & sSwornOnTime
            DirtyMarriageLicFields.Add(tempRecordedDate)

            ' ApplicationDate reuses the same time text but reads SwornOnDate again without the
            ' IsDate test or the 1/1/1900 fallback. So a date that IsDate rejects reaches the
            ' cleaner here as its raw trimmed text, while RecordedDate above received the
            ' fallback.
            sSwornOnDateRefined = "SwornOnDate"
            sSwornOnDate = String.Empty
            If Not String.IsNullOrEmpty(sSwornOnDateRefined) Then
                If Not IsDBNull(drSrc.Item(sSwornOnDateRefined)) Then
                    sSwornOnDate = Trim(drSrc.Item(sSwornOnDateRefined))
                End If
            End If

            Dim tempApplicationDate As New DirtyFieldData
            tempApplicationDate.DataType = ConvertedDataType.Date
            tempApplicationDate.FieldName = "ApplicationDate"
            tempApplicationDate.SingleValue = sSwornOnDate & " " & sSwornOnTime
            DirtyMarriageLicFields.Add(tempApplicationDate)

            ' The remaining fields follow one pattern. The source column name is put in a
            ' variable, an empty name skips the read, a null column gives an empty string, and any
            ' other value is trimmed before it is added under its target FieldName. The shared
            ' sDateString is cleared before each field, so nothing carries over from the previous
            ' one.
            sMarriageDateString = "DateOfMarriage"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(sMarriageDateString) Then
                If Not IsDBNull(drSrc.Item(sMarriageDateString)) Then
                    sDateString = Trim(drSrc.Item(sMarriageDateString))
                End If
            End If

            Dim tempMarriageDateString As New DirtyFieldData
            tempMarriageDateString.DataType = ConvertedDataType.Date
            tempMarriageDateString.FieldName = "MarriageDate"
            tempMarriageDateString.SingleValue = sDateString
            DirtyMarriageLicFields.Add(tempMarriageDateString)

            sIssueDateString = ""
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(sIssueDateString) Then
                If Not IsDBNull(drSrc.Item(sIssueDateString)) Then
                    sDateString = Trim(drSrc.Item(sIssueDateString))
                End If
            End If

            Dim tempIssueDateString As New DirtyFieldData
            tempIssueDateString.DataType = ConvertedDataType.Date
            tempIssueDateString.FieldName = "IssueDate"
            tempIssueDateString.SingleValue = sDateString
            DirtyMarriageLicFields.Add(tempIssueDateString)

            ' The source DateReceived column feeds the cleaner's ReturnedDate, which later fills
            ' both the document's DateReturned and the license's ReturnedDate.
            sReceivedDateString = "DateReceived"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(sReceivedDateString) Then
                If Not IsDBNull(drSrc.Item(sReceivedDateString)) Then
                    sDateString = Trim(drSrc.Item(sReceivedDateString))
                End If
            End If

            Dim tempReceivedDateString As New DirtyFieldData
            tempReceivedDateString.DataType = ConvertedDataType.Date
            tempReceivedDateString.FieldName = "ReturnedDate"
            tempReceivedDateString.SingleValue = sDateString
            DirtyMarriageLicFields.Add(tempReceivedDateString)

            ' The ceremony type text comes from the joined lookup alias, not from the license
            ' table's CeremonyType ID column. An ID with no matching lookup row therefore reaches
            ' the cleaner as an empty string.
            sCeremonyTypeString = "Ceremony Type"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(sCeremonyTypeString) Then
                If Not IsDBNull(drSrc.Item(sCeremonyTypeString)) Then
                    sDateString = Trim(drSrc.Item(sCeremonyTypeString))
                End If
            End If

            Dim tempCeremonyTypeString As New DirtyFieldData
            tempCeremonyTypeString.DataType = ConvertedDataType.String
            tempCeremonyTypeString.FieldName = "CeremonyType"
            tempCeremonyTypeString.SingleValue = sDateString
            DirtyMarriageLicFields.Add(tempCeremonyTypeString)

            sHowRelatedString = ""
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(sHowRelatedString) Then
                If Not IsDBNull(drSrc.Item(sHowRelatedString)) Then
                    sDateString = Trim(drSrc.Item(sHowRelatedString))
                End If
            End If
            ' The literal NONE, matched exactly and case-sensitively, is treated like a missing
            ' relation and sent as an empty string.
            If String.IsNullOrEmpty(sDateString) Or sDateString = "NONE" Then
                sDateString = String.Empty
            End If

            Dim tempHowRelatedString As New DirtyFieldData
            tempHowRelatedString.DataType = ConvertedDataType.String
            tempHowRelatedString.FieldName = "HowRelated"
            tempHowRelatedString.SingleValue = sDateString
            DirtyMarriageLicFields.Add(tempHowRelatedString)

            sCeremonyCountyString = "WhereMarriedCounty"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(sCeremonyCountyString) Then
                If Not IsDBNull(drSrc.Item(sCeremonyCountyString)) Then
                    sDateString = Trim(drSrc.Item(sCeremonyCountyString))
                End If
            End If

            Dim tempCeremonyCountyString As New DirtyFieldData
            tempCeremonyCountyString.DataType = ConvertedDataType.String
            tempCeremonyCountyString.FieldName = "CeremonyCounty"
            tempCeremonyCountyString.SingleValue = sDateString
            DirtyMarriageLicFields.Add(tempCeremonyCountyString)

            sCeremonyCityString = "WhereMarriedCity"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(sCeremonyCityString) Then
                If Not IsDBNull(drSrc.Item(sCeremonyCityString)) Then
                    sDateString = Trim(drSrc.Item(sCeremonyCityString))
                End If
            End If

            Dim tempCeremonyCityString As New DirtyFieldData
            tempCeremonyCityString.DataType = ConvertedDataType.String
            tempCeremonyCityString.FieldName = "CeremonyCity"
            tempCeremonyCityString.SingleValue = sDateString
            DirtyMarriageLicFields.Add(tempCeremonyCityString)

            ' The license-level residence is taken from the groom's street, city and state
            ' columns. The same columns are read again later for the groom's own party record.
            sResidenceStreetString = "GroomStreet"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(sResidenceStreetString) Then
                If Not IsDBNull(drSrc.Item(sResidenceStreetString)) Then
                    sDateString = Trim(drSrc.Item(sResidenceStreetString))
                End If
            End If

            Dim tempResidenceStreetString As New DirtyFieldData
            tempResidenceStreetString.DataType = ConvertedDataType.String
            tempResidenceStreetString.FieldName = "ResidenceStreet"
            tempResidenceStreetString.SingleValue = sDateString
            DirtyMarriageLicFields.Add(tempResidenceStreetString)

            sResidenceCityString = "GroomCity"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(sResidenceCityString) Then
                If Not IsDBNull(drSrc.Item(sResidenceCityString)) Then
                    sDateString = Trim(drSrc.Item(sResidenceCityString))
                End If
            End If

            Dim tempResidenceCityString As New DirtyFieldData
            tempResidenceCityString.DataType = ConvertedDataType.String
            tempResidenceCityString.FieldName = "ResidenceCity"
            tempResidenceCityString.SingleValue = sDateString
            DirtyMarriageLicFields.Add(tempResidenceCityString)

            sResidenceStateString = "GroomState"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(sResidenceStateString) Then
                If Not IsDBNull(drSrc.Item(sResidenceStateString)) Then
                    sDateString = Trim(drSrc.Item(sResidenceStateString))
                End If
            End If

            Dim tempResidenceStateString As New DirtyFieldData
            tempResidenceStateString.DataType = ConvertedDataType.String
            tempResidenceStateString.FieldName = "ResidenceState"
            tempResidenceStateString.SingleValue = sDateString
            DirtyMarriageLicFields.Add(tempResidenceStateString)

            sResidenceZipString = ""
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(sResidenceZipString) Then
                If Not IsDBNull(drSrc.Item(sResidenceZipString)) Then
                    sDateString = Trim(drSrc.Item(sResidenceZipString))
                End If
            End If

            Dim tempResidenceZipString As New DirtyFieldData
            tempResidenceZipString.DataType = ConvertedDataType.String
            tempResidenceZipString.FieldName = "ResidenceZip"
            tempResidenceZipString.SingleValue = sDateString
            DirtyMarriageLicFields.Add(tempResidenceZipString)

            ' Book and page are kept as trimmed text, empty when null. Together with the
            ' instrument ID they form the key used both to find an existing document below and to
            ' write the instrument index for a new one.
            sBookNumber = String.Empty
            sPageNumber = String.Empty
            If Not IsDBNull(drSrc.Item("BookNumber")) Then
                sBookNumber = Trim(drSrc.Item("BookNumber"))
            End If
            If Not IsDBNull(drSrc.Item("PageNumber")) Then
                sPageNumber = Trim(drSrc.Item("PageNumber"))
            End If

            ' The instrument ID for the code passed to GetInstIDByCode is fetched again on every
            ' row. It is both the InstrumentID filter of the lookup below and the InstrumentId
            ' written into a new index row.
            iInstID = modConversion.GetInstIDByCode(conDest, "47")
            sSQL = "SELECT DocID FROM DocInstruments WHERE InstrumentID = " & iInstID & " AND Book = '" & SqlSafe(sBookNumber) & "' AND Page = '" & SqlSafe(sPageNumber) & "'"
            cmdDest.CommandText = sSQL
            ' ExecuteScalar returns Nothing when no index row matches. Appending an empty string
            ' and applying Val turns that into 0, so iExists is 0 only when no index with this
            ' instrument, book and page is already in the destination. A license whose book and
            ' page match an existing index reuses that index's document.
            iExists = Val(cmdDest.ExecuteScalar & "")

            ' Both timestamps are taken once per license, before cleaning. dtStoreDate becomes
            ' DateCreated and the Created event time, and dtModifiedDate becomes DateModified.
            dtStoreDate = Now.Date + Now.TimeOfDay
            dtModifiedDate = Now.Date + Now.TimeOfDay

            UpdateStatus("Converting marriage license " & sDocNumber, False)

            ' Cleaning runs once per row, after every license field has been collected. The
            ' Document and MarriageLicense values below are read from CleanMarriageLic rather than
            ' from the raw strings; only book and page go in as they were read.
            CleanMarriageLic = MarriageLicenseTextCleaner.Clean(DirtyMarriageLicFields)


            ' A fresh one-item list is made for each row because StoreLicenses takes a list.
            Dim mLicenses As New List(Of ConversionStorage.Domain.MarriageLicense)

            ' The document, its ConversionKey row, its two event logs and its instrument index are
            ' created only for a book and page that had no index. Everything from the
            ' MarriageLicense onward is written for every row, whether the document was new or
            ' already existed.
            If iExists = 0 Then
                ' Fields with no source counterpart are set to empty strings, zero or Nothing, and
                ' CreatorID 1 and Pages 1 are fixed for every converted license. DocNum is the
                ' cleaned license number, and DocDate comes from the cleaned ApplicationDate.
                Dim tempDoc As Document = New Document()
                tempDoc.DocNum = CleanMarriageLic.LicenseNumber
                tempDoc.DocDate = CleanMarriageLic.ApplicationDate
                tempDoc.RecDateTime = CleanMarriageLic.RecordedDate
                tempDoc.DeptID = iDeptID
                tempDoc.Consideration = 0
                tempDoc.Notes = String.Empty
                tempDoc.CreatorID = 1
                tempDoc.DateCreated = dtStoreDate
                tempDoc.DateModified = dtModifiedDate
                ' DateReturned uses the cleaned ReturnedDate, built from the source DateReceived
                ' column.
                tempDoc.DateReturned = CleanMarriageLic.ReturnedDate
                tempDoc.DateValidated = Nothing
                tempDoc.Pages = 1
                tempDoc.CustID = 0
                tempDoc.UCCDesc = String.Empty
                tempDoc.ReturnTo = String.Empty
                tempDoc.ReturnAddress1 = String.Empty
                tempDoc.ReturnAddress2 = String.Empty
                tempDoc.ReturnCity = String.Empty
                tempDoc.ReturnState = String.Empty
                tempDoc.ReturnZip = String.Empty
                tempDoc.FileNumber = String.Empty
                tempDoc.OldDocNumber = String.Empty
                tempDoc.Paid = 0
                tempDoc.eVendorID = 0
                tempDoc.ReceivedFrom = String.Empty
                tempDoc.TitleNumber = String.Empty
                tempDoc.ReleasedBy = String.Empty
                tempDoc.ReceiptID = 0

                ' StoreDocument is called as a statement and no value from it is kept, which is
                ' why the new document ID is fetched separately right after.
                ConversionStorage.DataController.Documents.StoreDocument(tempDoc)

                ' IDENT_CURRENT returns the last identity generated for the Documents table by any
                ' session. It therefore names the document just stored only while nothing else
                ' inserts into Documents between StoreDocument and this query. The numeric scalar
                ' is converted implicitly into the Integer iExists, which from here on holds the
                ' new DocID.
                sSQL = "SELECT IDENT_CURRENT('Documents')"
                cmdDest.CommandText = sSQL
                iExists = cmdDest.ExecuteScalar

                'store conversion key so that attachments link to proper documents
                sSQL = "INSERT INTO ConversionKey ([DocID], [DocumentID], [AttachmentID]) VALUES (" & iExists & ", '" & SqlSafe(CleanMarriageLic.LicenseNumber) & "', '')"
                cmdDest.CommandText = sSQL
                cmdDest.ExecuteNonQuery()

                'event logs
                Dim tempEventLogs As New List(Of ConversionStorage.Domain.EventLog)
                ' The Converted entry is stamped with the current time as long-time text followed
                ' by the short date, taken while the log is built. The Created entry below carries
                ' dtStoreDate instead, so the two can differ by the time spent cleaning and
                ' storing.
                Dim tempEventLog As New ConversionStorage.Domain.EventLog
                tempEventLog.Title = "Converted"
                tempEventLog.Details = "Document " & CleanMarriageLic.LicenseNumber & " was converted into Document Pro."
                tempEventLog.ItemType = ConversionStorage.Enum.EventLogItemType.Document
                tempEventLog.EventDateTime = Now.ToLongTimeString & " " & Now.ToShortDateString
                tempEventLog.UserID = 1
                ' ItemID ties both entries to the DocID just read back, and UserID 1 matches the
                ' document's CreatorID.
                tempEventLog.ItemID = iExists
                tempEventLog.WorkStation = GetMachineName()
                tempEventLogs.Add(tempEventLog)

                Dim tempEventLog2 As New ConversionStorage.Domain.EventLog
                tempEventLog2.Title = "Created"
                tempEventLog2.Details = "Document " & CleanMarriageLic.LicenseNumber & " created."
                tempEventLog2.ItemType = ConversionStorage.Enum.EventLogItemType.Document
                tempEventLog2.EventDateTime = dtStoreDate
                tempEventLog2.ItemID = iExists
                tempEventLog2.UserID = 1
                tempEventLog2.WorkStation = GetMachineName()
                tempEventLogs.Add(tempEventLog2)

                ' Both entries are stored in one call, only after the document ID they point to is
                ' known.
                EventLogProvider.StoreEventLogs(tempEventLogs)

                'add the document index
                Dim tempDocInst As New DocumentInstrument
                ' This index row is what the book and page lookup on later rows queries. It
                ' therefore carries the same iInstID and the same book and page text that lookup
                ' compares against.
                tempDocInst.DocumentId = iExists
                tempDocInst.InstrumentId = iInstID
                tempDocInst.Book = sBookNumber
                tempDocInst.Page = sPageNumber

                DocumentInstruments.StoreDocumentInstrument(tempDocInst)


            End If


            ' The license's DocID is looked up by the cleaned license number through GetDocID
            ' instead of reusing iExists.
            Dim tempMarriageLic As ConversionStorage.Domain.MarriageLicense = New ConversionStorage.Domain.MarriageLicense()
            tempMarriageLic.DocID = GetDocID(conDest, CleanMarriageLic.LicenseNumber)
            tempMarriageLic.ReceiptID = 0
            tempMarriageLic.LicenseNumber = CleanMarriageLic.LicenseNumber
            ' IssuedBy, ReceiptID and RecordedDocID have no source values and are set to 0.
            ' IssuedByTitle, MarriageLocation and RecordeByTitle are set to empty strings.
            tempMarriageLic.IssuedBy = 0
            tempMarriageLic.ApplicationDate = CleanMarriageLic.ApplicationDate
            tempMarriageLic.IssuedByCounty = CleanMarriageLic.IssuedByCounty
            tempMarriageLic.CeremonyCounty = CleanMarriageLic.IssuedByCounty
            tempMarriageLic.CeremonyType = CleanMarriageLic.CeremonyType
            tempMarriageLic.RecordedDocID = 0
            ' AreApplicantsRelated and HowRelated come straight from the cleaner. The raw
            ' HowRelated value sent to it was empty whenever the source said NONE.
            tempMarriageLic.AreApplicantsRelated = CleanMarriageLic.AreApplicantsRelated
            tempMarriageLic.HowRelated = CleanMarriageLic.HowRelated
            tempMarriageLic.IssuedByTitle = String.Empty
            tempMarriageLic.MarriageLocation = String.Empty
            tempMarriageLic.CeremonyCity = CleanMarriageLic.CeremonyCity
            tempMarriageLic.CeremonyState = CleanMarriageLic.CeremonyState
            tempMarriageLic.RecordeByTitle = String.Empty
            tempMarriageLic.MarriageDate = CleanMarriageLic.MarriageDate
            tempMarriageLic.ReturnedDate = CleanMarriageLic.ReturnedDate
            tempMarriageLic.ResidenceStreet = CleanMarriageLic.ResidenceStreet
            tempMarriageLic.ResidenceCity = CleanMarriageLic.ResidenceCity
            ' ResidenceState stores the ID that GetStateID returns for the cleaned state text, not
            ' the text itself.
            tempMarriageLic.ResidenceState = GetStateID(conDest, CleanMarriageLic.ResidenceState)
            tempMarriageLic.ResidenceZip = CleanMarriageLic.ResidenceZip
            tempMarriageLic.RecordedDate = CleanMarriageLic.RecordedDate
            mLicenses.Add(tempMarriageLic)

            ConversionStorage.DataController.MarriageLicense.StoreLicenses(mLicenses)

            ' This follows the same IDENT_CURRENT rule as Documents above. iLicenseID becomes the
            ' LicenseID of both parties, both witnesses and the officiant row. It has to be read
            ' right after StoreLicenses, before anything else inserts into MarriageLicenses.
            sSQL = "SELECT IDENT_CURRENT('MarriageLicenses')"
            cmdDest.CommandText = sSQL
            iLicenseID = Val(cmdDest.ExecuteScalar & "")


            ' A new field list is started for the bride. The groom gets his own list later, so the
            ' two parties never share entries.
            DirtyMarriagePartyFields = New List(Of DirtyFieldData)

            'storing Dirty Fields for the BRIDE
            BrideCounty = "BrideCounty"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(BrideCounty) Then
                If Not IsDBNull(drSrc.Item(BrideCounty)) Then
                    sDateString = Trim(drSrc.Item(BrideCounty))
                End If
            End If

            ' Party fields use FieldName keys that differ from the source column names. For
            ' example, BrideCounty is sent as ResidenceCounty, and the cleaned County later fills
            ' the party's ResidenceCounty.
            Dim BrideCounty_ As New DirtyFieldData
            BrideCounty_.DataType = ConvertedDataType.String
            BrideCounty_.FieldName = "ResidenceCounty"
            BrideCounty_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(BrideCounty_)

            BrideBirthPlace = "BrideBirthPlace"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(BrideBirthPlace) Then
                If Not IsDBNull(drSrc.Item(BrideBirthPlace)) Then
                    sDateString = Trim(drSrc.Item(BrideBirthPlace))
                End If
            End If

            Dim BrideBirthPlace_ As New DirtyFieldData
            BrideBirthPlace_.DataType = ConvertedDataType.String
            BrideBirthPlace_.FieldName = "BirthPlace"
            BrideBirthPlace_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(BrideBirthPlace_)

            BrideBirthDate = "BrideBirthDate"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(BrideBirthDate) Then
                If Not IsDBNull(drSrc.Item(BrideBirthDate)) Then
                    sDateString = Trim(drSrc.Item(BrideBirthDate))
                End If
            End If

            Dim BrideBirthDate_ As New DirtyFieldData
            BrideBirthDate_.DataType = ConvertedDataType.Date
            BrideBirthDate_.FieldName = "DOB"
            BrideBirthDate_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(BrideBirthDate_)

            ' The SSN goes to the cleaner as trimmed text; the party later stores BrideClean.SSN
            ' rather than this raw value.
            BrideSSN = "BrideSSN"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(BrideSSN) Then
                If Not IsDBNull(drSrc.Item(BrideSSN)) Then
                    sDateString = Trim(drSrc.Item(BrideSSN))
                End If
            End If

            Dim BrideSSN_ As New DirtyFieldData
            BrideSSN_.DataType = ConvertedDataType.String
            BrideSSN_.FieldName = "SSN"
            BrideSSN_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(BrideSSN_)

            ' The bride's own street, city and state are read here for her party record, separate
            ' from the license residence, which used the groom's columns.
            BrideStreet = "BrideStreet"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(BrideStreet) Then
                If Not IsDBNull(drSrc.Item(BrideStreet)) Then
                    sDateString = Trim(drSrc.Item(BrideStreet))
                End If
            End If

            Dim BrideStreet_ As New DirtyFieldData
            BrideStreet_.DataType = ConvertedDataType.String
            BrideStreet_.FieldName = "Street"
            BrideStreet_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(BrideStreet_)

            BrideCity = "BrideCity"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(BrideCity) Then
                If Not IsDBNull(drSrc.Item(BrideCity)) Then
                    sDateString = Trim(drSrc.Item(BrideCity))
                End If
            End If

            Dim BrideCity_ As New DirtyFieldData
            BrideCity_.DataType = ConvertedDataType.String
            BrideCity_.FieldName = "City"
            BrideCity_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(BrideCity_)

            BrideState = "BrideState"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(BrideState) Then
                If Not IsDBNull(drSrc.Item(BrideState)) Then
                    sDateString = Trim(drSrc.Item(BrideState))
                End If
            End If

            Dim BrideState_ As New DirtyFieldData
            BrideState_.DataType = ConvertedDataType.String
            BrideState_.FieldName = "State"
            BrideState_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(BrideState_)

            ' BrideBirthPlace is read a second time, here under the POB key. The cleaned POB is
            ' later resolved to a state ID, while the cleaned BirthPlace is stored as text.
            BridePlaceOfBirth = "BrideBirthPlace"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(BridePlaceOfBirth) Then
                If Not IsDBNull(drSrc.Item(BridePlaceOfBirth)) Then
                    sDateString = Trim(drSrc.Item(BridePlaceOfBirth))
                End If
            End If

            Dim BridePlaceOfBirth_ As New DirtyFieldData
            BridePlaceOfBirth_.DataType = ConvertedDataType.String
            BridePlaceOfBirth_.FieldName = "POB"
            BridePlaceOfBirth_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(BridePlaceOfBirth_)

            ' Race text comes from the [Bride Race] alias of the race lookup join, so a race ID
            ' with no lookup match reaches the cleaner as an empty string.
            BrideRace = "Bride Race"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(BrideRace) Then
                If Not IsDBNull(drSrc.Item(BrideRace)) Then
                    sDateString = Trim(drSrc.Item(BrideRace))
                End If
            End If

            Dim BrideRace_ As New DirtyFieldData
            BrideRace_.DataType = ConvertedDataType.String
            BrideRace_.FieldName = "Race"
            BrideRace_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(BrideRace_)

            ' iParentPartyID is borrowed here to hold the count, and it is reset to 0 before its
            ' own Parties lookup. Val reads the leading number of the text: "2" gives 2, "2
            ' PREVIOUS" also gives 2, and text with no leading digits gives 0. A null column gives
            ' 0.
            BrideNumberOfPrevMarriages = "BrideNumberOfPrevMarriages"
            iParentPartyID = 0
            If Not String.IsNullOrEmpty(BrideNumberOfPrevMarriages) Then
                If Not IsDBNull(drSrc.Item(BrideNumberOfPrevMarriages)) Then
                    iParentPartyID = Val(drSrc.Item(BrideNumberOfPrevMarriages) & String.Empty)
                End If
            End If

            Dim BrideNumberOfPrevMarriages_ As New DirtyFieldData
            BrideNumberOfPrevMarriages_.DataType = ConvertedDataType.Numeric
            BrideNumberOfPrevMarriages_.FieldName = "MarriageCount"
            BrideNumberOfPrevMarriages_.SingleValue = iParentPartyID
            DirtyMarriagePartyFields.Add(BrideNumberOfPrevMarriages_)

            ' DateEnded and EndReason describe the previous marriage. The cleaned reason text is
            ' later resolved to a MarriageEndReasons ID, while the cleaned date is stored as it
            ' is.
            BrideDateEnded = "BrideDateEnded"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(BrideDateEnded) Then
                If Not IsDBNull(drSrc.Item(BrideDateEnded)) Then
                    sDateString = Trim(drSrc.Item(BrideDateEnded))
                End If
            End If

            Dim BrideDateEnded_ As New DirtyFieldData
            BrideDateEnded_.DataType = ConvertedDataType.Date
            BrideDateEnded_.FieldName = "DateEnded"
            BrideDateEnded_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(BrideDateEnded_)

            BrideReasonEnded = "BrideReasonEnded"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(BrideReasonEnded) Then
                If Not IsDBNull(drSrc.Item(BrideReasonEnded)) Then
                    sDateString = Trim(drSrc.Item(BrideReasonEnded))
                End If
            End If

            Dim BrideReasonEnded_ As New DirtyFieldData
            BrideReasonEnded_.DataType = ConvertedDataType.String
            BrideReasonEnded_.FieldName = "EndReason"
            BrideReasonEnded_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(BrideReasonEnded_)

            BridePrevMarriageCity = ""
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(BridePrevMarriageCity) Then
                If Not IsDBNull(drSrc.Item(BridePrevMarriageCity)) Then
                    sDateString = Trim(drSrc.Item(BridePrevMarriageCity))
                End If
            End If

            Dim BridePrevMarriageCity_ As New DirtyFieldData
            BridePrevMarriageCity_.DataType = ConvertedDataType.String
            BridePrevMarriageCity_.FieldName = "PreviousMarriageLocation"
            BridePrevMarriageCity_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(BridePrevMarriageCity_)

            ' The source's last, first and middle names are sent under the Previous* keys. The
            ' party's LastName, FirstName and MiddleName are later taken from the cleaned Prev*
            ' values, so these keys carry the bride's main name.
            BrideLastName = "BrideLastName"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(BrideLastName) Then
                If Not IsDBNull(drSrc.Item(BrideLastName)) Then
                    sDateString = Trim(drSrc.Item(BrideLastName))
                End If
            End If

            Dim BrideLastName_ As New DirtyFieldData
            BrideLastName_.DataType = ConvertedDataType.String
            BrideLastName_.FieldName = "PreviousLastName"
            BrideLastName_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(BrideLastName_)

            BrideFirstName = "BrideFirstName"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(BrideFirstName) Then
                If Not IsDBNull(drSrc.Item(BrideFirstName)) Then
                    sDateString = Trim(drSrc.Item(BrideFirstName))
                End If
            End If

            Dim BrideFirstName_ As New DirtyFieldData
            BrideFirstName_.DataType = ConvertedDataType.String
            BrideFirstName_.FieldName = "PreviousFirstName"
            BrideFirstName_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(BrideFirstName_)

            BrideMiddleName = "BrideMiddleName"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(BrideMiddleName) Then
                If Not IsDBNull(drSrc.Item(BrideMiddleName)) Then
                    sDateString = Trim(drSrc.Item(BrideMiddleName))
                End If
            End If

            Dim BrideMiddleName_ As New DirtyFieldData
            BrideMiddleName_.DataType = ConvertedDataType.String
            BrideMiddleName_.FieldName = "PreviousMiddleName"
            BrideMiddleName_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(BrideMiddleName_)

            BrideMaidenName = "BrideMaidenName"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(BrideMaidenName) Then
                If Not IsDBNull(drSrc.Item(BrideMaidenName)) Then
                    sDateString = Trim(drSrc.Item(BrideMaidenName))
                End If
            End If

            Dim BrideMaidenName_ As New DirtyFieldData
            BrideMaidenName_.DataType = ConvertedDataType.String
            BrideMaidenName_.FieldName = "MaidenName"
            BrideMaidenName_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(BrideMaidenName_)

            BrideAltLastName = ""
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(BrideAltLastName) Then
                If Not IsDBNull(drSrc.Item(BrideAltLastName)) Then
                    sDateString = Trim(drSrc.Item(BrideAltLastName))
                End If
            End If

            Dim BrideAltLastName_ As New DirtyFieldData
            BrideAltLastName_.DataType = ConvertedDataType.String
            BrideAltLastName_.FieldName = "AltLastName"
            BrideAltLastName_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(BrideAltLastName_)

            BrideAltFirstName = ""
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(BrideAltFirstName) Then
                If Not IsDBNull(drSrc.Item(BrideAltFirstName)) Then
                    sDateString = Trim(drSrc.Item(BrideAltFirstName))
                End If
            End If

            Dim BrideAltFirstName_ As New DirtyFieldData
            BrideAltFirstName_.DataType = ConvertedDataType.String
            BrideAltFirstName_.FieldName = "AltFirstName"
            BrideAltFirstName_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(BrideAltFirstName_)

            BrideAltMiddleName = ""
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(BrideAltMiddleName) Then
                If Not IsDBNull(drSrc.Item(BrideAltMiddleName)) Then
                    sDateString = Trim(drSrc.Item(BrideAltMiddleName))
                End If
            End If

            Dim BrideAltMiddleName_ As New DirtyFieldData
            BrideAltMiddleName_.DataType = ConvertedDataType.String
            BrideAltMiddleName_.FieldName = "AltMiddleName"
            BrideAltMiddleName_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(BrideAltMiddleName_)

            BrideFelonyConvictionState = ""
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(BrideFelonyConvictionState) Then
                If Not IsDBNull(drSrc.Item(BrideFelonyConvictionState)) Then
                    sDateString = Trim(drSrc.Item(BrideFelonyConvictionState))
                End If
            End If

            Dim BrideFelonyConvictionState_ As New DirtyFieldData
            BrideFelonyConvictionState_.DataType = ConvertedDataType.String
            BrideFelonyConvictionState_.FieldName = "HasFelonyConviction"
            BrideFelonyConvictionState_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(BrideFelonyConvictionState_)

            BrideFelonyLocation = ""
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(BrideFelonyLocation) Then
                If Not IsDBNull(drSrc.Item(BrideFelonyLocation)) Then
                    sDateString = Trim(drSrc.Item(BrideFelonyLocation))
                End If
            End If

            Dim BrideFelonyLocation_ As New DirtyFieldData
            BrideFelonyLocation_.DataType = ConvertedDataType.String
            BrideFelonyLocation_.FieldName = "FelonyLocation"
            BrideFelonyLocation_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(BrideFelonyLocation_)

            ' The Type entry is the only party value not read from the source. 2 marks the bride
            ' and 1 the groom, and the same numbers are the PartyType used for each party's row in
            ' the Parties table.
            Dim partyType As New DirtyFieldData
            partyType.DataType = ConvertedDataType.Numeric
            partyType.FieldName = "Type"
            partyType.SingleValue = 2
            DirtyMarriagePartyFields.Add(partyType)

            theMarriageParties = New List(Of ConversionStorage.Domain.MarriageParty)

            ' BrideClean is computed once from the full list. The lookup inserts and the party
            ' object below all read from it.
            BrideClean = MarriagePartyTextCleaner.Clean(DirtyMarriagePartyFields)

            ' A return of 0 from GetEndReasonID is treated as not found. The cleaned reason text
            ' is then inserted as an active MarriageEndReasons row and looked up again to get its
            ' ID, so the party never stores 0 because a reason was new to the table.
            Dim marriageEnReasonID As Integer = modConversion.GetEndReasonID(conDest, BrideClean.PreviousEndReason)
            If marriageEnReasonID = 0 Then
                sSQL = "INSERT INTO MarriageEndReasons ([Reason], [Active]) VALUES ('" & modConversion.SqlSafe(BrideClean.PreviousEndReason) & "', 1)"
                cmdDest.CommandText = sSQL
                cmdDest.ExecuteNonQuery()

                marriageEnReasonID = modConversion.GetEndReasonID(conDest, BrideClean.PreviousEndReason)
            End If

            ' The race ID follows the same find-or-insert steps, using the cleaned race text
            ' against MarriageRaces.
            Dim raceId As Integer = modConversion.GetRaceID(conDest, BrideClean.Race)
            If raceId = 0 Then
                sSQL = "INSERT INTO MarriageRaces ([Race], [Active]) VALUES ('" & modConversion.SqlSafe(BrideClean.Race) & "', 1)"
                cmdDest.CommandText = sSQL
                cmdDest.ExecuteNonQuery()

                raceId = modConversion.GetRaceID(conDest, BrideClean.Race)
            End If

            ' Education and college stay Nothing when the source column is null, so the party's
            ' nullable fields hold no value instead of 0. A present value goes through Val, so
            ' non-numeric text gives 0.
            Dim education As Integer?
            Dim college As Integer?
            If Not IsDBNull(drSrc.Item("BrideEducation <12")) Then
                education = Val(drSrc.Item("BrideEducation <12") & "")
            Else
                education = Nothing
            End If
            If Not IsDBNull(drSrc.Item("BrideEducation >12")) Then
                college = Val(drSrc.Item("BrideEducation >12") & "")
            Else
                college = Nothing
            End If

            ' The party is linked to the license through iLicenseID. Father and mother fields and
            ' Zip are left empty or 0 here; parents are written to MarriagePartyParents once the
            ' party ID is known.
            tempMarriagePartyBride = New ConversionStorage.Domain.MarriageParty
            tempMarriagePartyBride.LicenseID = iLicenseID
            tempMarriagePartyBride.Type = BrideClean.PartyType
            ' Each name prefers the cleaned Prev* value and falls back to the matching Alt* value
            ' only when the first is null or empty. For example, an empty PrevLastName with
            ' AltLastName "SMITH" stores "SMITH".
            tempMarriagePartyBride.LastName = If(String.IsNullOrEmpty(BrideClean.PrevLastName), BrideClean.AltLastName, BrideClean.PrevLastName)
            tempMarriagePartyBride.FirstName = If(String.IsNullOrEmpty(BrideClean.PrevFirstName), BrideClean.AltFirstName, BrideClean.PrevFirstName)
            tempMarriagePartyBride.MiddleName = If(String.IsNullOrEmpty(BrideClean.PrevMiddleName), BrideClean.AltMiddleName, BrideClean.PrevMiddleName)
            tempMarriagePartyBride.MarrigeCount = BrideClean.MarriageCount
            tempMarriagePartyBride.CourtType = String.Empty
            ' POB and State both hold IDs from GetStateID, resolved from the cleaned text.
            tempMarriagePartyBride.POB = modConversion.GetStateID(conDest, BrideClean.POB)
            tempMarriagePartyBride.ResidenceCounty = BrideClean.County
            tempMarriagePartyBride.BirthPlace = BrideClean.BirthPlace
            tempMarriagePartyBride.DOB = BrideClean.DOB
            tempMarriagePartyBride.RaceID = raceId
            tempMarriagePartyBride.DateEnded = BrideClean.DateEnded
            tempMarriagePartyBride.EndReasonID = marriageEnReasonID
            tempMarriagePartyBride.Education = education
            tempMarriagePartyBride.College = college
            ' For the bride, MaidenName is filled from the cleaned BirthName, while BirthName
            ' itself is stored empty.
            tempMarriagePartyBride.MaidenName = BrideClean.BirthName
            tempMarriagePartyBride.MaritalStatus = String.Empty
            tempMarriagePartyBride.ProofDescription = String.Empty
            tempMarriagePartyBride.MaritalStatusID = 0
            tempMarriagePartyBride.SSN = BrideClean.SSN
            tempMarriagePartyBride.PreviousMarriageLocation = BrideClean.PreviousMarriageLocation
            tempMarriagePartyBride.FatherBirthLocation = String.Empty
            tempMarriagePartyBride.FatherName = String.Empty
            tempMarriagePartyBride.FatherPOB = 0
            tempMarriagePartyBride.MotherBirthLocation = String.Empty
            tempMarriagePartyBride.MotherName = String.Empty
            tempMarriagePartyBride.MotherPOB = 0
            tempMarriagePartyBride.Street = BrideClean.Street
            tempMarriagePartyBride.City = BrideClean.City
            tempMarriagePartyBride.State = modConversion.GetStateID(conDest, BrideClean.State)
            tempMarriagePartyBride.Zip = String.Empty
            tempMarriagePartyBride.AltCity = String.Empty
            tempMarriagePartyBride.AltCounty = String.Empty
            tempMarriagePartyBride.BirthName = String.Empty
            tempMarriagePartyBride.AltFirstName = BrideClean.AltFirstName
            tempMarriagePartyBride.AltMiddleName = BrideClean.AltMiddleName
            tempMarriagePartyBride.AltLastName = BrideClean.AltLastName
            tempMarriagePartyBride.FelonyLocation = String.Empty
            tempMarriagePartyBride.HasFelonyConviction = BrideClean.HasFelonyConviction
            theMarriageParties.Add(tempMarriagePartyBride)


            ' The bride is stored alone in her own list so that the IDENT_CURRENT read next
            ' returns her party ID.
            ConversionStorage.DataController.MarriageParty.StoreMarriageParties(theMarriageParties)


            ' Read immediately after the bride is stored, this ID becomes the PartyID of her
            ' father and mother rows. It must be read before the groom is stored, or it would
            ' return his ID instead.
            sSQL = "SELECT IDENT_CURRENT ('MarriageParties')"
            cmdDest.CommandText = sSQL
            iBrideApplicantDBId = Val(cmdDest.ExecuteScalar & "")

            iParentPartyID = 0

            ' Parties rows are looked up by DocID and PartyType. A document that already has a
            ' bride row, for example one reused through a matching book and page, keeps that row
            ' and gets no second one. A new row's name joins the cleaned previous first and last
            ' names with a space, so MARY and SMITH give "MARY SMITH", without the Alt fallback
            ' used for the party record.
            sSQL = "SELECT PartyID FROM Parties WHERE DocID = " & iExists & " AND PartyType = 2"
            cmdDest.CommandText = sSQL
            iParentPartyID = Val(cmdDest.ExecuteScalar & "")
            If iParentPartyID = 0 Then
                sSQL = "INSERT INTO Parties ([DocID], [PartyName], [PartyType], [SortOrder]) VALUES (" & iExists & ", '" & SqlSafe(BrideClean.PrevFirstName & " " & BrideClean.PrevLastName) & "', 2, 1)"
                cmdDest.CommandText = sSQL
                cmdDest.ExecuteNonQuery()
            End If

            Bride_s_Father_First_Name = ""
            Bride_s_Father_Middle_Name = ""
            Bride_s_Father_Last_Name = ""

            Bride_s_Father_Name = ""
            Bride_s_Father_Pob = ""
            Bride_s_Father_Pob_ID = 0
            ' The father's full name is taken as one trimmed string. A null column leaves it
            ' empty, which skips both the parsing and the insert.
            If Not IsDBNull(drSrc.Item("BrideFather")) Then
                Bride_s_Father_Name = Trim(drSrc.Item("BrideFather"))
            End If

            ' The full name is split from the right. A trailing suffix is set aside first, then
            ' the last word becomes the last name, then the last remaining word becomes the middle
            ' name and the rest the first name. For "JOHN ALAN SMITH JR", " JR" is set aside with
            ' its leading space and appended after "SMITH" with one more space. The middle name is
            ' "ALAN" and the first name "JOHN". A one-word name is kept whole as the first name.
            If Not String.IsNullOrEmpty(Bride_s_Father_Name) Then
                Dim tempSuffix As String = String.Empty
                Dim nameField As String = Bride_s_Father_Name
                ' Contains is case-sensitive, so only upper-case suffixes are recognised; a name
                ' ending in " III" also passes the " II" test.
                If nameField.Contains(" SR") Or nameField.Contains(" JR") Or nameField.Contains(" II") Or nameField.Contains(" III") Then
                    tempSuffix = nameField.Substring(nameField.LastIndexOf(" "), nameField.Length - nameField.LastIndexOf(" "))
                    nameField = Trim(nameField.Substring(0, nameField.LastIndexOf(" ")))
                End If
                If nameField.Contains(" ") Then
                    Bride_s_Father_Last_Name = nameField.Substring(nameField.LastIndexOf(" "), nameField.Length - nameField.LastIndexOf(" "))
                    ' Cutting by the length of the untrimmed last-name piece also removes the
                    ' separating space. For example, "JOHN ALAN SMITH" (15 characters) minus "
                    ' SMITH" (6 characters) leaves "JOHN ALAN".
                    nameField = nameField.Substring(0, nameField.Length - Bride_s_Father_Last_Name.Length)
                    Bride_s_Father_Last_Name = Trim(Bride_s_Father_Last_Name)
                    If Not String.IsNullOrEmpty(tempSuffix) Then
                        Bride_s_Father_Last_Name = Bride_s_Father_Last_Name & " " & tempSuffix
                    End If
                End If
                ' With the last name removed, the last remaining word is the middle name and
                ' everything before it is the first name. So "JOHN ALAN MARIE" gives first name
                ' "JOHN ALAN" and middle name "MARIE". With no space left, the whole remainder is
                ' the first name.
                If nameField.Contains(" ") Then
                    Bride_s_Father_Middle_Name = nameField.Substring(nameField.LastIndexOf(" "), nameField.Length - nameField.LastIndexOf(" "))
                    Bride_s_Father_First_Name = nameField.Substring(0, nameField.LastIndexOf(" "))
                    Bride_s_Father_Middle_Name = Trim(Bride_s_Father_Middle_Name)
                    Bride_s_Father_First_Name = Trim(Bride_s_Father_First_Name)
                Else
                    Bride_s_Father_First_Name = Trim(nameField)
                End If
            End If

            ' The birthplace is resolved to a state ID only when the column is present; otherwise
            ' the parent row carries POB 0.
            If Not IsDBNull(drSrc.Item("BrideFatherBirthPlace")) Then
                Bride_s_Father_Pob = Trim(drSrc.Item("BrideFatherBirthPlace"))
                Bride_s_Father_Pob_ID = modConversion.GetStateID(conDest, Bride_s_Father_Pob)
            End If
            ' A parent row is written only when the source has a name. Type 1 marks a father and 2
            ' a mother, and PartyID is the party ID read back right after the party was stored.
            If Not String.IsNullOrEmpty(Bride_s_Father_Name) Then
                sSQL = "INSERT INTO MarriagePartyParents ([PartyID], [FirstName], [MiddleName], [LastName], [FullName], [POB], [Type]) VALUES (" & iBrideApplicantDBId & ", '" & SqlSafe(Bride_s_Father_First_Name) & "', '" & SqlSafe(Bride_s_Father_Middle_Name) & "', '" & SqlSafe(Bride_s_Father_Last_Name) & "', '" & SqlSafe(Bride_s_Father_Name) & "', " & Bride_s_Father_Pob_ID & ", 1)"
                cmdDest.CommandText = sSQL
                cmdDest.ExecuteNonQuery()
            End If

            Bride_s_Mother_First_Name = ""
            Bride_s_Mother_Middle_Name = ""
            Bride_s_Mother_Surname = ""

            Bride_s_Mother_Name = ""
            Bride_s_Mother_Pob = ""
            Bride_s_Mother_Pob_ID = 0
            If Not IsDBNull(drSrc.Item("BrideMother")) Then
                Bride_s_Mother_Name = Trim(drSrc.Item("BrideMother"))
            End If

            ' The mother's name is split like the father's but without suffix handling, and her
            ' last word goes to the MaidenName column. For example, "ANNA MAE JONES" gives first
            ' name "ANNA", middle name "MAE" and maiden name "JONES".
            If Not String.IsNullOrEmpty(Bride_s_Mother_Name) Then
                Dim nameField As String = Bride_s_Mother_Name
                If nameField.Contains(" ") Then
                    Bride_s_Mother_Surname = nameField.Substring(nameField.LastIndexOf(" "), nameField.Length - nameField.LastIndexOf(" "))
                    nameField = nameField.Substring(0, nameField.Length - Bride_s_Mother_Surname.Length)
                    Bride_s_Mother_Surname = Trim(Bride_s_Mother_Surname)
                End If
                If nameField.Contains(" ") Then
                    Bride_s_Mother_Middle_Name = nameField.Substring(nameField.LastIndexOf(" "), nameField.Length - nameField.LastIndexOf(" "))
                    Bride_s_Mother_First_Name = nameField.Substring(0, nameField.LastIndexOf(" "))
                    Bride_s_Mother_Middle_Name = Trim(Bride_s_Mother_Middle_Name)
                    Bride_s_Mother_First_Name = Trim(Bride_s_Mother_First_Name)
                Else
                    Bride_s_Mother_First_Name = Trim(nameField)
                End If
            End If
            If Not IsDBNull(drSrc.Item("BrideMotherBirthPlace")) Then
                Bride_s_Mother_Pob = Trim(drSrc.Item("BrideMotherBirthPlace"))
                Bride_s_Mother_Pob_ID = modConversion.GetStateID(conDest, Bride_s_Mother_Pob)
            End If
            ' The mother's row differs from the father's only in writing the last word to
            ' MaidenName instead of LastName and in using Type 2.
            If Not String.IsNullOrEmpty(Bride_s_Mother_Name) Then
                sSQL = "INSERT INTO MarriagePartyParents ([PartyID], [FirstName], [MiddleName], [MaidenName], [FullName], [POB], [Type]) VALUES (" & iBrideApplicantDBId & ", '" & SqlSafe(Bride_s_Mother_First_Name) & "', '" & SqlSafe(Bride_s_Mother_Middle_Name) & "', '" & SqlSafe(Bride_s_Mother_Surname) & "', '" & SqlSafe(Bride_s_Mother_Name) & "', " & Bride_s_Mother_Pob_ID & ", 2)"
                cmdDest.CommandText = sSQL
                cmdDest.ExecuteNonQuery()
            End If


            'storing Dirty Fields for the Groom
            DirtyMarriagePartyFields = New List(Of DirtyFieldData)

            ' The groom's fields use the same FieldName keys as the bride's, so one cleaner
            ' handles both and only the Type entry tells them apart.
            Dim GroomCounty = "GroomCounty"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(GroomCounty) Then
                If Not IsDBNull(drSrc.Item(GroomCounty)) Then
                    sDateString = Trim(drSrc.Item(GroomCounty))
                End If
            End If

            Dim GroomCounty_ As New DirtyFieldData
            GroomCounty_.DataType = ConvertedDataType.String
            GroomCounty_.FieldName = "ResidenceCounty"
            GroomCounty_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(GroomCounty_)

            Dim GroomBirthPlace = "GroomBirthPlace"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(GroomBirthPlace) Then
                If Not IsDBNull(drSrc.Item(GroomBirthPlace)) Then
                    sDateString = Trim(drSrc.Item(GroomBirthPlace))
                End If
            End If

            Dim GroomBirthPlace_ As New DirtyFieldData
            GroomBirthPlace_.DataType = ConvertedDataType.String
            GroomBirthPlace_.FieldName = "BirthPlace"
            GroomBirthPlace_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(GroomBirthPlace_)

            Dim GroomBirthDate = "GroomBirthDate"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(GroomBirthDate) Then
                If Not IsDBNull(drSrc.Item(GroomBirthDate)) Then
                    sDateString = Trim(drSrc.Item(GroomBirthDate))
                End If
            End If

            Dim GroomBirthDate_ As New DirtyFieldData
            GroomBirthDate_.DataType = ConvertedDataType.Date
            GroomBirthDate_.FieldName = "DOB"
            GroomBirthDate_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(GroomBirthDate_)

            Dim GroomSSN = "GroomSSN"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(GroomSSN) Then
                If Not IsDBNull(drSrc.Item(GroomSSN)) Then
                    sDateString = Trim(drSrc.Item(GroomSSN))
                End If
            End If

            Dim GroomSSN_ As New DirtyFieldData
            GroomSSN_.DataType = ConvertedDataType.String
            GroomSSN_.FieldName = "SSN"
            GroomSSN_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(GroomSSN_)

            ' These are the same groom columns that filled the license residence, read again for
            ' his party record.
            Dim GroomStreet = "GroomStreet"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(GroomStreet) Then
                If Not IsDBNull(drSrc.Item(GroomStreet)) Then
                    sDateString = Trim(drSrc.Item(GroomStreet))
                End If
            End If

            Dim GroomStreet_ As New DirtyFieldData
            GroomStreet_.DataType = ConvertedDataType.String
            GroomStreet_.FieldName = "Street"
            GroomStreet_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(GroomStreet_)

            Dim GroomCity = "GroomCity"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(GroomCity) Then
                If Not IsDBNull(drSrc.Item(GroomCity)) Then
                    sDateString = Trim(drSrc.Item(GroomCity))
                End If
            End If

            Dim GroomCity_ As New DirtyFieldData
            GroomCity_.DataType = ConvertedDataType.String
            GroomCity_.FieldName = "City"
            GroomCity_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(GroomCity_)

            Dim GroomState = "GroomState"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(GroomState) Then
                If Not IsDBNull(drSrc.Item(GroomState)) Then
                    sDateString = Trim(drSrc.Item(GroomState))
                End If
            End If

            Dim GroomState_ As New DirtyFieldData
            GroomState_.DataType = ConvertedDataType.String
            GroomState_.FieldName = "State"
            GroomState_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(GroomState_)

            ' GroomBirthPlace is read a second time as POB, as for the bride: it is resolved to a
            ' state ID later while BirthPlace stays text.
            Dim GroomPlaceOfBirth = "GroomBirthPlace"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(GroomPlaceOfBirth) Then
                If Not IsDBNull(drSrc.Item(GroomPlaceOfBirth)) Then
                    sDateString = Trim(drSrc.Item(GroomPlaceOfBirth))
                End If
            End If

            Dim GroomPlaceOfBirth_ As New DirtyFieldData
            GroomPlaceOfBirth_.DataType = ConvertedDataType.String
            GroomPlaceOfBirth_.FieldName = "POB"
            GroomPlaceOfBirth_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(GroomPlaceOfBirth_)

            Dim GroomRace = "Groom Race"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(GroomRace) Then
                If Not IsDBNull(drSrc.Item(GroomRace)) Then
                    sDateString = Trim(drSrc.Item(GroomRace))
                End If
            End If

            Dim GroomRace_ As New DirtyFieldData
            GroomRace_.DataType = ConvertedDataType.String
            GroomRace_.FieldName = "Race"
            GroomRace_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(GroomRace_)

            ' The groom's count uses its own Integer instead of borrowing iParentPartyID, with the
            ' same Val leading-number rule and 0 for null.
            Dim GroomNumberOfMarriages = "GroomNumberOfPrevMarriages"
            Dim iGroomNumberOfMarriages As Integer = 0
            If Not String.IsNullOrEmpty(GroomNumberOfMarriages) Then
                If Not IsDBNull(drSrc.Item(GroomNumberOfMarriages)) Then
                    iGroomNumberOfMarriages = Val(drSrc.Item(GroomNumberOfMarriages) & String.Empty)
                End If
            End If

            Dim GroomNumberOfMarriages_ As New DirtyFieldData
            GroomNumberOfMarriages_.DataType = ConvertedDataType.Numeric
            GroomNumberOfMarriages_.FieldName = "MarriageCount"
            GroomNumberOfMarriages_.SingleValue = iGroomNumberOfMarriages
            DirtyMarriagePartyFields.Add(GroomNumberOfMarriages_)

            Dim GroomDateEnded = "GroomDateEnded"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(GroomDateEnded) Then
                If Not IsDBNull(drSrc.Item(GroomDateEnded)) Then
                    sDateString = Trim(drSrc.Item(GroomDateEnded))
                End If
            End If

            Dim GroomDateEnded_ As New DirtyFieldData
            GroomDateEnded_.DataType = ConvertedDataType.Date
            GroomDateEnded_.FieldName = "DateEnded"
            GroomDateEnded_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(GroomDateEnded_)

            Dim GroomReasonEnded = "GroomReasonEnded"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(GroomReasonEnded) Then
                If Not IsDBNull(drSrc.Item(GroomReasonEnded)) Then
                    sDateString = Trim(drSrc.Item(GroomReasonEnded))
                End If
            End If

            Dim GroomReasonEnded_ As New DirtyFieldData
            GroomReasonEnded_.DataType = ConvertedDataType.String
            GroomReasonEnded_.FieldName = "EndReason"
            GroomReasonEnded_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(GroomReasonEnded_)

            Dim GroomPrevMarriageCity = ""
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(GroomPrevMarriageCity) Then
                If Not IsDBNull(drSrc.Item(GroomPrevMarriageCity)) Then
                    sDateString = Trim(drSrc.Item(GroomPrevMarriageCity))
                End If
            End If

            Dim GroomPrevMarriageCity_ As New DirtyFieldData
            GroomPrevMarriageCity_.DataType = ConvertedDataType.String
            GroomPrevMarriageCity_.FieldName = "PreviousMarriageLocation"
            GroomPrevMarriageCity_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(GroomPrevMarriageCity_)

            Dim GroomLastName = "GroomLastName"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(GroomLastName) Then
                If Not IsDBNull(drSrc.Item(GroomLastName)) Then
                    sDateString = Trim(drSrc.Item(GroomLastName))
                End If
            End If

            Dim GroomLastName_ As New DirtyFieldData
            GroomLastName_.DataType = ConvertedDataType.String
            GroomLastName_.FieldName = "PreviousLastName"
            GroomLastName_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(GroomLastName_)

            Dim GroomFirstName = "GroomFirstName"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(GroomFirstName) Then
                If Not IsDBNull(drSrc.Item(GroomFirstName)) Then
                    sDateString = Trim(drSrc.Item(GroomFirstName))
                End If
            End If

            Dim GroomFirstName_ As New DirtyFieldData
            GroomFirstName_.DataType = ConvertedDataType.String
            GroomFirstName_.FieldName = "PreviousFirstName"
            GroomFirstName_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(GroomFirstName_)

            Dim GroomMiddleName = "GroomMiddleName"
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(GroomMiddleName) Then
                If Not IsDBNull(drSrc.Item(GroomMiddleName)) Then
                    sDateString = Trim(drSrc.Item(GroomMiddleName))
                End If
            End If

            Dim GroomMiddleName_ As New DirtyFieldData
            GroomMiddleName_.DataType = ConvertedDataType.String
            GroomMiddleName_.FieldName = "PreviousMiddleName"
            GroomMiddleName_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(GroomMiddleName_)

            Dim GroomAltLastName = ""
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(GroomAltLastName) Then
                If Not IsDBNull(drSrc.Item(GroomAltLastName)) Then
                    sDateString = Trim(drSrc.Item(GroomAltLastName))
                End If
            End If

            Dim GroomAltLastName_ As New DirtyFieldData
            GroomAltLastName_.DataType = ConvertedDataType.String
            GroomAltLastName_.FieldName = "AltLastName"
            GroomAltLastName_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(GroomAltLastName_)

            Dim GroomAltFirstName = ""
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(GroomAltFirstName) Then
                If Not IsDBNull(drSrc.Item(GroomAltFirstName)) Then
                    sDateString = Trim(drSrc.Item(GroomAltFirstName))
                End If
            End If

            Dim GroomAltFirstName_ As New DirtyFieldData
            GroomAltFirstName_.DataType = ConvertedDataType.String
            GroomAltFirstName_.FieldName = "AltFirstName"
            GroomAltFirstName_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(GroomAltFirstName_)

            Dim GroomAltMiddleName = ""
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(GroomAltMiddleName) Then
                If Not IsDBNull(drSrc.Item(GroomAltMiddleName)) Then
                    sDateString = Trim(drSrc.Item(GroomAltMiddleName))
                End If
            End If

            Dim GroomAltMiddleName_ As New DirtyFieldData
            GroomAltMiddleName_.DataType = ConvertedDataType.String
            GroomAltMiddleName_.FieldName = "AltMiddleName"
            GroomAltMiddleName_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(GroomAltMiddleName_)

            Dim GroomFelonyConvictionState = ""
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(GroomFelonyConvictionState) Then
                If Not IsDBNull(drSrc.Item(GroomFelonyConvictionState)) Then
                    sDateString = Trim(drSrc.Item(GroomFelonyConvictionState))
                End If
            End If

            Dim GroomFelonyConvictionState_ As New DirtyFieldData
            GroomFelonyConvictionState_.DataType = ConvertedDataType.String
            GroomFelonyConvictionState_.FieldName = "HasFelonyConviction"
            GroomFelonyConvictionState_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(GroomFelonyConvictionState_)

            Dim GroomFelonyLocation = ""
            sDateString = String.Empty
            If Not String.IsNullOrEmpty(GroomFelonyLocation) Then
                If Not IsDBNull(drSrc.Item(GroomFelonyLocation)) Then
                    sDateString = Trim(drSrc.Item(GroomFelonyLocation))
                End If
            End If

            Dim GroomFelonyLocation_ As New DirtyFieldData
            GroomFelonyLocation_.DataType = ConvertedDataType.String
            GroomFelonyLocation_.FieldName = "FelonyLocation"
            GroomFelonyLocation_.SingleValue = sDateString
            DirtyMarriagePartyFields.Add(GroomFelonyLocation_)

            ' Type 1 marks this list as the groom's, matching PartyType 1 in the Parties lookup
            ' below.
            Dim partyType2 As New DirtyFieldData
            partyType2.DataType = ConvertedDataType.Numeric
            partyType2.FieldName = "Type"
            partyType2.SingleValue = 1
            DirtyMarriagePartyFields.Add(partyType2)

            ' A new list is made so that StoreMarriageParties receives only the groom; the bride
            ' was already stored and her ID read.
            theMarriageParties = New List(Of ConversionStorage.Domain.MarriageParty)

            GroomClean = MarriagePartyTextCleaner.Clean(DirtyMarriagePartyFields)

            ' The groom's end reason and race follow the same find-or-insert steps as the bride's,
            ' so a value one party inserted is found by the other.
            Dim groomEndReasonID As Integer = modConversion.GetEndReasonID(conDest, GroomClean.PreviousEndReason)
            If groomEndReasonID = 0 Then
                sSQL = "INSERT INTO MarriageEndReasons ([Reason], [Active]) VALUES ('" & modConversion.SqlSafe(GroomClean.PreviousEndReason) & "', 1)"
                cmdDest.CommandText = sSQL
                cmdDest.ExecuteNonQuery()

                groomEndReasonID = modConversion.GetEndReasonID(conDest, GroomClean.PreviousEndReason)

            End If

            Dim groomRaceId As Integer = modConversion.GetRaceID(conDest, GroomClean.Race)
            If groomRaceId = 0 Then
                sSQL = "INSERT INTO MarriageRaces ([Race], [Active]) VALUES ('" & modConversion.SqlSafe(GroomClean.Race) & "', 1)"
                cmdDest.CommandText = sSQL
                cmdDest.ExecuteNonQuery()

                groomRaceId = modConversion.GetRaceID(conDest, GroomClean.Race)
            End If

            Dim groomEducation As Integer?
            Dim groomCollege As Integer?
            ' The groom's education columns follow the bride's rule: Nothing when null, Val
            ' otherwise.
            If Not IsDBNull(drSrc.Item("GroomEducation <12")) Then
                groomEducation = Val(drSrc.Item("GroomEducation <12") & "")
            Else
                groomEducation = Nothing
            End If
            If Not IsDBNull(drSrc.Item("GroomEducation >12")) Then
                groomCollege = Val(drSrc.Item("GroomEducation >12") & "")
            Else
                groomCollege = Nothing
            End If

            ' The variable used for the bride is given a new object for the groom. Nothing stored
            ' for the bride changes, because her object went out in the earlier call.
            tempMarriagePartyBride = New ConversionStorage.Domain.MarriageParty
            tempMarriagePartyBride.LicenseID = iLicenseID
            tempMarriagePartyBride.Type = GroomClean.PartyType
            ' Names use the same Prev-then-Alt fallback as the bride's.
            tempMarriagePartyBride.LastName = If(String.IsNullOrEmpty(GroomClean.PrevLastName), GroomClean.AltLastName, GroomClean.PrevLastName)
            tempMarriagePartyBride.FirstName = If(String.IsNullOrEmpty(GroomClean.PrevFirstName), GroomClean.AltFirstName, GroomClean.PrevFirstName)
            tempMarriagePartyBride.MiddleName = If(String.IsNullOrEmpty(GroomClean.PrevMiddleName), GroomClean.AltMiddleName, GroomClean.PrevMiddleName)
            tempMarriagePartyBride.MarrigeCount = GroomClean.MarriageCount
            tempMarriagePartyBride.CourtType = String.Empty
            tempMarriagePartyBride.POB = modConversion.GetStateID(conDest, GroomClean.POB)
            tempMarriagePartyBride.ResidenceCounty = GroomClean.County
            tempMarriagePartyBride.BirthPlace = GroomClean.BirthPlace
            tempMarriagePartyBride.DOB = GroomClean.DOB
            tempMarriagePartyBride.RaceID = groomRaceId
            tempMarriagePartyBride.DateEnded = GroomClean.DateEnded
            tempMarriagePartyBride.EndReasonID = groomEndReasonID
            tempMarriagePartyBride.Education = groomEducation
            tempMarriagePartyBride.College = groomCollege
            ' Unlike the bride, the groom gets no maiden name.
            tempMarriagePartyBride.MaidenName = String.Empty
            tempMarriagePartyBride.MaritalStatus = String.Empty
            tempMarriagePartyBride.ProofDescription = String.Empty
            tempMarriagePartyBride.MaritalStatusID = 0
            tempMarriagePartyBride.SSN = GroomClean.SSN
            tempMarriagePartyBride.PreviousMarriageLocation = GroomClean.PreviousMarriageLocation
            tempMarriagePartyBride.FatherBirthLocation = String.Empty
            tempMarriagePartyBride.FatherName = String.Empty
            tempMarriagePartyBride.FatherPOB = 0
            tempMarriagePartyBride.MotherBirthLocation = String.Empty
            tempMarriagePartyBride.MotherName = String.Empty
            tempMarriagePartyBride.MotherPOB = 0
            tempMarriagePartyBride.Street = GroomClean.Street
            tempMarriagePartyBride.City = GroomClean.City
            tempMarriagePartyBride.State = modConversion.GetStateID(conDest, GroomClean.State)
            tempMarriagePartyBride.Zip = String.Empty
            tempMarriagePartyBride.AltCity = String.Empty
            tempMarriagePartyBride.AltCounty = String.Empty
            tempMarriagePartyBride.BirthName = String.Empty
            tempMarriagePartyBride.AltFirstName = GroomClean.AltFirstName
            tempMarriagePartyBride.AltMiddleName = GroomClean.AltMiddleName
            tempMarriagePartyBride.AltLastName = GroomClean.AltLastName
            tempMarriagePartyBride.FelonyLocation = String.Empty
            tempMarriagePartyBride.HasFelonyConviction = GroomClean.HasFelonyConviction
            theMarriageParties.Add(tempMarriagePartyBride)


            ConversionStorage.DataController.MarriageParty.StoreMarriageParties(theMarriageParties)

            ' Read right after the groom is stored, this ID becomes PartyID for the groom's father
            ' and mother rows.
            sSQL = "SELECT IDENT_CURRENT ('MarriageParties')"
            cmdDest.CommandText = sSQL
            iGroomApplicantDBId = Val(cmdDest.ExecuteScalar & "")
            iParentPartyID = 0
            ' This works like the bride's Parties check, with PartyType 1. The new row's name is
            ' the groom's cleaned previous first and last names joined by a space, and SortOrder
            ' is 1.
            sSQL = "SELECT PartyID FROM Parties WHERE DocID = " & iExists & " AND PartyType = 1"
            cmdDest.CommandText = sSQL
            iParentPartyID = Val(cmdDest.ExecuteScalar & "")
            If iParentPartyID = 0 Then
                sSQL = "INSERT INTO Parties ([DocID], [PartyName], [PartyType], [SortOrder]) VALUES (" & iExists & ", '" & SqlSafe(GroomClean.PrevFirstName & " " & GroomClean.PrevLastName) & "', 1, 1)"
                cmdDest.CommandText = sSQL
                cmdDest.ExecuteNonQuery()
            End If


            Groom_s_Father_First_Name = ""
            Groom_s_Father_Middle_Name = ""
            Groom_s_Father_Last_Name = ""

            Groom_s_Father_Name = ""
            Groom_s_Father_Pob = ""
            Groom_s_Father_Pob_ID = 0
            If Not IsDBNull(drSrc.Item("GroomFather")) Then
                Groom_s_Father_Name = Trim(drSrc.Item("GroomFather"))
            End If

            ' The groom's father's name is split with the same suffix, last, middle and first
            ' rules as the bride's father's.
            If Not String.IsNullOrEmpty(Groom_s_Father_Name) Then
                Dim tempSuffix As String = String.Empty
                Dim nameField As String = Groom_s_Father_Name
                If nameField.Contains(" SR") Or nameField.Contains(" JR") Or nameField.Contains(" II") Or nameField.Contains(" III") Then
                    tempSuffix = nameField.Substring(nameField.LastIndexOf(" "), nameField.Length - nameField.LastIndexOf(" "))
                    nameField = Trim(nameField.Substring(0, nameField.LastIndexOf(" ")))
                End If
                If nameField.Contains(" ") Then
                    Groom_s_Father_Last_Name = nameField.Substring(nameField.LastIndexOf(" "), nameField.Length - nameField.LastIndexOf(" "))
                    nameField = nameField.Substring(0, nameField.Length - Groom_s_Father_Last_Name.Length)
                    Groom_s_Father_Last_Name = Trim(Groom_s_Father_Last_Name)
                    If Not String.IsNullOrEmpty(tempSuffix) Then
                        Groom_s_Father_Last_Name = Groom_s_Father_Last_Name & " " & tempSuffix
                    End If
                End If
                If nameField.Contains(" ") Then
                    Groom_s_Father_Middle_Name = nameField.Substring(nameField.LastIndexOf(" "), nameField.Length - nameField.LastIndexOf(" "))
                    Groom_s_Father_First_Name = nameField.Substring(0, nameField.LastIndexOf(" "))
                    Groom_s_Father_Middle_Name = Trim(Groom_s_Father_Middle_Name)
                    Groom_s_Father_First_Name = Trim(Groom_s_Father_First_Name)
                Else
                    Groom_s_Father_First_Name = Trim(nameField)
                End If
            End If

            If Not IsDBNull(drSrc.Item("GroomFatherBirthPlace")) Then
                Groom_s_Father_Pob = Trim(drSrc.Item("GroomFatherBirthPlace"))
                Groom_s_Father_Pob_ID = modConversion.GetStateID(conDest, Groom_s_Father_Pob)
            End If
            ' Type 1 and the groom's party ID mark this as the groom's father.
            If Not String.IsNullOrEmpty(Groom_s_Father_Name) Then
                sSQL = "INSERT INTO MarriagePartyParents ([PartyID], [FirstName], [MiddleName], [LastName], [FullName], [POB], [Type]) VALUES (" & iGroomApplicantDBId & ", '" & SqlSafe(Groom_s_Father_First_Name) & "', '" & SqlSafe(Groom_s_Father_Middle_Name) & "', '" & SqlSafe(Groom_s_Father_Last_Name) & "', '" & SqlSafe(Groom_s_Father_Name) & "', " & Groom_s_Father_Pob_ID & ", 1)"
                cmdDest.CommandText = sSQL
                cmdDest.ExecuteNonQuery()
            End If

            Groom_s_Mother_First_Name = ""
            Groom_s_Mother_Middle_Name = ""
            Groom_s_Mother_Surname = ""

            Groom_s_Mother_Name = ""
            Groom_s_Mother_Pob = ""
            Groom_s_Mother_Pob_ID = 0
            If Not IsDBNull(drSrc.Item("GroomMother")) Then
                Groom_s_Mother_Name = Trim(drSrc.Item("GroomMother"))
            End If

            ' The groom's mother's name is split like the bride's mother's, with her last word
            ' stored as MaidenName.
            If Not String.IsNullOrEmpty(Groom_s_Mother_Name) Then
                Dim nameField As String = Groom_s_Mother_Name
                If nameField.Contains(" ") Then
                    Groom_s_Mother_Surname = nameField.Substring(nameField.LastIndexOf(" "), nameField.Length - nameField.LastIndexOf(" "))
                    nameField = nameField.Substring(0, nameField.Length - Groom_s_Mother_Surname.Length)
                    Groom_s_Mother_Surname = Trim(Groom_s_Mother_Surname)
                End If
                If nameField.Contains(" ") Then
                    Groom_s_Mother_Middle_Name = nameField.Substring(nameField.LastIndexOf(" "), nameField.Length - nameField.LastIndexOf(" "))
                    Groom_s_Mother_First_Name = nameField.Substring(0, nameField.LastIndexOf(" "))
                    Groom_s_Mother_Middle_Name = Trim(Groom_s_Mother_Middle_Name)
                    Groom_s_Mother_First_Name = Trim(Groom_s_Mother_First_Name)
                Else
                    Groom_s_Mother_First_Name = Trim(nameField)
                End If
            End If
            If Not IsDBNull(drSrc.Item("GroomMotherBirthPlace")) Then
                Groom_s_Mother_Pob = Trim(drSrc.Item("GroomMotherBirthPlace"))
                Groom_s_Mother_Pob_ID = modConversion.GetStateID(conDest, Groom_s_Mother_Pob)
            End If
            If Not String.IsNullOrEmpty(Groom_s_Mother_Name) Then
                sSQL = "INSERT INTO MarriagePartyParents ([PartyID], [FirstName], [MiddleName], [MaidenName], [FullName], [POB], [Type]) VALUES (" & iGroomApplicantDBId & ", '" & SqlSafe(Groom_s_Mother_First_Name) & "', '" & SqlSafe(Groom_s_Mother_Middle_Name) & "', '" & SqlSafe(Groom_s_Mother_Surname) & "', '" & SqlSafe(Groom_s_Mother_Name) & "', " & Groom_s_Mother_Pob_ID & ", 2)"
                cmdDest.CommandText = sSQL
                cmdDest.ExecuteNonQuery()
            End If

            ' Each witness's name, city and state are read separately. Only the state is resolved
            ' to an ID, and a null state leaves the ID at 0.
            Witness_1 = ""
            Witness_1_City = ""
            Witness_1_State = ""
            Witness_1_State_ID = 0
            Witness_2 = ""
            Witness_2_City = ""
            Witness_2_State = ""
            Witness_2_State_ID = 0
            If Not IsDBNull(drSrc.Item("Witness1")) Then
                Witness_1 = Trim(drSrc.Item("Witness1"))
            End If
            If Not IsDBNull(drSrc.Item("Witness1City")) Then
                Witness_1_City = Trim(drSrc.Item("Witness1City"))
            End If
            If Not IsDBNull(drSrc.Item("Witness1State")) Then
                Witness_1_State = Trim(drSrc.Item("Witness1State"))
                Witness_1_State_ID = modConversion.GetStateID(conDest, Witness_1_State)
            End If
            If Not IsDBNull(drSrc.Item("Witness2")) Then
                Witness_2 = Trim(drSrc.Item("Witness2"))
            End If
            If Not IsDBNull(drSrc.Item("Witness2City")) Then
                Witness_2_City = Trim(drSrc.Item("Witness2City"))
            End If
            If Not IsDBNull(drSrc.Item("Witness2State")) Then
                Witness_2_State = Trim(drSrc.Item("Witness2State"))
                Witness_2_State_ID = modConversion.GetStateID(conDest, Witness_2_State)
            End If

            ' A witness row is added only for a non-empty name. It is linked by LicenseID and
            ' given Type 1, and its city goes in as text even when empty.
            If Not String.IsNullOrEmpty(Witness_1) Then
                sSQL = "INSERT INTO MarriageWitnesses ([Name], [City], [State], [LicenseID], [Type]) VALUES ('" & SqlSafe(Witness_1) & "', '" & SqlSafe(Witness_1_City) & "', " & Witness_1_State_ID & ", " & iLicenseID & ", 1)"
                cmdDest.CommandText = sSQL
                cmdDest.ExecuteNonQuery()
            End If
            ' The second witness is written with the same Type 1, so the two witness rows differ
            ' only in their values.
            If Not String.IsNullOrEmpty(Witness_2) Then
                sSQL = "INSERT INTO MarriageWitnesses ([Name], [City], [State], [LicenseID], [Type]) VALUES ('" & SqlSafe(Witness_2) & "', '" & SqlSafe(Witness_2_City) & "', " & Witness_2_State_ID & ", " & iLicenseID & ", 1)"
                cmdDest.CommandText = sSQL
                cmdDest.ExecuteNonQuery()
            End If

            Officiant = ""
            Officiant_First_Name = ""
            Officiant_Last_Name = ""
            Officiant_Title = ""
            ' Officiant is the officiant name from the moff derived table; a license with no
            ' matching officiant leaves it empty.
            If Not IsDBNull(drSrc.Item("Officiant")) Then
                Officiant = Trim(drSrc.Item("Officiant"))
            End If
            ' The officiant's name is split only at the last space. "JANE DOE" gives first name
            ' "JANE" and last name "DOE", and "MARY ANN DOE" gives first name "MARY ANN". A
            ' one-word name leaves both parts empty, while Name keeps the full text.
            If Not String.IsNullOrEmpty(Officiant) Then
                If Officiant.Contains(" ") Then
                    Officiant_Last_Name = Trim(Officiant.Substring(Officiant.LastIndexOf(" "), Officiant.Length - Officiant.LastIndexOf(" ")))
                    Officiant_First_Name = Trim(Officiant.Substring(0, Officiant.LastIndexOf(" ")))
                End If
            End If

            ' The title comes from the TitleDisc text joined inside moff, not from an ID.
            If Not IsDBNull(drSrc.Item("Officiant Title")) Then
                Officiant_Title = Trim(drSrc.Item("Officiant Title"))
            End If

            ' Witness_3_Full_Name and sCredentialsRecorded start empty on every row, so the insert
            ' below depends on whether the officiant has a name or a title.
            Dim Witness_3_Full_Name As String = ""
            ' The officiant is stored in MarriageWitnesses as Type 4, alongside the Type 1 witness
            ' rows for the same license.
            Dim Officiant_Type As Integer = 4
            Dim sCredentialsRecorded As String = ""
            ' Any one non-empty value is enough, so a title with no officiant name still produces
            ' a row with an empty Name.
            If Not String.IsNullOrEmpty(Witness_3_Full_Name) Or Not String.IsNullOrEmpty(Officiant) Or Not String.IsNullOrEmpty(Officiant_Title) Then
                ' City, County, Street and Zip are written as empty strings because the source
                ' provides no officiant address.
                sSQL = "INSERT INTO MarriageWitnesses ([LicenseID], [Name], [FirstName], [LastName], [Title], [City], [County], [Street], [Zip], [Type], [CredentialsRecorded]) VALUES (" & iLicenseID & ", '" & SqlSafe(Officiant) & "', '" & SqlSafe(Officiant_First_Name) & "', '" & SqlSafe(Officiant_Last_Name) & "', '" & SqlSafe(Officiant_Title) & "', '', '', '', '', " & Officiant_Type & ", '" & sCredentialsRecorded & "')"
                cmdDest.CommandText = sSQL
                cmdDest.ExecuteNonQuery()
            End If
        Loop

        ' The reader is closed and the commands are disposed. Both connections stay open and
        ' belong to the caller.
        drSrc.Close()
        cmdSrc.Dispose()
        cmdDest.Dispose()

    End Sub

#End Region

End Class
