Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports WindowsApplication1

''' <summary>The Excel stand-in as the program drives it: a query with an .XLS template (tests/data/excel).</summary>
Public Class ExcelTests
    Private Shared Sub RunQuery(main As STAT, name As String)
        Dim root As TreeNode = main.Tree_View.Nodes(0)
        root.Expand()
        main.Tree_View.SelectedNode = root.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = name)
        STAT_Calc.Pasp_Calc(main.Tree_View.SelectedNode.Text)
    End Sub

    ''' <summary>Columns 3 (100*g2/g1) and 4 (IF with AND and a decimal) go through STAT.g_Excel.Evaluate;
    ''' the rows fill the template copy in EXPORT, which is saved as a real .xls.</summary>
    <Fact>
    Public Sub QueryFillsXlsTemplate()
        Dim dir = TestEnv.Prepare("excel")
        TestEnv.RunUi(Sub() RunQuery(TestEnv.StartStat(), "Доля"))
        Assert.Empty(TestEnv.Messages)
        Dim sh As ISheet
        Using fs As New FileStream(Path.Combine(dir, "EXPORT", "Доля.XLS"), FileMode.Open)
            sh = New HSSFWorkbook(fs).GetSheetAt(0)
        End Using
        Assert.Equal("Доля занятых, декабрь 2024", sh.GetRow(0).GetCell(0).StringCellValue)
        Dim rows = Enumerable.Range(2, 4).Select(Function(r) String.Join(" ", sh.GetRow(r).Cells.Select(Function(c) c.ToString()))).ToArray()
        Assert.Equal({"Центральный район 200 50 25 200", "Северный район 80 0 0 0", "Южный район 40 30 75 40", "Всего по области 320 80 25 320"}, rows)
        Assert.Equal(CellType.Numeric, sh.GetRow(2).GetCell(3).CellType)
        ' The row copied ahead of the last unit is emptied and loses its borders.
        Assert.All(sh.GetRow(6).Cells, Sub(c) Assert.Equal(CellType.Blank, c.CellType))
        Assert.Equal(BorderStyle.None, sh.GetRow(6).GetCell(1).CellStyle.BorderTop)
        Assert.Equal(BorderStyle.Thin, sh.GetRow(5).GetCell(1).CellStyle.BorderTop)
    End Sub

    <Fact>
    Public Sub BrokenTemplateIsReported()
        Dim dir = TestEnv.Prepare("excel")
        File.WriteAllText(Path.Combine(dir, "PASP", "Доля.XLS"), "не книга")
        TestEnv.RunUi(Sub() RunQuery(TestEnv.StartStat(), "Доля"))
        Assert.Contains(TestEnv.Messages, Function(m) m.Contains("Ошибка при открытии рабочей книги MS EXCEL"))
        Assert.Equal("не книга", File.ReadAllText(Path.Combine(dir, "EXPORT", "Доля.XLS")))
    End Sub
End Class
