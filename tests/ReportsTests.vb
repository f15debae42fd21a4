Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports WindowsApplication1

''' <summary>Отчеты → Все and Сводные за отчетный период (STAT_Otchet) fill the form templates
''' (tests/data/reports: form 001 with the shipped .DOC template, 002 with an .XLS template and
''' its conversion map, 003 with an HTM template; period 2024 12).</summary>
Public Class ReportsTests
    ''' <summary>Opens Отчеты → Все, selects the period node, then the form node (its units are
    ''' listed), then the unit named, if any, and exports the selection as a double click does.</summary>
    Private Shared Sub ExportAll(s_Period As String, s_Form As String, Optional s_Unit As String = Nothing)
        TestEnv.RunUi(Sub()
                          Dim main As STAT = TestEnv.StartStat()
                          ' The export runs after the timer tick that hands the dialog over, so that the
                          ' tick can close the message boxes it shows.
                          TestEnv.OnShown("STAT_Otchet", Sub(f) f.BeginInvoke(Sub()
                                                             Dim o As STAT_Otchet = DirectCast(f, STAT_Otchet)
                                                             Dim t As TreeView = o.Tree_View
                                                             t.SelectedNode = t.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = s_Period)
                                                             t.SelectedNode = t.SelectedNode.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text.StartsWith(s_Form))
                                                             If s_Unit IsNot Nothing Then t.SelectedNode = t.SelectedNode.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = s_Unit)
                                                             o.F_Otchet(t.SelectedNode.Tag)
                                                             f.Close()
                                                         End Sub))
                          main.Menu_Otch.PerformClick()
                      End Sub)
    End Sub

    Private Shared Function Sheet(s_File As String) As ISheet
        Using fs As New FileStream(s_File, FileMode.Open)
            Return New HSSFWorkbook(fs).GetSheetAt(0)
        End Using
    End Function

    ''' <summary>Form 002 for all its units: 002_1.CNV maps identifier and data cells; placeholders,
    ''' SHIF.CSV values, zeros (XLS_ZERO) and the lock of the data cells (XLS_PROTECT).</summary>
    <Fact>
    Public Sub XlsTemplateIsFilledForEveryUnit()
        Dim dir = TestEnv.Prepare("reports")
        Dim ini = Path.Combine(dir, "STAT_WIN.INI")
        File.WriteAllText(ini, File.ReadAllText(ini).Replace("[STAT_WIN]" & vbCrLf, "[STAT_WIN]" & vbCrLf & "XLS_ZERO" & vbCrLf & "XLS_PROTECT" & vbCrLf))
        ExportAll("2024 12", "002")
        Assert.Equal({"Отчеты выгружены !!!!"}, TestEnv.Messages.Select(Function(m) m.Substring(m.IndexOf(": ") + 2)).ToArray())
        Dim sh = Sheet(Path.Combine(dir, "EXPORT", "1_002_2412 - Центральный район.XLS"))
        Assert.Equal("Форма 002. Выпуск продукции за декабрь 2024", sh.GetRow(0).GetCell(0).StringCellValue)
        Assert.Equal("Центральный район (код 1)", sh.GetRow(1).GetCell(0).StringCellValue)
        Assert.Equal("Руководитель: Иванов И.И.", sh.GetRow(2).GetCell(0).StringCellValue)
        Assert.Equal({15.0, 0, 7, 3}, {sh.GetRow(5).GetCell(1), sh.GetRow(5).GetCell(2), sh.GetRow(6).GetCell(1), sh.GetRow(6).GetCell(2)}.Select(Function(c) c.NumericCellValue).ToArray())
        Assert.True(sh.Protect)
        Assert.True(sh.GetRow(5).GetCell(1).CellStyle.IsLocked)
        Assert.False(sh.GetRow(0).GetCell(0).CellStyle.IsLocked)
        sh = Sheet(Path.Combine(dir, "EXPORT", "2_002_2412 - Северный район.XLS"))
        Assert.Equal("Руководитель: Петров П.П.", sh.GetRow(2).GetCell(0).StringCellValue)
        Assert.Equal(11.0, sh.GetRow(5).GetCell(1).NumericCellValue)
        ' Column identifiers that do not read 1, 2: the unit's workbook is left unsaved.
        dir = TestEnv.Prepare("reports")
        Dim cnv = Path.Combine(dir, "FORM", "2024_12.002", "002_1.CNV")
        File.WriteAllText(cnv, TestEnv.ReadText(cnv).Replace("A5 B5 C5", "A5 C5 B5"))
        ExportAll("2024 12", "002", "Центральный район")
        Assert.DoesNotContain(TestEnv.Messages, Function(m) m.StartsWith("Информация выгружена"))
        Assert.Equal("Форма 002. Выпуск продукции за отчетный_период", Sheet(Path.Combine(dir, "EXPORT", "002_2412 - Центральный район.XLS")).GetRow(0).GetCell(0).StringCellValue)
    End Sub

    ''' <summary>Form 001, one unit: the .DOC template (a text file to the Word stand-in), for a
    ''' period other than the main window's (January 2025 data, base period 2024 12).</summary>
    <Fact>
    Public Sub DocTemplateIsFilledForAUnit()
        Dim dir = TestEnv.Prepare("reports")
        TestEnv.CopyTree(Path.Combine(dir, "DAT", "DAT_2412.001"), Path.Combine(dir, "DAT", "DAT_2501.001"))
        ExportAll("2025 01", "001", "Всего по области")
        Dim s = TestEnv.ReadText(Path.Combine(dir, "EXPORT", "99_001_2501.DOC"))
        Assert.Contains("Отчетный период: январь 2025" & vbCrLf & "Подразделение: Всего по области" & vbCrLf, s)
        Assert.Contains("1" & vbTab & "320" & vbTab & "80" & vbTab & "5" & vbCrLf, s)
        Assert.Contains("2" & vbTab & "12" & vbTab & "14" & vbCrLf, s)
        Assert.DoesNotContain("\", s)
    End Sub

    ''' <summary>Form 003, one unit: the HTM template listed in 003_2412.TXT, tags ">S\R\C&lt;".</summary>
    <Fact>
    Public Sub HtmTemplateIsFilledForAUnit()
        Dim dir = TestEnv.Prepare("reports")
        ExportAll("2024 12", "003", "Центральный район")
        Dim s = TestEnv.ReadText(Path.Combine(dir, "EXPORT", "003_2412 - Центральный район - КАДРЫ.HTM"))
        Assert.Contains("<tr><td>1</td><td>5</td><td>2</td></tr>", s)
        Assert.Contains("<tr><td>2</td><td>1</td><td>0</td></tr>", s)
        Assert.Contains(TestEnv.Messages, Function(m) m.StartsWith("Информация выгружена в файл !!!"))
    End Sub

    ''' <summary>Сводные за отчетный период: "Все отчеты за отчетный период" exports every form of
    ''' the period for every unit, each through its own kind of template.</summary>
    <Fact>
    Public Sub PeriodModeExportsAllFormsOfThePeriod()
        Dim dir = TestEnv.Prepare("reports")
        TestEnv.RunUi(Sub()
                          Dim main As STAT = TestEnv.StartStat()
                          TestEnv.OnShown("STAT_Otchet", Sub(f) f.BeginInvoke(Sub()
                                                                                   DirectCast(f, STAT_Otchet).Button_YYMM.PerformClick()
                                                                                   f.Close()
                                                                               End Sub))
                          main.Menu_OtchPer.PerformClick()
                      End Sub)
        Assert.Equal({"003_2412 - Центральный район - КАДРЫ.HTM", "1_001_2412.DOC", "1_002_2412 - Центральный район.XLS",
                      "2_002_2412 - Северный район.XLS", "99_001_2412.DOC"},
                     Directory.GetFiles(Path.Combine(dir, "EXPORT")).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal).ToArray())
        Assert.Contains("Подразделение: Центральный район", TestEnv.ReadText(Path.Combine(dir, "EXPORT", "1_001_2412.DOC")))
    End Sub

    <Fact>
    Public Sub AllWithoutDataSaysSo()
        Directory.Delete(Path.Combine(TestEnv.Prepare(), "DAT"), True)
        TestEnv.RunUi(Sub() TestEnv.StartStat().Menu_Otch.PerformClick())
        Assert.Equal({"Нет данных !!!"}, TestEnv.Messages.Select(Function(m) m.Substring(m.IndexOf(": ") + 2)).ToArray())
    End Sub
End Class
