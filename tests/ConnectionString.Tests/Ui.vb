Imports System.Data.SqlClient
Imports System.Reflection
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the program's forms as a user does, and reaches the SQL Server stand-ins that
''' tests/run.sh starts: one on port 14330 and one on 14331 that answers version 9.
''' </summary>
Module Ui
    Public Const Server As String = "127.0.0.1,14330"
    Public Const OldServer As String = "127.0.0.1,14331"
    Public Const User As String = "sa"
    Public Const Password As String = "Secret1"

    ''' <summary>
    ''' Runs action. Each message box that it shows is recorded as "caption|text" and answered
    ''' with the next of answers (a button's text), else closed; any other form that opens is
    ''' handed to onForm.
    ''' </summary>
    Public Function Run(ByVal action As Action, Optional ByVal answers() As String = Nothing, Optional ByVal onForm As Action(Of Form) = Nothing) As List(Of String)
        Dim shown As New List(Of String)
        Dim pending As New Queue(Of String)(If(answers, New String() {}))
        Dim known As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form)())
        Dim failure As Exception = Nothing
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    If known.Contains(f) OrElse Not f.Visible Then Continue For
                    known.Add(f)
                    timer.Stop()
                    Try
                        If f.GetType().FullName = "System.Windows.Forms.MessageBox+MessageBoxForm" Then
                            shown.Add(f.Text & "|" & String.Join(" ", f.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) x.GetValue(f))))
                            Dim answer As String = If(pending.Count > 0, pending.Dequeue(), "")
                            Dim button As Button = f.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = answer)
                            If button IsNot Nothing Then button.PerformClick() Else f.Close()
                        ElseIf onForm IsNot Nothing Then
                            onForm(f)
                        End If
                    Catch ex As Exception
                        failure = ex
                        f.Close()
                    Finally
                        timer.Start()
                    End Try
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        If failure IsNot Nothing Then Throw New Exception("Failed in " & failure.TargetSite.Name, failure)
        Return shown
    End Function

    ''' <summary>A machine with no saved settings: no registry keys and empty globals.</summary>
    Public Sub ForgetSettings()
        Registry.LocalMachine.DeleteSubKeyTree("Software\Tiger", False)
        LormeNo.sqlcon = "" : LormeNo.sqlconHR = ""
        LormeNo.TSVName = "" : LormeNo.TDBName = "" : LormeNo.TUID = "" : LormeNo.TPW = ""
    End Sub

    ''' <summary>Opens Form1 and returns it with the message boxes that its Load showed.</summary>
    Public Function OpenForm1(ByRef shown As List(Of String)) As Form1
        Dim form As New Form1
        shown = Run(Sub() form.Show())
        Return form
    End Function

    ''' <summary>Types the attendance settings and tests them with Button3, as a user does before saving.</summary>
    Public Function Connect(ByVal form As Form1, ByVal database As String, Optional ByVal server As String = Ui.Server, Optional ByVal pwd As String = Ui.Password) As List(Of String)
        form.TabControl1.SelectedIndex = 0
        form.zkServer.Text = server
        form.zkDatabase.Text = database
        form.zkUser.Text = User
        form.zkPWD.Text = pwd
        Return Run(Sub() form.Button3.PerformClick())
    End Function

    ''' <summary>Ticks ckDB, shows the HR tab and types the HR settings.</summary>
    Public Sub TypeHR(ByVal form As Form1, ByVal database As String, ByVal publicIP As String)
        If Not form.ckDB.Checked Then Run(Sub() form.ckDB.Checked = True)
        form.TabControl1.SelectedIndex = 1
        form.txtServerNameHR.Text = Server
        form.txtDBNameHR.Text = database
        form.txtUserNameHR.Text = User
        form.txtPWDHR.Text = Password
        form.txtPubicIP.Text = publicIP
    End Sub

    ''' <summary>Runs one statement on the stand-in, its values passed as @p0, @p1 ...; returns the first value.</summary>
    Public Function Sql(ByVal database As String, ByVal statement As String, ByVal ParamArray values() As Object) As Object
        Using cn As New SqlConnection("server=" & Server & ";database=" & database & ";uid=" & User & ";pwd=" & Password)
            cn.Open()
            Dim cmd As New SqlCommand(statement, cn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function
End Module
