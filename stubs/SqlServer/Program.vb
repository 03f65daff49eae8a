' Stand-in for Microsoft SQL Server, which can't be had on this machine: a small TDS server
' that accepts the program's System.Data.SqlClient connections on 127.0.0.1 and hands their
' SQL to SQLite, one SQLite file a database in the data folder.
'   --port N            port to listen on (1433)
'   --data DIR          data folder (data)
'   --user NAME         the one login accepted (sa)
'   --password TEXT     its password (empty)
'   --version TEXT      what SERVERPROPERTY('ProductVersion') answers (10.50.1600.1)
'   --create DB[=FILE]  creates database DB at start when it is missing, running the T-SQL of FILE
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program
    Public Port As Integer = 1433
    Public DataFolder As String = "data"
    Public LoginUser As String = "sa"
    Public LoginPassword As String = ""
    Public Version As String = "10.50.1600.1"

    Function Main(ByVal args() As String) As Integer
        Dim creates As New List(Of String)
        For i As Integer = 0 To args.Length - 2 Step 2
            Select Case args(i)
                Case "--port" : Port = CInt(args(i + 1))
                Case "--data" : DataFolder = args(i + 1)
                Case "--user" : LoginUser = args(i + 1)
                Case "--password" : LoginPassword = args(i + 1)
                Case "--version" : Version = args(i + 1)
                Case "--create" : creates.Add(args(i + 1))
            End Select
        Next
        Directory.CreateDirectory(DataFolder)
        For Each create As String In creates
            Dim parts() As String = create.Split("="c, 2)
            If File.Exists(Session.DatabaseFile(parts(0))) Then Continue For
            Dim s As New Session(Nothing)
            s.OpenDatabase(parts(0), True)
            If parts.Length > 1 Then s.RunScript(File.ReadAllText(parts(1)))
            s.CloseDatabase()
        Next
        Dim listener As New TcpListener(IPAddress.Loopback, Port)
        listener.Start()
        Console.WriteLine("listening on 127.0.0.1:" & Port)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim t As New Thread(AddressOf New Session(client).Serve)
            t.IsBackground = True
            t.Start()
        Loop
    End Function
End Module
