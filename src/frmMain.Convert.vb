' Copies records from a source database into a destination schema, one kind of record per step,
' with each step switched on by its own checkbox on the form. Convert builds the connection
' strings by filling the [server] and [database] tokens of template strings. It opens an OLE DB
' source connection, an OLE DB and a SqlClient connection to the destination, and hands
' DataController the same destination. It then calls the checked steps in a fixed order, logging
' through the mLogFile and mLogWriter fields that WriteLogEntry writes to. Each Convert routine
' reads source rows through a reader and writes each one to the destination, either as a
' SqlCommand insert or through DataController storage.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports ConversionStorage

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Connections are opened before the Try block, so a failure while opening one propagates
    ''' before the form is disabled or the log file is touched, and the Finally cleanup does not run
    ''' for it.
    ''' </summary>
    Public Sub Convert()
        Dim dataConn As System.Data.OleDb.OleDbConnection
        Dim destConn As System.Data.OleDb.OleDbConnection
        Dim sqlCLConn As System.Data.SqlClient.SqlConnection
        Dim sourceOdbcConn As System.Data.Odbc.OdbcConnection
        Dim strSqlCLConn As String

        Dim destSql As String = txtDestSql.Text
        Dim destData As String = txtDestDatabase.Text
        Dim srcConString As String
        Dim strConn As String
        Dim sourceSql As String = txtSrcServer.Text
        Dim sourceData As String = txtSrcData.Text
        Dim logDir As String

        sourceOdbcConn = New System.Data.Odbc.OdbcConnection
        dataConn = New System.Data.OleDb.OleDbConnection

        ' Replace swaps every occurrence of each token, and [database] is filled first, so a
        ' database name that itself contained "[server]" would then be replaced by the server name
        ' too.
        srcConString = _
            Replace(Replace(SQL_CONSTR, "[database]", sourceData), "[server]", sourceSql)
        dataConn.ConnectionString = srcConString

        dataConn.Open()

        'Open up our connection to the destination database
        destConn = New OleDb.OleDbConnection

        'Now set our connection string to connect to our database
        strConn = String.Empty
        ' The checkbox only picks the template for the destination OLE DB connection; the
        ' SqlClient connection below always uses SQLCLIENT_CONSTR.
        If chkSql2000.Checked Then
            strConn = SQL2000_CONSTR
        Else
            strConn = SQL_CONSTR
        End If
        strConn = Replace(Replace(strConn, "[database]", destData), "[server]", destSql)
        destConn.ConnectionString = strConn

        destConn.Open()

        ' This SqlClient connection to the destination server and database is the conDest that
        ' every conversion step below writes through.
        strSqlCLConn = Replace(Replace(SQLCLIENT_CONSTR, "[database]", destData), "[server]", destSql)
        sqlCLConn = New SqlConnection(strSqlCLConn)
        sqlCLConn.Open()

        ' DataController is given the destination before any step runs; ConvertInstruments and
        ' ConvertInstrumentsSqlCl store instruments through it rather than through their conDest
        ' argument.
        DataController.CreateConnectionString(destSql, destData)

        logDir = txtLog.Text
        ' Guarantees a separator before "log.txt", so "C:\Logs" becomes "C:\Logs\log.txt"; an
        ' empty box gives "\log.txt", which resolves to the root of the current drive.
        If Not logDir.EndsWith("\") Then
            logDir &= "\"
        End If

        ' The wait cursor and disabled form are set just before the Try, so the Finally block is
        ' what always restores them.
        Me.Cursor = Cursors.WaitCursor
        SetFormState(False)

        Try
            ' FileMode.Append creates log.txt when it is missing and otherwise adds to its end, so
            ' each run's entries follow those of earlier runs.
            mLogFile = New FileStream(logDir & "log.txt", FileMode.Append)
            mLogWriter = New StreamWriter(mLogFile)

            ' Steps run in the order written here, not the order the boxes were ticked, and each
            ' runs only when its own box is checked.
            Me.WriteLogEntry("Begin conversion [" & Now.ToShortDateString & " " & Now.ToLongTimeString & "]")
            If chkInst.Checked Then
                'converting instruments
                WriteLogEntry("Converting instruments...")
                ConvertInstruments(dataConn, sqlCLConn)
            End If

            If chkSubdiv.Checked Then
                'converting subdivisions
                WriteLogEntry("Converting subdivisions...")
                ' The city, subdivision and legal steps are handed the ODBC connection, while the
                ' other steps read through the OLE DB source connection.
                ConvertCitiesAndSubs(sourceOdbcConn, sqlCLConn)
            End If

            If chkDocs.Checked Then
                'convert docs
                WriteLogEntry("Converting documents...")
                ConvertDocs(dataConn, sqlCLConn)
            End If

            If chkNames.Checked Then
                'convert parties
                WriteLogEntry("Converting parties...")
                ConvertParties(dataConn, sqlCLConn)
            End If

            If chkMarriageLicenses.Checked Then
                'convert marr lic
                WriteLogEntry("Converting marriage licenses...")
                ConvertMarriageLicenses(dataConn, sqlCLConn)
            End If

            If chkParcel.Checked Then
                'convert title documents
                WriteLogEntry("Converting title documents...")
                ConvertTitleDocs(dataConn, sqlCLConn)
            End If

            If chkPartyAddress.Checked Then
                'convert second owner and seller
                WriteLogEntry("Converting second owner and seller...")
                ConvertSecondOwnerAndSeller(dataConn, sqlCLConn)
            End If

            If chkTitles.Checked Then
                'convert titles
                WriteLogEntry("Converting titles and liens...")
                ConvertTitles_Liens(dataConn, sqlCLConn)

            End If

            If chkRelated.Checked Then
                'convert missed liens
                WriteLogEntry("Converting missed liens...")
                ConvertVesselCodes(dataConn, sqlCLConn)
            End If

            If chkLegal.Checked Then
                WriteLogEntry("Converting legals...")
                ConvertLegals(sourceOdbcConn, sqlCLConn)
            End If

            If chkImages.Checked Then
                'convert images
                WriteLogEntry("Converting images...")
                ConvertImagesZalberix(dataConn, sqlCLConn)
            End If

            If chkAddMissingMaps.Checked Then
                WriteLogEntry("Adding missing maps...")
                ImportMissingMaps(dataConn, sqlCLConn)
            End If

            Me.WriteLogEntry("End conversion [" & Now.ToShortDateString & " " & Now.ToLongTimeString & "]" _
                             & Environment.NewLine & Environment.NewLine)
            ' Flushing pushes buffered entries to the file before the completion status appears;
            ' closing the writer in Finally would also flush.
            mLogWriter.Flush()

            ' Reached only if every selected step returned normally; an exception from any step
            ' skips this line and propagates after the Finally block has run.
            Me.UpdateStatus("Conversion complete!", True)
        Finally
            ' Closing the writer also closes mLogFile underneath it. A log that could not be opened
            ' leaves no new writer, and closing an earlier run's writer again does nothing.
            If mLogWriter IsNot Nothing Then mLogWriter.Close()

            Me.Cursor = Cursors.Default
            ' The form is re-enabled after every selected step has finished, or one has failed.
            Me.SetFormState(True)

            ' Cleanup runs whether or not a step failed; all four connections were created before
            ' the Try, so none of them is Nothing here.
            sourceOdbcConn.Close()
            sourceOdbcConn.Dispose()

            dataConn.Close()
            dataConn.Dispose()

            destConn.Close()
            destConn.Dispose()

            sqlCLConn.Close()
            sqlCLConn.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Makes three passes over the source: DOCTYPE rows become instruments, distinct SEARCHGR
    ''' descriptions become InstrumentGroups, then every SEARCHGR row becomes a group-to-instrument
    ''' link. The third pass finds groups by the names the second pass inserted, so the passes must
    ''' stay in this order.
    ''' </summary>
    Public Sub ConvertInstrumentsSqlCl(ByVal conSrc As OleDbConnection, ByVal conDest As SqlConnection)
        Dim cmdSrc As OleDbCommand = New OleDbCommand
        Dim cmdDest As SqlCommand = New SqlCommand
        Dim grName As String
        Dim rsSrc As OleDb.OleDbDataReader
        Dim strSql As String

        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest

        'document types
        strSql = "SELECT doc_type, [name] FROM dbo.DOCTYPE"

        cmdSrc.CommandText = strSql
        rsSrc = cmdSrc.ExecuteReader

        While rsSrc.Read
            Dim strInstName As String
            Dim strInstCode As String
            Dim dirtyFields As List(Of DirtyFieldData)
            Dim field As DirtyFieldData
            Dim inst As ConversionStorage.Domain.Instrument
            Dim cInst As CleanedUpInstrument

            strInstName = String.Empty
            strInstCode = String.Empty
            dirtyFields = New List(Of DirtyFieldData)

            ' A row with a null name is skipped entirely, while a null doc_type still yields an
            ' instrument, with an empty code.
            If Not IsDBNull(rsSrc("name")) Then
                strInstName = Trim(rsSrc("name"))
                field = New DirtyFieldData
                field.DataType = ConvertedDataType.String
                field.FieldName = "InstrumentName"
                field.SingleValue = strInstName
                dirtyFields.Add(field)

                If Not IsDBNull(rsSrc("doc_type")) Then
                    strInstCode = Trim(rsSrc("doc_type"))
                Else
                    strInstCode = String.Empty
                End If
                field = New DirtyFieldData
                field.DataType = ConvertedDataType.String
                field.FieldName = "InstrumentCode"
                field.SingleValue = strInstCode

                ' The code field goes to the cleaner only when the trimmed name is non-empty; a
                ' name of only spaces sends just the name field.
                If Not String.IsNullOrEmpty(strInstName) Then
                    dirtyFields.Add(field)
                End If

                ' The stored name and code are the cleaner's output, not the trimmed source text;
                ' BookTypeID 0 and empty parties are fixed defaults for every instrument.
                cInst = InstrumentTextCleaner.Clean(dirtyFields)
                inst = New ConversionStorage.Domain.Instrument
                inst.Name = cInst.InstName
                inst.Code = cInst.InstCode
                inst.BookTypeID = 0
                inst.Party1 = String.Empty
                inst.Party2 = String.Empty
                DataController.Instruments.StoreInstrument(inst)
            End If

        End While

        rsSrc.Close()

        strSql = "SELECT DISTINCT description FROM dbo.SEARCHGR"

        cmdSrc.CommandText = strSql
        rsSrc = cmdSrc.ExecuteReader

        While rsSrc.Read ' retrieve instrument group names
            ' Concatenating with String.Empty turns a DBNull description into "", which the check
            ' below then skips.
            grName = rsSrc("description") & String.Empty

            ' DISTINCT makes each description one insert per run, with the same text stored as
            ' both Name and Description.
            If Not String.IsNullOrEmpty(grName) Then
                strSql = "INSERT INTO InstrumentGroups ([Name], [Description]) VALUES (@Name, @Description)"
                cmdDest.CommandText = strSql
                cmdDest.Parameters.Clear()
                cmdDest.Parameters.AddWithValue("@Name", grName)
                cmdDest.Parameters.AddWithValue("@Description", grName)
                cmdDest.ExecuteNonQuery()
            End If
        End While

        rsSrc.Close()

        strSql = "SELECT * FROM dbo.SEARCHGR"

        cmdSrc.CommandText = strSql
        rsSrc = cmdSrc.ExecuteReader

        While rsSrc.Read
            Dim description As String = String.Empty
            Dim docType As String = String.Empty
            Dim grId As Integer
            Dim instId As Integer

            description = rsSrc("description") & String.Empty
            docType = rsSrc("doc_type") & String.Empty

            ' Reset per row so a value from the previous row never carries over; an empty
            ' description leaves grId at 0.
            grId = 0 : instId = 0

            If Not String.IsNullOrEmpty(description) Then
                strSql = "SELECT ID FROM InstrumentGroups " & _
                    "WHERE [Name] = @Name"
                cmdDest.CommandText = strSql
                cmdDest.Parameters.Clear()
                cmdDest.Parameters.AddWithValue("@Name", description)
                ' ExecuteScalar returns Nothing when no group has that name, and Nothing & "" is
                ' "", which Val turns into 0.
                grId = Val(cmdDest.ExecuteScalar & "")
            End If

            instId = GetInstIDByCode(conDest, docType)

            ' Every SEARCHGR row produces a link row; the ids are Integers, so they are
            ' concatenated as numeric literals rather than passed as parameters.
            strSql = "INSERT INTO InstrumentGroupInstruments (InstrumentGroupID, InstrumentID) VALUES (" & _
                grId & ", " & instId & ")"

            cmdDest.CommandText = strSql
            cmdDest.Parameters.Clear()
            cmdDest.ExecuteNonQuery()

        End While

        rsSrc.Close()

        cmdSrc.Dispose()
        cmdDest.Dispose()
    End Sub

    ''' <summary>
    ''' Reads dmbook.csv through the ODBC connection. The query runs once through the adapter into
    ''' dtSrc and then again as a reader, and only the reader's rows are inserted.
    ''' </summary>
    Public Sub ConvertBookTypes(ByVal conSrc As Odbc.OdbcConnection, ByVal conDest As SqlConnection)
        Dim cmdSrc As Odbc.OdbcCommand = New Odbc.OdbcCommand
        Dim cmdDest As SqlCommand = New SqlCommand
        Dim rsSrc As Odbc.OdbcDataReader
        Dim strSql As String
        Dim daSrc As New OdbcDataAdapter
        Dim dtSrc As New DataTable
        Dim count As Integer

        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest

        'books
        strSql = "SELECT * FROM dmbook.csv"

        cmdSrc.CommandText = strSql

        daSrc.SelectCommand = cmdSrc
        daSrc.Fill(dtSrc)

        count = dtSrc.Rows.Count
        rsSrc = cmdSrc.ExecuteReader()

        While rsSrc.Read

            Dim booktype, bookno As String
            Dim lastPage As Integer
            Dim maxpages As Integer

            booktype = rsSrc("BookName") & ""
            bookno = rsSrc("BookNo") & ""
            ' Val reads leading digits and yields 0 for an empty string, so a blank LastPage
            ' becomes 0 and "250 pages" becomes 250.
            lastPage = Val(rsSrc("LastPage") & "")
            maxpages = Val(rsSrc("MaxPages") & "")

            ' The two names go in as parameters, while the page numbers are Integers concatenated
            ' into the text; LastPage is stored as NextAvailPage.
            strSql = "INSERT INTO BookTypes (TypeName, CurrentBookName, NextAvailPage, MaxPagesPerBook) VALUES (" & _
                "@TypeName, " & _
                "@CurrentBookName, " & _
                lastPage & ", " & _
                maxpages & ")"

            cmdDest.CommandText = strSql
            cmdDest.Parameters.Clear()
            cmdDest.Parameters.AddWithValue("@TypeName", booktype)
            cmdDest.Parameters.AddWithValue("@CurrentBookName", bookno)
            cmdDest.ExecuteNonQuery()

        End While

        rsSrc.Close()

        cmdSrc.Dispose()
        cmdDest.Dispose()
    End Sub

    ''' <summary>
    ''' Reads TBL_CONTACTS from a SqlClient source, once through the adapter into dtSrc and once
    ''' more as a reader.
    ''' </summary>
    Public Sub ConvertCustomers(ByVal conSrc As SqlConnection, ByVal conDest As SqlConnection)
        Dim cmdSrc As SqlCommand = New SqlCommand
        Dim cmdDest As SqlCommand = New SqlCommand
        Dim rsSrc As SqlDataReader
        Dim strSql As String
        Dim daSrc As New SqlDataAdapter
        Dim dtSrc As New DataTable

        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest

        'contacts
        strSql = "SELECT * FROM TBL_CONTACTS"

        cmdSrc.CommandText = strSql

        daSrc.SelectCommand = cmdSrc
        daSrc.Fill(dtSrc)

        rsSrc = cmdSrc.ExecuteReader

        While rsSrc.Read
            'each row is a new controller or title company
        End While

        rsSrc.Close()

        cmdSrc.Dispose()
        cmdDest.Dispose()
    End Sub

    ''' <summary>
    ''' Builds one instrument per TBL_CLERKITEMS row that has an ItemDescription, in the same way as
    ''' the DOCTYPE pass of ConvertInstrumentsSqlCl.
    ''' </summary>
    Public Sub ConvertInstruments(ByVal conSrc As OleDbConnection, ByVal conDest As SqlConnection)
        Dim cmdSrc As OleDbCommand = New OleDbCommand
        Dim cmdDest As SqlCommand = New SqlCommand
        Dim rsSrc As System.Data.OleDb.OleDbDataReader
        Dim strSql As String
        Dim daSrc As New OleDbDataAdapter
        Dim dtSrc As New DataTable
        Dim feeStructureId As Integer

        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest

        ' Looked up once before the loop, so every instrument from this table gets the "Recording"
        ' fee structure.
        feeStructureId = GetFeeStructureID(conDest, "Recording")

        'clerk items
        strSql = "SELECT * FROM TBL_CLERKITEMS"

        cmdSrc.CommandText = strSql

        daSrc.SelectCommand = cmdSrc
        ' dtSrc is filled here, but the instruments come from the separate reader opened next.
        daSrc.Fill(dtSrc)

        rsSrc = cmdSrc.ExecuteReader()

        While rsSrc.Read

            Dim strInstName As String = String.Empty
            Dim strInstCode As String = String.Empty
            Dim dirtyFields As List(Of DirtyFieldData)
            Dim field As DirtyFieldData
            Dim cleanInst As CleanedUpInstrument
            Dim inst As ConversionStorage.Domain.Instrument
            dirtyFields = New List(Of DirtyFieldData)

            'set our instrument name and description
            If Not IsDBNull(rsSrc("ItemDescription")) Then
                strInstName = Trim(rsSrc("ItemDescription"))
                field = New DirtyFieldData
                field.DataType = ConvertedDataType.String
                field.FieldName = "InstrumentName"
                field.SingleValue = strInstName
                dirtyFields.Add(field)

                'code
                strInstCode = Trim(rsSrc("ItemID"))

                field = New DirtyFieldData
                field.DataType = ConvertedDataType.String
                field.FieldName = "InstrumentCode"
                field.SingleValue = strInstCode
                If Not String.IsNullOrEmpty(strInstName) Then
                    dirtyFields.Add(field)
                End If

                cleanInst = InstrumentTextCleaner.Clean(dirtyFields)

                inst = New ConversionStorage.Domain.Instrument
                inst.Name = cleanInst.InstName
                inst.Code = cleanInst.InstCode
                inst.BookTypeID = 0
                inst.FeeStructureID = feeStructureId
                inst.Party1 = String.Empty
                inst.Party2 = String.Empty
                DataController.Instruments.StoreInstrument(inst)

            End If

        End While

        rsSrc.Close()

        cmdSrc.Dispose()
        cmdDest.Dispose()
    End Sub

    ''' <summary>
    ''' First makes sure Cities has a CityCode column, then inserts cities from CCAXREP.txt and
    ''' subdivisions from CCAYREP.txt. Each subdivision finds its city by description through
    ''' GetCityID, so the cities must be inserted first.
    ''' </summary>
    Public Sub ConvertCitiesAndSubs(ByVal conSrc As Odbc.OdbcConnection, ByVal conDest As SqlConnection)
        Dim cmdSrc As Odbc.OdbcCommand = New Odbc.OdbcCommand
        Dim cmdDest As SqlCommand = New SqlCommand
        Dim rsSrc As Odbc.OdbcDataReader
        Dim strSql As String
        Dim daSrc As New OdbcDataAdapter
        Dim dtSrc As New DataTable
        Dim cityList As New Collection 'don't know how to tell if cities already added in db
        Dim cityID As Integer = 0

        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest

        ' Checking INFORMATION_SCHEMA before the ALTER lets the method run again on a destination
        ' that already has the column without a duplicate-column error.
        strSql = "IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'Cities' AND COLUMN_NAME = 'CityCode') ALTER TABLE Cities ADD CityCode varchar(10)"
        cmdDest.CommandText = strSql
        cmdDest.ExecuteNonQuery()

        'cities
        strSql = "SELECT * FROM CCAXREP.txt"

        cmdSrc.CommandText = strSql
        rsSrc = cmdSrc.ExecuteReader()

        While rsSrc.Read
            Dim city As String
            Dim strCode As String

            city = rsSrc("Municipality Description") & String.Empty
            strCode = rsSrc("Municipality Code") & String.Empty

            ' Rows with an empty description are skipped; nothing checks for an existing city, so
            ' the same name appearing twice is inserted twice.
            If Not String.IsNullOrEmpty(city) Then
                strSql = "INSERT INTO Cities ([CityName], [CityCode]) VALUES (@CityName, @CityCode)"
                cmdDest.CommandText = strSql
                cmdDest.Parameters.Clear()
                cmdDest.Parameters.AddWithValue("@CityName", city)
                cmdDest.Parameters.AddWithValue("@CityCode", strCode)
                cmdDest.ExecuteNonQuery()
            End If
        End While

        rsSrc.Close()

        'subdivisions
        strSql = "SELECT * FROM CCAYREP.txt"

        cmdSrc.CommandText = strSql
        rsSrc = cmdSrc.ExecuteReader()

        While rsSrc.Read
            Dim strCity As String
            Dim strCode As String
            Dim strSub As String

            strCity = rsSrc("MunicipalityDescription") & ""
            strCode = rsSrc("SubdivisionCode").ToString & ""
            strSub = rsSrc("SubdivisionDescription") & ""

            ' Names longer than 70 characters keep only the first 70, so an 85-character name
            ' loses its last 15, and the log entry shows the shortened text.
            If strSub.Length > 70 Then
                strSub = strSub.Substring(0, 70)
                WriteLogEntry("Truncating subdivision " + strSub)
            End If
            ' Looked up by the municipality description text, which must match a CityName inserted
            ' in the first loop.
            cityID = GetCityID(conDest, strCity)

            ' The value is never Nothing after the concatenation above, and VB treats vbNullString
            ' as equal to "", so an empty code is stored as "UNKNOWN".
            If strCode = vbNullString Then
                strCode = "UNKNOWN"
            End If

            ' Status is updated for every subdivision row, which keeps the form showing progress
            ' through a long file.
            UpdateStatus("Converting Subdivisions " & strSub, False)
            ' cityID is an Integer concatenated as a literal, while the code and name go in as
            ' parameters.
            strSql = "INSERT INTO Subdivisions ([CityID], [SubCode], [SubdivisionName]) " & _
                "VALUES (" & cityID & ", @SubCode, @SubdivisionName)"

            cmdDest.CommandText = strSql
            cmdDest.Parameters.Clear()
            cmdDest.Parameters.AddWithValue("@SubCode", strCode)
            cmdDest.Parameters.AddWithValue("@SubdivisionName", strSub)

            ' A failed insert is logged, and the remaining subdivisions still go through.
            Try
                cmdDest.ExecuteNonQuery()
            Catch ex As Exception
                WriteLogEntry(strSub & "> exception occurred writing subdivision: " & ex.Message)
            End Try

        End While

        rsSrc.Close()

        cmdDest.Dispose()
        cmdSrc.Dispose()
    End Sub

End Class
