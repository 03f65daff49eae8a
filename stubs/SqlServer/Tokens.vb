' Part of the SQL Server stand-in: the TDS tokens of a response, the results they carry and
' the parameters of an RPC request.
Imports System.Data
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports Microsoft.Data.Sqlite

''' <summary>A statement's columns and rows, each column with its SQL Server kind.</summary>
Class Result
    Public Columns() As String
    Public Kinds() As String
    Public Scales() As Byte
    Public BaseSchema() As String
    Public BaseTable() As String
    Public BaseColumn() As String
    Public IsKey() As Boolean
    Public Rows As New List(Of Object())
    Public Count As Integer

    ''' <summary>Reads the rows; with browse, the connection, also each column's base table, base name and key.</summary>
    Public Sub Read(ByVal reader As SqliteDataReader, ByVal browse As SqliteConnection)
        Dim n As Integer = reader.FieldCount
        ReDim Columns(n - 1), Kinds(n - 1), Scales(n - 1), BaseSchema(n - 1), BaseTable(n - 1), BaseColumn(n - 1), IsKey(n - 1)
        Dim declared(n - 1) As String
        For i As Integer = 0 To n - 1
            Columns(i) = reader.GetName(i)
            declared(i) = reader.GetDataTypeName(i).ToLowerInvariant()
        Next
        If browse IsNot Nothing Then
            For Each column As DataRow In reader.GetSchemaTable().Rows
                Dim i As Integer = CInt(column("ColumnOrdinal"))
                BaseSchema(i) = column("BaseCatalogName") & ""
                BaseTable(i) = column("BaseTableName") & ""
                BaseColumn(i) = column("BaseColumnName") & ""
                If BaseTable(i) <> "" Then
                    Using cmd As SqliteCommand = browse.CreateCommand()
                        cmd.CommandText = "SELECT pk FROM pragma_table_info($t, $s) WHERE name = $c COLLATE NOCASE"
                        cmd.Parameters.AddWithValue("$t", BaseTable(i))
                        cmd.Parameters.AddWithValue("$s", BaseSchema(i))
                        cmd.Parameters.AddWithValue("$c", BaseColumn(i))
                        IsKey(i) = CLng(cmd.ExecuteScalar()) > 0
                    End Using
                End If
            Next
        End If
        While reader.Read()
            Dim row(n - 1) As Object
            reader.GetValues(row)
            Rows.Add(row)
        End While
        For i As Integer = 0 To n - 1
            Kinds(i) = KindOf(declared(i), i)
        Next
    End Sub

    ''' <summary>The kind of a declared type; an expression's kind by its values.</summary>
    Private Function KindOf(ByVal declared As String, ByVal i As Integer) As String
        Dim sample As Object = Rows.Select(Function(r) r(i)).FirstOrDefault(Function(v) Not TypeOf v Is DBNull)
        Select Case declared
            Case "int", "integer"
                If sample Is Nothing AndAlso declared = "integer" Then Return "nvarchar"
                Return If(Rows.All(Function(r) TypeOf r(i) IsNot Long OrElse Math.Abs(CLng(r(i))) <= Integer.MaxValue), "int", "bigint")
            Case "bigint", "smallint", "tinyint", "bit", "datetime"
                Return declared
            Case "smalldatetime", "date"
                Return "datetime"
            Case "numeric", "decimal", "money"
                For Each r As Object() In Rows
                    If Not TypeOf r(i) Is DBNull Then Scales(i) = Math.Max(Scales(i), CByte((Decimal.GetBits(ToDecimal(r(i)))(3) >> 16) And &HFF))
                Next
                Return "numeric"
            Case "float", "real", "double"
                Return If(sample Is Nothing AndAlso declared = "real", "nvarchar", "float")
            Case "image", "varbinary", "binary", "blob"
                Return If(TypeOf sample Is Byte(), "binary", "nvarchar")
        End Select
        Return "nvarchar"
    End Function

    Public Shared Function ToDecimal(ByVal value As Object) As Decimal
        Return Convert.ToDecimal(value, CultureInfo.InvariantCulture)
    End Function
End Class

''' <summary>Builds a response's token stream.</summary>
Class Tokens
    Private ReadOnly s As New MemoryStream

    Public Sub Bytes(ByVal ParamArray b() As Byte)
        s.Write(b, 0, b.Length)
    End Sub

    Public Sub U16(ByVal v As Integer)
        Bytes(CByte(v And &HFF), CByte((v >> 8) And &HFF))
    End Sub

    Public Sub I32(ByVal v As Integer)
        Bytes(BitConverter.GetBytes(v))
    End Sub

    Public Function BVarChar(ByVal text As String) As Byte()
        Return New Byte() {CByte(text.Length)}.Concat(Encoding.Unicode.GetBytes(text)).ToArray()
    End Function

    Public Sub UsVarChar(ByVal text As String)
        U16(text.Length)
        Bytes(Encoding.Unicode.GetBytes(text))
    End Sub

    Public ReadOnly Property Length As Integer
        Get
            Return CInt(s.Length)
        End Get
    End Property

    Public Function ToArray() As Byte()
        Return s.ToArray()
    End Function

    Public Sub ErrorToken(ByVal number As Integer, ByVal severity As Byte, ByVal message As String)
        Dim body As New Tokens
        body.I32(number)
        body.Bytes(1, severity)
        body.UsVarChar(message)
        body.Bytes(BVarChar("SqlServer"))
        body.Bytes(0)
        body.I32(1)
        Bytes(&HAA) : U16(body.Length) : Bytes(body.ToArray())
    End Sub

    Public Sub EnvChange(ByVal type As Byte, ByVal newValue() As Byte, ByVal oldValue() As Byte)
        Bytes(&HE3) : U16(1 + newValue.Length + oldValue.Length) : Bytes(type) : Bytes(newValue) : Bytes(oldValue)
    End Sub

    ''' <summary>DONE, DONEPROC or DONEINPROC: status 1 more, 2 error, &amp;H10 count.</summary>
    Public Sub Done(ByVal token As Byte, ByVal status As Integer, ByVal command As Integer, ByVal count As Long)
        Bytes(token) : U16(status) : U16(command) : Bytes(BitConverter.GetBytes(count))
    End Sub

    Public Sub ColMetadata(ByVal r As Result)
        Bytes(&H81) : U16(r.Columns.Length)
        For i As Integer = 0 To r.Columns.Length - 1
            I32(0) : U16(&H9)
            Select Case r.Kinds(i)
                Case "int" : Bytes(&H26, 4)
                Case "bigint" : Bytes(&H26, 8)
                Case "smallint" : Bytes(&H26, 2)
                Case "tinyint" : Bytes(&H26, 1)
                Case "bit" : Bytes(&H68, 1)
                Case "numeric" : Bytes(&H6C, 17, 38, r.Scales(i))
                Case "datetime" : Bytes(&H6F, 8)
                Case "float" : Bytes(&H6D, 8)
                Case "binary" : Bytes(&HA5) : U16(8000)
                Case Else : Bytes(&HE7) : U16(8000) : Bytes(&H9, &H4, &HD0, &H0, &H34)
            End Select
            Bytes(BVarChar(r.Columns(i)))
        Next
    End Sub

    ''' <summary>TABNAME and COLINFO: each column's base table (database, dbo, table), base name and key.</summary>
    Public Sub BrowseInfo(ByVal r As Result, ByVal database As String)
        Dim tables As New List(Of String)
        Dim names As New Tokens
        Dim info As New Tokens
        For i As Integer = 0 To r.Columns.Length - 1
            Dim table As Integer = 0
            If r.BaseTable(i) <> "" Then
                Dim catalog As String = If(r.BaseSchema(i) = "main" OrElse r.BaseSchema(i) = "", database, r.BaseSchema(i))
                Dim key As String = catalog & "." & r.BaseTable(i)
                If Not tables.Contains(key) Then
                    tables.Add(key)
                    names.Bytes(3) : names.UsVarChar(catalog) : names.UsVarChar("dbo") : names.UsVarChar(r.BaseTable(i))
                End If
                table = tables.IndexOf(key) + 1
            End If
            Dim different As Boolean = table > 0 AndAlso r.BaseColumn(i) <> r.Columns(i)
            info.Bytes(CByte(i + 1), CByte(table), CByte(If(table = 0, 4, 0) Or If(r.IsKey(i), 8, 0) Or If(different, &H20, 0)))
            If different Then info.Bytes(BVarChar(r.BaseColumn(i)))
        Next
        Bytes(&HA4) : U16(names.Length) : Bytes(names.ToArray())
        Bytes(&HA5) : U16(info.Length) : Bytes(info.ToArray())
    End Sub

    Public Sub Row(ByVal r As Result, ByVal values() As Object)
        Bytes(&HD1)
        For i As Integer = 0 To values.Length - 1
            Dim v As Object = values(i)
            Dim kind As String = r.Kinds(i)
            If TypeOf v Is DBNull Then
                If kind = "nvarchar" OrElse kind = "binary" Then U16(&HFFFF) Else Bytes(0)
                Continue For
            End If
            Select Case kind
                Case "int" : Bytes(4) : I32(CInt(Convert.ToInt64(v, CultureInfo.InvariantCulture)))
                Case "bigint" : Bytes(8) : Bytes(BitConverter.GetBytes(Convert.ToInt64(v, CultureInfo.InvariantCulture)))
                Case "smallint" : Bytes(2) : Bytes(BitConverter.GetBytes(Convert.ToInt16(v, CultureInfo.InvariantCulture)))
                Case "tinyint" : Bytes(1, Convert.ToByte(v, CultureInfo.InvariantCulture))
                Case "bit" : Bytes(1, If(Convert.ToDouble(v, CultureInfo.InvariantCulture) <> 0, CByte(1), CByte(0)))
                Case "float" : Bytes(8) : Bytes(BitConverter.GetBytes(Convert.ToDouble(v, CultureInfo.InvariantCulture)))
                Case "numeric"
                    Dim d As Decimal = Result.ToDecimal(v)
                    Dim bits() As Integer = Decimal.GetBits(Decimal.Truncate(Math.Abs(d) * CDec(Math.Pow(10, r.Scales(i)))))
                    Bytes(17, If(d < 0, CByte(0), CByte(1)))
                    I32(bits(0)) : I32(bits(1)) : I32(bits(2)) : I32(0)
                Case "datetime"
                    Dim t As DateTime = If(TypeOf v Is String, DateTime.Parse(CStr(v), CultureInfo.InvariantCulture), New DateTime(1900, 1, 1).AddDays(Convert.ToDouble(v)))
                    Dim days As Integer = (t.Date - New DateTime(1900, 1, 1)).Days
                    Bytes(8) : I32(days) : I32(CInt(t.TimeOfDay.TotalMilliseconds * 3 / 10))
                Case "binary"
                    U16(CType(v, Byte()).Length) : Bytes(CType(v, Byte()))
                Case Else
                    Dim text As String = Convert.ToString(v, CultureInfo.InvariantCulture)
                    If text.Length > 4000 Then text = text.Substring(0, 4000)
                    U16(text.Length * 2) : Bytes(Encoding.Unicode.GetBytes(text))
            End Select
        Next
    End Sub
