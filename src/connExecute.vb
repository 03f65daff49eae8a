Imports System.Data.SqlClient

Namespace Global.LormeNo
    ''' <summary>
    ''' One connection to the attendance database (sqlcon) and the command that runs on it.
    ''' </summary>
    Public Class connExecute
        Public sqlStr As String = ""
        Private cn As SqlConnection
        Private cmd As SqlCommand

        ''' <summary>database 0 is the attendance database, the only one that the forms use.</summary>
        Public Sub New(ByVal database As Integer)
            cn = New SqlConnection(sqlcon)
            cmd = cn.CreateCommand()
        End Sub

        Public Sub Open()
            If cn.State = ConnectionState.Closed Then cn.Open()
        End Sub

        Public Sub Close()
            cn.Close()
        End Sub

        ''' <summary>Opens the connection when it is closed and takes the command text from sqlStr.</summary>
        Public Sub cmdConnection()
            Open()
            cmdTxt()
        End Sub

        Public Sub cmdTxt()
            cmd.CommandType = CommandType.Text
            cmd.CommandText = sqlStr
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Open()
            Return cmd.ExecuteNonQuery()
        End Function

        ''' <summary>The first column of the first row as text; "" for no row or NULL. An empty sql keeps the command's text.</summary>
        Public Function ExecuteScalar(ByVal sql As String, ByVal parameters() As SqlParameter) As String
            Return Prepare(sql, parameters).ExecuteScalar() & ""
        End Function

        Public Function ExecuteReader(ByVal sql As String, ByVal parameters() As SqlParameter, ByVal behavior As CommandBehavior) As IDataReader
            Return Prepare(sql, parameters).ExecuteReader(behavior)
        End Function

        Public Sub SqlParameterClear()
            cmd.Parameters.Clear()
        End Sub

        Private Function Prepare(ByVal sql As String, ByVal parameters() As SqlParameter) As SqlCommand
            Open()
            If sql <> "" Then cmd.CommandText = sql
            If parameters IsNot Nothing Then cmd.Parameters.AddRange(parameters)
            Return cmd
        End Function
    End Class
End Namespace
