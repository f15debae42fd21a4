Imports System.Text.RegularExpressions
Imports WindowsApplication1

Public Class CalcTests
    ''' <summary>Selects the query node named in the first query folder and runs it as Выполнить does.</summary>
    Private Shared Function RunQuery(main As STAT, name As String) As Boolean
        Dim root As TreeNode = main.Tree_View.Nodes(0)
        root.Expand()
        main.Tree_View.SelectedNode = root.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = name)
        Return STAT_Calc.Pasp_Calc(main.Tree_View.SelectedNode.Text)
    End Function

    ''' <summary>The rows of the first table of a page, each as the texts of its cells.</summary>
    Private Shared Function Rows(file As String) As List(Of String())
        Dim html As String = TestEnv.ReadText(file)
        Dim result As New List(Of String())
        For Each tr As Match In Regex.Matches(html, "<tr[^>]*>(.*?)(?=<tr|</table)", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            Dim cells = Regex.Matches(tr.Groups(1).Value, "<td[^>]*>(.*?)</td>", RegexOptions.Singleline Or RegexOptions.IgnoreCase).Cast(Of Match)().
                Select(Function(m) Regex.Replace(m.Groups(1).Value, "<[^>]*>", "").Trim()).ToArray()
            If cells.Length > 0 Then result.Add(cells)
        Next
        Return result
    End Function

    ''' <summary>The cells of the first sheet of a workbook, row by row, as their texts.</summary>
    Private Shared Function Sheet(file As String) As List(Of String())
        Dim result As New List(Of String())
        Using fs As New FileStream(file, FileMode.Open, FileAccess.Read)
            Dim sh = New NPOI.HSSF.UserModel.HSSFWorkbook(fs).GetSheetAt(0)
            For r = 0 To sh.LastRowNum
                Dim row = sh.GetRow(r)
                result.Add(If(row Is Nothing, New String() {}, Enumerable.Range(0, Math.Max(0, CInt(row.LastCellNum))).Select(Function(c) If(row.GetCell(c) Is Nothing, "", row.GetCell(c).ToString())).ToArray()))
            Next
        End Using
        Return result
    End Function

    <Fact>
    Public Sub Scratch()
        Dim dir = TestEnv.Prepare("calc")
        If Environment.GetEnvironmentVariable("P2") IsNot Nothing Then
            File.WriteAllText(Path.Combine(dir, "STAT_WIN.INI"), File.ReadAllText(Path.Combine(dir, "STAT_WIN.INI")).Replace(".\PASP", ".\PASP" & vbCrLf & ".\ZAPR"))
            TestEnv.CopyTree(Path.Combine(dir, "PASP"), Path.Combine(dir, "ZAPR"))
        End If
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          If Environment.GetEnvironmentVariable("P2") IsNot Nothing Then main.Tree_View.Nodes.RemoveAt(0)
                          RunQuery(main, Environment.GetEnvironmentVariable("Q"))
                          Console.WriteLine(String.Join(" | ", TestEnv.Messages)) : For Each f In Directory.GetFiles(Path.Combine(dir, "EXPORT")) : Console.WriteLine(f) : Next
                          Dim x = Environment.GetEnvironmentVariable("X")
                          For Each r In If(x Is Nothing, Rows(Path.Combine(dir, "EXPORT", "1.HTM")), Sheet(Path.Combine(dir, "EXPORT", x)))
                              Console.WriteLine(String.Join(" ; ", r))
                          Next
                      End Sub)
    End Sub
End Class
