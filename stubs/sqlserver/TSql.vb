' Stand-in for Microsoft SQL Server (see Program.vb): the smallest T-SQL to MariaDB rewriting that
' the statements EvteNia sends need. Text inside string literals and comments is never changed.
Imports System.Text
Imports System.Text.RegularExpressions

Public Module TSql
    Private Const Opts As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
    ' String literals and comments: left as they are, and never split.
    Private ReadOnly Quoted As New Regex("'(?:[^']|'')*'|--[^\n]*|/\*.*?\*/", Opts)
    Private ReadOnly DdlStatement As New Regex("^\s*(CREATE|ALTER)\b", Opts)

    ' Rewrites for every statement: (pattern, replacement).
    Private ReadOnly Common As (Regex, String)() = {
        (New Regex("\[([^\]]*)\]", Opts), "`$1`"),
        (New Regex("\bINFORMATION_SCHEMA\.TABLES\b", Opts), "(SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_SCHEMA = DATABASE()) AS T")} ' MariaDB's lists every database, SQL Server's the current one

    ' Rewrites for CREATE / ALTER statements only.
    Private ReadOnly Ddl As (Regex, String)() = {
        (New Regex("\bIDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)", Opts), "AUTO_INCREMENT"),
        (New Regex("\bCLUSTERED\b", Opts), ""),
        (New Regex("\bN?VARCHAR\s*\(\s*MAX\s*\)", Opts), "LONGTEXT"),
        (New Regex("\bDATETIME\b", Opts), "DATETIME(3)"),
        (New Regex("\bBIT\b", Opts), "TINYINT(1)"),
        (New Regex("(?<=[^,(\s])(\s+)CONSTRAINT\b", Opts), ",$1CONSTRAINT")}  ' a table constraint written without its comma

    ''' <summary>Splits a T-SQL batch into statements at semicolons and rewrites each for MariaDB.
    ''' Empty statements are dropped.</summary>
    Public Function ToMariaDb(batch As String) As List(Of String)
        Dim statements As New List(Of String)
        Dim current As New StringBuilder()
        For Each part In Segments(batch)
            If part.Item2 Then
                current.Append(part.Item1)
                Continue For
            End If
            Dim pieces = part.Item1.Split(";"c)
            For i = 0 To pieces.Length - 1
                If i > 0 Then
                    statements.Add(current.ToString())
                    current.Clear()
                End If
                current.Append(pieces(i))
            Next
        Next
        statements.Add(current.ToString())
        Return statements.Where(Function(s) Quoted.Replace(s, "").Trim() <> "").
                          Select(AddressOf Rewrite).ToList()
    End Function

    ''' <summary>Rewrites one statement.</summary>
    Public Function Rewrite(statement As String) As String
        Dim sql = statement.Trim()
        Dim isDdl = DdlStatement.IsMatch(Quoted.Replace(sql, " "))
        Dim result As New StringBuilder()
        For Each part In Segments(sql)
            Dim text = part.Item1
            If Not part.Item2 Then
                For Each r In Common
                    text = r.Item1.Replace(text, r.Item2)
                Next
                If isDdl Then
                    For Each r In Ddl
                        text = r.Item1.Replace(text, r.Item2)
                    Next
                End If
            End If
            result.Append(text)
        Next
        Return result.ToString()
    End Function

    ''' <summary>The text cut into (piece, isLiteralOrComment) in order.</summary>
    Private Iterator Function Segments(text As String) As IEnumerable(Of (String, Boolean))
        Dim last = 0
        For Each m As Match In Quoted.Matches(text)
            Yield (text.Substring(last, m.Index - last), False)
            Yield (m.Value, True)
            last = m.Index + m.Length
        Next
        Yield (text.Substring(last), False)
    End Function

    ''' <summary>Splits a T-SQL script into the batches between GO lines.</summary>
    Public Function Batches(script As String) As IEnumerable(Of String)
        Return Regex.Split(script, "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase).
                     Where(Function(b) Quoted.Replace(b, "").Trim() <> "")
    End Function
End Module
