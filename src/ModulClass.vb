Namespace Global.LormeNo
    ''' <summary>
    ''' The settings that Form1 reads from the registry and that every form shares.
    ''' </summary>
    Public Module ModulClass
        Public sqlcon As String = ""
        Public sqlconHR As String = ""
        Public TSVName As String = ""
        Public TDBName As String = ""
        Public TUID As String = ""
        Public TPW As String = ""
        Public TIP As String = ""
        Public pathPhoto As String = ""
        ''' <summary>1 is SQL Server, the only kind of database that the program writes.</summary>
        Public adoConn As Byte = 1
        ''' <summary>Follows ckDB: True when the HR database is linked.</summary>
        Public Ck_TigerDB As Boolean = False
    End Module
End Namespace
