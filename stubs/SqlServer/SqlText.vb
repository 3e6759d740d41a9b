' Stand-in for SQL Server: turns the T-SQL the page and the schema use into SQL that SQLite takes.
Module SqlText

    ' Splits a batch at the semicolons outside literals and [names], dropping -- comments and the N of N'...'.
    Public Function Split(ByVal sql As String) As List(Of String)
        Dim statements As New List(Of String)
        Dim current As New StringBuilder()
        Dim i As Integer = 0
        While i < sql.Length
            Dim c As Char = sql(i)
            If c = "'"c OrElse c = """"c OrElse c = "["c Then
                Dim j As Integer = sql.IndexOf(If(c = "["c, "]"c, c), i + 1)
                If j < 0 Then j = sql.Length - 1
                current.Append(sql, i, j - i + 1)
                i = j + 1
            ElseIf c = "-"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "-"c Then
                i = sql.IndexOf(vbLf, i)
                If i < 0 Then i = sql.Length
            ElseIf c = ";"c Then
                statements.Add(current.ToString())
                current.Clear()
                i += 1
            Else
                If Not ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "'"c AndAlso
                        (i = 0 OrElse Not (Char.IsLetterOrDigit(sql(i - 1)) OrElse sql(i - 1) = "_"c))) Then current.Append(c)
                i += 1
            End If
        End While
        statements.Add(current.ToString())
        statements.RemoveAll(Function(s) s.Trim() = "")
        Return statements
    End Function

    ' IDENTITY keys become SQLite rowid keys, (MAX) types a plain type name; SELECT TOP n becomes LIMIT n.
    Public Function Translate(ByVal statement As String) As String
        statement = Regex.Replace(statement, "\b(N?VARCHAR|VARBINARY)\s*\(\s*MAX\s*\)", "$1 MAX", RegexOptions.IgnoreCase)
        statement = Regex.Replace(statement, "\bINT\s+IDENTITY\s*\([^)]*\)(\s+NOT\s+NULL)?\s+PRIMARY\s+KEY", "INTEGER PRIMARY KEY", RegexOptions.IgnoreCase)
        Dim top As Match = Regex.Match(statement.Trim(), "^(SELECT\s+(?:DISTINCT\s+)?)TOP\s*\(?\s*(\d+)\s*\)?\s+(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If top.Success Then statement = top.Groups(1).Value & top.Groups(3).Value & " LIMIT " & top.Groups(2).Value
        Return statement
    End Function

    ' For BACKUP DATABASE x TO DISK = @param or 'path': the parameter name or the literal; else Nothing.
    Public Function BackupTarget(ByVal sql As String) As Match
        Dim m As Match = Regex.Match(sql, "\bBACKUP\s+DATABASE\s+\S+\s+TO\s+DISK\s*=\s*(?:(@\w+)|N?'((?:[^']|'')*)')", RegexOptions.IgnoreCase)
        Return If(m.Success, m, Nothing)
    End Function

    ' The DONE token's command code for a statement's first word.
    Public Function CommandCode(ByVal statement As String) As Integer
        Select Case Regex.Match(statement, "^\s*(\w*)").Groups(1).Value.ToUpperInvariant()
            Case "INSERT" : Return &HC3
            Case "DELETE" : Return &HC4
            Case "UPDATE" : Return &HC5
        End Select
        Return 0
    End Function

End Module
