' Part of the SQL Server stand-in: turns the T-SQL that the program sends into SQLite's SQL.
Imports System.Text
Imports System.Text.RegularExpressions

Module TSql
    Private Const Opts As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
    Private ReadOnly StatementStart As New Regex("\G(SET\s+(FMTONLY|NO_BROWSETABLE)\b|ALTER\s+(TABLE|INDEX)\b|CREATE\b|DROP\b|TRUNCATE\b)", Opts)
    Private ReadOnly ThreePart As New Regex("(\[[^\]]*\]|\b\w+)\s*\.\s*(\[dbo\]|dbo)\s*\.", Opts)
    Private ReadOnly Dbo As New Regex("(\[dbo\]|\bdbo)\s*\.", Opts)
    Private ReadOnly TypeName As New Regex("\[(numeric|decimal|n?varchar|n?char|int|bigint|smallint|tinyint|bit|datetime|smalldatetime|date|n?text|image|float|real|money|varbinary)\]", Opts)
    Private ReadOnly MaxSize As New Regex("\(\s*max\s*\)", Opts)
    Private ReadOnly Storage As New Regex("\b(NON)?CLUSTERED\b|\b(TEXTIMAGE_)?ON\s*\[PRIMARY\]", Opts)
    Private ReadOnly ProductVersion As New Regex("SERVERPROPERTY\s*\(\s*'ProductVersion'\s*\)", Opts)
    Private ReadOnly GetDate As New Regex("\bgetdate\s*\(\s*\)", Opts)
    Private ReadOnly IsNull As New Regex("\bisnull\s*\(", Opts)
    Private ReadOnly ConvertVarchar As New Regex("\bCONVERT\s*\(\s*n?varchar\s*(\(\s*\d+\s*\))?\s*,", Opts)
    Private ReadOnly Truncate As New Regex("^\s*TRUNCATE\s+TABLE\b", Opts)

    ''' <summary>Splits a batch at semicolons and before each statement that follows another without one.</summary>
    Public Function Split(ByVal batch As String) As List(Of String)
        Dim result As New List(Of String)
        Dim start As Integer = 0
        For Each i As Integer In TopLevel(batch)
            Dim c As Char = batch(i)
            Dim cut As Boolean = c = ";"c
            If Char.IsLetter(c) AndAlso (i = 0 OrElse Not (Char.IsLetterOrDigit(batch(i - 1)) OrElse batch(i - 1) = "_"c)) Then
                cut = StatementStart.IsMatch(batch, i) AndAlso batch.Substring(start, i - start).Trim() <> ""
            End If
            If cut Then
                If batch.Substring(start, i - start).Trim() <> "" Then result.Add(batch.Substring(start, i - start).Trim())
                start = If(c = ";"c, i + 1, i)
            End If
        Next
        If batch.Substring(start).Trim() <> "" Then result.Add(batch.Substring(start).Trim())
        Return result
    End Function

    ''' <summary>Splits a list such as the columns of ALTER TABLE ... ADD at its top-level commas.</summary>
    Public Function SplitList(ByVal text As String) As List(Of String)
        Dim result As New List(Of String)
        Dim start As Integer = 0
        For Each i As Integer In TopLevel(text)
            If text(i) = ","c Then
                result.Add(text.Substring(start, i - start).Trim())
                start = i + 1
            End If
        Next
        result.Add(text.Substring(start).Trim())
        Return result
    End Function

    ''' <summary>The positions of the characters outside quotes, brackets and parentheses.</summary>
    Private Iterator Function TopLevel(ByVal text As String) As IEnumerable(Of Integer)
        Dim depth As Integer = 0
        Dim i As Integer = 0
        While i < text.Length
            Select Case text(i)
                Case "'"c : i = EndOf(text, i, "'"c)
                Case "["c : i = EndOf(text, i, "]"c)
                Case "("c : depth += 1
                Case ")"c : depth -= 1
                Case Else
                    If depth = 0 Then Yield i
            End Select
            i += 1
        End While
    End Function

    Private Function EndOf(ByVal text As String, ByVal start As Integer, ByVal close As Char) As Integer
        Dim i As Integer = text.IndexOf(close, start + 1)
        Return If(i < 0, text.Length, i)
    End Function

    ''' <summary>
    ''' Rewrites one statement: database.dbo.table becomes the schema that schemaOf names, type
    ''' names lose their brackets, storage clauses go, and the built-ins become SQLite's.
    ''' </summary>
    Public Function Translate(ByVal sql As String, ByVal schemaOf As Func(Of String, String)) As String
        sql = ThreePart.Replace(sql, Function(m) schemaOf(m.Groups(1).Value.Trim("["c, "]"c)) & ".")
        sql = Dbo.Replace(sql, "")
        sql = TypeName.Replace(sql, "$1")
        sql = MaxSize.Replace(sql, "")
        sql = Storage.Replace(sql, "")
        sql = ProductVersion.Replace(sql, "'" & Program.Version.Replace("'", "''") & "'")
        ' getdate() becomes local time as text, not a datetime value as in SQL Server.
        sql = GetDate.Replace(sql, "strftime('%Y-%m-%d %H:%M:%f','now','localtime')")
        ' SQLite's ifnull returns whichever value it picks, unchanged, whereas SQL Server's ISNULL
        ' converts the result to the type of its first argument.
        sql = IsNull.Replace(sql, "ifnull(")
        sql = ConvertVarchar.Replace(sql, "convert_varchar(")
        sql = Truncate.Replace(sql, "DELETE FROM")
        Return JoinStrings(sql)
    End Function

    ''' <summary>A + beside a string literal joins strings: SQLite's ||.</summary>
    Private Function JoinStrings(ByVal sql As String) As String
        Dim sb As New StringBuilder
        Dim inString As Boolean = False
        For i As Integer = 0 To sql.Length - 1
            If sql(i) = "'"c Then inString = Not inString
            ' Only a + next to a string literal becomes ||. A + between two string columns stays
            ' SQLite's numeric addition, where SQL Server joins the strings.
            If sql(i) = "+"c AndAlso Not inString AndAlso (sql.Substring(0, i).TrimEnd().EndsWith("'") OrElse sql.Substring(i + 1).TrimStart().StartsWith("'")) Then
                sb.Append("||")
            Else
                sb.Append(sql(i))
            End If
        Next
        Return sb.ToString()
    End Function
End Module
