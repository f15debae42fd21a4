Imports WindowsApplication1

''' <summary>A query whose .XLS template is no workbook (tests/data/excel): the program's own open-error
''' message. Filled .xls templates are tested with their jobs (CalcTests, ReportsTests, LoadTests).</summary>
Public Class ExcelTests
    Private Shared Sub RunQuery(main As STAT, name As String)
        Dim root As TreeNode = main.Tree_View.Nodes(0)
        root.Expand()
        main.Tree_View.SelectedNode = root.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = name)
        STAT_Calc.Pasp_Calc(main.Tree_View.SelectedNode.Text)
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
