Imports WindowsApplication1
Imports System.Text.RegularExpressions

''' <summary>ВВОД ДАННЫХ, the service menus of STAT_VV on tests/data/entry2: units 2 and 3 of 2412
''' (unit 2 with both sections), unit 2 of 2501 breaking the sum rule of section 01 (90 &lt;&gt; 91).</summary>
Public Class Entry2Tests
    ''' <summary>Prepares the data, with lines added to [STAT_WIN].</summary>
    Private Shared Function Prepare(Optional keys As String = "") As String
        Dim dir = TestEnv.Prepare("entry2")
        Dim ini = Path.Combine(dir, "STAT_WIN.INI")
        File.WriteAllText(ini, File.ReadAllText(ini).Replace("[STAT_WIN]", "[STAT_WIN]" & vbCrLf & keys))
        Return dir
    End Function

    Private Shared Function Dat(dir As String, yymm As String, name As String) As String
        Return TestEnv.ReadText(Path.Combine(dir, "DAT", "DAT_" & yymm & ".001", name))
    End Function

    ''' <summary>Opens ВВОД ДАННЫХ from the main window on form 001 (in January 2025 when asked), ticks
    ''' the units named and runs body on the window.</summary>
    Private Shared Sub InVV(body As Action(Of STAT_VV), Optional jan As Boolean = False, Optional ticked As String = "")
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          TestCalls.WhenShown("STAT_VV", Sub(f)
                                                             Dim vv = CType(f, STAT_VV)
                                                             If jan Then vv.Txt_YYYY.Text = "2025" : vv.Txt_MM.Text = "1"
                                                             vv.Combo_FFF.Text = "001"
                                                             For Each r As DataGridViewRow In vv.Data_Grid.Rows
                                                                 r.Cells(0).Value = ticked.Split(","c).Contains(CStr(r.HeaderCell.Value))
                                                             Next
                                                             body(vv)
                                                         End Sub)
                          main.menu_ВВОД_ДАННЫХ.PerformClick()
                      End Sub)
        If TestCalls.Failure IsNot Nothing Then Throw New Exception(TestCalls.Failure.Message & " | " & String.Join(" | ", TestEnv.Messages), TestCalls.Failure)
    End Sub

    Private Shared Function TempLog(dir As String) As String
        Return TestEnv.ReadText(Directory.GetFiles(Path.Combine(dir, "TEMP"), "LOG_2_001-*.HTM").Single())
    End Function

    <Fact>
    Public Sub LogicOfAllFormsChecksTheWindowsPeriod()
        ' The window shows January 2025 while the main window stays in December 2024.
        Dim dir = Prepare()
        InVV(Sub(vv)
                 TestCalls.WhenShown("Form_LOG_ALL", Sub(f) CType(f, Form_LOG_ALL).Button_LOG_ALL.PerformClick())
                 vv.Menu_LOG_ALL.PerformClick()
             End Sub, jan:=True, ticked:="2")
        Assert.Contains("90 <> 91", TempLog(dir))
        Assert.StartsWith("PR_??" & vbCrLf & "! 0000 001 01 25 01 2", Dat(dir, "2501", "2.01"))
        Assert.Equal("PR_!!" & vbCrLf & "! 0000 001 02 24 12 2" & vbCrLf & "1 5 6" & vbCrLf & "2 7 8" & vbCrLf, Dat(dir, "2412", "2.02"))
    End Sub

    <Fact>
    Public Sub SelectiveLogicControl()
        ' January 2025 in the window, December 2024 (no data folder) in the main window; unit 3's
        ' section 02 is an empty file; protocols go by mail (MAIL_OUT) only where there is an address.
        Dim dir = Prepare("MAIL_OUT" & vbCrLf & "center@stat.ru")
        File.WriteAllText(Path.Combine(dir, "DAT", "DAT_2501.001", "3.01"), Dat(dir, "2412", "3.01").Replace("24 12", "25 01"))
        Directory.Delete(Path.Combine(dir, "DAT", "DAT_2412.001"), True)
        File.WriteAllText(Path.Combine(dir, "DAT", "DAT_2501.001", "3.02"), "")
        InVV(Sub(vv)
                 TestCalls.WhenShown("form_Log_Vib", Sub(f)
                                                         Dim v = CType(f, form_Log_Vib)
                                                         Assert.Equal("Раздел 01", v.Tree_View.Nodes.Cast(Of TreeNode).Single().Text)
                                                         v.Tree_View.Nodes(0).Checked = True
                                                         v.Button1.PerformClick()
                                                     End Sub)
                 vv.Menu_Log_Vib.PerformClick()
             End Sub, jan:=True, ticked:="2,3")
        Assert.Contains("001 2501", TempLog(dir))
        Assert.Contains("90 <> 91", TempLog(dir))
        Assert.Contains(TestEnv.Messages, Function(m) m.Contains("Разрушены данные") AndAlso m.Contains("3.02"))
        Assert.False(Directory.Exists(Path.Combine(dir, "MAIL", "SENT")))
        Assert.DoesNotContain(TestEnv.Messages, Function(m) m.Contains("Ошибка при отправлении"))
    End Sub

    <Fact>
    Public Sub SumsAreWrittenAndChecked()
        Dim dir = Prepare()
        InVV(Sub(vv)
                 vv.Menu_Summ.PerformClick()
                 Dim f3 = Path.Combine(dir, "DAT", "DAT_2412.001", "3.01")
                 File.WriteAllText(f3, File.ReadAllText(f3).Replace("1 40 30 1", "1 41 30 1"))
                 vv.Menu_SummV.PerformClick()
             End Sub)
        Assert.EndsWith("! 0000 001 01 24 12 99" & vbCrLf & "1 120 30 2" & vbCrLf & "2 20 2 0" & vbCrLf & "3 90 1 1" & vbCrLf, Dat(dir, "2412", "99.01"))
        Dim check = TestEnv.ReadText(Path.Combine(dir, "TEMP", "1.HTM"))
        Assert.Contains("Раздел 01 !!! неверная сумма", check)
        Assert.Contains("<td>121 / 120</td>", check)
        Assert.Contains("Раздел 02 - просуммированное значение идентично", check)
    End Sub

    <Fact>
    Public Sub ArchiveCompareRestoreAndRemoveArchives()
        ' In January 2025 (the window's period, not the main window's).
        Dim dir = Prepare()
        Dim f2 = Path.Combine(dir, "DAT", "DAT_2501.001", "2.01")
        Dim archive = Path.Combine(dir, "DAT", "_ARCHIVE")
        InVV(Sub(vv)
                 vv.Menu_Arch.PerformClick()
                 File.WriteAllText(f2, File.ReadAllText(f2).Replace("3 91 1 1", "3 90 1 1"))
                 vv.Menu_Arch_V.PerformClick()
                 Assert.Equal(Drawing.Color.Red, vv.Data_Grid.Rows(1).Cells(2).Style.BackColor)
                 Assert.Equal(Drawing.Color.Green, vv.Data_Grid.Rows(1).Cells(3).Style.BackColor)
                 Assert.Contains("<td>90/91</td>", TestEnv.ReadText(Directory.GetFiles(Path.Combine(dir, "TEMP"), "001*.HTM").Single()))
                 vv.menu_Восстановление.PerformClick()
                 Assert.Contains("3 91 1 1", File.ReadAllText(f2))
                 Assert.Contains("3 90 1 1", File.ReadAllText(Path.Combine(Directory.GetDirectories(archive, "DAT_2501.001 - 002 *").Single(), "2.01")))
                 vv.menu_УдалениеАрх.PerformClick()
             End Sub, jan:=True)
        Assert.Empty(Directory.GetDirectories(archive))
        Assert.Contains(TestEnv.Messages, Function(m) m.Contains("Данные восстановлены"))
    End Sub

    <Fact>
    Public Sub ProtectedTablesAreNotDeleted()
        Dim dir = Prepare()
        Dim f2 = Path.Combine(dir, "DAT", "DAT_2412.001", "2.01")
        InVV(Sub(vv)
                 vv.Menu_ReadOnly.PerformClick()
                 Assert.True(File.GetAttributes(f2).HasFlag(FileAttributes.ReadOnly))
                 vv.menu_Удалить.PerformClick()
                 Assert.True(File.Exists(f2))
                 vv.Menu_Write.PerformClick()
                 vv.menu_Удалить.PerformClick()
             End Sub, ticked:="2")
        Assert.False(File.Exists(f2))
        Assert.False(File.Exists(Path.Combine(dir, "DAT", "DAT_2412.001", "2.02")))
        Assert.True(File.Exists(Path.Combine(dir, "DAT", "DAT_2412.001", "3.01")))
        Assert.Equal({"Количество таблиц = 2: Защита установлена !!!" & vbCrLf & vbCrLf & "Количество отчетов = 1",
                      "WindowsApplication1: Не помечена ни одна запись !!!",
                      "Количество таблиц = 2: Защита снята !!!" & vbCrLf & vbCrLf & "Количество отчетов = 1",
                      "Количество таблиц = 2: Удалено отчетов = 1"}, TestEnv.Messages.Where(Function(m) m.Contains("!!!") OrElse m.Contains("=")).Take(4))
    End Sub

    <Fact>
    Public Sub ReferenceAndItsPrint()
        ' STAT_WIN.INI with the month before the year (the window compares it with its own period).
        Dim dir = Prepare()
        Dim ini = Path.Combine(dir, "STAT_WIN.INI")
        File.WriteAllText(ini, File.ReadAllText(ini).Replace("YYYY=2024" & vbCrLf & "MM=12", "MM=12" & vbCrLf & "YYYY=2024"))
        InVV(Sub(vv)
                 Assert.Equal(4, vv.Data_Grid.Rows.Count)
                 ' Справка is enabled when there are several forms.
                 TestCalls.CallPrivate(vv, "Menu_Spr_YYYYMM_Click", vv, EventArgs.Empty)
                 vv.Menu_Print.PerformClick()
             End Sub)
        Dim unit2 = "'>2</td>\s*<td[^>]*>Северный район</td>\s*<td[^>]*>"
        Assert.Matches(unit2 & "!!!</td>", TestEnv.ReadText(Path.Combine(dir, "EXPORT", "SPR_202412.HTM")))
        Assert.Matches(unit2 & "!!</td>\s*<td[^>]*>!!</td>", TestEnv.ReadText(Path.Combine(dir, "EXPORT", "SPR.htm")))
    End Sub

    <Fact>
    Public Sub NonIntegerDataAreListed()
        Dim dir = Prepare()
        Dim f3 = Path.Combine(dir, "DAT", "DAT_2412.001", "3.01")
        File.WriteAllText(f3, File.ReadAllText(f3).Replace("1 40 30 1", "1 40,5 30 1"))
        InVV(Sub(vv) vv.Menu_V_Dec.PerformClick())
        Assert.Contains("ОБНАРУЖЕНЫ НЕЦЕЛОЧИСЛЕННЫЕ ДАННЫЕ !!!: Южный район : раздел 01" & vbCrLf, TestEnv.Messages)
    End Sub

    <Fact>
    Public Sub ExportAllFormsOfTheUnit()
        ' A numbered entry in [STAT_WIN] makes the window one unit's, also when opened again.
        Dim dir = Prepare("2 - Северный район")
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          For k = 1 To 2
                              TestCalls.WhenShown("STAT_VV", Sub(f)
                                                                 Dim vv = CType(f, STAT_VV)
                                                                 Assert.Equal("2", vv.Data_Grid.Rows.Cast(Of DataGridViewRow).Single().HeaderCell.Value)
                                                                 Assert.True(vv.Menu_ExpPodrALL.Available)
                                                                 vv.Txt_YYYY.Text = "2025" : vv.Txt_MM.Text = "1" : vv.Combo_FFF.Text = "001"
                                                                 ' Enabled when there are several forms.
                                                                 TestCalls.CallPrivate(vv, "Menu_ExpPodrALL_Click", vv, EventArgs.Empty)
                                                             End Sub)
                              main.menu_ВВОД_ДАННЫХ.PerformClick()
                              If TestCalls.Failure IsNot Nothing Then Throw TestCalls.Failure
                          Next
                      End Sub)
        Assert.Equal("! 0000 001 01 25 01 2" & vbCrLf & "1 80 0 1" & vbCrLf & "2 10 1 0" & vbCrLf & "3 91 1 1" & vbCrLf & vbCrLf &
                     "! 0000 001 02 25 01 2" & vbCrLf & "1 5 6" & vbCrLf & "2 7 8" & vbCrLf & vbCrLf,
                     TestEnv.ReadText(Path.Combine(dir, "EXPORT", "2_202501.TXT")))
        ' An entry with a dash but no number ends [STAT_WIN]: no unit of its own, all units shown.
        dir = Prepare()
        Dim ini = Path.Combine(dir, "STAT_WIN.INI")
        File.WriteAllText(ini, File.ReadAllText(ini).Replace("SUMM.TXT", "SUMM.TXT" & vbCrLf & "stat-center@mail.ru"))
        InVV(Sub(vv) Assert.Equal({"1", "2", "3", "99"}, vv.Data_Grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.HeaderCell.Value))))
    End Sub

    <Fact>
    Public Sub ExportIsMailed()
        Dim dir = Prepare("MAIL_OUT" & vbCrLf & "center@stat.ru")
        InVV(Sub(vv)
                 vv.Data_Grid.CurrentCell = vv.Data_Grid.Rows(1).Cells(2)
                 vv.Menu_Exp.PerformClick()
             End Sub)
        Dim sent = Directory.GetDirectories(Path.Combine(dir, "MAIL", "SENT")).Single()
        Assert.Contains("To: CENTER@STAT.RU", TestEnv.ReadText(Path.Combine(sent, "MAIL.TXT")))
        Assert.Equal(TestEnv.ReadText(Path.Combine(dir, "EXPORT", "2_001_2412.TXT")), TestEnv.ReadText(Path.Combine(sent, "2_001_2412.TXT")))
    End Sub

    <Fact>
    Public Sub ReportIntoTheDocTemplate()
        ' Form 001 has only a .DOC template (FORM\001_2412.DOC).
        Dim dir = Prepare()
        InVV(Sub(vv)
                 Assert.True(vv.Menu_Otchet.Enabled)
                 vv.Data_Grid.CurrentCell = vv.Data_Grid.Rows(1).Cells(2)
                 vv.Menu_WORD.PerformClick()
             End Sub)
        Dim doc = TestEnv.ReadText(Path.Combine(dir, "EXPORT", "2_001_2412.DOC"))
        Assert.Contains("Подразделение: Северный район", doc)
        Assert.Contains("3" & vbTab & "90" & vbTab & "1" & vbTab & "1", doc)
    End Sub
End Class
