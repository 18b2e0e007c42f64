''' <summary>
''' The stand-in's source and destination databases, filled and read by the tests through SqlClient
''' as the program reaches them.
''' </summary>
Friend Module Db

    ReadOnly Property SourceName As String = If(Environment.GetEnvironmentVariable("TELNOVEL_SOURCE_DB"), "ZalberixSource")
    ReadOnly Property DestName As String = If(Environment.GetEnvironmentVariable("TELNOVEL_DEST_DB"), "ZalberixDest")

    ' The destination rows that the stand-in's schema brings and the conversions look up.
    ReadOnly SeedTables As String() = {"Departments", "FeeStructures", "States", "Options", "Users"}

    Function Rows(ByVal database As String, ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
        Dim table As New DataTable
        Using con As New SqlConnection("Data Source=localhost;Initial Catalog=" & database & ";Integrated Security=SSPI;"),
              cmd As New SqlCommand(sql, con), adapter As New SqlDataAdapter(cmd)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
            Next
            adapter.Fill(table)
        End Using
        Return table
    End Function

    Sub Source(ByVal sql As String, ByVal ParamArray values() As Object)
        Rows(SourceName, sql, values)
    End Sub

    Sub Dest(ByVal sql As String, ByVal ParamArray values() As Object)
        Rows(DestName, sql, values)
    End Sub

    Function DestRows(ByVal sql As String, ByVal ParamArray values() As Object) As DataRowCollection
        Return Rows(DestName, sql, values).Rows
    End Function

    ''' <summary>
    ''' Empties the source, brings the destination back to its schema's rows and drops its
    ''' ConversionKey table and image store.
    ''' </summary>
    Sub Reset()
        For Each database As String In {SourceName, DestName}
            For Each row As DataRow In Rows(database, "SELECT name FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite%'").Rows
                Dim table As String = row("name")
                If table = "ConversionKey" Then
                    Rows(database, "DROP TABLE ConversionKey")
                ElseIf database = SourceName OrElse Not SeedTables.Contains(table) Then
                    Rows(database, "DELETE FROM [" & table & "]")
                    Rows(database, "DELETE FROM sqlite_sequence WHERE name = @p0", table)
                End If
            Next
        Next
        If Directory.Exists(ImageStore) Then Directory.Delete(ImageStore, True)
    End Sub

    ReadOnly Property ImageStore As String
        Get
            Return Path.Combine(CStr(DestRows("SELECT OptionValue FROM Options WHERE OptionKey = 'resource_path'")(0)(0)), "Images")
        End Get
    End Property

End Module
