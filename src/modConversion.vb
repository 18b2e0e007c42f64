' Helper routines for a conversion run that read IDs and values from a SQL Server database and
' reshape legacy text fields. The database lookups all take a connection the caller has already
' opened, run one query on it and dispose the command; none of them opens or closes the
' connection. Numeric lookups pass the scalar result through an empty-string concatenation and
' Val, so a missing row and a NULL both come back as 0. String lookups come back as "" instead.
' GetKeyId reads the ConversionKey table, which CreateKeyTable must create before GetKeyId runs.
' The remaining functions work on strings only: quarter descriptions, date text, name suffixes,
' date ranges and the machine name.
Imports System.Data
Imports System.Data.SqlClient

Module modConversion
    'The purpose of this module is to have a few functions that 
    'get/set values from the existing

    'get quarter or quarter/quater info from descriptions
    Public Function FormatQuarters(ByVal lglPart As String) As String
        Dim q As String = String.Empty
        Dim q1 As String = String.Empty
        Dim q2 As String = String.Empty

        ' The input is one or two quarter tokens separated by a space. A one-letter token means a
        ' half and gets "2"; any other token gets "4". Example: "NE SW" gives "NE4SW4", and "N SW"
        ' gives "N2SW4". Spaces around and between the tokens are dropped.
        lglPart = Trim(lglPart)
        If lglPart.Contains(" ") Then
            q1 = lglPart.Substring(0, lglPart.IndexOf(" "))
            ' Everything after the first space is taken and then trimmed, so extra spaces between
            ' the tokens, as in "NE   SW", still leave "SW" as the second token.
            q2 = Trim(lglPart.Substring(lglPart.IndexOf(" ") + 1, lglPart.Length - (lglPart.IndexOf(" ") + 1)))
            If q1.Length = 1 Then q1 &= "2" Else q1 &= "4"
            If q2.Length = 1 Then q2 &= "2" Else q2 &= "4"
            q = q1 & q2
        Else
            ' Without a space, the length alone decides. One letter is a half ("N" gives "N2") and
            ' two letters a quarter ("NE" gives "NE4"). Four letters are read as two run-together
            ' quarters, so "NESW" gives "NE4SW4". Any other length, including empty input, leaves
            ' q empty, and the caller gets an empty string.
            If lglPart.Length = 1 Then
                lglPart &= "2"
                q = lglPart
            ElseIf lglPart.Length = 2 Then
                lglPart &= "4"
                q = lglPart
            ElseIf lglPart.Length = 4 Then
                q1 = lglPart.Substring(0, 2) & "4"
                q2 = lglPart.Substring(2, 2) & "4"
                q = q1 & q2
            End If
        End If

        Return q
    End Function

    ''' <summary>
    ''' Reorders a compact year-month-day string: characters 0-3 are the year, 4-5 the month and 6-7
    ''' the day, returned as month/day/year. Nothing is validated. Input shorter than eight
    ''' characters makes Substring throw ArgumentOutOfRangeException, and characters after the
    ''' eighth are ignored.
    ''' </summary>
    Function FormatDateString(ByVal d As String) As String
        Dim y As String = d.Substring(0, 4)
        Dim m As String = d.Substring(4, 2)
        Dim dd As String = d.Substring(6, 2)

        Return m & "/" & dd & "/" & y
    End Function

    ''' <summary>
    ''' Reports whether a table named ConversionKey exists in the connection's database, in any
    ''' schema, by reading information_schema.tables.
    ''' </summary>
    Public Function HasKeyTable(ByVal con As SqlConnection) As Boolean
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT table_name 'TableName' " & _
            "FROM information_schema.tables " & _
            "WHERE table_name = 'ConversionKey'"
        cmd.CommandText = s
        ' ExecuteScalar returns Nothing when no row matches, and concatenating with an empty
        ' string turns that into "". An empty result therefore means the table is missing.
        Dim r As String = cmd.ExecuteScalar & String.Empty
        If Not String.IsNullOrEmpty(r) Then
            HasKeyTable = True
        Else
            HasKeyTable = False
        End If
        cmd.Dispose()
    End Function
    ''' <summary>
    ''' Creates the ConversionKey table and its index, which the sections that key documents
    ''' need, when HasKeyTable finds it missing.
    ''' </summary>
    Public Sub CreateKeyTable(ByVal con As SqlConnection)
        ' Returning early keeps repeated calls from failing on CREATE TABLE for a table that
        ' already exists.
        If HasKeyTable(con) Then Return
        Dim cmd As New SqlCommand
        cmd.Connection = con
        ' DocID holds an integer document ID, while DocumentID and AttachmentID hold identifiers
        ' as text; GetKeyId reads this mapping back by DocumentID.
        cmd.CommandText = "CREATE TABLE ConversionKey ([DocID] int, [DocumentID] varchar(50), [AttachmentID] varchar(50))"
        cmd.ExecuteNonQuery()
        cmd.CommandText = "CREATE INDEX idxID ON ConversionKey (DocID, DocumentID)"
        cmd.ExecuteNonQuery()
        cmd.Dispose()
    End Sub
    ''' <summary>
    ''' Maps a DocumentID string to the DocID stored for it in ConversionKey. A missing row or a
    ''' NULL becomes "" after concatenation, and Val("") is 0, so 0 means not found.
    ''' </summary>
    Public Function GetKeyId(ByVal con As SqlConnection, ByVal doc As String) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        ' DocumentID is a varchar column, so the value is quoted. Integer IDs elsewhere in this
        ' module are concatenated without quotes.
        s = "SELECT DocID FROM ConversionKey WHERE DocumentID = '" & SqlSafe(doc) & "'"
        cmd.CommandText = s
        GetKeyId = CInt(Val(cmd.ExecuteScalar & ""))
        cmd.Dispose()
    End Function
    ''' <summary>
    ''' Looks up by document number alone. When several departments share a number, ExecuteScalar
    ''' returns the DocID from whichever row the server returns first.
    ''' </summary>
    Public Function GetDocID(ByVal con As SqlClient.SqlConnection, ByVal DocNum As String) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT DocID FROM Documents WHERE DocNumber = '" & SqlSafe(DocNum) & "'"
        cmd.CommandText = s
        GetDocID = CInt(Val(cmd.ExecuteScalar & ""))
        cmd.Dispose()
    End Function
    Public Function GetFeeStructureID(ByVal con As SqlConnection, ByVal fee As String) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT FeeStructureID FROM FeeStructures WHERE [Name] = '" & SqlSafe(fee) & "'"
        cmd.CommandText = s
        GetFeeStructureID = CInt(Val(cmd.ExecuteScalar & ""))
        cmd.Dispose()
    End Function
    ''' <summary>
    ''' Runs the same query as the department-aware GetDocID, for callers that hold an
    ''' OleDbConnection rather than a SqlConnection; it also returns 0 when nothing matches.
    ''' </summary>
    Public Function GetTitlesDocID(ByVal con As OleDb.OleDbConnection, ByVal DocNum As String, ByVal dept As Integer) As Integer
        Dim cmd As New OleDb.OleDbCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT DocID FROM Documents WHERE DocNumber = '" & SqlSafe(DocNum) & "' AND DepartmentID = " & dept
        cmd.CommandText = s
        GetTitlesDocID = CInt(Val(cmd.ExecuteScalar & ""))
        cmd.Dispose()
    End Function
    Public Function GetDocID(ByVal con As SqlConnection, ByVal DocNum As String, ByVal dept As Integer) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT DocID FROM Documents WHERE DocNumber = '" & SqlSafe(DocNum) & "' AND DepartmentID = " & dept
        cmd.CommandText = s
        GetDocID = CInt(Val(cmd.ExecuteScalar & ""))
        cmd.Dispose()
    End Function
    Public Function GetDocDepartment(ByVal con As SqlClient.SqlConnection, ByVal id As Integer) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT DepartmentID FROM Documents WHERE DocID = " & id
        cmd.CommandText = s
        GetDocDepartment = CInt(Val(cmd.ExecuteScalar & ""))
        cmd.Dispose()
    End Function
    Public Function GetDeptName(ByVal con As SqlClient.SqlConnection, ByVal id As Integer) As String
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT DeptName FROM Departments WHERE DeptID = " & id
        cmd.CommandText = s
        ' Returns "" rather than Nothing when the department is missing or its name is NULL.
        GetDeptName = (cmd.ExecuteScalar & String.Empty)
        cmd.Dispose()
    End Function
    Public Function GetDocNumber(ByVal con As SqlClient.SqlConnection, ByVal id As Integer, ByVal dept As Integer) As String
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT DocNumber FROM Documents WHERE DocID = " & id
        cmd.CommandText = s
        GetDocNumber = (cmd.ExecuteScalar & String.Empty)
        cmd.Dispose()
    End Function
    ''' <summary>
    ''' COUNT always yields exactly one row, so an empty Receipts table gives 0. The Double from Val
    ''' is narrowed to Integer on assignment.
    ''' </summary>
    Public Function GetReceiptCount(ByVal con As SqlConnection) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT COUNT(ReceiptID) FROM Receipts"
        cmd.CommandText = s
        GetReceiptCount = Val(cmd.ExecuteScalar & String.Empty)
        cmd.Dispose()
    End Function
    Public Function GetReceiptID(ByVal con As SqlConnection, ByVal RecNum As String) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT ReceiptID FROM Receipts WHERE ReceiptNumber = '" & SqlSafe(RecNum) & "' "
        cmd.CommandText = s
        GetReceiptID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
    End Function
    Public Function GetLicenceID(ByVal con As SqlConnection, ByVal num As String) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT LicenseID FROM MarriageLicenses WHERE LicenseNumber = '" & SqlSafe(num) & "' "
        cmd.CommandText = s
        GetLicenceID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
    End Function
    Public Function GetMLDocID(ByVal con As SqlConnection, ByVal num As String) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT DocID FROM MarriageLicenses WHERE LicenseNumber = '" & SqlSafe(num) & "'"
        cmd.CommandText = s
        GetMLDocID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
    End Function
    ''' <summary>
    ''' Finds the party of the given Type on a license. With several parties of that type, the first
    ''' row returned wins, and 0 means none.
    ''' </summary>
    Public Function GetMarrigePartyID(ByVal con As SqlConnection, ByVal lic As Integer, ByVal type As Integer) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT PartyID FROM MarriageParties WHERE LicenseId = " & lic & " AND Type = " & type
        cmd.CommandText = s
        GetMarrigePartyID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
    End Function
    ''' <summary>
    ''' Reads the receipt link stored on the document row. The result is 0 when the document has no
    ''' receipt or does not exist.
    ''' </summary>
    Public Function GetReceiptIdFromDocument(ByVal con As SqlConnection, ByVal docid As Integer) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT ReceiptID FROM Documents WHERE DocID = " & docid
        cmd.CommandText = s
        GetReceiptIdFromDocument = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
    End Function
    ''' <summary>
    ''' Returns a nullable Date, so a missing document or a NULL record time is told apart from a
    ''' real value, unlike the 0 or "" results of the other lookups.
    ''' </summary>
    Public Function GetRecordDate(ByVal con As SqlConnection, ByVal docid As Integer) As Date?
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT RecordDateTime FROM Documents WHERE DocID = " & docid
        cmd.CommandText = s
        ' With no matching document, ExecuteScalar returns Nothing, and with a NULL
        ' RecordDateTime DBNull; either way the caller gets a null date.
        Dim dt As Object = cmd.ExecuteScalar
        cmd.Dispose()

        If dt IsNot Nothing AndAlso Not IsDBNull(dt) Then
            ' The boxed value from SQL Server is converted to Date on return.
            Return dt
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' A receipt with several items yields only the first ReceiptItemID the server returns.
    ''' </summary>
    Public Function GetReceiptItemID(ByVal con As SqlConnection, ByVal rcpt As Integer) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT ReceiptItemID FROM ReceiptItems WHERE ReceiptID = " & rcpt
        cmd.CommandText = s
        GetReceiptItemID = Val(cmd.ExecuteScalar & "")
        cmd.Dispose()
    End Function
    Public Function GetFileNumber(ByVal con As SqlConnection, ByVal docID As Integer) As String
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT FileNumber FROM Documents WHERE DocID = " & docID
        cmd.CommandText = s
        GetFileNumber = cmd.ExecuteScalar & String.Empty
        cmd.Dispose()
    End Function
    Public Function GetUCCDesc(ByVal con As SqlConnection, ByVal docID As Integer) As String
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT UCCDesc FROM Documents WHERE DocID = " & docID
        cmd.CommandText = s
        GetUCCDesc = cmd.ExecuteScalar & String.Empty
        cmd.Dispose()
    End Function
    ''' <summary>
    ''' The database value passes through text and Val, which gives a Double that is then converted
    ''' to Decimal. A NULL or missing row gives 0.
    ''' </summary>
    Public Function GetConsideration(ByVal con As SqlConnection, ByVal docID As Integer) As Decimal
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT Consideration FROM Documents WHERE DocID = " & docID
        cmd.CommandText = s
        GetConsideration = Val(cmd.ExecuteScalar & String.Empty)
        cmd.Dispose()
    End Function

    Public Function GetBookTypeID(ByVal con As SqlClient.SqlConnection, ByVal Book As String) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT BookTypeID FROM BookTypes WHERE TypeName = '" & SqlSafe(Book) & "'"
        cmd.CommandText = s
        GetBookTypeID = CInt(Val(cmd.ExecuteScalar & ""))
        cmd.Dispose()
    End Function

    Public Function GetInstIDByCode(ByVal con As SqlClient.SqlConnection, ByVal Inst As String) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT InstrumentID FROM Instruments WHERE Code = '" & SqlSafe(Inst) & "'"
        cmd.CommandText = s
        GetInstIDByCode = CInt(Val(cmd.ExecuteScalar & ""))
        cmd.Dispose()
    End Function
    Public Function GetInstID(ByVal con As SqlClient.SqlConnection, ByVal Inst As String) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT InstrumentID FROM Instruments WHERE Name = '" & SqlSafe(Inst) & "'"
        cmd.CommandText = s
        GetInstID = CInt(Val(cmd.ExecuteScalar & ""))
        cmd.Dispose()
    End Function
    ''' <summary>
    ''' A document with several instrument rows yields the first InstrumentID the server returns.
    ''' </summary>
    Public Function GetInstIDFromDoc(ByVal con As SqlClient.SqlConnection, ByVal doc As Integer) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT InstrumentID FROM DocInstruments WHERE DocID = " & doc
        cmd.CommandText = s
        GetInstIDFromDoc = CInt(Val(cmd.ExecuteScalar & ""))
        cmd.Dispose()
    End Function
    ''' <summary>
    ''' Looks first for the exact name 'MAR LIC'. Only if that gives 0 does it take any instrument
    ''' whose name starts with MARR, using the first row returned when several match. 0 means
    ''' neither search found one.
    ''' </summary>
    Public Function GetMarrigeLicInstrument(ByVal con As SqlConnection) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT InstrumentID FROM Instruments WHERE Name = 'MAR LIC'"
        cmd.CommandText = s
        GetMarrigeLicInstrument = CInt(Val(cmd.ExecuteScalar & ""))
        If GetMarrigeLicInstrument = 0 Then
            'try to find one
            s = "SELECT InstrumentID FROM Instruments WHERE Name LIKE 'MARR%'"
            cmd.CommandText = s
            GetMarrigeLicInstrument = CInt(Val(cmd.ExecuteScalar & String.Empty))
        End If
        cmd.Dispose()
    End Function
    Public Function GetDepartmentID(ByVal con As SqlClient.SqlConnection, ByVal Dept As String) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT DeptID FROM Departments WHERE DeptName = '" & SqlSafe(Dept) & "'"
        cmd.CommandText = s
        GetDepartmentID = CInt(Val(cmd.ExecuteScalar & ""))
        cmd.Dispose()
    End Function
    Public Function GetUserID(ByVal con As SqlClient.SqlConnection, ByVal user As String) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT UserID FROM Users WHERE UserName = '" & SqlSafe(user) & "'"
        cmd.CommandText = s
        GetUserID = CInt(Val(cmd.ExecuteScalar & ""))
        cmd.Dispose()
    End Function
    Public Function GetCreatorID(ByVal con As SqlClient.SqlConnection, ByVal docid As Integer) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT CreatorID FROM Documents WHERE DocID = " & docid
        cmd.CommandText = s
        GetCreatorID = CInt(Val(cmd.ExecuteScalar & ""))
        cmd.Dispose()
    End Function
    Public Function GetCustomerID(ByVal con As SqlClient.SqlConnection, ByVal customer As String) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT CustomerID FROM Customers WHERE [Name] = '" & SqlSafe(customer) & "'"
        cmd.CommandText = s
        GetCustomerID = CInt(Val(cmd.ExecuteScalar & ""))
        cmd.Dispose()
    End Function
    ''' <summary>
    ''' Reads the whole result into a DataTable and scans it in memory for the first row whose
    ''' Municipality Code equals code. It returns that row's Municipality Description.
    ''' </summary>
    Public Function GetCityName(ByVal con As SqlClient.SqlConnection, ByVal code As String) As String
        Dim cmd As New SqlCommand
        Dim ds As New SqlDataAdapter
        Dim dt As New DataTable

        cmd.Connection = con
        Dim s As String
        s = "SELECT * FROM CCAXREP.txt"
        cmd.CommandText = SqlSafe(s)
        ds.SelectCommand = cmd
        ds.Fill(dt)

        Dim row As DataRow
        ' Each non-matching row sets the result to "", so a table without a match returns "". With
        ' no rows at all, the loop never runs and the result stays Nothing.
        For Each row In dt.Rows
            If row("Municipality Code") = code Then
                GetCityName = row("Municipality Description") & ""
                Exit For
            Else
                GetCityName = ""
            End If
        Next

        cmd.Dispose()
    End Function
    Public Function GetCityID(ByVal con As SqlClient.SqlConnection, ByVal City As String) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT CityID FROM Cities WHERE CityName = '" & SqlSafe(City) & "'"
        cmd.CommandText = s
        GetCityID = CInt(Val(cmd.ExecuteScalar & ""))
        cmd.Dispose()
    End Function
    ''' <summary>
    ''' CityCode and the CityName used by GetCityID both resolve to the same CityID column; 0 means
    ''' no match.
    ''' </summary>
    Public Function GetCityIDByCode(ByVal con As SqlClient.SqlConnection, ByVal code As String) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT CityID FROM Cities WHERE CityCode = '" & SqlSafe(code) & "'"
        cmd.CommandText = s
        GetCityIDByCode = CInt(Val(cmd.ExecuteScalar & ""))
        cmd.Dispose()
    End Function
    Public Function GetSubID(ByVal con As SqlClient.SqlConnection, ByVal sSub As String) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT SubdivisionID FROM Subdivisions WHERE SubdivisionName = '" & SqlSafe(sSub) & "'"
        cmd.CommandText = s
        GetSubID = CInt(Val(cmd.ExecuteScalar & ""))
        cmd.Dispose()
    End Function
    Public Function GetSubIDByCode(ByVal con As SqlClient.SqlConnection, ByVal code As String) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT SubdivisionID FROM Subdivisions WHERE SubCode = '" & SqlSafe(code) & "'"
        cmd.CommandText = s
        GetSubIDByCode = CInt(Val(cmd.ExecuteScalar & ""))
        cmd.Dispose()
    End Function
    ''' <summary>
    ''' Only parties with PartyType 2 are searched; the document and SortOrder pick one of them, and
    ''' 0 means none.
    ''' </summary>
    Public Function GetPartyID(ByVal con As SqlClient.SqlConnection, ByVal doc As Integer, ByVal sort As Integer) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT PartyID FROM Parties WHERE DocID = " & doc & " AND SortOrder = " & sort & " AND PartyType = 2"
        cmd.CommandText = s
        GetPartyID = CInt(Val(cmd.ExecuteScalar & ""))
        cmd.Dispose()
    End Function
    Public Function GetStateAbbrev(ByVal con As SqlClient.SqlConnection, ByVal st As String) As String
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT Abbreviation FROM States WHERE [Name] = '" & SqlSafe(st) & "'"
        cmd.CommandText = s
        GetStateAbbrev = cmd.ExecuteScalar & ""
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Accepts a date string only when IsDate parses it and its year is 1801 through 2099. An
    ''' out-of-range year is logged with the document number and field name before returning False.
    ''' A string IsDate rejects returns False with no log entry, because the function value starts
    ''' as False.
    ''' </summary>
    Public Function IsDateValid(ByVal docNo As String, ByVal dt As String, ByVal fld As String) As Boolean
        'there are a couple bad dates, log and ingore fileDate

        If IsDate(dt) Then
            If Year(DateValue(dt)) > 1800 And Year(DateValue(dt)) < 2100 Then
                IsDateValid = True
            Else
                frmMain.WriteLogEntry(docNo & "> Invalid " & fld & ": " & dt)
                IsDateValid = False
            End If
        End If

    End Function
    Public Function GetStateID(ByVal con As SqlClient.SqlConnection, ByVal st As String) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String

        ' Two-character input is treated as an abbreviation ("TX") and anything else as a full
        ' name ("Texas"). A Nothing value throws NullReferenceException on Length.
        If st.Length = 2 Then
            s = "SELECT StateID FROM States WHERE [Abbreviation] = '" & SqlSafe(st) & "'"
        Else
            s = "SELECT StateID FROM States WHERE [Name] = '" & SqlSafe(st) & "'"
        End If

        cmd.CommandText = s
        GetStateID = CInt(Val(cmd.ExecuteScalar & ""))
        cmd.Dispose()
    End Function
    Public Function GetRaceID(ByVal con As SqlClient.SqlConnection, ByVal race As String) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT RaceID FROM MarriageRaces WHERE [Race] = '" & SqlSafe(race) & "'"
        cmd.CommandText = s
        GetRaceID = CInt(Val(cmd.ExecuteScalar & ""))
        cmd.Dispose()
    End Function
    Public Function GetEndReasonID(ByVal con As SqlClient.SqlConnection, ByVal status As String) As Integer
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT ReasonID FROM MarriageEndReasons WHERE [Reason] = '" & SqlSafe(status) & "'"
        cmd.CommandText = s
        GetEndReasonID = CInt(Val(cmd.ExecuteScalar & ""))
        cmd.Dispose()
    End Function
    ''' <summary>
    ''' Returns "" when the zip is not in ZipCodes or its State is NULL; GetCityFromZip reads the
    ''' City column with the same rule.
    ''' </summary>
    Public Function GetStateFromZip(ByVal con As SqlClient.SqlConnection, ByVal zip As String) As String
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT State FROM ZipCodes WHERE Zip = '" & SqlSafe(zip) & "'"
        cmd.CommandText = s
        GetStateFromZip = cmd.ExecuteScalar & String.Empty
        cmd.Dispose()
    End Function
    Public Function GetCityFromZip(ByVal con As SqlClient.SqlConnection, ByVal zip As String) As String
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT City FROM ZipCodes WHERE Zip = '" & SqlSafe(zip) & "'"
        cmd.CommandText = s
        GetCityFromZip = cmd.ExecuteScalar & String.Empty
        cmd.Dispose()
    End Function
    Public Function GetDocNotes(ByVal con As SqlClient.SqlConnection, ByVal docID As Integer) As String
        Dim cmd As New SqlCommand
        cmd.Connection = con
        Dim s As String
        s = "SELECT Notes FROM Documents WHERE DocID = " & docID
        cmd.CommandText = s
        GetDocNotes = cmd.ExecuteScalar & String.Empty
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Checks only the first two characters, upper-cased, so "Jr.", "jr" and "III" all count, as
    ''' does any longer word beginning with JR, SR, II or IV. Strings shorter than two characters
    ''' make Substring throw ArgumentOutOfRangeException.
    ''' </summary>
    Public Function IsSuffix(ByVal str As String) As Boolean
        IsSuffix = False
        Dim s As String = str.Substring(0, 2).ToUpper
        Select Case s
            Case "JR"
                IsSuffix = True
            Case "SR"
                IsSuffix = True
            Case "II"
                IsSuffix = True
            Case "IV"
                IsSuffix = True
            Case Else
                IsSuffix = False
        End Select
    End Function

    ''' <summary>
    ''' Prefers the client computer name that Remote Desktop puts in CLIENTNAME, and falls back to
    ''' this computer's own name.
    ''' </summary>
    Public Function GetMachineName() As String
        Dim s As String

        Try
            s = Environment.GetEnvironmentVariable("CLIENTNAME")
            ' A local console session reports "Console", which is not a machine name, so it is
            ' cleared to force the fallback.
            If s = "Console" Then s = ""
        Catch ex As Exception
            s = ""
        End Try

        ' An unset variable returns Nothing, and in Visual Basic Nothing compares equal to "", so
        ' that case falls back too.
        If s = "" Then
            s = Environment.MachineName
        End If

        Return s
    End Function
    ''' <summary>
    ''' Converts any value to text, with Nothing becoming "", and doubles each single quote so the
    ''' value can sit between the quotes of a SQL literal: O'Brien becomes O''Brien.
    ''' </summary>
    Public Function SqlSafe(ByVal o As Object) As String
        Dim s As String = o & ""
        s = s.Replace("'", "''")
        Return s
    End Function
End Module
