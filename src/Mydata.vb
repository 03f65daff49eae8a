Imports System.Collections.Generic
Imports System.Data.SqlClient

Namespace Global.LormeNo
    ''' <summary>
    ''' Fills DataSet tables and writes their edited rows back. Type 1 is SQL Server; an empty
    ''' connection string means sqlcon.
    ''' </summary>
    Public Class Mydata
        Private connection As String
        Private adapters As New Dictionary(Of String, SqlDataAdapter)

        Public Sub New(ByVal type As Byte, ByVal connection As String)
            Me.connection = connection
        End Sub

        ''' <summary>Fills ds.Tables(tableName) from sql; withKey also reads the table's primary key.</summary>
        Public Function GetDataset(ByVal ds As DataSet, ByVal sql As String, ByVal tableName As String, ByVal withKey As Boolean) As Integer
            Dim adapter As New SqlDataAdapter(sql, If(connection = "", sqlcon, connection))
            If withKey Then adapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            adapters(tableName) = adapter
            Return adapter.Fill(ds, tableName)
        End Function

        ''' <summary>Writes the edited rows of ds.Tables(tableName) through the adapter that filled it.</summary>
        Public Function Update(ByVal ds As DataSet, ByVal tableName As String) As Integer
            Dim adapter As SqlDataAdapter = adapters(tableName)
            Dim builder As New SqlCommandBuilder(adapter)
            Return adapter.Update(ds, tableName)
        End Function
    End Class
End Namespace
