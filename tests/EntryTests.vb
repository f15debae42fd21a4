Imports WindowsApplication1

''' <summary>ВВОД ДАННЫХ: STAT_VV (status grid), STAT_VVOD (one table), its menus, Form_vv_1_gr (tests/data/entry).</summary>
Public Class EntryTests
    Private Shared Function OpenVV() As STAT_VV
        TestEnv.StartStat()
        Dim vv = WindowsApplication1.My.MyProject.Forms.STAT_VV
        vv.Show()
        Application.DoEvents()
        vv.Combo_FFF.Text = "001"
        Application.DoEvents()
        Return vv
    End Function

    <Fact>
    Public Sub Explore6()
        Dim dir = TestEnv.Prepare("entry")
        Dim log As New List(Of String)
        TestEnv.RunUi(Sub()
                          Dim vv = OpenVV()
                          log.Add("summ " & vv.Menu_S.Enabled & vv.Menu_Summ.Enabled & vv.Menu_SummV.Enabled)
                          vv.Menu_Summ.PerformClick()
                          log.Add(String.Join(",", TestEnv.Messages)) : TestEnv.Messages.Clear()
                          vv.Menu_SummV.PerformClick()
                          log.Add(String.Join(",", TestEnv.Messages)) : TestEnv.Messages.Clear()
                          vv.Menu_Arch.PerformClick()
                          log.Add(String.Join(",", TestEnv.Messages)) : TestEnv.Messages.Clear()
                          File.WriteAllText(Path.Combine(dir, "DAT", "DAT_2412.001", "2.02"), "PR_!!" & vbCrLf & "! 0000 001 02 24 12 2" & vbCrLf & "1 5 7" & vbCrLf & "2 7 8" & vbCrLf)
                          vv.Menu_Arch_V.PerformClick()
                          log.Add(String.Join(",", TestEnv.Messages)) : TestEnv.Messages.Clear()
                          vv.Data_Grid.Rows(1).Cells(0).Value = True
                          vv.menu_Восстановление.PerformClick()
                          log.Add(String.Join(",", TestEnv.Messages)) : TestEnv.Messages.Clear()
                      End Sub)
        log.AddRange(TestEnv.Messages)
        For Each f In Directory.GetFiles(dir, "*", SearchOption.AllDirectories).Where(Function(x) x.Contains("DAT") Or x.Contains("TEMP") Or x.Contains("ARCH"))
            log.Add(f & vbLf & File.ReadAllText(f))
        Next
        File.WriteAllText("/tmp/elog2", String.Join(vbLf, log))
    End Sub

    <Fact>
    Public Sub Explore5()
        Dim dir = TestEnv.Prepare("entry")
        Dim log As New List(Of String)
        TestEnv.RunUi(Sub()
                          TestEnv.StartStat()
                          Dim vv = WindowsApplication1.My.MyProject.Forms.STAT_VV
                          vv.Show()
                          vv.Txt_YYYY.Text = "2025"
                          vv.Txt_MM.Text = "1"
                          vv.Menu_VVOD_Str.PerformClick()
                          vv.Combo_FFF.Text = vv.Combo_FFF.Items(0)
                          vv.Txt_RR.Text = "1"
                          vv.Txt_Str.Text = "2"
                          TestCalls.WhenShown("Stat_Str", Sub(f)
                                                              Dim g = CType(f, Stat_Str)
                                                              log.Add(g.Text & " / " & g.Label_RR.Text & " / " & g.Label_Str.Text)
                                                              EntryEnv.TypeCell(g.Data_Grid, 0, 2, "4")
                                                              EntryEnv.TypeCell(g.Data_Grid, 0, 4, "6")
                                                              g.Data_Grid.Rows(0).Cells(0).Value = True
                                                              g.Button_Save.PerformClick()
                                                          End Sub)
                          vv.Button_Str.PerformClick()
                      End Sub)
        log.AddRange(TestEnv.Messages)
        For Each f In Directory.GetFiles(dir, "*", SearchOption.AllDirectories).Where(Function(x) x.Contains("DAT_25"))
            log.Add(f & vbLf & File.ReadAllText(f))
        Next
        File.WriteAllText("/tmp/elog2", String.Join(vbLf, log))
    End Sub

    <Fact>
    Public Sub Explore4()
        Dim dir = TestEnv.Prepare("entry")
        Dim log As New List(Of String)
        TestEnv.RunUi(Sub()
                          Dim vv = OpenVV()
                          vv.Data_Grid.Rows(1).Cells(0).Value = True
                          vv.Data_Grid.Rows(2).Cells(0).Value = True
                          vv.Menu_Log.PerformClick()
                          vv.Data_Grid.CurrentCell = vv.Data_Grid.Rows(1).Cells(2)
                          vv.Menu_Exp.PerformClick()
                          For Each r As DataGridViewRow In vv.Data_Grid.Rows
                              log.Add(r.HeaderCell.Value & ": " & String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) "" & c.Value)))
                          Next
                      End Sub)
        log.AddRange(TestEnv.Messages)
        For Each f In Directory.GetFiles(dir, "*", SearchOption.AllDirectories).Where(Function(x) x.Contains("EXPORT") Or x.Contains("TEMP"))
            log.Add(f & vbLf & File.ReadAllText(f))
        Next
        File.WriteAllText("/tmp/elog2", String.Join(vbLf, log))
    End Sub

    <Fact>
    Public Sub Explore3()
        Dim dir = TestEnv.Prepare("entry")
        Dim str1 = Path.Combine(dir, "FORM", "2024_12.001", "001_2412.01.STR")
        Dim t = File.ReadAllBytes(str1) : File.Delete(str1) : File.WriteAllBytes(str1, t)
        Dim log As New List(Of String)
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          log.Add(String.Join(",", CType(main.g_A_Form(0)(main.i_FORM_RR), Object()).Select(Function(r) r(0) & "/" & r(1) & "/" & r(2))))
                          TestCalls.WhenShown("Form_vv_1_gr", Sub(f)
                                                                 Dim g = CType(f, Form_vv_1_gr)
                                                                 g.Combo_FFF.Text = "001"
                                                                 g.Text_RR.Text = "1"
                                                                 g.Text_GR.Text = "2"
                                                                 g.Button_Load.PerformClick()
                                                                 log.Add(g.Text)
                                                                 For Each r As DataGridViewRow In g.Data_Grid.Rows
                                                                     log.Add(r.HeaderCell.Value & ": " & String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) "" & c.Value)))
                                                                 Next
                                                                 EntryEnv.TypeCell(g.Data_Grid, 0, 0, "7")
                                                                 EntryEnv.TypeCell(g.Data_Grid, 2, 1, "9")
                                                                 TestCalls.WhenShown("Form_CheckList", Sub(c)
                                                                                                          Dim cl = CType(c, Form_CheckList)
                                                                                                          cl.Checked_List.SetItemChecked(3, False)
                                                                                                          cl.Button1.PerformClick()
                                                                                                      End Sub)
                                                                 g.menu_СохранитьИВыйти.PerformClick()
                                                             End Sub)
                          main.ПоОднойГрафеДляВсехПодразделенийToolStripMenuItem.PerformClick()
                      End Sub)
        log.AddRange(TestEnv.Messages)
        For Each f In Directory.GetFiles(Path.Combine(dir, "DAT"), "*", SearchOption.AllDirectories)
            log.Add(f & vbLf & File.ReadAllText(f))
        Next
        File.WriteAllText("/tmp/elog2", String.Join(vbLf, log))
    End Sub

    <Fact>
    Public Sub Explore2()
        Dim dir = TestEnv.Prepare("entry")
        For Each c In {"1", "3", "99"}
            File.Copy(Path.Combine(dir, "DAT", "DAT_2412.001", "2.01"), Path.Combine(dir, "DAT", "DAT_2412.001", c & ".01"))
        Next
        Dim log As New List(Of String)
        TestEnv.RunUi(Sub()
                          Dim vv = OpenVV()
                          vv.Menu_TypeAbsent.PerformClick()
                          log.Add(vv.Data_Grid.Rows.Count)
                      End Sub)
        log.AddRange(TestEnv.Messages)
        File.WriteAllText("/tmp/elog2", String.Join(vbLf, log))
    End Sub

    <Fact>
    Public Sub Explore()
        Dim dir = TestEnv.Prepare("entry")
        Dim log As New List(Of String)
        TestEnv.RunUi(Sub()
                          File.AppendAllText("/tmp/elog", "start" & vbLf)
                          Dim vv = OpenVV()
                          File.AppendAllText("/tmp/elog", "opened" & vbLf)
                          For Each r As DataGridViewRow In vv.Data_Grid.Rows
                              log.Add(r.HeaderCell.Value & ": " & String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) "" & c.Value)))
                          Next
                          vv.Data_Grid.CurrentCell = vv.Data_Grid.Rows(0).Cells(2)
                          TestCalls.WhenShown("STAT_VVOD", Sub(f)
                                                           Dim d = CType(f, STAT_VVOD)
                                                           log.Add(f.Text)
                                                           File.AppendAllText("/tmp/elog", "vvod " & f.Text & vbLf)
                                                           EntryEnv.TypeCell(d.Data_DD, 0, 0, "10")
                                                           EntryEnv.TypeCell(d.Data_DD, 1, 0, "5")
                                                           EntryEnv.TypeCell(d.Data_DD, 0, 2, "2,5")
                                                           For Each r As DataGridViewRow In d.Data_DD.Rows
                                                               log.Add(String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) "" & c.Value & "/" & c.Style.BackColor.Name)))
                                                           Next
                                                           File.AppendAllText("/tmp/elog", String.Join(vbLf, log) & vbLf)
                                                           d.Menu_ExitWrite.PerformClick()
                                                           File.AppendAllText("/tmp/elog", "clicked" & vbLf)
                                                       End Sub)
                          TestCalls.CallPrivate(vv, "Data_Grid_DoubleClick", vv, EventArgs.Empty)
                      End Sub)
        log.AddRange(TestEnv.Messages)
        For Each f In Directory.GetFiles(Path.Combine(dir, "DAT"), "*", SearchOption.AllDirectories)
            log.Add(f & vbLf & File.ReadAllText(f))
        Next
        File.WriteAllText("/tmp/elog2", String.Join(vbLf, log))
    End Sub
End Class
