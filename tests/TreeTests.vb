Imports WindowsApplication1

''' <summary>The query tree jobs of the main window (Регламентный запрос and Раздел menus).</summary>
Public Class TreeTests
    Private Shared Function Child(parent As TreeNode, text As String) As TreeNode
        Return parent.Nodes.Cast(Of TreeNode)().FirstOrDefault(Function(n) n.Text = text)
    End Function

    ''' <summary>Selects a node as a click does (AfterSelect runs) and returns it.</summary>
    Private Shared Function Pick(main As STAT, node As TreeNode) As TreeNode
        main.Tree_View.SelectedNode = node
        Application.DoEvents()
        Return node
    End Function

    ''' <summary>Selects a folder node and expands it, as a user opens it before picking a query in it.</summary>
    Private Shared Function Open(main As STAT, node As TreeNode) As TreeNode
        Pick(main, node).Expand()
        Application.DoEvents()
        Return node
    End Function

    ''' <summary>InputBox under Mono is a plain Form with one TextBox; the answer is typed and OK pressed.</summary>
    Private Shared Sub Answer(text As String)
        TestEnv.OnShown("Form", Sub(f)
                                    f.Controls.OfType(Of TextBox)().First().Text = text
                                    f.DialogResult = DialogResult.OK
                                End Sub)
    End Sub

    <Fact>
    Public Sub SelectingQueriesOffersRegionsOrUnitListsAndGeneratesPassports()
        Dim dir = TestEnv.Prepare("tree")
        Dim ini = Path.Combine(dir, "STAT_WIN.INI")
        File.WriteAllText(ini, TestEnv.ReadText(ini).Replace("SUMM.TXT" & vbCrLf, "SUMM.TXT" & vbCrLf & "SHIF // Все" & vbCrLf & "SHIF1 // Центр и север" & vbCrLf))
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          Dim root = main.Tree_View.Nodes(0)
                          Pick(main, Child(root, "Численность по районам"))
                          Assert.True(main.Combo_Box.Visible)
                          Assert.Equal(4, main.Combo_Box.Items.Count)
                          Assert.Equal("2 - Северный район", main.Combo_Box.Text)
                          Assert.Equal(2, main.g_Cod_Reg)

                          Pick(main, Child(root, "Численность"))
                          Assert.True(main.Combo_Box.Visible)
                          Assert.Equal({" ВСЕ (shif.txt)", " ЦЕНТР И СЕВЕР (shif1.txt)"}, main.Combo_Box.Items.Cast(Of String)().ToArray())
                          Assert.Equal("SHIF1.TXT", main.g_Shif)

                          Dim folder = Open(main, Child(root, " >> Паспорта"))
                          Pick(main, Child(folder, "001_2412.01"))
                          Dim names = folder.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray()
                          Assert.Equal({"001_2412.01", "1 Строка первая", "2 Строка вторая", "3 Строка третья"}, names)
                      End Sub)
        Dim pasp = Path.Combine(dir, "PASP", "Паспорта")
        Assert.Contains("1\2\3", TestEnv.ReadText(Path.Combine(pasp, "2 Строка вторая.PSP")))
        Assert.Contains("<p>Строка третья</p>", TestEnv.ReadText(Path.Combine(pasp, "3 Строка третья.HTM")))
        Assert.Equal(8, Directory.GetFiles(pasp).Length)
    End Sub
End Class
