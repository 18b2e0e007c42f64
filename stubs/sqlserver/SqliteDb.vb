' Stand-in for SQL Server, for running TelnoVel where SQL Server cannot be had.
' One open SQLite database, reached through the SQLite C library (the libsqlite3 that Mono maps
' "sqlite3" to). Values come back as SQLite stores them (Long, Double, String, Byte(), DBNull), so
' the TDS side can pick each column's type from its values.
Public Class SqliteError
    Inherits Exception
    Public ReadOnly Number As Integer
    Public Sub New(message As String, Optional number As Integer = 50000)
        MyBase.New(message)
        Me.Number = number
    End Sub
End Class

' What one statement gave: a result set (IsQuery) or the number of rows it changed.
Public Class StmtResult
    Public Names As String()
    Public DeclTypes As String()
    Public ReadOnly Rows As New List(Of Object())
    Public IsQuery As Boolean
    Public Verb As String
    Public Changes As Integer = -1
End Class

Public Class SqliteDb
    Private Const Row As Integer = 100, Done As Integer = 101
    Private handle As IntPtr

    Public Sub New(file As String)
        ' 0x2 = SQLITE_OPEN_READWRITE (no creating), 0x10000 = SQLITE_OPEN_FULLMUTEX
        Dim rc = sqlite3_open_v2(Utf8Z(file), handle, &H2 Or &H10000, IntPtr.Zero)
        If rc <> 0 Then
            Dim message = LastError()
            Close()
            Throw New SqliteError(message)
        End If
        ' When another connection holds the file locked, a statement waits up to 10 seconds and
        ' then fails with SqliteError through sqlite3_step, whereas SQL Server by default waits
        ' for a lock with no time limit.
        sqlite3_busy_timeout(handle, 10000)
    End Sub

    Public Sub Close()
        If handle <> IntPtr.Zero Then sqlite3_close_v2(handle)
        handle = IntPtr.Zero
    End Sub

    ' Runs every statement in sql, adding one StmtResult per statement; throws SqliteError at the
    ' first failing one (the results before it stay in the list).
    Public Sub Run(sql As String, args As Dictionary(Of String, Object), results As List(Of StmtResult))
        Dim bytes = Encoding.UTF8.GetBytes(sql)
        Dim pin = GCHandle.Alloc(bytes, GCHandleType.Pinned)
        Try
            Dim start = pin.AddrOfPinnedObject().ToInt64()
            Dim pos = 0
            While pos < bytes.Length
                Dim stmt As IntPtr, tail As IntPtr
                If sqlite3_prepare_v2(handle, New IntPtr(start + pos), bytes.Length - pos, stmt, tail) <> 0 Then Throw New SqliteError(LastError())
                Dim nextPos = If(tail = IntPtr.Zero, bytes.Length, CInt(tail.ToInt64() - start))
                If stmt <> IntPtr.Zero Then
                    Try
                        results.Add(RunOne(stmt, Encoding.UTF8.GetString(bytes, pos, nextPos - pos), args))
                    Finally
                        sqlite3_finalize(stmt)
                    End Try
                End If
                pos = nextPos
            End While
        Finally
            pin.Free()
        End Try
    End Sub

    ' True when the query gives at least one row.
    Public Function HasRows(sql As String, args As Dictionary(Of String, Object)) As Boolean
        Dim results As New List(Of StmtResult)
        Run(sql, args, results)
        Return results.Count > 0 AndAlso results(results.Count - 1).Rows.Count > 0
    End Function

    Private Function RunOne(stmt As IntPtr, text As String, args As Dictionary(Of String, Object)) As StmtResult
        Dim r As New StmtResult
        Dim m = Regex.Match(text, "^\s*(\w+)")
        r.Verb = If(m.Success, m.Groups(1).Value.ToUpperInvariant(), "")
        For i = 1 To sqlite3_bind_parameter_count(stmt)
            Dim name = Utf8At(sqlite3_bind_parameter_name(stmt, i))
            Dim value As Object = Nothing
            If name Is Nothing OrElse args Is Nothing OrElse Not args.TryGetValue(name, value) Then
                Throw New SqliteError("Must declare the scalar variable """ & name & """.", 137)
            End If
            Bind(stmt, i, value)
        Next
        Dim n = sqlite3_column_count(stmt)
        r.IsQuery = n > 0
        ReDim r.Names(n - 1)
        ReDim r.DeclTypes(n - 1)
        For i = 0 To n - 1
            r.Names(i) = Marshal.PtrToStringUni(sqlite3_column_name16(stmt, i))
            Dim decl = sqlite3_column_decltype16(stmt, i)
            r.DeclTypes(i) = If(decl = IntPtr.Zero, "", Marshal.PtrToStringUni(decl))
        Next
        Do
            Dim rc = sqlite3_step(stmt)
            If rc = Done Then Exit Do
            If rc <> Row Then Throw New SqliteError(LastError())
            If n = 0 Then Continue Do
            Dim values(n - 1) As Object
            For i = 0 To n - 1
                values(i) = ColumnValue(stmt, i)
            Next
            r.Rows.Add(values)
        Loop
        If Not r.IsQuery AndAlso (r.Verb = "INSERT" OrElse r.Verb = "UPDATE" OrElse r.Verb = "DELETE" OrElse r.Verb = "REPLACE") Then
            r.Changes = sqlite3_changes(handle)
        End If
        Return r
    End Function

    Private Shared Function ColumnValue(stmt As IntPtr, i As Integer) As Object
        Select Case sqlite3_column_type(stmt, i)
            Case 1 : Return sqlite3_column_int64(stmt, i)
            Case 2 : Return sqlite3_column_double(stmt, i)
            Case 3
                Dim p = sqlite3_column_text16(stmt, i)
                Dim chars = sqlite3_column_bytes16(stmt, i) \ 2
                Return If(chars = 0, "", Marshal.PtrToStringUni(p, chars))
            Case 4
                Dim p = sqlite3_column_blob(stmt, i)
                Dim data(sqlite3_column_bytes(stmt, i) - 1) As Byte
                If data.Length > 0 Then Marshal.Copy(p, data, 0, data.Length)
                Return data
            Case Else : Return DBNull.Value
        End Select
    End Function

    ' Parameters as SQLite keeps them: whole numbers and booleans as INTEGER, Double/Decimal as
    ' REAL, dates as TEXT 'yyyy-MM-dd HH:mm:ss.fff', binary as BLOB, the rest as TEXT.
    Private Shared Sub Bind(stmt As IntPtr, i As Integer, v As Object)
        Dim transient As New IntPtr(-1)
        If v Is Nothing OrElse TypeOf v Is DBNull Then
            sqlite3_bind_null(stmt, i)
        ElseIf TypeOf v Is Boolean Then
            sqlite3_bind_int64(stmt, i, If(CBool(v), 1L, 0L))
        ElseIf TypeOf v Is Byte OrElse TypeOf v Is Short OrElse TypeOf v Is Integer OrElse TypeOf v Is Long Then
            sqlite3_bind_int64(stmt, i, CLng(v))
        ElseIf TypeOf v Is Double OrElse TypeOf v Is Single OrElse TypeOf v Is Decimal Then
            ' A Decimal passes through Double here, which keeps only about 15 to 17 significant
            ' digits, whereas a SQL Server decimal column keeps the exact value.
            sqlite3_bind_double(stmt, i, CDbl(v))
        ElseIf TypeOf v Is DateTime Then
            ' A date is stored as text with milliseconds and no time zone or Kind, whereas SQL
            ' Server keeps typed datetime values that it compares and sorts as dates, not as
            ' strings.
            BindText(stmt, i, CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture))
        ElseIf TypeOf v Is Byte() Then
            Dim b = CType(v, Byte())
            sqlite3_bind_blob(stmt, i, b, b.Length, transient)
        Else
            BindText(stmt, i, Convert.ToString(v, CultureInfo.InvariantCulture))
        End If
    End Sub

    Private Shared Sub BindText(stmt As IntPtr, i As Integer, s As String)
        Dim b = Encoding.UTF8.GetBytes(s)
        sqlite3_bind_text(stmt, i, If(b.Length = 0, New Byte() {0}, b), b.Length, New IntPtr(-1))
    End Sub

    Private Function LastError() As String
        If handle = IntPtr.Zero Then Return "cannot open the database file"
        Return Marshal.PtrToStringUni(sqlite3_errmsg16(handle))
    End Function

    Private Shared Function Utf8Z(s As String) As Byte()
        Return Encoding.UTF8.GetBytes(s & ChrW(0))
    End Function

    Private Shared Function Utf8At(p As IntPtr) As String
        If p = IntPtr.Zero Then Return Nothing
        Dim n = 0
        While Marshal.ReadByte(p, n) <> 0
            n += 1
        End While
        Dim b(n - 1) As Byte
        Marshal.Copy(p, b, 0, n)
        Return Encoding.UTF8.GetString(b)
    End Function

    Private Declare Function sqlite3_open_v2 Lib "sqlite3" (filename As Byte(), ByRef db As IntPtr, flags As Integer, vfs As IntPtr) As Integer
    Private Declare Function sqlite3_close_v2 Lib "sqlite3" (db As IntPtr) As Integer
    Private Declare Function sqlite3_busy_timeout Lib "sqlite3" (db As IntPtr, ms As Integer) As Integer
    Private Declare Function sqlite3_errmsg16 Lib "sqlite3" (db As IntPtr) As IntPtr
    Private Declare Function sqlite3_changes Lib "sqlite3" (db As IntPtr) As Integer
    Private Declare Function sqlite3_prepare_v2 Lib "sqlite3" (db As IntPtr, sql As IntPtr, nByte As Integer, ByRef stmt As IntPtr, ByRef tail As IntPtr) As Integer
    Private Declare Function sqlite3_step Lib "sqlite3" (stmt As IntPtr) As Integer
    Private Declare Function sqlite3_finalize Lib "sqlite3" (stmt As IntPtr) As Integer
    Private Declare Function sqlite3_bind_parameter_count Lib "sqlite3" (stmt As IntPtr) As Integer
    Private Declare Function sqlite3_bind_parameter_name Lib "sqlite3" (stmt As IntPtr, i As Integer) As IntPtr
    Private Declare Function sqlite3_bind_null Lib "sqlite3" (stmt As IntPtr, i As Integer) As Integer
    Private Declare Function sqlite3_bind_int64 Lib "sqlite3" (stmt As IntPtr, i As Integer, v As Long) As Integer
    Private Declare Function sqlite3_bind_double Lib "sqlite3" (stmt As IntPtr, i As Integer, v As Double) As Integer
    Private Declare Function sqlite3_bind_text Lib "sqlite3" (stmt As IntPtr, i As Integer, utf8 As Byte(), nBytes As Integer, destructor As IntPtr) As Integer
    Private Declare Function sqlite3_bind_blob Lib "sqlite3" (stmt As IntPtr, i As Integer, v As Byte(), n As Integer, destructor As IntPtr) As Integer
    Private Declare Function sqlite3_column_count Lib "sqlite3" (stmt As IntPtr) As Integer
    Private Declare Function sqlite3_column_name16 Lib "sqlite3" (stmt As IntPtr, i As Integer) As IntPtr
    Private Declare Function sqlite3_column_decltype16 Lib "sqlite3" (stmt As IntPtr, i As Integer) As IntPtr
    Private Declare Function sqlite3_column_type Lib "sqlite3" (stmt As IntPtr, i As Integer) As Integer
    Private Declare Function sqlite3_column_int64 Lib "sqlite3" (stmt As IntPtr, i As Integer) As Long
    Private Declare Function sqlite3_column_double Lib "sqlite3" (stmt As IntPtr, i As Integer) As Double
    Private Declare Function sqlite3_column_text16 Lib "sqlite3" (stmt As IntPtr, i As Integer) As IntPtr
    Private Declare Function sqlite3_column_bytes16 Lib "sqlite3" (stmt As IntPtr, i As Integer) As Integer
    Private Declare Function sqlite3_column_blob Lib "sqlite3" (stmt As IntPtr, i As Integer) As IntPtr
    Private Declare Function sqlite3_column_bytes Lib "sqlite3" (stmt As IntPtr, i As Integer) As Integer
End Class
