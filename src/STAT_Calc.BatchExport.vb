' Fills report templates with statistics tables, builds per-region pages and a merged batch page,
' and prepares coloured map data. Templates are read with the default encoding. The period, region
' and group placeholders are replaced, then each cell marker "1\row\col" is replaced with a value
' from a_DD, starting at column index 2. Write_Html2 picks an XLS, DOC or HTM template found next
' to the given file. Write_Paket_ writes a region's page into the export folder, Write_Paket_All
' merges that page into the " -.HTM" batch, and Del_File_All removes the old batch before a new
' run. Most functions signal failure by returning True after showing a message box.
Imports System.IO

Partial Module STAT_Calc
    'запись таблиц статистики в файл с расширением HTML2()
    Private Function Write_Html2__(ByVal s_File As String, ByVal a_DD As Object(), ByVal s_Reg As String, ByVal s_Reg_S As String) As Boolean
        Dim i_F, i_S As Integer, s_RS As String

        Dim s_Txt As String : s_Txt = ""
        ' The last four characters are taken as the extension, so "C:\T\F1.XLS" becomes
        ' "C:\T\F1.HTM"; a path shorter than four characters throws.
        s_File = s_File.Substring(0, s_File.Length - 4) & ".HTM"
        ' The result is written back with the same encoding, so template characters are kept as
        ' they are.
        Dim s_All As String = File.ReadAllText(s_File, System.Text.Encoding.Default)
        Dim s_Str As String = Name_Mes(STAT.Text_MM.Text)
        s_All = Replace(s_All, "отчетный_период", s_Str & " " & STAT.Text_YYYY.Text)
        s_All = Replace(s_All, "наименование_региона", s_Reg)
        s_All = Replace(s_All, "наименование_группы", s_Reg_S)

        ' Row i_F and column i_S give the marker "1\(i_F+1)\(i_S-1)". For example, row 0, column 2
        ' gives "1\1\1", and row 2, column 4 gives "1\3\3". Columns 0 and 1 are never written into
        ' the template.
        For i_F = 0 To a_DD.GetUpperBound(0)
            ' The column bound comes from row 0, so every row must be at least as long as the
            ' first one.
            For i_S = 2 To a_DD(0).GetUpperBound(0)
                s_Str = "1\" & CStr(i_F + 1) & "\" & CStr(i_S - 1)
                s_RS = a_DD(i_F)(i_S)
                ' Only the first occurrence of a marker is replaced; a second copy of the same
                ' marker stays in the page.
                s_All = Replace(s_All, s_Str, s_RS, 1, 1)
            Next
        Next

        Try
            s_Txt = F_Dir(STAT.g_A_CNF, "EXPORT")
            ' If no EXPORT folder is configured, the page goes to the process's current directory.
            If s_Txt.Length = 0 Then s_Txt = Directory.GetCurrentDirectory
            ' The output name is always 1.HTM, so each call overwrites the previous page before it
            ' is shown by IE_Navigate.
            File.WriteAllText(s_Txt & "\1.HTM", s_All, System.Text.Encoding.Default)
            IE_Navigate(s_Txt & "\1.HTM")
            Write_Html2__ = False
        Catch ex As Exception
            MsgBox(s_Txt & "\1.HTM", MsgBoxStyle.Critical, "Ошибка при записи в файл !!!")
            Write_Html2__ = True
        End Try
    End Function
    'Заполнить ПАКЕТ таблиц
    Private Function Write_Paket_(ByVal s_Dir_Exp As String, ByVal s_File_HTM As String, ByVal a_DD As Object(), ByVal s_Reg As String) As Boolean
        Dim i_F, i_S As Integer, s_RS As String
        ' The extension is removed here and ".HTM" is added back when reading, so any template
        ' extension leads to the HTM template.
        Dim s_File_Exp As String = s_File_HTM.Substring(0, s_File_HTM.Length - 4)
        Dim s_All As String = File.ReadAllText(s_File_Exp & ".HTM", System.Text.Encoding.Default)
        Dim s_Str As String = Name_Mes(STAT.Text_MM.Text)
        s_All = Replace(s_All, "отчетный_период", s_Str & " " & STAT.Text_YYYY.Text)
        s_All = Replace(s_All, "наименование_региона", s_Reg)
        ' The markers are filled the same way as in Write_Html2__, but there is no group
        ' placeholder in this variant.
        For i_F = 0 To a_DD.GetUpperBound(0)
            For i_S = 2 To a_DD(0).GetUpperBound(0)
                s_Str = "1\" & CStr(i_F + 1) & "\" & CStr(i_S - 1)
                s_RS = a_DD(i_F)(i_S)
                s_All = Replace(s_All, s_Str, s_RS, 1, 1)
            Next
        Next

        Try
            ' For example, "D:\Forms\T5.HTM" with region "North" becomes "D:\Forms\T5 -
            ' North.HTM", and then "<s_Dir_Exp>\T5 - North.HTM". s_Dir_Exp is expected without a
            ' trailing backslash, because the kept part begins with one.
            s_File_Exp = s_File_Exp & " - " & s_Reg & ".HTM"
            i_F = s_File_Exp.LastIndexOf("\")
            s_File_Exp = s_Dir_Exp & s_File_Exp.Substring(i_F)
            File.WriteAllText(s_File_Exp, s_All, System.Text.Encoding.Default)
            Write_Paket_ = False
        Catch ex As Exception
            MsgBox(s_File_Exp, MsgBoxStyle.Critical, "Ошибка при записи в файл !!!")
            Write_Paket_ = True
        End Try
    End Function
    'Выполнить пакетную запись таблиц по всем регионам (HTML-страницы)
    Private Function Write_Paket_All(ByVal s_Dir_Exp As String, ByVal s_Cod As String, ByVal s_File_Pasp As String, ByVal a_DD As Object(), ByVal a_Reg As Object()) As Boolean
        Dim i_F As Integer, s_File_Exp As String
        Dim s_FF As String
        Dim s_Reg As String
        Dim s_Left, s_Txt, s_Body, s_Rest As String
        Dim s_File_HTM As String = s_File_Pasp.Substring(0, s_File_Pasp.Length - 4)
        ' The batch name shares the template stem, so "D:\Forms\T5.HTM" leads to "T5 -.HTM" in the
        ' export folder.
        Dim s_Paket As String = s_File_HTM & " -.HTM"

        'Определить наименование подразделения
        i_F = A_Scan(a_Reg, s_Cod)
        ' The region name comes from column 1 of the matched row and must match the name
        ' Write_Paket_ used to build the page file name.
        s_Reg = a_Reg(i_F)(1)

        'Поготовить обмен со страницей подразделения
        s_File_Exp = s_File_HTM & " - " & s_Reg & ".HTM"
        i_F = s_File_Exp.LastIndexOf("\")
        s_File_Exp = s_Dir_Exp & s_File_Exp.Substring(i_F)
        i_F = s_Paket.LastIndexOf("\")
        s_Paket = s_Dir_Exp & s_Paket.Substring(i_F)
        ' If the region page does not exist, nothing is written and the result stays at the
        ' Boolean default, False.
        If File.Exists(s_File_Exp) Then
            ' An existing batch is extended; otherwise the region page is copied and becomes the
            ' first batch.
            If File.Exists(s_Paket) Then
                'Подготовить пакет таблиц
                s_FF = "" : s_Left = "" : s_Rest = ""
                s_Txt = File.ReadAllText(s_File_Exp, System.Text.Encoding.Default)
                ' Because of the parameter order of F_Left_Body, s_Left receives the region page's
                ' body text here, not its head.
                F_Left_Body(s_Txt, s_FF, s_Left, s_Rest)

                'Слить текст таблиц подразделения  с пакетом таблиц
                s_FF = "" : s_Rest = "" : s_Body = ""
                s_Txt = File.ReadAllText(s_Paket, System.Text.Encoding.Default)
                F_Left_Body(s_Txt, s_FF, s_Body, s_Rest)
                ' The region body is appended after the existing batch body, so pages appear in
                ' the order of the calls.
                s_Body = s_Body & s_Left

                'Записать сформированный пакет таблиц
                s_Left = s_FF & s_Body & s_Rest
                Try
                    File.WriteAllText(s_Paket, s_Left, System.Text.Encoding.Default)
                    Write_Paket_All = False
                Catch ex As Exception
                    MsgBox(s_Paket, MsgBoxStyle.Critical, "Ошибка при записи пакета таблиц !!!")
                    Write_Paket_All = True
                End Try
            Else
                Try
                    ' The overwrite flag lets the copy replace a batch file that appears after the
                    ' existence check.
                    File.Copy(s_File_Exp, s_Paket, True)
                    Write_Paket_All = False
                Catch ex As Exception
                    MsgBox(s_Paket, MsgBoxStyle.Critical, "Ошибка при записи пакета таблиц !!!")
                    Write_Paket_All = True
                End Try
            End If
        End If
    End Function
    'Вернуть наименование подразделения управления соцстраха
    Function Name_Reg(ByVal a_Reg As Object, ByVal s_Cod As Object) As String
        Dim i_Reg As Integer
        ' Returns an empty string when the code is not found in a_Reg.
        Name_Reg = ""
        i_Reg = A_Scan(a_Reg, s_Cod)
        If i_Reg >= 0 Then
            Name_Reg = a_Reg(i_Reg)(1)
        End If
    End Function
    'Проверить наличие файлов XLS пакета
    Private Function V_Paket_XLS(ByVal s_File_Pasp As String) As Boolean
        ' Uses the same stem rule: the last four characters of the passport path are replaced with
        ' ".XLS".
        Dim s_File_XLS As String = s_File_Pasp.Substring(0, s_File_Pasp.Length - 4) & ".XLS"
        V_Paket_XLS = False
        If File.Exists(s_File_XLS) Then
            V_Paket_XLS = True
        End If
    End Function
    'Удалить файлы предыдущей записи с кодами групп
    Private Function Del_File_All(ByVal s_Dir_Exp As String, ByVal s_File_Pasp As String, ByVal b_XLS As Boolean) As Boolean
        Dim i_F As Integer
        Dim s_Mes As String
        Dim s_File_Exp As String = s_File_Pasp.Substring(0, s_File_Pasp.Length - 4)
        Dim s_File_Del As String
        ' b_XLS selects which batch file is deleted: the Excel batch "- пакет.XLS" or the HTML
        ' batch " -.HTM".
        If b_XLS Then
            s_File_Del = s_File_Exp & " - пакет.XLS"
            s_File_Del = s_Dir_Exp & s_File_Del.Substring(s_File_Del.LastIndexOf("\"))
            If File.Exists(s_File_Del) Then
                Try
                    File.Delete(s_File_Del)
                    Del_File_All = False
                Catch ex As Exception
                    s_Mes = s_File_Del
                    MsgBox(s_Mes, MsgBoxStyle.Critical, "Ошибка при удалении файла пакетной записи !!!")
                    Del_File_All = True
                End Try
            Else
                ' A missing file is not an error.
                Del_File_All = False
            End If
        Else
            ' This is the same name Write_Paket_All builds, so deleting it makes the next merge
            ' start a new batch by copying.
            s_File_Del = s_File_Exp & " -.HTM"
            i_F = s_File_Del.LastIndexOf("\")
            s_File_Del = s_Dir_Exp & s_File_Del.Substring(i_F)
            If File.Exists(s_File_Del) Then
                Try
                    File.Delete(s_File_Del)
                    Del_File_All = False
                Catch ex As Exception
                    s_Mes = s_File_Del
                    MsgBox(s_Mes, MsgBoxStyle.Critical, "Ошибка при удалении файла пакетной записи !!!")
                    Del_File_All = True
                End Try
            Else
                Del_File_All = False
            End If
        End If
    End Function
    'Выделить текст <BODY> и текст выше и ниже
    Private Function F_Left_Body(ByRef s_Txt As String, ByRef s_Left As String, ByRef s_Body As String, ByRef s_Rest As String) As Boolean
        ' The head ends with the full opening body tag, the tail starts with "</body>", and the
        ' body is the text between them, so head & body & tail rebuild the page.
        s_Left = "" : s_Rest = ""
        s_Left = F_Str(s_Txt, "<body", s_Rest)
        Dim s_Tag As String = F_Str(s_Rest, ">", s_Rest)
        ' The opening tag is rebuilt from "<body", the attribute text and ">", so its attributes
        ' are kept in the head.
        s_Left = s_Left & "<body" & s_Tag & ">"
        s_Body = F_Str(s_Rest, "</body>", s_Rest)
        ' The closing tag is added back to the tail so the tail can be concatenated directly after
        ' a merged body.
        s_Rest = "</body>" & s_Rest
    End Function
    'Сформировать карту России
    Private Function F_DD_Map(ByVal a_DD As Object(), ByVal a_Reg As Object(), ByVal s_Name As String) As Boolean
        ' The map description is a text file in the application folder held in STAT.g_Dir_ARM.
        Dim s_File_Map As String = STAT.g_Dir_ARM & "\MAP.txt"

        If File.Exists(s_File_Map) Then
            ' Because the text is trimmed, a file containing only whitespace counts as empty.
            Dim s_All As String = File.ReadAllText(s_File_Map, System.Text.Encoding.Default).Trim
            If s_All.Length = 0 Then
                MsgBox(s_File_Map, MsgBoxStyle.Critical, "Файл с описанием карты - пуст!!!")
                F_DD_Map = True
            Else
                'Выделить координаты регионов
                Dim a_Coord As Object()
                a_Coord = Nothing

                Del_All(s_All)
                Dim aa() As String = Nothing
                Txt_Split(aa, s_All, vbCrLf)
                ' The parser's flag becomes this function's result, but the colouring below still
                ' runs with whatever entries were parsed.
                F_DD_Map = F_A_Coor(a_Coord, aa)

                Dim i_Reg As Integer, i_D As Integer
                Dim s_Reg As String
                Dim d_Min, d_Max, d_Dif, d_All As Double, d_0_33, d_0_66 As Double
                ' These large opposite sentinels are replaced by the first qualifying value.
                d_Min = 9999999999999
                d_Max = -9999999999999
                d_All = 0

                'Определить минимальное и максимальное значение карты
                For i_D = 0 To a_DD.GetUpperBound(0)
                    s_Reg = a_DD(i_D)(1)
                    i_Reg = A_Scan(a_Coord, s_Reg)
                    ' Only rows whose region name (column 1) has a map entry and whose value
                    ' (column 2) is numeric affect the range.
                    If i_Reg >= 0 AndAlso IsNumeric(a_DD(i_D)(2)) Then
                        d_All = a_DD(i_D)(2)
                        d_Max = dMax(d_All, d_Max)
                        d_Min = dMin(d_All, d_Min)
                    End If
                Next

                'Определить промежуточные значения
                d_Dif = d_Max - d_Min
                ' For example, with min 10 and max 40, the difference is 30, the lower threshold
                ' is 19.9 and the upper one is 29.8.
                d_0_33 = d_Min + d_Dif * 0.33
                d_0_66 = d_Min + d_Dif * 0.66
                Dim d_Proc As Double

                ' The map gets copies of the rows, so the caller's table stays as computed. Per
                ' matched row, column 0 gets the value and percent appended, column 1 is replaced
                ' by the coordinate entry, and column 2 is replaced by a brush.
                STAT.g_a_DD = Array.ConvertAll(a_DD, Function(r) CType(CType(r, Object()).Clone(), Object))
                'Глобальной переменной карты присвоить значения процентов и цветов
                For i_D = 0 To STAT.g_a_DD.GetUpperBound(0)
                    s_Reg = STAT.g_a_DD(i_D)(1)
                    i_Reg = A_Scan(a_Coord, s_Reg)
                    If i_Reg >= 0 Then
                        ' A non-numeric value is treated as the minimum, so its percentage is 0,
                        ' but it gets no colour below.
                        d_All = If(IsNumeric(STAT.g_a_DD(i_D)(2)), STAT.g_a_DD(i_D)(2), d_Min)

                        'Подготовить проценты
                        d_Proc = If(d_Dif = 0, 0, Math.Round(100 * (d_All - d_Min) / (d_Dif), 1))
                        ' With min 10, max 40 and value 25, the label becomes "<name> ( 25 - 50%
                        ' )". When all values are equal, the difference is 0 and the percentage is
                        ' forced to 0.
                        STAT.g_a_DD(i_D)(0) = STAT.g_a_DD(i_D)(0) & " ( " & STAT.g_a_DD(i_D)(2) & " - " & d_Proc & "% )"
                        ' After this step, column 1 holds the whole coordinate entry {name, first
                        ' coordinate line, polygon lines} instead of the region name.
                        STAT.g_a_DD(i_D)(1) = a_Coord(i_Reg)

                        If IsNumeric(STAT.g_a_DD(i_D)(2)) Then
                            ' The bands overlap at their limits, so the first matching branch
                            ' wins. In the example, 19.9 is Red, 25 is Gray and 29.8 is also Gray.
                            If d_All >= d_Min And d_All <= d_0_33 Then
                                STAT.g_a_DD(i_D)(2) = Brushes.Red
                            ElseIf d_All >= d_0_33 And d_All <= d_0_66 Then
                                STAT.g_a_DD(i_D)(2) = Brushes.Gray
                            ElseIf d_All >= d_0_66 And d_All <= d_Max Then
                                STAT.g_a_DD(i_D)(2) = Brushes.Green
                            Else
                                STAT.g_a_DD(i_D)(2) = Brushes.White
                            End If
                        End If
                    End If
                Next
            End If
        Else
            MsgBox(s_File_Map, MsgBoxStyle.Critical, "Отсутствует файл с описанием карты !!!")
            F_DD_Map = True
        End If
    End Function
    'Залолнить массив координат по таблице MAP
    'Название региона\n координата_1\n координата_2\n координаты полигона до тех пор пока не появится новая координата или \n
    Private Function F_A_Coor(ByRef a_Coor As Object(), ByVal aa As String()) As Boolean
        Dim i As Integer, ii As Integer
        Dim aa_L As String() = Nothing
        Dim a As Object
        a = Nothing

        Dim s_N As String = "" : Dim s_C1 As String = "" : Dim s_C As String = ""

        ' A trimmed line without a space is a region name. The lines after it that contain spaces
        ' are its coordinates, until the next name line or the end of the list.
        For i = 0 To aa.GetUpperBound(0)
            s_C = aa(i).Trim
            If s_C.Length > 0 Then
                If s_C.IndexOf(" ") = -1 Then
                    s_N = s_C
                    If i < aa.GetUpperBound(0) Then
                        ' The coordinate line is checked and stored untrimmed, unlike the other
                        ' lines.
                        s_C1 = aa(i + 1)
                        If s_C1.IndexOf(" ") = -1 Then
                            MsgBox(s_N & " -> " & s_C1, MsgBoxStyle.Critical, "Неверная координата для наименоваия подразделения !!!")
                            F_A_Coor = True
                            Exit Function
                        Else
                            ' A name whose coordinate line is one of the last two lines of the
                            ' list gets no entry.
                            If i + 1 < aa.GetUpperBound(0) Then
                                aa_L = Nothing
                                For ii = i + 2 To aa.GetUpperBound(0)
                                    s_C = aa(ii).Trim
                                    If s_C.Length > 0 Then
                                        ' The polygon ends at the next name line, or at the last
                                        ' line of the list, which is itself added to the polygon
                                        ' if it holds coordinates.
                                        If s_C.IndexOf(" ") = -1 Or ii = aa.GetUpperBound(0) Then
                                            If s_C.IndexOf(" ") <> -1 Then
                                                If IsNothing(aa_L) Then
                                                    ReDim aa_L(0)
                                                Else
                                                    ReDim Preserve aa_L(aa_L.GetUpperBound(0) + 1)
                                                End If
                                                aa_L(aa_L.GetUpperBound(0)) = s_C
                                            End If
                                            '------------------------------------------------------------------------------------
                                            'Разместить в массиве
                                            a = (New Object() {s_N, s_C1, aa_L})
                                            ' Each entry is {name, coordinate line, polygon
                                            ' lines}, where the polygon array is Nothing if no
                                            ' point lines followed. Example: "North", "10 20", "11
                                            ' 21", "12 22" gives {"North", "10 20", {"11 21", "12
                                            ' 22"}}.
                                            If IsNothing(a_Coor) Then
                                                ReDim a_Coor(0)
                                            Else
                                                ReDim Preserve a_Coor(a_Coor.GetUpperBound(0) + 1)
                                            End If
                                            a_Coor(a_Coor.GetUpperBound(0)) = a
                                            '------------------------------------------------------------------------------------
                                            If s_C.IndexOf(" ") <> -1 Then
                                                Exit For
                                            Else
                                                ' When the loop stops on a name line k, i has grown
                                                ' to k-1, so the outer loop's Next starts exactly at
                                                ' the new name.
                                                i = i + 1 : Exit For
                                            End If
                                        Else
                                            'Наполнить массив полигонов
                                            If IsNothing(aa_L) Then
                                                ReDim aa_L(0)
                                            Else
                                                ReDim Preserve aa_L(aa_L.GetUpperBound(0) + 1)
                                            End If
                                            aa_L(aa_L.GetUpperBound(0)) = s_C
                                        End If
                                    End If
                                    If F_A_Coor = True Then Exit For
                                    ' Each consumed polygon line, blank or not, moves the outer
                                    ' index forward by one so those lines are not scanned again as
                                    ' names.
                                    i = i + 1
                                Next
                            End If
                        End If
                    End If
                End If
            End If
            If F_A_Coor = True Then Exit For
        Next
    End Function
    'ЗАПИСАТЬ DD[][] В EXCEL (b_Paket -признак пакетной записи таблиц)
    Private Function Write_Html2(ByVal b_LINK_Xls As Boolean, ByVal s_File As String, ByVal a_DD As Object(), ByVal a_Reg As Object(), ByVal s_Cod As String, ByVal b_Paket As Boolean, ByRef o_Book As Object) As Boolean
        Dim s_Name_Reg, s_File_Exp, s_File_XLS, s_File_DOC, s_Name_OKATO As String
        Dim i_Reg As Integer

        s_Name_Reg = ""
        s_Name_OKATO = "" 'Наименование ТЕЛЕРИТОРИИ при подчиненности ОКАТО

        ' The template is chosen from sibling files with the same stem: the XLS template first,
        ' then the DOC template, then the HTM template.
        s_File_XLS = s_File.Substring(0, s_File.Length - 4) & ".XLS"
        s_File_DOC = s_File.Substring(0, s_File.Length - 4) & ".DOC"

        'Определить наименование региона
        i_Reg = A_Scan(a_Reg, s_Cod)
        ' An unknown department code stops the export with a message and returns True.
        If i_Reg = -1 Then
            Write_Html2 = True
            MsgBox("Недействительное значение кода подразделения !!!", MsgBoxStyle.Critical, s_Cod)
            Exit Function
        Else
            s_Name_Reg = a_Reg(i_Reg)(1)

            If File.Exists(s_File_XLS) Then
                Write_Html2 = Write2_To_XLS(b_LINK_Xls, s_File_XLS, a_DD, s_Name_Reg, b_Paket, o_Book)
            ElseIf File.Exists(s_File_DOC) Then
                Write_Html2 = Write2_To_DOC(s_File_DOC, a_DD, s_Name_Reg)
            Else
                Dim s_Cod_Group As String
                s_File_Exp = s_File.Substring(0, s_File.Length - 4) & ".HTM"
                If File.Exists(s_File_Exp) Then
                    ' The group code comes from the summary table STAT.g_a_Summ; if it is not in
                    ' a_Reg, the group placeholder is replaced with an empty string.
                    s_Cod_Group = F_Cod_Group(STAT.g_a_Summ, s_Cod)
                    i_Reg = A_Scan(a_Reg, s_Cod_Group)
                    If i_Reg >= 0 Then
                        s_Name_OKATO = a_Reg(i_Reg)(1)
                    End If
                    Write_Html2 = Write_Html2__(s_File_Exp, a_DD, s_Name_Reg, s_Name_OKATO)
                Else
                    ' This branch runs when no HTM template exists, and it passes that missing
                    ' template path on.
                    Write_Html2 = Write_Html2_(s_File_Exp, a_DD, s_Name_Reg)
                End If
            End If
        End If
    End Function
    'Открыть рабочую книгу EXCEL
    Private Function Open_Shif(ByVal s_File As String, ByRef o_Excel As Object, ByRef o_Book As Object, ByRef o_Sheet As Object) As Boolean
        ' If there is no XLS file, the function returns False and leaves o_Book and o_Sheet
        ' unchanged.
        Dim s_File_XLS As String = s_File.Substring(0, s_File.Length - 4) & ".XLS"
        If File.Exists(s_File_XLS) Then
            Try
                o_Book = o_Excel.Workbooks.Open(s_File_XLS)
            Catch ex As Exception
                MsgBox(s_File_XLS, MsgBoxStyle.Critical, "Ошибка при открытии рабочей книги MS EXCEL !!!")
                Open_Shif = True
            End Try
            If Not Open_Shif Then
                ' The sheet is taken only when the open succeeded; Excel collections are 1-based,
                ' so Item(1) is the first worksheet.
                o_Sheet = o_Book.Worksheets.Item(1)
            End If
        End If
    End Function
    'ЗАМЕНИТЬ 'COD_S' НА ФАКТИЧЕКСИЙ КОД группы
    Private Function F_Cod_S(ByVal a_Summ As Object(), ByRef a_Str As Object(), ByVal i_Cod As Integer) As Boolean
        Dim aa As String()
        Dim i_D, i_S As Integer
        Dim s_Txt As String
        ' The group code is looked up once and used for every string in a_Str.
        Dim s_Cod_Gr As String = F_Cod_Group(a_Summ, i_Cod)
        For i_D = 0 To a_Str.GetUpperBound(0)
            aa = a_Str(i_D)
            ' Every string of each row is searched, and every "COD_S" in it is replaced, not only
            ' the first one. The function itself always returns False.
            For i_S = 0 To aa.GetUpperBound(0)
                s_Txt = aa(i_S)
                s_Txt = s_Txt.Replace("COD_S", s_Cod_Gr)
                aa(i_S) = s_Txt
            Next
            a_Str(i_D) = aa
        Next
    End Function
    Function XLS_Replace(ByRef o_Range As Object, ByVal s1 As String, ByVal s2 As String) As Boolean

        XLS_Replace = False
        Dim o_RES As Object = Nothing
        ' Excel's Range.Find returns Nothing when there is no match, so Replace runs only if the
        ' text is present; the result is always False.
        o_RES = o_Range.find(s1)
        If Not IsNothing(o_RES) Then
            o_Range.Replace(s1, s2)
        End If
    End Function

End Module
