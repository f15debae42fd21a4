Imports System.Text.RegularExpressions
Imports WindowsApplication1

''' <summary>
''' Интерактивный запрос (STAT_Z) on the data of tests/data/stz: form 001 catalogued for 2023-12 and
''' 2024-12, DAT files of regions 1 and 2 for both years.
''' </summary>
Public Class STZTests
    ''' <summary>Shows STAT_Z (its Load builds the form tree) and opens section 1 of form 001.</summary>
    Private Shared Function OpenSection() As STAT_Z
        ' The default instance from My.MyProject.Forms is used, so the tests reach the same STAT_Z
        ' the application shows. Nodes(0).Nodes(0) is the first section under the first form node.
        ' The handler gets Nothing for its event args, so this path relies only on the selected
        ' node set just before.
        Dim z As STAT_Z = WindowsApplication1.My.MyProject.Forms.STAT_Z
        z.Show()
        z.Tree_View.SelectedNode = z.Tree_View.Nodes(0).Nodes(0)
        TestCalls.CallPrivate(z, "Tree_View_NodeMouseDoubleClick", z.Tree_View, Nothing)
        Return z
    End Function

    Private Shared Sub ClickCell(z As STAT_Z, row As Integer, col As Integer)
        ' CurrentCell is set before the handler runs. DataGridViewCellEventArgs takes the column
        ' first, so (col, row) is reversed against this helper's parameters. ClickCell(z, 0, 1) is
        ' row 1, column 2, which the saved query spells as 1\1\2.
        z.Data_GridView.CurrentCell = z.Data_GridView.Rows(row).Cells(col)
        TestCalls.CallPrivate(z, "Data_GridView_CellClick1", z.Data_GridView, New DataGridViewCellEventArgs(col, row))
    End Sub

    ''' <summary>Picks line number n for the ".." of the last template line (share, rank, index).</summary>
    Private Shared Sub ChooseLine(z As STAT_Z, n As Integer)
        ' The last List_Box item is the template line just added. The click handler runs before
        ' the number is set, and the line number is written into Numeric_UpDown afterwards.
        z.List_Box.SelectedIndex = z.List_Box.Items.Count - 1
        TestCalls.CallPrivate(z, "List_Box_MouseClick", z.List_Box, Nothing)
        z.Numeric_UpDown.Value = n
    End Sub

    ''' <summary>Names the query in the InputBox that Сохранить shows and double-clicks the first target folder.</summary>
    Private Shared Sub SaveAs(z As STAT_Z, name As String)
        ' The handler is registered before the double click, because the dialog only appears while
        ' that handler runs. It fills the first TextBox and presses AcceptButton, as a user would
        ' confirm the name.
        TestEnv.OnShown("Form", Sub(f)
                                    f.Controls.OfType(Of TextBox)().First().Text = name
                                    CType(f.AcceptButton, Button).PerformClick()
                                End Sub)
        ' Nodes(0) is the folder node; the save test checks beforehand that it reads " >> .\PASP".
        z.Tree_View.SelectedNode = z.Tree_View.Nodes(0)
        TestCalls.CallPrivate(z, "Tree_View_NodeMouseDoubleClick", z.Tree_View, Nothing)
    End Sub

    ''' <summary>Adds a custom line with one decimal through the Расчетный показатель menu.</summary>
    Private Shared Sub AddCustomLine(z As STAT_Z, name As String, formula As String)
        ' Name, formula and decimals must all be filled before Add is clicked; the decimals show
        ' up in the DEC block, for example "6  1".
        z.Menu_Formul_CalcName.Text = name
        z.Menu_Formul_CalcFormul.Text = formula
        z.Menu_Formul_CalcDec.Text = "1"
        z.Menu_Formul_CalcAdd.PerformClick()
    End Sub

    Private Shared Function Lines(path As String) As String()
        ' Empty entries are dropped, so blank lines and the trailing CRLF do not appear in the
        ' expected arrays; every other line is compared exactly.
        Return TestEnv.ReadText(path).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    <Fact>
    Public Sub SaveWritesQueryForPickedCellWithPriorYearAndGrowth()
        Dim dir = TestEnv.Prepare("stz")
        TestEnv.RunUi(Sub()
                          TestEnv.StartStat()
                          Dim z = OpenSection()
                          z.Menu_Formul_APPG.PerformClick()
                          z.Menu_Formul_TMP.PerformClick()
                          ClickCell(z, 0, 1)
                          ' The first click only lists the target folders. After SaveAs the button
                          ' reads Сохранить again.
                          z.Btn_Save.PerformClick()
                          Assert.Equal(" >> .\PASP", z.Tree_View.Nodes(0).Text)
                          SaveAs(z, "Занятые")
                          Assert.Equal({"1: 001 01", "2: 001 01 -1", "DAT", "1= 1\1\2", "2= 2\1\2",
                                        "3= 100*(1\1\2 - 2\1\2)/2\1\2", "DEC", "3 2"},
                                       Lines(Path.Combine(dir, "PASP", "Занятые.PSP")))
                          Assert.Contains(">Форма 001 раздел 01 стр.1 гр.2<", TestEnv.ReadText(Path.Combine(dir, "PASP", "Занятые.HTM")))
                          Assert.Equal("Сохранить", z.Btn_Save.Text)
                      End Sub)
    End Sub

    <Fact>
    Public Sub RunShowsComputedValues()
        Dim dir = TestEnv.Prepare("stz")
        TestEnv.RunUi(Sub()
                          TestEnv.StartStat()
                          Dim z = OpenSection()
                          z.Menu_Formul_APPG.PerformClick()
                          z.Menu_Formul_TMP.PerformClick()
                          ClickCell(z, 0, 1)
                          z.Btn_Calc.PerformClick()
                          Dim html = TestEnv.ReadText(Path.Combine(dir, "EXPORT", "1.HTM"))
                          ' Growth is 100*(current - prior)/prior. For the central region that is
                          ' 100*(20-16)/16 = 25,00, and for the northern one 100*(10-8)/8 = 25,00,
                          ' printed with a decimal comma.
                          Assert.Matches(New Regex("Центральный район.*?>20<.*?>16<.*?>25,00<.*?Северный район.*?>10<.*?>8<.*?>25,00<", RegexOptions.Singleline), html)
                      End Sub)
    End Sub

    ''' <summary>
    ''' Formulas of derived lines (prior year, growth, share also after a custom line) and the
    ''' prior-year remap through an .OLD table whose right side is a difference.
    ''' </summary>
    <Fact>
    Public Sub DerivedLinesAndPriorYearRemap()
        Dim dir = TestEnv.Prepare("stz")
        File.WriteAllText(Path.Combine(dir, "FORM", "2024_12.001", "001_2412.01.OLD"),
                          "STR1" & vbCrLf & "1= 00101\1\1" & vbCrLf & "2= 00101\1\2 - 00101\1\3" & vbCrLf & "3= 00101\1\3" & vbCrLf)
        TestEnv.RunUi(Sub()
                          TestEnv.StartStat()
                          Dim z = OpenSection()
                          ClickCell(z, 0, 0)
                          z.Menu_Formul_APPG.PerformClick()
                          z.Menu_Formul_TMP.PerformClick()
                          z.Menu_Formul_UDVES.PerformClick()
                          ClickCell(z, 0, 1)
                          ChooseLine(z, 1)
                          z.Menu_Formul_APPG.PerformClick()
                          z.Menu_Formul_TMP.PerformClick()
                          AddCustomLine(z, "доля", "00101\1\2/00101\1\1")
                          ChooseLine(z, 1)
                          z.Btn_Calc.PerformClick()
                          Assert.Equal({"00199: 001 01 -1", "1: 001 01", "DAT", "1= 1\1\1", "2= 1\1\2",
                                        "3= (00199\1\2-00199\1\3)",
                                        "4= 100*(1\1\2 - (00199\1\2-00199\1\3))/(00199\1\2-00199\1\3)",
                                        "5= 100*g2/g1", "6= 1\1\2/1\1\1", "7= 100*g6/g1",
                                        "DEC", "4 2", "5 1", "6  1", "7 1"},
                                       Lines(Path.Combine(dir, "EXPORT", "1.PSP")))
                      End Sub)
    End Sub

    ''' <summary>
    ''' Base periods: a form catalogued twice shows once, with its latest base period; a month
    ''' typed without its zero picks the same base period as the padded one, both for the
    ''' prior-year remap and for the indicator names.
    ''' </summary>
    <Fact>
    Public Sub BasePeriodOfTheReportMonth()
        Dim dir = TestEnv.Prepare("stz")
        File.WriteAllText(Path.Combine(dir, "FORM", "2024_12.001", "001_2412.01.OLD"),
                          "STR1" & vbCrLf & "1= 00101\1\1" & vbCrLf & "2= 00101\1\1" & vbCrLf & "3= 00101\1\1" & vbCrLf)
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          ' The catalogue is sorted by base period in descending order, so the
                          ' duplicate entries of form 001 come in the other order. The tree must
                          ' still show one node, with 202412.
                          Array.Sort(main.g_A_Form, Function(a, b) String.Compare(b(main.i_FORM_BASE_PER), a(main.i_FORM_BASE_PER)))
                          Dim z As STAT_Z = WindowsApplication1.My.MyProject.Forms.STAT_Z
                          z.Show()
                          Assert.Equal({"001 ( настройки для формы : 202412 ) - ЧИСЛЕННОСТЬ И ЗАНЯТОСТЬ"},
                                       z.Tree_View.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray())
                          z.Close()
                      End Sub)
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          ' With month 6 the base period is 202312, as the label shows. The 2412
                          ' .OLD remap therefore does not apply, and the prior-year line stays 2=
                          ' 2\1\2.
                          main.Text_MM.Text = "6"
                          Dim z = OpenSection()
                          Assert.Equal("001 1 202312", z.Lbl.Text)
                          z.Check_Box.Checked = True
                          z.Menu_Formul_APPG.PerformClick()
                          ClickCell(z, 0, 1)
                          z.Btn_Calc.PerformClick()
                          Assert.Contains("2= 2\1\2", Lines(Path.Combine(dir, "EXPORT", "1.PSP")))
                          Assert.Contains(">мужчины занятые<", TestEnv.ReadText(Path.Combine(dir, "EXPORT", "1.HTM")))
                      End Sub)
        ' No month: the message, and no form listed.
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          ' An empty month must stop the tree from being built at all, so no form
                          ' node is listed.
                          main.Text_MM.Text = ""
                          Dim z As STAT_Z = WindowsApplication1.My.MyProject.Forms.STAT_Z
                          z.Show()
                          Assert.Equal(0, z.Tree_View.Nodes.Count)
                      End Sub)
        Assert.Contains(TestEnv.Messages, Function(m) m.EndsWith("Неправильно введены месяц и год !!!"))
    End Sub

    <Fact>
    Public Sub FreeTableLinksEachSectionThroughItsOwnPair()
        Dim dir = TestEnv.Prepare("stz")
        TestEnv.RunUi(Sub()
                          TestEnv.StartStat()
                          Dim z = OpenSection()
                          ' In this mode each section's links form a pair. Section 01 uses links 1
                          ' and 2, section 02 uses links 3 and 4, and each STR block computes
                          ' growth from its own g1 and g2.
                          z.Menu_Reg.PerformClick()
                          ClickCell(z, 0, 1)
                          ' Nodes(1) is the second section of the same form, so the second click
                          ' adds to the open table instead of starting a new one.
                          z.Tree_View.SelectedNode = z.Tree_View.Nodes(0).Nodes(1)
                          TestCalls.CallPrivate(z, "Tree_View_NodeMouseDoubleClick", z.Tree_View, Nothing)
                          ClickCell(z, 0, 1)
                          z.Btn_Save.PerformClick()
                          SaveAs(z, "Таблица")
                          ' Each section's cells go through its own pair of links.
                          Assert.Equal({"1: 001 01", "2: 001 01 -1", "3: 001 02", "4: 001 02 -1", "STR 1", "1 = 1\1\2", "2 = 2\1\2", "3 = 100* (g1- g2) / g2",
                                        "DEC", "3 2", "STR 2", "1 = 3\1\2", "2 = 4\1\2", "3 = 100* (g1- g2) / g2", "DEC", "3 2", "COD", "0"},
                                       Lines(Path.Combine(dir, "PASP", "Таблица.PSP")))
                      End Sub)
    End Sub

    <Fact>
    Public Sub DeletingACustomLineTakesItsOwnDerivedLines()
        TestEnv.Prepare("stz")
        TestEnv.RunUi(Sub()
                          TestEnv.StartStat()
                          Dim z = OpenSection()
                          ' APPG is on for column 2, off for column 3 and on again for the custom
                          ' line. List_Box then holds column 2, its АППГ, column 3, the custom
                          ' line (index 3) and the custom line's АППГ. Deleting index 3 also
                          ' removes index 4, while index 1 keeps the identical text that belongs
                          ' to column 2.
                          z.Menu_Formul_APPG.PerformClick()
                          ClickCell(z, 0, 1)
                          z.Menu_Formul_APPG.PerformClick()
                          ClickCell(z, 0, 2)
                          z.Menu_Formul_APPG.PerformClick()
                          AddCustomLine(z, "доля", "00101\1\2/00101\1\1")
                          ' The custom line's prior-year line goes with it, not the equal one of the first cell.
                          z.List_Box.SelectedIndex = 3
                          z.Menu_Formul_CalcDel.PerformClick()
                          Assert.Equal({"Форма 001 раздел 01 стр.1 гр.2", " - показатель АППГ", "Форма 001 раздел 01 стр.1 гр.3"}, z.List_Box.Items.Cast(Of String)().ToArray())
                      End Sub)
    End Sub

    ''' <summary>A custom line whose first reference is to the year before: that link is the first.</summary>
    <Fact>
    Public Sub CustomLineWhosePriorYearLinkComesFirst()
        Dim dir = TestEnv.Prepare("stz")
        TestEnv.RunUi(Sub()
                          TestEnv.StartStat()
                          Dim z = OpenSection()
                          ' Because 00199 is met first, link 1 is the prior year ("-1") and link 2
                          ' the current year. The formula is renumbered to 1\1\2/2\1\2.
                          AddCustomLine(z, "рост", "00199\1\2/00101\1\2")
                          z.Btn_Calc.PerformClick()
                      End Sub)
        Assert.Equal({"1: 001 01 -1", "2: 001 01", "DAT", "1= 1\1\2/2\1\2", "DEC", "1  1"}, Lines(Path.Combine(dir, "EXPORT", "1.PSP")))
    End Sub

    <Fact>
    Public Sub ShareWithoutChosenLineIsNotSaved()
        Dim dir = TestEnv.Prepare("stz")
        TestEnv.RunUi(Sub()
                          TestEnv.StartStat()
                          Dim z = OpenSection()
                          ' UDVES is switched on but ChooseLine is never called, so the share line
                          ' has no line to divide by. The save is refused with a message, and the
                          ' button is left disabled with its caption unchanged.
                          z.Menu_Formul_UDVES.PerformClick()
                          ClickCell(z, 0, 1)
                          z.Btn_Save.PerformClick()
                          Assert.Contains(TestEnv.Messages, Function(m) m.Contains("Не указан номер графы"))
                          Assert.Equal("Сохранить", z.Btn_Save.Text)
                          Assert.False(z.Btn_Save.Enabled)
                      End Sub)
    End Sub
End Class
