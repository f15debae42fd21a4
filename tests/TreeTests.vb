Imports WindowsApplication1

''' <summary>The query tree jobs of the main window (Регламентный запрос and Раздел menus).</summary>
Public Class TreeTests
    ''' <summary>
    ''' Child searches only the direct children of parent and needs an exact text match. It returns
    ''' the first of any duplicates, and Nothing when none match, so a wrong name surfaces as a null
    ''' reference in the caller.
    ''' </summary>
    Private Shared Function Child(parent As TreeNode, text As String) As TreeNode
        Return parent.Nodes.Cast(Of TreeNode)().FirstOrDefault(Function(n) n.Text = text)
    End Function

    ''' <summary>Selects a node as a click does (AfterSelect runs) and returns it.</summary>
    Private Shared Function Pick(main As STAT, node As TreeNode) As TreeNode
        ' Setting SelectedNode raises AfterSelect, and DoEvents then runs whatever it queued, so
        ' the combo box and selection fields are settled before the caller asserts.
        main.Tree_View.SelectedNode = node
        Application.DoEvents()
        Return node
    End Function

    ''' <summary>Selects a folder node and expands it, as a user opens it before picking a query in it.</summary>
    Private Shared Function Open(main As STAT, node As TreeNode) As TreeNode
        ' Expand comes after Pick, so the folder's selection handler has run before its children
        ' are shown.
        Pick(main, node).Expand()
        Application.DoEvents()
        Return node
    End Function

    ''' <summary>The text the last InputBox offered.</summary>
    Private Shared Offered As String

    ''' <summary>InputBox under Mono is a plain Form with one TextBox; the answer is typed and OK pressed.</summary>
    Private Shared Sub Answer(text As String)
        ' The handler is keyed by the type name "Form", so it answers the next plain Form that
        ' shows. Tick removes it after one use, so each Answer serves exactly one InputBox.
        ' Setting DialogResult closes the modal box.
        TestEnv.OnShown("Form", Sub(f)
                                    Dim box = f.Controls.OfType(Of TextBox)().First()
                                    Offered = box.Text
                                    box.Text = text
                                    f.DialogResult = DialogResult.OK
                                End Sub)
    End Sub

    <Fact>
    Public Sub SelectingQueriesOffersRegionsOrUnitListsAndGeneratesPassports()
        ' The "tree" data set replaces the shipped DAT folder in the copy.
        Dim dir = TestEnv.Prepare("tree")
        Dim ini = Path.Combine(dir, "STAT_WIN.INI")
        ' Two unit-list lines are inserted after the SUMM2.TXT line of the copied INI. If that
        ' line is not followed by CRLF, Replace changes nothing and the two-item assert further
        ' down fails.
        File.WriteAllText(ini, TestEnv.ReadText(ini).Replace("SUMM2.TXT" & vbCrLf, "SUMM2.TXT" & vbCrLf & "SHIF // Все" & vbCrLf & "SHIF1 // Центр и север" & vbCrLf))
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          Dim root = main.Tree_View.Nodes(0)
                          ' The region query fills the combo box with five entries and preselects
                          ' code 2, which also lands in g_Cod_Reg.
                          Pick(main, Child(root, "Численность по районам"))
                          Assert.True(main.Combo_Box.Visible)
                          Assert.Equal(5, main.Combo_Box.Items.Count)
                          Assert.Equal("2 - Северный район", main.Combo_Box.Text)
                          Assert.Equal(2, main.g_Cod_Reg)

                          ' The unit-list query lists the two lines added to the INI, with their
                          ' names in capitals and their file names in lower case. g_Shif holds the
                          ' second file, upper-cased.
                          Pick(main, Child(root, "Численность"))
                          Assert.True(main.Combo_Box.Visible)
                          Assert.Equal({" ВСЕ (shif.txt)", " ЦЕНТР И СЕВЕР (shif1.txt)"}, main.Combo_Box.Items.Cast(Of String)().ToArray())
                          Assert.Equal("SHIF1.TXT", main.g_Shif)

                          ' COD * names no one unit: the box shows none.
                          Pick(main, Child(root, "Пакет по районам"))
                          Assert.True(main.Combo_Box.Visible)
                          Assert.Equal("", main.Combo_Box.Text)

                          ' Folder nodes carry " >> " before the folder name.
                          Dim folder = Open(main, Child(root, " >> Паспорта"))
                          ' Picking this file expands the folder into the file itself and three
                          ' numbered nodes, one for each generated query.
                          Pick(main, Child(folder, "001_2412.01"))
                          Dim names = folder.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray()
                          Assert.Equal({"001_2412.01", "1 Строка первая", "2 Строка вторая", "3 Строка третья"}, names)
                      End Sub)
        ' The files are checked after RunUi returns, when every form has been disposed.
        Dim pasp = Path.Combine(dir, "PASP", "Паспорта")
        Assert.Contains("1\2\3", TestEnv.ReadText(Path.Combine(pasp, "2 Строка вторая.PSP")))
        Assert.Contains("<p>Строка третья</p>", TestEnv.ReadText(Path.Combine(pasp, "3 Строка третья.HTM")))
        ' The exact count pins the folder contents, so any extra or missing generated file fails
        ' the test.
        Assert.Equal(8, Directory.GetFiles(pasp).Length)
    End Sub

    <Fact>
    Public Sub AddingAQueryWritesItsFilesAndNode()
        Dim dir = TestEnv.Prepare()
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          ' With the root selected, Menu_App adds the query at the top of PASP.
                          ' The node's Tag holds the relative path of its .PSP file.
                          Dim root = Pick(main, main.Tree_View.Nodes(0))
                          main.Menu_App.PerformClick()
                          Assert.Equal(".\PASP\- 1 - новый запрос.PSP", Child(root, "- 1 - новый запрос").Tag)
                      End Sub)
        ' The new query file is written with a starting text that contains "1: 001 01", and an
        ' .HTM is written beside it.
        Assert.Contains("1: 001 01", TestEnv.ReadText(Path.Combine(dir, "PASP", "- 1 - новый запрос.PSP")))
        Assert.True(File.Exists(Path.Combine(dir, "PASP", "- 1 - новый запрос.HTM")))
        Assert.Contains(TestEnv.Messages, Function(m) m.Contains("Запрос добавлен !!!"))
    End Sub

    <Fact>
    Public Sub EditingAQuerySavesTheEditedText()
        Dim dir = TestEnv.Prepare()
        ' shown is written inside the UI thread and read only after Join, so the assert below sees
        ' the editor's original text.
        Dim shown As String = Nothing
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          Pick(main, Child(main.Tree_View.Nodes(0), "Численность"))
                          ' The handler is registered before the click because the editor is
                          ' served from the timer while it is shown, and the click does not return
                          ' until it closes.
                          TestEnv.OnShown("STAT_Editor", Sub(f)
                                                             Dim ed = CType(f, STAT_Editor)
                                                             shown = ed.Text_Box.Text
                                                             ' a line typed with Enter under Mono ends in LF alone
                                                             ed.Text_Box.Text = shown.Replace("DEC", "DEC" & vbLf & "1 0")
                                                             ed.Button_Save_Exit.PerformClick()
                                                         End Sub)
                          main.Menu_Edit.PerformClick()
                      End Sub)
        Assert.StartsWith("1: 001 01", shown)
        ' The saved file has CRLF between all three lines, so the lone LF typed in the editor is
        ' stored as CRLF.
        Assert.Contains("DEC" & vbCrLf & "1 0" & vbCrLf & "3 2", TestEnv.ReadText(Path.Combine(dir, "PASP", "Численность.PSP")))
    End Sub

    <Fact>
    Public Sub EditingTheDocumentOpensItsTemplateInWordOrExcel()
        Dim dir = TestEnv.Prepare("tree")
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          Dim folder = Open(main, Child(main.Tree_View.Nodes(0), " >> Свод"))
                          Pick(main, Child(folder, "Итого"))
                          ' The first click opens the existing .DOC template. After it is deleted,
                          ' the second click must take the other path. Neither path may raise a
                          ' message box.
                          main.Menu_EditDoc.PerformClick()
                          File.Delete(Path.Combine(dir, "PASP", "Свод", "Итого.DOC"))
                          main.Menu_EditDoc.PerformClick()
                      End Sub)
        Assert.Empty(TestEnv.Messages)
    End Sub

    <Fact>
    Public Sub RenamingMovesTheQueryWithItsTemplatesAndBatchTasks()
        Dim dir = TestEnv.Prepare("tree")
        Dim svod = Path.Combine(dir, "PASP", "Свод")
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          Dim folder = Open(main, Child(main.Tree_View.Nodes(0), " >> Свод"))
                          Dim q = Pick(main, Child(folder, "Итого"))
                          ' The answer is registered before the click because Menu_Rename asks for
                          ' the new name through an InputBox.
                          Answer("Сумма")
                          main.Menu_Rename.PerformClick()
                          Assert.Equal("Сумма", q.Text)
                          Dim link = Pick(main, Child(folder, "задание"))
                          Answer("Пакет")
                          main.Menu_Rename.PerformClick()
                          ' The InputBox offers the batch task's current name as its starting
                          ' text.
                          Assert.Equal("задание", Offered)
                          Assert.Equal("Пакет", link.Text)
                      End Sub)
        ' Renaming Итого moves its .DOC, .HTM and .PSP together, while "Район Итого.PSP" keeps its
        ' name even though it contains the old one. The ordinal sort makes the expected order
        ' independent of culture.
        Assert.Equal({"Пакет.LINK", "Район Итого.PSP", "Сумма.DOC", "Сумма.HTM", "Сумма.PSP"},
                     Directory.GetFiles(svod).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal).ToArray())
    End Sub

    <Fact>
    Public Sub DeletingAQueryRemovesItsFileAndNode()
        Dim dir = TestEnv.Prepare("tree")
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          Dim folder = Open(main, Child(main.Tree_View.Nodes(0), " >> Свод"))
                          ' Only "Район Итого" is deleted; the file check after RunUi shows its
                          ' .PSP is removed from disk as well as from the tree.
                          Pick(main, Child(folder, "Район Итого"))
                          main.Menu_Del.PerformClick()
                          Assert.Null(Child(folder, "Район Итого"))
                      End Sub)
        Assert.False(File.Exists(Path.Combine(dir, "PASP", "Свод", "Район Итого.PSP")))
    End Sub

    <Fact>
    Public Sub BatchTaskListsTheFolderQueriesAndShowsAsItsName()
        Dim dir = TestEnv.Prepare("tree")
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          Dim folder = Open(main, Child(main.Tree_View.Nodes(0), " >> Свод"))
                          ' With only the folder selected, Menu_Paket writes a batch task named
                          ' after the folder and adds it as a red node.
                          main.Menu_Paket.PerformClick()
                          Dim task = Child(folder, "Свод")
                          Assert.Equal(Drawing.Color.Red, task.ForeColor)
                      End Sub)
        ' The .LINK lists each of the folder's .PSP files followed by an empty line.
        Assert.Equal("Итого.PSP" & vbCrLf & vbCrLf & "Район Итого.PSP" & vbCrLf & vbCrLf,
                     TestEnv.ReadText(Path.Combine(dir, "PASP", "Свод", "Свод.LINK")))
    End Sub

    <Fact>
    Public Sub SectionsAreAddedRenamedAndArchived()
        Dim dir = TestEnv.Prepare()
        Dim pasp = Path.Combine(dir, "PASP")
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          Pick(main, main.Tree_View.Nodes(0))
                          ' The new section is created as a folder under PASP and shown as " >>
                          ' Новый" under the root.
                          Answer("Новый")
                          main.Menu_Razdel_APP.PerformClick()
                          Assert.True(Directory.Exists(Path.Combine(pasp, "Новый")))
                          Pick(main, Child(main.Tree_View.Nodes(0), " >> Новый"))
                          Answer("Другой")
                          main.Menu_Razdel_Ren.PerformClick()
                          Assert.True(Directory.Exists(Path.Combine(pasp, "Другой")))
                          Pick(main, Child(main.Tree_View.Nodes(0), " >> Другой"))
                          ' Deleting a section moves its folder into PASP\ARCHIVE instead of
                          ' removing it, as the asserts after RunUi show.
                          main.Menu_Razdel_Del.PerformClick()
                          Assert.Null(Child(main.Tree_View.Nodes(0), " >> Другой"))
                      End Sub)
        Assert.False(Directory.Exists(Path.Combine(pasp, "Новый")))
        Assert.False(Directory.Exists(Path.Combine(pasp, "Другой")))
        Assert.True(Directory.Exists(Path.Combine(pasp, "ARCHIVE", "Другой")))
    End Sub

    <Fact>
    Public Sub ReorganisationNumbersTheQueriesInTheChosenOrder()
        Dim dir = TestEnv.Prepare("tree")
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          Pick(main, Child(main.Tree_View.Nodes(0), " >> Свод"))
                          ' the dialog is driven once it has shown, so that its message boxes get closed
                          TestEnv.OnShown("Stat_Reorg", Sub(f) f.BeginInvoke(New MethodInvoker(
                              Sub()
                                  Dim r = CType(f, Stat_Reorg)
                                  ' "Район Итого" is moved first, so it gets number 1 and Итого
                                  ' gets 2. ClearSelected keeps each move to a single item.
                                  For Each name In {"Район Итого", "Итого"}
                                      r.List_Left.ClearSelected()
                                      r.List_Left.SelectedItem = name
                                      r.Button_Move.PerformClick()
                                  Next
                                  r.Button_Save.PerformClick()
                              End Sub)))
                          main.Menu_Reorg.PerformClick()
                      End Sub)
        ' The numbers follow the chosen order, and Итого's .DOC and .HTM are renumbered together
        ' with its .PSP.
        Assert.Equal({"_   1  Район Итого.PSP", "_   2  Итого.DOC", "_   2  Итого.HTM", "_   2  Итого.PSP"},
                     Directory.GetFiles(Path.Combine(dir, "PASP", "Свод")).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal).ToArray())
        ' Exactly one folder is added under ARCHIVE by the reorganisation.
        Assert.Single(Directory.GetDirectories(Path.Combine(dir, "PASP", "ARCHIVE")))
        Assert.Contains("1\3\1", TestEnv.ReadText(Path.Combine(dir, "PASP", "Свод", "_   2  Итого.PSP")))
        Assert.Empty(TestEnv.Messages)
    End Sub

    <Fact>
    Public Sub CopyingTakesQueriesAndFoldersToTheTarget()
        Dim dir = TestEnv.Prepare("tree")
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          Pick(main, main.Tree_View.Nodes(0))
                          TestEnv.OnShown("Stat_Copy", Sub(f) f.BeginInvoke(New MethodInvoker(
                              Sub()
                                  Dim c = CType(f, Stat_Copy)
                                  ' The first copy runs with Check_Box clear, so Численность stays
                                  ' in place. The second runs with it checked, so Свод leaves PASP
                                  ' and appears under the target.
                                  c.Text_Box.Text = ".\PASP\Копия"
                                  c.List_Box.SelectedItems.Add("Численность")
                                  c.Button_Copy.PerformClick()
                                  c.Check_Box.Checked = True
                                  c.List_Box.SelectedItems.Add(" >> Свод")
                                  c.Button_Copy.PerformClick()
                                  ' This handler closes the dialog itself, because it goes through
                                  ' OnShown rather than WhenShown.
                                  f.Close()
                              End Sub)))
                          main.Menu_Copy.PerformClick()
                      End Sub)
        Assert.True(File.Exists(Path.Combine(dir, "PASP", "Численность.PSP")))
        Assert.True(File.Exists(Path.Combine(dir, "PASP", "Копия", "Численность.PSP")))
        Assert.False(Directory.Exists(Path.Combine(dir, "PASP", "Свод")))
        Assert.True(File.Exists(Path.Combine(dir, "PASP", "Копия", "Свод", "Итого.PSP")))
    End Sub

    <Fact>
    Public Sub RunningWithNoQuerySelectedOnlyTellsSo()
        TestEnv.Prepare()
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          ' Clearing the selection leaves Menu_Calc with no query, so it only
                          ' shows its message box.
                          main.Tree_View.SelectedNode = Nothing
                          main.Menu_Calc.PerformClick()
                      End Sub)
        Assert.Contains(TestEnv.Messages, Function(m) m.Contains("Не выделен запрос !!!"))
    End Sub
End Class
