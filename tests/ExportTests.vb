Imports System.Reflection
Imports WindowsApplication1

''' <summary>
''' Export, summation, summators and unit deletion on tests/data/export:
''' DAT\DAT_2412.001 holds form 001 reports of units 1 and 2 (sections 01 and 02) and of unit 3
''' (section 01 only, all zeros); config/SHIF/SUMM2.TXT sums 1, 2, 3 into 99.
''' A report file DAT\DAT_YYMM.FFF\&lt;code&gt;.NN (NN the section) is CRLF text: a status line
''' "PR_&lt;mark&gt;" (the loader writes ++/+0, data entry and summation "PR_? "), the header
''' "! 0000 FFF NN YY MM code", then one line per row: the row number and the column values,
''' separated by single spaces (readers skip lines not starting with a digit, drop ";" and take "."
''' as the decimal comma).
''' </summary>
Public Class ExportTests
    ''' <summary>
    ''' Expected file contents are built with this constant because report and export files are
    ''' compared as CRLF text, line break for line break.
    ''' </summary>
    Private Const Crlf As String = vbCrLf

    ''' <summary>Raises a control's event the way Windows Forms does, through its protected On... method.</summary>
    Private Shared Sub Raise(c As Control, method As String, e As EventArgs)
        ' GetMethod looks up the protected On... method whose single parameter type is the runtime
        ' type of e, so a MouseEventArgs finds OnMouseDoubleClick(MouseEventArgs); a wrong name or
        ' argument type leaves Nothing and the Invoke throws, failing the test.
        c.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(c, {e})
    End Sub

    Private Shared Sub DoubleClick(tv As TreeView, node As TreeNode)
        ' The event arguments carry only the left button, two clicks and zero coordinates, never a
        ' node, so the node is made the selected one before the double-click is raised.
        tv.SelectedNode = node
        Raise(tv, "OnMouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0))
    End Sub

    Private Shared Function Node(nodes As TreeNodeCollection, part As String) As TreeNode
        ' Matching is by substring, so "( 2 )" or "[02]" picks a unit out of longer node texts;
        ' First throws when nothing matches, which fails the test rather than acting on a wrong
        ' node.
        Return nodes.Cast(Of TreeNode)().First(Function(n) n.Text.Contains(part))
    End Function

    Private Shared Function Dat(dir As String, name As String) As String
        ' The report folder of form 001 for period 2412 (YYMM), where every report file of the
        ' fixture lives.
        Return Path.Combine(dir, "DAT", "DAT_2412.001", name)
    End Function

    ''' <summary>Writes unit 2's code in the register and the summator as 02; its files stay named 2.NN.</summary>
    Private Shared Sub LeadingZero(dir As String)
        ' Both the unit register and the summator must carry the same code, so both files are
        ' rewritten.
        For Each name In {"SHIF.TXT", "SUMM2.TXT"}
            Dim file = Path.Combine(dir, "SHIF", name)
            ' Only a "2" that follows a CRLF is changed, so "…CRLF2CRLF" becomes "…CRLF02CRLF"
            ' while the first line of the file, having no CRLF before it, is left as it is.
            IO.File.WriteAllText(file, TestEnv.ReadText(file).Replace(Crlf & "2", Crlf & "02"))
        Next
    End Sub

    Private Shared Sub AddKeys(dir As String, keys As String)
        Dim ini = Path.Combine(dir, "STAT_WIN.INI")
        ' The keys go in as new lines right after the SUMM2.TXT line of the ini; if that line with
        ' its CRLF is absent, Replace changes nothing and no right is added. Several keys are
        ' passed joined by CRLF.
        File.WriteAllText(ini, TestEnv.ReadText(ini).Replace("SUMM2.TXT" & Crlf, "SUMM2.TXT" & Crlf & keys & Crlf))
    End Sub

    <Fact>
    Public Sub ExportDataWritesFolderAndReportFiles()
        Dim dir = TestEnv.Prepare("export")
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          ' The callback must be registered before the menu click below that opens
                          ' Stat_Export; it then drives the dialog once it is shown.
                          TestCalls.WhenShown("Stat_Export", Sub(f)
                                                      Dim ex = CType(f, Stat_Export)
                                                      Dim folder = ex.Tree_View.Nodes(0)
                                                      Assert.Equal("2024 12 001 - ЧИСЛЕННОСТЬ И ЗАНЯТОСТЬ", folder.Text)
                                                      ' Double-clicking the folder node exports the whole
                                                      ' folder into "2024 12 001.TXT", which is checked
                                                      ' after the run.
                                                      DoubleClick(ex.Tree_View, folder)
                                                      ' Double-clicking unit 2's node writes that unit's
                                                      ' report file, "2_001_2412.TXT".
                                                      DoubleClick(ex.Tree_View, Node(folder.Nodes, "( 2 )"))
                                                      ' The ";" variant, as STAT_VV's export calls it.
                                                      ex.Export_Reg_(".\DAT\DAT_2412.001\1", "001", "24", "12", "0001", True, 1)
                                                  End Sub)
                          main.Menu_Export.PerformClick()
                      End Sub)
        ' Assertions made inside the shown-form callback are checked once more through
        ' TestCalls.Failure after RunUi returns.
        Assert.Null(TestCalls.Failure)
        Dim folderText = TestEnv.ReadText(Path.Combine(dir, "EXPORT", "2024 12 001.TXT"))
        ' Unit 1's section 01 is copied row by row: the row number and then the column values,
        ' each separated by a single space.
        Assert.Contains("! 0000 001 01 24 12 1" & Crlf & "1 1 2 3" & Crlf & "2 4 5 6" & Crlf & "3 7 8 9" & Crlf, folderText)
        ' The decimal point in unit 2's section 02 value 0.25 is kept as written in the export.
        Assert.Contains("! 0000 001 02 24 12 2" & Crlf & "1 0.25 1" & Crlf & "2 1 1" & Crlf, folderText)
        Assert.Contains("! 0000 001 01 24 12 3" & Crlf & "1 0 0 0", folderText)
        ' The folder export keeps only headers and rows and drops the "PR_" status lines, unlike
        ' the period export checked in the next test.
        Assert.DoesNotContain("PR_", folderText)
        Dim report = TestEnv.ReadText(Path.Combine(dir, "EXPORT", "2_001_2412.TXT"))
        Assert.StartsWith("! 0000 001 01 24 12 2" & Crlf & "1 10 20 30" & Crlf, report)
        Assert.Contains("! 0000 001 02 24 12 2" & Crlf & "1 0.25 1" & Crlf, report)
        ' This call's file numbers rows with two digits and ends every line with ";", including
        ' the header line.
        Assert.Contains("! 0000 001 01 24 12 0001;" & Crlf & "01 1 2 3;" & Crlf & "02 4 5 6;" & Crlf,
                        TestEnv.ReadText(Path.Combine(dir, "EXPORT", "0001_001_2412.TXT")))
    End Sub

    <Fact>
    Public Sub ExportForPeriodWritesUnitReportPeriodAndAllPeriodsFiles()
        Dim dir = TestEnv.Prepare("export")
        ' The register now says 02 while the files remain 2.NN, so the unit file is named after
        ' the register code "02" plus the period as YYYYMM.
        LeadingZero(dir)
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          TestCalls.WhenShown("Stat_Export", Sub(f)
                                                      Dim ex = CType(f, Stat_Export)
                                                      Assert.True(ex.Button_ALL.Visible AndAlso ex.Button_REG.Visible)
                                                      ' Exports unit 02 for the period; its file keeps the
                                                      ' status line "PR_++" ahead of the header.
                                                      DoubleClick(ex.Tree_View, Node(ex.Tree_View.Nodes, "[02]"))
                                                      ' Double-clicking a child of unit 1's node, rather
                                                      ' than the unit itself, writes the per-report file
                                                      ' "1_001_2412.TXT" instead.
                                                      DoubleClick(ex.Tree_View, Node(ex.Tree_View.Nodes, "[1]").Nodes(0))
                                                      ex.Tree_View.SelectedNode = Node(ex.Tree_View.Nodes, "[3]")
                                                      ' Button_REG exports the selected unit 3, whose file
                                                      ' "3.TXT" starts with its status "PR_+0".
                                                      ex.Button_REG.PerformClick()
                                                      ' Button_ALL writes "2024_12.TXT", into which all
                                                      ' five section files of the three units go.
                                                      ex.Button_ALL.PerformClick()
                                                  End Sub)
                          main.Menu_Exp_Period.PerformClick()
                      End Sub)
        Assert.Null(TestCalls.Failure)
        Dim unit = TestEnv.ReadText(Path.Combine(dir, "EXPORT", "02_202412.TXT"))
        ' The header still says 2, as written inside the report file; only the file name takes the
        ' register's 02.
        Assert.StartsWith("PR_++" & Crlf & "! 0000 001 01 24 12 2" & Crlf & "1 10 20 30", unit)
        Assert.Contains("! 0000 001 02 24 12 2" & Crlf & "1 0.25 1", unit)
        Assert.StartsWith("! 0000 001 01 24 12 1" & Crlf & "1 1 2 3", TestEnv.ReadText(Path.Combine(dir, "EXPORT", "1_001_2412.TXT")))
        Assert.StartsWith("PR_+0" & Crlf & "! 0000 001 01 24 12 3" & Crlf & "1 0 0 0", TestEnv.ReadText(Path.Combine(dir, "EXPORT", "3.TXT")))
        Dim all = TestEnv.ReadText(Path.Combine(dir, "EXPORT", "2024_12.TXT"))
        For Each header In {"! 0000 001 01 24 12 1", "! 0000 001 02 24 12 1", "! 0000 001 01 24 12 2", "! 0000 001 02 24 12 2", "! 0000 001 01 24 12 3"}
            Assert.Contains(header, all)
        Next
    End Sub

    ''' <summary>
    ''' Three members, one missing its section 02 file, decimals written with a comma and with a
    ''' point: each form section gets one totals file, written once; a second run moves them to ARCHIVE.
    ''' </summary>
    <Fact>
    Public Sub SummationAddsMembersIntoTargetPerSectionAndArchivesOldTotals()
        Dim dir = TestEnv.Prepare("export")
        ' Totals being replaced are moved into this subfolder of the report folder.
        Dim archive = Path.Combine(dir, "DAT", "DAT_2412.001", "ARCHIVE")
        Dim grid As New List(Of String)
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          TestCalls.WhenShown("STAT_Summ", Sub(f)
                                                    Dim sm = CType(f, STAT_Summ)
                                                    sm.Tree_View.SelectedNode = sm.Tree_View.Nodes(0)
                                                    ' The first summation writes 99.01 and 99.02 and
                                                    ' adds the target's node under the folder.
                                                    sm.Button_Summ.PerformClick()
                                                    Assert.Contains(sm.Tree_View.Nodes(0).Nodes.Cast(Of TreeNode)(), Function(n) n.Text = "ВСЕГО ПО ОБЛАСТИ ( 99 )")
                                                    ' After a single run nothing has been archived yet,
                                                    ' because there were no earlier totals to move.
                                                    Assert.False(Directory.Exists(archive) AndAlso Directory.GetFiles(archive).Length > 0)
                                                    ' The second run replaces the totals it wrote a
                                                    ' moment ago, so exactly those two files end up in
                                                    ' ARCHIVE.
                                                    sm.Button_Summ.PerformClick()
                                                    ' This is nested and registered before Button_Alg,
                                                    ' so that it catches the STAT_Alg form that the
                                                    ' click opens.
                                                    TestCalls.WhenShown("STAT_Alg", Sub(a)
                                                                             For Each r As DataGridViewRow In CType(a, STAT_Alg).Data_Grid.Rows
                                                                                 ' Each row is recorded as its header text and column
                                                                                 ' 1, and a row with neither yields ":".
                                                                                 grid.Add(CStr(r.HeaderCell.Value) & ":" & CStr(r.Cells(1).Value))
                                                                             Next
                                                                         End Sub)
                                                    sm.Button_Alg.PerformClick()
                                                End Sub)
                          main.Menu_Summ.PerformClick()
                      End Sub)
        Assert.Null(TestCalls.Failure)
        ' Row by row, units 1 and 2 are added, for example 1+10=11 and 3+30=33; unit 3 contributes
        ' only zeros. The status is "PR_? " with a trailing space.
        Assert.Equal("PR_? " & Crlf & "! 0000 001 01 24 12 99" & Crlf & "1 11 22 33" & Crlf & "2 44 55 66" & Crlf & "3 77 88 99" & Crlf,
                     TestEnv.ReadText(Dat(dir, "99.01")))
        ' Unit 3 has no section 02 file, so only units 1 and 2 count: 0.25 from unit 2 plus unit
        ' 1's 1.5 gives 1,75. The total is written with a decimal comma even though unit 2 wrote a
        ' point.
        Assert.Equal("PR_? " & Crlf & "! 0000 001 02 24 12 99" & Crlf & "1 1,75 3" & Crlf & "2 4 5" & Crlf,
                     TestEnv.ReadText(Dat(dir, "99.02")))
        ' The last five characters of each path are the file name, and sorting them makes the
        ' comparison independent of the order in which files are listed.
        Assert.Equal({"99.01", "99.02"}, Directory.GetFiles(archive).Select(Function(p) p.Substring(p.Length - 5)).OrderBy(Function(p) p).ToArray())
        ' Empty rows are dropped and the rest are sorted as strings, which is why "100:---" falls
        ' between "1:+" and "2:+".
        Assert.Equal({"1:+", "100:---", "2:+", "3:+", "99:S"}, grid.Where(Function(g) g <> ":").OrderBy(Function(g) g).ToArray())
    End Sub

    <Fact>
    Public Sub FormingSummatorsFromTheUnitRegisterWritesSummFiles()
        Dim dir = TestEnv.Prepare("export")
        ' Rows 0-4 are the whole (100, marked), units 1, 2, 3 and 99: 99 as a root, 1, 2 and 3 below it.
        FormSummators(Sub(fs)
                          ' The root stays selected for the whole loop, so every double-clicked
                          ' row is added directly below unit 99.
                          fs.Tree_View.SelectedNode = fs.Tree_View.Nodes(0)
                          For Each r In {0, 1, 2, 3}
                              RowDoubleClick(fs.Data_Grid, r)
                          Next
                      End Sub)
        ' What the dialog writes is the shipped summator, which Суммирование reads at the start
        ' (SummationAddsMembersIntoTargetPerSectionAndArchivesOldTotals); the header is the first line of SHIF.TXT, the whole.
        Assert.Equal("99:" & Crlf & "1" & Crlf & "2" & Crlf & "3" & Crlf, TestEnv.ReadText(Path.Combine(dir, "SHIF", "SUMM2.TXT")))
        ' The file built here matches the config file of the repository byte for byte.
        Assert.Equal(TestEnv.ReadText(Path.Combine(TestEnv.RepoDir(), "config", "SHIF", "SUMM2.TXT")), TestEnv.ReadText(Path.Combine(dir, "SHIF", "SUMM2.TXT")))
        Assert.Equal("100:" & Crlf & "99" & Crlf, TestEnv.ReadText(Path.Combine(dir, "SHIF", "SUMM3.TXT")))
        ' A SUMM1.TXT is written by neither arrangement.
        Assert.False(File.Exists(Path.Combine(dir, "SHIF", "SUMM1.TXT")))
        ' A chain 99 > 1 > 2 > 3: group 1 has no member without children, so it is not written.
        dir = TestEnv.Prepare("export")
        FormSummators(Sub(fs)
                          Dim parent = fs.Tree_View.Nodes(0)
                          For Each r In {1, 2, 3}
                              ' Selecting the child that was just added before each double-click
                              ' nests every unit one level deeper, so the rows form the chain 99 >
                              ' 1 > 2 > 3.
                              fs.Tree_View.SelectedNode = parent
                              RowDoubleClick(fs.Data_Grid, r)
                              parent = parent.Nodes(0)
                          Next
                      End Sub)
        ' Only the group of unit 99 is written, and it lists only its direct child, 1.
        Assert.Equal("99:" & Crlf & "1" & Crlf, TestEnv.ReadText(Path.Combine(dir, "SHIF", "SUMM2.TXT")))
        Assert.False(File.Exists(Path.Combine(dir, "SHIF", "SUMM1.TXT")))
        ' A register without entries (and no summators) offers no adding.
        dir = TestEnv.Prepare("export")
        Array.ForEach(Directory.GetFiles(Path.Combine(dir, "SHIF"), "SUMM*.TXT"), Sub(f) File.Delete(f))
        ' An empty register gives the dialog no units to offer.
        File.WriteAllText(Path.Combine(dir, "SHIF", "SHIF.TXT"), "")
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          ' The check is on Available, not on Visible, for the add menu item.
                          TestCalls.WhenShown("Form_SUMM", Sub(f) Assert.False(CType(f, Form_SUMM).menu_Добавить.Available))
                          main.menu_ФормированиеСумматоров.PerformClick()
                      End Sub)
        Assert.Null(TestCalls.Failure)
    End Sub

    ''' <summary>Формирование сумматоров in group mode: unit 99 (row 4) as the root, then build adds
    ''' below it, and Сохранить.</summary>
    Private Shared Sub FormSummators(build As Action(Of Form_SUMM))
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          TestCalls.WhenShown("Form_SUMM", Sub(f)
                                                    Dim fs = CType(f, Form_SUMM)
                                                    ' Group mode has to be switched on before any row is
                                                    ' double-clicked, because the first double-click, on
                                                    ' row 4, places unit 99 as the root.
                                                    fs.menu_Группу.PerformClick()
                                                    RowDoubleClick(fs.Data_Grid, 4)
                                                    build(fs)
                                                    ' Saving comes last, after build has added its rows,
                                                    ' so the SUMM files reflect the whole tree.
                                                    fs.menu_Сохранить.PerformClick()
                                                End Sub)
                          main.menu_ФормированиеСумматоров.PerformClick()
                      End Sub)
        Assert.Null(TestCalls.Failure)
    End Sub

    Private Shared Sub RowDoubleClick(g As DataGridView, row As Integer)
        ' Column 1 of the given row is double-clicked with the left button and zero coordinates,
        ' through the grid's protected OnCellMouseDoubleClick.
        Raise(g, "OnCellMouseDoubleClick", New DataGridViewCellMouseEventArgs(1, row, 0, 0, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0)))
    End Sub

    <Fact>
    Public Sub DeletionFollowsMenuAndRightsAndExportAfterItOpensInExportMode()
        Dim dir = TestEnv.Prepare("export")
        ' Both deletion rights are granted, each key on its own ini line.
        AddKeys(dir, "DEL_PODR" & Crlf & "DEL_0PODR")
        LeadingZero(dir)
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          TestCalls.WhenShown("Stat_Export", Sub(f)
                                                      Dim ex = CType(f, Stat_Export)
                                                      Assert.Equal("Удаление подразделения.", ex.Text)
                                                      ' The first child of unit 02 is double-clicked,
                                                      ' which removes both of unit 2's files, 2.01 and
                                                      ' 2.02.
                                                      DoubleClick(ex.Tree_View, Node(ex.Tree_View.Nodes, "[02]").Nodes(0))
                                                  End Sub)
                          main.Menu_Уд_Подр.PerformClick()
                          TestCalls.WhenShown("Stat_Export", Sub(f)
                                                      Dim ex = CType(f, Stat_Export)
                                                      Assert.Equal("Удаление подразделений с нулевыми отчетами.", ex.Text)
                                                      ' Double-clicking the folder node removes reports
                                                      ' that are all zeros; here that is unit 3's 3.01,
                                                      ' and a message is shown.
                                                      DoubleClick(ex.Tree_View, ex.Tree_View.Nodes(0))
                                                  End Sub)
                          main.Menu_УдалениеПодр0.PerformClick()
                          TestCalls.WhenShown("Stat_Export", Sub(f)
                                                      Dim ex = CType(f, Stat_Export)
                                                      ' Stat_Export is the same dialog for deletion and
                                                      ' for export, so after the two deletions it must
                                                      ' come back with the export title and button text.
                                                      Assert.Equal("Экспорт данных.", ex.Text)
                                                      Assert.Equal("Выгрузить все", ex.Button_ALL.Text)
                                                      ex.Tree_View.SelectedNode = ex.Tree_View.Nodes(0)
                                                      DoubleClick(ex.Tree_View, ex.Tree_View.Nodes(0).Nodes(0))
                                                  End Sub)
                          main.Menu_Export.PerformClick()
                      End Sub)
        Assert.Null(TestCalls.Failure)
        ' Each one of the deleted files has to be gone.
        Assert.False(File.Exists(Dat(dir, "2.01")) OrElse File.Exists(Dat(dir, "2.02")) OrElse File.Exists(Dat(dir, "3.01")))
        Assert.Contains(TestEnv.Messages, Function(m) m.Contains("УДАЛЕНЫ НУЛЕВЫЕ ОТЧЕТЫ") AndAlso m.Contains("Южный район"))
        ' Unit 1 is untouched and is still exported afterwards.
        Assert.True(File.Exists(Dat(dir, "1.01")) AndAlso File.Exists(Dat(dir, "1.02")))
        Assert.StartsWith("! 0000 001 01 24 12 1", TestEnv.ReadText(Path.Combine(dir, "EXPORT", "1_001_2412.TXT")))

        ' The zero-report right alone does not open the unit deletion.
        dir = TestEnv.Prepare("export")
        ' Only the zero-report key is granted here.
        AddKeys(dir, "DEL_0PODR")
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          ' If the dialog opened anyway, this added message would make the exact
                          ' comparison below fail.
                          TestCalls.WhenShown("Stat_Export", Sub(f) TestEnv.Messages.Add("FAILED opened"))
                          main.Menu_Уд_Подр.PerformClick()
                      End Sub)
        ' The rights message has to be the only message shown.
        Assert.Equal({"???: У Вас нет прав для удаления !!!"}, TestEnv.Messages.ToArray())
        Assert.True(File.Exists(Dat(dir, "2.01")))
    End Sub

    <Fact>
    Public Sub StrayFileInDatFolderStopsFolderExportWithMessage()
        Dim dir = TestEnv.Prepare("export")
        ' A file that is not named like a report is placed among the reports.
        File.WriteAllText(Dat(dir, "Thumbs.db"), "x")
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          TestCalls.WhenShown("Stat_Export", Sub(f)
                                                      Dim ex = CType(f, Stat_Export)
                                                      ex.Tree_View.SelectedNode = ex.Tree_View.Nodes(0)
                                                      DoubleClick(ex.Tree_View, ex.Tree_View.Nodes(0))
                                                  End Sub)
                          main.Menu_Export.PerformClick()
                      End Sub)
        ' The message names the stray file without its extension, and the folder export stops,
        ' writing no file.
        Assert.Equal({"Ошибка при экспорте данных !!!: Thumbs"}, TestEnv.Messages.ToArray())
        Assert.False(File.Exists(Path.Combine(dir, "EXPORT", "2024 12 001.TXT")))
        ' An emptied folder: its "Нет данных" node exports nothing, and the folder reports it.
        dir = TestEnv.Prepare("export")
        ' Every file in the report folder is deleted, so the folder's tree shows a "Нет данных"
        ' child.
        Array.ForEach(Directory.GetFiles(Path.Combine(dir, "DAT", "DAT_2412.001")), Sub(f) File.Delete(f))
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          TestCalls.WhenShown("Stat_Export", Sub(f)
                                                      Dim tv = CType(f, Stat_Export).Tree_View
                                                      tv.SelectedNode = tv.Nodes(0)
                                                      DoubleClick(tv, tv.Nodes(0).Nodes(0))
                                                      ' Only this double-click on the folder adds a
                                                      ' message; the one on the child before it adds none,
                                                      ' as the exact array proves.
                                                      DoubleClick(tv, tv.Nodes(0))
                                                  End Sub)
                          main.Menu_Export.PerformClick()
                      End Sub)
        Assert.Null(TestCalls.Failure)
        Assert.Equal({"Ошибка при экспорте данных !!!: Нет данных"}, TestEnv.Messages.ToArray())
        Assert.False(File.Exists(Path.Combine(dir, "EXPORT", "2024 12 001.TXT")))
    End Sub
End Class
