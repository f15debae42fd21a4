Imports WindowsApplication1

''' <summary>
''' Catalogue, classifier and service dialogs, each opened
''' from the main window's menu on tests/data/catalog.
''' </summary>
Public Class CatalogTests

    Private Sub Run(body As Action)
        ' After the body runs, TestCalls.Failure must be Nothing, so a failure recorded there
        ' fails the test here.
        TestEnv.RunUi(body)
        Assert.Null(TestCalls.Failure)
    End Sub

    Private Shared Function Texts(nodes As TreeNodeCollection) As String
        ' Joins the node texts of one level with "|" into a single string that is easy to compare.
        Return String.Join("|", nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
    End Function

    <Fact>
    Public Sub FormsByDateShowSectionFiles()
        TestEnv.Prepare("catalog")
        ' The handlers store values in these variables, and the assertions run on them after Run
        ' returns.
        Dim caption = "", log = "", zero = "", dec = ""
        Run(Sub()
                          Dim main = TestEnv.StartStat()
                          ' The handler is registered before the menu click that opens STAT_FFF,
                          ' and it receives the shown form.
                          TestCalls.WhenShown("STAT_FFF", Sub(f)
                                                          Dim tv = CType(f, STAT_FFF).Tree_View
                                                          Dim last = tv.Nodes(tv.Nodes.Count - 1)
                                                          ' Selects the last root, then its first child, then
                                                          ' that child's first child, one level deeper each
                                                          ' time, in the order a user would click.
                                                          tv.SelectedNode = last
                                                          tv.SelectedNode = last.Nodes(0)
                                                          tv.SelectedNode = last.Nodes(0).Nodes(0)
                                                          ' Form_RR's handler must be registered before the
                                                          ' double-click handler is called, because that call
                                                          ' leads to Form_RR.
                                                          TestCalls.WhenShown("Form_RR", Sub(r)
                                                                                         Dim rr = CType(r, Form_RR)
                                                                                         caption = rr.Text : log = rr.Text_LOG.Text
                                                                                         ' The ZERO grid's cells are joined in row order,
                                                                                         ' with Nothing shown as "."; "X...X...." covers nine
                                                                                         ' cells and marks two of them.
                                                                                         zero = String.Concat(rr.Data_ZERO.Rows.Cast(Of DataGridViewRow).SelectMany(Function(w) w.Cells.Cast(Of DataGridViewCell)).Select(Function(c) If(c.Value, ".")))
                                                                                         ' Only the first row of the DEC grid is read; "2.."
                                                                                         ' means only its first cell holds a value.
                                                                                         dec = String.Concat(rr.Data_DEC.Rows(0).Cells.Cast(Of DataGridViewCell).Select(Function(c) If(c.Value, ".")))
                                                                                         r.Close()
                                                                                     End Sub)
                                                          ' The private double-click handler is called
                                                          ' directly with Nothing as its event arguments.
                                                          TestCalls.CallPrivate(f, "Tree_View_NodeMouseDoubleClick", tv, Nothing)
                                                          f.Close()
                                                      End Sub)
                          main.Menu_FormData.PerformClick()
                      End Sub)
        Assert.Equal("ФОРМА 001 РАЗДЕЛ 01", caption)
        Assert.Equal("стр.1 гр.1 = стр.2 гр.1 + стр.3 гр.1", log.Trim())
        Assert.Equal("X...X....", zero)
        Assert.Equal("2..", dec)
    End Sub

    <Fact>
    Public Sub NewFormIsWrittenAndCatalogued()
        Dim dir = TestEnv.Prepare("catalog")
        Dim roots = ""
        Run(Sub()
                          Dim main = TestEnv.StartStat()
                          TestCalls.WhenShown("STAT_FormAdd", Sub(f)
                                                              Dim a = CType(f, STAT_FormAdd)
                                                              ' Year 2025 and month 1 lead to the folder
                                                              ' 2025_01.002 and the file prefix 002_2501. TextBox5
                                                              ' holds 4, which is later written as N_PERIOD.
                                                              a.TextBox1.Text = "Новая форма" : a.TextBox2.Text = "002" : a.TextBox3.Text = "2025" : a.TextBox4.Text = "1" : a.TextBox5.Text = "4"
                                                              ' Calling LostFocus directly applies TextBox5, so
                                                              ' the grid rows exist before they are filled.
                                                              TestCalls.CallPrivate(a, "TextBox5_LostFocus", a, EventArgs.Empty)
                                                              a.DataGrid_View.Rows(0).Cells(0).Value = "2" : a.DataGrid_View.Rows(0).Cells(1).Value = "3"
                                                              a.DataGrid_View.Rows(1).Cells(0).Value = "1" : a.DataGrid_View.Rows(1).Cells(1).Value = "2"
                                                              ' A row typed into and cleared again holds "" rather than Nothing.
                                                              a.DataGrid_View.Rows(2).Cells(0).Value = "" : a.DataGrid_View.Rows(2).Cells(1).Value = ""
                                                              a.Button1.PerformClick()
                                                              f.Close()
                                                          End Sub)
                          main.Menu_FormAdd.PerformClick()
                          ' This handler is registered after the add dialog has closed, and it
                          ' reads the catalogue tree opened by Menu_FormCod.
                          TestCalls.WhenShown("STAT_FFF", Sub(f)
                                                          roots = Texts(CType(f, STAT_FFF).Tree_View.Nodes)
                                                          f.Close()
                                                      End Sub)
                          main.Menu_FormCod.PerformClick()
                      End Sub)
        Dim formDir = Path.Combine(dir, "FORM", "2025_01.002")
        Assert.Equal("Новая форма" & vbCrLf & "N_PERIOD 4" & vbCrLf, TestEnv.ReadText(Path.Combine(formDir, "002_2501.TXT")))
        Assert.Equal(" ;1;2;3;" & vbCrLf & "1" & vbCrLf & "2" & vbCrLf, TestEnv.ReadText(Path.Combine(formDir, "002_2501.01.STR")))
        ' The second grid row wrote section 02, but the third, holding empty strings, wrote no 03
        ' file.
        Assert.True(File.Exists(Path.Combine(formDir, "002_2501.02.STR")))
        Assert.False(File.Exists(Path.Combine(formDir, "002_2501.03.STR")))
        Assert.Contains("Форма зарегистрирована !!!", String.Join("|", TestEnv.Messages))
        Assert.Contains("002 - Новая форма", roots)
    End Sub

    ''' <summary>A form already there is not offered again; a new one with the section grid left empty is not registered.</summary>
    <Fact>
    Public Sub ExistingFormIsNotAddedAgain()
        Dim dir = TestEnv.Prepare("catalog")
        ' Starts as True, so a False result proves the handler ran and found neither the grid
        ' visible nor Button1 enabled.
        Dim gridShown As Boolean = True
        ' Opens the add dialog for a code and month of 2024 with 12 periods; press decides whether
        ' Button1 is clicked.
        Dim add = Sub(code As String, mm As String, press As Boolean)
                      Run(Sub()
                              Dim main = TestEnv.StartStat()
                              TestCalls.WhenShown("STAT_FormAdd", Sub(f)
                                                                      Dim a = CType(f, STAT_FormAdd)
                                                                      a.TextBox2.Text = code : a.TextBox3.Text = "2024" : a.TextBox4.Text = mm : a.TextBox5.Text = "12"
                                                                      TestCalls.CallPrivate(a, "TextBox5_LostFocus", a, EventArgs.Empty)
                                                                      ' Either a visible grid or an enabled Button1 counts
                                                                      ' as the form being offered.
                                                                      gridShown = a.DataGrid_View.Visible Or a.Button1.Enabled
                                                                      If press Then a.Button1.PerformClick()
                                                                      f.Close()
                                                                  End Sub)
                              main.Menu_FormAdd.PerformClick()
                          End Sub)
                  End Sub
        ' Form 001 dated 12/2024 is already in the data, so it must be refused before anything is
        ' pressed.
        add("001", "12", False)
        Assert.False(gridShown)
        Assert.Contains(TestEnv.Messages, Function(m) m.Contains("Форма с заданной датой начала эксплуатации уже существует"))
        ' FORM must still hold as many subfolders as the repository's config/FORM, so no folder
        ' was added.
        Assert.Equal(Directory.GetDirectories(Path.Combine(TestEnv.RepoDir(), "config", "FORM")).Length, Directory.GetDirectories(Path.Combine(dir, "FORM")).Length)
        ' Form 006 from 6/2024 is new, but Button1 is pressed with the section grid left
        ' untouched.
        add("006", "6", True)
        Assert.Contains(TestEnv.Messages, Function(m) m.Contains("Не определена размерность раздела"))
        Assert.DoesNotContain(TestEnv.Messages, Function(m) m.Contains("Форма зарегистрирована"))
        Assert.False(File.Exists(Path.Combine(dir, "FORM", "2024_06.006", "006_2406.TXT")))
    End Sub

    <Fact>
    Public Sub ClassifierSubsetGetsAUnitFromTheMasterList()
        Dim dir = TestEnv.Prepare("catalog")
        ' Writes a second subset, B, that holds only unit 3.
        File.WriteAllText(Path.Combine(dir, "SHIF", "SHIFB.TXT"), "3 ЮЖНЫЙ РАЙОН" & vbCrLf)
        Dim units = 0, subset = ""
        Run(Sub()
                          Dim main = TestEnv.StartStat()
                          TestCalls.WhenShown("Form_Классификатор", Sub(f)
                                                                    Dim k = CType(f, Form_Классификатор)
                                                                    units = k.Data_SHIF.Rows.Count
                                                                    ' Setting the combo text to its first item loads
                                                                    ' that subset into Data_Grid, and its first row's
                                                                    ' third cell holds the code "1".
                                                                    k.Combo_Box.Text = CStr(k.Combo_Box.Items(0))
                                                                    subset = CStr(k.Data_Grid.Rows(0).Cells(2).Value)
                                                                    ' The row for a new entry is not removed.
                                                                    Dim rows = k.Data_Grid.Rows.Count
                                                                    ' Column -1 addresses the row header, and rows-1 is
                                                                    ' the last row, the one for a new entry.
                                                                    TestCalls.CallPrivate(k, "Data_Grid_RowHeaderMouseDoubleClick", k.Data_Grid, New DataGridViewCellMouseEventArgs(-1, rows - 1, 0, 0, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0)))
                                                                    Assert.Equal(rows, k.Data_Grid.Rows.Count)
                                                                    ' Checks row 2 of the master list and calls the
                                                                    ' click handler, so that Перенести moves that unit
                                                                    ' into the subset.
                                                                    k.Data_SHIF.Rows(2).Cells(0).Value = True
                                                                    TestCalls.CallPrivate(k, "Data_SHIF_CellMouseClick", k.Data_SHIF, New DataGridViewCellMouseEventArgs(0, 2, 0, 0, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)))
                                                                    k.mnu_Перенести.PerformClick()
                                                                    ' Another subset is refused while this one is unsaved.
                                                                    k.Combo_Box.Text = "B"
                                                                    k.mnu_Сохранить.PerformClick()
                                                                    f.Close()
                                                                End Sub)
                          main.Menu_Классификатор_Редактировать.PerformClick()
                      End Sub)
        Assert.Equal(5, units)
        Assert.Equal("1", subset)
        Assert.Contains(TestEnv.Messages, Function(m) m.StartsWith("НЕ СОХРАНЕНО !!!"))
        Dim lines = TestEnv.ReadText(Path.Combine(dir, "SHIF", "SHIFA.TXT")).Split({vbCrLf}, StringSplitOptions.None)
        ' SHIFA now starts with unit 1 and the moved unit 2.
        Assert.Equal({"1 ЦЕНТРАЛЬНЫЙ РАЙОН", "2 СЕВЕРНЫЙ РАЙОН"}, lines.Take(2).ToArray())
        ' With the master list alone, it is still shown and a new subset can be made.
        File.Delete(Path.Combine(dir, "SHIF", "SHIFA.TXT"))
        File.Delete(Path.Combine(dir, "SHIF", "SHIFB.TXT"))
        Run(Sub()
                          Dim main = TestEnv.StartStat()
                          TestCalls.WhenShown("Form_Классификатор", Sub(f)
                                                                    Dim k = CType(f, Form_Классификатор)
                                                                    units = k.Data_SHIF.Rows.Count
                                                                    ' The handler for the prompt named "Form" types C
                                                                    ' and sets DialogResult to OK, which closes a form
                                                                    ' shown with ShowDialog.
                                                                    TestEnv.OnShown("Form", Sub(box)
                                                                                                box.Controls.OfType(Of TextBox)().First().Text = "C"
                                                                                                box.DialogResult = DialogResult.OK
                                                                                            End Sub)
                                                                    ' menu_SHIF asks for a subset name, and the name C
                                                                    ' typed in the prompt leads to SHIFC.TXT.
                                                                    k.menu_SHIF.PerformClick()
                                                                    f.Close()
                                                                End Sub)
                          main.Menu_Классификатор_Редактировать.PerformClick()
                      End Sub)
        Assert.Equal(5, units)
        Assert.True(File.Exists(Path.Combine(dir, "SHIF", "SHIFC.TXT")))
    End Sub

    <Theory>
    <InlineData("99:" & vbCrLf & " 1" & vbCrLf & " 2" & vbCrLf, "Центральный район=+|Северный район=+|Всего по области=S")>
    <InlineData("98:" & vbCrLf & " 1" & vbCrLf & " 2" & vbCrLf, "Центральный район=+|Северный район=+|Всего по области=-")>
    Public Sub PastYearClassifierShowsItsSummationAlgorithm(summ As String, expected As String)
        ' The second SUMM.TXT totals into 98, a code this year's classifier lacks.
        File.WriteAllText(Path.Combine(TestEnv.Prepare("catalog"), "SHIF", "2023_12", "SUMM.TXT"), summ)
        Dim caption = "", codes = "", alg = ""
        Run(Sub()
                          Dim main = TestEnv.StartStat()
                          TestCalls.WhenShown("Form_OLD_Классификатор", Sub(f)
                                                                        Dim o = CType(f, Form_OLD_Классификатор)
                                                                        caption = o.Text
                                                                        ' The codes column lists the units of the past
                                                                        ' classifier, which includes "2 (5)" and 99.
                                                                        codes = String.Join("|", o.Data_Grid.Rows.Cast(Of DataGridViewRow).Select(Function(w) CStr(w.Cells(0).Value)))
                                                                        TestCalls.WhenShown("STAT_Alg", Sub(g)
                                                                                                        ' Each algorithm row is read as the unit name, "=",
                                                                                                        ' and its mark.
                                                                                                        alg = String.Join("|", CType(g, STAT_Alg).Data_Grid.Rows.Cast(Of DataGridViewRow).Select(Function(w) w.Cells(0).Value & "=" & w.Cells(1).Value))
                                                                                                        g.Close()
                                                                                                    End Sub)
                                                                        o.Button1.PerformClick()
                                                                        f.Close()
                                                                    End Sub)
                          main.Menu_Классификатор_ПрошлыеГоды.PerformClick()
                      End Sub)
        ' The caption names the SHIF.TXT file in the 2023_12 folder.
        Assert.EndsWith("2023_12\SHIF.TXT", caption)
        Assert.StartsWith("1|2 (5)|99", codes)
        ' Totalling into 99 marks the total's row "S"; totalling into 98 leaves it "-".
        Assert.StartsWith(expected, alg)
    End Sub

    <Fact>
    Public Sub PeriodIsWrittenBackToTheIni()
        Dim dir = TestEnv.Prepare("catalog")
        Dim ini = Path.Combine(dir, "STAT_WIN.INI")
        Dim mm = ""
        Run(Sub()
                          Dim main = TestEnv.StartStat()
                          TestCalls.WhenShown("STAT_Period", Sub(f)
                                                             ' Only the month is changed before the dialog
                                                             ' closes; the year stays 2024.
                                                             CType(f, STAT_Period).Text_MM.Text = "11"
                                                             f.Close()
                                                         End Sub)
                          main.Menu_MMYYYY.PerformClick()
                          mm = main.Text_MM.Text
                      End Sub)
        Assert.Equal("11", mm)
        Dim text = TestEnv.ReadText(ini)
        ' The ini is rewritten with the new month, keeping the leading spaces and the sections
        ' that follow.
        Assert.Contains("[STAT_WIN]" & vbCrLf & " YYYY= 2024" & vbCrLf & " MM= 11" & vbCrLf, text)
        Assert.EndsWith("[DIR_EXPORT]" & vbCrLf & " .\EXPORT" & vbCrLf, text)
    End Sub

    <Fact>
    Public Sub CodeReplacementRebuildsTheDataFolder()
        Dim dir = TestEnv.Prepare("catalog")
        Dim firstShow = "", secondShow = ""
        Run(Sub()
                          Dim main = TestEnv.StartStat()
                          ' The first opening only reads the list and closes without Button1; the
                          ' second must show the same folder and then press it.
                          TestCalls.WhenShown("STAT_ChCod", Sub(f)
                                                            firstShow = Texts(CType(f, STAT_ChCod).Tree_View.Nodes)
                                                            f.Close()
                                                        End Sub)
                          main.Menu_ChangeCod.PerformClick()
                          TestCalls.WhenShown("STAT_ChCod", Sub(f)
                                                            Dim c = CType(f, STAT_ChCod)
                                                            secondShow = Texts(c.Tree_View.Nodes)
                                                            c.Button1.PerformClick()
                                                            f.Close()
                                                        End Sub)
                          main.Menu_ChangeCod.PerformClick()
                      End Sub)
        Assert.Equal("DAT_2412.001", firstShow)
        Assert.Equal(firstShow, secondShow)
        Assert.Contains("Данные перекодированы !!!", String.Join("|", TestEnv.Messages))
        Dim live = Path.Combine(dir, "DAT", "DAT_2412.001")
        ' After the replacement the live folder holds five files, with 3.01 and without 5.01.
        Assert.Equal({"1.01", "1.02", "2.01", "2.02", "3.01"}, Directory.GetFiles(live).Select(Function(p) Path.GetFileName(p)).OrderBy(Function(s) s).ToArray())
        Assert.Equal("1 3 3 3", File.ReadAllLines(Path.Combine(live, "3.01"))(0))
        ' Exactly one folder ending in " - ЗАМЕНА КОДОВ" must exist; it keeps the former 5.01 and
        ' the CORR_COD.TXT that was used, which no longer remains in SHIF.
        Dim arch = Directory.GetDirectories(Path.Combine(dir, "DAT"), "* - ЗАМЕНА КОДОВ").Single()
        Assert.True(File.Exists(Path.Combine(arch, "DAT_2412.001", "5.01")))
        Assert.True(File.Exists(Path.Combine(arch, "CORR_COD.TXT")))
        Assert.False(File.Exists(Path.Combine(dir, "SHIF", "CORR_COD.TXT")))
    End Sub

    <Fact>
    Public Sub FormatControlReportsTheWrongColumnCount()
        TestEnv.Prepare("catalog")
        Dim report = ""
        Run(Sub()
                          Dim main = TestEnv.StartStat()
                          TestCalls.WhenShown("STAT_Format", Sub(f)
                                                             Dim c = CType(f, STAT_Format)
                                                             ' Button1 runs the check before the tree is read.
                                                             c.Button1.PerformClick()
                                                             Dim n = c.Tree_View.Nodes(0)
                                                             ' Joins the first root's colour name, its children's
                                                             ' texts and its first child's children's texts.
                                                             report = n.ForeColor.Name & "|" & Texts(n.Nodes) & "|" & Texts(n.Nodes(0).Nodes)
                                                             f.Close()
                                                         End Sub)
                          main.Menu_Format.PerformClick()
                      End Sub)
        ' Section 02 is catalogued with 2 columns but unit 2's file has 3, so the root turns red.
        Assert.Equal("Red|раздел 02 ( строк - 2, граф - 2 )|Северный район ( 2 ) - количество граф ( 3 ) не равно каталогизированному значению !!!", report)
    End Sub

    <Fact>
    Public Sub ArchiveCopiesThePeriodIntoTheNextNumberedFolder()
        Dim dir = TestEnv.Prepare("catalog")
        Run(Sub()
                          Dim main = TestEnv.StartStat()
                          main.Menu_Архивировать.PerformClick()
                      End Sub)
        Assert.Contains(TestEnv.Messages, Function(m) m.Contains("Архивация завершена !!!"))
        ' The archive folder is named after the period folder, with 002 and a bracketed part;
        ' Single requires exactly one match.
        Dim arch = Directory.GetDirectories(Path.Combine(dir, "DAT", "_ARCHIVE"), "DAT_2412.001 - 002 (*)").Single()
        Assert.Equal(File.ReadAllText(Path.Combine(dir, "DAT", "DAT_2412.001", "1.01")), File.ReadAllText(Path.Combine(arch, "1.01")))
        ' The copy holds five files, and its 1.01 matches the live one.
        Assert.Equal(5, Directory.GetFiles(arch).Length)
    End Sub

    <Fact>
    Public Sub ComparisonWithTheArchiveShowsTheChangedValue()
        Dim dir = TestEnv.Prepare("catalog")
        Run(Sub()
                          Dim main = TestEnv.StartStat()
                          main.Menu_Сравнение.PerformClick()
                      End Sub)
        ' The page is written at the top of the data folder; LastPage uses forward slashes, hence
        ' the Replace.
        Dim page = Directory.GetFiles(dir, "V_ARCHIVE-*.HTM").Single()
        Assert.Equal(page, Stubs.InternetExplorer.LastPage.Replace("\", "/"))
        Dim html = TestEnv.ReadText(page)
        Assert.Contains("ФОРМА  001", html)
        Assert.Contains("Центральный район - раздел 01", html)
        ' The changed cell shows "21/20".
        Assert.Contains("21/20", html)
        ' With an empty archive, the box names the archive folder.
        Directory.Delete(Path.Combine(dir, "DAT", "_ARCHIVE"), True)
        Directory.CreateDirectory(Path.Combine(dir, "DAT", "_ARCHIVE"))
        ' Clearing the messages makes the assertions see only the second run.
        TestEnv.Messages.Clear()
        Run(Sub() TestEnv.StartStat().Menu_Сравнение.PerformClick())
        Assert.Contains(TestEnv.Messages, Function(m) m.StartsWith("Нет данных !!!: ") AndAlso m.Contains("_ARCHIVE"))
        Assert.Contains(TestEnv.Messages, Function(m) m.StartsWith("Нет архивных данных !!!"))
    End Sub

    <Fact>
    Public Sub SettingsUpdateCopiesAPackageFromTheProgramFolder()
        Dim dir = TestEnv.Prepare("catalog")
        Dim sections = 0
        Run(Sub()
                          Dim main = TestEnv.StartStat()
                          TestCalls.WhenShown("Stat_Update", Sub(f)
                                                             Dim tv = CType(f, Stat_Update).Tree_View
                                                             ' The " >> UPDATE" node sits under the first root;
                                                             ' Single fails if it is absent or repeated.
                                                             Dim upd = tv.Nodes(0).Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = " >> UPDATE")
                                                             upd.Expand()
                                                             tv.SelectedNode = upd.Nodes(0)
                                                             ' The private double-click handler is called for the
                                                             ' selected package.
                                                             TestCalls.CallPrivate(f, "Tree_View_DoubleClick", tv, EventArgs.Empty)
                                                             f.Close()
                                                         End Sub)
                          main.Menu_Update.PerformClick()
                          ' Finds the g_A_Form entry whose base period is "202412" and counts the
                          ' array stored at i_FORM_RR, which is 3 after the update.
                          sections = CType(main.g_A_Form.Cast(Of Object()).Single(Function(a) a(main.i_FORM_BASE_PER) = "202412")(main.i_FORM_RR), Object()).Length
                      End Sub)
        Assert.Contains(TestEnv.Messages, Function(m) m.Contains("Настройки скопированы !!!"))
        Assert.True(File.Exists(Path.Combine(dir, "FORM", "2024_12.001", "001_2412.03.STR")))
        ' The previous settings are kept in a folder "2024_12.001 - *" that has the old 02.STR but
        ' not the new 03.STR.
        Dim backup = Directory.GetDirectories(Path.Combine(dir, "FORM"), "2024_12.001 - *").Single()
        Assert.True(File.Exists(Path.Combine(backup, "001_2412.02.STR")))
        Assert.False(File.Exists(Path.Combine(backup, "001_2412.03.STR")))
        Assert.Equal(3, sections)
    End Sub
End Class
