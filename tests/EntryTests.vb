Imports WindowsApplication1
Imports System.Drawing

''' <summary>ВВОД ДАННЫХ (tests/data/entry): STAT_VV's status grid and menus, STAT_VVOD for one table
''' (section 01 has .CALC with a link to section 02 and an IF, .Dec, .ZERO and .LOG), Stat_Str and
''' Form_vv_1_gr. Units 1, 2, 3 and 99 (= 1 + 2 + 3), period 2024 12.</summary>
Public Class EntryTests
    ''' <summary>STAT_VV (ВВОД ДАННЫХ) shown over the main window, form 001 chosen.</summary>
    Private Shared Function OpenVV() As STAT_VV
        TestEnv.StartStat()
        Dim vv = WindowsApplication1.My.MyProject.Forms.STAT_VV
        vv.Show()
        Application.DoEvents()
        vv.Combo_FFF.Text = "001"
        Return vv
    End Function

    Private Shared Function Marks(vv As STAT_VV) As String()
        Return vv.Data_Grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.HeaderCell.Value & ":" & r.Cells(2).Value & "|" & r.Cells(3).Value)).ToArray()
    End Function

    Private Shared Function Row(g As DataGridView, i As Integer) As String
        Return String.Join(" ", g.Rows(i).Cells.Cast(Of DataGridViewCell).Select(Function(c) "" & c.Value))
    End Function

    Private Shared Function Dat(dir As String, name As String) As String
        Return TestEnv.ReadText(Path.Combine(dir, "DAT", "DAT_2412.001", name))
    End Function

    ''' <summary>Disposes the named dialogs (hidden after their modal run, they would otherwise be
    ''' left to the finalizer, which Mono's forms do not survive) and passes on what a WhenShown action threw.</summary>
    Private Shared Sub Done(ParamArray names() As String)
        Dim forms = WindowsApplication1.My.MyProject.Forms
        For Each n In names
            Dim f = CType(forms.GetType().GetField("m_" & n).GetValue(forms), Form)
            If f IsNot Nothing Then f.Dispose()
        Next
        If TestCalls.Failure IsNot Nothing Then Throw TestCalls.Failure
    End Sub

    ''' <summary>Opens STAT_VVOD with Enter on the unit's row, column of section 1; body drives it.</summary>
    Private Shared Sub EnterTable(vv As STAT_VV, unitRow As Integer, body As Action(Of STAT_VVOD))
        vv.Data_Grid.CurrentCell = vv.Data_Grid.Rows(unitRow).Cells(2)
        TestCalls.WhenShown("STAT_VVOD", Sub(f) body(CType(f, STAT_VVOD)))
        TestCalls.CallPrivate(vv, "Data_Grid_KeyDown", vv.Data_Grid, New KeyEventArgs(Keys.Enter))
        Done("STAT_VVOD")
    End Sub

    <Fact>
    Public Sub StatusGridShowsMarksAndAbsentUnits()
        Dim dir = TestEnv.Prepare("entry")
        TestEnv.RunUi(Sub()
                          Dim vv = OpenVV()
                          Assert.Equal({"100:|", "1:|!!", "2:!!|!!", "3:!!|", "99:|"}, Marks(vv))
                          vv.Menu_TypeAbsent.PerformClick()
                          Assert.Equal({"100:|", "99:|"}, Marks(vv))
                          ' Once every unit of the summators has reported, Отсутствующие shows only the whole (in no summator).
                          File.WriteAllText(Path.Combine(dir, "DAT", "DAT_2412.001", "99.02"), "нет отметки" & vbCrLf)
                          vv.Menu_TypeAbsent.PerformClick()
                          Assert.Equal({"100:|"}, Marks(vv))
                          vv.Menu_TypeAll.PerformClick()
                          Assert.Equal("99:|---", Marks(vv).Last())
                          vv.Menu_Print.PerformClick()
                      End Sub)
        ' Печать справки: the grid as a page, unit 2 under its code.
        Dim page = TestEnv.ReadText(Path.Combine(dir, "EXPORT", "SPR.htm"))
        Assert.Contains("'height:15.0pt'>2</td>" & vbLf & "<td class=xl659907 style='border-left:none'>Северный район</td>", page.Replace(vbCr, ""))
    End Sub

    ''' <summary>A new table: typed cells, row 3 computed by .CALC, saved with PR_ and header, copied to ARCHIVE.</summary>
    <Fact>
    Public Sub TableIsEnteredComputedAndSaved()
        Dim dir = TestEnv.Prepare("entry")
        TestEnv.RunUi(Sub()
                          Dim vv = OpenVV()
                          EnterTable(vv, 1, Sub(d)
                                                EntryEnv.TypeCell(d.Data_DD, 0, 0, "10")
                                                EntryEnv.TypeCell(d.Data_DD, 1, 0, "5")
                                                EntryEnv.TypeCell(d.Data_DD, 1, 1, "1")
                                                EntryEnv.TypeCell(d.Data_DD, 0, 2, "2,5")
                                                EntryEnv.TypeCell(d.Data_DD, 1, 2, "1,5")
                                                Assert.Equal("15 5 4", Row(d.Data_DD, 2))
                                                d.Menu_ExitWrite.PerformClick()
                                            End Sub)
                          Assert.Equal("1:?|!!", Marks(vv)(1))
                      End Sub)
        Dim saved = "PR_? " & vbCrLf & "! 0000 001 01 24 12 1" & vbCrLf & "1 10 0 2,5" & vbCrLf & "2 5 1 1,5" & vbCrLf & "3 15 5 4" & vbCrLf
        Assert.Equal(saved, Dat(dir, "1.01"))
        Assert.Equal(saved, TestEnv.ReadText(Directory.GetFiles(Path.Combine(dir, "DAT", "DAT_2412.001", "ARCHIVE"), "1.01 - *").Single()))
        Assert.Empty(TestEnv.Messages)
        ' Opened again unchanged, the whole 4 of the decimal column equals its formula; a stored total
        ' that no longer fits it is reported.
        For Each stored In {saved, saved.Replace("3 15 ", "3 16 ")}
            File.WriteAllText(Path.Combine(dir, "DAT", "DAT_2412.001", "1.01"), stored)
            TestEnv.RunUi(Sub() EnterTable(OpenVV(), 1, Sub(d) d.Menu_Exit_NotWrite.PerformClick()))
        Next
        Assert.Equal({"ВНИМАНИЕ !!!: Данные были изменены при перерасчете !!!" & vbCrLf & vbCrLf & "стр.3 гр.1 = 15 ( было 16 )"}, TestEnv.Messages)
        ' A row identifier in .CALC that is no number is reported.
        Dim calc = Path.Combine(dir, "FORM", "2024_12.001", "001_2412.01.CALC")
        File.WriteAllText(calc, TestEnv.ReadText(calc).Replace("1=1\1\1", "1=1\X\1"))
        TestEnv.RunUi(Sub() EnterTable(OpenVV(), 1, Sub(d) d.Menu_Exit_NotWrite.PerformClick()))
        Assert.Contains("1\X\1+1\2\1: Нечисловое значение идентификатора строки ( X ) !!!", TestEnv.Messages)
    End Sub

    ''' <summary>Unit 2's saved table: decimals cut to .Dec, a row summing to zero, a .ZERO cell, and
    ''' row 3 = rows 1 + 2 (column 2 adds section 02's cell through link 2, column 3 is an IF).</summary>
    <Fact>
    Public Sub EntryRulesDecimalsZeroCellsAndFormulas()
        TestEnv.Prepare("entry")
        TestEnv.RunUi(Sub()
                          Dim vv = OpenVV()
                          EnterTable(vv, 2, Sub(d)
                                                Dim g = d.Data_DD
                                                Assert.Equal({"80 0 1,2", "3 -3 0,0", "83 2 1,2"}, {Row(g, 0), Row(g, 1), Row(g, 2)})
                                                Assert.Equal(Color.Yellow, g.Rows(1).Cells(2).Style.ForeColor)
                                                EntryEnv.TypeCell(g, 1, 2, "1")
                                                Assert.Equal(Color.Red, g.Rows(1).Cells(2).Style.BackColor)
                                                Assert.Equal("2,2", g.Rows(2).Cells(2).Value)
                                                EntryEnv.TypeCell(g, 0, 2, "0")
                                                EntryEnv.TypeCell(g, 0, 0, "100")
                                                Assert.Equal("103 2 0", Row(g, 2))
                                                Assert.True(g.Rows(2).Cells(0).ReadOnly)
                                                d.Menu_Exit_NotWrite.PerformClick()
                                            End Sub)
                      End Sub)
        Assert.Empty(TestEnv.Messages)
        ' January: a new table of section 02 is first filled by .CALC+, whose link "YEAR -1" is
        ' the month before, December of the year before.
        TestEnv.RunUi(Sub()
                          TestEnv.StartStat()
                          Dim vv = WindowsApplication1.My.MyProject.Forms.STAT_VV
                          vv.Show()
                          vv.Txt_YYYY.Text = "2025"
                          vv.Txt_MM.Text = "1"
                          vv.Combo_FFF.Text = "001"
                          vv.Data_Grid.CurrentCell = vv.Data_Grid.Rows(2).Cells(3)
                          TestCalls.WhenShown("STAT_VVOD", Sub(f)
                                                               Dim d = CType(f, STAT_VVOD)
                                                               Assert.Equal(" |83 166", Row(d.Data_DD, 0) & "|" & Row(d.Data_DD, 1))
                                                               d.Menu_Exit_NotWrite.PerformClick()
                                                           End Sub)
                          TestCalls.CallPrivate(vv, "Data_Grid_DoubleClick", vv.Data_Grid, EventArgs.Empty)
                          Done("STAT_VVOD")
                      End Sub)
        Assert.Empty(TestEnv.Messages)
    End Sub

    ''' <summary>A letter typed into a cell is refused; once corrected the table saves. With NET_LOCK an
    ''' open table is locked, also while a save on close fails; a table of another period opens
    ''' view-only and leaves no lock.</summary>
    <Fact>
    Public Sub NonNumericCellIsRefused()
        Dim dir = TestEnv.Prepare("entry")
        TestEnv.RunUi(Sub()
                          Dim vv = OpenVV()
                          EnterTable(vv, 1, Sub(d)
                                                EntryEnv.TypeCell(d.Data_DD, 0, 0, "1о")
                                                Assert.Contains(TestEnv.Messages, Function(m) m.Contains("Нечисловое данное"))
                                                EntryEnv.TypeCell(d.Data_DD, 0, 0, "10")
                                                d.Menu_ExitWrite.PerformClick()
                                            End Sub)
                      End Sub)
        Assert.Contains("1 10 0 0" & vbCrLf, Dat(dir, "1.01"))
        AddToStatWin(dir, "NET_LOCK")
        Dim lock = Path.Combine(dir, "DAT", "DAT_2412.001", "1.01.LOCK")
        Dim locked As New List(Of Boolean)
        TestEnv.RunUi(Sub() EnterTable(OpenVV(), 1, Sub(d)
                                                         locked.Add(File.Exists(lock))
                                                         EntryEnv.TypeCell(d.Data_DD, 0, 0, "1о")
                                                         d.Menu_ExitWrite.PerformClick()
                                                         locked.Add(File.Exists(lock))
                                                         EntryEnv.TypeCell(d.Data_DD, 0, 0, "10")
                                                         d.Menu_ExitWrite.PerformClick()
                                                     End Sub))
        locked.Add(File.Exists(lock))
        Assert.Equal({True, True, False}, locked)
        CopyToJanuary(dir)
        TestEnv.RunUi(Sub() EnterTable(OpenInJanuary(), 2, Sub(d) d.Menu_Exit_NotWrite.PerformClick()))
        Assert.False(File.Exists(Path.Combine(dir, "DAT", "DAT_2501.001", "2.01.LOCK")))
    End Sub

    <Fact>
    Public Sub LogicControlMarksTheTickedUnits()
        Dim dir = TestEnv.Prepare("entry")
        TestEnv.RunUi(Sub()
                          Dim vv = OpenVV()
                          vv.Data_Grid.Rows(2).Cells(0).Value = True
                          vv.Data_Grid.Rows(3).Cells(0).Value = True
                          vv.Menu_Log.PerformClick()
                          Assert.Equal({"2:++|??", "3:??|?0"}, Marks(vv).Skip(2).Take(2).ToArray())
                          ' An emptied file is reported as destroyed.
                          File.WriteAllText(Path.Combine(dir, "DAT", "DAT_2412.001", "3.02"), "")
                          vv.Data_Grid.Rows(2).Cells(0).Value = False
                          vv.Menu_Log.PerformClick()
                      End Sub)
        Assert.Contains(TestEnv.Messages, Function(m) m.Contains("Разрушены данные") AndAlso m.EndsWith("3.02"))
        Assert.StartsWith("PR_++", Dat(dir, "2.01"))
        Assert.StartsWith("PR_??", Dat(dir, "3.01"))
        Dim report = TestEnv.ReadText(Directory.GetFiles(Path.Combine(dir, "TEMP"), "LOG_3_001-*.HTM").Single())
        Assert.Contains("0  <> 40 + 10", report)
    End Sub

    ''' <summary>Unit 2's reports copied into 2025 01 with a wrong total, and MAIL_OUT set.</summary>
    Private Shared Sub CopyToJanuary(dir As String)
        Dim dat = Path.Combine(dir, "DAT", "DAT_2412.001")
        Directory.CreateDirectory(Path.Combine(dir, "DAT", "DAT_2501.001"))
        For Each f In {"2.01", "2.02"}
            File.WriteAllText(Path.Combine(dir, "DAT", "DAT_2501.001", f), File.ReadAllText(Path.Combine(dat, f)).Replace(" 24 12 ", " 25 01 ").Replace("3 83 ", "3 84 "))
        Next
        AddToStatWin(dir, "MAIL_OUT")
    End Sub

    ''' <summary>ВВОД ДАННЫХ on form 001 in 2025 01 (the main window keeps 2024 12), unit 2 ticked.</summary>
    Private Shared Function OpenInJanuary() As STAT_VV
        TestEnv.StartStat()
        Dim vv = WindowsApplication1.My.MyProject.Forms.STAT_VV
        vv.Show()
        vv.Txt_YYYY.Text = "2025"
        vv.Txt_MM.Text = "1"
        vv.Combo_FFF.Text = "001"
        vv.Data_Grid.Rows(2).Cells(0).Value = True
        Return vv
    End Function

    ''' <summary>Логика по всем формам in STAT_VV's own period (2025 01, the main window keeps 2024 12):
    ''' the ticked unit's files of that period (total wrong) are checked and marked, 2024 12's are left alone.</summary>
    <Fact>
    Public Sub LogicOfAllFormsInTheDialogsPeriod()
        Dim dir = TestEnv.Prepare("entry")
        Dim dat = Path.Combine(dir, "DAT", "DAT_2412.001")
        CopyToJanuary(dir)
        File.WriteAllText(Path.Combine(dir, "DAT", "DAT_2501.001", "3.01"), File.ReadAllText(Path.Combine(dat, "3.01")).Replace(" 24 12 ", " 25 01 ").Replace("3 83 ", "3 84 "))
        TestEnv.RunUi(Sub()
                          Dim vv = OpenInJanuary()
                          ' Every unit ticked in STAT_VV is checked, not only the first.
                          vv.Data_Grid.Rows(3).Cells(0).Value = True
                          TestCalls.WhenShown("Form_LOG_ALL", Sub(f) CType(f, Form_LOG_ALL).Button_LOG_ALL.PerformClick())
                          vv.Menu_LOG_ALL.PerformClick()
                          Done("Form_LOG_ALL")
                      End Sub)
        Assert.StartsWith("PR_??", TestEnv.ReadText(Path.Combine(dir, "DAT", "DAT_2501.001", "2.01")))
        Assert.StartsWith("PR_??", TestEnv.ReadText(Path.Combine(dir, "DAT", "DAT_2501.001", "3.01")))
        Assert.StartsWith("PR_!!", TestEnv.ReadText(Path.Combine(dat, "2.01")))
        ' With MAIL_OUT, an interactive check mails no protocol (there is no address).
        Assert.Empty(TestEnv.Messages)
    End Sub

    ''' <summary>Выборочный логический контроль in STAT_VV's period (2025 01): the ticked block of
    ''' section 01 is checked on that period's data, where unit 2's total is wrong.</summary>
    <Fact>
    Public Sub SelectedLogicBlocksInTheDialogsPeriod()
        Dim dir = TestEnv.Prepare("entry")
        Dim dat = Path.Combine(dir, "DAT", "DAT_2412.001")
        CopyToJanuary(dir)
        TestEnv.RunUi(Sub()
                          Dim vv = OpenInJanuary()
                          TestCalls.WhenShown("form_Log_Vib", Sub(f)
                                                                  Dim t = CType(f, form_Log_Vib)
                                                                  t.Tree_View.Nodes(0).Nodes(0).Checked = True
                                                                  t.Button1.PerformClick()
                                                              End Sub)
                          vv.Menu_Log_Vib.PerformClick()
                          Done("form_Log_Vib")
                      End Sub)
        Assert.Contains("84  <> 80 + 3", TestEnv.ReadText(Directory.GetFiles(Path.Combine(dir, "TEMP"), "*.HTM").Single()))
        ' MAIL_OUT mails a protocol only to the sender of loaded mail; here there is none.
        Assert.False(Directory.Exists(Path.Combine(dir, "MAIL", "SENT")), String.Join("|", TestEnv.Messages))
        Assert.Empty(TestEnv.Messages)
    End Sub

    Private Shared Sub AddToStatWin(dir As String, lines As String)
        Dim ini = Path.Combine(dir, "STAT_WIN.INI")
        File.WriteAllText(ini, File.ReadAllText(ini).Replace("[DIR_ARM]", lines & vbCrLf & "[DIR_ARM]"))
    End Sub

    ''' <summary>With MAIL_OUT the export is also mailed to the configured address (one with a "-",
    ''' last in [STAT_WIN], which must not be taken for a unit code).</summary>
    <Fact>
    Public Sub ExportWritesTheUnitsSectionsAndMailsThem()
        Dim dir = TestEnv.Prepare("entry")
        AddToStatWin(dir, "MAIL_OUT" & vbCrLf & "obl-stat@mail.ru")
        TestEnv.RunUi(Sub()
                          Dim vv = OpenVV()
                          Assert.Equal(5, vv.Data_Grid.Rows.Count)
                          vv.Data_Grid.CurrentCell = vv.Data_Grid.Rows(2).Cells(2)
                          vv.Menu_Exp.PerformClick()
                      End Sub)
        Dim exported = TestEnv.ReadText(Path.Combine(dir, "EXPORT", "2_001_2412.TXT"))
        Assert.Equal("! 0000 001 01 24 12 2" & vbCrLf & "1 80 0 1,25" & vbCrLf & "2 3 -3 0" & vbCrLf & "3 83 2 1,2",
                     exported.Split({vbCrLf & vbCrLf}, StringSplitOptions.None)(0))
        Assert.Contains(TestEnv.Messages, Function(m) m.Contains("Экспорт данных завершен"))
        Dim sent = Directory.GetDirectories(Path.Combine(dir, "MAIL", "SENT")).Single()
        Assert.Contains("To: OBL-STAT@MAIL.RU", TestEnv.ReadText(Path.Combine(sent, "MAIL.TXT")))
        Assert.Equal(exported, TestEnv.ReadText(Path.Combine(sent, "2_001_2412.TXT")))
    End Sub

    ''' <summary>A unit named in [STAT_WIN] works alone; Экспорт ВСЕХ форм подразделения, offered
    ''' again when ВВОД is opened a second time, writes its file under its own code.</summary>
    <Fact>
    Public Sub ExportOfAllFormsOfTheSingleUnit()
        Dim dir = TestEnv.Prepare("entry")
        AddToStatWin(dir, "2 - Северный район")
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          For Each k In {1, 2}
                              TestCalls.WhenShown("STAT_VV", Sub(f)
                                                                 Dim vv = CType(f, STAT_VV)
                                                                 vv.Combo_FFF.Text = "001"
                                                                 Assert.Equal({"2:!!|!!"}, Marks(vv))
                                                                 Assert.True(vv.Menu_ExpPodrALL.Visible)
                                                                 ' Disabled with a single form in the list; its handler is what it runs.
                                                                 If k = 2 Then TestCalls.CallPrivate(vv, "Menu_ExpPodrALL_Click", vv, EventArgs.Empty)
                                                             End Sub)
                              main.menu_ВВОД_ДАННЫХ.PerformClick()
                              If TestCalls.Failure IsNot Nothing Then Throw TestCalls.Failure
                          Next
                          Done("STAT_VV")
                      End Sub)
        Assert.StartsWith("! 0000 001 01 24 12 2" & vbCrLf, TestEnv.ReadText(Path.Combine(dir, "EXPORT", "2_202412.TXT")))
    End Sub

    ''' <summary>Защита (configured by ЗАЩИТА) makes unit 2's tables read-only, so Удалить помеченные
    ''' removes only unit 3's.</summary>
    <Fact>
    Public Sub ProtectedTablesSurviveDeletion()
        Dim dir = TestEnv.Prepare("entry")
        AddToStatWin(dir, "ЗАЩИТА")
        TestEnv.RunUi(Sub()
                          Dim vv = OpenVV()
                          vv.Data_Grid.Rows(2).Cells(0).Value = True
                          vv.Menu_ReadOnly.PerformClick()
                          vv.Data_Grid.Rows(3).Cells(0).Value = True
                          vv.menu_Удалить.PerformClick()
                      End Sub)
        Assert.True(File.Exists(Path.Combine(dir, "DAT", "DAT_2412.001", "2.01")) And File.Exists(Path.Combine(dir, "DAT", "DAT_2412.001", "2.02")))
        Assert.False(File.Exists(Path.Combine(dir, "DAT", "DAT_2412.001", "3.01")))
        Assert.Contains(TestEnv.Messages, Function(m) m.StartsWith("Количество таблиц = 1: Удалено отчетов = 1"))
    End Sub

    <Fact>
    Public Sub SummationAndItsCheck()
        Dim dir = TestEnv.Prepare("entry")
        TestEnv.RunUi(Sub()
                          Dim vv = OpenVV()
                          vv.Menu_Summ.PerformClick()
                          vv.Menu_SummV.PerformClick()
                      End Sub)
        Assert.EndsWith("1 120 30 2,25" & vbCrLf & "2 13 -2 0" & vbCrLf & "3 83 2 1,2" & vbCrLf, Dat(dir, "99.01"))
        Assert.Contains("Раздел 01 - просуммированное значение идентично", TestEnv.ReadText(Path.Combine(dir, "TEMP", "1.HTM")))
    End Sub

    <Fact>
    Public Sub ArchiveCompareAndRestore()
        Dim dir = TestEnv.Prepare("entry")
        Dim live = Path.Combine(dir, "DAT", "DAT_2412.001", "2.02")
        Dim before = File.ReadAllText(live)
        TestEnv.RunUi(Sub()
                          Dim vv = OpenVV()
                          vv.Menu_Arch.PerformClick()
                          ' A row longer in the live copy than in the archive is compared too.
                          File.WriteAllText(live, before.Replace("1 5 6", "1 5 7").Replace("2 7 8", "2 7 8 9"))
                          vv.Menu_Arch_V.PerformClick()
                          vv.Data_Grid.Rows(2).Cells(0).Value = True
                          vv.menu_Восстановление.PerformClick()
                      End Sub)
        Dim page = TestEnv.ReadText(Path.Combine(dir, "TEMP", "001 - ЧИСЛЕННОСТЬ И ЗАНЯТОСТЬ.HTM"))
        Assert.Contains("<td>7/6</td>", page)
        Assert.Contains("<td>9/</td>", page)
        Assert.Equal(before, File.ReadAllText(live))
        Assert.Contains(TestEnv.Messages, Function(m) m.Contains("Данные восстановлены"))
    End Sub

    ''' <summary>Отчет for unit 2 through the form's .DOC template (the only one it has).</summary>
    <Fact>
    Public Sub ReportThroughTheDocTemplate()
        Dim dir = TestEnv.Prepare("entry")
        TestEnv.RunUi(Sub()
                          Dim vv = OpenVV()
                          Assert.True(vv.Menu_Otchet.Enabled)
                          vv.Data_Grid.CurrentCell = vv.Data_Grid.Rows(2).Cells(2)
                          vv.Menu_WORD.PerformClick()
                      End Sub)
        Assert.Contains("Подразделение: Северный район", TestEnv.ReadText(Path.Combine(dir, "EXPORT", "2_001_2412.DOC")))
    End Sub

    ''' <summary>One row for all units, in STAT_VV's own period (2025 01), not the main window's.</summary>
    <Fact>
    Public Sub OneRowForAllUnits()
        Dim dir = TestEnv.Prepare("entry")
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
                                                              Assert.Equal("Cтрока 2 // Строка вторая", g.Label_Str.Text)
                                                              EntryEnv.TypeCell(g.Data_Grid, 1, 2, "4")
                                                              EntryEnv.TypeCell(g.Data_Grid, 1, 4, "6")
                                                              g.Data_Grid.Rows(1).Cells(0).Value = True
                                                              g.Button_Save.PerformClick()
                                                          End Sub)
                          vv.Button_Str.PerformClick()
                          Done("Stat_Str")
                      End Sub)
        Assert.Equal("PR_? " & vbCrLf & "! 0000 001 01 25 01 1" & vbCrLf & "1 0 0 0" & vbCrLf & "2 4 0 6" & vbCrLf & "3 0 0 0" & vbCrLf,
                     TestEnv.ReadText(Path.Combine(dir, "DAT", "DAT_2501.001", "1.01")))
    End Sub

    ''' <summary>Column 2 of section 01 for all units; a unit whose file lacks the row shows it empty;
    ''' Сохранить и выйти writes the ticked units (a new file gets a PR_ line).</summary>
    <Fact>
    Public Sub OneColumnForAllUnits()
        Dim dir = TestEnv.Prepare("entry")
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          TestCalls.WhenShown("Form_vv_1_gr", Sub(f)
                                                                  Dim g = CType(f, Form_vv_1_gr)
                                                                  g.Combo_FFF.Text = "001"
                                                                  g.Text_RR.Text = "1"
                                                                  g.Text_GR.Text = "2"
                                                                  g.Button_Load.PerformClick()
                                                                  Assert.Equal({"  0 30 ", "  -3 1 ", "  2  "}, {Row(g.Data_Grid, 0), Row(g.Data_Grid, 1), Row(g.Data_Grid, 2)})
                                                                  EntryEnv.TypeCell(g.Data_Grid, 0, 1, "7")
                                                                  EntryEnv.TypeCell(g.Data_Grid, 2, 2, "9")
                                                                  TestCalls.WhenShown("Form_CheckList", Sub(c)
                                                                                                            Dim cl = CType(c, Form_CheckList)
                                                                                                            cl.Checked_List.SetItemChecked(4, False)
                                                                                                            cl.Button1.PerformClick()
                                                                                                        End Sub)
                                                                  g.menu_СохранитьИВыйти.PerformClick()
                                                              End Sub)
                          main.ПоОднойГрафеДляВсехПодразделенийToolStripMenuItem.PerformClick()
                          Done("Form_CheckList", "Form_vv_1_gr")
                      End Sub)
        Assert.Equal("PR_?" & vbCrLf & "! 0000 001 01 24 12 1" & vbCrLf & "1 0 7 0" & vbCrLf & "2 0 0 0" & vbCrLf & "3 0 0 0" & vbCrLf, Dat(dir, "1.01"))
        Assert.Contains("3 83 9 1,2", Dat(dir, "2.01"))
        Assert.False(File.Exists(Path.Combine(dir, "DAT", "DAT_2412.001", "99.01")))
    End Sub
End Class
