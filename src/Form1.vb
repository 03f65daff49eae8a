' Reads, tests and saves two SQL Server connection settings, named ZK and HR, kept under
' LocalMachine in the registry, and builds or upgrades the ZK database schema. On load,
' LoadRegistyZK fills the ZK boxes and the shared connection names. The ZFM_ConfigServer row with
' id 1 then decides whether the HR tab is shown and LoadRegistyHR is run. Button1_Click writes the
' ZK registry values, runs a long chain of CREATE, ALTER and seed statements that may each fail
' quietly, and ends by writing the paths and check box back to ZFM_ConfigServer. Stored passwords
' carry a leading '#' that the load methods strip before decrypting, and ckFormLoad keeps the
' check-box handler idle until loading ends.
Imports Microsoft.Win32
Imports System.Data.SqlClient
Public Class Form1
    ''' <summary>
    ''' Holds the TypeDatabase value read by LoadRegistyZK. Button1_Click resets it to 1 and
    ''' Button5_Click passes it to Mydata.
    ''' </summary>
    Public adoConn As Byte = 1
    ''' <summary>
    ''' Is 1 while Form1_Load runs and 2 once the config read is done. ckDB_CheckedChanged returns
    ''' at once while it is 1, so setting ckDB.Checked during load doesn't insert the HR tab a
    ''' second time.
    ''' </summary>
    Dim ckFormLoad As Integer = 1
    ''' <summary>
    ''' Returns False when the registry read and a test open of the built connection both succeed.
    ''' Returns True when anything inside throws, after showing an error box, so no exception ever
    ''' leaves this method.
    ''' </summary>
    Public Function LoadRegistyZK() As Boolean
        LoadRegistyZK = False
        Try

            ' OpenSubKey returns Nothing when the subkey is absent, so the first GetValue then
            ' throws and the catch below reports the failure.
            Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Tiger\ZK")
            Dim _ServerName As String = key.GetValue("ServerName")
            ' Appending "" turns a missing DatabaseName into an empty string. The other values
            ' stay Nothing when absent, and a missing Password makes StartsWith throw into the
            ' catch.
            Dim _DatabaseName As String = key.GetValue("DatabaseName") & ""
            Dim _UserID As String = key.GetValue("UserID")
            Dim _Password As String = key.GetValue("Password")

            ' A leading '#' marks a password that Button1_Click wrote in encrypted form, and the
            ' mark is cut off before decrypting. A value without '#' is used as plain text.
            If _Password.StartsWith("#") And _Password.Length > 0 Then
                Dim crypt As MyCrypt = New MyCrypt()
                _Password = _Password.Substring(1)
                _Password = crypt.Decrypt(_Password, "YOUR_CRYPT_KEY")
            End If
            Try
                ' Val gives 0 for a missing or non-numeric value. A number outside 0 to 255, such
                ' as "300" or "-1", overflows the Byte conversion and falls back to 2.
                adoConn = CType(Val(key.GetValue("TypeDatabase")), Byte)
            Catch ex As Exception
                adoConn = 2
            End Try

            ' If reading IPAddress throws, an empty string is used and the rest of the load goes
            ' on.
            Dim _IPaddress As String
            Try
                _IPaddress = key.GetValue("IPAddress")
            Catch ex As Exception
                _IPaddress = ""
            End Try
            key.Close()
            ' The shared names are filled before the connection test, so after a failed test they
            ' still hold the registry values, and Form1_Load shows those in the boxes.
            TSVName = _ServerName
            TDBName = _DatabaseName
            TUID = _UserID
            TPW = _Password
            TIP = _IPaddress

            ' Example: server S, database D, user U and password P give
            ' "server=S;database=D;uid=U;pwd=P". sqlcon keeps this string even when the test below
            ' fails.
            sqlcon = "server=" & TSVName & ";database=" & TDBName & ";uid=" & TUID & ";pwd=" & TPW

            Dim cn As SqlConnection
            cn = New SqlConnection(sqlcon)
            ' Opening and closing at once only proves the settings work. A refused login or an
            ' unreachable server throws into the catch, which returns True.
            cn.Open()
            cn.Close()
        Catch ex As Exception
            MessageBox.Show("ตรวจสอบการติดต่อฐานข้อมูลก่อน", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            LoadRegistyZK = True
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as LoadRegistyZK against the HR subkey, with three differences. It
    ''' reads the password from Password2, fills sqlconHR instead of sqlcon, and puts the values
    ''' into the HR tab's boxes only after the test open succeeds. It returns True on any failure.
    ''' </summary>
    Public Function LoadRegistyHR() As Boolean
        LoadRegistyHR = False
        Try
            Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Tiger\HR")

            Dim _ServerName As String = key.GetValue("ServerName")  'key info

            Dim _DatabaseName As String = key.GetValue("DatabaseName") & ""  'key info

            Dim _UserID As String = key.GetValue("UserID")  'key info

            Dim _Password As String = key.GetValue("Password2")  'key info

            ' Not used in the connection string; it only fills txtPubicIP after a successful test.
            Dim _S_publicIP As String = key.GetValue("ServerNamePublicIP") 'key info

            If _Password.StartsWith("#") And _Password.Length > 0 Then
                Dim crypt As MyCrypt = New MyCrypt()
                _Password = _Password.Substring(1)
                _Password = crypt.Decrypt(_Password, "YOUR_CRYPT_KEY")
            End If
            Dim _IPaddress As String
            Try
                _IPaddress = key.GetValue("IPAddress")
            Catch ex As Exception
                _IPaddress = ""
            End Try
            key.Close()


            ' sqlconHR is set before the test, so it holds these values even when the open below
            ' fails.
            sqlconHR = "server=" & _ServerName & ";database=" & _DatabaseName & ";uid=" & _UserID & ";pwd=" & _Password


            Dim cn As SqlConnection
            cn = New SqlConnection(sqlconHR)
            cn.Open()
            cn.Close()

            ' Reached only after a successful open, so the HR boxes are never filled with settings
            ' that failed to connect.
            txtServerNameHR.Text = _ServerName
            txtDBNameHR.Text = _DatabaseName
            txtUserNameHR.Text = _UserID
            txtPWDHR.Text = _Password
            txtPubicIP.Text = _S_publicIP
            '=================================================


        Catch ex As Exception
            MessageBox.Show("ตรวจสอบการติดต่อฐานข้อมูล (HR)", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            LoadRegistyHR = True
            ' Switches to the tab at index 1 and clears four boxes so the user enters the HR
            ' settings again. txtPubicIP keeps whatever it held.
            TabControl1.SelectedIndex = 1
            txtServerNameHR.Text = ""
            txtDBNameHR.Text = ""
            txtUserNameHR.Text = ""
            txtPWDHR.Text = ""
        End Try
    End Function


    ''' <summary>
    ''' Loads the ZK settings into the boxes, then reads the config row to set the paths and ckDB.
    ''' The HR tab is shown and loaded only when the stored flag is set.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The HR tab starts removed and goes back at index 1 only when the stored flag asks for
        ' it. Index 1 is the slot that ckDB_CheckedChanged inserts into and removes from.
        TabControl1.TabPages.RemoveAt(1)
        Try
            ' LoadRegistyZK catches its own errors, so on failure the boxes below show whatever
            ' the shared names hold, which may be Nothing.
            LoadRegistyZK()
            zkServer.Text = TSVName
            zkDatabase.Text = TDBName
            zkUser.Text = TUID
            zkPWD.Text = TPW

            '===============================
            Try
                Dim myCon As connExecute
                ' Reads the single config row with id 1. When no row is found, the paths and ckDB
                ' keep their designer values.
                myCon = New connExecute(0)
                myCon.Open()
                Dim dr As IDataReader = myCon.ExecuteReader("select * from ZFM_ConfigServer Where id=1", Nothing, CommandBehavior.Default)
                While dr.Read
                    txt_Path_server.Text = dr("Path_server") & ""
                    txt_Path_Web.Text = dr("Path_Web") & ""
                    ' Both the check box and the shared Ck_TigerDB take the stored flag.
                    If dr("Ck_TigerDB") = True Then
                        ckDB.Checked = True
                        Ck_TigerDB = True
                    Else
                        ckDB.Checked = False
                        Ck_TigerDB = False
                    End If

                End While
                dr.Close()
                myCon.Close()
                ' The tab insert and HR load run here directly because ckFormLoad is still 1, and
                ' the CheckedChanged handler returns early while it is.
                If ckDB.Checked = True Then
                    TabControl1.TabPages.Insert(1, TabPage2)
                    LoadRegistyHR()
                End If
            Catch ex As Exception
                ' Any failure in the config read clears the paths and unchecks ckDB, and the HR
                ' tab stays removed. This includes a missing ZFM_ConfigServer table on a database
                ' not yet set up.
                txt_Path_server.Text = ""
                txt_Path_Web.Text = ""
                ckDB.Checked = False
            End Try
            ' Reached after both the success and the failure path of the inner block, so the check
            ' box responds from here on. Only an exception from the outer steps, such as the tab
            ' removal, leaves ckFormLoad at 1.
            ckFormLoad = 2
            '=============================================
        Catch ex As Exception
            MessageBox.Show("กรุณาตั้งค่าฐานข้อมูล", "ข้อความ", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Tests the ZK settings as typed, without saving them, and rejects servers with a major
    ''' version below 10. sqlcon is replaced with the typed settings before the test, whatever the
    ''' outcome.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Try


            sqlcon = "server=" & zkServer.Text & ";database=" & zkDatabase.Text & ";uid=" & zkUser.Text & ";pwd=" & zkPWD.Text
            Dim cn As SqlConnection
            cn = New SqlConnection(sqlcon)
            cn.Open()
            Dim _cmd As SqlCommand
            _cmd = cn.CreateCommand
            _cmd.CommandText = "SELECT SERVERPROPERTY('ProductVersion') AS 'ProductVersion'"
            ' Appending "" turns a Nothing result into an empty string, which Val reads as 0, so
            ' the check below rejects it.
            Dim ver As String = _cmd.ExecuteScalar & ""
            cn.Close()
            ' Val reads the leading number only. "10.50.1600.1" gives 10.5 and passes, while
            ' "9.00.5000.00" gives 9 and stops here.
            If Val(ver) < 10 Then
                System.Windows.Forms.MessageBox.Show("ไม่สามารถใช้กับ SQL Server ที่ต่ำกว่า SQL 2008 ได้", "Alert", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            MessageBox.Show("Connection (ZK) Success", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("Connect (ZK) Fail", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the ZK settings to the registry, then creates or upgrades the schema one statement at
    ''' a time and seeds lookup rows. It ends by writing the form's paths and flag into
    ''' ZFM_ConfigServer. Most steps sit in their own Try with an empty catch, so a statement that
    ''' fails because its table, column, view or index already exists is skipped and the run goes
    ''' on. Pressing the button again on an existing database therefore only adds what is missing.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' TypeDatabase is written as "1" below, so this keeps the field in step with the stored
        ' value.
        adoConn = 1

        '----------------------Save in register---------------------------------------------------
        Dim skey As RegistryKey
        ' The registry is written before any schema step, so the new settings stay saved even if the
        ' connection below fails. CreateSubKey under LocalMachine needs write access to that hive.
        skey = Registry.LocalMachine.CreateSubKey("Software\Tiger\ZK")

        ' The trimmed values go to the registry, while the text boxes keep any surrounding spaces.
        Dim S_Servername As String = Trim(zkServer.Text)

        Dim S_DatabaseName As String = Trim(zkDatabase.Text)

        Dim S_UserID As String = Trim(zkUser.Text)

        Dim S_Password As String = Trim(zkPWD.Text)

        ' An empty password is stored empty and without '#'. Any other password is encrypted and
        ' prefixed with '#' so that LoadRegistyZK recognises it and decrypts it.
        If S_Password.Length > 0 Then
            Dim crypt As MyCrypt = New MyCrypt()
            S_Password = crypt.Encrypt(S_Password)
            S_Password = "#" & S_Password
        End If
        skey.SetValue("TypeDatabase", "1")
        skey.SetValue("ServerName", S_Servername)
        skey.SetValue("DatabaseName", S_DatabaseName)
        skey.SetValue("UserID", S_UserID)
        skey.SetValue("Password", S_Password)
        skey.Close()

        '----------------------------------------------------------------------

        Dim myCmd As String = ""
        Dim ResultTxt As String = ""


        '----------------------------------Create--------------Table------------------------------------------
        Dim objConn As connExecute
        objConn = New connExecute(0)
        Try
            ' If this connection step throws, the handler shows an error and stops here with the
            ' registry already written.
            objConn.cmdConnection()
        Catch ex As Exception
            MessageBox.Show("Connect (ZK) Fail", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
        '------------
        Try
            ' Every statement in this handler follows the same order: set sqlStr, call cmdTxt,
            ' then run it. The seed insert shares the Try with CREATE TABLE, so when the table
            ' already exists the CREATE throws first and the row with id 1 is not inserted again.
            ' Seed rows are therefore only added to newly created tables.
            objConn.sqlStr = "CREATE TABLE [ZFM_Cmb1](" & _
            "[Cmb1ID] [numeric](18, 0) NOT NULL," & _
            "[Cmb1Code] [nvarchar](50) NULL," & _
            "[Cmb1NameT] [nvarchar](150) NULL," & _
            "[Cmb1NameE] [nvarchar](150) NULL," & _
         " CONSTRAINT [PK_WFM_Cmb1] PRIMARY KEY CLUSTERED " & _
        "([Cmb1ID] ASC " & _
        ") ON [PRIMARY] " & _
        ") ON [PRIMARY]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
            objConn.sqlStr = "insert into ZFM_Cmb1(Cmb1ID,Cmb1Code,Cmb1NameT,Cmb1NameE) values(1,'-','-','-') "
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '------------
        Try
            ' Follows the same create-then-seed pattern: the row with id 1 and '-' texts goes in
            ' only together with a new table.
            objConn.sqlStr = "CREATE TABLE [ZFM_Cmb2](" & _
            "[Cmb2ID] [numeric](18, 0) NOT NULL," & _
            "[Cmb2Code] [nvarchar](20) NULL," & _
            "[Cmb2NameT] [nvarchar](150) NULL," & _
            "[Cmb2NameE] [nvarchar](150) NULL," & _
         "CONSTRAINT [PK_WFM_Cmb2] PRIMARY KEY CLUSTERED " & _
        "(" & _
        "[Cmb2ID] ASC " & _
        ") ON [PRIMARY] " & _
        ") ON [PRIMARY]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
            '----------------
            objConn.sqlStr = "insert into ZFM_Cmb2(Cmb2ID,Cmb2Code,Cmb2NameT,Cmb2NameE) values(1,'-','-','-') "
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '------
        Try
            ' Also seeds position 1 only when the table is created in this run.
            objConn.sqlStr = "CREATE TABLE [ZFM_Position](" & _
        "[PositionID] [numeric](18, 0) NOT NULL," & _
        "[PositionCode] [nvarchar](50) NULL," & _
        "[PositionNameT] [nvarchar](150) NULL," & _
        "[PositionNameE] [nvarchar](150) NULL," & _
            "CONSTRAINT [PK_WFM_Position] PRIMARY KEY CLUSTERED " & _
        "([PositionID] ASC " & _
        ") ON [PRIMARY] " & _
         ") ON [PRIMARY]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
            '----------------
            objConn.sqlStr = "insert into ZFM_Position(PositionID,PositionCode,PositionNameT,PositionNameE) values(1,'-','-','-') "
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '------------
        Try
            ' The row with ID 1 seeded here is the one Form1_Load reads and the end of this
            ' handler updates. It starts with NULL paths and Ck_TigerDB 0.
            objConn.sqlStr = "CREATE TABLE [ZFM_ConfigServer](" & _
            "[ID] [int] NOT NULL," & _
           "[Path_server] [nvarchar](1000) NULL," & _
           "[Path_Web] [nvarchar](1000) NULL," & _
            "[Ck_TigerDB] [bit] NULL," & _
            "CONSTRAINT [PK_ZFM_ConfigServer] PRIMARY KEY CLUSTERED " & _
            "([ID] ASC " & _
            ") ON [PRIMARY] " & _
            ") ON [PRIMARY]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
            '----------------
            objConn.sqlStr = "insert into ZFM_ConfigServer(ID,Ck_TigerDB) values(1,0) "
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '------------
        Try
            ' MachID is an identity column, so the server numbers machines 1, 2, 3 and so on. The
            ' views below join command and log rows to machines through this column.
            objConn.sqlStr = "CREATE TABLE [ZFM_Machine](" & _
        "[MachID] [numeric](18, 0) IDENTITY(1,1) NOT NULL," & _
        "[MachName] [nvarchar](50) NULL," & _
        "[SN] [nvarchar](20) NULL," & _
        "[SN_Code] [nvarchar](50) NULL," & _
        "[Last_Time] [datetime] NULL," & _
        "[ATTLOGStamp] [nvarchar](20) NULL," & _
        "[OPERLOGStamp] [nvarchar](20) NULL," & _
        "[USERINFOStamp] [nvarchar](20) NULL," & _
        "[PHOTOStamp] [nvarchar](20) NULL," & _
        "[FWVersion] [nvarchar](30) NULL," & _
        "[FPCount] [int] NULL," & _
        "[TransactionCount] [int] NULL," & _
        "[UserCount] [int] NULL," & _
        "[MainTime] [nvarchar](20) NULL," & _
        "[FlashSize] [nvarchar](10) NULL," & _
        "[FreeFlashSize] [nvarchar](10) NULL," & _
        "[Language] [nvarchar](30) NULL," & _
        "[IPAddress] [nvarchar](20) NULL," & _
        "[ZoneID] [numeric](18, 0) NULL," & _
         "	[Remark] [nvarchar](250) NULL, " & _
        "CONSTRAINT [PK_WFM_Machine_1] PRIMARY KEY CLUSTERED " & _
       "([MachID] ASC " & _
       ") ON [PRIMARY] " & _
          ") ON [PRIMARY]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '------------
        Try
            ' OptypeID is not generated; its values come from the insert loop below.
            objConn.sqlStr = "CREATE TABLE [ZFM_opLogtype](" & _
        "[OptypeID] [int] NOT NULL," & _
        "[OpLog_type] [nvarchar](50) NULL," & _
        "[OpLog_typeTh] [nvarchar](50) NULL," & _
        "CONSTRAINT [PK_WFM_opLogtype] PRIMARY KEY CLUSTERED " & _
        "([OptypeID] ASC " & _
        ") ON [PRIMARY] " & _
        ") ON [PRIMARY]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        '----------------
        Try
            ' Emptied on every run so that IDs 0 to 32 can be inserted again below without
            ' primary-key clashes.
            objConn.sqlStr = "truncate table ZFM_opLogtype"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        ' Index i becomes OptypeID i, so the array position is the code the table maps. For
        ' example, OptypeID 21 reads "Set New Time".
        Dim arr_OpLog_type(39) As String
        arr_OpLog_type(0) = "Power ON Device"
        arr_OpLog_type(1) = "Power OFF Device"
        arr_OpLog_type(2) = "Fail Verification"
        arr_OpLog_type(3) = "Generate an Alarm"
        arr_OpLog_type(4) = "Enter Menu"
        arr_OpLog_type(5) = "Modify Configuration"
        arr_OpLog_type(6) = "Enroll FingerPrint"
        arr_OpLog_type(7) = "Enroll Password"
        arr_OpLog_type(8) = "Enroll HID Card"
        arr_OpLog_type(9) = "Delete one User"
        arr_OpLog_type(10) = "Delete FingerPrint"
        arr_OpLog_type(11) = "Delete Password"
        arr_OpLog_type(12) = "Delete RF Card"
        arr_OpLog_type(13) = "Purge Data"
        arr_OpLog_type(14) = "Create MF Card"
        arr_OpLog_type(15) = "Enroll MF Card"
        arr_OpLog_type(16) = "Register MF Card"
        arr_OpLog_type(17) = "Delete MF Card"
        arr_OpLog_type(18) = "Clean MF Card"
        arr_OpLog_type(19) = "Copy Data to Card"
        arr_OpLog_type(20) = "Copy C. D. to Device"
        arr_OpLog_type(21) = "Set New Time"
        arr_OpLog_type(22) = "Factory Setting"
        arr_OpLog_type(23) = "Delete Att. Records"
        arr_OpLog_type(24) = "Clean Admin. Privilege"
        arr_OpLog_type(25) = "Modify Group Settings"
        arr_OpLog_type(26) = "Modify User AC Settings"
        arr_OpLog_type(27) = "Modify Time Zone"
        arr_OpLog_type(28) = "Modify Unlock Settings"
        arr_OpLog_type(29) = "Open Door Lock"
        arr_OpLog_type(30) = "Enroll one User"
        arr_OpLog_type(31) = "Modify FP Template"
        arr_OpLog_type(32) = "Duress Alarm"
        ' Each insert has its own Try, so a failing one is skipped and the later tables are still
        ' created. The loop bound must match the last filled index of arr_OpLog_type. Entries 33 to
        ' 39 are Nothing and would be inserted as empty text.
        For i As Integer = 0 To 32
            Try
                ' The same English text fills both OpLog_type and OpLog_typeTh. None of the texts
                ' holds a single quote, which would end the SQL literal they are concatenated
                ' into.
                objConn.sqlStr = "insert into ZFM_opLogtype(OptypeID,OpLog_type,OpLog_typeTh) values(" & i & ",'" & arr_OpLog_type(i) & "','" & arr_OpLog_type(i) & "') "
                objConn.cmdTxt()
                objConn.ExecuteNonQuery()
            Catch ex As Exception

            End Try
        Next
        '------------
        Try
            ' Maps CmdReturn codes to note texts, which V_CommandToManchine joins on CmdReturn to
            ' show beside each command.
            objConn.sqlStr = "CREATE TABLE [ZFM_ReturnValues](" & _
        "[CmdReturn] [int] NOT NULL," & _
        "[NoteTxt] [nvarchar](1000) NULL," & _
         "CONSTRAINT [PK_ZFM_ReturnValues] PRIMARY KEY CLUSTERED " & _
        "([CmdReturn] ASC " & _
        ") ON [PRIMARY] " & _
          ") ON [PRIMARY]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
            '----------------

        Catch ex As Exception

        End Try
        '-----------------
        Try
            ' Cleared on every run and refilled below, so the notes always match this code.
            objConn.sqlStr = "truncate table ZFM_ReturnValues"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        ' All eleven inserts share one Try, so the first failing insert stops the rest while rows
        ' already inserted stay. The codes are -12, -11, -10, -9, -3, -1, 0, 2, 4, 5 and 6.
        Try
            objConn.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values(-12,'indicates invalid fingerprint template.') "
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()

            objConn.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values(-11,'indicates invalid fingerprint template format.') "
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()

            objConn.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values(-10 ,'indicates the user specified by the PIN does not exist on the equipment. You can only perform related operations after adding this user by running the DATA UPDATE USERINFO command.') "
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()

            objConn.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values(-9,'indicates the fingerprint template and the given size do not match (This value is not supported in earlier versions. The fingerprint template length verification is added in current version.)') "
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()

            objConn.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values(-3 ,'indicates access error.') "
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()

            objConn.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values(-1 ,'indicates parameter error.') "
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()

            objConn.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values( 0,'indicates successful registration.') "
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()

            objConn.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values(2 ,'indicates the user’s fingerprint exists.') "
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()

            objConn.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values( 4,'indicates registration failure due to poor fingerprint quality or inconsistency of fingerprints pressed in three consecutive times.') "
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()

            objConn.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values( 5,'indicates the registered fingerprint already exists in the fingerprint library (fingerprint repetition).') "
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()

            objConn.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values(6 ,'Indicates deregistration.') "
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        '---------------------------------------
        Try
            ' User_id is an identity column. DateCreate gets the server time from the default
            ' added next, which shares this Try and so runs only when the table is new.
            objConn.sqlStr = "CREATE TABLE [ZFM_User](" & _
        "[User_id] [numeric](18, 0) IDENTITY(1,1) NOT NULL," & _
        "[UserName] [nvarchar](50) NULL," & _
        "[PWD] [nvarchar](50) NULL," & _
        "[DateCreate] [datetime] NULL," & _
        "[email] [nvarchar](50) NULL," & _
        "[IsTiger] [bit] NULL," & _
        "CONSTRAINT [PK_ZFM_User] PRIMARY KEY CLUSTERED " & _
        "([User_id] ASC " & _
        ") ON [PRIMARY] " & _
        ") ON [PRIMARY]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
            '------------------
            objConn.sqlStr = "ALTER TABLE [ZFM_User] ADD  CONSTRAINT [DF_ZFM_User_DateCreate]  DEFAULT (getdate()) FOR [DateCreate]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '------------------------
        Try
            ' ExecuteScalar gives the UserName of the first row. Visual Basic treats both an empty
            ' string and Nothing as equal to "", so an empty table leads to the admin insert. A
            ' first row whose UserName is empty or NULL does too.
            myCmd = " SELECT UserName From ZFM_User "
            objConn.sqlStr = myCmd
            objConn.cmdTxt()
            ResultTxt = objConn.ExecuteScalar("", Nothing)
            If ResultTxt = "" Then
                objConn.sqlStr = "INSERT INTO  [ZFM_User] ([UserName],[PWD],[IsTiger]) values('admin','admin',0)"
                objConn.cmdTxt()
                objConn.ExecuteNonQuery()
            End If
        Catch ex As Exception

        End Try
        '----------------
        Try
            objConn.sqlStr = "CREATE TABLE [ZFM_Zone](" & _
            "[ZoneID] [numeric](18, 0) NOT NULL," & _
            "[ZoneCode] [nvarchar](50) NULL," & _
            "[ZoneNameT] [nvarchar](250) NULL," & _
            "[ZoneNameE] [nvarchar](250) NULL," & _
            "CONSTRAINT [PK_ZFM_Zone] PRIMARY KEY CLUSTERED " & _
            "([ZoneID] ASC " & _
           ") ON [PRIMARY] " & _
           ") ON [PRIMARY]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '-----------------------------------------------------------------------------
        Try
            ' CmdCommitTime gets its server-time default from the ALTER below, which runs only
            ' when the table is new. CmdReturn is the column that V_CommandToManchine matches
            ' against ZFM_ReturnValues.
            objConn.sqlStr = "CREATE TABLE [ZFP_CommanManchine](" & _
            "[Cmd_ID] [numeric](18, 0) IDENTITY(1,1) NOT NULL," & _
            "[MachID] [numeric](18, 0) NOT NULL," & _
            "[CmdContent] [nvarchar](max) NOT NULL," & _
           "[CmdCommitTime] [datetime] NULL," & _
             "[CmdTransTime] [datetime] NULL," & _
             "[CmdOverTime] [datetime] NULL," & _
            "[CmdReturn] [int] NULL," & _
            "[User_id] [int] NULL," & _
        "CONSTRAINT [PK_WFP_CommanManchine] PRIMARY KEY CLUSTERED " & _
         "([Cmd_ID] ASC " & _
          ") ON [PRIMARY] " & _
           ") ON [PRIMARY]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()

            objConn.sqlStr = "ALTER TABLE [ZFP_CommanManchine] ADD  CONSTRAINT [DF_WFP_CommanManchine_CmdCommitTime]  DEFAULT (getdate()) FOR [CmdCommitTime]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()

        Catch ex As Exception

        End Try
        '------------------------------
        Try
            ' Column definitions for exports, which the checks below fill one ID at a time.
            objConn.sqlStr = "CREATE TABLE [ZFP_ExportFormat](" & _
            "[ExportID] [int] NOT NULL," & _
            "[Column_Name] [nvarchar](50) NULL," & _
            "[FormatText] [nvarchar](50) NULL," & _
            "[order_] [int] NULL," & _
            "[ShowText] [bit] NULL," & _
            "[spec_] [int] NULL," & _
          "CONSTRAINT [PK_ZFP_ExportFormat] PRIMARY KEY CLUSTERED " & _
         "([ExportID] ASC " & _
          ") ON [PRIMARY] " & _
         ") ON [PRIMARY]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()

        Catch ex As Exception

        End Try

        '----------------------------------
        myCmd = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 0 "
        ' Unlike the steps above, this check-and-insert sequence for IDs 0 to 15 has no Try. An
        ' exception here leaves the handler before the config row is updated. Each ID is inserted
        ' only when its SELECT finds nothing, so existing rows and any edits to them are kept.
        objConn.sqlStr = myCmd
        objConn.cmdTxt()
        ResultTxt = objConn.ExecuteScalar("", Nothing)
        If ResultTxt = "" Then

            myCmd = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(0,'ปี พ.ศ./ค.ศ.','US',0,0,1) "
            objConn.sqlStr = myCmd
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        End If
        '--------
        myCmd = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 1 "
        objConn.sqlStr = myCmd
        objConn.cmdTxt()
        ResultTxt = objConn.ExecuteScalar("", Nothing)
        If ResultTxt = "" Then

            ' ShowText -1 goes into a bit column, which SQL Server stores as 1; a 0 stays 0.
            myCmd = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(1,'วันที่/Date','dd/MM/yyyy',1,-1,1) "
            objConn.sqlStr = myCmd
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        End If
        '-------------------
        myCmd = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 2 "
        objConn.sqlStr = myCmd
        objConn.cmdTxt()
        ResultTxt = objConn.ExecuteScalar("", Nothing)
        If ResultTxt = "" Then

            myCmd = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(2,'เวลา/Time','HH:mm',2,-1,1) "
            objConn.sqlStr = myCmd
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        End If
        '-----------------------
        myCmd = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 3 "
        objConn.sqlStr = myCmd
        objConn.cmdTxt()
        ResultTxt = objConn.ExecuteScalar("", Nothing)
        If ResultTxt = "" Then

            myCmd = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(3,'รหัสเครื่อง/MachCode','00',3,-1,1) "
            objConn.sqlStr = myCmd
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        End If
        '-----------------------
        myCmd = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 4 "
        objConn.sqlStr = myCmd
        objConn.cmdTxt()
        ResultTxt = objConn.ExecuteScalar("", Nothing)
        If ResultTxt = "" Then

            myCmd = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(4,'รหัสบัตรรูด/PersonCardID','00000',4,-1,1) "
            objConn.sqlStr = myCmd
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        End If
        '-----------------------------------
        myCmd = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 5 "
        objConn.sqlStr = myCmd
        objConn.cmdTxt()
        ResultTxt = objConn.ExecuteScalar("", Nothing)
        If ResultTxt = "" Then

            myCmd = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(5,'ชื่อ/Name','10',5,-1,1) "
            objConn.sqlStr = myCmd
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        End If
        '---------------------------
        myCmd = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 6 "
        objConn.sqlStr = myCmd
        objConn.cmdTxt()
        ResultTxt = objConn.ExecuteScalar("", Nothing)
        If ResultTxt = "" Then

            myCmd = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(6,'นามสกุล/Surname','10',6,-1,1) "
            objConn.sqlStr = myCmd
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        End If
        '-------------------------------
        myCmd = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 7 "
        objConn.sqlStr = myCmd
        objConn.cmdTxt()
        ResultTxt = objConn.ExecuteScalar("", Nothing)
        If ResultTxt = "" Then

            myCmd = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(7,'รหัสพนักงาน/PersonCode','10',7,-1,1) "
            objConn.sqlStr = myCmd
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        End If
        '-----------------------------------
        myCmd = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 8 "
        objConn.sqlStr = myCmd
        objConn.cmdTxt()
        ResultTxt = objConn.ExecuteScalar("", Nothing)
        If ResultTxt = "" Then

            myCmd = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(8,'ฝ่าย/Section','20',8,-1,1) "
            objConn.sqlStr = myCmd
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        End If
        '-------------------------------
        myCmd = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 9 "
        objConn.sqlStr = myCmd
        objConn.cmdTxt()
        ResultTxt = objConn.ExecuteScalar("", Nothing)
        If ResultTxt = "" Then

            myCmd = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(9,'แผนก/Department','20',9,-1,1) "
            objConn.sqlStr = myCmd
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        End If
        '--------------------------------
        myCmd = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 10 "
        objConn.sqlStr = myCmd
        objConn.cmdTxt()
        ResultTxt = objConn.ExecuteScalar("", Nothing)
        If ResultTxt = "" Then

            myCmd = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(10,'ชื่อเครื่อง','20',10,-1,1) "
            objConn.sqlStr = myCmd
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        End If
        '-------------------------------------------
        myCmd = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 11 "
        objConn.sqlStr = myCmd
        objConn.cmdTxt()
        ResultTxt = objConn.ExecuteScalar("", Nothing)
        If ResultTxt = "" Then

            myCmd = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(11,'โซน','20',11,-1,1) "
            objConn.sqlStr = myCmd
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        End If
        '--------------------
        myCmd = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 12 "
        objConn.sqlStr = myCmd
        objConn.cmdTxt()
        ResultTxt = objConn.ExecuteScalar("", Nothing)
        If ResultTxt = "" Then

            myCmd = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(12,'In/Out','1',12,-1,1) "
            objConn.sqlStr = myCmd
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        End If
        '-----------------
        myCmd = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 13 "
        objConn.sqlStr = myCmd
        objConn.cmdTxt()
        ResultTxt = objConn.ExecuteScalar("", Nothing)
        If ResultTxt = "" Then

            myCmd = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(13,'Serial number','13',13,-1,1) "
            objConn.sqlStr = myCmd
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        End If
        '------------------------------
        myCmd = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 14 "
        objConn.sqlStr = myCmd
        objConn.cmdTxt()
        ResultTxt = objConn.ExecuteScalar("", Nothing)
        If ResultTxt = "" Then

            ' IDs 0, 14 and 15 start with ShowText 0, while IDs 1 to 13 start at 1 (stored from
            ' -1).
            myCmd = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(14,'WorkCode','9',14,0,1) "
            objConn.sqlStr = myCmd
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        End If
        '------------------
        myCmd = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 15 "
        objConn.sqlStr = myCmd
        objConn.cmdTxt()
        ResultTxt = objConn.ExecuteScalar("", Nothing)
        If ResultTxt = "" Then

            myCmd = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(15,'รูปแบบสแกน/VerifyMode','8',15,0,1) "
            objConn.sqlStr = myCmd
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        End If
        '-------------------------------------------
        Try
            ' The key is MachID, OPTime and OptypeID, so a second log of the same type from one
            ' machine at the same time is rejected. Opt_ID numbers the rows but is not part of the
            ' key.
            objConn.sqlStr = "CREATE TABLE [ZFP_OpLogManchine](" & _
            "[MachID] [numeric](18, 0) NOT NULL," & _
             "[OPTime] [datetime] NOT NULL," & _
              "[OptypeID] [int] NOT NULL," & _
               "[Opt_ID] [numeric](18, 0) IDENTITY(1,1) NOT NULL," & _
          "CONSTRAINT [PK_WFP_OpLogManchine] PRIMARY KEY CLUSTERED " & _
          "(" & _
            "[MachID] ASC," & _
            "[OPTime] ASC," & _
            "[OptypeID] ASC " & _
          ") ON [PRIMARY] " & _
          ") ON [PRIMARY]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
            '------------------------------------------------------

        Catch ex As Exception

        End Try

        Try
            ' PersonID is the key and PersonCardID is nvarchar here. V_RealTimeMonitor converts
            ' the numeric PersonCardID of ZFP_TimeInOut to varchar to join on it.
            objConn.sqlStr = "CREATE TABLE [ZFP_Person](" & _
            "[PersonID] [numeric](18, 0) NOT NULL," & _
            "[PersonCode] [nvarchar](50) NULL," & _
            "[PersonCardID] [nvarchar](20) NULL," & _
            "[FnameT] [nvarchar](50) NULL," & _
            "[LnameT] [nvarchar](50) NULL," & _
            "[FnameE] [nvarchar](50) NULL," & _
            "[LnameE] [nvarchar](50) NULL," & _
            "[pass_Word] [nvarchar](50) NULL," & _
            "[privilege_] [numeric](18, 0) NULL," & _
            "[CardProx] [nvarchar](50) NULL," & _
            "[TZ] [nvarchar](100) NULL," & _
            "[Cmb1ID] [numeric](18, 0) NULL," & _
            "[Cmb2ID] [numeric](18, 0) NULL," & _
            "[PositionID] [numeric](18, 0) NULL," & _
            "[CompanyID] [numeric](18, 0) NULL," & _
            "[group_] [nvarchar](100) NULL," & _
            "CONSTRAINT [PK_WFP_Person] PRIMARY KEY CLUSTERED " & _
            "([PersonID] ASC " & _
           ") ON [PRIMARY] " & _
           ") ON [PRIMARY]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '-----------
        Try
            ' Pairs persons with machines; the composite key allows each pair only once.
            objConn.sqlStr = "CREATE TABLE [ZFP_Person_Machine](" & _
            "[PersonCardID] [numeric](18, 0) NOT NULL," & _
            "[MachID] [numeric](18, 0) NOT NULL," & _
            "CONSTRAINT [PK_WFP_Person_Machine] PRIMARY KEY CLUSTERED " & _
            "([PersonCardID] ASC," & _
            "[MachID] ASC " & _
            ") ON [PRIMARY] " & _
          ") ON [PRIMARY]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try


        '------------- create table 
        Try
            ' Holds one template per finger: the key is PersonCardID plus fingerID. TEXTIMAGE_ON
            ' places the ntext data in the same filegroup.
            objConn.sqlStr = "CREATE TABLE [ZFP_PersonFinger](" & _
       "[PersonCardID] [numeric](18, 0) NOT NULL," & _
       "[fingerID] [int] NOT NULL," & _
       "[Template] [ntext] NULL," & _
        "CONSTRAINT [PK_WFP_PersonFinger] PRIMARY KEY CLUSTERED " & _
       "(" & _
           "[PersonCardID] ASC," & _
           "[fingerID] ASC " & _
       ") ON [PRIMARY] " & _
    ") ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '-------------------
        Try
            ' The key is person, machine and time, so a repeated punch with the same three values
            ' is rejected. The identity ID_TimeInout is not part of the key.
            objConn.sqlStr = "CREATE TABLE [ZFP_TimeInOut](" & _
        "[PersonCardID] [numeric](18, 0) NOT NULL," & _
        "[MachID] [numeric](18, 0) NOT NULL," & _
        "[TimeInout] [datetime] NOT NULL," & _
        "[InOutMode] [nvarchar](10) NULL," & _
        "[ID_TimeInout] [numeric](18, 0) IDENTITY(1,1) NOT NULL," & _
         "CONSTRAINT [PK_WFP_TimeInOut] PRIMARY KEY CLUSTERED " & _
        "(" & _
        "[PersonCardID] ASC," & _
        "[MachID] ASC," & _
        "[TimeInout] ASC " & _
        ") ON [PRIMARY] " & _
        ") ON [PRIMARY]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
            '--------------
        Catch ex As Exception

        End Try

        '---------
        Try
            ' Links users to zones, each pair only once.
            objConn.sqlStr = "CREATE TABLE [ZFP_User_Zone](" & _
                "[User_id] [numeric](18, 0) NOT NULL," & _
              "[ZoneID] [numeric](18, 0) NOT NULL," & _
        "CONSTRAINT [PK_ZFP_User_Zone] PRIMARY KEY CLUSTERED " & _
        "([User_id] ASC," & _
         "[ZoneID] ASC " & _
        ") ON [PRIMARY] " & _
       ") ON [PRIMARY]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '--------------
        Try
            ' Pairs machines with users, each pair only once.
            objConn.sqlStr = "CREATE TABLE [ZFP_TmpMach](" & _
                "[MachID] [numeric](18, 0) NOT NULL," & _
              "[User_id] [numeric](18, 0) NOT NULL," & _
        "CONSTRAINT [PK_ZFP_TmpMach] PRIMARY KEY CLUSTERED " & _
        "([MachID] ASC," & _
         "[User_id] ASC " & _
        " ) ON [PRIMARY] " & _
       ") ON [PRIMARY] "
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '----------------------
        Try
            ' Pairs cards with users, each pair only once.
            objConn.sqlStr = "CREATE TABLE [ZFP_TmpEmp](" & _
              "[PersonCardID] [numeric](18, 0) NOT NULL," & _
              "[User_id] [numeric](18, 0) NOT NULL," & _
             "CONSTRAINT [PK_ZFP_TmpEmp] PRIMARY KEY CLUSTERED " & _
             "(" & _
             "[PersonCardID] ASC," & _
             "[User_id] ASC " & _
             ") ON [PRIMARY] " & _
           ") ON [PRIMARY]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '-------------------
        Try
            ' Dropped first so that the CREATE VIEW below always installs the current definition.
            ' The drop's failure on a first run is ignored.
            objConn.sqlStr = "DROP VIEW [V_CommandToManchine] "
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' SQL Server requires CREATE VIEW to be the only statement in its batch, so it is sent
            ' as a command of its own. The LEFT JOIN keeps commands whose CmdReturn is NULL or
            ' unmatched, with NoteTxt NULL. The INNER JOIN drops commands whose MachID has no
            ' machine row.
            objConn.sqlStr = "CREATE VIEW [V_CommandToManchine] AS " & _
            "SELECT ZFP_CommanManchine.MachID, ZFP_CommanManchine.Cmd_ID, ZFP_CommanManchine.CmdContent," & _
            "ZFP_CommanManchine.CmdCommitTime, ZFP_CommanManchine.CmdTransTime, ZFP_CommanManchine.CmdOverTime," & _
            "ZFM_Machine.MachName, ZFM_Machine.SN, ZFM_ReturnValues.NoteTxt, ZFM_Machine.ZoneID " & _
            "FROM ZFP_CommanManchine LEFT JOIN ZFM_ReturnValues ON ZFP_CommanManchine.CmdReturn = ZFM_ReturnValues.CmdReturn " & _
            "INNER JOIN ZFM_Machine ON ZFP_CommanManchine.MachID = ZFM_Machine.MachID"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        '---------------------------
        Try
            ' Also dropped before being recreated, for the same reason as V_CommandToManchine.
            objConn.sqlStr = "DROP VIEW [V_RealTimeMonitor] "
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' Merges device operation logs and attendance punches into one list. Log rows have
            ' PersonCardID NULL and their type text, while punch rows carry the label 'Check
            ' In-Out'. For a punch with card 1001 and NULL names, the first column is "1001 -   ".
            ' UNION also removes rows that match in all six columns.
            objConn.sqlStr = "CREATE VIEW [V_RealTimeMonitor] AS " & _
           "SELECT NULL AS PersonCardID, ZFP_OpLogManchine.OPTime AS time, ZFM_Machine.MachName, ZFM_Machine.SN, " & _
           "ZFM_opLogtype.OpLog_type,ZFM_Machine.ZoneID " & _
           "FROM ZFP_OpLogManchine INNER JOIN ZFM_opLogtype ON ZFP_OpLogManchine.OptypeID = ZFM_opLogtype.OptypeID " & _
           "INNER JOIN ZFM_Machine ON ZFP_OpLogManchine.MachID = ZFM_Machine.MachID " & _
           "UNION " & _
           "SELECT  CONVERT(varchar, ZFP_TimeInOut.PersonCardID)  +' - '+isnull(FnameT,'')+'  '+isnull(LnameT,'') as PersonCardID, ZFP_TimeInOut.TimeInout AS time, ZFM_Machine.MachName, " & _
           "ZFM_Machine.SN, 'Check In-Out' AS T,ZFM_Machine.ZoneID " & _
           "FROM ZFP_TimeInOut INNER JOIN ZFM_Machine ON ZFP_TimeInOut.MachID = ZFM_Machine.MachID LEFT JOIN" & _
                " ZFP_Person ON CONVERT(varchar, ZFP_TimeInOut.PersonCardID) = ZFP_Person.PersonCardID "
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        'View -------------------------------------------
        '------------------------------------------------

        Try
            ' New_ID is an identity column. The text column's data is placed with TEXTIMAGE_ON in
            ' the same filegroup.
            objConn.sqlStr = "CREATE TABLE [ZFM_WebNews](" & _
           "[New_ID] [numeric](18, 0) IDENTITY(1,1) NOT NULL," & _
           "[New_Head] [varchar](1000) NULL," & _
           "[New_Detail] [text] NULL," & _
           "[New_Person] [varchar](100) NULL," & _
           "[New_email] [varchar](100) NULL," & _
           "[New_date] [datetime] NULL," & _
           "[New_pic] [varchar](50) NULL," & _
           "[New_Ip] [varchar](50) NULL," & _
           "[companyid] [numeric](18, 0) NULL," & _
           "[PersonID] [numeric](18, 0) NULL," & _
           "CONSTRAINT [PK_ZFM_WebNews] PRIMARY KEY CLUSTERED " & _
        "( [New_ID] ASC " & _
        ") ON [PRIMARY] " & _
        ") ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '------------------------------
        Try
            ' Keyed on SN and DateI, so there is one photo row per device serial and moment.
            objConn.sqlStr = "CREATE TABLE [ZFP_ShowPhoto](" & _
            "[SN] [nvarchar](50) NOT NULL," & _
            "[DateI] [datetime] NOT NULL," & _
           "[PersonCardID] [numeric](18, 0) NULL," & _
           "[PathFile] [varchar](300) NULL," & _
              "CONSTRAINT [PK_ZFP_ShowPhoto_1] PRIMARY KEY CLUSTERED " & _
            "([SN] ASC," & _
            "[DateI] ASC " & _
            ") ON [PRIMARY] " & _
         ") ON [PRIMARY]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '---------------------
        Try
            ' Adds VerifyMode to ZFP_TimeInOut. On a database that already has the column the
            ' ALTER fails, the catch skips it, and the existing data stays as it is.
            objConn.sqlStr = "Alter table ZFP_TimeInOut add " & _
                  "VerifyMode [numeric](18, 0)"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' Added the same way: it is skipped when ZFM_User already has chkCompany.
            objConn.sqlStr = "Alter table ZFM_User add chkCompany [nvarchar](100) NULL"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '--------------------------------
        Try
            ' The CREATE TABLE and the ALTER adding the LUP default are sent to the server as one
            ' batch in a single command.
            objConn.sqlStr = "CREATE TABLE [ZFP_Logfile](" & _
           "[LogID] [numeric](18, 0) IDENTITY(1,1) NOT NULL," & _
           "[PersonID] [numeric](18, 0) NULL," & _
           "[EditType] [nvarchar](150) NULL," & _
           "[OldValue] [nvarchar](200) NULL," & _
           "[NewValue] [nvarchar](200) NULL," & _
           "[User_id] [numeric](18, 0) NULL," & _
           "[LUP]  [datetime] NULL, " & _
           " CONSTRAINT [PK_ZFP_Logfile] PRIMARY KEY CLUSTERED " & _
           " ( " & _
             "[LogID] ASC " & _
            ") ON [PRIMARY] " & _
            ") ON [PRIMARY] " & _
              "ALTER TABLE [ZFP_Logfile] ADD  CONSTRAINT [DF_ZFP_Logfile_LUP]  DEFAULT (getdate()) FOR [LUP]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '------------------
        Try
            ' The two label rows share the Try with the CREATE, so they go in only with a new
            ' table and later edits survive reruns.
            objConn.sqlStr = "CREATE TABLE [ZFM_tblLabel](" & _
            " [ID] [numeric](18, 0) NOT NULL," & _
            "[tblLabelT] [nvarchar](50) NULL," & _
            "[tblLabelE] [nvarchar](50) NULL," & _
             " CONSTRAINT [PK_ZFM_tblLabel] PRIMARY KEY CLUSTERED " & _
             "(" & _
             "[ID] ASC " & _
             ") ON [PRIMARY] " & _
            ") ON [PRIMARY]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()

            myCmd = " insert into [ZFM_tblLabel](ID,tblLabelT,tblLabelE) values(1,'ฝ่าย','Section') "
            objConn.sqlStr = myCmd
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()

            myCmd = " insert into [ZFM_tblLabel](ID,tblLabelT,tblLabelE) values(2,'แผนก','Department') "
            objConn.sqlStr = myCmd
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '-------------------
        Try
            ' NOT NULL with DEFAULT 0 lets the column be added to a table that already has rows,
            ' and those rows get 0.
            objConn.sqlStr = "Alter table ZFM_Machine add chkNewFW BIT NOT NULL DEFAULT 0"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '------------------------------

        '------------------------
        Try
            ' Seeded with Tcase 1 only when created. The value is read further down to pick the
            ' layout of ZFP_TimeFingerTmp2.
            objConn.sqlStr = "CREATE TABLE [ZFM_Case](" & _
            "[Tcase] [int] NOT NULL," & _
             " CONSTRAINT [PK_ZFM_Case] PRIMARY KEY CLUSTERED " & _
             "(" & _
             "[Tcase] ASC " & _
             ") ON [PRIMARY] " & _
            ") ON [PRIMARY]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()

            myCmd = " insert into [ZFM_Case](Tcase) values(1) "
            objConn.sqlStr = myCmd
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '---------------
        Try
            ' A second run fails on the existing index name and skips it. Button4_Click rebuilds
            ' this index and the others by the same names.
            objConn.sqlStr = "CREATE NONCLUSTERED INDEX [IX_ZFM_Machine] ON [ZFM_Machine] (" & _
                "[SN] ASC " & _
                ") ON [PRIMARY]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '---------------
        Try
            objConn.sqlStr = "CREATE NONCLUSTERED INDEX [IX_ZFP_CommanManchine] ON [ZFP_CommanManchine] (" & _
            "[MachID] ASC," & _
            "[CmdTransTime] ASC " & _
            ") ON [PRIMARY]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '----------------
        Try
            objConn.sqlStr = "CREATE NONCLUSTERED INDEX [IX_ZFP_Person] ON [ZFP_Person] (" & _
                "[PersonCardID] ASC " & _
               ") ON [PRIMARY]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '---------------------
        Try
            objConn.sqlStr = "Alter table ZFM_ConfigServer add " & _
                  "casegroup [nvarchar](1) NULL "
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '------------------------
        Try
            ' Both columns are added in one statement, so if either already exists the statement
            ' fails and neither is added.
            objConn.sqlStr = "Alter table ZFP_PersonFinger add " & _
           "fingerNo [nvarchar](2) NULL ," & _
            " [PicFP] [image] NULL "
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()

        Catch ex As Exception

        End Try
        '-----------------------------
        Try
            objConn.sqlStr = "Alter table ZFM_Machine add " & _
            "MachCode [nvarchar](50) NULL "
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()

        Catch ex As Exception

        End Try

        '-----------------------------
        Try
            objConn.sqlStr = "Alter table ZFP_TimeInOut add " & _
            "WorkCode [nvarchar](50) NULL "
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()

        Catch ex As Exception

        End Try

        '---------------
        Try
            ' Dropped and created again on every run, so any rows in ZFP_TimeFingerTmp are
            ' discarded and its layout always matches the CREATE below.
            objConn.sqlStr = "drop TABLE [ZFP_TimeFingerTmp] "
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '-------------
        Try
            ' Has 21 columns: person and name fields, three lookup names, TimeInoutT, Time1 to
            ' Time10 and CountT. It has no primary key.
            objConn.sqlStr = "CREATE TABLE [ZFP_TimeFingerTmp](" & _
        "[PersonCardID] [nvarchar](50) NULL," & _
        "[PersonCode] [nvarchar](50) NULL," & _
        "[FnameT] [nvarchar](50) NULL," & _
        "[LnameT] [nvarchar](50) NULL," & _
        "[FnameE] [nvarchar](50) NULL," & _
        "[LnameE] [nvarchar](50) NULL," & _
        "[Cmb1NameT] [nvarchar](150) NULL," & _
        "[Cmb2NameT] [nvarchar](150) NULL," & _
        "[PositionNameT] [nvarchar](150) NULL," & _
        "[TimeInoutT] [datetime] NULL," & _
        "[Time1] [datetime] NULL," & _
        "[Time2] [datetime] NULL," & _
        "[Time3] [datetime] NULL," & _
        "[Time4] [datetime] NULL," & _
        "[Time5] [datetime] NULL," & _
        "[Time6] [datetime] NULL," & _
        "[Time7] [datetime] NULL," & _
        "[Time8] [datetime] NULL," & _
        "[Time9] [datetime] NULL," & _
        "[Time10] [datetime] NULL," & _
        "[CountT] [smallint] NULL " & _
        ") ON [PRIMARY]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        '--------------------------
        Try
            objConn.sqlStr = "Alter table ZFM_User add " & _
           "Pwd2 [nvarchar](1000) NULL "
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()

        Catch ex As Exception

        End Try
        '--------------------------
        Try
            ' Dropped here and rebuilt below in one of two layouts.
            objConn.sqlStr = "drop TABLE [ZFP_TimeFingerTmp2] "
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        ' Reads the Tcase value seeded or edited in ZFM_Case to choose the layout below.
        myCmd = " SELECT Tcase From ZFM_Case "
        objConn.sqlStr = myCmd
        objConn.cmdTxt()
        '-------------------------------------------------------------------------------------------------------
        Dim myTcase As String = objConn.ExecuteScalar("", Nothing)
        ' The comparison converts myTcase to a number. Tcase 25 adds a Cmb6NameT column, for 22
        ' columns in all. Any other value, including the seeded 1, gives the same 21 columns as
        ' ZFP_TimeFingerTmp.
        If myTcase = 25 Then
            Try
                objConn.sqlStr = "CREATE TABLE [ZFP_TimeFingerTmp2](" & _
            "[PersonCardID] [nvarchar](50) NULL," & _
            "[PersonCode] [nvarchar](50) NULL," & _
            "[FnameT] [nvarchar](50) NULL," & _
            "[LnameT] [nvarchar](50) NULL," & _
            "[FnameE] [nvarchar](50) NULL," & _
            "[LnameE] [nvarchar](50) NULL," & _
            "[Cmb1NameT] [nvarchar](150) NULL," & _
            "[Cmb2NameT] [nvarchar](150) NULL," & _
            "[PositionNameT] [nvarchar](150) NULL," & _
            "[TimeInoutT] [datetime] NULL," & _
            "[Time1] [datetime] NULL," & _
            "[Time2] [datetime] NULL," & _
            "[Time3] [datetime] NULL," & _
            "[Time4] [datetime] NULL," & _
            "[Time5] [datetime] NULL," & _
            "[Time6] [datetime] NULL," & _
            "[Time7] [datetime] NULL," & _
            "[Time8] [datetime] NULL," & _
            "[Time9] [datetime] NULL," & _
            "[Time10] [datetime] NULL," & _
            "[CountT] [smallint] NULL,Cmb6NameT [nvarchar](150) NULL" & _
            ") ON [PRIMARY]"
                objConn.cmdTxt()
                objConn.ExecuteNonQuery()
            Catch ex As Exception

            End Try
        Else
            Try
                objConn.sqlStr = "CREATE TABLE [ZFP_TimeFingerTmp2](" & _
            "[PersonCardID] [nvarchar](50) NULL," & _
            "[PersonCode] [nvarchar](50) NULL," & _
            "[FnameT] [nvarchar](50) NULL," & _
            "[LnameT] [nvarchar](50) NULL," & _
            "[FnameE] [nvarchar](50) NULL," & _
            "[LnameE] [nvarchar](50) NULL," & _
            "[Cmb1NameT] [nvarchar](150) NULL," & _
            "[Cmb2NameT] [nvarchar](150) NULL," & _
            "[PositionNameT] [nvarchar](150) NULL," & _
            "[TimeInoutT] [datetime] NULL," & _
            "[Time1] [datetime] NULL," & _
            "[Time2] [datetime] NULL," & _
            "[Time3] [datetime] NULL," & _
            "[Time4] [datetime] NULL," & _
            "[Time5] [datetime] NULL," & _
            "[Time6] [datetime] NULL," & _
            "[Time7] [datetime] NULL," & _
            "[Time8] [datetime] NULL," & _
            "[Time9] [datetime] NULL," & _
            "[Time10] [datetime] NULL," & _
            "[CountT] [smallint] NULL " & _
            ") ON [PRIMARY]"
                objConn.cmdTxt()
                objConn.ExecuteNonQuery()
            Catch ex As Exception

            End Try
        End If
        '--------------------------
        Try
            ' The default constraint step shares this Try, so it runs only when the CommitTime
            ' column was just added.
            objConn.sqlStr = "alter table ZFP_TimeInOut add " & _
           "CommitTime datetime NULL "
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()

            objConn.sqlStr = "ALTER TABLE [ZFP_TimeInOut] ADD CONSTRAINT [DF_PK_WFP_TimeInOut_CommitTime]  DEFAULT (getdate()) FOR [CommitTime] "
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '-----------------
        Try
            ' Keyed on PersonCardID and FID, so each face template number appears once per card.
            objConn.sqlStr = "CREATE TABLE [ZFP_PersonFace](" & _
           "[PersonCardID] [numeric](18, 0) NOT NULL," & _
           "[FID] [int] NOT NULL," & _
           "[Template] [ntext] NULL," & _
           "[Size_] [int] NULL," & _
           "[Valid_] [nvarchar](50) NULL," & _
            "CONSTRAINT [PK_ZFP_PersonFace] PRIMARY KEY CLUSTERED " & _
            "(" & _
            "[PersonCardID] ASC," & _
            "[FID] ASC " & _
            " ) ON [PRIMARY] " & _
            ") ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '-------------------------------
        Try
            objConn.sqlStr = "Alter TABLE [ZFM_Machine] add FaceCount int Null"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            ' Adds five columns in one ALTER; if any of them already exists, the statement fails
            ' and none is added.
            objConn.sqlStr = "Alter TABLE [ZFM_Machine] add PvCount int Null, " & _
           "MaxFingerCount int Null,MaxFaceCount int Null,MaxFvCount int Null,MaxPvCount int Null"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '-------------------
        Try
            ' BioID is an identity column and PersonCardID isn't part of the key, so one person
            ' can have any number of template rows.
            objConn.sqlStr = "CREATE TABLE [ZFP_BioTemplate](" & _
            "[BioID] [numeric](18, 0) IDENTITY(1,1) NOT NULL," & _
            "[PersonCardID] [numeric](18, 0) NULL," & _
            "[TemplateNo] [nvarchar](50) NULL," & _
            "[TemplateIndex] [int] NULL," & _
            "[ValidFlag] [nvarchar](10) NULL," & _
            "[IsDuress] [nvarchar](10) NULL," & _
            "[BioType] [int] NULL," & _
            "[MajorVer] [nvarchar](50) NULL," & _
            "[MinorVer] [nvarchar](50) NULL," & _
            "[DataFormat] [int] NULL," & _
            "[Template] [ntext] NULL," & _
          "CONSTRAINT [PK_ZFP_BioTemplate] PRIMARY KEY CLUSTERED " & _
          "([BioID] ASC " & _
          ") ON [PRIMARY] " & _
          ") ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '-------------------------------------------
        objConn.Close()
        '---------------------------------------------------
        Dim myCmConn As connExecute
        ' Holds 0 or 1 for the bit column, following ckDB.
        Dim convertC As Integer = 0
        myCmConn = New connExecute(0)
        myCmConn.Open()
        myCmConn.cmdConnection()
        If ckDB.Checked = True Then
            Ck_TigerDB = True
            convertC = 1
        Else
            Ck_TigerDB = False
        End If
        ' Doubling single quotes keeps a path such as C:\O'Brien as one SQL literal, C:\O''Brien.
        ' WHERE ID=1 matches the row seeded with the config table; if that row is missing, nothing
        ' is updated and no error arises.
        myCmConn.sqlStr = "Update ZFM_ConfigServer set Ck_TigerDB=" & convertC & " ,Path_server='" & txt_Path_server.Text.Replace("'", "''") & "',Path_Web='" & txt_Path_Web.Text.Replace("'", "''") & "' Where ID=1"
        myCmConn.cmdTxt()
        myCmConn.ExecuteNonQuery()
        myCmConn.Close()
        ' The shared pathPhoto takes the same server path that was just written to the database.
        pathPhoto = txt_Path_server.Text & ""

        MessageBox.Show("บันทึกการติดตั้งค่า เรียบร้อย", "ข้อความ", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Rebuilds the eleven named indexes that Button1_Click creates. Each rebuild has its own Try,
    ''' so a missing index or table is skipped and the rest still run. The closing message appears
    ''' whether or not any rebuild succeeded.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Dim objConn As connExecute
        objConn = New connExecute(0)

        Try
            ' A failed connection step ends the handler before any rebuild.
            objConn.cmdConnection()
        Catch ex As Exception
            MessageBox.Show("Connect (ZK) Fail", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
        Try
            objConn.sqlStr = "ALTER INDEX [PK_WFM_Machine_1] ON [ZFM_Machine] REBUILD"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '----------------------------
        Try
            objConn.sqlStr = "ALTER INDEX [IX_ZFM_Machine] ON [ZFM_Machine] REBUILD"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '-------------------

        Try
            objConn.sqlStr = "ALTER INDEX [PK_WFP_CommanManchine] ON [ZFP_CommanManchine] REBUILD"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '------------------------------
        Try
            objConn.sqlStr = "ALTER INDEX [IX_ZFP_CommanManchine] ON [ZFP_CommanManchine] REBUILD"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '------------------------------

        Try
            objConn.sqlStr = "ALTER INDEX [PK_WFP_OpLogManchine] ON [ZFP_OpLogManchine] REBUILD"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '-----------------------------
        Try
            objConn.sqlStr = "ALTER INDEX [PK_WFP_Person] ON [ZFP_Person] REBUILD"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '-----------------------------
        Try
            objConn.sqlStr = "ALTER INDEX [IX_ZFP_Person] ON [ZFP_Person] REBUILD"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '-----------------------------
        Try
            objConn.sqlStr = "ALTER INDEX [PK_WFP_Person_Machine] ON [ZFP_Person_Machine] REBUILD"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '-----------------------------
        Try
            objConn.sqlStr = "ALTER INDEX [PK_WFP_PersonFinger] ON [ZFP_PersonFinger] REBUILD"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '-------------
        Try
            objConn.sqlStr = "ALTER INDEX [PK_ZFP_ShowPhoto_1] ON [ZFP_ShowPhoto] REBUILD"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        '-----------------------
        Try
            objConn.sqlStr = "ALTER INDEX [PK_WFP_TimeInOut] ON [ZFP_TimeInOut] REBUILD"
            objConn.cmdTxt()
            objConn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '-------------------
        objConn.Close()
        MessageBox.Show("ReIndex เรียบร้อย", "ข้อความ", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' When checked, inserts the HR tab at index 1 and loads its settings; when unchecked, removes
    ''' index 1. It relies on the tab being absent while unchecked and present while checked, as
    ''' Form1_Load sets it up. It does nothing while ckFormLoad is 1.
    ''' </summary>
    Private Sub ckDB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ckDB.CheckedChanged
        If ckFormLoad = 1 Then
            Exit Sub
        End If
        If ckDB.Checked = True Then
            TabControl1.TabPages.Insert(1, TabPage2)

            ' May switch to tab 1 and clear the HR boxes if the stored HR settings fail to
            ' connect.
            LoadRegistyHR()
            '-----------------------------------------
        Else
            TabControl1.TabPages.RemoveAt(1)

        End If
    End Sub

    ''' <summary>
    ''' Checks that the four HR boxes are filled, then tests the HR connection and server version.
    ''' Only then does it open frmCompany as a modal dialog.
    ''' </summary>
    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        If txtServerNameHR.Text.Trim = "" Or txtDBNameHR.Text.Trim = "" Or txtUserNameHR.Text.Trim = "" Or txtPWDHR.Text.Trim = "" Then
            MessageBox.Show("กรุณาตั้งค่าฐานข้อมูล HR", "ข้อความ", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Try


            ' sqlconHR is replaced with the typed values before the test, whatever its result.
            sqlconHR = "server=" & txtServerNameHR.Text & ";database=" & txtDBNameHR.Text & ";uid=" & txtUserNameHR.Text & ";pwd=" & txtPWDHR.Text
            Dim cn As SqlConnection
            cn = New SqlConnection(sqlconHR)
            cn.Open()
            Dim _cmd As SqlCommand
            _cmd = cn.CreateCommand
            _cmd.CommandText = "SELECT SERVERPROPERTY('ProductVersion') AS 'ProductVersion'"
            Dim ver As String = _cmd.ExecuteScalar & ""
            cn.Close()
            ' Applies the same version rule as Button3_Click: a major version below 10 stops here.
            If Val(ver) < 10 Then
                System.Windows.Forms.MessageBox.Show("ไม่สามารถใช้กับ SQL Server ที่ต่ำกว่า SQL 2008 ได้", "Alert", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            ' ShowDialog blocks until frmCompany closes.
            Dim frm As frmCompany = New frmCompany()
            frm.ShowDialog()


        Catch ex As Exception
            MessageBox.Show("กรุณาตั้งค่าฐานข้อมูล HR ก่อน", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same field check and connection test as Button8_Click, but ends with a success
    ''' message instead of opening a form.
    ''' </summary>
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        If txtServerNameHR.Text.Trim = "" Or txtDBNameHR.Text.Trim = "" Or txtUserNameHR.Text.Trim = "" Or txtPWDHR.Text.Trim = "" Then
            MessageBox.Show("กรุณาตั้งค่าฐานข้อมูล HR", "ข้อความ", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Try


            sqlconHR = "server=" & txtServerNameHR.Text & ";database=" & txtDBNameHR.Text & ";uid=" & txtUserNameHR.Text & ";pwd=" & txtPWDHR.Text
            Dim cn As SqlConnection
            cn = New SqlConnection(sqlconHR)
            cn.Open()
            Dim _cmd As SqlCommand
            _cmd = cn.CreateCommand
            _cmd.CommandText = "SELECT SERVERPROPERTY('ProductVersion') AS 'ProductVersion'"
            Dim ver As String = _cmd.ExecuteScalar & ""
            cn.Close()
            If Val(ver) < 10 Then
                System.Windows.Forms.MessageBox.Show("ไม่สามารถใช้กับ SQL Server ที่ต่ำกว่า SQL 2008 ได้", "Alert", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            MessageBox.Show("Connection (HR) Success", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("Connect (HR) Fail", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Saves the HR settings and public IP to the registry, then records a connection string in
    ''' PNM_ckCom inside the HR database. It inserts a first row there or updates all existing rows.
    ''' The registry is written before any database step, so it keeps the new values even when the
    ''' later steps fail.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        ' The public IP is required because it becomes the server part of the connection string
        ' stored below.
        If txtPubicIP.Text.Trim = "" Then
            MessageBox.Show("กรุณาใส่ ServerName PublicIP", "แจ้งเตือน", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtPubicIP.Focus()
            Exit Sub
        End If
        '-----------------------------------------------------------------------------------------------------
        Dim skey As RegistryKey
        skey = Registry.LocalMachine.CreateSubKey("Software\Tiger\HR")

        Dim S_Servername As String = Trim(txtServerNameHR.Text)
        Dim S_DatabaseName As String = Trim(txtDBNameHR.Text)
        Dim S_UserID As String = Trim(txtUserNameHR.Text)
        Dim S_Password As String = Trim(txtPWDHR.Text)
        Dim S_PublicIP As String = Trim(txtPubicIP.Text)
        If S_Password.Length > 0 Then
            Dim crypt As MyCrypt = New MyCrypt()
            S_Password = crypt.Encrypt(S_Password)
            S_Password = "#" & S_Password
        End If
        skey.SetValue("TypeDatabase", "1")
        skey.SetValue("ServerName", S_Servername)
        skey.SetValue("DatabaseName", S_DatabaseName)
        skey.SetValue("UserID", S_UserID)
        ' Stored as Password2, the name LoadRegistyHR reads; the '#' prefix marks it for
        ' decryption there.
        skey.SetValue("Password2", S_Password)
        skey.SetValue("ServerNamePublicIP", S_PublicIP)
        skey.Close()
        '------------------------------------------------------------------------------------------------------
        Dim sql As String = "server=" & txtPubicIP.Text & ";database=" & zkDatabase.Text & ";uid=" & txtUserNameHR.Text & ";pwd=" & txtPWDHR.Text
        Dim ds As New DataSet
        ' Passes adoConn as LoadRegistyZK read it or Button1_Click reset it.
        Dim cmData As New Mydata(adoConn, "")
        ' {0} is filled with the HR database name with each ']' doubled, so a name such as A]B
        ' becomes [A]]B] and stays one bracketed identifier.
        sqlStr = "select * from [{0}].[dbo].PNM_ckCom"
        Try
            ds.Tables("ckCom").Clear()
        Catch ex As Exception

        End Try

        ' Not inside a Try, so a failure to read PNM_ckCom leaves the handler with the registry
        ' already saved.
        cmData.GetDataset(ds, String.Format(sqlStr, S_DatabaseName.Replace("]", "]]")), "ckCom", False)
        ' With no row, one default row is inserted. Otherwise the UPDATE has no WHERE clause, so
        ' every row gets the new scanner text and connection string.
        If ds.Tables("ckCom").Rows.Count = 0 Then
            cmdsqlStr = " Insert into [{0}].[dbo].PNM_ckCom (ckCom,ckcomFingerScanner,IClockServerIP,IsUpdateCmb1,IsUpdateCmb2,IsUpdatePosition) values ('Standard','iClock(Tiger)','{1}',0,0,0)"
        Else
            cmdsqlStr = " Update [{0}].[dbo].PNM_ckCom set ckcomFingerScanner='iClock(Tiger)',IClockServerIP='{1}'"
        End If
        Dim myCmd As connExecute
        myCmd = New connExecute(0)
        ' The connection string goes in as a format argument, so braces in it stay as typed. A failed
        ' insert or update shows its error in place of the message below.
        Try
            ' The single quotes in sql are doubled so the string fits inside the '{1}' literal.
            myCmd.sqlStr = String.Format(cmdsqlStr, S_DatabaseName.Replace("]", "]]"), sql.Replace("'", "''"))
            myCmd.cmdConnection()
            myCmd.ExecuteNonQuery()
        Catch ex As Exception
            myCmd.Close()
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
        myCmd.Close()
        MessageBox.Show("บันทึกการติดตั้งค่า เรียบร้อย", "ข้อความ", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
End Class
