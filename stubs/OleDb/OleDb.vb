' Stand-in for System.Data.OleDb under Mono, whose OleDb is not implemented (Open and even the
' finalizer throw NotImplementedException). TelnoVel compiles this file only when it is not built
' on Windows; a type in the program's own source takes precedence over System.Data's, so these
' classes replace the real ones there. They carry only the members that TelnoVel calls, and hand
' the work on to System.Data.SqlClient: a SQLOLEDB connection string becomes a SqlClient one.
Imports System.Data.SqlClient

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Friend SqlConnection As SqlConnection

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Property ConnectionString As String

        ''' <summary>
        ''' Drops the Provider and Persist Security Info keywords, which SqlClient does not take,
        ''' and keeps the server, the database and Integrated Security.
        ''' </summary>
        Public Sub Open()
            Dim builder As New Common.DbConnectionStringBuilder()
            builder.ConnectionString = ConnectionString
            builder.Remove("Provider")
            builder.Remove("Persist Security Info")
            SqlConnection = New SqlConnection(builder.ConnectionString)
            SqlConnection.Open()
        End Sub

        Public Sub Close()
            If SqlConnection IsNot Nothing Then SqlConnection.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Public Property Connection As OleDbConnection
        Public Property CommandText As String

        Friend Function CreateSqlCommand() As SqlCommand
            Return New SqlCommand(CommandText, Connection.SqlConnection)
        End Function

        ''' <summary>
        ''' SQLOLEDB lets a second command run on a connection while a reader is open on it, so the
        ''' reader takes its whole result here and leaves the connection free.
        ''' </summary>
        Public Function ExecuteReader() As OleDbDataReader
            Using cmd As SqlCommand = CreateSqlCommand(), reader As SqlDataReader = cmd.ExecuteReader()
                Return New OleDbDataReader(reader)
            End Using
        End Function

        Public Function ExecuteScalar() As Object
            Using cmd As SqlCommand = CreateSqlCommand()
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbDataReader
        Private ReadOnly mNames As New List(Of String)
        Private ReadOnly mRows As New List(Of Object())
        Private mRow As Integer = -1

        Friend Sub New(ByVal reader As SqlDataReader)
            For i As Integer = 0 To reader.FieldCount - 1
                mNames.Add(reader.GetName(i))
            Next
            While reader.Read()
                Dim values(reader.FieldCount - 1) As Object
                reader.GetValues(values)
                mRows.Add(values)
            End While
        End Sub

        Public Function Read() As Boolean
            mRow += 1
            Return mRow < mRows.Count
        End Function

        ''' <summary>
        ''' The current row's value of the named column (DBNull for NULL); an unknown name throws
        ''' IndexOutOfRangeException.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return mRows(mRow)(mNames.FindIndex(Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase)))
            End Get
        End Property

        Public Sub Close()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Public Property SelectCommand As OleDbCommand

        Public Function Fill(ByVal table As DataTable) As Integer
            Using cmd As SqlCommand = SelectCommand.CreateSqlCommand(), adapter As New SqlDataAdapter(cmd)
                Return adapter.Fill(table)
            End Using
        End Function
    End Class

End Namespace
