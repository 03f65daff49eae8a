<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.zkServer = New System.Windows.Forms.TextBox()
        Me.zkDatabase = New System.Windows.Forms.TextBox()
        Me.zkUser = New System.Windows.Forms.TextBox()
        Me.zkPWD = New System.Windows.Forms.TextBox()
        Me.ckDB = New System.Windows.Forms.CheckBox()
        Me.txt_Path_server = New System.Windows.Forms.TextBox()
        Me.txt_Path_Web = New System.Windows.Forms.TextBox()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtPubicIP = New System.Windows.Forms.TextBox()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.txtPWDHR = New System.Windows.Forms.TextBox()
        Me.txtUserNameHR = New System.Windows.Forms.TextBox()
        Me.txtDBNameHR = New System.Windows.Forms.TextBox()
        Me.txtServerNameHR = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label2.Location = New System.Drawing.Point(2, 42)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(84, 13)
        Me.Label2.TabIndex = 25
        Me.Label2.Text = "Database Name"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label1.Location = New System.Drawing.Point(2, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(69, 13)
        Me.Label1.TabIndex = 24
        Me.Label1.Text = "Server Name"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label4.Location = New System.Drawing.Point(2, 90)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(53, 13)
        Me.Label4.TabIndex = 27
        Me.Label4.Text = "Password"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label3.Location = New System.Drawing.Point(2, 66)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(43, 13)
        Me.Label3.TabIndex = 26
        Me.Label3.Text = "User ID"
        '
        'zkServer
        '
        Me.zkServer.Location = New System.Drawing.Point(131, 15)
        Me.zkServer.Name = "zkServer"
        Me.zkServer.Size = New System.Drawing.Size(229, 20)
        Me.zkServer.TabIndex = 0
        '
        'zkDatabase
        '
        Me.zkDatabase.Location = New System.Drawing.Point(131, 39)
        Me.zkDatabase.Name = "zkDatabase"
        Me.zkDatabase.Size = New System.Drawing.Size(229, 20)
        Me.zkDatabase.TabIndex = 1
        '
        'zkUser
        '
        Me.zkUser.Location = New System.Drawing.Point(131, 63)
        Me.zkUser.Name = "zkUser"
        Me.zkUser.Size = New System.Drawing.Size(229, 20)
        Me.zkUser.TabIndex = 2
        '
        'zkPWD
        '
        Me.zkPWD.Location = New System.Drawing.Point(131, 87)
        Me.zkPWD.Name = "zkPWD"
        Me.zkPWD.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.zkPWD.Size = New System.Drawing.Size(229, 20)
        Me.zkPWD.TabIndex = 3
        '
        'ckDB
        '
        Me.ckDB.AutoSize = True
        Me.ckDB.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ckDB.Location = New System.Drawing.Point(131, 111)
        Me.ckDB.Name = "ckDB"
        Me.ckDB.Size = New System.Drawing.Size(99, 17)
        Me.ckDB.TabIndex = 5
        Me.ckDB.Text = "Database Tiger"
        Me.ckDB.UseVisualStyleBackColor = True
        '
        'txt_Path_server
        '
        Me.txt_Path_server.Location = New System.Drawing.Point(131, 134)
        Me.txt_Path_server.Name = "txt_Path_server"
        Me.txt_Path_server.Size = New System.Drawing.Size(229, 20)
        Me.txt_Path_server.TabIndex = 6
        '
        'txt_Path_Web
        '
        Me.txt_Path_Web.Location = New System.Drawing.Point(131, 160)
        Me.txt_Path_Web.Name = "txt_Path_Web"
        Me.txt_Path_Web.Size = New System.Drawing.Size(229, 20)
        Me.txt_Path_Web.TabIndex = 7
        '
        'Button3
        '
        Me.Button3.BackColor = System.Drawing.Color.PapayaWhip
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Button3.Location = New System.Drawing.Point(208, 189)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(152, 40)
        Me.Button3.TabIndex = 8
        Me.Button3.Text = "ตรวจสอบการติดต่อฐานข้อมูล"
        Me.Button3.UseVisualStyleBackColor = False
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.PapayaWhip
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Button1.Location = New System.Drawing.Point(210, 235)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(72, 32)
        Me.Button1.TabIndex = 9
        Me.Button1.Text = "ตั้งค่า"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'Button2
        '
        Me.Button2.BackColor = System.Drawing.Color.PapayaWhip
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Button2.Location = New System.Drawing.Point(288, 235)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(72, 32)
        Me.Button2.TabIndex = 10
        Me.Button2.Text = "ปิด"
        Me.Button2.UseVisualStyleBackColor = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(2, 137)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(126, 13)
        Me.Label5.TabIndex = 28
        Me.Label5.Text = "ที่เก็บไฟล์รูปภาพ (Server)"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(2, 163)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(118, 13)
        Me.Label6.TabIndex = 29
        Me.Label6.Text = "ที่เก็บไฟล์รูปภาพ (Web)"
        '
        'Button4
        '
        Me.Button4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button4.Location = New System.Drawing.Point(6, 235)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(75, 32)
        Me.Button4.TabIndex = 30
        Me.Button4.Text = "Reindex"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(1, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(377, 299)
        Me.TabControl1.TabIndex = 31
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.Honeydew
        Me.TabPage1.Controls.Add(Me.Button4)
        Me.TabPage1.Controls.Add(Me.ckDB)
        Me.TabPage1.Controls.Add(Me.Label6)
        Me.TabPage1.Controls.Add(Me.zkPWD)
        Me.TabPage1.Controls.Add(Me.Button1)
        Me.TabPage1.Controls.Add(Me.zkUser)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.zkDatabase)
        Me.TabPage1.Controls.Add(Me.Button2)
        Me.TabPage1.Controls.Add(Me.zkServer)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.txt_Path_Web)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.Button3)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.txt_Path_server)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(369, 273)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "TigerWebServer"
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.SeaShell
        Me.TabPage2.Controls.Add(Me.Label11)
        Me.TabPage2.Controls.Add(Me.txtPubicIP)
        Me.TabPage2.Controls.Add(Me.Button8)
        Me.TabPage2.Controls.Add(Me.Button5)
        Me.TabPage2.Controls.Add(Me.Button6)
        Me.TabPage2.Controls.Add(Me.Button7)
        Me.TabPage2.Controls.Add(Me.txtPWDHR)
        Me.TabPage2.Controls.Add(Me.txtUserNameHR)
        Me.TabPage2.Controls.Add(Me.txtDBNameHR)
        Me.TabPage2.Controls.Add(Me.txtServerNameHR)
        Me.TabPage2.Controls.Add(Me.Label7)
        Me.TabPage2.Controls.Add(Me.Label8)
        Me.TabPage2.Controls.Add(Me.Label9)
        Me.TabPage2.Controls.Add(Me.Label10)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(369, 273)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "HR"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(2, 114)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(108, 13)
        Me.Label11.TabIndex = 41
        Me.Label11.Text = "ServerName PublicIP"
        '
        'txtPubicIP
        '
        Me.txtPubicIP.Location = New System.Drawing.Point(131, 114)
        Me.txtPubicIP.Name = "txtPubicIP"
        Me.txtPubicIP.Size = New System.Drawing.Size(229, 20)
        Me.txtPubicIP.TabIndex = 4
        '
        'Button8
        '
        Me.Button8.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button8.Location = New System.Drawing.Point(7, 227)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(118, 40)
        Me.Button8.TabIndex = 8
        Me.Button8.Text = "ส่งข้อมูลไป TigerWebServer"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.BackColor = System.Drawing.Color.PapayaWhip
        Me.Button5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button5.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Button5.Location = New System.Drawing.Point(210, 235)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(72, 32)
        Me.Button5.TabIndex = 6
        Me.Button5.Text = "ตั้งค่า"
        Me.Button5.UseVisualStyleBackColor = False
        '
        'Button6
        '
        Me.Button6.BackColor = System.Drawing.Color.PapayaWhip
        Me.Button6.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button6.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Button6.Location = New System.Drawing.Point(288, 235)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(72, 32)
        Me.Button6.TabIndex = 7
        Me.Button6.Text = "ปิด"
        Me.Button6.UseVisualStyleBackColor = False
        '
        'Button7
        '
        Me.Button7.BackColor = System.Drawing.Color.PapayaWhip
        Me.Button7.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button7.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Button7.Location = New System.Drawing.Point(208, 189)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(152, 40)
        Me.Button7.TabIndex = 5
        Me.Button7.Text = "ตรวจสอบการติดต่อฐานข้อมูล"
        Me.Button7.UseVisualStyleBackColor = False
        '
        'txtPWDHR
        '
        Me.txtPWDHR.Location = New System.Drawing.Point(131, 87)
        Me.txtPWDHR.Name = "txtPWDHR"
        Me.txtPWDHR.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPWDHR.Size = New System.Drawing.Size(229, 20)
        Me.txtPWDHR.TabIndex = 3
        '
        'txtUserNameHR
        '
        Me.txtUserNameHR.Location = New System.Drawing.Point(131, 63)
        Me.txtUserNameHR.Name = "txtUserNameHR"
        Me.txtUserNameHR.Size = New System.Drawing.Size(229, 20)
        Me.txtUserNameHR.TabIndex = 2
        '
        'txtDBNameHR
        '
        Me.txtDBNameHR.Location = New System.Drawing.Point(131, 39)
        Me.txtDBNameHR.Name = "txtDBNameHR"
        Me.txtDBNameHR.Size = New System.Drawing.Size(229, 20)
        Me.txtDBNameHR.TabIndex = 1
        '
        'txtServerNameHR
        '
        Me.txtServerNameHR.Location = New System.Drawing.Point(131, 15)
        Me.txtServerNameHR.Name = "txtServerNameHR"
        Me.txtServerNameHR.Size = New System.Drawing.Size(229, 20)
        Me.txtServerNameHR.TabIndex = 0
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label7.Location = New System.Drawing.Point(2, 42)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(84, 13)
        Me.Label7.TabIndex = 33
        Me.Label7.Text = "Database Name"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label8.Location = New System.Drawing.Point(2, 18)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(69, 13)
        Me.Label8.TabIndex = 32
        Me.Label8.Text = "Server Name"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label9.Location = New System.Drawing.Point(2, 90)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(53, 13)
        Me.Label9.TabIndex = 35
        Me.Label9.Text = "Password"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label10.Location = New System.Drawing.Point(2, 66)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(43, 13)
        Me.Label10.TabIndex = 34
        Me.Label10.Text = "User ID"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Honeydew
        Me.ClientSize = New System.Drawing.Size(390, 309)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ติดตั้งค่าฐานข้อมูล V 2.6"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents zkServer As System.Windows.Forms.TextBox
    Friend WithEvents zkDatabase As System.Windows.Forms.TextBox
    Friend WithEvents zkUser As System.Windows.Forms.TextBox
    Friend WithEvents zkPWD As System.Windows.Forms.TextBox
    Friend WithEvents ckDB As System.Windows.Forms.CheckBox
    Friend WithEvents txt_Path_server As System.Windows.Forms.TextBox
    Friend WithEvents txt_Path_Web As System.Windows.Forms.TextBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents txtPWDHR As System.Windows.Forms.TextBox
    Friend WithEvents txtUserNameHR As System.Windows.Forms.TextBox
    Friend WithEvents txtDBNameHR As System.Windows.Forms.TextBox
    Friend WithEvents txtServerNameHR As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents txtPubicIP As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label

End Class
