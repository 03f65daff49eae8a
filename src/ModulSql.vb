''' <summary>
''' The SQL texts that the forms build. They stand in the root namespace because frmCompany
''' imports LormeNo.connExecute, whose own sqlStr would otherwise make the name ambiguous.
''' </summary>
Module ModulSql
    Public sqlStr As String = ""
    Public cmdsqlStr As String = ""
End Module
