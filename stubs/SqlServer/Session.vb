' Part of the SQL Server stand-in: one client connection. It speaks TDS 7.4 as SqlClient does
' (PRELOGIN with no encryption, LOGIN7, SQL batches and sp_executesql calls) and runs the
' statements on the SQLite file of the database it logged in to.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Class Session
    Private Const Opts As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
    Private Shared ReadOnly SetOption As New Regex("^SET\s+(\w+)\s+(ON|OFF)$", Opts)
    Private Shared ReadOnly AlterIndex As New Regex("^ALTER\s+INDEX\s+(\S+)\s+ON\s+(\S+)\s+REBUILD$", Opts)
    Private Shared ReadOnly AddDefault As New Regex("^ALTER\s+TABLE\s+(\S+)\s+ADD\s+CONSTRAINT\s+(\S+)\s+DEFAULT\s*(.+?)\s+FOR\s+(\S+)$", Opts)
    Private Shared ReadOnly AddColumns As New Regex("^ALTER\s+TABLE\s+(\S+)\s+ADD\s+(.+)$", Opts)
    Private Shared ReadOnly Identity As New Regex("(\[\w+\]|\w+)(\s+\w+(\(\s*\d+\s*(,\s*\d+\s*)?\))?)\s+IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)\s*NOT\s+NULL", Opts)
    Private Shared ReadOnly CreateTable As New Regex("^CREATE\s+TABLE\s+(\S+?)\s*\(", Opts)
    Private Shared ReadOnly Collation() As Byte = {&H9, &H4, &HD0, &H0, &H34}

    Private ReadOnly client As TcpClient
    Private stream As Stream
    Private db As SqliteConnection
    Private dbName As String
    Private fmtOnly As Boolean
    Private browse As Boolean
    Private packetId As Byte

    Public Sub New(ByVal client As TcpClient)
        Me.client = client
    End Sub

    Public Shared Function DatabaseFile(ByVal name As String) As String
        Return Path.Combine(Program.DataFolder, name & ".db")
    End Function

    Public Sub OpenDatabase(ByVal name As String, ByVal create As Boolean)
        dbName = name
        ' An empty database name opens a private in-memory SQLite database, where SQL Server would
        ' use the login's default database.
        db = New SqliteConnection("Data Source=" & If(name = "", ":memory:", DatabaseFile(name)) & ";Mode=" & If(create, "ReadWriteCreate", "ReadWrite") & ";Pooling=False;Default Timeout=30")
        db.Open()
        db.CreateFunction("convert_varchar", Function(value As Object) If(value Is Nothing OrElse TypeOf value Is DBNull, Nothing, Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)))
        Execute("PRAGMA busy_timeout = 30000")
    End Sub

    Public Sub CloseDatabase()
        db.Close()
    End Sub

    ''' <summary>Runs a T-SQL script whose batches are parted by GO lines.</summary>
    Public Sub RunScript(ByVal script As String)
        For Each batch As String In Regex.Split(script, "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
            For Each statement As String In TSql.Split(batch)
                Run(statement, Nothing)
            Next
        Next
    End Sub

    Public Sub Serve()
        Try
            stream = client.GetStream()
            Dim type As Byte
            Dim message() As Byte = Read(type)
            While message IsNot Nothing
                ' Any other packet type, an attention among them, is read and dropped with no
                ' answer, where SQL Server acknowledges an attention.
                Select Case type
                    Case &H12 : PreLogin()
                    Case &H10 : If Not Login(message) Then Exit While
                    Case &H1 : Batch(message)
                    Case &H3 : Rpc(message)
                End Select
                message = Read(type)
            End While
        Catch ex As IOException
        Finally
            client.Close()
            If db IsNot Nothing Then db.Close()
        End Try
    End Sub

    '---------------------------------------------------------------- packets
    Private Function Read(ByRef type As Byte) As Byte()
        Dim message As New MemoryStream
        Do
            Dim header() As Byte = ReadExact(8)
            If header Is Nothing Then Return Nothing
            type = header(0)
            message.Write(ReadExact(header(2) * 256 + header(3) - 8))
            If (header(1) And 1) = 1 Then Return message.ToArray()
        Loop
    End Function

    Private Function ReadExact(ByVal count As Integer) As Byte()
        Dim data(count - 1) As Byte
        Dim done As Integer = 0
        While done < count
            Dim n As Integer = stream.Read(data, done, count - done)
            If n = 0 Then Return Nothing
            done += n
        End While
        Return data
    End Function

    Private Sub Send(ByVal payload() As Byte)
        Dim offset As Integer = 0
        Do
            Dim size As Integer = Math.Min(4088, payload.Length - offset)
            Dim last As Boolean = offset + size = payload.Length
            packetId = CByte((packetId + 1) Mod 256)
            stream.Write({&H4, If(last, CByte(1), CByte(0)), CByte((size + 8) \ 256), CByte((size + 8) Mod 256), 0, 0, packetId, 0}, 0, 8)
            stream.Write(payload, offset, size)
            offset += size
            If last Then Exit Do
        Loop
        stream.Flush()
    End Sub

    '---------------------------------------------------------------- login
    Private Sub PreLogin()
        Dim v() As String = Program.Version.Split("."c)
        Dim out As New MemoryStream
        For Each opt As Byte() In {New Byte() {0, 0, 21, 0, 6}, New Byte() {1, 0, 27, 0, 1}, New Byte() {2, 0, 28, 0, 1}, New Byte() {4, 0, 29, 0, 1}}
            out.Write(opt)
        Next
        out.WriteByte(&HFF)
        out.Write({CByte(Val(v(0))), CByte(Val(v(1)) Mod 256), 0, 0, 0, 0, 2, 0, 0})
        Send(out.ToArray())
    End Sub

    Private Function Login(ByVal m() As Byte) As Boolean
        Dim user As String = LoginText(m, 40, False)
        Dim password As String = LoginText(m, 44, True)
        Dim database As String = LoginText(m, 68, False)
        Dim t As New Tokens
        ' Only the one user and password given at start are accepted, whereas SQL Server checks
        ' its own logins.
        If user <> Program.LoginUser OrElse password <> Program.LoginPassword Then
            t.ErrorToken(18456, 14, "Login failed for user '" & user & "'.")
        ElseIf database <> "" AndAlso Not File.Exists(DatabaseFile(database)) Then
            t.ErrorToken(4060, 11, "Cannot open database """ & database & """ requested by the login. The login failed.")
            t.ErrorToken(18456, 14, "Login failed for user '" & user & "'.")
        Else
            OpenDatabase(database, False)
            t.EnvChange(1, t.BVarChar(database), t.BVarChar("master"))
            t.EnvChange(7, New Byte() {5}.Concat(Collation).ToArray(), {0})
            t.EnvChange(4, t.BVarChar("4096"), t.BVarChar("4096"))
            Dim v() As String = Program.Version.Split("."c)
            Dim ack As New Tokens
            ack.Bytes(1, &H74, 0, 0, &H4)
            ack.Bytes(t.BVarChar("Microsoft SQL Server"))
            ack.Bytes(CByte(Val(v(0))), CByte(Val(v(1)) Mod 256), 0, 0)
            t.Bytes(&HAD) : t.U16(ack.Length) : t.Bytes(ack.ToArray())
            t.Done(&HFD, 0, 0, 0)
            Send(t.ToArray())
            Return True
        End If
        t.Done(&HFD, 2, 0, 0)
        Send(t.ToArray())
        Return False
    End Function

    ''' <summary>A LOGIN7 text by its offset and length pair; the password's bytes are XORed with A5 and their nibbles swapped.</summary>
    Private Function LoginText(ByVal m() As Byte, ByVal at As Integer, ByVal password As Boolean) As String
        Dim offset As Integer = m(at) + m(at + 1) * 256
        Dim data(2 * (m(at + 2) + m(at + 3) * 256) - 1) As Byte
        Array.Copy(m, offset, data, 0, data.Length)
        If password Then
            For i As Integer = 0 To data.Length - 1
                Dim b As Integer = data(i) Xor &HA5
                data(i) = CByte(((b And &HF) << 4) Or (b >> 4))
            Next
        End If
        Return Encoding.Unicode.GetString(data)
    End Function

    '---------------------------------------------------------------- requests
    Private Sub Batch(ByVal m() As Byte)
        Dim skip As Integer = BitConverter.ToInt32(m, 0)
        Dim t As New Tokens
        Dim statements As List(Of String) = TSql.Split(Encoding.Unicode.GetString(m, skip, m.Length - skip))
        For i As Integer = 0 To statements.Count - 1
            ' The batch stops at the first failing statement, where SQL Server goes on after most
            ' statement errors.
            If Not Respond(t, statements(i), Nothing, &HFD, i < statements.Count - 1) Then Exit For
        Next
        If statements.Count = 0 Then t.Done(&HFD, 0, 0, 0)
        Send(t.ToArray())
    End Sub

    ''' <summary>sp_executesql: the statement, the declarations, then the values by name.</summary>
    Private Sub Rpc(ByVal m() As Byte)
        ' Parameter 0 is run as the statement whatever procedure is named, so calling any other
        ' stored procedure runs its first argument. The return status is always 0, and output
        ' parameters are not sent back.
        Dim r As New RpcReader(m, BitConverter.ToInt32(m, 0))
        r.ProcedureName()
        Dim values As New Dictionary(Of String, Object)
        Dim statement As String = ""
        Dim index As Integer = 0
        While r.More
            Dim name As String = Nothing
            Dim value As Object = r.Parameter(name)
            If index = 0 Then statement = CStr(value)
            If index > 1 Then values(name) = value
            index += 1
        End While
        Dim t As New Tokens
        Dim ok As Boolean = Respond(t, statement, values, &HFF, True)
        t.Bytes(&H79) : t.I32(0)
        t.Done(&HFE, If(ok, 0, 2), &HE0, 0)
        Send(t.ToArray())
    End Sub

    ''' <summary>Runs one statement and writes its tokens; False after an error.</summary>
    Private Function Respond(ByVal t As Tokens, ByVal statement As String, ByVal values As Dictionary(Of String, Object), ByVal done As Byte, ByVal more As Boolean) As Boolean
        Dim status As Integer = If(more, 1, 0)
        Try
            Dim result As Result = Run(statement, values)
            If result Is Nothing Then
                t.Done(done, status, &HC1, 0)
            ElseIf result.Columns IsNot Nothing Then
                t.ColMetadata(result)
                If browse Then t.BrowseInfo(result, dbName)
                If Not fmtOnly Then
                    For Each row As Object() In result.Rows
                        t.Row(result, row)
                    Next
                End If
                t.Done(done, status Or &H10, &HC1, If(fmtOnly, 0, result.Rows.Count))
            Else
                t.Done(done, status Or &H10, &HC5, result.Count)
            End If
            Return True
        Catch ex As Exception
            ' Every failure is reported as error 50000, severity 16, with SQLite's message rather
            ' than SQL Server's own number and text.
            t.ErrorToken(50000, 16, ex.Message)
            t.Done(done, 2, &HC1, 0)
            Return False
        End Try
    End Function

    '---------------------------------------------------------------- statements
    Public Function Run(ByVal statement As String, ByVal values As Dictionary(Of String, Object)) As Result
        Dim sql As String = TSql.Translate(statement.Trim(), AddressOf SchemaOf)
        Dim m As Match = SetOption.Match(sql)
        If m.Success Then
            ' Any other SET option that matches the pattern is accepted and ignored, unlike SQL
            ' Server, which applies it.
            If m.Groups(1).Value.ToUpper() = "FMTONLY" Then fmtOnly = m.Groups(2).Value.ToUpper() = "ON"
            If m.Groups(1).Value.ToUpper() = "NO_BROWSETABLE" Then browse = m.Groups(2).Value.ToUpper() = "ON"
            Return Nothing
        End If
        m = AlterIndex.Match(sql)
        If m.Success Then
            Dim table As String = Unquote(m.Groups(2).Value)
            Dim name As String = Unquote(m.Groups(1).Value)
            Dim definition As Object = Scalar("SELECT sql FROM sqlite_master WHERE type = 'table' AND name = $a COLLATE NOCASE", table)
            If definition Is Nothing Then Throw New Exception("Cannot find the object """ & table & """.")
            If Scalar("SELECT name FROM sqlite_master WHERE type = 'index' AND tbl_name = $a COLLATE NOCASE AND name = $b COLLATE NOCASE", table, name) Is Nothing AndAlso
               CStr(definition).IndexOf("[" & name & "]", StringComparison.OrdinalIgnoreCase) < 0 Then
                Throw New Exception("Cannot find index '" & name & "'.")
            End If
            Return Execute("REINDEX " & m.Groups(2).Value)
        End If
        m = AddDefault.Match(sql)
        If m.Success Then
            Dim table As String = m.Groups(1).Value
            Dim column As String = m.Groups(4).Value
            If Scalar("SELECT name FROM pragma_table_info($a) WHERE name = $b COLLATE NOCASE", Unquote(table), Unquote(column)) Is Nothing Then
                Throw New Exception("Invalid column name '" & Unquote(column) & "'.")
            End If
            ' The default is applied by a trigger after insert, so, unlike SQL Server, it also
            ' replaces a NULL that the insert gives explicitly.
            Return Execute("CREATE TRIGGER " & m.Groups(2).Value & " AFTER INSERT ON " & table & " WHEN NEW." & column & " IS NULL BEGIN UPDATE " & table & " SET " & column & " = " & m.Groups(3).Value & " WHERE rowid = NEW.rowid; END")
        End If
        m = AddColumns.Match(sql)
        If m.Success Then
            Execute("SAVEPOINT add_columns")
            Try
                For Each column As String In TSql.SplitList(m.Groups(2).Value)
                    Execute("ALTER TABLE " & m.Groups(1).Value & " ADD COLUMN " & column)
                Next
            Catch
                Execute("ROLLBACK TO add_columns")
                Throw
            Finally
                Execute("RELEASE add_columns")
            End Try
            Return Nothing
        End If
        m = CreateTable.Match(sql)
        If m.Success AndAlso Identity.IsMatch(sql) Then
            ' An IDENTITY column is numbered by a trigger with the next value after the highest.
            Dim table As String = m.Groups(1).Value
            ' Seed and increment are ignored: each new row gets the highest value plus one. As a
            ' result, a deleted highest value is reused and explicit values are accepted, both
            ' unlike SQL Server.
            Dim column As String = Identity.Match(sql).Groups(1).Value
            Execute(Identity.Replace(sql, "$1$2"))
            Return Execute("CREATE TRIGGER [identity_" & Unquote(table) & "] AFTER INSERT ON " & table & " WHEN NEW." & column & " IS NULL BEGIN UPDATE " & table & " SET " & column & " = (SELECT ifnull(max(" & column & "), 0) + 1 FROM " & table & ") WHERE rowid = NEW.rowid; END")
        End If
        Return Execute(sql, values)
    End Function

    ''' <summary>The current database is main; another is attached under its own name.</summary>
    Private Function SchemaOf(ByVal database As String) As String
        If database.Equals(dbName, StringComparison.OrdinalIgnoreCase) Then Return "main"
        If Scalar("SELECT name FROM pragma_database_list WHERE name = $a COLLATE NOCASE", database) Is Nothing Then
            If Not File.Exists(DatabaseFile(database)) Then Throw New Exception("Database '" & database & "' does not exist.")
            Execute("ATTACH DATABASE $a AS [" & database & "]", New Dictionary(Of String, Object) From {{"$a", DatabaseFile(database)}})
        End If
        Return "[" & database & "]"
    End Function

    Private Shared Function Unquote(ByVal name As String) As String
        Return name.Trim("["c, "]"c)
    End Function

    Private Function Scalar(ByVal sql As String, ByVal ParamArray args() As String) As Object
        Using cmd As SqliteCommand = db.CreateCommand()
            cmd.CommandText = sql
            For i As Integer = 0 To args.Length - 1
                cmd.Parameters.AddWithValue("$" & ChrW(AscW("a"c) + i), args(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Function Execute(ByVal sql As String, Optional ByVal values As Dictionary(Of String, Object) = Nothing) As Result
        Using cmd As SqliteCommand = db.CreateCommand()
            cmd.CommandText = sql
            If values IsNot Nothing Then
                For Each p As KeyValuePair(Of String, Object) In values
                    Dim value As Object = p.Value
                    ' Decimal values go to SQLite as integers when whole and as doubles otherwise,
                    ' so fractions lose the exact decimal precision that SQL Server keeps.
                    If TypeOf value Is Decimal Then value = If(Decimal.Truncate(CDec(value)) = CDec(value), CObj(CLng(value)), CObj(CDbl(value)))
                    cmd.Parameters.AddWithValue(p.Key, If(value, DBNull.Value))
                Next
            End If
            Using reader As SqliteDataReader = cmd.ExecuteReader()
                Dim result As New Result
                If reader.FieldCount = 0 Then
                    result.Count = reader.RecordsAffected
                    Return If(Regex.IsMatch(sql, "^\s*(INSERT|UPDATE|DELETE)\b", Opts), result, Nothing)
                End If
                result.Read(reader, If(Me.browse, db, Nothing))
                Return result
            End Using
        End Using
    End Function
End Class
