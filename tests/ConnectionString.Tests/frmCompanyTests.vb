' Tests frmCompany by driving Form1 the way a user would before opening the sending window.
' OpenFrmCompany first clears saved settings, then tests the attendance connection, optionally
' presses Button1, saves the HR settings and presses Button8. Each test's act callback runs on the
' new window while Button8's click is still in progress. Tests seed tables through Sql and then
' check the grid, the database rows and the .txt logs in the temp folder. The tests share the
' registry, module globals and databases, and they rely on test parallelization being disabled.
Imports System.IO
Imports System.Reflection

''' <summary>frmCompany, the sending window, opened from Form1 as a user opens it.</summary>
Public Class frmCompanyTests

    ''' <summary>Tests the attendance settings, saves the HR settings with Button5 and opens frmCompany with Button8; act runs on it.</summary>
    Private Sub OpenFrmCompany(ByVal hr As String, ByVal attendance As String, ByVal setUp As Boolean, ByVal act As Action(Of frmCompany))
        ' Clearing settings first keeps settings saved by an earlier test from leaking into this
        ' one.
        ForgetSettings()
        ' The message boxes shown during Load are thrown away.
        Dim form As Form1 = OpenForm1(Nothing)
        ' No answers are queued, so every box that Button3 shows is closed.
        Connect(form, attendance)
        If setUp Then Run(Sub() form.Button1.PerformClick())
        TypeHR(form, hr, "hr-public")
        Run(Sub() form.Button5.PerformClick())
        ' The flag is set only if the timer inside Run actually finds a new visible form during
        ' the click.
        Dim opened As Boolean = False
        Run(Sub() form.Button8.PerformClick(), onForm:=Sub(f)
                                                          opened = True
                                                          ' If an assertion fails here, Run catches it, closes
                                                          ' the form and rethrows it as "Failed in ...".
                                                          act(CType(f, frmCompany))
                                                          ' Closing the form after act lets Button8's click
                                                          ' finish, so Run can return.
                                                          f.Close()
                                                      End Sub)
        ' This check stops a test from passing silently when the window never opened and act never
        ' ran.
        Assert.True(opened)
        form.Close()
    End Sub

    ''' <summary>
    ''' CType throws if the grid is bound to anything other than a DataTable.
    ''' </summary>
    Private Shared Function Companies(ByVal f As frmCompany) As DataTable
        Return CType(f.grd_Detail.DataSource, DataTable)
    End Function

    <Fact>
    Public Sub OpenListsTheHRCompanies()
        Sql("HR", "delete from com_company")
        ' The insert has no column list, so its five values must match com_company's column order.
        Sql("HR", "insert into com_company values (@p0, @p1, @p2, @p3, @p4)", 7, "07", "บริษัท", "Company", False)
        Dim names As String() = Nothing
        OpenFrmCompany("HR", "TA", False, Sub(f) names = Companies(f).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("name"))).ToArray())
        ' The grid's name joins the code and the first name with a space, so "07" and "บริษัท"
        ' become "07 บริษัท"; the fourth value does not appear.
        Assert.Equal({"07 บริษัท"}, names)
    End Sub

    <Fact>
    Public Sub TickingACompanyAndPressingEnterSavesItAndReloads()
        Sql("HR", "delete from com_company")
        Sql("HR", "insert into com_company values (@p0, @p1, @p2, @p3, @p4)", 7, "07", "บริษัท", "Company", False)
        Sql("HR", "insert into com_company values (@p0, @p1, @p2, @p3, @p4)", 8, "08", "Other", Nothing, False)
        Dim shown As String() = Nothing
        OpenFrmCompany("HR", "TA", False,
            Sub(f)
                Dim grid As Janus.Windows.GridEX.GridEX = f.grd_Detail
                grid.CurrentCell = grid.Rows(0).Cells("ChkSendPersonToFingerScan")
                grid.CurrentCell.Value = True
                ' OnKeyUp is protected, so it is called by reflection to act like releasing Enter
                ' on the ticked cell.
                GetType(Control).GetMethod("OnKeyUp", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(grid, {New KeyEventArgs(Keys.Enter)})
                ' The rows are read after the reload, skipping the new-row placeholder, as
                ' "name|flag".
                shown = grid.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) String.Join("|", r.Cells("name").Value, r.Cells("ChkSendPersonToFingerScan").Value)).ToArray()
            End Sub)
        Assert.Equal(True, Sql("HR", "select ChkSendPersonToFingerScan from com_company where ID_Company = 7"))
        Assert.Equal(False, Sql("HR", "select ChkSendPersonToFingerScan from com_company where ID_Company = 8"))
        Assert.Equal({"07 บริษัท|True", "08 Other|False"}, shown)
    End Sub

    ''' <summary>The send logs written since the given time, oldest first.</summary>
    Private Shared Function Logs(ByVal since As DateTime) As String()
        ' The files are filtered by write time and sorted ascending, so index 0 is the first send.
        Return New DirectoryInfo(Path.GetTempPath()).GetFiles("*.txt").Where(Function(x) x.LastWriteTime >= since).OrderBy(Function(x) x.LastWriteTime).Select(Function(x) File.ReadAllText(x.FullName)).ToArray()
    End Function

    <Fact>
    Public Sub SendAsksFirstThenSyncsTheLookupsAndSendsThePersonsWithALog()
        For Each table As String In {"PNM_Cmb1", "PNM_Cmb2", "PNM_Position", "com_company", "pnt_person"}
            Sql("HRSEND", "delete from " & table)
        Next
        Sql("HRSEND", "insert into PNM_Cmb1 values (@p0, @p1, @p2, @p3)", 1, "C1", "ฝ่าย 1", "Section 1")
        Sql("HRSEND", "insert into PNM_Cmb1 values (@p0, @p1, @p2, @p3)", 2, "C2", "ฝ่าย 2", "Section 2")
        Sql("HRSEND", "insert into PNM_Cmb2 values (@p0, @p1, @p2, @p3)", 5, "D5", "แผนก", "Department")
        Sql("HRSEND", "insert into PNM_Position values (@p0, @p1, @p2, @p3)", 9, "P9", "ตำแหน่ง", "Position")
        Sql("HRSEND", "insert into com_company values (@p0, @p1, @p2, @p3, @p4)", 1, "01", "A", "A", True)
        Sql("HRSEND", "insert into com_company values (@p0, @p1, @p2, @p3, @p4)", 2, "02", "B", "B", False)
        Dim person As String = "insert into pnt_person values (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12)"
        Sql("HRSEND", person, 100, "P100", "0100", "สมชาย", "O'Brien", "Somchai", "Jaidee", 2, 5, 9, 1, 1, 1)
        ' Person 101 has a card number of spaces, person 102 points at unticked company 2, and
        ' person 103 has 0 where the others have 1.
        Sql("HRSEND", person, 101, "P101", "   ", "Blank", "Card", "Blank", "Card", 1, 5, 9, 1, 1, 1)
        Sql("HRSEND", person, 102, "P102", "0102", "Other", "Company", "Other", "Company", 1, 5, 9, 2, 1, 1)
        Sql("HRSEND", person, 103, "P103", "0103", "Resigned", "Person", "Resigned", "Person", 1, 5, 9, 1, 0, 1)
        ' Going back one second means a log written in the starting second still passes the >=
        ' filter.
        Dim started As DateTime = DateTime.Now.AddSeconds(-1)
        Dim asked As List(Of String) = Nothing

        OpenFrmCompany("HRSEND", "SEND", True,
            Sub(f)
                Sql("SEND", "insert into ZFM_Cmb1 values (@p0, @p1, @p2, @p3)", 3, "old", "old", "old")
                ' Answering No must send nothing, which the next two counts check.
                asked = Run(Sub() f.Button1.PerformClick(), {"No"})
                Assert.Equal(0, CInt(Sql("SEND", "select count(*) from ZFP_Person")))
                Assert.Equal(2, CInt(Sql("SEND", "select count(*) from ZFM_Cmb1")))

                Run(Sub() f.Button1.PerformClick(), {"Yes"})
                ' Changing the HR side between the two sends makes the second send log an UPDATE
                ' instead of an ADD.
                Sql("HRSEND", "update pnt_person set FnameE = @p0 where PersonID = 100", "Somsak")
                Run(Sub() f.Button1.PerformClick(), {"Yes"})
            End Sub)
        Assert.Equal("ข้อความ", asked.First().Split("|"c)(0))
        ' With a count of 2, a minimum of 1 and a maximum of 2 prove that the earlier row 3 was
        ' removed.
        Assert.Equal("1,2", String.Join(",", {Sql("SEND", "select min(Cmb1ID) from ZFM_Cmb1"), Sql("SEND", "select max(Cmb1ID) from ZFM_Cmb1")}))
        Assert.Equal(2, CInt(Sql("SEND", "select count(*) from ZFM_Cmb1")))
        Assert.Equal("ฝ่าย 1", Sql("SEND", "select Cmb1NameT from ZFM_Cmb1 where Cmb1ID = 1"))
        Assert.Equal("แผนก", Sql("SEND", "select Cmb2NameT from ZFM_Cmb2 where Cmb2ID = 5"))
        Assert.Equal("ตำแหน่ง", Sql("SEND", "select PositionNameT from ZFM_Position where PositionID = 9"))
        Assert.Equal(1, CInt(Sql("SEND", "select count(*) from ZFP_Person")))
        ' The apostrophe in O'Brien has to survive the send unchanged.
        Assert.Equal("O'Brien|Somsak|2", Sql("SEND", "select LnameT + '|' + FnameE + '|' + CONVERT(varchar, Cmb1ID) from ZFP_Person where PersonID = 100"))
        Dim sent() As String = Logs(started)
        ' The No answer wrote no log, so exactly two logs are expected, one from each Yes.
        Assert.Equal(2, sent.Length)
        Assert.Contains("ADD,100,P100,0100,สมชาย,O'Brien,Somchai,Jaidee,2,5,9,1", sent(0))
        Dim text As String = sent(1)
        Assert.Contains("UPDATE,100,P100,0100,สมชาย,O'Brien,Somsak,Jaidee,2,5,9,1", text)
        Assert.Contains("Error not have personcardid ,101", text)
        ' The IDs are wrapped in commas so they are not matched inside other numbers such as 0102.
        Assert.DoesNotContain(",102,", text)
        Assert.DoesNotContain(",103,", text)
    End Sub
End Class
