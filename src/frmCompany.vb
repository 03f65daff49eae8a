' A Windows form that lists companies in an editable grid and copies master data and employees
' from the HR database into the ZFM_/ZFP_ tables reached through connExecute. On load, connection
' settings are read from the registry, then the company table is filled into the grid. Button1
' first saves the grid edits, because the person query reads the saved ChkSendPersonToFingerScan
' flags. It then upserts three lookup tables and the flagged employees, and writes a per-row
' result log to a temporary text file.
Imports System
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports Janus
Imports Janus.Windows
Imports Janus.Windows.GridEX
Imports Janus.Windows.GridEX.EditControls
Imports System.Data
Imports System.Data.SqlClient
Imports LormeNo.ModulClass
Imports System.Threading.Thread
Imports Microsoft.Win32
Imports LormeNo.connExecute
Public Class frmCompany

    ''' <summary>
    ''' Filled by LoadRegisHR from the registry. Only databaseName is used later, as the [{0}]
    ''' database prefix in the SQL strings.
    ''' </summary>
    Dim serverName As String
    Dim databaseName As String
    Dim userName As String
    Dim password As String
    Dim TPassword As String
    ''' <summary>
    ''' da runs the person query in Button1, and daCompany loads and saves the company grid, both
    ''' through ds or dsPerson.
    ''' </summary>
    Dim da As New Mydata(adoConn, "")
    Dim daCompany As New Mydata(adoConn, "")
    Dim ds As New DataSet
    Private Sub frmCompany_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadRegisHR()
        GetCompany()

    End Sub
    Sub LoadRegisHR()
        Dim ss As Microsoft.Win32.RegistryKey
        Try
            ' PROCESSOR_ARCHITEW6432 is set only for a 32-bit process on a 64-bit OS, so it takes
            ' priority over PROCESSOR_ARCHITECTURE. Appending "" turns a missing variable into an
            ' empty string.
            Dim OS As String = Environment.GetEnvironmentVariable("PROCESSOR_ARCHITEW6432") & ""
            If OS = "" Then
                OS = Environment.GetEnvironmentVariable("PROCESSOR_ARCHITECTURE") & ""
            End If
            ' "x86" contains "86" and uses the native key, while "AMD64" contains "64" and uses
            ' the Wow6432Node key.
            If OS.IndexOf("86") > -1 OrElse OS = "" Then
                ss = Registry.LocalMachine.OpenSubKey("Software\Tiger\HR")
            ElseIf OS.IndexOf("64") > -1 Then
                ss = Registry.LocalMachine.OpenSubKey("Software\Wow6432Node\Tiger\HR")
            End If
        Catch ex As Exception

        End Try

        serverName = ss.GetValue("ServerName")
        databaseName = ss.GetValue("DatabaseName")
        userName = ss.GetValue("UserID")
        ' When Password is empty, Password2 is used instead. In either value, a leading "#" means
        ' the rest is encrypted: "#abc" becomes Decrypt("abc").
        If ss.GetValue("Password") & "" = "" Then
            Dim my As New MyCrypt()
            TPassword = ss.GetValue("Password2") & ""
            If TPassword.StartsWith("#") AndAlso TPassword.Length > 0 Then
                TPassword = TPassword.Substring(1)
                TPassword = my.Decrypt(TPassword, "YOUR_CRYPT_KEY")
            End If
            password = TPassword
        Else
            password = ss.GetValue("Password")
            If password.StartsWith("#") AndAlso password.Length > 0 Then
                Dim my As New MyCrypt()
                password = password.Substring(1)
                password = my.Decrypt(password, "YOUR_CRYPT_KEY")
            End If
        End If
        ' Reads DatabaseName again, giving the same value as at the start of the method.
        databaseName = ss.GetValue("DatabaseName")
        ss.Close()

    End Sub
    Sub GetCompany()
        ' {0} is replaced with the registry database name. The name column joins the code and Thai
        ' name with a space for display.
        sqlStr = "select ID_Company,Company_Code + ' ' + Company_NameT as name,ChkSendPersonToFingerScan,Company_NameT,Company_NameE,Company_Code from [{0}].[dbo].com_company"
        Try
            ' Clears any previous rows so the refill does not append duplicates. On first load the
            ' table does not exist yet, and the exception is ignored.
            ds.Tables("com_company").Clear()
        Catch ex As Exception

        End Try
        daCompany.GetDataset(ds, String.Format(sqlStr, databaseName), "com_company", False)
        grd_Detail.DataSource = ds.Tables("com_company")
    End Sub
    ''' <summary>
    ''' Enter commits the cell edit into the DataTable and writes the changes back through
    ''' daCompany. It then reloads the table so the grid shows what the database now holds.
    ''' </summary>
    Private Sub grd_Detail_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grd_Detail.KeyUp
        If e.KeyCode = Keys.Enter Then
            grd_Detail.UpdateData()

            daCompany.Update(ds, "com_company")
            Me.BindingContext(ds).EndCurrentEdit()
            GetCompany()
        End If
    End Sub
    ''' <summary>
    ''' Placeholders {0}–{10} follow the argument order used in Button1: PersonID, six quoted text
    ''' fields, then four numeric IDs. privilege_, TZ and group_ are fixed constants.
    ''' </summary>
    Dim strInsert = "INSERT INTO ZFP_Person(PersonID,PersonCode,PersonCardID,FnameT,LnameT,FnameE,LnameE,privilege_,TZ,Cmb1ID,Cmb2ID,PositionID,CompanyID,group_) VALUES({0},'{1}','{2}','{3}','{4}','{5}','{6}',0,'0001000000000000',{7},{8},{9},{10},1) "
    ''' <summary>
    ''' Uses the same argument order as strInsert, so both calls pass identical arguments. PersonID
    ''' ({0}) appears only in the WHERE clause.
    ''' </summary>
    Dim strUpdate = "Update ZFP_Person set PersonCode='{1}',PersonCardID='{2}',FnameT='{3}',LnameT='{4}',FnameE='{5}',LnameE='{6}',Cmb1ID={7},Cmb2ID={8},PositionID={9},CompanyID={10} where PersonID={0} "

    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a quoted SQL literal, for example O'Neil
    ''' becomes O''Neil. Concatenating with "" turns Nothing or DBNull into an empty string.
    ''' </summary>
    Private Function SqlText(ByVal value As Object) As String
        Return CStr(value & "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Asks for confirmation, with No as the default button, and stops on No.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If MessageBox.Show("คุณต้องการส่งพนักงานไปที่ฐานข้อมูล DalsaLor ใช่หรือไม่ ?", "ข้อความ", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then Exit Sub
        grd_Detail.UpdateData()

        ' Company flags are saved before syncing, so the person query below sees the latest
        ' ChkSendPersonToFingerScan values.
        daCompany.Update(ds, "com_company")
        Me.BindingContext(ds).EndCurrentEdit()
        GetCompany()

        Dim dt As New System.Data.DataTable
        Dim cn As New System.Data.SqlClient.SqlConnection(sqlconHR)
        ' PNM_ckCom acts only as a gate: the three lookup-table syncs run only when it has at
        ' least one row.
        Dim da1 As New System.Data.SqlClient.SqlDataAdapter("SELECT * FROM PNM_ckCom", cn)
        da1.Fill(dt)
        Dim con1 As New connExecute(0)
        con1.cmdConnection()
        If cn.State = ConnectionState.Closed Then cn.Open()
        If dt.Rows.Count > 0 Then
            Dim da2 As New System.Data.SqlClient.SqlDataAdapter("SELECT * FROM PNM_Cmb1", cn)
            Dim dt2 As New System.Data.DataTable
            da2.Fill(dt2)
            If dt2.Rows.Count > 0 Then
                ' Upsert per row. An empty scalar result means the ID is missing in ZFM_Cmb1, so
                ' the row is inserted; otherwise it is updated. Val makes a non-numeric ID 0.
                ' Errors on single rows are ignored so the loop continues.
                For Each d As DataRow In dt2.Rows

                    sqlStr = " SELECT Cmb1ID From  ZFM_Cmb1  Where Cmb1ID = " & Val(d("Cmb1ID") & "") & " "
                    con1.sqlStr = sqlStr
                    con1.cmdTxt()

                    Dim obj As String
                    obj = con1.ExecuteScalar("", Nothing)

                    If obj = "" Then
                        cmdsqlStr = " insert into ZFM_Cmb1(Cmb1ID,Cmb1Code,Cmb1NameT,Cmb1NameE) values(" & Val(d("Cmb1ID") & "") & ",'" & SqlText(d("Cmb1Code")) & "','" & SqlText(d("Cmb1NameT")) & "','" & SqlText(d("Cmb1NameE")) & "') "

                        con1.sqlStr = cmdsqlStr
                        con1.cmdTxt()

                        Try
                            con1.ExecuteNonQuery()
                        Catch ex As Exception

                        End Try
                    Else
                        cmdsqlStr = "update ZFM_Cmb1 set Cmb1Code='" & SqlText(d("Cmb1Code")) & "',Cmb1NameT='" & SqlText(d("Cmb1NameT")) & "',Cmb1NameE='" & SqlText(d("Cmb1NameE")) & "' where Cmb1ID=" & Val(d("Cmb1ID") & "") & " "

                        con1.sqlStr = cmdsqlStr
                        con1.cmdTxt()

                        Try
                            con1.ExecuteNonQuery()
                        Catch ex As Exception

                        End Try
                    End If

                Next

                ' After the upsert, removes target rows whose ID no longer exists in the source
                ' table of the registry database, so ZFM_Cmb1 ends up mirroring PNM_Cmb1.
                con1.sqlStr = String.Format("delete from ZFM_Cmb1 where not exists(select * from [{0}].dbo.PNM_Cmb1 a where ZFM_Cmb1.Cmb1ID=a.Cmb1ID)", databaseName)
                con1.cmdTxt()
                Try
                    con1.ExecuteNonQuery()
                Catch ex As Exception

                End Try
            End If
            Dim da3 As New System.Data.SqlClient.SqlDataAdapter("SELECT * FROM PNM_Cmb2", cn)
            Dim dt3 As New System.Data.DataTable
            da3.Fill(dt3)
            If dt3.Rows.Count > 0 Then
                ' Same upsert-then-delete pattern as Cmb1, applied to ZFM_Cmb2.
                For Each d As DataRow In dt3.Rows

                    sqlStr = " SELECT Cmb2ID From  ZFM_Cmb2  Where Cmb2ID = " & Val(d("Cmb2ID") & "") & " "
                    con1.sqlStr = sqlStr
                    con1.cmdTxt()

                    Dim obj As String
                    obj = con1.ExecuteScalar("", Nothing)

                    If obj = "" Then
                        cmdsqlStr = " insert into ZFM_Cmb2(Cmb2ID,Cmb2Code,Cmb2NameT,Cmb2NameE) values(" & Val(d("Cmb2ID") & "") & ",'" & SqlText(d("Cmb2Code")) & "','" & SqlText(d("Cmb2NameT")) & "','" & SqlText(d("Cmb2NameE")) & "') "

                        con1.sqlStr = cmdsqlStr
                        con1.cmdTxt()

                        Try
                            con1.ExecuteNonQuery()
                        Catch ex As Exception

                        End Try
                    Else
                        cmdsqlStr = "update ZFM_Cmb2 set Cmb2Code='" & SqlText(d("Cmb2Code")) & "',Cmb2NameT='" & SqlText(d("Cmb2NameT")) & "',Cmb2NameE='" & SqlText(d("Cmb2NameE")) & "' where Cmb2ID=" & Val(d("Cmb2ID") & "") & " "

                        con1.sqlStr = cmdsqlStr
                        con1.cmdTxt()

                        Try
                            con1.ExecuteNonQuery()
                        Catch ex As Exception

                        End Try
                    End If

                Next

                con1.sqlStr = String.Format("delete from ZFM_Cmb2 where not exists(select * from [{0}].dbo.PNM_Cmb2 a where ZFM_Cmb2.Cmb2ID=a.Cmb2ID)", databaseName)
                con1.cmdTxt()
                Try
                    con1.ExecuteNonQuery()
                Catch ex As Exception

                End Try
            End If
            Dim da4 As New System.Data.SqlClient.SqlDataAdapter("SELECT * FROM PNM_Position", cn)
            Dim dt4 As New System.Data.DataTable
            da4.Fill(dt4)
            If dt4.Rows.Count > 0 Then
                ' Same pattern again, for positions.
                For Each d As DataRow In dt4.Rows

                    sqlStr = " select PositionID From  ZFM_Position  Where PositionID = " & Val(d("PositionID") & "") & " "

                    con1.sqlStr = sqlStr
                    con1.cmdTxt()

                    Dim obj As String
                    obj = con1.ExecuteScalar("", Nothing)

                    If obj = "" Then
                        cmdsqlStr = " insert into ZFM_Position(PositionID,PositionCode,PositionNameT,PositionNameE) values(" & Val(d("PositionID") & "") & ",'" & SqlText(d("PositionCode")) & "','" & SqlText(d("PositionNameT")) & "','" & SqlText(d("PositionNameE")) & "') "

                        con1.sqlStr = cmdsqlStr
                        con1.cmdTxt()

                        Try
                            con1.ExecuteNonQuery()
                        Catch ex As Exception

                        End Try
                    Else
                        cmdsqlStr = "update ZFM_Position set PositionCode='" & SqlText(d("PositionCode")) & "',PositionNameT='" & SqlText(d("PositionNameT")) & "',PositionNameE='" & SqlText(d("PositionNameE")) & "' where PositionID=" & Val(d("PositionID") & "") & " "

                        con1.sqlStr = cmdsqlStr
                        con1.cmdTxt()

                        Try
                            con1.ExecuteNonQuery()
                        Catch ex As Exception

                        End Try
                    End If

                Next

                con1.sqlStr = String.Format("delete from ZFM_Position where not exists(select * from [{0}].dbo.PNM_Position a where ZFM_Position.PositionID=a.PositionID)", databaseName)
                con1.cmdTxt()
                Try
                    con1.ExecuteNonQuery()
                Catch ex As Exception

                End Try
            End If
        End If
        ' Closes only the HR connection. con1 stays open for the person sync and is closed at the
        ' end of this method.
        cn.Close()
        Dim msg As String = ""


        Dim dsPerson As New DataSet
        Dim sb As New StringBuilder
        Dim FileName As String

        ' Selects people with Resignstatus=1, chkDeletePerson=1 and a non-empty card ID, whose
        ' company has ChkSendPersonToFingerScan=1 in the company grid.
        Dim sqlPerson As String = "select PersonID,PersonCode,PersonCardID,FnameT,LnameT,FnameE,LnameE,Cmb1ID,Cmb2ID,PositionID,CompanyID from [{0}].[dbo].pnt_person a Where (a.Resignstatus=1 and a.chkDeletePerson=1 and a.PersonCardID<>'')and exists (select * from [{0}].[dbo].COM_Company b where ChkSendPersonToFingerScan=1 and a.CompanyID = b.ID_Company)"
        Try
            dsPerson.Tables("Person").Clear()
        Catch ex As Exception

        End Try

        da.GetDataset(dsPerson, String.Format(sqlPerson, databaseName), "Person", False)
        ' CSV header for the log. Its column order matches the line written for each person below.
        sb.AppendLine("**************status,PersonID,PersonCode,PersonCardID,FnameT,LnameT,FnameE,LnameE,Cmb1ID,Cmb2ID,PositionID,CompanyID******************")
        For Each d In dsPerson.Tables("person").Rows
            msg = ""
            Dim PersonCardID As String = d("PersonCardID") & ""
            ' The query already excludes '' card IDs, but a value made only of spaces passes it.
            ' Trim catches that case, and the person is logged as an error without being sent.
            If PersonCardID.Trim = "" Then
                msg = "Error not have personcardid "
            Else
                sqlStr = " select Personid From ZFP_Person Where PersonID =" & Val(d("PersonID") & "") & ""
                con1.sqlStr = sqlStr
                con1.cmdTxt()

                Dim obj As String
                obj = con1.ExecuteScalar("", Nothing)
                con1.SqlParameterClear()
                ' An empty result means PersonID is not in ZFP_Person yet. The log status becomes
                ' ADD, UPDATE, or the exception message.
                If obj = "" Then
                    con1.sqlStr = String.Format(strInsert, d("PersonID"), SqlText(d("PersonCode")), SqlText(PersonCardID), SqlText(d("FnameT")), SqlText(d("LnameT")), SqlText(d("FnameE")), SqlText(d("LnameE")), Val(d("Cmb1ID") & ""), Val(d("Cmb2ID") & ""), Val(d("PositionID") & ""), Val(d("CompanyID") & ""))
                    con1.cmdTxt()
                    Try
                        con1.ExecuteNonQuery()
                        msg = "ADD"
                    Catch ex As Exception
                        msg = "Error : " & ex.Message
                    End Try
                Else
                    con1.sqlStr = String.Format(strUpdate, d("PersonID"), SqlText(d("PersonCode")), SqlText(PersonCardID), SqlText(d("FnameT")), SqlText(d("LnameT")), SqlText(d("FnameE")), SqlText(d("LnameE")), Val(d("Cmb1ID") & ""), Val(d("Cmb2ID") & ""), Val(d("PositionID") & ""), Val(d("CompanyID") & ""))
                    con1.cmdTxt()
                    Try
                        con1.ExecuteNonQuery()
                        msg = "UPDATE"
                    Catch ex As Exception
                        msg = "Error : " & ex.Message
                    End Try
                End If
            End If
            ' One log line per person, with the status first. Field values are written as they
            ' are, without quoting.
            sb.AppendLine(msg & "," & d("PersonID") & "," & d("PersonCode") & "," & PersonCardID & "," & d("FnameT") & "," & d("LnameT") & "," & d("FnameE") & "," & d("LnameE") & "," & d("Cmb1ID") & "," & d("Cmb2ID") & "," & d("PositionID") & "," & d("CompanyID"))
        Next
        MsgBox("ส่งข้อมูลเข้า DalsaLor เรียบร้อย", MsgBoxStyle.Information)
        ' GetTempFileName creates an empty .tmp file. ChangeExtension gives a sibling .txt path,
        ' which AppendAllText then creates.
        FileName = System.IO.Path.GetTempFileName
        FileName = System.IO.Path.ChangeExtension(FileName, ".txt")
        Try
            System.IO.File.AppendAllText(FileName, sb.ToString, System.Text.Encoding.UTF8)
            ' Waits briefly before Process.Start opens the .txt file in the program associated
            ' with that extension.
            System.Threading.Thread.Sleep(500)

            System.Diagnostics.Process.Start(FileName)
        Catch ex As Exception
            ' If the log cannot be written or opened, the sync is already complete. Only the
            ' message, con1.Close and the early exit remain.
            MsgBox("สร้าง LogFile ไม่ได้เพราะ " & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
            con1.Close()
            Exit Sub
        End Try

        con1.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub grd_Detail_FormattingRow(ByVal sender As System.Object, ByVal e As Janus.Windows.GridEX.RowLoadEventArgs) Handles grd_Detail.FormattingRow

    End Sub
End Class
