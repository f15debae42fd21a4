Imports NPOI.HSSF.UserModel
Public Class MakeTpl
    Private Shared Sub Make(name As String, rows As String()())
        Dim wb As New HSSFWorkbook()
        Dim sh = wb.CreateSheet("Лист1")
        For r = 0 To rows.Length - 1
            Dim row = sh.CreateRow(r)
            For c = 0 To rows(r).Length - 1
                If rows(r)(c) IsNot Nothing Then row.CreateCell(c).SetCellValue(rows(r)(c))
            Next
        Next
        Using fs As New FileStream(Path.Combine(TestEnv.RepoDir(), "tests", "data", "calc", "PASP", name), FileMode.Create)
            wb.Write(fs)
        End Using
    End Sub
    <Fact>
    Public Sub MakeAll()
        Make("Таблица.XLS", {New String() {"Численность, отчетный_период"}, New String() {"Район", "Текущий год", "Прошлый год", "Рост, %"}, New String() {"1\1\0", "1\1\1", "1\1\2", "1\1\3"}})
        Make("Годы.XLS", {New String() {"Строка", "год", Nothing, Nothing}, New String() {"Первая", "1\1\1", "1\1\2", "1\1\3"}, New String() {"Вторая", "1\2\1", "1\2\2", "1\2\3"}})
        Make("Ряды.XLS", {New String() {"Строка", "Графа 1", "Графа 2", "Графа 3"}, New String() {"год", "1\1\1", "1\1\2", "1\1\3"}, New String() {"Вторая", "1\2\1", "1\2\2", "1\2\3"}})
        Make("ДатаX.XLS", {New String() {"Район", "год"}, New String() {"1\1\0", "1\1\1", "1\1\2", "1\1\3"}})
        Make("ДатаY.XLS", {New String() {"Район", "Графа 1", "Графа 2", "Доля"}, New String() {"1\1\0", "1\1\1", "1\1\2", "1\1\3"}})
        Make("Книга.XLS", {New String() {"наименование_региона, отчетный_период"}, New String() {"Первая", "1\1\1", "1\1\2", "1\1\3"}, New String() {"Вторая", "1\2\1", "1\2\2", "1\2\3"}})
    End Sub
End Class
