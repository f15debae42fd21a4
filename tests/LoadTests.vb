Imports WindowsApplication1

''' <summary>Загрузка ТХТ / EXCEL, импорт, логический контроль: the dialogs of the Сервис menu run
''' on tests/data/load (IMPORT files, FORM\2024_12.001\001_2412.01.LOG, DAT of 2412 and 2312).</summary>
Public Class LoadTests
    Private Shared Function Find(nodes As TreeNodeCollection, part As String) As TreeNode
        For Each n As TreeNode In nodes
            If n.Text.Contains(part) Then Return n
            Dim c = Find(n.Nodes, part)
            If c IsNot Nothing Then Return c
        Next
        Return Nothing
    End Function

    ''' <summary>Starts STAT, clicks the menu handler, and runs action on the dialog it shows.</summary>
    Private Shared Sub Menu(handler As String, dialog As String, action As Action(Of Form))
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          TestCalls.WhenShown(dialog, action)
                          CallPrivate(main, handler, main, EventArgs.Empty)
                      End Sub)
        If TestCalls.Failure IsNot Nothing Then Throw New Exception(TestCalls.Failure.Message & " | " & String.Join(" | ", TestEnv.Messages), TestCalls.Failure)
    End Sub

    ''' <summary>Selects the node whose text holds part and double-clicks it.</summary>
    Private Shared Function Open(tree As TreeView, part As String) As TreeNode
        tree.SelectedNode = Find(tree.Nodes, part)
        CallPrivate(tree.FindForm(), "Tree_View_DoubleClick", tree, EventArgs.Empty)
        Return tree.SelectedNode
    End Function

    Private Shared Function Dat(dir As String, yymm As String, name As String) As String
        Return TestEnv.ReadText(Path.Combine(dir, "DAT", "DAT_" & yymm & ".001", name))
    End Function

    <Fact>
    Public Sub TxtLoadOneReport()
        Dim dir = TestEnv.Prepare("load")
        Menu("Menu_Load_1_Click", "Stat_LoadDD", Sub(f)
                                                      Dim d = CType(f, Stat_LoadDD)
                                                      d.Check_Box.Checked = True
                                                      Assert.EndsWith("ЗАГРУЖЕН !!!", Open(d.Tree_View, "1_001_2412").Text)
                                                  End Sub)
        ' The LOG of section 01 holds: all its rules hold for unit 1; section 02 has no LOG.
        Assert.Equal("PR_++" & vbCrLf & "! 0000 001 01 24 12 1" & vbCrLf & "1 10 20 30" & vbCrLf & "2 1 2 3" & vbCrLf & "3 11 22 33" & vbCrLf, Dat(dir, "2412", "1.01"))
        Assert.StartsWith("PR_??" & vbCrLf & "! 0000 001 02 24 12 1" & vbCrLf & "1 5 6", Dat(dir, "2412", "1.02"))
        ' The replaced data of unit 1 in ARCHIVE, the input in IMPORT\ARCHIVE.
        Dim arch = Directory.GetFiles(Path.Combine(dir, "DAT", "DAT_2412.001", "ARCHIVE"))
        Assert.Single(arch)
        Assert.Contains("1 1 1 1", TestEnv.ReadText(arch(0)))
        Assert.True(File.Exists(Path.Combine(dir, "IMPORT", "ARCHIVE", "2412", "001", "1_001_2412.TXT")))
    End Sub

    <Fact>
    Public Sub LogicControlRules()
        ' Unit 3 breaks every rule of the LOG: a comparison, a link to section 02, to the year before
        ' and to December of the year before (-0-12), a row range, SUMM_S, SUMM_G and an IF; its file
        ' carries a third section, which form 001 does not have. Then offset placeholders: several values,
        ' a span, two offsets on one line.
        Dim dir = TestEnv.Prepare("load")
        File.AppendAllText(Path.Combine(dir, "FORM", "2024_12.001", "001_2412.01.LOG"),
                           String.Join(vbCrLf, "", "// СДВИГ ЗНАЧЕНИЙ", "S= 3,2", "1\(S-1)\1 > 0", "",
                                       "// СДВИГ ДИАПАЗОНА", "S= 2-3", "1\(S-1)\1 > 0", "", "// ДВА СДВИГА", "S= 0", "1\(S+1)\1 - 1\(S+2)\1 < 10", ""))
        Menu("Menu_Load_1_Click", "Stat_LoadDD", Sub(f) Open(CType(f, Stat_LoadDD).Tree_View, "3_001_2412"))
        Assert.StartsWith("PR_??" & vbCrLf & "! 0000 001 01 24 12 3" & vbCrLf & "1 10 20 5", Dat(dir, "2412", "3.01"))
        Dim log = TestEnv.ReadText(Directory.GetFiles(Path.Combine(dir, "TEMP"), "LOG_3_001-*.HTM").Single())
        For Each part In {"// СРАВНЕНИЕ", "10  <> -2 * 10", "// ДРУГОЙ РАЗДЕЛ", "10  <  50", "// ПРОШЛЫЙ ГОД",
                          "// ДЕКАБРЬ ПРОШЛОГО ГОДА", "20  <  30", "// ДИАПАЗОН СТРОК", "-2 < 0",
                          "// СУММА СТРОК", "8 <> 99", "// СУММА ГРАФ", "121 <> 40", "// УСЛОВИЕ", "НАРУШЕНО УСЛОВИЕ : ЕСЛИ",
                          "// СДВИГ ЗНАЧЕНИЙ", "// СДВИГ ДИАПАЗОНА", "// ДВА СДВИГА"}
            Assert.Contains(part, log)
        Next
        Assert.DoesNotContain("ВНИМАНИЕ", log)
        ' A section beyond the catalogue (03) is written too, unchecked.
        Assert.StartsWith("PR_??" & vbCrLf & "! 0000 001 03 24 12 3", Dat(dir, "2412", "3.03"))
    End Sub

    <Fact>
    Public Sub SumOfRowsPastTheLastIsReported()
        Dim dir = TestEnv.Prepare("load")
        File.AppendAllText(Path.Combine(dir, "FORM", "2024_12.001", "001_2412.01.LOG"), "// ВСЕ" & vbCrLf & "SUMM_S(1,3,1) >= 0" & vbCrLf & "// ЛИШНЯЯ" & vbCrLf & "SUMM_S(1,4,1) >= 0" & vbCrLf)
        Menu("Menu_Load_1_Click", "Stat_LoadDD", Sub(f) Open(CType(f, Stat_LoadDD).Tree_View, "1_001_2412"))
        Assert.Equal({"SUMM_S(1,4,1) >= 0: Конечная позиция суммарного диапазона > количества строк !!!"}, TestEnv.Messages)
    End Sub

    ''' <summary>A reference that fails before good ones, and a PERIOD line that closes its block: each is
    ''' reported, and the report is not loaded.</summary>
    <Fact>
    Public Sub FaultyReferenceAndPeriodBlockAreReported()
        For Each c In {("5: 001 09" & vbCrLf, "", "Недопустимое значение идентификатора раздела"),
                       ("", String.Join(vbCrLf, "", "// ТРИ ПЕРИОДА", "PERIOD 12", "1\1\1 >= 0", "PERIOD 12", "1\1\2 >= 0", "PERIOD 12"), "Ошибка в блоке контроля логики")}
            Dim log = Path.Combine(TestEnv.Prepare("load"), "FORM", "2024_12.001", "001_2412.01.LOG")
            File.WriteAllText(log, c.Item1 & TestEnv.ReadText(log) & c.Item2)
            Dim node = ""
            Menu("Menu_Load_1_Click", "Stat_LoadDD", Sub(f) node = Open(CType(f, Stat_LoadDD).Tree_View, "1_001_2412").Text)
            Assert.Equal("Центральный район - 1_001_2412.TXT", node)
            Assert.Contains(c.Item3, TestEnv.Messages.Single())
        Next
    End Sub

    <Fact>
    Public Sub RejectedFilesAreNotLoaded()
        Dim dir = TestEnv.Prepare("load")
        Menu("Menu_Load_1_Click", "Stat_LoadDD", Sub(f)
                                                      Dim d = CType(f, Stat_LoadDD)
                                                      Assert.NotNull(Find(d.Tree_View.Nodes, "!!! Недопустимое значение отчетного периода !!! 3_001_2411.TXT"))
                                                      Assert.NotNull(Find(d.Tree_View.Nodes, "!!! Недопустимое значение кода подразделения !!! 7_001_2412.TXT"))
                                                      Assert.DoesNotContain("ЗАГРУЖЕН", Open(d.Tree_View, "2_001_2412").Text)
                                                  End Sub)
        Assert.Contains(TestEnv.Messages, Function(m) m.Contains("Количество строк не совпадает с допустимым значением"))
        Assert.StartsWith("! 0000 001 01 24 12 2", Dat(dir, "2412", "2.01"))
        ' The unknown unit's file is renamed with its reason, the wrong period's left as it is.
        Assert.True(File.Exists(Path.Combine(dir, "IMPORT", "Недопустимое значение кода подразделения  !!! 7_001_2412.TXT")))
        Assert.True(File.Exists(Path.Combine(dir, "IMPORT", "3_001_2411.TXT")))
    End Sub

    <Fact>
    Public Sub AllReportsOfThePeriod()
        ' Все отчеты за отчетный период: the opened file's unit (1, not the last listed 3) is checked.
        Dim dir = TestEnv.Prepare("load")
        Menu("Menu_Load_allTXT_Click", "Stat_Imp_All_Period", Sub(f)
                                                                   Dim d = CType(f, Stat_Imp_All_Period)
                                                                   d.Check_Box.Checked = True
                                                                   d.Tree_View.SelectedNode = Find(d.Tree_View.Nodes, "1_202412.TXT")
                                                                   CallPrivate(d, "Tree_View_KeyPress", d.Tree_View, New KeyPressEventArgs(ControlChars.Cr))
                                                               End Sub)
        Assert.StartsWith("PR_++" & vbCrLf & "! 0000 001 01 24 12 1" & vbCrLf & "1 10 20 30", Dat(dir, "2412", "1.01"))
        Assert.True(File.Exists(Path.Combine(dir, "IMPORT", "ARCHIVE", "1_202412.TXT")))
    End Sub

    <Fact>
    Public Sub TextFileOfAllPeriods()
        ' After Все отчеты, the plain import writes the blocks as they are (no check, no marks).
        Dim dir = TestEnv.Prepare("load")
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          TestCalls.WhenShown("Stat_Imp_All_Period", Sub(f) Return)
                          CallPrivate(main, "Menu_Load_allTXT_Click", main, EventArgs.Empty)
                          TestCalls.WhenShown("Stat_Imp_All_Period", Sub(f)
                                                                          Dim d = CType(f, Stat_Imp_All_Period)
                                                                          d.Tree_View.SelectedNode = Find(d.Tree_View.Nodes, "3_202412.TXT")
                                                                          CallPrivate(d, "Tree_View_NodeMouseDoubleClick", d.Tree_View, Nothing)
                                                                          Assert.NotNull(Find(d.Tree_View.Nodes, "раздел 02"))
                                                                      End Sub)
                          CallPrivate(main, "Menu_Imp_All_Period_Click", main, EventArgs.Empty)
                      End Sub)
        Assert.Null(TestCalls.Failure)
        Assert.Equal("! 0000 001 01 24 12 3" & vbCrLf & "1 10 20 30" & vbCrLf & "2 1 2 3" & vbCrLf & "3 11 22 33" & vbCrLf, Dat(dir, "2412", "3.01"))
        Assert.StartsWith("! 0000 001 02 24 12 3", Dat(dir, "2412", "3.02"))
    End Sub

    <Fact>
    Public Sub ImportFromTxt()
        ' Импорт из ТХТ-файла: unit 7 is recoded to 99 by FORM\001.cod.
        Dim dir = TestEnv.Prepare("load")
        Menu("Menu_Import_Click", "Stat_Import", Sub(f)
                                                      Dim d = CType(f, Stat_Import)
                                                      TestCalls.WhenShown("Stat_Imp", Sub(g)
                                                                                           Dim t = CType(g, Stat_Imp).Tree_View
                                                                                           t.SelectedNode = t.Nodes(0)
                                                                                           CallPrivate(g, "Tree_View_NodeMouseDoubleClick", t, Nothing)
                                                                                       End Sub)
                                                      d.List_Box.SelectedItem = "7_001_2412.TXT"
                                                      CallPrivate(d, "List_Box_DoubleClick", d.List_Box, EventArgs.Empty)
                                                  End Sub)
        Assert.Contains(TestEnv.Messages, Function(m) m.Contains("Записано таблиц - 1"))
        Assert.Equal("PR_--" & vbCrLf & "! 0000 001 01 24 12 99" & vbCrLf & "1 1 1 1" & vbCrLf & "2 1 1 1" & vbCrLf & "3 1 1 1" & vbCrLf, Dat(dir, "2412", "99.01"))
    End Sub

    <Fact>
    Public Sub LogicControlOfThePeriod()
        ' Unit 2's data of 2412 carry no PR_ mark; double-clicking its form node checks the unit.
        Dim dir = TestEnv.Prepare("load")
        Menu("Menu_LOG_PERIOD_Click", "Stat_Log_PERIOD", Sub(f)
                                                              Dim t = CType(f, Stat_Log_PERIOD).Tree_View
                                                              Assert.Equal(1, t.Nodes.Count)
                                                              t.SelectedNode = t.Nodes(0).Nodes(0)
                                                              CallPrivate(f, "Tree_View_NodeMouseDoubleClick", t, Nothing)
                                                              Assert.Equal(0, t.Nodes.Count)
                                                          End Sub)
        Assert.StartsWith("PR_++" & vbCrLf & "! 0000 001 01 24 12 2", Dat(dir, "2412", "2.01"))
        Assert.StartsWith("PR_??" & vbCrLf & "! 0000 001 02 24 12 2", Dat(dir, "2412", "2.02"))
    End Sub
    <Fact>
    Public Sub ExcelLoadOldMap()
        ' Загрузка EXCEL-документов through 001_CNV.1: cell references only, one group a section.
        Dim dir = TestEnv.Prepare("load")
        Menu("Menu_Load_XLS_Click", "Stat_LoadDD", Sub(f) Assert.EndsWith("ЗАГРУЖЕН !!!", Open(CType(f, Stat_LoadDD).Tree_View, "1_001_2412.XLS").Text))
        Assert.Equal("PR_++" & vbCrLf & "! 0000 001 01 24 12 1" & vbCrLf & "1 10 20 30" & vbCrLf & "2 1 2 3" & vbCrLf & "3 11 22 33" & vbCrLf, Dat(dir, "2412", "1.01"))
        Assert.StartsWith("PR_??" & vbCrLf & "! 0000 001 02 24 12 1" & vbCrLf & "1 5 6" & vbCrLf & "2 7 8", Dat(dir, "2412", "1.02"))
    End Sub

    <Fact>
    Public Sub ExcelLoadNewMap()
        ' 001_1.CNV (sheet 1): each group starts with the column ids, each row with its row id.
        Dim dir = TestEnv.Prepare("load")
        File.Delete(Path.Combine(dir, "FORM", "2024_12.001", "001_CNV.1"))
        Menu("Menu_Load_XLS_Click", "Stat_LoadDD", Sub(f) Assert.EndsWith("ЗАГРУЖЕН !!!", Open(CType(f, Stat_LoadDD).Tree_View, "1_001_2412.XLS").Text))
        Assert.Equal("PR_++" & vbCrLf & "! 0000 001 01 24 12 1" & vbCrLf & "1 10 20 30" & vbCrLf & "2 1 2 3" & vbCrLf & "3 11 22 33" & vbCrLf, Dat(dir, "2412", "1.01"))
    End Sub
    <Fact>
    Public Sub ExcelGroupedByUnits()
        ' Сгруппировать по подразделениям: a unit's node lists its files of the period only.
        Dim dir = TestEnv.Prepare("load")
        File.Copy(Path.Combine(dir, "IMPORT", "1_001_2412.XLS"), Path.Combine(dir, "IMPORT", "1_001_2411.XLS"))
        Menu("СгруппироватьПоПодразделениямToolStripMenuItem_Click", "Stat_LoadDD",
             Sub(f)
                 Dim t = CType(f, Stat_LoadDD).Tree_View
                 Assert.Equal("001_2412 [1]", t.Nodes(0).Text)
                 Assert.Equal({"1_001_2412.XLS"}, t.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
                 t.SelectedNode = t.Nodes(0)
                 CallPrivate(f, "Tree_View_DoubleClick", t, EventArgs.Empty)
                 Assert.EndsWith("ЗАГРУЖЕН !!!", t.Nodes(0).Nodes(0).Text)
             End Sub)
        Assert.StartsWith("PR_++" & vbCrLf & "! 0000 001 01 24 12 1" & vbCrLf & "1 10 20 30", Dat(dir, "2412", "1.01"))
    End Sub
End Class
