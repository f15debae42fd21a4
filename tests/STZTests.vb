Imports System.Reflection
Imports WindowsApplication1

Public Class STZTests
    Private Shared Sub Handler(f As Object, name As String, ParamArray args() As Object)
        f.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, args)
    End Sub

    <Fact>
    Public Sub Explore()
        Dim dir = TestEnv.Prepare("stz")
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          Dim z As STAT_Z = WindowsApplication1.My.MyProject.Forms.STAT_Z
                          z.Show()
                          Try
                              For Each n As TreeNode In z.Tree_View.Nodes
                                  Console.WriteLine("node " & n.Text & " tag=" & n.Tag)
                                  For Each c As TreeNode In n.Nodes
                                      Console.WriteLine("  " & c.Text & " tag=" & c.Tag)
                                  Next
                              Next
                              z.Tree_View.SelectedNode = z.Tree_View.Nodes(0).Nodes(0)
                              Handler(z, "Tree_View_NodeMouseDoubleClick", z.Tree_View, Nothing)
                              Console.WriteLine("lbl " & z.Lbl.Text & " rows " & z.Data_GridView.RowCount & " cols " & z.Data_GridView.ColumnCount)
                              z.Menu_Formul_APPG.PerformClick()
                              z.Menu_Formul_TMP.PerformClick()
                              z.Data_GridView.CurrentCell = z.Data_GridView.Rows(0).Cells(1)
                              Handler(z, "Data_GridView_CellClick1", z.Data_GridView, New DataGridViewCellEventArgs(1, 0))
                              For Each s In z.List_Box.Items
                                  Console.WriteLine("list " & s)
                              Next
                              z.Btn_Save.PerformClick()
                              For Each n As TreeNode In z.Tree_View.Nodes
                                  Console.WriteLine("save node " & n.Text & " tag=" & n.Tag)
                              Next
                              TestEnv.OnShown("Form", Sub(ib)
                                                          ib.Controls.OfType(Of TextBox)().First().Text = "Проба"
                                                          CType(ib.AcceptButton, Button).PerformClick()
                                                      End Sub)
                              z.Tree_View.SelectedNode = z.Tree_View.Nodes(0)
                              Handler(z, "Tree_View_NodeMouseDoubleClick", z.Tree_View, Nothing)
                              For Each pf In Directory.GetFiles(Path.Combine(dir, "PASP"))
                                  Console.WriteLine("file " & pf)
                                  Console.WriteLine(File.ReadAllText(pf, System.Text.Encoding.Default))
                              Next
                              z.Btn_Calc.PerformClick()
                              For Each pf In Directory.GetFiles(Path.Combine(dir, "EXPORT"))
                                  Console.WriteLine("file " & pf)
                                  Console.WriteLine(File.ReadAllText(pf, System.Text.Encoding.Default))
                              Next
                          Catch ex As Exception
                              Console.WriteLine(ex.ToString())
                          End Try
                          Console.WriteLine(String.Join(" | ", TestEnv.Messages))
                      End Sub)
    End Sub
End Class
