' Converts records from an ODBC source into a SQL Server destination through two frmMain methods
' that run on connections the caller has already opened. ConvertOracleDocs reads qualifying
' DOCUMENT rows in DOCUMENTID order. For each row it resolves creator and modifier IDs, rebuilds
' the two timestamps and fetches the document bytes from DOCUMENTDATA or, when that has no row,
' DOCUMENTDATA2. ConvertLegals reads the unplatted legal table and then the platted one, and packs
' each row into named DirtyFieldData values for LegalTextCleaner.Clean. It then resolves document,
' city and subdivision IDs and hands a Legal object to ConversionStorage. Neither method closes
' conSrc or conDest.
Imports System.Data.Common

Partial Public Class frmMain
    Inherits Form

#Region "Properties"


#End Region

#Region "Methods"

#Region "Legals"
    ''' <summary>
    ''' conSrc is typed as DbConnection but is assigned to OdbcCommand.Connection, so it must
    ''' actually be an OdbcConnection or the assignment fails at run time. conDest is used for user
    ''' lookups and the Options query. A second SQL connection, db, is built from the form's text
    ''' boxes.
    ''' </summary>
    Public Sub ConvertOracleDocs(ByVal conSrc As DbConnection, ByVal conDest As SqlClient.SqlConnection)
        Dim strConnection As String
        ' db is a separate connection opened here and closed at the end of this method; only
        ' cmdScoring uses it, independently of conDest.
        Dim db As New SqlClient.SqlConnection()
        Dim cmdMain As New Odbc.OdbcCommand()
        Dim cmdScoring As New SqlClient.SqlCommand()
        Dim cmdBlob As New Odbc.OdbcCommand()
        Dim cmdInsert As New SqlClient.SqlCommand()
        Dim strSQL As String
        Dim drSrc As Odbc.OdbcDataReader
        Dim strCreatedBy As String, lngCreatedBy As Integer
        Dim dtCreated As Date
        Dim strModifiedBy As String, lngModifiedBy As Integer
        Dim dtModified As Date
        Dim strAccess As String = String.Empty
        Dim strDocNumber As String
        Dim strTifName As String
        Dim strBlobTable As String
        ' Per-row and filter state; strStartDocID and strTopCount start empty and are not
        ' reassigned below, so the optional filter and TOP clause are only produced if those
        ' initial values are changed.
        Dim strLastTwnRng As String = String.Empty, strLastSection As String = String.Empty, strImageDir As String = String.Empty
        Dim lngLegalSort As Integer = 0
        Dim strStartDocID As String = String.Empty
        Dim strOldFilter As String = String.Empty
        Dim lngCounter As Integer = 1, lngSortCtr As Integer = 0
        Dim strLegalSort As String = String.Empty
        Dim strBook As String = String.Empty, strPage As String = String.Empty
        Dim strTitle As String = String.Empty
        Dim strFileName As String = String.Empty
        Dim lngScore As Decimal = 0
        Dim strTopCount As String = String.Empty
        Dim strTopClause As String = String.Empty
        Dim lngCityID As Integer = 0

        cmdMain.Connection = conSrc
        ' SQLCLIENT_CONSTR holds the "[database]" and "[server]" placeholders, which are replaced
        ' with txtDestDatabase and txtDestSql; e.g. database "Recs" on server "SQL01" gives a
        ' string naming Recs on SQL01.
        strConnection = Replace(Replace(SQLCLIENT_CONSTR, "[database]", txtDestDatabase.Text), "[server]", txtDestSql.Text)
        db.ConnectionString = strConnection
        db.Open()
        cmdScoring.Connection = db
        cmdBlob.Connection = conSrc
        cmdInsert.Connection = conDest

        ' The resource path comes from the destination's Options table, so conDest must already
        ' hold that table.
        strSQL = "SELECT OptionValue FROM Options WHERE OptionKey = 'resource_path'"
        cmdInsert.CommandText = strSQL
        ' ExecuteScalar returns the first column of the first row. Concatenating with & turns a
        ' missing row (Nothing) into an empty string, giving just "\Images\"; a path of "D:\Data"
        ' gives "D:\Data\Images\".
        strImageDir = cmdInsert.ExecuteScalar & "\Images\"

        ' A non-empty start ID restarts the run from that DOCUMENTID onward, e.g. "D100" adds "AND
        ' DOCUMENTID >= 'D100' " just before ORDER BY.
        If Not String.IsNullOrEmpty(strStartDocID) Then
            strOldFilter = "AND DOCUMENTID >= '" & strStartDocID & "' "
        Else
            strOldFilter = String.Empty
        End If

        ' "ALL", "all" or "*" mean no limit, so they are cleared and no TOP clause is emitted.
        If strTopCount = "ALL" Or strTopCount = "all" Or strTopCount = "*" Then
            strTopCount = String.Empty
        End If
        ' A count such as "50" yields " Top 50", which lands between SELECT and the column list in
        ' the query below.
        If Not String.IsNullOrEmpty(strTopCount) Then
            strTopClause = " Top " & strTopCount
        End If

        ' Rows qualify only when their format starts with "application/idoc", their title does not
        ' start with "TN" and their format does not end in "MA". With both options empty the
        ' statement ends "...NOT LIKE '%MA' ORDER BY DOCUMENTID".
        strSQL = "SELECT" & strTopClause & " * FROM DOCUMENT WHERE DOCUMENTFORMAT LIKE 'application/idoc%' AND DOCUMENTTITLE NOT LIKE 'TN%' AND DOCUMENTFORMAT NOT LIKE '%MA' " & strOldFilter & "ORDER BY DOCUMENTID"

        cmdMain.CommandText = strSQL
        ' The reader stays open for the whole loop while cmdBlob issues further queries on the
        ' same conSrc.
        drSrc = cmdMain.ExecuteReader()

        Do While drSrc.Read
            ' Appending String.Empty turns a DBNull column into an empty string, so the ID and
            ' user names are never DBNull below.
            strDocNumber = drSrc.Item("DOCUMENTID") & String.Empty
            strModifiedBy = drSrc.Item("MODIFIEDBY") & String.Empty
            ' User names are mapped to destination user IDs through GetUserID on conDest, once for
            ' the modifier and once for the creator.
            lngModifiedBy = GetUserID(conDest, strModifiedBy)
            strCreatedBy = drSrc.Item("CREATEDBY") & String.Empty
            lngCreatedBy = GetUserID(conDest, strCreatedBy)

            ' get date created        
            dtCreated = CDate(DateValue(CStr(drSrc.Item("CREATEDATE"))) & " " & TimeValue(CStr(drSrc.Item("CREATEDATE"))))
            ' DateValue and TimeValue split the column's text into its date and time parts, which
            ' are joined with a space and parsed back by CDate. CStr on a DBNull column throws, so
            ' both date columns must be filled.
            dtModified = CDate(DateValue(CStr(drSrc.Item("MODIFICATIONDATE"))) & " " & TimeValue(CStr(drSrc.Item("MODIFICATIONDATE"))))

            ' The blob table is chosen per document, so it is reset before each probe.
            strBlobTable = String.Empty
            strSQL = "SELECT DOCUMENTDATA FROM DOCUMENTDATA WHERE DOCUMENTID = '" & SqlSafe(strDocNumber) & "'"
            cmdBlob.CommandText = strSQL
            ' ExecuteScalar returns Nothing when DOCUMENTDATA has no row for this ID, and that is
            ' what sends the lookup to DOCUMENTDATA2.
            Dim bytProbe() As Byte = cmdBlob.ExecuteScalar()
            If bytProbe IsNot Nothing Then
                strBlobTable = "DOCUMENTDATA"
            Else
                strBlobTable = "DOCUMENTDATA2"
            End If
            ' The chosen table is queried again for the bytes. When DOCUMENTDATA2 also has no row,
            ' bytBlob is Nothing.
            strSQL = "SELECT DOCUMENTDATA FROM " & strBlobTable & " WHERE DOCUMENTID = '" & SqlSafe(strDocNumber) & "'"
            cmdBlob.CommandText = strSQL
            Dim bytBlob() As Byte = cmdBlob.ExecuteScalar()

            Dim strImageFile, strToday As String
            ' Both values hold the current date in the machine culture's short date format, so
            ' rows read on the same day get identical values.
            strToday = Now.ToShortDateString()
            strTifName = Now.ToShortDateString()

            strImageFile = String.Empty
        Loop

        ' The reader, the commands and db are released here. conSrc and conDest stay open for
        ' the caller.
        drSrc.Close()
        cmdBlob.Dispose()
        cmdMain.Dispose()
        cmdScoring.Dispose()
        cmdInsert.Dispose()
        db.Close()
    End Sub

    ''' <summary>
    ''' Runs only when a department is selected; that department's ID scopes every document-number
    ''' lookup in both passes. Each source row becomes one Legal stored through ConversionStorage,
    ''' or a log line when no document matches.
    ''' </summary>
    Public Sub ConvertLegals(ByVal conSrc As Odbc.OdbcConnection, ByVal conDest As SqlClient.SqlConnection)
        Dim cmdLegals As New Odbc.OdbcCommand()
        Dim cmdLegalsRead As New Odbc.OdbcCommand()
        Dim cmdInsert As New SqlClient.SqlCommand()
        Dim strSQL As String
        Dim drLegal As Odbc.OdbcDataReader

        cmdLegals.Connection = conSrc
        cmdLegalsRead.Connection = conSrc
        cmdInsert.Connection = conDest

        ' mWarning is cleared at the start and set only when no department is chosen, so after the
        ' call it tells the caller whether the run was skipped.
        mWarning = False


        If cboDepartments.Text = "" Then
            MessageBox.Show("Please select a department from the list.", "No Department Selected")
            mWarning = True
        Else

            Dim strDepartment As String = cboDepartments.Text
            ' Resolved once here and reused for every row of both tables.
            Dim intDepartmentID As Integer = GetDepartmentID(conDest, strDepartment)

            ' Bracketed names let the table name contain spaces and parentheses; every column read
            ' by name below must exist in it, or Item throws.
            strSQL = "SELECT * FROM [Legal Table (unplatted)]"
            cmdLegals.CommandText = strSQL
            drLegal = cmdLegals.ExecuteReader()
            Do While drLegal.Read

                Dim strResult As String = String.Empty

                ' Each row gets a fresh list. Every entry pairs a destination field name with a
                ' type tag and the trimmed source text; the cleaner reads them by FieldName.
                Dim fields As New List(Of DirtyFieldData)
                Dim field As DirtyFieldData
                Dim intLegalSort As Integer

                '<TN_NUMBER>3652</TN_NUMBER>
                '<INDEX_NUM>10</INDEX_NUM>
                '<TOWNSHIP>33N</TOWNSHIP>
                '<RANGE>71W</RANGE>
                '<SECTION>12</SECTION>
                '<SUBSECTION>10</SUBSECTION>
                '<SUBSECTION_DESC>SE</SUBSECTION_DESC>
                '<ADDITIONAL_DESC>17-13-20500</ADDITIONAL_DESC>

                Dim strFieldName As String = "DocNumber"      'field name from source database
                Dim strDocNumber As String = String.Empty
                ' strFieldName is a literal, so this guard is always true and the entry is always
                ' added. DBNull leaves the value as an empty string rather than skipping the
                ' field.
                If Not String.IsNullOrEmpty(strFieldName) Then
                    If Not IsDBNull(drLegal.Item(strFieldName)) Then
                        strDocNumber = Trim$(drLegal.Item(strFieldName)) & String.Empty
                    End If
                    field = New DirtyFieldData()
                    field.DataType = ConvertedDataType.String
                    field.FieldName = "DocNumber"
                    field.SingleValue = strDocNumber
                    fields.Add(field)
                End If
                ' The raw, uncleaned document number is looked up here. intDoc decides below
                ' whether the legal is stored at all.
                Dim intDoc As Integer = GetDocID(conDest, strDocNumber, intDepartmentID)

                strFieldName = "index_num"     'Table: INDEX_NUM     Field: INDEX_NUM
                Dim strSortData As String = String.Empty
                If Not String.IsNullOrEmpty(strFieldName) Then
                    If Not IsDBNull(drLegal.Item(strFieldName)) Then
                        strSortData = Trim$(drLegal.Item(strFieldName))
                    Else
                        strSortData = String.Empty
                    End If
                    field = New DirtyFieldData()
                    ' Sort is tagged Numeric while the text is passed unchanged; cleanLegal.Sort
                    ' later supplies the integer LegalSort.
                    field.DataType = ConvertedDataType.Numeric
                    field.FieldName = "Sort"
                    field.SingleValue = strSortData
                    fields.Add(field)
                End If

                ' For unplatted rows the city comes as a name from the "city" column and is later
                ' resolved with GetCityID; the platted pass reads "cityname" and uses
                ' GetCityIDByCode instead.
                strFieldName = "city"  'Table: CITY_NAME_TABLE     Field: CITY_NAME_DESC
                Dim strData As String = String.Empty
                If Not String.IsNullOrEmpty(strFieldName) Then
                    If Not IsDBNull(drLegal.Item(strFieldName)) Then
                        strData = Trim$(drLegal.Item(strFieldName))
                    End If
                    field = New DirtyFieldData()
                    field.DataType = ConvertedDataType.String
                    field.FieldName = "City"
                    field.SingleValue = strData
                    fields.Add(field)
                End If


                strFieldName = "subdivision_desc"
                strData = String.Empty
                If Not String.IsNullOrEmpty(strFieldName) Then
                    If Not IsDBNull(drLegal.Item(strFieldName)) Then
                        strData = Trim$(drLegal.Item(strFieldName))
                    End If
                    field = New DirtyFieldData()
                    field.DataType = ConvertedDataType.String
                    field.FieldName = "Subdivision"
                    field.SingleValue = strData
                    fields.Add(field)
                End If

                'Table LEGAL_TABLE fields block_num_desc
                'Table BLOCK_NUM_TABLE field block_num_desc
                strFieldName = "block_num_desc"
                strData = String.Empty
                If Not String.IsNullOrEmpty(strFieldName) Then
                    If Not IsDBNull(drLegal.Item(strFieldName)) Then
                        strData = Trim$(drLegal.Item(strFieldName))
                    End If
                End If
                ' From here on the entry is added outside the guard, so Block is always present
                ' even when its column is DBNull.
                field = New DirtyFieldData()
                field.DataType = ConvertedDataType.String
                field.FieldName = "Block"
                field.SingleValue = strData
                fields.Add(field)


                'Table LEGAL_TABLE field Lot
                strFieldName = "Lot"
                strData = String.Empty
                If Not String.IsNullOrEmpty(strFieldName) Then
                    If Not IsDBNull(drLegal.Item(strFieldName)) Then
                        strData = Trim$(drLegal.Item(strFieldName))
                    End If
                End If
                field = New DirtyFieldData()
                field.DataType = ConvertedDataType.String
                field.FieldName = "Lot"
                field.SingleValue = strData
                fields.Add(field)


                'Table LEGAL_TABLE field SECTION
                strFieldName = "SECTION"
                strData = String.Empty
                ' Only a non-null SECTION is trimmed; a null one leaves Sec as an empty string.
                If Not IsDBNull(drLegal.Item(strFieldName)) Then
                    If Not IsDBNull(drLegal.Item(strFieldName)) Then
                        strData = Trim$(drLegal.Item(strFieldName))
                    End If
                End If
                field = New DirtyFieldData()
                field.DataType = ConvertedDataType.String
                field.FieldName = "Sec"
                field.SingleValue = strData
                fields.Add(field)

                'Table LEGAL_TABLE field TOWNSHIP
                strFieldName = "TOWNSHIP"
                strData = String.Empty
                If Not String.IsNullOrEmpty(strFieldName) Then
                    If Not IsDBNull(drLegal.Item(strFieldName)) Then
                        strData = Trim$(drLegal.Item(strFieldName))
                    End If
                End If
                field = New DirtyFieldData()
                field.DataType = ConvertedDataType.String
                field.FieldName = "Twp"
                field.SingleValue = strData
                fields.Add(field)

                'Table LEGAL_TABLE field RANGE
                strFieldName = "RANGE"
                strData = String.Empty
                If Not String.IsNullOrEmpty(strFieldName) Then
                    If Not IsDBNull(drLegal.Item(strFieldName)) Then
                        strData = Trim$(drLegal.Item(strFieldName))
                    End If
                End If
                field = New DirtyFieldData()
                field.DataType = ConvertedDataType.String
                field.FieldName = "Rge"
                field.SingleValue = strData
                fields.Add(field)

                ' additional_desc feeds Notes here and feeds Legal again at the end of this row.
                strFieldName = "additional_desc"
                strData = String.Empty
                If Not String.IsNullOrEmpty(strFieldName) Then
                    If Not IsDBNull(drLegal.Item(strFieldName)) Then
                        strData = Trim$(drLegal.Item(strFieldName))
                    End If
                End If
                field = New DirtyFieldData()
                field.DataType = ConvertedDataType.String
                field.FieldName = "Notes"
                field.SingleValue = strData
                fields.Add(field)

                strFieldName = "customfield1"
                strData = String.Empty
                If Not String.IsNullOrEmpty(strFieldName) Then
                    If Not IsDBNull(drLegal.Item(strFieldName)) Then
                        strData = Trim$(drLegal.Item(strFieldName))
                    End If
                End If
                field = New DirtyFieldData()
                field.DataType = ConvertedDataType.String
                field.FieldName = "Custom1"
                field.SingleValue = strData
                fields.Add(field)

                strFieldName = "customfield2"
                strData = String.Empty
                If Not String.IsNullOrEmpty(strFieldName) Then
                    If Not IsDBNull(drLegal.Item(strFieldName)) Then
                        strData = Trim$(drLegal.Item(strFieldName))
                    End If
                End If
                field = New DirtyFieldData()
                field.DataType = ConvertedDataType.String
                field.FieldName = "Custom2"
                field.SingleValue = strData
                fields.Add(field)

                strFieldName = "customfield3"
                strData = String.Empty
                If Not String.IsNullOrEmpty(strFieldName) Then
                    If Not IsDBNull(drLegal.Item(strFieldName)) Then
                        strData = Trim$(drLegal.Item(strFieldName))
                    End If
                End If
                field = New DirtyFieldData()
                field.DataType = ConvertedDataType.String
                field.FieldName = "Custom3"
                field.SingleValue = strData
                fields.Add(field)

                ' The three quarter columns q, qq and qqq map to Qtr, QtrQtr and QtrQtrQtr, and
                ' the source column names must match exactly.
                strFieldName = "qqq"
                strData = String.Empty
                If Not String.IsNullOrEmpty(strFieldName) Then
                    If Not IsDBNull(drLegal.Item(strFieldName)) Then
                        strData = Trim$(drLegal.Item(strFieldName))
                    End If
                End If
                field = New DirtyFieldData()
                field.DataType = ConvertedDataType.String
                field.FieldName = "QtrQtrQtr"
                field.SingleValue = strData
                fields.Add(field)

                strFieldName = "qq"
                strData = String.Empty
                If Not String.IsNullOrEmpty(strFieldName) Then
                    If Not IsDBNull(drLegal.Item(strFieldName)) Then
                        strData = Trim$(drLegal.Item(strFieldName))
                    End If
                End If
                field = New DirtyFieldData()
                field.DataType = ConvertedDataType.String
                field.FieldName = "QtrQtr"
                field.SingleValue = strData
                fields.Add(field)

                strFieldName = "q"
                strData = String.Empty
                If Not String.IsNullOrEmpty(strFieldName) Then
                    If Not IsDBNull(drLegal.Item(strFieldName)) Then
                        strData = Trim$(drLegal.Item(strFieldName))
                    End If
                End If
                field = New DirtyFieldData()
                field.DataType = ConvertedDataType.String
                field.FieldName = "Qtr"
                field.SingleValue = strData
                fields.Add(field)

                'This seems a waste but we need to merge 2 fields in this conversion
                strFieldName = "additional_desc"
                ' The same additional_desc text is added a second time under the name Legal, so
                ' the cleaner receives it as both Notes and Legal.
                strData = String.Empty
                If Not String.IsNullOrEmpty(strFieldName) Then
                    If Not IsDBNull(drLegal.Item(strFieldName)) Then
                        strData = Trim$(drLegal.Item(strFieldName))
                    End If
                    field = New DirtyFieldData()
                    field.DataType = ConvertedDataType.String
                    field.FieldName = "Legal"
                    field.SingleValue = strData
                    fields.Add(field)
                End If


                ' Clean turns the list into one CleanedUpLegal; the Legal built below copies its
                ' text fields and Sort straight across.
                Dim cleanLegal As CleanedUpLegal = LegalTextCleaner.Clean(fields)
                intLegalSort = cleanLegal.Sort
                ' City and subdivision names from the cleaned result are mapped to destination IDs
                ' through name lookups on conDest.
                Dim cityID As Integer = GetCityID(conDest, cleanLegal.CityName)
                Dim subdivisionID As Integer = GetSubID(conDest, cleanLegal.SubdivisionName)
                ' The status line shows the raw INDEX_NUM text and document number, not the
                ' cleaned values.
                UpdateStatus("Converting unplatted legal " & strSortData & " for doc " & strDocNumber, False)
                ' Fields with no source column here are set to fixed defaults: an empty
                ' SurveyName, and 0 for AbstractNumber, Page and LegalCompare.
                Dim legal As New ConversionStorage.Domain.Legal()
                legal.DocID = intDoc
                legal.CityID = cityID
                legal.SubdivisionID = subdivisionID
                legal.Lot = cleanLegal.Lot
                legal.Block = cleanLegal.Block
                legal.Twp = cleanLegal.Twp
                legal.Rge = cleanLegal.Rge
                legal.Sec = cleanLegal.Sec
                legal.Legal = cleanLegal.Legal
                legal.Notes = cleanLegal.Notes
                legal.Custom1 = cleanLegal.Custom1
                legal.Custom2 = cleanLegal.Custom2
                legal.Custom3 = cleanLegal.Custom3
                legal.LegalSort = intLegalSort
                legal.SurveyName = String.Empty
                legal.AbstractNumber = 0
                legal.Page = 0
                legal.LegalCompare = 0L

                ' Only a positive document ID is stored. A failed store is logged with the
                ' document number and the loop moves on to the next row. The log is flushed after
                ' each attempt so entries survive a later failure.
                If intDoc > 0 Then
                    Try
                        ConversionStorage.DataController.legals.StoreLegal(legal)
                    Catch ex As Exception
                        WriteLogEntry(strDocNumber & "> exception occurred writing legal record: " & ex.Message)
                    Finally
                        mLogWriter.Flush()
                    End Try
                Else
                    ' The unmatched document number is not included in this log line.
                    WriteLogEntry("No document found for legal entry")
                End If

            Loop


            ' The reader is closed before cmdLegals runs a second query, since that command's
            ' connection is reused for the platted pass.
            drLegal.Close()

            ' do the same process for the platted legals
            strSQL = "SELECT * FROM [Legal Table (platted)]"
            ' The platted table is read the same way, but it supplies only document number, sort,
            ' city, subdivision, block, lot and notes.
            cmdLegals.CommandText = strSQL
            drLegal = cmdLegals.ExecuteReader()
            Do While drLegal.Read
                Dim strLegalSortData As String = String.Empty
                Dim strDocNumberData As String = String.Empty
                Dim strDocNumberFld As String = String.Empty
                Dim strSortData As String = String.Empty
                Dim intLegalSort As Integer

                Dim fields As New List(Of DirtyFieldData)
                Dim field As DirtyFieldData
                ' In this pass the document number comes from TN_NUMBER instead of DocNumber, and
                ' it is still stored under the DocNumber field name.
                Dim strFieldName As String = "TN_NUMBER"   'table TN_NUMBER field TN_NUMBER
                strDocNumberData = String.Empty
                If Not String.IsNullOrEmpty(strFieldName) Then
                    If Not IsDBNull(drLegal.Item(strFieldName)) Then
                        strDocNumberData = Trim$(drLegal.Item(strFieldName))
                    End If
                End If
                field = New DirtyFieldData()
                field.DataType = ConvertedDataType.String
                field.FieldName = "DocNumber"
                field.SingleValue = strDocNumberData
                fields.Add(field)
                ' The lookup uses the same department ID as the unplatted pass.
                Dim intDoc As Integer = GetDocID(conDest, strDocNumberData, intDepartmentID)

                strFieldName = "INDEX_NUM"
                strSortData = String.Empty
                If Not String.IsNullOrEmpty(strFieldName) Then
                    If Not IsDBNull(drLegal.Item(strFieldName)) Then
                        strSortData = Trim$(drLegal.Item(strFieldName))
                    End If
                End If
                field = New DirtyFieldData()
                field.DataType = ConvertedDataType.Numeric
                field.FieldName = "Sort"
                field.SingleValue = strSortData
                fields.Add(field)


                ' The value is later resolved with GetCityIDByCode, so this column is treated as a
                ' code rather than a name.
                strFieldName = "cityname"  'Table: CITY_NAME_TABLE     Field: CITY_NAME_DESC
                Dim strData As String = String.Empty
                If Not String.IsNullOrEmpty(strFieldName) Then
                    If Not IsDBNull(drLegal.Item(strFieldName)) Then
                        strData = Trim$(drLegal.Item(strFieldName))
                    End If
                End If
                field = New DirtyFieldData()
                field.DataType = ConvertedDataType.String
                field.FieldName = "City"
                field.SingleValue = strData
                fields.Add(field)

                strFieldName = "subdivision_desc"
                strData = String.Empty
                If Not String.IsNullOrEmpty(strFieldName) Then
                    If Not IsDBNull(drLegal.Item(strFieldName)) Then
                        strData = Trim$(drLegal.Item(strFieldName))
                    End If
                End If
                field = New DirtyFieldData()
                field.DataType = ConvertedDataType.String
                field.FieldName = "Subdivision"
                field.SingleValue = strData
                fields.Add(field)

                strFieldName = "block_num_desc"
                strData = String.Empty
                If Not String.IsNullOrEmpty(strFieldName) Then
                    If Not IsDBNull(drLegal.Item(strFieldName)) Then
                        strData = Trim$(drLegal.Item(strFieldName))
                    End If
                End If
                field = New DirtyFieldData()
                field.DataType = ConvertedDataType.String
                field.FieldName = "Block"
                field.SingleValue = strData
                fields.Add(field)

                ' The lot comes from LOT_NUM_DESC here, where the unplatted pass reads Lot.
                strFieldName = "LOT_NUM_DESC"
                strData = String.Empty
                If Not String.IsNullOrEmpty(strFieldName) Then
                    If Not IsDBNull(drLegal.Item(strFieldName)) Then
                        strData = Trim$(drLegal.Item(strFieldName))
                    End If
                End If
                field = New DirtyFieldData()
                field.DataType = ConvertedDataType.String
                field.FieldName = "Lot"
                field.SingleValue = strData
                fields.Add(field)

                strFieldName = "additional_desc"
                strData = String.Empty
                If Not String.IsNullOrEmpty(strFieldName) Then
                    If Not IsDBNull(drLegal.Item(strFieldName)) Then
                        strData = Trim$(drLegal.Item(strFieldName))
                    End If
                End If
                field = New DirtyFieldData()
                field.DataType = ConvertedDataType.String
                field.FieldName = "Notes"
                field.SingleValue = strData
                fields.Add(field)

                ' No Sec, Twp, Rge, Legal or custom entries are supplied in this pass, so those
                ' Legal properties take whatever Clean returns when the fields are absent.
                Dim cleanLegal As CleanedUpLegal = LegalTextCleaner.Clean(fields)
                intLegalSort = cleanLegal.Sort
                ' Platted rows resolve city and subdivision by code through the ...ByCode lookups,
                ' in contrast to the name lookups in the unplatted pass.
                Dim cityID As Integer = GetCityIDByCode(conDest, cleanLegal.CityName)
                Dim subdivisionID As Integer = GetSubIDByCode(conDest, cleanLegal.SubdivisionName)
                UpdateStatus("Converting platted legal " & strSortData & " for doc " & strDocNumberData, False)

                Dim legal As New ConversionStorage.Domain.Legal()
                legal.DocID = intDoc
                legal.CityID = cityID
                legal.SubdivisionID = subdivisionID
                legal.Lot = cleanLegal.Lot
                legal.Block = cleanLegal.Block
                legal.Twp = cleanLegal.Twp
                legal.Rge = cleanLegal.Rge
                legal.Sec = cleanLegal.Sec
                legal.Legal = cleanLegal.Legal
                legal.Notes = cleanLegal.Notes
                legal.Custom1 = cleanLegal.Custom1
                legal.Custom2 = cleanLegal.Custom2
                legal.Custom3 = cleanLegal.Custom3
                legal.LegalSort = intLegalSort
                legal.SurveyName = String.Empty
                legal.AbstractNumber = 0
                legal.Page = 0
                legal.LegalCompare = 0L

                ' The same store rule applies as in the unplatted pass: store only when a document
                ' was found, log exceptions with the TN number, and flush after each attempt.
                If intDoc > 0 Then
                    Try
                        ConversionStorage.DataController.legals.StoreLegal(legal)
                    Catch ex As Exception
                        WriteLogEntry(strDocNumberData & "> exception occurred writing legal record: " & ex.Message)
                    Finally
                        mLogWriter.Flush()
                    End Try
                Else
                    WriteLogEntry("No Document found for legal entry")
                End If

            Loop

            ' The reader and commands are released here inside the department branch; conSrc and
            ' conDest stay open for the caller.
            drLegal.Close()
            cmdLegals.Dispose()
            cmdLegalsRead.Dispose()
            cmdInsert.Dispose()
        End If

    End Sub


#End Region

#End Region

End Class