End Class

''' <summary>Reads an RPC request: the procedure, then each parameter's name, type and value.</summary>
Class RpcReader
    Private ReadOnly m() As Byte
    Private pos As Integer

    Public Sub New(ByVal message() As Byte, ByVal start As Integer)
        m = message
        pos = start
    End Sub

    Public ReadOnly Property More As Boolean
        Get
            Return pos < m.Length
        End Get
    End Property

    Public Sub ProcedureName()
        Dim length As Integer = U16()
        pos += If(length = &HFFFF, 2, length * 2) + 2
    End Sub

    Private Function U16() As Integer
        pos += 2
        Return m(pos - 2) + m(pos - 1) * 256
    End Function

    Private Function Take(ByVal count As Integer) As Byte()
        Dim data(count - 1) As Byte
        Array.Copy(m, pos, data, 0, count)
        pos += count
        Return data
    End Function

    Public Function Parameter(ByRef name As String) As Object
        Dim nameLength As Integer = m(pos)
        pos += 1
        name = Encoding.Unicode.GetString(Take(nameLength * 2))
        pos += 1
        Dim type As Byte = m(pos)
        pos += 1
        Select Case type
            Case &H30, &H32, &H34, &H38, &H7F, &H3B, &H3E, &H3D
                Return Value(type, Take(FixedSize(type)), 0)
            Case &H26, &H68, &H6D, &H6F
                pos += 1
                Dim length As Integer = m(pos)
                pos += 1
                Return If(length = 0, Nothing, Value(type, Take(length), 0))
            Case &H6A, &H6C
                Dim scale As Byte = m(pos + 2)
                pos += 3
                Dim length As Integer = m(pos)
                pos += 1
                Return If(length = 0, Nothing, Value(type, Take(length), scale))
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD
                Dim max As Integer = U16()
                If type <> &HA5 AndAlso type <> &HAD Then pos += 5
                Dim data() As Byte
                If max = &HFFFF Then
                    data = Plp()
                Else
                    Dim length As Integer = U16()
                    data = If(length = &HFFFF, Nothing, Take(length))
                End If
                Return If(data Is Nothing, Nothing, Value(type, data, 0))
            Case &H63, &H23, &H22
                pos += 4 + If(type = &H22, 0, 5)
                Dim length As Integer = BitConverter.ToInt32(Take(4), 0)
                Return If(length = -1, Nothing, Value(type, Take(length), 0))
        End Select
        Throw New NotSupportedException("TDS type " & type)
    End Function

    Private Shared Function FixedSize(ByVal type As Byte) As Integer
        Select Case type
            Case &H30, &H32 : Return 1
            Case &H34 : Return 2
            Case &H38, &H3B : Return 4
        End Select
        Return 8
    End Function

    ''' <summary>A PLP value: its total length, then chunks until one of length 0.</summary>
    Private Function Plp() As Byte()
        If BitConverter.ToInt64(m, pos) = -1 Then pos += 8 : Return Nothing
        pos += 8
        Dim data As New MemoryStream
        Dim chunk As Integer = BitConverter.ToInt32(Take(4), 0)
        While chunk > 0
            data.Write(Take(chunk))
            chunk = BitConverter.ToInt32(Take(4), 0)
        End While
        Return data.ToArray()
    End Function

    Private Shared Function Value(ByVal type As Byte, ByVal data() As Byte, ByVal scale As Byte) As Object
        Select Case type
            Case &H68, &H32 : Return data(0) <> 0
            Case &H30, &H34, &H38, &H7F, &H26
                Dim wide(7) As Byte
                Array.Copy(data, wide, data.Length)
                If data.Length < 8 AndAlso data.Length > 1 AndAlso (data(data.Length - 1) And &H80) <> 0 Then
                    For i As Integer = data.Length To 7 : wide(i) = &HFF : Next
                End If
                Return BitConverter.ToInt64(wide, 0)
            Case &H3B, &H3E, &H6D
                Return If(data.Length = 4, CDbl(BitConverter.ToSingle(data, 0)), BitConverter.ToDouble(data, 0))
            Case &H3D, &H6F
                Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(data, 0)).AddMilliseconds(BitConverter.ToUInt32(data, 4) * 10.0 / 3)
            Case &H6A, &H6C
                Dim magnitude(15) As Byte
                Array.Copy(data, 1, magnitude, 0, data.Length - 1)
                Return New Decimal(BitConverter.ToInt32(magnitude, 0), BitConverter.ToInt32(magnitude, 4), BitConverter.ToInt32(magnitude, 8), data(0) = 0, scale)
            Case &HE7, &HEF, &H63
                Return Encoding.Unicode.GetString(data)
            Case &HA7, &HAF, &H23
                Return Encoding.Latin1.GetString(data)
        End Select
        Return data
    End Function
End Class
