' Stand-in for SQL Server, for running TelnoVel where SQL Server cannot be had.
' One client connection, speaking TDS 7.4 (MS-TDS) as far as System.Data.SqlClient uses it:
' PRELOGIN (no encryption), LOGIN7 with integrated security (the SSPI blob is taken as it is),
' SQL batches and sp_executesql RPC requests, attention. Statements run in SQLite.
Public Class TdsSession
    ' Message types (MS-TDS 2.2.3.1.1)
    Private Const MsgBatch As Byte = &H1, MsgRpc As Byte = &H3, MsgReply As Byte = &H4, MsgAttention As Byte = &H6
    Private Const MsgTransaction As Byte = &HE, MsgLogin As Byte = &H10, MsgSspi As Byte = &H11, MsgPrelogin As Byte = &H12
    ' Tokens
    Private Const TokColMetadata As Byte = &H81, TokRow As Byte = &HD1, TokError As Byte = &HAA, TokLoginAck As Byte = &HAD
    Private Const TokEnvChange As Byte = &HE3, TokReturnStatus As Byte = &H79
    Private Const TokDone As Byte = &HFD, TokDoneProc As Byte = &HFE, TokDoneInProc As Byte = &HFF
    ' DONE status bits
    Private Const DoneMore As Integer = &H1, DoneError As Integer = &H2, DoneCount As Integer = &H10, DoneAttn As Integer = &H20
    ' SQL_Latin1_General_CP1_CI_AS
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared ReadOnly Base1900 As New DateTime(1900, 1, 1)

    Private ReadOnly client As TcpClient
    Private ReadOnly net As NetworkStream
    Private ReadOnly spid As Integer
    Private packetSize As Integer = 4096
    Private packetId As Byte
    Private db As SqliteDb
    Private dbName As String
    Private dbLock As Object
    Private loggedIn As Boolean

    Public Sub New(client As TcpClient, spid As Integer)
        Me.client = client
        Me.spid = spid
        net = client.GetStream()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Byte, data As Byte() = Nothing
                If Not ReadMessage(type, data) Then Exit Do
                Select Case type
                    Case MsgPrelogin : Send(PreloginReply())
                    Case MsgLogin : If Not Login(data) Then Exit Do
                    ' An SSPI message gets the login reply again without its token being checked,
                    ' unlike SQL Server, which carries on the security handshake and refuses a
                    ' token it cannot validate.
                    Case MsgSspi : If loggedIn Then Send(LoginReply())
                    Case MsgBatch, MsgRpc
                        If Not loggedIn Then Exit Do
                        If type = MsgBatch Then Batch(data) Else Rpc(data)
                    Case MsgAttention
                        ' Each request is answered before the next message is read, so nothing is
                        ' running when attention arrives and only the DONE with the attention bit
                        ' goes back; SQL Server first stops the batch in progress.
                        Log("session " & spid & ": attention (cancel) acknowledged")
                        Dim w = NewWriter()
                        WriteDone(w, TokDone, DoneAttn, 0, 0)
                        Send(w)
                    Case Else
                        Dim w = NewWriter()
                        ' Transaction manager requests get error 50000 here, like any unknown
                        ' message type, while SQL Server carries them out to begin, commit and
                        ' roll back transactions.
                        Dim what = If(type = MsgTransaction, "Transaction manager requests are", "TDS message type 0x" & type.ToString("X2") & " is")
                        WriteError(w, 50000, 16, what & " not supported by the SQL Server stand-in.")
                        WriteDone(w, TokDone, DoneError, 0, 0)
                        Send(w)
                End Select
            Loop
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
            ' the client went away
        Catch ex As Exception
            Log("session " & spid & " ended by " & ex.ToString())
        Finally
            If db IsNot Nothing Then SyncLock dbLock : db.Close() : End SyncLock
            client.Close()
        End Try
    End Sub

    ' ---- packets (MS-TDS 2.2.3) ----

    ' Reads one message (packets up to the one marked end of message); False at end of stream.
    Private Function ReadMessage(ByRef type As Byte, ByRef data As Byte()) As Boolean
        Dim ms As New MemoryStream()
        Dim header(7) As Byte
        Do
            If Not ReadExactly(header, 8) Then Return False
            type = header(0)
            Dim length = (CInt(header(2)) << 8) Or header(3)
            Dim body(length - 9) As Byte
            If length > 8 AndAlso Not ReadExactly(body, body.Length) Then Return False
            ms.Write(body, 0, body.Length)
            If (header(1) And 1) = 1 Then Exit Do
        Loop
        data = ms.ToArray()
        Return True
    End Function

    Private Function ReadExactly(buffer As Byte(), count As Integer) As Boolean
        Dim done = 0
        While done < count
            Dim n = net.Read(buffer, done, count - done)
            If n <= 0 Then Return False
            done += n
        End While
        Return True
    End Function

    Private Sub Send(w As BinaryWriter)
        w.Flush()
        Send(CType(w.BaseStream, MemoryStream).ToArray())
    End Sub

    ' Sends a reply message, cut into packets of the agreed size.
    Private Sub Send(payload As Byte())
        Dim room = packetSize - 8, offset = 0
        Do
            Dim n = Math.Min(room, payload.Length - offset)
            Dim last = offset + n >= payload.Length
            Dim packet(n + 7) As Byte
            packet(0) = MsgReply
            packet(1) = If(last, CByte(1), CByte(0))
            packet(2) = CByte((n + 8) >> 8) : packet(3) = CByte((n + 8) And &HFF)
            packet(4) = CByte((spid >> 8) And &HFF) : packet(5) = CByte(spid And &HFF)
            packetId = CByte((packetId + 1) And &HFF)
            packet(6) = packetId
            Buffer.BlockCopy(payload, offset, packet, 8, n)
            net.Write(packet, 0, packet.Length)
            offset += n
            If last Then Exit Do
        Loop
    End Sub

    ' ---- PRELOGIN and LOGIN7 ----

    ' VERSION 15.0.2000, ENCRYPTION = 0x02 (not supported: the session stays in clear), INSTOPT, MARS off.
    Private Function PreloginReply() As Byte()
        Dim options = {New Byte() {0, &HF, 0, &H7, &HD0, 0, 0}, New Byte() {1, 2}, New Byte() {2, 0}, New Byte() {4, 0}}
        Dim ms As New MemoryStream()
        Dim offset = options.Length * 5 + 1
        For Each o In options
            ms.WriteByte(o(0))
            ms.WriteByte(CByte(offset >> 8)) : ms.WriteByte(CByte(offset And &HFF))
            ms.WriteByte(0) : ms.WriteByte(CByte(o.Length - 1))
            offset += o.Length - 1
        Next
        ms.WriteByte(&HFF)
        For Each o In options
            ms.Write(o, 1, o.Length - 1)
        Next
        Return ms.ToArray()
    End Function

    ' LOGIN7 (MS-TDS 2.2.6.4). Integrated security is taken on trust. The database must have a file.
    Private Function Login(data As Byte()) As Boolean
        Dim requested = BitConverter.ToInt32(data, 8)
        Dim user = LoginString(data, 40)
        Dim app = LoginString(data, 48)
        Dim database = LoginString(data, 68)
        Dim integrated = (data(25) And &H80) <> 0
        ' An empty database name falls back to master here; SQL Server uses the login's default
        ' database instead.
        If database = "" Then database = "master"
        Dim file = FindDatabase(database)
        If file IsNot Nothing Then
            Try
                db = New SqliteDb(file)
            Catch ex As SqliteError
                Log("session " & spid & ": cannot open " & file & ": " & ex.Message)
                file = Nothing
            End Try
        End If
        If file Is Nothing Then
            Log("session " & spid & ": login to missing database """ & database & """ refused")
            Dim w = NewWriter()
            WriteError(w, 4060, 11, "Cannot open database """ & database & """ requested by the login. The login failed.")
            WriteDone(w, TokDone, DoneError, 0, 0)
            Send(w)
            Return False
        End If
        dbName = database
        dbLock = LockFor(file)
        Dim size = If(requested <= 0, 4096, Math.Max(512, Math.Min(32767, requested)))
        Dim reply = LoginReply(size)
        Send(reply)
        packetSize = size
        loggedIn = True
        Log("session " & spid & ": " & If(integrated, "integrated", "SQL") & " login " & user & " from """ & app & """ to " & file)
        Return True
    End Function

    Private Function LoginString(data As Byte(), at As Integer) As String
        Dim offset = BitConverter.ToUInt16(data, at), chars = BitConverter.ToUInt16(data, at + 2)
        If chars = 0 OrElse offset + chars * 2 > data.Length Then Return ""
        Return Encoding.Unicode.GetString(data, offset, chars * 2)
    End Function

    ' ENVCHANGE database and collation, LOGINACK (TDS 7.4), ENVCHANGE packet size, DONE.
    Private Function LoginReply(Optional size As Integer = 0) As Byte()
        If size = 0 Then size = packetSize
        Dim w = NewWriter()
        WriteEnvChange(w, 1, BVarChar(dbName), BVarChar("master"))
        WriteEnvChange(w, 7, New Byte() {5}.Concat(Collation).ToArray(), New Byte() {0})
        Dim prog = BVarChar("Microsoft SQL Server")
        w.Write(TokLoginAck)
        w.Write(CUShort(1 + 4 + prog.Length + 4))
        w.Write(CByte(1))
        w.Write(New Byte() {&H74, 0, 0, &H4})
        w.Write(prog)
        w.Write(New Byte() {15, 0, &H7, &HD0})
        WriteEnvChange(w, 4, BVarChar(size.ToString()), BVarChar(packetSize.ToString()))
        WriteDone(w, TokDone, 0, 0, 0)
        w.Flush()
        Return CType(w.BaseStream, MemoryStream).ToArray()
    End Function

    Private Sub WriteEnvChange(w As BinaryWriter, type As Byte, newValue As Byte(), oldValue As Byte())
        w.Write(TokEnvChange)
        w.Write(CUShort(1 + newValue.Length + oldValue.Length))
        w.Write(type)
        w.Write(newValue)
        w.Write(oldValue)
    End Sub

    ' ---- requests ----

    ' ALL_HEADERS (MS-TDS 2.2.5.3) leads batches and RPCs from TDS 7.2 on; returns where it ends.
    Private Function SkipAllHeaders(data As Byte()) As Integer
        If data.Length < 4 Then Return 0
        Dim total = BitConverter.ToInt32(data, 0)
        Return If(total >= 4 AndAlso total <= data.Length, total, 0)
    End Function

    Private Sub Batch(data As Byte())
        Dim start = SkipAllHeaders(data)
        Execute(Encoding.Unicode.GetString(data, start, data.Length - start), Nothing, False)
    End Sub

    ' RPC request (MS-TDS 2.2.6.6); only sp_executesql (ProcID 10) is known.
    Private Sub Rpc(data As Byte())
        Dim r As New BinaryReader(New MemoryStream(data))
        r.BaseStream.Position = SkipAllHeaders(data)
        Dim nameLength = r.ReadUInt16()
        Dim proc As String
        If nameLength = &HFFFF Then
            Dim id = r.ReadUInt16()
            proc = If(id = 10, "sp_executesql", "procedure #" & id)
        Else
            proc = Encoding.Unicode.GetString(r.ReadBytes(nameLength * 2))
        End If
        r.ReadUInt16() ' option flags
        Dim params As New List(Of RpcParam)
        Dim problem As SqliteError = Nothing
        Try
            While r.BaseStream.Position < data.Length
                params.Add(ReadParam(r))
            End While
        Catch ex As SqliteError
            problem = ex
        Catch ex As EndOfStreamException
            problem = New SqliteError("The stand-in could not read the parameters of the RPC request.")
        End Try
        ' Only sp_executesql is run; any other name or procedure ID, including system procedures
        ' that SQL Server runs such as sp_prepexec, gets error 2812 here.
        If problem Is Nothing AndAlso Not Regex.IsMatch(proc, "^(\[?(sys|dbo)\]?\.)?\[?sp_executesql\]?$", RegexOptions.IgnoreCase) Then
            problem = New SqliteError("Could not find stored procedure '" & proc & "'.", 2812)
        End If
        If problem Is Nothing AndAlso (params.Count = 0 OrElse TypeOf params(0).Value IsNot String) Then
            problem = New SqliteError("Procedure expects parameter '@statement' of type 'ntext/nchar/nvarchar'.", 214)
        End If
        If problem IsNot Nothing Then
            Dim w = NewWriter()
            WriteError(w, problem.Number, 16, problem.Message)
            FinishRpc(w, True)
            Send(w)
            Return
        End If
        Dim sql = CStr(params(0).Value)
        Dim args As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        ' The declaration in parameter 1 is only quoted in the error below, so values keep the
        ' types they arrived in and no output values are sent back. SQL Server converts each value
        ' to its declared type and returns output parameters.
        For i = 2 To params.Count - 1
            Dim p = params(i)
            If (p.Status And &H2) <> 0 AndAlso TypeOf p.Value Is DBNull Then
                ' SqlClient marks a parameter whose Value is Nothing as "default", which SQL Server refuses.
                Dim decl = If(params.Count > 1, Convert.ToString(params(1).Value), "")
                Dim w = NewWriter()
                WriteError(w, 8178, 16, "The parameterized query '(" & decl & ")" & sql & "' expects the parameter '" & p.Name & "', which was not supplied.")
                FinishRpc(w, True)
                Send(w)
                Return
            End If
            args(p.Name) = p.Value
        Next
        Execute(sql, args, True)
    End Sub

    ' Runs a batch in SQLite and sends its results: per statement COLMETADATA + ROWs or a row count in
    ' DONE (DONEINPROC inside an RPC); a failing statement gives an ERROR token and the DONE error bit.
    Private Sub Execute(sql As String, args As Dictionary(Of String, Object), inRpc As Boolean)
        If LogStatements Then Log("session " & spid & " " & dbName & ": " & sql)
        Dim results As New List(Of StmtResult)
        Dim problem As SqliteError = Nothing
        Try
            Dim rw = Rewrite(sql)
            SyncLock dbLock
                If rw.Condition Is Nothing OrElse Not db.HasRows(rw.Condition, args) Then db.Run(rw.Sql, args, results)
            End SyncLock
        Catch ex As SqliteError
            problem = ex
        Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException
            problem = New SqliteError(ex.Message)
        End Try
        If problem IsNot Nothing Then Log("session " & spid & " " & dbName & ": error " & problem.Message & " in: " & sql)

        Dim w = NewWriter()
        Dim doneToken = If(inRpc, TokDoneInProc, TokDone)
        Dim lastDone As Long = -1
        For Each r In results
            If r.IsQuery Then
                WriteResultSet(w, r)
                lastDone = w.BaseStream.Position
                WriteDone(w, doneToken, DoneMore Or DoneCount, &HC1, r.Rows.Count)
            ElseIf r.Changes >= 0 Then
                lastDone = w.BaseStream.Position
                Dim curCmd = If(r.Verb = "UPDATE", &HC5, If(r.Verb = "DELETE", &HC4, &HC3))
                WriteDone(w, doneToken, DoneMore Or DoneCount, curCmd, r.Changes)
            Else
                lastDone = w.BaseStream.Position
                WriteDone(w, doneToken, DoneMore, 0, 0)
            End If
        Next
        If problem IsNot Nothing Then
            ' Every failing statement is reported with severity 16 here, whatever the cause,
            ' whereas SQL Server's severity depends on the error.
            WriteError(w, problem.Number, 16, problem.Message)
            lastDone = w.BaseStream.Position
            WriteDone(w, doneToken, DoneMore Or DoneError, 0, 0)
        End If
        If inRpc Then
            FinishRpc(w, problem IsNot Nothing)
        ElseIf lastDone < 0 Then
            WriteDone(w, TokDone, 0, 0, 0)
        Else
            ' the last DONE of a batch ends the reply: clear its "more" bit
            w.Flush()
            Dim buffer = CType(w.BaseStream, MemoryStream).GetBuffer()
            buffer(CInt(lastDone) + 1) = CByte(buffer(CInt(lastDone) + 1) And Not DoneMore)
        End If
        Send(w)
    End Sub

    Private Sub FinishRpc(w As BinaryWriter, failed As Boolean)
        w.Write(TokReturnStatus)
        w.Write(If(failed, 1, 0))
        WriteDone(w, TokDoneProc, If(failed, DoneError, 0), 0, 0)
    End Sub

    ' ---- result sets ----

    Private Enum Kind
        Int4
        Int8
        Bit
        Float
        DateTime
        NVarChar
        NVarCharMax
        VarBinary
        VarBinaryMax
    End Enum

    Private Sub WriteResultSet(w As BinaryWriter, r As StmtResult)
        Dim n = r.Names.Length
        Dim kinds(n - 1) As Kind
        w.Write(TokColMetadata)
        w.Write(CUShort(n))
        For i = 0 To n - 1
            kinds(i) = ChooseKind(r, i)
            ' Every column is reported as nullable, with user type 0 and a type chosen from the
            ' values SQLite returned, while SQL Server reports each column's declared type and
            ' nullability.
            w.Write(0) ' user type
            w.Write(CUShort(1)) ' flags: nullable
            Select Case kinds(i)
                Case Kind.Int4 : w.Write(New Byte() {&H26, 4})
                Case Kind.Int8 : w.Write(New Byte() {&H26, 8})
                Case Kind.Bit : w.Write(New Byte() {&H68, 1})
                Case Kind.Float : w.Write(New Byte() {&H6D, 8})
                Case Kind.DateTime : w.Write(New Byte() {&H6F, 8})
                Case Kind.NVarChar, Kind.NVarCharMax
                    w.Write(CByte(&HE7))
                    ' Text and binary columns always claim 8000 bytes or max here, not the
                    ' declared length of the column as SQL Server gives it.
                    w.Write(If(kinds(i) = Kind.NVarChar, CUShort(8000), CUShort(&HFFFF)))
                    w.Write(Collation)
                Case Else
                    w.Write(CByte(&HA5))
                    w.Write(If(kinds(i) = Kind.VarBinary, CUShort(8000), CUShort(&HFFFF)))
            End Select
            ' an unnamed expression such as COUNT(ID) has no column name in SQL Server
            Dim name = If(r.Names(i).Contains("("), "", r.Names(i))
            If name.Length > 128 Then name = name.Substring(0, 128)
            w.Write(BVarChar(name))
        Next
        For Each row In r.Rows
            w.Write(TokRow)
            For i = 0 To n - 1
                WriteValue(w, kinds(i), row(i))
            Next
        Next
    End Sub

    ' A column's TDS type from the values SQLite gave, with the declared type as a hint (dates, bits)
    ' and as the answer when every value is NULL.
    Private Function ChooseKind(r As StmtResult, i As Integer) As Kind
        Dim decl = r.DeclTypes(i).ToUpperInvariant()
        Dim dateDecl = decl.Contains("DATE") OrElse decl.Contains("TIME")
        Dim hasInt = False, hasReal = False, hasText = False, hasBlob = False
        Dim bits = True, fits = True, dates = True, longest = 0
        For Each row In r.Rows
            Dim v = row(i)
            If TypeOf v Is Long Then
                hasInt = True
                Dim l = CLng(v)
                If l <> 0 AndAlso l <> 1 Then bits = False
                If l < Integer.MinValue OrElse l > Integer.MaxValue Then fits = False
            ElseIf TypeOf v Is Double Then
                hasReal = True
            ElseIf TypeOf v Is String Then
                hasText = True
                longest = Math.Max(longest, CStr(v).Length)
                If dates AndAlso dateDecl Then dates = ParseDate(CStr(v)) IsNot Nothing
            ElseIf TypeOf v Is Byte() Then
                hasBlob = True
                longest = Math.Max(longest, CType(v, Byte()).Length)
            End If
        Next
        If hasBlob Then Return If(longest > 8000 OrElse hasText, Kind.VarBinaryMax, Kind.VarBinary)
        If hasText Then
            If dateDecl AndAlso dates AndAlso Not hasInt AndAlso Not hasReal Then Return Kind.DateTime
            Return If(longest > 4000, Kind.NVarCharMax, Kind.NVarChar)
        End If
        If hasReal Then Return Kind.Float
        If hasInt Then
            If bits AndAlso (decl.Contains("BIT") OrElse decl.Contains("BOOL")) Then Return Kind.Bit
            Return If(fits AndAlso Not decl.Contains("BIGINT"), Kind.Int4, Kind.Int8)
        End If
        If decl.Contains("BIGINT") Then Return Kind.Int8
        If decl.Contains("INT") Then Return Kind.Int4
        If decl.Contains("BIT") OrElse decl.Contains("BOOL") Then Return Kind.Bit
        If {"REAL", "FLOA", "DOUB", "DEC", "NUM", "MONEY"}.Any(Function(x) decl.Contains(x)) Then Return Kind.Float
        If dateDecl Then Return Kind.DateTime
        If decl.Contains("BLOB") OrElse decl.Contains("BINARY") OrElse decl.Contains("IMAGE") Then Return Kind.VarBinaryMax
        Return Kind.NVarChar
    End Function

    ' A date SQL Server's datetime can hold, or Nothing.
    Private Shared Function ParseDate(s As String) As DateTime?
        Dim d As DateTime
        If Not DateTime.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, d) Then Return Nothing
        If d.Year < 1753 Then Return Nothing
        Return d
    End Function

    Private Sub WriteValue(w As BinaryWriter, k As Kind, v As Object)
        If TypeOf v Is DBNull Then
            Select Case k
                Case Kind.NVarChar, Kind.VarBinary : w.Write(CUShort(&HFFFF))
                Case Kind.NVarCharMax, Kind.VarBinaryMax : w.Write(&HFFFFFFFFFFFFFFFFUL)
                Case Else : w.Write(CByte(0))
            End Select
            Return
        End If
        Select Case k
            Case Kind.Int4 : w.Write(CByte(4)) : w.Write(CInt(v))
            Case Kind.Int8 : w.Write(CByte(8)) : w.Write(CLng(v))
            Case Kind.Bit : w.Write(CByte(1)) : w.Write(If(CLng(v) <> 0, CByte(1), CByte(0)))
            Case Kind.Float : w.Write(CByte(8)) : w.Write(CDbl(v))
            Case Kind.DateTime
                Dim d = ParseDate(CStr(v)).Value
                Dim days = (d.Date - Base1900).Days
                Dim ticks = CInt(Math.Round(d.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond))
                If ticks >= 300 * 86400 Then days += 1 : ticks = 0
                w.Write(CByte(8)) : w.Write(days) : w.Write(ticks)
            Case Kind.NVarChar
                Dim b = Encoding.Unicode.GetBytes(AsText(v))
                w.Write(CUShort(b.Length)) : w.Write(b)
            Case Kind.NVarCharMax : WritePlp(w, Encoding.Unicode.GetBytes(AsText(v)))
            Case Kind.VarBinary
                Dim b = AsBytes(v)
                w.Write(CUShort(b.Length)) : w.Write(b)
            Case Kind.VarBinaryMax : WritePlp(w, AsBytes(v))
        End Select
    End Sub

    Private Shared Sub WritePlp(w As BinaryWriter, b As Byte())
        w.Write(CULng(b.Length))
        If b.Length > 0 Then w.Write(b.Length) : w.Write(b)
        w.Write(0)
    End Sub

    Private Shared Function AsText(v As Object) As String
        If TypeOf v Is Double Then Return CDbl(v).ToString("R", CultureInfo.InvariantCulture)
        Return Convert.ToString(v, CultureInfo.InvariantCulture)
    End Function

    Private Shared Function AsBytes(v As Object) As Byte()
        If TypeOf v Is Byte() Then Return CType(v, Byte())
        Return Encoding.UTF8.GetBytes(AsText(v))
    End Function

    ' ---- token helpers ----

    Private Shared Function NewWriter() As BinaryWriter
        Return New BinaryWriter(New MemoryStream(), Encoding.Unicode)
    End Function

    ' B_VARCHAR: length in characters (one byte), then UTF-16.
    Private Shared Function BVarChar(s As String) As Byte()
        If s.Length > 255 Then s = s.Substring(0, 255)
        Return New Byte() {CByte(s.Length)}.Concat(Encoding.Unicode.GetBytes(s)).ToArray()
    End Function

    Private Sub WriteDone(w As BinaryWriter, token As Byte, status As Integer, curCmd As Integer, count As Long)
        w.Write(token)
        w.Write(CUShort(status))
        w.Write(CUShort(curCmd))
        w.Write(count)
    End Sub

    ' ERROR token (MS-TDS 2.2.7.10); class 11 and up makes SqlClient throw SqlException.
    Private Sub WriteError(w As BinaryWriter, number As Integer, severity As Byte, message As String)
        If message.Length > 4000 Then message = message.Substring(0, 4000)
        Dim text = Encoding.Unicode.GetBytes(message)
        ' The server name is always localhost and state and line are always 1 here, while SQL
        ' Server gives its own name and the line of the failing statement.
        Dim server = BVarChar("localhost")
        w.Write(TokError)
        w.Write(CUShort(4 + 1 + 1 + 2 + text.Length + server.Length + 1 + 4))
        w.Write(number)
        w.Write(CByte(1)) ' state
        w.Write(severity)
        w.Write(CUShort(message.Length))
        w.Write(text)
        w.Write(server)
        w.Write(CByte(0)) ' procedure name
        w.Write(1) ' line number
    End Sub
End Class
