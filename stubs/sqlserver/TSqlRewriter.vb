' Stand-in for SQL Server, for running TelnoVel where SQL Server cannot be had.
' The one place where the T-SQL that TelnoVel sends is turned into SQL that SQLite runs. It covers
' only what TelnoVel's statements use:
'   dbo. / [dbo]. prefixes              -> removed
'   IDENT_CURRENT('T')                  -> the table's last AUTOINCREMENT value, from sqlite_sequence
'                                          (1, the seed, before the first insert; NULL for no table)
'   INFORMATION_SCHEMA.TABLES / COLUMNS -> the same look-ups made from sqlite_master and
'                                          pragma_table_info, names compared without case
'   IF NOT EXISTS (SELECT ...) stmt     -> the inner SELECT runs first (Condition); stmt runs only
'                                          when it gave no row
'   SELECT [DISTINCT] TOP n ...         -> SELECT [DISTINCT] ... LIMIT n
'   CREATE TABLE ... varchar(n)         -> ... varchar(n) COLLATE NOCASE
' Square-bracket identifiers, 'alias' column names and the rest are left as SQLite takes them.
Public Class Rewritten
    ' A query to run first; when it gives a row, Sql is not run. Nothing when there is none.
    Public Condition As String
    Public Sql As String
End Class

Public Module TSqlRewriter
    Private Const TablesView As String =
        "(SELECT 'dbo' AS TABLE_SCHEMA, name COLLATE NOCASE AS TABLE_NAME, " &
        "CASE type WHEN 'view' THEN 'VIEW' ELSE 'BASE TABLE' END AS TABLE_TYPE " &
        "FROM sqlite_master WHERE type IN ('table', 'view') AND name NOT LIKE 'sqlite!_%' ESCAPE '!')"
    Private Const ColumnsView As String =
        "(SELECT 'dbo' AS TABLE_SCHEMA, m.name COLLATE NOCASE AS TABLE_NAME, c.name COLLATE NOCASE AS COLUMN_NAME, " &
        "c.cid + 1 AS ORDINAL_POSITION, c.type AS DATA_TYPE, CASE c.""notnull"" WHEN 0 THEN 'YES' ELSE 'NO' END AS IS_NULLABLE " &
        "FROM sqlite_master m JOIN pragma_table_info(m.name) c WHERE m.type IN ('table', 'view'))"

    Public Function Rewrite(tsql As String) As Rewritten
        Dim result As New Rewritten
        Dim s = tsql.Trim()
        Dim m = Regex.Match(s, "^IF\s+NOT\s+EXISTS\s*\(", RegexOptions.IgnoreCase)
        If m.Success Then
            Dim close = MatchingParen(s, m.Length - 1)
            If close > 0 Then
                result.Condition = Plain(s.Substring(m.Length, close - m.Length))
                s = s.Substring(close + 1)
            End If
        End If
        result.Sql = Plain(s)
        Return result
    End Function

    Private Function Plain(sql As String) As String
        Dim s = Regex.Replace(sql, "\bIDENT_CURRENT\s*\(\s*'(?:\[?dbo\]?\.)?\[?([^'\]]*)\]?'\s*\)",
                              "COALESCE((SELECT seq FROM sqlite_sequence WHERE name = '$1' COLLATE NOCASE), " &
                              "(SELECT 1 FROM sqlite_master WHERE type = 'table' AND name = '$1' COLLATE NOCASE))", RegexOptions.IgnoreCase)
        s = OutsideStrings(s, AddressOf Code).Trim()
        ' TOP n becomes LIMIT n at the end of the statement.
        Dim m = Regex.Match(s, "^SELECT(\s+DISTINCT)?\s+TOP\s*\(?\s*(\d+)\s*\)?\s", RegexOptions.IgnoreCase)
        If m.Success Then
            s = "SELECT" & m.Groups(1).Value & " " & s.Substring(m.Length).TrimEnd(";"c, " "c) & " LIMIT " & m.Groups(2).Value
        End If
        Return s
    End Function

    ' Rewrites applied to the text outside string literals.
    Private Function Code(s As String) As String
        s = Regex.Replace(s, "(\[dbo\]|\bdbo)\.", "", RegexOptions.IgnoreCase)
        s = Regex.Replace(s, "\[?\binformation_schema\]?\.\[?tables\b\]?", TablesView, RegexOptions.IgnoreCase)
        s = Regex.Replace(s, "\[?\binformation_schema\]?\.\[?columns\b\]?", ColumnsView, RegexOptions.IgnoreCase)
        ' Text columns of the tables the program creates compare without case, as SQL Server's do.
        If Regex.IsMatch(s, "^\s*CREATE\s+TABLE\b", RegexOptions.IgnoreCase) Then
            s = Regex.Replace(s, "\b(n?varchar|n?char|n?text)\b(\s*\(\s*\w+\s*\))?", "$0 COLLATE NOCASE", RegexOptions.IgnoreCase)
        End If
        Return s
    End Function

    ' Applies f to each stretch of sql that is not inside '...' (a '' inside a literal is a quote).
    Private Function OutsideStrings(sql As String, f As Func(Of String, String)) As String
        Dim sb As New StringBuilder()
        Dim i = 0
        While i < sql.Length
            Dim q = sql.IndexOf("'"c, i)
            If q < 0 Then sb.Append(f(sql.Substring(i))) : Exit While
            sb.Append(f(sql.Substring(i, q - i)))
            Dim e = q + 1
            While e < sql.Length
                If sql(e) = "'"c Then
                    If e + 1 < sql.Length AndAlso sql(e + 1) = "'"c Then e += 2 : Continue While
                    Exit While
                End If
                e += 1
            End While
            e = Math.Min(e, sql.Length - 1)
            sb.Append(sql, q, e - q + 1)
            i = e + 1
        End While
        Return sb.ToString()
    End Function

    ' Index of the ")" closing the "(" at open, skipping string literals and [names]; -1 if none.
    Private Function MatchingParen(s As String, open As Integer) As Integer
        Dim depth = 0, i = open
        While i < s.Length
            Select Case s(i)
                Case "'"c
                    i = s.IndexOf("'"c, i + 1)
                    If i < 0 Then Return -1
                Case "["c
                    i = s.IndexOf("]"c, i + 1)
                    If i < 0 Then Return -1
                Case "("c
                    depth += 1
                Case ")"c
                    depth -= 1
                    If depth = 0 Then Return i
            End Select
            i += 1
        End While
        Return -1
    End Function
End Module
