' Stand-in for SQL Server, for running TelnoVel where SQL Server cannot be had.
' Listens on the loopback address, speaks TDS to System.Data.SqlClient and keeps each database in
' one SQLite file, <DataFolder>/<database name>.db. Run it with mono; settings come from App.config
' and can be overridden on the command line as Name=value.
Module Program
    Public DataFolder As String
    Public LogStatements As Boolean
    Private ReadOnly Locks As New Dictionary(Of String, Object)
    Private NextSpid As Integer = 50

    Function Main(args As String()) As Integer
        Dim settings As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each key In ConfigurationManager.AppSettings.AllKeys
            settings(key) = ConfigurationManager.AppSettings(key)
        Next
        For Each a In args
            Dim i = a.IndexOf("="c)
            If i > 0 Then settings(a.Substring(0, i).TrimStart("-"c, "/"c)) = a.Substring(i + 1)
        Next
        Dim port = CInt(If(settings.ContainsKey("Port"), settings("Port"), "1433"))
        DataFolder = Path.GetFullPath(If(settings.ContainsKey("DataFolder"), settings("DataFolder"), "/tmp/telnovel/data"))
        LogStatements = settings.ContainsKey("LogStatements") AndAlso settings("LogStatements").ToLowerInvariant() = "true"
        Directory.CreateDirectory(DataFolder)

        Dim listening = 0
        For Each address In {IPAddress.Loopback, IPAddress.IPv6Loopback}
            Try
                Dim listener As New TcpListener(address, port)
                listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
                listener.Start()
                Dim t As New Thread(Sub() AcceptLoop(listener))
                t.IsBackground = True
                t.Start()
                listening += 1
                Log("listening on " & address.ToString() & " port " & port & ", data in " & DataFolder)
            Catch ex As SocketException
                If address Is IPAddress.Loopback Then Log("cannot listen on port " & port & ": " & ex.Message) : Return 1
            End Try
        Next
        Thread.Sleep(Timeout.Infinite)
        Return 0
    End Function

    Private Sub AcceptLoop(listener As TcpListener)
        Do
            Dim client = listener.AcceptTcpClient()
            Dim session As New TdsSession(client, Interlocked.Increment(NextSpid))
            Dim t As New Thread(AddressOf session.Run)
            t.IsBackground = True
            t.Start()
        Loop
    End Sub

    ' The file of a database, matched without regard to case as SQL Server does; Nothing when there is none.
    Public Function FindDatabase(name As String) As String
        If name = "" OrElse name.IndexOfAny({"/"c, "\"c, ChrW(0)}) >= 0 OrElse name.StartsWith(".") Then Return Nothing
        Dim exact = Path.Combine(DataFolder, name & ".db")
        If File.Exists(exact) Then Return exact
        For Each f In Directory.GetFiles(DataFolder, "*.db")
            If String.Equals(Path.GetFileNameWithoutExtension(f), name, StringComparison.OrdinalIgnoreCase) Then Return f
        Next
        Return Nothing
    End Function

    ' One lock per database file: statements on one database run one at a time.
    Public Function LockFor(file As String) As Object
        SyncLock Locks
            Dim key = file.ToLowerInvariant()
            If Not Locks.ContainsKey(key) Then Locks(key) = New Object()
            Return Locks(key)
        End SyncLock
    End Function

    Public Sub Log(message As String)
        SyncLock Locks
            Console.WriteLine(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff ") & message)
        End SyncLock
    End Sub
End Module
