Imports WindowsApplication1

''' <summary>ВВОД ДАННЫХ, STAT_VV's service menus that tests/EntryTests.vb leaves out, on tests/data/entry
''' (units 2 and 3 of 2024 12; unit 2's section 01 holds 1,25 and 1,2).</summary>
Public Class Entry2Tests
    ''' <summary>Prepares tests/data/entry with lines added at the end of [STAT_WIN].</summary>
    Private Shared Function Prepare(Optional keys As String = Nothing) As String
        Dim dir = TestEnv.Prepare("entry")
        Dim ini = Path.Combine(dir, "STAT_WIN.INI")
        If keys IsNot Nothing Then File.WriteAllText(ini, File.ReadAllText(ini).Replace("[DIR_ARM]", keys & vbCrLf & "[DIR_ARM]"))
        Return dir
    End Function

    ''' <summary>Opens ВВОД ДАННЫХ from the main window on form 001 (in January 2025 when asked), ticks
    ''' the units named, runs body on the window, then disposes it.</summary>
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
                          WindowsApplication1.My.MyProject.Forms.STAT_VV.Dispose()
                      End Sub)
        If TestCalls.Failure IsNot Nothing Then Throw New Exception(TestCalls.Failure.Message & " | " & String.Join(" | ", TestEnv.Messages), TestCalls.Failure)
    End Sub

    ''' <summary>Восстановление in the window's period (2025 01; the main window keeps 2024 12), then
    ''' Удаление архивных папок.</summary>
    <Fact>
    Public Sub RestoreInTheWindowsPeriodThenArchivesRemoved()
        Dim dir = Prepare()
        Dim jan = Path.Combine(dir, "DAT", "DAT_2501.001")
        Directory.CreateDirectory(jan)
        Dim f2 = Path.Combine(jan, "2.01")
        Dim before = File.ReadAllText(Path.Combine(dir, "DAT", "DAT_2412.001", "2.01")).Replace(" 24 12 ", " 25 01 ")
        File.WriteAllText(f2, before)
        Dim archive = Path.Combine(dir, "DAT", "_ARCHIVE")
        InVV(Sub(vv)
                 vv.Menu_Arch.PerformClick()
                 File.WriteAllText(f2, before.Replace("3 83 ", "3 84 "))
                 vv.menu_Восстановление.PerformClick()
                 Assert.Equal(before, File.ReadAllText(f2))
                 Assert.Contains("3 84 ", File.ReadAllText(Path.Combine(Directory.GetDirectories(archive, "DAT_2501.001 - 002 *").Single(), "2.01")))
                 vv.menu_УдалениеАрх.PerformClick()
             End Sub, jan:=True)
        Assert.Empty(Directory.GetDirectories(archive))
        Assert.Equal({"OK !!!: Данные восстановлены до предшествующего состояния !!!", "WindowsApplication1: Архивные папки удалены !!!"},
                     TestEnv.Messages.Where(Function(m) m.Contains("Данные восстановлены") OrElse m.Contains("Архивные папки")))
    End Sub

    ''' <summary>Снять защиту: unit 2's tables, protected first, can be deleted again.</summary>
    <Fact>
    Public Sub LiftedProtectionLetsTablesBeDeleted()
        Dim dir = Prepare("ЗАЩИТА")
        InVV(Sub(vv)
                 vv.Menu_ReadOnly.PerformClick()
                 vv.Menu_Write.PerformClick()
                 Assert.False(File.GetAttributes(Path.Combine(dir, "DAT", "DAT_2412.001", "2.01")).HasFlag(FileAttributes.ReadOnly))
                 vv.menu_Удалить.PerformClick()
             End Sub, ticked:="2")
        Assert.Empty(Directory.GetFiles(Path.Combine(dir, "DAT", "DAT_2412.001"), "2.*"))
        Assert.Contains("Количество таблиц = 2: Защита снята !!!" & vbCrLf & vbCrLf & "Количество отчетов = 1", TestEnv.Messages)
    End Sub

    ''' <summary>Справка over all forms, with STAT_WIN.INI holding the month before the year (the window
    ''' compares that period with its own on loading a form).</summary>
    <Fact>
    Public Sub ReferenceOverAllForms()
        Dim dir = Prepare()
        Dim ini = Path.Combine(dir, "STAT_WIN.INI")
        File.WriteAllText(ini, File.ReadAllText(ini).Replace("YYYY=2024" & vbCrLf & "MM=12", "MM=12" & vbCrLf & "YYYY=2024"))
        InVV(Sub(vv)
                 Assert.Equal(5, vv.Data_Grid.Rows.Count)
                 ' Enabled when the list holds several forms.
                 TestCalls.CallPrivate(vv, "Menu_Spr_YYYYMM_Click", vv, EventArgs.Empty)
             End Sub)
        Dim page = TestEnv.ReadText(Path.Combine(dir, "EXPORT", "SPR_202412.HTM"))
        Assert.Matches("'>2</td>\s*<td[^>]*>Северный район</td>\s*<td[^>]*>!!!</td>", page)
        Assert.Matches("'>99</td>\s*<td[^>]*>Всего по области</td>\s*<td[^>]*></td>", page)
    End Sub

    <Fact>
    Public Sub NonIntegerDataAreListed()
        Prepare()
        InVV(Sub(vv) vv.Menu_V_Dec.PerformClick())
        Assert.Contains("ОБНАРУЖЕНЫ НЕЦЕЛОЧИСЛЕННЫЕ ДАННЫЕ !!!: Северный район : раздел 01" & vbCrLf, TestEnv.Messages)
    End Sub

    ''' <summary>Логический контроль за период (Stat_Log_PERIOD) with MAIL_OUT: a unit breaking a rule
    ''' gets its protocol, and nothing is mailed without an address (tests/data/load).</summary>
    <Fact>
    Public Sub PeriodLogicMailsNoProtocolWithoutAddress()
        Dim dir = TestEnv.Prepare("load")
        Dim ini = Path.Combine(dir, "STAT_WIN.INI")
        File.WriteAllText(ini, File.ReadAllText(ini).Replace("[DIR_ARM]", "MAIL_OUT" & vbCrLf & "[DIR_ARM]"))
        Dim f2 = Path.Combine(dir, "DAT", "DAT_2412.001", "2.01")
        File.WriteAllText(f2, File.ReadAllText(f2).Replace("3 11 22 33", "3 12 22 33"))
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          TestCalls.WhenShown("Stat_Log_PERIOD", Sub(f)
                                                                     Dim t = CType(f, Stat_Log_PERIOD).Tree_View
                                                                     t.SelectedNode = t.Nodes(0).Nodes(0)
                                                                     TestCalls.CallPrivate(f, "Tree_View_NodeMouseDoubleClick", t, Nothing)
                                                                 End Sub)
                          TestCalls.CallPrivate(main, "Menu_LOG_PERIOD_Click", main, EventArgs.Empty)
                          WindowsApplication1.My.MyProject.Forms.Stat_Log_PERIOD.Dispose()
                      End Sub)
        Assert.StartsWith("PR_??", TestEnv.ReadText(f2))
        Assert.Single(Directory.GetFiles(Path.Combine(dir, "TEMP"), "LOG_2_001-*.HTM"))
        Assert.False(Directory.Exists(Path.Combine(dir, "MAIL", "SENT")))
        Assert.Empty(TestEnv.Messages)
    End Sub
End Class
