' Moves legacy data into the destination SQL Server database: titles and liens with their second
' owner and seller names, vessel codes and sales-tax numbers from an OLE DB source; party
' addresses, related documents and assessor numbers from an ODBC text source; and map images
' copied from a folder into the image store. Each converter reads source rows on the source
' connection and writes through a SqlCommand on the already open destination connection. Progress
' goes to UpdateStatus and skipped or truncated rows go to WriteLogEntry.
' ConvertSecondOwnerAndSeller, ConvertVesselCodes and ConvertMissedLiens update existing Titles
' rows by their Number column. The ODBC steps resolve documents through GetDocID, the image steps
' read or fill ConversionKey, and DoConversionReport counts what the steps leave behind.
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Data.OleDb

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds one Titles row for each legacy title, numbered as ConvertSecondOwnerAndSeller numbers
    ''' it, with its owner and seller names from the legacy contacts; then one Liens row for each
    ''' legacy lien, linked to its title.
    ''' </summary>
    Sub ConvertTitles_Liens(ByVal conSrc As OleDbConnection, ByVal conDest As SqlConnection)

        Dim cmdGetData As New OleDbCommand
        Dim cmdExecute As New SqlCommand
        Dim rdData As OleDbDataReader
        ' Keyed by the trimmed source title number, not the padded one, and compared
        ' case-insensitively; the lien loop looks titles up by the lien's trimmed TitleNumber, so
        ' both sides must stay in that raw form.
        Dim titleIDs As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Dim sql As String

        cmdGetData.Connection = conSrc
        cmdExecute.Connection = conDest

        UpdateStatus("Loading dbo_Title...", True)

        ' The LEFT JOINs keep titles whose buyer or seller has no contact row; such a name comes
        ' back as DBNull and is stored as an empty string.
        sql = "SELECT tbl_Titles.TitleNumber, Buyers.Name AS BuyerName, Sellers.Name AS SellerName FROM tbl_Titles LEFT JOIN tbl_Contacts Buyers ON tbl_Titles.BuyerID = Buyers.ContactID LEFT JOIN tbl_Contacts Sellers ON tbl_Titles.SellerID = Sellers.ContactID ORDER BY tbl_Titles.TitleNumber"
        cmdGetData.CommandText = sql
        rdData = cmdGetData.ExecuteReader()

        Do While rdData.Read()
            Dim strSourceNumber As String = String.Empty
            Dim strTitleNumber As String = String.Empty
            Dim strOwner As String = String.Empty
            Dim strSeller As String = String.Empty

            If Not IsDBNull(rdData.Item("TitleNumber")) Then
                strSourceNumber = Trim(rdData.Item("TitleNumber"))
                ' Keeps the first three characters and left-pads the rest to seven with zeros,
                ' e.g. "ABC123" becomes "ABC0000123". A source number shorter than three
                ' characters makes Substring throw, which ends the whole conversion.
                strTitleNumber = Microsoft.VisualBasic.Left(strSourceNumber, 3) & strSourceNumber.Substring(3, strSourceNumber.Length - 3).PadLeft(7, "0")
            End If

            If Not IsDBNull(rdData.Item("BuyerName")) Then
                strOwner = Trim(rdData.Item("BuyerName"))
                ' A name over 40 characters is logged in full under the padded title number, then
                ' cut to its first 40.
                If strOwner.Length > 40 Then
                    WriteLogEntry(strTitleNumber & "> truncating owner name " & strOwner)
                    strOwner = strOwner.Substring(0, 40)
                End If
            End If

            If Not IsDBNull(rdData.Item("SellerName")) Then
                strSeller = Trim(rdData.Item("SellerName"))
                If strSeller.Length > 40 Then
                    WriteLogEntry(strTitleNumber & "> truncating seller name " & strSeller)
                    strSeller = strSeller.Substring(0, 40)
                End If
            End If

            UpdateStatus("Converting title " & strTitleNumber, False)
            sql = "INSERT INTO Titles (Number, OwnerName, SellerName) VALUES (@Number, @OwnerName, @SellerName)"
            cmdExecute.CommandText = sql
            cmdExecute.Parameters.Clear()
            cmdExecute.Parameters.AddWithValue("@Number", strTitleNumber)
            cmdExecute.Parameters.AddWithValue("@OwnerName", strOwner)
            cmdExecute.Parameters.AddWithValue("@SellerName", strSeller)
            cmdExecute.ExecuteNonQuery()

            ' IDENT_CURRENT gives the last identity generated for Titles, read straight after the
            ' insert as this title's ID; the & "" and Val turn a null result into 0.
            cmdExecute.CommandText = "SELECT IDENT_CURRENT('Titles')"
            cmdExecute.Parameters.Clear()
            ' A source number seen twice overwrites the earlier entry, so the liens for that
            ' number attach to the later title.
            titleIDs(strSourceNumber) = CInt(Val(cmdExecute.ExecuteScalar() & ""))
            ' Lets the form repaint and handle input during a long loop.
            Application.DoEvents()
        Loop
        rdData.Close()

        UpdateStatus("Loading dbo_Lien...", True)

        sql = "SELECT tbl_Liens.LienID, tbl_Liens.TitleNumber, Lienholders.Name AS LienholderName, tbl_Liens.LienDate, tbl_Liens.ReleaseDate FROM tbl_Liens LEFT JOIN tbl_Contacts Lienholders ON tbl_Liens.LienholderID = Lienholders.ContactID ORDER BY tbl_Liens.LienID"
        cmdGetData.CommandText = sql
        rdData = cmdGetData.ExecuteReader()

        Do While rdData.Read()
            ' Appending "" turns a DBNull into an empty string instead of throwing.
            Dim strLienID As String = rdData.Item("LienID") & ""
            Dim strTitleNumber As String = Trim(rdData.Item("TitleNumber") & "")

            ' A lien whose title number was not converted is logged and skipped. A null
            ' TitleNumber becomes "" and matches only if a title with a null number was stored
            ' under "".
            If Not titleIDs.ContainsKey(strTitleNumber) Then
                WriteLogEntry(strLienID & "> no title " & strTitleNumber & " found for lien")
            Else
                UpdateStatus("Converting lien " & strLienID & " for title " & strTitleNumber, False)
                sql = "INSERT INTO Liens (TitleID, LienholderName, LienDate, ReleaseDate) VALUES (@TitleID, @LienholderName, @LienDate, @ReleaseDate)"
                cmdExecute.CommandText = sql
                cmdExecute.Parameters.Clear()
                cmdExecute.Parameters.AddWithValue("@TitleID", titleIDs(strTitleNumber))
                cmdExecute.Parameters.AddWithValue("@LienholderName", Trim(rdData.Item("LienholderName") & ""))
                ' Null dates arrive as DBNull.Value, which the SqlClient parameter sends as SQL
                ' NULL.
                cmdExecute.Parameters.AddWithValue("@LienDate", rdData.Item("LienDate"))
                cmdExecute.Parameters.AddWithValue("@ReleaseDate", rdData.Item("ReleaseDate"))
                cmdExecute.ExecuteNonQuery()
            End If
            Application.DoEvents()
        Loop

        rdData.Close()
        cmdExecute.Dispose()
        cmdGetData.Dispose()
    End Sub


    ''' <summary>
    ''' Fills OwnerName2 and SellerName2 on Titles rows from the AdditionalName of each title's
    ''' legacy buyer and seller, finding each row by the same padded number ConvertTitles_Liens
    ''' stores, so it only has rows to update after that step has run.
    ''' </summary>
    Sub ConvertSecondOwnerAndSeller(ByVal conSrc As OleDbConnection, ByVal conDest As SqlConnection)

        Dim cmdGetData As New OleDbCommand
        Dim cmdExecute As New SqlCommand

        Dim dapData As New OleDbDataAdapter
        Dim rdData As OleDbDataReader

        Dim tblData As New DataTable

        Dim intCount As Integer
        Dim sql As String

        UpdateStatus("Clearing Title and Lien Data...", True)

        cmdGetData.Connection = conSrc
        cmdExecute.Connection = conDest

        UpdateStatus("Loading dbo_Title...", True)

        ' The WHERE keeps only titles where at least one of the two contacts has an additional
        ' name.
        sql = "SELECT tbl_Titles.TitleNumber, Buyers.AdditionalName AS BuyerAdditional, Sellers.AdditionalName AS SellerAdditional FROM tbl_Titles LEFT JOIN tbl_Contacts Buyers ON tbl_Titles.BuyerID = Buyers.ContactID LEFT JOIN tbl_Contacts Sellers ON tbl_Titles.SellerID = Sellers.ContactID WHERE Buyers.AdditionalName IS NOT NULL OR Sellers.AdditionalName IS NOT NULL"

        cmdGetData.CommandText = sql
        dapData.SelectCommand = cmdGetData
        ' The same query runs twice: once into tblData to get the row count, then again as a
        ' reader for the loop.
        dapData.Fill(tblData)
        intCount = tblData.Rows.Count

        rdData = cmdGetData.ExecuteReader()

        Do While rdData.Read()

            Dim strBuyer2 As String = String.Empty
            Dim strSeller2 As String = String.Empty
            Dim strTitleNumber As String = String.Empty

            If Not IsDBNull(rdData.Item("TitleNumber")) Then
                strTitleNumber = Trim(rdData.Item("TitleNumber"))
                ' Same padding as ConvertTitles_Liens, e.g. "ABC123" to "ABC0000123", so the
                ' UPDATE's WHERE matches the stored Number.
                strTitleNumber = Microsoft.VisualBasic.Left(strTitleNumber, 3) & strTitleNumber.Substring(3, strTitleNumber.Length - 3).PadLeft(7, "0")
            End If

            If Not IsDBNull(rdData.Item("BuyerAdditional")) Then
                strBuyer2 = Trim(rdData.Item("BuyerAdditional"))
                If strBuyer2.Length > 40 Then
                    WriteLogEntry(strTitleNumber & "> truncating owner2 name " & strBuyer2)
                    strBuyer2 = strBuyer2.Substring(0, 40)
                End If
            End If

            If Not IsDBNull(rdData.Item("SellerAdditional")) Then
                strSeller2 = Trim(rdData.Item("SellerAdditional"))
                If strSeller2.Length > 40 Then
                    WriteLogEntry(strTitleNumber & "> truncating seller2 name " & strSeller2)
                    strSeller2 = strSeller2.Substring(0, 40)
                End If
            End If

            ' Either name being present triggers the update; the absent one is written as an empty
            ' string, not left unchanged.
            If Not String.IsNullOrEmpty(strSeller2) Or Not String.IsNullOrEmpty(strBuyer2) Then
                UpdateStatus("Converting second owner and seller info for title " & strTitleNumber, False)
                ' Values are built into the statement text, each passed through SqlSafe first.
                sql = "UPDATE Titles SET OwnerName2 = '" & SqlSafe(strBuyer2) & "', " & _
                                            "SellerName2 = '" & SqlSafe(strSeller2) & "' " & _
                    "WHERE Number = '" & SqlSafe(strTitleNumber) & "'"

                cmdExecute.CommandText = sql
                cmdExecute.ExecuteNonQuery()
            End If
        Loop

        rdData.Close()
        cmdExecute.Dispose()
        cmdGetData.Dispose()
    End Sub

    ''' <summary>
    ''' Sets type code, body, vessel type, propulsion, hull, engine and prior state on Titles rows
    ''' from the legacy vehicle history, body style lookup and vessel info tables.
    ''' </summary>
    Sub ConvertVesselCodes(ByVal conSrc As OleDbConnection, ByVal conDest As SqlConnection)

        Dim cmdGetData As New OleDbCommand
        Dim cmdExecute As New SqlCommand

        Dim dapData As New OleDbDataAdapter
        Dim rdData As OleDbDataReader

        Dim tblData As New DataTable

        Dim intCount As Integer
        Dim sql As String

        cmdGetData.Connection = conSrc
        cmdExecute.Connection = conDest

        sql = "SELECT DeptID FROM Departments WHERE DeptName = 'TITLES'"
        cmdExecute.CommandText = sql
        Dim intTitlesDept As Integer = Val(cmdExecute.ExecuteScalar() & "")

        UpdateStatus("Loading dbo_Title...", True)

        ' The three lookup tables are inner joined to the vessel info, so only titles whose vessel
        ' info matches a propulsion, engine drive and hull material row are returned, ordered by
        ' body style code.
        sql = "SELECT tbl_Titles.TitleNumber, tbl_VehiclesHistory.BodyStyleCode, BodyStyle, BodyStyleClass, " & _
                "tbl_lk_HullMaterials.[CodeValue] AS HullMaterial, tbl_lk_PropulsionTypes.[codeValue] AS PropulsionType, " & _
                "tbl_lk_EngineDriveTypes.[codeValue] AS EngineDriveType, tbl_Titles.PriorState " & _
                "FROM tbl_Titles LEFT JOIN tbl_VehiclesHistory ON tbl_Titles.VehicleHistoricalID = tbl_VehiclesHistory.VehicleID " & _
                "LEFT JOIN tbl_lk_BodyStyle ON tbl_VehiclesHistory.BodyStyleCode = tbl_lk_BodyStyle.BodyStyleCode " & _
                "LEFT JOIN tbl_TitleVesselInfo ON tbl_Titles.TitleNumber = tbl_TitleVesselInfo.TitleNumber " & _
                    "INNER JOIN tbl_lk_PropulsionTypes ON tbl_lk_PropulsionTypes.PropulsionTypesID = tbl_TitleVesselInfo.PropulsionType " & _
                    "INNER JOIN tbl_lk_EngineDriveTypes ON tbl_lk_EngineDriveTypes.EngineDriveTypesID = tbl_TitleVesselInfo.EngineDriveType " & _
                    "INNER JOIN tbl_lk_HullMaterials ON tbl_lk_HullMaterials.HullMaterialID = tbl_TitleVesselInfo.HullMaterial " & _
                "WHERE tbl_Titles.TitleNumber IN (tbl_TitleVesselInfo.TitleNumber) " & _
                "ORDER BY tbl_VehiclesHistory.BodyStyleCode"

        cmdGetData.CommandText = sql
        dapData.SelectCommand = cmdGetData
        ' The row count comes from filling tblData; the loop then reruns the same query as a
        ' reader.
        dapData.Fill(tblData)
        intCount = tblData.Rows.Count

        rdData = cmdGetData.ExecuteReader()

        Do While rdData.Read()

            Dim strTitleNumber As String = String.Empty
            Dim strFieldName As String = "TitleNumber"
            Dim strDocPro As String
            Dim strBoat As String
            Dim strVesselType As String
            Dim strTypeCode As String
            Dim strHullType As String
            Dim strPropType As String
            Dim strEngine As String
            Dim strState As String

            If Not String.IsNullOrEmpty(strFieldName) Then
                ' A null title number leaves strTitleNumber empty, which in turn leaves strDocPro
                ' empty.
                If Not IsDBNull(rdData(strFieldName)) Then strTitleNumber = Trim(rdData(strFieldName))
            End If

            strDocPro = String.Empty
            ' Takes the first two characters, a dash, then everything from index 3 on padded to
            ' seven, dropping the third character: "ABC12345" becomes "AB-0012345". Numbers of six
            ' characters or fewer leave strDocPro empty.
            If strTitleNumber.Length > 6 Then strDocPro = Microsoft.VisualBasic.Left(strTitleNumber, 2) & "-" & strTitleNumber.Substring(3, strTitleNumber.Length - 3).PadLeft(7, "0")

            strBoat = String.Empty
            strVesselType = String.Empty
            strTypeCode = String.Empty
            strHullType = String.Empty
            strPropType = String.Empty
            strEngine = String.Empty

            ' Only rows with a body style class are updated. Class "VSL" gets TypeCode W, the body
            ' style code as VesselType and an empty Body; any other class gets TypeCode R and Body
            ' "BOAT".
            If Not IsDBNull(rdData("BodyStyleClass")) Then
                If rdData("BodyStyleClass") = "VSL" Then
                    strBoat = String.Empty
                    strVesselType = Trim(rdData("BodyStyleCode"))
                    strTypeCode = "W"
                Else
                    strBoat = "BOAT"
                    strVesselType = String.Empty
                    strTypeCode = "R"
                End If

                If Not IsDBNull(rdData("HullMaterial")) Then strHullType = Trim(rdData("HullMaterial")) & ""
                If Not IsDBNull(rdData("PropulsionType")) Then strPropType = Trim(rdData("PropulsionType")) & ""
                If Not IsDBNull(rdData("EngineDriveType")) Then strEngine = Trim(rdData("EngineDriveType"))

                ' Reset on every row so a null PriorState writes an empty string instead of the
                ' previous title's state.
                strState = String.Empty

                If Not IsDBNull(rdData("PriorState")) Then strState = Trim(rdData("PriorState")) & ""

                UpdateStatus("Updating vessel info for title " & strDocPro, False)

                ' Every field is overwritten, including with empty strings, on the Titles row
                ' whose Number equals strDocPro.
                sql = "UPDATE Titles SET " & _
                    "TypeCode = '" & SqlSafe(strTypeCode) & "', " & _
                    " Body = '" & SqlSafe(strBoat) & "', " & _
                    "VesselType = '" & SqlSafe(strVesselType) & "', " & _
                    "PropType = '" & SqlSafe(strPropType) & "', " & _
                    "HullType = '" & SqlSafe(strHullType) & "', " & _
                    "EngineType = '" & SqlSafe(strEngine) & "', " & _
                    "State = '" & SqlSafe(strState) & "' " & _
                    "WHERE Number  = '" & SqlSafe(strDocPro) & "'"

                cmdExecute.CommandText = sql
                cmdExecute.ExecuteNonQuery()
            End If
        Loop

        rdData.Close()
        cmdExecute.Dispose()
        cmdGetData.Dispose()
    End Sub

    ''' <summary>
    ''' Copies sales-tax numbers from the legacy table onto Titles rows whose SalesTaxNumber is
    ''' still an empty string.
    ''' </summary>
    Sub ConvertMissedLiens(ByVal conSrc As OleDbConnection, ByVal conDest As SqlConnection)

        Dim cmdGetData As New OleDbCommand
        Dim cmdExecute As New SqlCommand

        Dim dapData As New OleDbDataAdapter
        Dim rdData As OleDbDataReader

        Dim tblData As New DataTable

        Dim intCount As Integer
        Dim sql As String

        cmdGetData.Connection = conSrc
        cmdExecute.Connection = conDest

        sql = "SELECT DeptID FROM Departments WHERE DeptName = 'TITLES'"
        cmdExecute.CommandText = sql
        Dim intTitlesDept As Integer = Val(cmdExecute.ExecuteScalar() & "")

        UpdateStatus("Loading dbo_Title...", True)

        sql = "SELECT * FROM zalberixStaxTitle"

        cmdGetData.CommandText = sql
        dapData.SelectCommand = cmdGetData
        dapData.Fill(tblData)
        ' Count from the filled table; the reader below reruns the query for the actual updates.
        intCount = tblData.Rows.Count

        rdData = cmdGetData.ExecuteReader()

        Do While rdData.Read()

            Dim strTitleNumber As String = String.Empty
            ' The source column name includes the # sign, so it is looked up by this exact string.
            Dim strFieldName As String = "Title#"
            Dim strDocPro As String
            Dim strStax As String

            If Not String.IsNullOrEmpty(strFieldName) Then
                If Not IsDBNull(rdData(strFieldName)) Then strTitleNumber = Trim(rdData(strFieldName))
            End If

            strDocPro = String.Empty
            ' Same derivation as in ConvertVesselCodes: "ABC12345" becomes "AB-0012345", and six
            ' characters or fewer give an empty string.
            If strTitleNumber.Length > 6 Then strDocPro = Microsoft.VisualBasic.Left(strTitleNumber, 2) & "-" & strTitleNumber.Substring(3, strTitleNumber.Length - 3).PadLeft(7, "0")

            strStax = String.Empty
            If Not IsDBNull(rdData("STAX#")) Then strStax = Trim(rdData("STAX#"))

            ' Joins the first two and last seven characters with a dash, e.g. "AB1234567" becomes
            ' "AB-1234567". A shorter value overlaps, e.g. "AB123" becomes "AB-AB123".
            If Not String.IsNullOrEmpty(strStax) Then strStax = Microsoft.VisualBasic.Left(strStax, 2) & "-" & Microsoft.VisualBasic.Right(strStax, 7)

            UpdateStatus("Updating Sales Tax Number for title " & strDocPro, False)

            ' The SalesTaxNumber = '' test keeps numbers already set and makes reruns harmless; a
            ' NULL SalesTaxNumber is not matched, since NULL never equals ''.
            sql = "UPDATE Titles SET " & _
                "SalesTaxNumber = '" & SqlSafe(strStax) & "' " & _
                    "WHERE Number = '" & SqlSafe(strDocPro) & "' AND SalesTaxNumber = ''"

            cmdExecute.CommandText = sql
            cmdExecute.ExecuteNonQuery()
        Loop

        rdData.Close()
        cmdExecute.Dispose()
        cmdGetData.Dispose()
    End Sub

    ''' <summary>
    ''' Builds the destination connection string by putting the server and database text boxes into
    ''' the [server] and [database] placeholders of SQLCLIENT_CONSTR, then writes the report into
    ''' the folder named in the log text box.
    ''' </summary>
    Public Sub CreateConversionReport()
        'Make a connection to the destination database
        Dim conDest As New SqlConnection
        Dim strDestSql As String = txtDestSql.Text
        Dim strDestDB As String = txtDestDatabase.Text
        Dim strLogFile As String = txtLog.Text

        'Open the destination connection and do the conversion
        conDest.ConnectionString = Replace(Replace(SQLCLIENT_CONSTR, "[database]", strDestDB), "[server]", strDestSql)
        conDest.Open()

        DoConversionReport(conDest, strLogFile)

        conDest.Close()
        conDest.Dispose()
    End Sub

    ''' <summary>
    ''' Writes ConversionStats.txt into the log folder: the date and time and the row counts of the
    ''' destination tables that the conversion writes, then says where it was written.
    ''' </summary>
    Sub DoConversionReport(ByVal conDest As SqlConnection, ByVal logFolder As String)
        Dim cmdDest As New SqlCommand
        Dim rdDest As SqlDataReader
        Dim strReport As String

        ' Adds a trailing backslash so the file name joins the folder correctly, e.g. "C:\Logs"
        ' becomes "C:\Logs\ConversionStats.txt".
        If Not logFolder.EndsWith("\") Then logFolder &= "\"
        strReport = logFolder & "ConversionStats.txt"
        ' FileMode.Create replaces any earlier report. The stream and writer go into the
        ' form-level fields mReportFile and mReportWriter.
        mReportFile = New IO.FileStream(strReport, IO.FileMode.Create)
        mReportWriter = New IO.StreamWriter(mReportFile)
        mReportWriter.WriteLine("Conversion Stats [" & Now.ToShortDateString & " " & Now.ToLongTimeString & "]")

        cmdDest.Connection = conDest
        ' The LEFT JOIN lists departments with no documents too; COUNT(DocID) skips the null
        ' DocIDs, so such a department reports 0.
        cmdDest.CommandText = "SELECT DeptName, COUNT(DocID) AS Docs FROM Departments LEFT JOIN Documents ON Documents.DepartmentID = Departments.DeptID GROUP BY DeptName ORDER BY DeptName"
        rdDest = cmdDest.ExecuteReader()
        While rdDest.Read()
            mReportWriter.WriteLine("Documents (" & rdDest("DeptName") & "): " & rdDest("Docs"))
        End While
        rdDest.Close()

        ' ConversionKey exists only once a conversion has created it.
        For Each strTable As String In {"Parties", "Instruments", "Receipts", "MarriageLicenses", "MarriageParties", "Titles", "Liens", "ConversionKey"}
            Dim intCount As Integer = 0
            ' When HasKeyTable is false, ConversionKey is reported as 0 without querying it.
            If strTable <> "ConversionKey" OrElse HasKeyTable(conDest) Then
                ' The table name comes only from the fixed list above, never from input.
                cmdDest.CommandText = "SELECT COUNT(*) FROM " & strTable
                intCount = CInt(cmdDest.ExecuteScalar())
            End If
            mReportWriter.WriteLine(strTable & ": " & intCount)
        Next

        ' Closing the writer flushes the text and closes the underlying file stream.
        mReportWriter.Close()
        cmdDest.Dispose()
        MessageBox.Show("Conversion stats written to " & strReport, "Conversion Stats")
    End Sub

    ''' <summary>
    ''' For each row of rcgrna.txt, finds the destination document by number and the party by its
    ''' GRec value, then inserts the address into PartyAddresses.
    ''' </summary>
    Sub ConvertPartyAddresses(ByVal conSrc As OdbcConnection, ByVal conDest As SqlConnection)

        Dim cmdGetData As New OdbcCommand
        Dim cmdExecute As New SqlCommand
        Dim rdData As OdbcDataReader
        Dim sql As String

        Dim lngDocID As Integer
        Dim lngGFlag As Integer
        Dim lngGRec As Integer
        Dim lngPartyID As Integer
        Dim strDocNumber As String

        cmdGetData.Connection = conSrc
        cmdExecute.Connection = conDest

        sql = "SELECT * FROM rcgrna.txt"
        cmdGetData.CommandText = sql
        rdData = cmdGetData.ExecuteReader()

        Do While rdData.Read()

            Dim strGrantAddress1 As String
            Dim strGrantAddress2 As String
            Dim strGrantCity As String
            Dim strGrantState As String
            Dim strGrantZip As String

            strDocNumber = rdData("DocNumber") & ""
            ' Numeric document numbers pass through Double to match the destination's form,
            ' dropping leading zeros and trailing decimal zeros: "000123" becomes "123", "12.50"
            ' becomes "12.5".
            If IsNumeric(strDocNumber) Then
                Dim dblDoc As Double = Val(strDocNumber & "")
                strDocNumber = dblDoc.ToString
            End If
            lngDocID = GetDocID(conDest, strDocNumber)

            lngGFlag = Val(rdData("GFlag") & "")
            lngGRec = Val(rdData("GRec") & "")

            'Get the grantee partyID 
            lngPartyID = GetPartyID(conDest, lngDocID, lngGRec)

            'Get the grantee address
            If Not IsDBNull(rdData("Addr1")) Then strGrantAddress1 = Trim(rdData("Addr1")) & "" Else strGrantAddress1 = ""
            If Not IsDBNull(rdData("Addr2")) Then strGrantAddress2 = Trim(rdData("Addr2")) & "" Else strGrantAddress2 = ""
            If Not IsDBNull(rdData("City")) Then strGrantCity = Trim(rdData("City")) & "" Else strGrantCity = ""
            If Not IsDBNull(rdData("State")) Then strGrantState = Trim(rdData("State")) & "" Else strGrantState = ""
            If Not IsDBNull(rdData("Zip")) Then strGrantZip = Trim(rdData("Zip")) & "" Else strGrantZip = ""

            If strGrantZip.Length > 5 Then
                ' Only a nine-character zip is split into ZIP+4, e.g. "123456789" becomes
                ' "12345-6789"; other lengths are kept as read.
                If strGrantZip.Length = 9 Then strGrantZip = strGrantZip.Substring(0, 5) & "-" & Microsoft.VisualBasic.Right(strGrantZip, 4)
            End If

            'Insert the grantee address.
            UpdateStatus("Converting party addresses for doc " & strDocNumber, False)
            ' A party ID of 0 is taken to mean no matching party, and nothing is written for that
            ' row.
            If lngPartyID <> 0 Then
                ' Rows whose first and second address lines, city and state are all empty are not
                ' inserted.
                If (strGrantAddress1 & strGrantAddress2 & strGrantCity & strGrantState <> "") And (strGrantZip <> "" Or strGrantZip <> "00000-0000") Then
                    sql = "INSERT INTO PartyAddresses ([PartyID], [Address1], [Address2], [City], [State], [Zip]) VALUES (" & lngPartyID & ", '" & SqlSafe(strGrantAddress1) & "', '" & SqlSafe(strGrantAddress2) & "', '" & SqlSafe(strGrantCity) & "', '" & SqlSafe(strGrantState) & "', '" & SqlSafe(strGrantZip) & "')"
                    cmdExecute.CommandText = sql
                    ' A failed insert is logged and the loop continues.
                    Try
                        cmdExecute.ExecuteNonQuery()
                    Catch ex As Exception
                        WriteLogEntry(strDocNumber & "> exception occurred writing party address: " & ex.Message)
                    End Try
                Else
                    If lngPartyID = 0 Then WriteLogEntry("Document " & strDocNumber & " had no grantee in Document Pro.")
                End If
            End If
        Loop

        rdData.Close()
        cmdGetData.Dispose()
        cmdExecute.Dispose()

    End Sub
    ''' <summary>
    ''' Records each source cross-reference as a RelatedDocs row for the document, holding the
    ''' related document's DocID when it exists in the destination and its number as text otherwise.
    ''' </summary>
    Sub ConvertRelatedDocs(ByVal conSrc As OdbcConnection, ByVal conDest As SqlConnection)

        Dim cmdGetData As New OdbcCommand
        Dim cmdExecute As New SqlCommand
        Dim rdData As OdbcDataReader
        Dim sql As String

        Dim lngDocID As Integer
        Dim lngRelatedDocID As Integer
        Dim strRelatedDoc As String
        Dim strDocNumber As String

        cmdGetData.Connection = conSrc
        cmdExecute.Connection = conDest

        ' DISTINCT drops repeated document/related-document pairs, so each link is inserted once.
        sql = "SELECT DISTINCT DocNumber, RelatedDocNum FROM rcxrf.txt"
        cmdGetData.CommandText = sql
        rdData = cmdGetData.ExecuteReader()

        Do While rdData.Read()

            strDocNumber = Trim(rdData("DocNumber")) & ""
            If IsNumeric(strDocNumber) Then
                Dim dblDoc As Double = Val(strDocNumber & "")
                strDocNumber = dblDoc.ToString
            End If

            ' A null related number becomes an empty string before lookup.
            If Not IsDBNull(rdData("RelatedDocNum")) Then
                strRelatedDoc = Trim(rdData("RelatedDocNum")) & ""
                If IsNumeric(strRelatedDoc) Then
                    Dim dblDoc As Double = Val(strRelatedDoc & "")
                    strRelatedDoc = dblDoc.ToString
                End If
            Else
                strRelatedDoc = ""
            End If

            lngDocID = GetDocID(conDest, strDocNumber)
            lngRelatedDocID = GetDocID(conDest, strRelatedDoc)

            ' A resolved link is stored by ID with an empty number; an unresolved one keeps its
            ' number as text beside whatever GetDocID returned.
            If lngRelatedDocID > 0 Then strRelatedDoc = ""

            UpdateStatus("Converting related docs " & strDocNumber, False)
            If lngDocID > 0 Then
                ' All three release flags start at 0 for every converted link.
                sql = "INSERT INTO RelatedDocs ([RelatedDocID], [DocID], [RelatedDocNumber], [PartialRelease], [FullRelease], [Released])" & _
                "VALUES (" & lngRelatedDocID & ", " & lngDocID & ", '" & SqlSafe(strRelatedDoc) & "', 0, 0, 0)"

                cmdExecute.CommandText = sql
                cmdExecute.ExecuteNonQuery()
            Else
                ' A row is skipped and logged when its own document number resolves to no DocID
                ' above zero.
                WriteLogEntry("DocNumber " & strDocNumber & " no document found for related doc " & strRelatedDoc & ".")
            End If
        Loop

        rdData.Close()
        cmdExecute.Dispose()
        cmdGetData.Dispose()

    End Sub

    ''' <summary>
    ''' Adds an AssessorNumbers row for each distinct document and parcel pair in rcpcl.txt, flagged
    ''' as not coming from a receipt.
    ''' </summary>
    Sub ConvertAssessorNumbers(ByVal conSrc As OdbcConnection, ByVal conDest As SqlConnection)

        Dim cmdGetData As New OdbcCommand
        Dim cmdExecute As New SqlCommand
        Dim rdData As OdbcDataReader
        Dim sql As String

        Dim lngDocID As Integer
        Dim strAssessor As String
        Dim strDocNumber As String

        cmdGetData.Connection = conSrc
        cmdExecute.Connection = conDest

        sql = "SELECT DISTINCT DocNumber, Parcel FROM rcpcl.txt"
        cmdGetData.CommandText = sql
        rdData = cmdGetData.ExecuteReader()

        Do While rdData.Read()

            strDocNumber = Trim(rdData("DocNumber")) & ""
            If IsNumeric(strDocNumber) Then
                Dim dblDoc As Double = Val(strDocNumber & "")
                strDocNumber = dblDoc.ToString
            End If

            strAssessor = rdData("Parcel") & ""

            lngDocID = GetDocID(conDest, strDocNumber)

            UpdateStatus("Converting assessor numbers for doc " & strDocNumber, False)
            ' Val reads only the leading numeric part, so "123-45" passes as 123, while blank
            ' parcels, "0-000" and "A123" all give 0 and are skipped without a log entry.
            If Val(strAssessor & "") <> 0 Then
                If lngDocID > 0 Then
                    sql = "INSERT INTO AssessorNumbers (DocID, AssessorNumber, FromReceipt) VALUES (" & lngDocID & ", '" & SqlSafe(strAssessor) & "', 0)"
                    cmdExecute.CommandText = sql
                    cmdExecute.ExecuteNonQuery()
                Else
                    WriteLogEntry("DocNumber " & strDocNumber & " no document found for parcel " & strAssessor & ".")
                End If
            End If
        Loop

        rdData.Close()
        cmdExecute.Dispose()
        cmdGetData.Dispose()

    End Sub

    ''' <summary>
    ''' Copies the map images of converted documents from the Image Location into the image store,
    ''' a folder for each DocID, in DocumentID order from "Start with Doc #" on. An image already
    ''' in the store is left as it is, and a document with no image is logged.
    ''' </summary>
    Sub ConvertImagesZalberix(ByVal conSrc As OleDbConnection, ByVal conDest As SqlConnection)
        Dim cmdExecute As New SqlCommand
        Dim dapDocs As New SqlDataAdapter
        Dim tblDocs As New DataTable
        ' Built once, with names compared case-insensitively, so a document number finds its files
        ' regardless of case.
        Dim images As Dictionary(Of String, List(Of String)) = GetSourceImages()
        Dim strImageDir As String = GetImageStore(conDest)

        cmdExecute.Connection = conDest
        cmdExecute.CommandText = "SELECT DocID, DocumentID FROM ConversionKey"
        ' With the start box blank, every ConversionKey row is processed; otherwise its text goes
        ' as a string parameter and the comparison follows DocumentID's column type.
        If Not String.IsNullOrEmpty(txtStartDoc.Text) Then
            cmdExecute.CommandText &= " WHERE DocumentID >= @StartDoc"
            cmdExecute.Parameters.AddWithValue("@StartDoc", txtStartDoc.Text)
        End If
        cmdExecute.CommandText &= " ORDER BY DocumentID"
        dapDocs.SelectCommand = cmdExecute
        ' All key rows are loaded into the table before any copying starts.
        dapDocs.Fill(tblDocs)

        For Each row As DataRow In tblDocs.Rows
            Dim strDocNumber As String = row("DocumentID") & ""

            UpdateStatus("Copying images for doc " & strDocNumber, False)
            If images.ContainsKey(strDocNumber) Then
                ' Each document's files land in a folder named by its DocID under the image store.
                CopyImages(images(strDocNumber), strImageDir & row("DocID") & "\")
            Else
                WriteLogEntry(strDocNumber & "> no image found")
            End If
            Application.DoEvents()
        Next

        cmdExecute.Dispose()
    End Sub

    ''' <summary>
    ''' Stores a document in the chosen department for each image in the Image Location whose name
    ''' matches no converted document, as ConvertDocs stores one, and copies its images into the
    ''' image store.
    ''' </summary>
    Sub ImportMissingMaps(ByVal conSrc As OleDbConnection, ByVal conDest As SqlConnection)
        Dim cmdExecute As New SqlCommand
        Dim images As Dictionary(Of String, List(Of String)) = GetSourceImages()
        Dim strImageDir As String = GetImageStore(conDest)
        ' The department is looked up from the combo box text once, before the loop.
        Dim intDeptID As Integer = GetDepartmentID(conDest, cboDepartments.Text)

        cmdExecute.Connection = conDest

        ' Called before the loop's GetKeyId lookups and its ConversionKey inserts.
        CreateKeyTable(conDest)

        For Each strDocNumber As String In images.Keys
            ' A result of 0 is treated as no ConversionKey row for that image name, so only
            ' unmatched names are imported.
            If GetKeyId(conDest, strDocNumber) = 0 Then
                Dim dtCreated As Date = Now
                Dim doc As New ConversionStorage.Domain.Document
                Dim events As New List(Of ConversionStorage.Domain.EventLog)
                Dim evMap As ConversionStorage.Domain.EventLog
                Dim intDocID As Integer

                UpdateStatus("Adding missing map " & strDocNumber, False)
                doc.DocNum = strDocNumber
                doc.DeptID = intDeptID
                doc.CreatorID = 1
                doc.DateCreated = dtCreated
                doc.DateModified = dtCreated
                ' Pages is always 1, however many files share the name.
                doc.Pages = 1
                ConversionStorage.DataController.Documents.StoreDocument(doc)

                ' The latest Documents identity, read right after StoreDocument, is taken as the
                ' new document's DocID.
                cmdExecute.CommandText = "SELECT IDENT_CURRENT('Documents')"
                ' Without clearing here, the next iteration would add a second @DocID and
                ' @DocumentID to the command.
                cmdExecute.Parameters.Clear()
                intDocID = CInt(cmdExecute.ExecuteScalar())

                ' AttachmentID is stored as an empty string for these imported maps.
                cmdExecute.CommandText = "INSERT INTO ConversionKey ([DocID], [DocumentID], [AttachmentID]) VALUES (@DocID, @DocumentID, '')"
                cmdExecute.Parameters.AddWithValue("@DocID", intDocID)
                cmdExecute.Parameters.AddWithValue("@DocumentID", strDocNumber)
                cmdExecute.ExecuteNonQuery()

                ' Writes two event log entries per document, "Converted" and "Created", both
                ' stamped with the same creation time and user 1.
                For Each strTitle As String In {"Converted", "Created"}
                    evMap = New ConversionStorage.Domain.EventLog
                    evMap.Title = strTitle
                    evMap.Details = "Document " & strDocNumber & If(strTitle = "Converted", " was converted into Document Pro.", " created.")
                    evMap.ItemType = ConversionStorage.Enum.EventLogItemType.Document
                    evMap.EventDateTime = dtCreated
                    evMap.UserID = 1
                    evMap.ItemID = intDocID
                    evMap.WorkStation = GetMachineName()
                    events.Add(evMap)
                Next
                ConversionStorage.DataController.EventLogProvider.StoreEventLogs(events)

                ' Files go into a folder named by the new DocID, matching the layout
                ' ConvertImagesZalberix uses.
                CopyImages(images(strDocNumber), strImageDir & intDocID & "\")
                WriteLogEntry(strDocNumber & "> missing map added")
            End If
            Application.DoEvents()
        Next

        cmdExecute.Dispose()
    End Sub

    ''' <summary>
    ''' The image files directly in the Image Location, by their name less its extension.
    ''' </summary>
    Private Function GetSourceImages() As Dictionary(Of String, List(Of String))
        Dim images As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)

        ' Only files directly in the folder are read, not subfolders; a missing folder makes
        ' GetFiles throw.
        For Each strFile As String In IO.Directory.GetFiles(txtSrcImages.Text)
            Dim strName As String = IO.Path.GetFileNameWithoutExtension(strFile)
            ' Files with the same base name but different extensions are grouped, e.g. "123.tif"
            ' and "123.pdf" both go under "123".
            If Not images.ContainsKey(strName) Then images(strName) = New List(Of String)
            images(strName).Add(strFile)
        Next
        Return images
    End Function

    ''' <summary>
    ''' The destination's image store: the folder that its resource_path option names, plus
    ''' "\Images\".
    ''' </summary>
    Private Function GetImageStore(ByVal conDest As SqlConnection) As String
        Dim cmdExecute As New SqlCommand("SELECT OptionValue FROM Options WHERE OptionKey = 'resource_path'", conDest)
        ' A missing option concatenates as empty, giving just "\Images\".
        GetImageStore = cmdExecute.ExecuteScalar & "\Images\"
        cmdExecute.Dispose()
    End Function

    ''' <summary>
    ''' Copies the files into the folder, skipping any that the folder already holds.
    ''' </summary>
    Private Sub CopyImages(ByVal files As List(Of String), ByVal strFolder As String)
        ' CreateDirectory does nothing when the folder already exists.
        IO.Directory.CreateDirectory(strFolder)
        For Each strFile As String In files
            Dim strTarget As String = strFolder & IO.Path.GetFileName(strFile)
            ' File.Copy without overwrite would throw on an existing target, so existing files are
            ' skipped, which lets a rerun resume without error.
            If Not IO.File.Exists(strTarget) Then IO.File.Copy(strFile, strTarget)
        Next
    End Sub

End Class
