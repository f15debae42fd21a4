Imports WindowsApplication1

''' <summary>ВВОД ДАННЫХ, STAT_VV's service menus (tests/data/entry2).</summary>
Public Class Entry2Tests
    Private Shared Function OpenVV() As STAT_VV
        TestEnv.StartStat()
        Dim vv = WindowsApplication1.My.MyProject.Forms.STAT_VV
        vv.Show()
        Application.DoEvents()
        vv.Combo_FFF.Text = "001"
        Application.DoEvents()
        Return vv
    End Function

    Private Shared Sub Dump(log As List(Of String), g As DataGridView)
        For Each r As DataGridViewRow In g.Rows
            log.Add(r.HeaderCell.Value & ": " & String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) "" & c.Value & "/" & c.Style.BackColor.Name)))
        Next
    End Sub

    <Fact>
    Public Sub Explore()
        Dim dir = TestEnv.Prepare("entry2")
        Dim log As New List(Of String)
        Directory.CreateDirectory(Path.Combine(dir, "DAT", "DAT_2501.001"))
        File.WriteAllText(Path.Combine(dir, "DAT", "DAT_2501.001", "2.01"), "PR_!!" & vbCrLf & "! 0000 001 01 25 01 2" & vbCrLf & "1 80 0 1" & vbCrLf & "2 10 1 0" & vbCrLf & "3 91 1 1" & vbCrLf)
        Dim ini = Path.Combine(dir, "STAT_WIN.INI")
        File.WriteAllText(ini, File.ReadAllText(ini).Replace("[STAT_WIN]", "[STAT_WIN]" & vbCrLf & (Environment.GetEnvironmentVariable("E2INI") & "").Replace(";", vbCrLf)))
        File.WriteAllText(Path.Combine(dir, "DAT", "DAT_2501.001", "2.02"), "PR_!!" & vbCrLf & "! 0000 001 02 25 01 2" & vbCrLf & "1 5 6" & vbCrLf & "2 7 8" & vbCrLf)
        Dim steps = Environment.GetEnvironmentVariable("E2STEPS")
        TestEnv.RunUi(Sub()
                          Dim vv = OpenVV()
                          Dump(log, vv.Data_Grid)
                          log.Add("mail " & (WindowsApplication1.My.MyProject.Forms.STAT.g_Mail Is Nothing) & " " & STAT_Cod.In_A_Cnf(WindowsApplication1.My.MyProject.Forms.STAT.g_A_CNF, "MAIL_OUT", "STAT_WIN"))
                          For Each m In {vv.Menu_Log_Vib, vv.Menu_LOG_ALL, vv.Menu_Summ, vv.Menu_SummV, vv.Menu_Arch, vv.Menu_Arch_V, vv.menu_Восстановление, vv.Menu_ReadOnly, vv.Menu_Write, vv.menu_Удалить, vv.menu_УдалениеАрх, vv.Menu_Spr_YYYYMM, vv.Menu_Print, vv.Menu_V_Dec, vv.Menu_ExpPodrALL, vv.Menu_Exp, vv.Menu_Otchet}
                              log.Add(m.Name & " enabled=" & m.Enabled & " visible=" & m.Available)
                          Next
                          For Each r As DataGridViewRow In vv.Data_Grid.Rows
                              r.Cells(0).Value = (Environment.GetEnvironmentVariable("E2TICK") & "").Contains(r.HeaderCell.Value)
                          Next
                          For Each s In steps.Split(","c)
                              TestEnv.Messages.Add("--- " & s)
                              Try
                                  Select Case s
                                      Case "logall"
                                          TestCalls.WhenShown("Form_LOG_ALL", Sub(f)
                                                                                 TestCalls.CallPrivate(f, "Button_LOG_ALL_Click", f, EventArgs.Empty)
                                                                             End Sub)
                                          TestCalls.CallPrivate(vv, "Menu_LOG_ALL_Click", vv, EventArgs.Empty)
                                      Case "vib"
                                          TestCalls.WhenShown("form_Log_Vib", Sub(f)
                                                                                 Dim t = CType(f, form_Log_Vib)
                                                                                 For Each n As TreeNode In t.Tree_View.Nodes
                                                                                     log.Add("node " & n.Text & " " & n.Nodes.Count)
                                                                                     n.Checked = True
                                                                                 Next
                                                                                 t.Button1.PerformClick()
                                                                             End Sub)
                                          TestCalls.CallPrivate(vv, "Menu_Log_Vib_Click", vv, EventArgs.Empty)
                                      Case "edit"
                                          Dim f3 = Path.Combine(dir, "DAT", "DAT_2412.001", "3.01")
                                          File.WriteAllText(f3, File.ReadAllText(f3).Replace("1 40 30 1", "1 41 30 1"))
                                      Case "edit5"
                                          Dim f3 = Path.Combine(dir, "DAT", "DAT_2501.001", "2.01")
                                          File.WriteAllText(f3, File.ReadAllText(f3).Replace("3 91 1 1", "3 90 1 1"))
                                      Case "row2"
                                          vv.Data_Grid.CurrentCell = vv.Data_Grid.Rows(1).Cells(2)
                                      Case "empty"
                                          File.WriteAllText(Path.Combine(dir, "DAT", "DAT_2412.001", "2.02"), "")
                                      Case "mmsame"
                                          log.Add("old " & vv.F_PR_OldDD("2024", "12") & " " & vv.F_PR_OldDD("2025", "01"))
                                      Case "mmfirst"
                                          File.WriteAllText(ini, File.ReadAllText(ini).Replace("YYYY=2024" & vbCrLf & "MM=12", "MM=12" & vbCrLf & "YYYY=2024"))
                                          log.Add("old " & vv.F_PR_OldDD("2024", "12") & " " & vv.F_PR_OldDD("2025", "01"))
                                      Case "period"
                                          vv.Txt_YYYY.Text = "2025" : vv.Txt_MM.Text = "1" : vv.Combo_FFF.Text = "001"
                                          For Each r As DataGridViewRow In vv.Data_Grid.Rows
                                              r.Cells(0).Value = (Environment.GetEnvironmentVariable("E2TICK") & "").Contains(r.HeaderCell.Value)
                                          Next
                                      Case Else
                                          Dim name = s
                                          Dim mi = vv.GetType().GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
                                          mi.Invoke(vv, {vv, EventArgs.Empty})
                                  End Select
                              Catch ex As Exception
                                  log.Add("EXC " & s & ": " & ex.ToString())
                              End Try
                              If TestCalls.Failure IsNot Nothing Then log.Add("FAIL " & TestCalls.Failure.ToString()) : TestCalls.Failure = Nothing
                              Application.DoEvents()
                              Dump(log, vv.Data_Grid)
                          Next
                      End Sub)
        log.AddRange(TestEnv.Messages)
        For Each f In Directory.GetFiles(dir, "*", SearchOption.AllDirectories)
            If f.Contains("/DAT/") OrElse f.Contains("/TEMP/") OrElse f.Contains("/EXPORT/") OrElse f.Contains("/MAIL/") Then log.Add(f & vbLf & File.ReadAllText(f))
        Next
        File.WriteAllText("/tmp/e2log", String.Join(vbLf, log))
    End Sub
    <Fact>
    Public Sub ExplorePeriod()
        Dim dir = TestEnv.Prepare("load")
        Dim ini = Path.Combine(dir, "STAT_WIN.INI")
        File.WriteAllText(ini, File.ReadAllText(ini).Replace("[STAT_WIN]", "[STAT_WIN]" & vbCrLf & "MAIL_ a@b.c" & vbCrLf & "MAIL_OUT"))
        Dim f1 = Path.Combine(dir, "DAT", "DAT_2412.001", "2.01")
        File.WriteAllText(f1, File.ReadAllText(f1).Replace("3 11", "3 12"))
        Dim log As New List(Of String)
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          TestCalls.WhenShown("Stat_Log_PERIOD", Sub(f)
                                                                     Dim t = CType(f, Stat_Log_PERIOD).Tree_View
                                                                     t.SelectedNode = t.Nodes(0).Nodes(0)
                                                                     TestCalls.CallPrivate(f, "Tree_View_NodeMouseDoubleClick", t, Nothing)
                                                                 End Sub)
                          TestCalls.CallPrivate(main, "Menu_LOG_PERIOD_Click", main, EventArgs.Empty)
                      End Sub)
        log.Add(File.ReadAllText(f1))
        log.AddRange(TestEnv.Messages)
        File.WriteAllText("/tmp/e2log", String.Join(vbLf, log))
    End Sub
    <Fact>
    Public Sub ExploreSingle()
        Dim dir = TestEnv.Prepare("entry2")
        Dim ini = Path.Combine(dir, "STAT_WIN.INI")
        File.WriteAllText(ini, File.ReadAllText(ini).Replace("[STAT_WIN]", "[STAT_WIN]" & vbCrLf & (Environment.GetEnvironmentVariable("E2INI") & "").Replace(";", vbCrLf)))
        File.WriteAllText(ini, File.ReadAllText(ini).Replace("SUMM.TXT", "SUMM.TXT" & vbCrLf & Environment.GetEnvironmentVariable("E2END")))
        Dim log As New List(Of String)
        Directory.CreateDirectory(Path.Combine(dir, "DAT", "DAT_2501.001"))
        File.WriteAllText(Path.Combine(dir, "DAT", "DAT_2501.001", "2.01"), "PR_!!" & vbCrLf & "! 0000 001 01 25 01 2" & vbCrLf & "1 80 0 1" & vbCrLf & "2 10 1 0" & vbCrLf & "3 91 1 1" & vbCrLf)
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          For k = 1 To 2
                              TestCalls.WhenShown("STAT_VV", Sub(f)
                                                                 Dim vv = CType(f, STAT_VV)
                                                                 log.Add("hdr " & String.Join(",", vv.Data_Grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.HeaderCell.Value)))
                                                                 log.Add("rows " & vv.Data_Grid.Rows.Count & " exp " & vv.Menu_ExpPodrALL.Available & " " & vv.Menu_ExpPodrALL.Enabled & " reg " & main.g_A_Reg.Length)
                                                                 If Environment.GetEnvironmentVariable("E2PER") = "1" Then vv.Txt_YYYY.Text = "2025" : vv.Txt_MM.Text = "1" : vv.Combo_FFF.Text = "001"
                                                                 TestCalls.CallPrivate(vv, "Menu_ExpPodrALL_Click", vv, EventArgs.Empty)
                                                             End Sub)
                              main.menu_ВВОД_ДАННЫХ.PerformClick()
                              If TestCalls.Failure IsNot Nothing Then log.Add("FAIL " & TestCalls.Failure.ToString())
                          Next
                      End Sub)
        log.AddRange(TestEnv.Messages)
        For Each f In Directory.GetFiles(Path.Combine(dir, "EXPORT"), "*", SearchOption.AllDirectories)
            log.Add(f & vbLf & File.ReadAllText(f))
        Next
        File.WriteAllText("/tmp/e2log", String.Join(vbLf, log))
    End Sub
End Class
