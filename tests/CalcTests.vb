Imports System.Text.RegularExpressions
Imports NPOI.HSSF.UserModel
Imports WindowsApplication1

''' <summary>
''' Regular queries (Выполнить) through STAT_Calc.Pasp_Calc → Calc on the data of tests/data/calc:
''' form 001 for 2024/12 (section 01 of unit u: row 1 = 110u 20u 3u, row 2 = 50u 5u 0) and
''' 2023/12 (row 1 = 100u 16u 4u, row 2 = 40u 5u 2u); unit 99 holds the sums (u = 6).
''' </summary>
Public Class CalcTests
    ''' <summary>Selects the query node named in the first query folder (AfterSelect runs).</summary>
    Private Shared Function Pick(main As STAT, name As String) As TreeNode
        ' Takes the first root node of the main tree as the query folder and expands it before its
        ' children are searched, as a user would open it.
        Dim root As TreeNode = main.Tree_View.Nodes(0)
        root.Expand()
        ' Assigning SelectedNode raises the TreeView's AfterSelect, so the main window reacts as
        ' it does to a click. First throws if no child has exactly this text, which fails the test
        ' at once.
        main.Tree_View.SelectedNode = root.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = name)
        Return main.Tree_View.SelectedNode
    End Function

    ''' <summary>Runs the named query as Enter and double-click do.</summary>
    Private Shared Sub Run(main As STAT, name As String)
        ' The selected node's text, not the name argument, goes to Pasp_Calc, so the query runs
        ' only after Pick has selected it, in the same order as the real commands.
        STAT_Calc.Pasp_Calc(Pick(main, name).Text)
    End Sub

    ''' <summary>The rows of the tables of a page, each as the texts of its cells.</summary>
    Private Shared Function Rows(file As String) As List(Of String())
        Dim html As String = TestEnv.ReadText(file)
        Dim result As New List(Of String())
        ' Each row runs from its <tr> up to the next <tr> or </table>, found by lookahead, so rows
        ' with no closing </tr> are still split; Singleline lets a row span several lines.
        For Each tr As Match In Regex.Matches(html, "<tr[^>]*>(.*?)(?=<tr|</table)", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            ' Only <td> cells are read. Inner tags are stripped and the text is trimmed, so
            ' "<td><b> 110 </b></td>" gives "110".
            Dim cells = Regex.Matches(tr.Groups(1).Value, "<td[^>]*>(.*?)</td>", RegexOptions.Singleline Or RegexOptions.IgnoreCase).Cast(Of Match)().
                Select(Function(m) Regex.Replace(m.Groups(1).Value, "<[^>]*>", "").Trim()).ToArray()
            ' Rows with no <td> cell are dropped, so the indexes used in the tests count only rows
            ' that hold cells.
            If cells.Length > 0 Then result.Add(cells)
        Next
        Return result
    End Function

    ''' <summary>Every sheet of a workbook: its name, then its rows as the texts of their cells.</summary>
    Private Shared Function Book(file As String) As List(Of KeyValuePair(Of String, List(Of String())))
        Dim result As New List(Of KeyValuePair(Of String, List(Of String())))
        ' The workbook the query wrote is opened read-only through a stream that Using closes.
        Using fs As New FileStream(file, FileMode.Open, FileAccess.Read)
            Dim wb As New HSSFWorkbook(fs)
            For s = 0 To wb.NumberOfSheets - 1
                Dim sh = wb.GetSheetAt(s)
                Dim rowsOf As New List(Of String())
                ' LastRowNum is the zero-based index of the last row, so the loop is inclusive. A
                ' missing row adds an empty array, so list indexes keep matching sheet row
                ' numbers.
                For r = 0 To sh.LastRowNum
                    Dim row = sh.GetRow(r)
                    ' LastCellNum is one past the last cell and is -1 for a row without cells,
                    ' hence Math.Max. Absent cells become "" so each column keeps its place; this
                    ' is why a header reads "2024", "", "", "2023".
                    rowsOf.Add(If(row Is Nothing, New String() {}, Enumerable.Range(0, Math.Max(0, CInt(row.LastCellNum))).
                        Select(Function(c) If(row.GetCell(c) Is Nothing, "", row.GetCell(c).ToString())).ToArray()))
                Next
                result.Add(New KeyValuePair(Of String, List(Of String()))(sh.SheetName, rowsOf))
            Next
        End Using
        Return result
    End Function

    Private Shared Function Sheet(file As String) As List(Of String())
        ' Returns only the first sheet; Book is used directly where several sheets matter.
        Return Book(file)(0).Value
    End Function

    <Fact>
    Public Sub DatQueryFromTheMenuWritesOneRowPerUnit()
        ' Prepare gives the folder of a fresh copy of the calc data, and the output pages go to
        ' its EXPORT folder.
        Dim dir = TestEnv.Prepare("calc")
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          ' Pick only selects the query; the Calc menu item then runs the selected
                          ' one.
                          Pick(main, "Численность")
                          main.Menu_Calc.PerformClick()
                          Dim page = Path.Combine(dir, "EXPORT", "1.HTM")
                          Dim t = Rows(page)
                          Assert.Equal({"12 2024."}, t(0))
                          ' Growth for unit 1: 110 in 2024 over 100 in 2023 gives 110/100×100−100
                          ' = 10, written with a decimal comma and two places. The total row is
                          ' six times that: 660 over 600.
                          Assert.Equal({"Центральный район", "110", "100", "10,00"}, t(2))
                          Assert.Equal({"Всего по области", "660", "600", "10,00"}, t(5))
                          ' The written page must also be the last one handed to the browser stub,
                          ' and no message box may have appeared.
                          Assert.EndsWith("1.HTM", Stubs.InternetExplorer.LastPage)
                          Assert.Empty(TestEnv.Messages)
                      End Sub)
    End Sub

    <Fact>
    Public Sub DatQueryFillsItsXlsHtmOrDocTemplate()
        Dim dir = TestEnv.Prepare("calc")
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          Run(main, "Таблица")
                          ' With an XLS template the result is a workbook named after the query.
                          ' x(4) is unit 2: 220 over 200, with growth 10 shown without decimals
                          ' here.
                          Dim x = Sheet(Path.Combine(dir, "EXPORT", "Таблица.XLS"))
                          Assert.Equal("Численность, декабрь 2024", x(0)(0))
                          Assert.Equal({"Северный район", "220", "200", "10"}, x(4))
                          Assert.Equal("Всего по области", x(6)(0))

                          Run(main, "Сводка")
                          ' An HTM template produces 1.HTM. h(0) is the template's header row, and
                          ' the count of six shows that no extra rows are added.
                          Dim h = Rows(Path.Combine(dir, "EXPORT", "1.HTM"))
                          Assert.Equal({"Район", "Текущий год", "Прошлый год", "Рост, %"}, h(0))
                          Assert.Equal({"Южный район", "330", "300", "10,00"}, h(4))
                          Assert.Equal(6, h.Count)

                          Run(main, "Справка")
                          Dim d = File.ReadAllLines(Path.Combine(dir, "EXPORT", "Справка.DOC"))
                          ' A leading U+FEFF is removed before comparing, so the first line
                          ' matches whether or not an encoding mark reaches it.
                          Assert.Equal("Численность, декабрь 2024", d(0).TrimStart(ChrW(&HFEFF)))
                          ' The DOC result is read as plain text lines whose cells are separated
                          ' by tabs.
                          Assert.Equal("Центральный район" & vbTab & "110" & vbTab & "100" & vbTab & "10,00", d(3))
                          Assert.Equal("Всего по области" & vbTab & "660" & vbTab & "600" & vbTab & "10,00", d(6))
                      End Sub)
    End Sub

    <Fact>
    Public Sub StrQueryComputesRowsForTheUnitPickedInTheCombo()
        Dim dir = TestEnv.Prepare("calc")
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          Run(main, "Строки")
                          Dim t = Rows(Path.Combine(dir, "EXPORT", "1.HTM"))
                          ' The page's first cell names the unit picked by default, unit 2.
                          Assert.Contains("Северный район", t(0)(0))
                          Assert.Equal({"1", "220", "200", "275"}, t(1))
                          ' Row 2 of unit 2 is 50×2 = 100 in 2024 and 40×2 = 80 in 2023;
                          ' 100/80×100−100 = 25, shown with one decimal.
                          Assert.Equal({"2", "100", "80", "25,0"}, t(2))
                          ' Row 3 is the sum of rows 1 and 2: 220+100 = 320 and 200+80 = 280.
                          Assert.Equal({"3", "320", "280", "250"}, t(3))

                          Assert.True(main.Combo_Box.Visible)
                          ' No Run follows, only a change of the combo selection, so that change
                          ' must itself recompute the query and rewrite 1.HTM for unit 3.
                          main.Combo_Box.SelectedIndex = main.Combo_Box.Items.IndexOf("3 - Южный район")
                          t = Rows(Path.Combine(dir, "EXPORT", "1.HTM"))
                          Assert.Contains("Южный район", t(0)(0))
                          ' Unit 3 scales row 1 by three: 110×3 = 330 and 100×3 = 300.
                          Assert.Equal({"1", "330", "300", "412"}, t(1))
                          Assert.Equal({"3", "480", "420", "387"}, t(3))
                      End Sub)
    End Sub

    <Fact>
    Public Sub StrBatchWritesAPagePerUnitAndTheirPacket()
        Dim dir = TestEnv.Prepare("calc")
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          Run(main, "Пакет")
                          Dim exp = Path.Combine(dir, "EXPORT")
                          ' A packet query writes one page per unit, named after the query and the
                          ' unit. For unit 3 the third column is 330−300 = 30.
                          Assert.Equal({"330", "300", "30"}, Rows(Path.Combine(exp, "Пакет - Южный район.HTM"))(0))
                          ' The joined page holds every unit's block; comparing the string
                          ' positions checks that unit 1 comes before unit 3.
                          Dim all = TestEnv.ReadText(Path.Combine(exp, "Пакет -.HTM"))
                          Assert.True(all.IndexOf("Центральный район, декабрь 2024") < all.IndexOf("Южный район, декабрь 2024"))
                          ' Row 1 of the joined page is row 2 of unit 1: 50, then 40, then their
                          ' difference 10.
                          Assert.Equal({"50", "40", "10"}, Rows(Path.Combine(exp, "Пакет -.HTM"))(1))

                          Run(main, "Книга")
                          ' With an XLS template the packet writes a workbook per unit instead of
                          ' a page.
                          Dim x = Sheet(Path.Combine(exp, "Книга - Центральный район.XLS"))
                          Assert.Equal("Центральный район, декабрь 2024", x(0)(0))
                          Assert.Equal({"Первая", "110", "100", "10"}, x(1))
                          Assert.Equal({"Вторая", "150", "120", "30"}, Sheet(Path.Combine(exp, "Книга - Южный район.XLS"))(2))
                          ' Each of the two batch runs reports completion, so exactly two such
                          ' messages are expected.
                          Assert.Equal(2, TestEnv.Messages.FindAll(Function(m) m.Contains("Пакетная запись завершена")).Count)
                      End Sub)
    End Sub

    <Fact>
    Public Sub MultyQueriesLayABlockPerYearOrUnit()
        Dim dir = TestEnv.Prepare("calc")
        Dim exp = Path.Combine(dir, "EXPORT")
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          ' STR, MULTY_X3: blocks of three columns for 2024, 2023, 2022.
                          Run(main, "Годы")
                          ' Each year label stands over a block of three columns, and the cells
                          ' between labels are empty.
                          Dim x = Sheet(Path.Combine(exp, "Годы.XLS"))
                          Assert.Equal({"Строка", "2024", "", "", "2023", "", "", "2022"}, x(0))
                          ' For unit 2 each block holds row 1 column 1, column 2 and their sum:
                          ' 220+40 = 260 in 2024 and 200+32 = 232 in 2023.
                          Assert.Equal({"Первая", "220", "40", "260", "200", "32", "232", "180", "30", "210"}, x(1))
                          ' Running over several years leaves the main window's year at 2024.
                          Assert.Equal("2024", main.Text_YYYY.Text)

                          ' STR, MULTY_Y2: blocks of rows, headed by the year.
                          Run(main, "Ряды")
                          x = Sheet(Path.Combine(exp, "Ряды.XLS"))
                          ' Rows labelled with the year carry row 1 of each block. x(4) is row 2
                          ' of the 2023 block: 80, 10 and their sum 90.
                          Assert.Equal({"2024", "220", "40", "260"}, x(1))
                          Assert.Equal({"2023", "200", "32", "232"}, x(3))
                          Assert.Equal({"Вторая", "80", "10", "90"}, x(4))

                          ' STR, MULTY_REG: a block of rows per unit.
                          Run(main, "Регионы")
                          x = Sheet(Path.Combine(exp, "Регионы.XLS"))
                          ' x(7) is unit 3's row 1: 330, 60 and 390. x(10) is row 2 of the total's
                          ' block: 50×6 = 300, 5×6 = 30, sum 330.
                          Assert.Equal({"Южный район", "330", "60", "390"}, x(7))
                          Assert.Equal({"Вторая", "300", "30", "330"}, x(10))

                          ' DAT, MULTY_X2 with a unit's share of the total (1\1\1\99) in each year.
                          Run(main, "ДатаX")
                          x = Sheet(Path.Combine(exp, "ДатаX.XLS"))
                          Assert.Equal({"Район", "2024", "", "", "2023"}, x(0))
                          ' Share of the total for unit 2: 220/660×100 = 33,3 in 2024 and
                          ' 200/600×100 = 33,3 in 2023.
                          Assert.Equal({"Северный район", "220", "40", "33,3", "200", "32", "33,3"}, x(3))

                          ' DAT, MULTY_Y2: a row per unit and year.
                          Run(main, "ДатаY")
                          x = Sheet(Path.Combine(exp, "ДатаY.XLS"))
                          ' x(3) is unit 1 for 2024, with 110/660×100 = 16,7. The next row,
                          ' labelled 2023, gives 100/600×100 = 16,7.
                          Assert.Equal({"Центральный район", "110", "20", "16,7"}, x(3))
                          Assert.Equal({"2023", "100", "16", "16,7"}, x(4))

                          ' DAT, MULTY_X2 without a template: one page, the periods side by side.
                          File.Delete(Path.Combine(dir, "PASP", "ДатаX.XLS"))
                          Run(main, "ДатаX")
                          ' The total's share is 100,0 in both years.
                          Assert.Equal({"Всего по области", "660", "120", "100,0", "600", "96", "100,0"}, Rows(Path.Combine(exp, "1.HTM"))(5))
                          Assert.Empty(TestEnv.Messages)
                      End Sub)
    End Sub

    <Fact>
    Public Sub LinkTasksJoinTheirQueriesIntoOnePageOrWorkbook()
        Dim dir = TestEnv.Prepare("calc")
        Dim exp = Path.Combine(dir, "EXPORT")
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          ' Every query listed has an .HTM template; Итог's link is "FIX N_YYYY 12"; Раздел is an STR query of unit 2.
                          Run(main, "Задание")
                          ' The joined page is named after the task with a leading underscore.
                          ' t(2) comes from the first query, t(10) from Итог, and the last row
                          ' from Раздел for unit 2.
                          Dim t = Rows(Path.Combine(exp, "_Задание.HTM"))
                          Assert.Equal({"Центральный район", "110", "100", "10,00"}, t(2))
                          ' Итог is fixed to month 12 of the current year, and the total's row 1
                          ' gives 110×6 = 660 and 20×6 = 120.
                          Assert.Equal({"Всего по области", "660", "120"}, t(10))
                          Assert.Equal({"220", "40", "260"}, t.Last())
                          ' Раздел's paragraph names unit 2 and, in brackets, the total.
                          Assert.Contains("<p>Северный район (Всего по области), декабрь 2024</p>", TestEnv.ReadText(Path.Combine(exp, "_Задание.HTM")))
                          Assert.Contains(TestEnv.Messages, Function(m) m.StartsWith("Пакетная выдача завершена"))

                          ' Every query listed has an .XLS template: one workbook, a sheet per query.
                          Run(main, "Книги")
                          Dim b = Book(Path.Combine(exp, "Книги.XLS"))
                          ' The first sheet keeps the name Лист1, and the second is named after
                          ' the query Годы.
                          Assert.Equal({"Лист1", "Годы"}, b.Select(Function(s) s.Key).ToArray())
                          Assert.Equal({"Северный район", "220", "200", "10"}, b(0).Value(4))
                          ' Row 2 of unit 2 on the Годы sheet: 100, 10, 110 for 2024 and 80, 10,
                          ' 90 for 2023, then the 2022 block.
                          Assert.Equal({"Вторая", "100", "10", "110", "80", "10", "90", "70", "9", "79"}, b(1).Value(2))
                      End Sub)
    End Sub

    <Fact>
    Public Sub MapQueryKeepsItsTableAndColoursTheUnitsOfTheMap()
        Dim dir = TestEnv.Prepare("calc")
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          Run(main, "КАРТА Численность")
                          Dim t = Rows(Path.Combine(dir, "EXPORT", "1.HTM"))
                          ' The map query still writes its table to 1.HTM.
                          Assert.Equal({"Северный район", "220", "40"}, t(3))
                          ' The map name keeps a leading space before the passport file name.
                          Assert.Equal(" Численность.PSP", main.g_NameMap)
                          ' g_a_DD holds an entry per unit. The text shows unit 1's value 110 with
                          ' a percent in brackets, and the third element is a brush compared by
                          ' reference with the shared system brushes.
                          Assert.Equal("Центральный район ( 110 - 0% )", main.g_a_DD(1)(0))
                          Assert.Same(Drawing.Brushes.Red, main.g_a_DD(1)(2))
                          Assert.Same(Drawing.Brushes.Gray, main.g_a_DD(2)(2))
                          Assert.Same(Drawing.Brushes.Green, main.g_a_DD(3)(2))
                          ' In the fourth entry the third element is the total's value as text,
                          ' not a brush.
                          Assert.Equal("660", main.g_a_DD(4)(2))
                      End Sub)
    End Sub

    ''' <summary>
    ''' Правила.PSP: 1: 001 01; 2: a month back (-0 -1, only unit 1 has data); 3: section given as
    ''' "2"; 4: FIX 2023 12 written mid-line. Columns: 1\1\1, division by a zero cell, 1\1\1/0.5,
    ''' the month-back value, 1\1\2, 3\1\1, IF(G1>300:G1), G1/7 with DEC 2, RANG of column 1 into
    ''' 9, the fixed 2023 value; SORT- 1. Разное.PSP: units of SHIFМАЛ (1 and 3), a V line, COD, a
    ''' column NOT_CALC for unit 3, IND of column 1 into 4.
    ''' </summary>
    <Fact>
    Public Sub FormulaRulesLinksShiftsIfDecRangSortAndDivisionByZero()
        ' The three extra passports are written into PASP before StartStat, so they are on disk
        ' when the main window starts.
        Dim dir = TestEnv.Prepare("calc")
        ' Ranks of a DEC 6 column whose values have fewer decimals (27,5).
        File.WriteAllText(Path.Combine(dir, "PASP", "Сдвиг.PSP"), "1: 001 01 -0 -12" & vbCrLf & "DAT" & vbCrLf & "1= 1\1\1" & vbCrLf)
        File.WriteAllText(Path.Combine(dir, "PASP", "Вирт.PSP"), "1: 001 01" & vbCrLf & "DAT" & vbCrLf & "V1= 1\1\1" & vbCrLf & "V2= 1\1\2" & vbCrLf & "1= 0+VV1+V1+V2" & vbCrLf)
        ' For Ранг, column 1 is 110/4 = 27,5 for unit 1, DEC 6 is requested for it, and RANG ranks
        ' column 1 into column 2.
        File.WriteAllText(Path.Combine(dir, "PASP", "Ранг.PSP"), "1: 001 01" & vbCrLf & "DAT" & vbCrLf & "1= 1\1\1/4" & vbCrLf & "2= 0" & vbCrLf & "DEC" & vbCrLf & "1 6" & vbCrLf & "RANG" & vbCrLf & "1 2" & vbCrLf)
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          Run(main, "Правила")
                          Dim t = Rows(Path.Combine(dir, "EXPORT", "1.HTM"))
                          ' The total row: 660; division by zero shown as ***; 660/0.5 = 1320; a
                          ' blank month-back cell; 1\1\2 = 20×6 = 120; IF keeps 660 because it is
                          ' above 300; 660/7 = 94,29 with two decimals; rank 4; and the fixed 2023
                          ' value 600.
                          Assert.Equal({"Всего по области", "660", "***", "1320", "", "120", "6", "660", "94,29", "4", "600"}, t(1))
                          ' SORT- 1 orders the rows by column 1 descending: 660, 330, 220, 110.
                          Assert.Equal({"Южный район", "330", "***", "660", "", "60", "3", "330", "47,14", "3", "300"}, t(2))
                          ' 220 fails IF(G1>300), so 0 is written; 220/7 rounds to 31,43.
                          Assert.Equal({"Северный район", "220", "***", "440", "", "40", "2", "0", "31,43", "2", "200"}, t(3))
                          ' Only unit 1 has month-back data (105), and it has rank 1 for the
                          ' smallest value of column 1.
                          Assert.Equal({"Центральный район", "110", "***", "220", "105", "20", "1", "0", "15,71", "1", "100"}, t(4))

                          Run(main, "Разное")
                          t = Rows(Path.Combine(dir, "EXPORT", "1.HTM"))
                          ' Only the two units of SHIFМАЛ follow the header, so there are three
                          ' rows.
                          Assert.Equal(3, t.Count)
                          ' Column 1 equals row 1's first two cells added: 110+20 = 130 for unit 1
                          ' and 330+60 = 390 for unit 3.
                          Assert.Equal({"Центральный район", "130", "10", "3", "2"}, t(1))
                          ' The NOT_CALC column stays blank for unit 3.
                          Assert.Equal({"Южный район", "390", "30", "", "1"}, t(2))

                          Run(main, "Ранг")
                          t = Rows(Path.Combine(dir, "EXPORT", "1.HTM"))
                          ' 27,5 is shown with four decimals and ranked 1, with no message raised.
                          Assert.Equal({"Центральный район", "27,5000", "1"}, t(2))
                          Assert.Empty(TestEnv.Messages)
                          ' A month shift past January carries into the year: December of 2023.
                          Run(main, "Сдвиг")
                          ' The shift -0 -12 from 12/2024 lands on 12/2023, where unit 1 has 100.
                          Assert.Equal({"Центральный район", "100"}, Rows(Path.Combine(dir, "EXPORT", "1.HTM"))(2))
                          ' Both V after an inner VV are substituted; the VV itself cannot be computed.
                          Run(main, "Вирт")
                          ' In the message V1 and V2 are replaced by unit 1's values in brackets,
                          ' 110 and 20, while VV1 stays as written.
                          Assert.Equal({"Ошибка вычисления !!!: 0+VV1+(110)+(20)"}, TestEnv.Messages)
                      End Sub)
    End Sub

    <Fact>
    Public Sub LinkToAFormNotInTheCatalogueIsReportedAndNothingIsWritten()
        Dim dir = TestEnv.Prepare("calc")
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          Run(main, "Ошибка")
                          ' A form code outside the catalogue stops the query with a message, and
                          ' no 1.HTM is created.
                          Assert.Contains(TestEnv.Messages, Function(m) m.Contains("Недопустимое значение кода формы"))
                          Assert.False(File.Exists(Path.Combine(dir, "EXPORT", "1.HTM")))
                      End Sub)
    End Sub
End Class
