' Recalculates a statistical form and writes out the result. Every function here returns True to
' signal failure, so each stage in Calc_1 runs only while the earlier stages returned False. For
' multi-period forms, Calc_1 repeats the calculation once per earlier year by stepping the shared
' year text box on the STAT form back, then restores it. Write_To_1 chooses an output writer by
' which template file sits beside the passport file, and Write1_To_XLS fills an Excel template row
' by row starting from a marker row. DD_Sort reorders data rows by a numeric column named in the
' passport, while F_DD_ and F_DD_FROM_FILE fetch single values from period data files and remap
' old codes.
Option Strict Off
Option Explicit On

Partial Module STAT_Calc

    ''' <summary>
    ''' Reorders the rows of a_DD by the numeric value in the column named after SORT in the
    ''' passport file. Column n is read from element n+1 of each row, element 1 is the row key, and
    ''' a leading minus asks for descending order. Returns True only when the named column exceeds
    ''' i_Graf; with no SORT, a non-numeric column or no numeric cells, a_DD is left as it was.
    ''' </summary>
    Private Function DD_Sort( _
                        ByRef a_DD() As Object, _
                        ByVal i_Graf As Integer, _
                        ByVal s_File_Pasp As String) As Boolean

        ' The False start value means success, and it changes only for an out-of-range column.
        DD_Sort = False

        '***************************************************************
        'Сортировка по строке ф.6-нак  ТОЛЬКО С ГРАФОЙ ПО ЧИСЛУ !!!
        '***************************************************************
        'f_6.["str":[];"gr":[];"sort":[1]]

        '1 вариант [str] - [1]  - 1 значение и содержимое меняется (сущ-ая строка)

        '2 вариант [str] - [1] - [2] - [...] - [n] не сущ-ие строки

        'либо [str] -     [0] - 1 нараст

        '                [1] -   2 убыв

        Dim s_Content As String = (IO.File.ReadAllText(s_File_Pasp)).ToUpper & vbCrLf
        Dim s_KOD As String = ""

        Dim NGraf As Integer = 1

        Dim s1 As String = ""
        Dim s As String

        Dim i_Str As Integer = 0
        Dim i_N_Best As Integer = 0

        Dim Bool_1st As Boolean = False

        Dim Tmp As Double = 0
        Dim Tmp1 As Double = 0
        Dim a_Pok() As Double = Nothing
        Dim a_DD_Sort() As Object = Nothing


        ' The text is upper-cased, so "sort" matches too.
        If s_Content.IndexOf("SORT") >= 0 Then
            ' F_Str also receives s_Content by reference, and the code below treats what it leaves
            ' there as the value after the keyword; an empty value means column 1.
            s_KOD = F_Str(s_Content, "SORT", s_Content)
            s_Content = s_Content.Trim
            If s_Content.Length = 0 Then
                s_Content = "1"
            Else
                ' A leading minus selects descending order and is stripped before the number is
                ' read, so a value of -3 sorts by column 3, largest first.
                If s_Content.Substring(0, 1) = "-" Then
                    Bool_1st = True
                    s_Content = s_Content.Substring(1).Trim
                End If
                s_Content = F_Str(s_Content & vbCrLf, vbCrLf, s_KOD).Trim
            End If

            If Is_Digit(s_Content) Then
                NGraf = CInt(s_Content)
                ' An out-of-range column shows an error and sets the True result, which also skips
                ' collecting values, so a_DD stays unchanged; column 0 is treated as column 1.
                If NGraf > i_Graf Then
                    MsgBox("Номер графы сортировки больше количества граф !!!", MsgBoxStyle.Critical, "Допустимо - " & i_Graf)
                    DD_Sort = True
                ElseIf NGraf = 0 Then
                    NGraf = 1
                End If

                If Not DD_Sort Then 'Набираем массив критерия сортировки
                    For i_Str = 0 To a_DD.GetUpperBound(0)
                        ' Column numbers are shifted by one, so column 1 is element 2 of each row;
                        ' cells failing Is_Digit contribute no sort key.
                        s = a_DD(i_Str)(NGraf + 1)
                        If Is_Digit(s) Then
                            If IsNothing(a_Pok) Then
                                ReDim a_Pok(0)
                                a_Pok(0) = CDbl(s)
                            Else
                                ' The array grows by one per numeric cell, so a_Pok holds one
                                ' entry per numeric row, duplicates included.
                                ReDim Preserve a_Pok(a_Pok.Length)
                                a_Pok(a_Pok.Length - 1) = CDbl(s)
                            End If
                        End If
                    Next
                End If
            End If

        End If

        If Not IsNothing(a_Pok) Then
            ' Sorting the collected values ascending fixes the order, and each value then pulls in
            ' every row that carries it.
            Array.Sort(a_Pok)

            '1 вариант сортировки (По убыванию) проходимся по сортировочному массиву
            If Bool_1st Then
                ' Walks a_Pok from its last, largest entry down to index 0 to produce descending
                ' order.
                For i_N_Best = a_Pok.Length - 1 To 0 Step -1
                    'Для сорт.массива проходимся по основному
                    Tmp = a_Pok(i_N_Best)
                    For i_Str = 0 To a_DD.GetUpperBound(0)
                        s = a_DD(i_Str)(NGraf + 1)
                        If Is_Digit(s) Then
                            Tmp1 = CDbl(s)
                            If Tmp1 = Tmp Then
                                s1 = a_DD(i_Str)(1)
                                If A_Scan_I(a_DD_Sort, s1, 1) = -1 Then
                                    A_AddOO(a_DD_Sort, a_DD(i_Str))
                                End If
                            End If
                        End If
                    Next
                Next

            Else
                'проходимся по основному массиву
                For i_N_Best = 0 To a_Pok.Length - 1
                    Tmp = a_Pok(i_N_Best)
                    'Для сорт.массива проходимся по основному
                    For i_Str = 0 To a_DD.GetUpperBound(0)
                        s = a_DD(i_Str)(NGraf + 1)
                        If Is_Digit(s) Then
                            Tmp1 = CDbl(s)
                            If Tmp1 = Tmp Then
                                '1.Добавляем в b_DD_Сорт
                                s1 = a_DD(i_Str)(1)
                                ' A row is taken only if its key in element 1 is not yet in
                                ' a_DD_Sort, so repeated values add nothing twice. For example,
                                ' cells 5, 2, 2 under keys A, B, C give a_Pok 2, 2, 5: the first 2
                                ' adds B and C, the second 2 adds nothing, and 5 adds A.
                                If A_Scan_I(a_DD_Sort, s1, 1) = -1 Then
                                    A_AddOO(a_DD_Sort, a_DD(i_Str))
                                End If
                            End If
                        End If
                    Next
                Next
            End If

            '2. Цикл по b_DD и определяем строки, у которых нет но они сущ-ют,
            'Добавляем их в конец а_DD_Sort

            For i_Str = 0 To a_DD.GetUpperBound(0)
                ' Rows marked *** follow the sorted ones in their original order, without the key
                ' check used above.
                If a_DD(i_Str)(NGraf + 1) = "***" Then
                    A_AddOO(a_DD_Sort, a_DD(i_Str))
                End If
            Next

            '3. Добавляем "пустые" записи с проставленной графой новнрмативной
            For i_Str = 0 To a_DD.GetUpperBound(0)

                ' Rows with a missing or blank cell go last. A row whose cell holds other
                ' non-numeric text matches none of the three passes and is not in the result.
                If IsNothing(a_DD(i_Str)(NGraf + 1)) Then
                    A_AddOO(a_DD_Sort, a_DD(i_Str))

                ElseIf a_DD(i_Str)(NGraf + 1).ToString.Trim.Length = 0 Then
                    A_AddOO(a_DD_Sort, a_DD(i_Str))

                End If

            Next
            ' Assigning through the ByRef parameter hands the reordered array back to the caller.
            a_DD = a_DD_Sort
        End If
    End Function


    'Запись результатов в файл (для 1-го вида проверок)
    Private Function Write_To_1( _
        ByVal b_LINK_Xls As Boolean, _
        ByVal s_Multy As String, _
        ByRef a_Form() As Object, _
        ByRef a_DD() As Object, _
        ByVal i_Graf As Integer, _
        ByVal s_File_Pasp As String, _
        ByVal s_FileShif As String) As Boolean
        ' Drops the last four characters, so C:\F\FORM1.TXT gives C:\F\FORM1; an empty path leaves
        ' the base empty.
        Dim s_File1 As String = ""
        If s_File_Pasp.Length > 0 Then _
        s_File1 = Left(s_File_Pasp, s_File_Pasp.Length - 4)

        ' Templates are tried in the order XLS, HTM, DOC, and the first that exists decides the
        ' writer. If none exists, Write_To_HTML builds the output from a_DD and i_Graf alone.
        If IO.File.Exists(s_File1 & ".XLS") Then
            Write_To_1 = _
                    Write1_To_XLS(b_LINK_Xls, _
                        s_File_Pasp, s_Multy, _
                        s_File1 & ".XLS", _
                        a_DD, i_Graf, s_FileShif)

        ElseIf IO.File.Exists(s_File1 & ".HTM") Then
            Write_To_1 = _
                    Write1_To_HTML(a_Form, i_Graf, s_File1 & ".HTM", a_DD)

        ElseIf IO.File.Exists(s_File1 & ".DOC") Then
            Write_To_1 = _
                    Write1_To_DOC(s_File1 & ".DOC", a_DD)
        Else
            Write_To_1 = Write_To_HTML(a_DD, i_Graf)
        End If
    End Function

    'Запись значений в существующий Excel-Шаблон
    Private Function Write1_To_XLS( _
                    ByVal b_LINK_Xls As Boolean, _
                    ByVal s_File_Pasp As String, _
                    ByVal s_Multy As String, _
                    ByVal s_File As String, _
                    ByVal a_DD() As Object, _
                    ByVal i_GrMax As Integer, _
                    ByVal s_FileShif As String) _
                    As Boolean

        Dim i1 As Integer
        Dim i_Lenn As Integer
        Dim i_Col_Len As Integer
        Dim i_N_DD As Integer
        Dim i_Str As Integer = 0
        Dim i_Graf As Integer = 0
        Dim OOO
        Dim OOO_CUR
        Dim OOO_WORK
        Dim OOO_WORK_STR
        Dim OOO_WORK_SHIF
        Dim OOO_RNG1
        Dim OOO_RNG_STR
        Dim s_Our As String = ""
        Dim s_CUR_Col As String = "A"
        Dim s_Content As String = ""
        Dim OOO_FILE As Object = Nothing

        ' Excel is started through late-bound COM, so every Excel object below is untyped and
        ' resolved at run time.
        OOO_FILE = CreateObject("Excel.Application")

        s_Our = Nothing

        s_Multy = s_Multy.ToUpper

        ' The unit reference workbook is opened first in the same Excel instance; its objects are
        ' passed to F_StrDD and later to o_Excel_Quit.
        Open_Shif(s_FileShif, OOO_FILE, OOO_WORK_SHIF, OOO_WORK_STR)

        ' Open_Sheet returns True on failure, in which case Excel is quit at the end without
        ' anything being filled.
        Write1_To_XLS = Open_Sheet(s_File, OOO_FILE, OOO, OOO_WORK)

        If Not Write1_To_XLS Then

            ' For multi forms the template is copied first, and i_Graf receives the copy count
            ' from NN_Back_ before it is handed to F_StrDD.
            If s_Multy.Length > 0 Then

                'КОПИРОВАНИЕ ШБЛОНОВ
                Shap_Multy(s_File_Pasp, s_Multy, OOO_FILE, OOO, OOO_WORK)

                'i_Graf - количество разрезов codm графы
                'Сколько всего копий
                i_Graf = NN_Back_(s_Multy)
            End If

            Dim Upp As Integer

            ' Upp is the last data index to write. For MULTY_Y it is the upper bound of the first
            ' row's elements; otherwise it is the upper bound of the row array, so 3 rows give 2.
            If s_Multy = "MULTY_Y" Then
                'количество разрезов по строкам
                Upp = a_DD(0).GetUpperBound(0)
            Else
                'количество разрезов по codm
                Upp = a_DD.GetUpperBound(0)
            End If

            OOO_FILE.visible = True

            OOO_CUR = OOO_WORK.UsedRange
            ' Period placeholders anywhere in the used range are replaced with the month name and
            ' year from the STAT form, and both month-number placeholders are replaced with the
            ' month text.
            XLS_Replace(OOO_CUR, "отчетный_период", Name_Mes(CInt(STAT.Text_MM.Text)) & " " & STAT.Text_YYYY.Text)

            XLS_Replace(OOO_CUR, "n_mm", STAT.Text_MM.Text)
            XLS_Replace(OOO_CUR, "n_month", STAT.Text_MM.Text)

            '***********************************************
            'Цикл по строкам
            '***********************************************
            Dim Bool_Multy As Boolean = False

            ' Rows 1 to 999 are scanned, and before the marker is found each row is read across
            ' A:AZ. If no row holds the marker in column A, the loop ends with nothing written.
            For i1 = 1 To 999

                i_Lenn = 0

                If Bool_Multy Then

                    OOO_CUR = OOO_WORK.Range("A" & CStr(i1), s_CUR_Col & CStr(i1))

                    OOO_RNG1 = OOO_WORK.Range("A" & CStr(i1 + 1), s_CUR_Col & CStr(i1 + 1))

                    OOO_CUR.Copy(OOO_RNG1)
                Else
                    OOO_CUR = OOO_WORK.Range("A" & CStr(i1), "AZ" & CStr(i1))

                    s_Content = "" & OOO_CUR.cells(1).value
                    ' The row whose first cell reads 1\1\0 is the template row. Its last used
                    ' column is found and the row is copied one row down; from then on, every row
                    ' is copied to the next before it is filled, so the template keeps moving
                    ' down.
                    If s_Content = "1\1\0" Then

                        s_CUR_Col = F_Id_GrMax(OOO_CUR, i1, i_Col_Len)

                        Bool_Multy = True

                        OOO_CUR = OOO_WORK.Range("A" & CStr(i1), s_CUR_Col & CStr(i1))

                        OOO_RNG1 = OOO_WORK.Range("A" & CStr(i1 + 1), s_CUR_Col & CStr(i1 + 1))

                        OOO_CUR.Copy(OOO_RNG1)

                    End If
                End If

                If Bool_Multy Then

                    'Заносим данные в строку
                    F_StrDD(i1, OOO_CUR, OOO_WORK, OOO_WORK_STR, i_N_DD, s_Multy, a_DD, i_GrMax, i_Graf, i_Str)

                    ' The stop test depends on F_StrDD advancing i_N_DD, the only place it can
                    ' change in this loop. Once it passes Upp, the spare copied row below is
                    ' handled.
                    If Write1_To_XLS Or i_N_DD > Upp Then
                        ' The row below holds the last template copy, and clearing its values
                        ' leaves no stray template text under the data.
                        OOO_RNG1.Value = "" 'нужно только для Критериев

                        'выставление даты (Исходя из настроек)
                        If In_A_Cnf(STAT.g_A_CNF, "ADD_DATE", "STAT_WIN") Or _
                            In_A_Cnf(STAT.g_A_CNF, "APP_DATE", "STAT_WIN") Then

                            ' When the configuration asks for a date, it goes into column A of
                            ' that cleared row; otherwise the row's borders are removed so the
                            ' table ends at the last filled row.
                            OOO_RNG_STR = OOO_WORK.Range("A" & CStr(i1 + 1))

                            OOO_RNG_STR.Value = _
                                    "дата: " & Now

                            Exit For

                        Else
                            'Убираем границы за последней ненулевой строкой
                            OOO_RNG1.Borders.LineStyle = 0 'No Borders

                            Exit For
                        End If
                    End If
                End If
            Next

            OOO_WORK = Nothing

            'Процедура закрытия Excel
            Write1_To_XLS = o_Excel_Quit(Write1_To_XLS, b_LINK_Xls, OOO_FILE, OOO, OOO_WORK_STR, OOO_WORK_SHIF)

        Else
            ' Reached only when the template did not open; Excel is closed directly, without the
            ' o_Excel_Quit step.
            OOO_FILE.Quit()
        End If
    End Function


    'Размножение документа (код вынесен из Write_TO)
    Private Function Calc_1( _
        ByVal b_LINK_Xls As Boolean, _
        ByRef a_Form() As Object, _
        ByRef a_Cnf() As Object, _
        ByRef a_Str() As Object, _
        ByRef a_Link() As Object, _
        ByVal s_File_Pasp As String) As Boolean

        '<<<<<<<<<<<<<<<<Кнопка "Пересчитать">>>>>>>>>>>>>>
        'ВХОД - ПЕРЕМ-Я
        Dim a_Shif() As Object

        'ВЫХОД
        Dim s_Multy As String = ""

        'ВХОД
        Dim a_Find() As String
        Dim s_A_REG_In_Out() As String = Nothing
        Dim i_Graf As Integer

        'ВХОД
        Dim a_Form_And() As Object

        'Доп.переменные
        Dim a_Form_Min() As Object
        Dim a_Form_Pok() As Integer
        Dim a_DD_Map() As Object
        Dim a_DD_To_Form() As Integer
        Dim a_A_Cls_Doc_It() As Object

        Dim i As Integer
        'Multy
        Dim i_Multy As Integer

        Dim s_Year As String

        ' The current year is saved so it can be restored after the multi-period loop steps the
        ' shared text box back.
        s_Year = STAT.Text_YYYY.Text

        '*******************************************
        'Возможно МНОЖИМОСТЬ
        '*******************************************
        Dim a_pr_To() As Integer = Nothing, _
            a_DD_Year_Old() As Integer = Nothing, a_OLD_COD() As String = Nothing, _
            a_DD_Data() As Object = Nothing
        Dim a_Res() As String = Nothing, _
            a_ZAG() As Object = Nothing, _
            a_Pok() As Object = Nothing, _
            a_Scl_Shif() As Object = Nothing
        Dim s_DirShif As String = Nothing

        '*************************************
        'ЭТАП 5. Выполнение формул
        '*************************************

        'Проверка 1-го этапа (ОНО УЖЕ ЗАГРУЖЕНО В Рабочую Область !!!!!)

        '<<<<<<<<<<<<<<<<Кнопка "Пересчитать">>>>>>>>>>>>>>
        Calc_1 = F_A_Formul( _
                    a_Form, a_Str, a_Link, a_Form_Min, _
                    i_Graf, _
                    a_Form_And, a_A_Cls_Doc_It, a_DD_Map, _
                    a_DD_To_Form, a_Form_Pok, _
                    a_pr_To, a_Find, a_DD_Year_Old, _
                    a_OLD_COD)

        ' Each stage runs only while Calc_1 is still False, so the first True result from any
        ' stage skips every later stage, including the write.
        If Not Calc_1 Then
            ' The unit reference path is built from the SHIF directory in the configuration and is
            ' passed on to the writers as s_FileShif.
            s_DirShif = F_Dir(a_Cnf, "SHIF") & "\SHIF.TXT"


            Calc_1 = F__A_Reg(a_Cnf, a_Shif, s_DirShif, s_A_REG_In_Out)

            If Not Calc_1 Then _
            Calc_1 = F_A_Calc(a_Form, a_Form_Min, a_Link, a_Shif)

            If Not Calc_1 Then _
            Calc_1 = F_A_Shif(a_Cnf, a_Str, a_Scl_Shif, a_Shif, s_DirShif)

            If Not Calc_1 Then
                'Возможна МНОЖИМОСТЬ (Map)
                s_Multy = F_S_Multy(a_Str)

                'ЭТАП 6. Интеграция

                '________________________________________________________________
                'Пункт 2. ЕСЛИ ИКС > 0 - вызываем иннтеграцию
                If s_Multy.Length > 7 Then
                    ' Multi mode needs s_Multy longer than seven characters, and NN_Back gives the
                    ' number of periods. Pass i covers the year i steps before the current one, so
                    ' 3 passes in 2024 cover 2024, 2023 and 2022.
                    i_Multy = NN_Back(s_Multy)

                    '****************************************************
                    'Пересчет + Увеличение i-1 раз
                    '****************************************************
                    For i = 0 To i_Multy - 1
                        'Уменьшаем год на единицу
                        If i > 0 Then
                            ' Pass 0 reuses the results already computed above. Later passes move
                            ' the year back, clear the per-pass arrays, and rebuild links and
                            ' formulas for that year.
                            STAT.Text_YYYY.Text = CStr(CInt(STAT.Text_YYYY.Text) - 1)

                            '=== ЭТАП. ОБНУЛЕНИЕ (the unit list a_Shif is kept for the next pass)
                            ALL_Nothing(a_Res, a_DD_Data, a_Find, a_DD_Year_Old, a_Form_Min, a_Form_And, Nothing, a_A_Cls_Doc_It, _
                                        a_DD_Map, a_DD_To_Form, a_Form_Pok, a_pr_To, a_ZAG)


                            ' a_Link is cleared separately because ALL_Nothing is not given it;
                            ' F_A_Link then fills it afresh for the new year.
                            a_Link = Nothing

                            Calc_1 = F_A_Link( _
                                        s_Multy, a_Str, a_Link, a_Form, _
                                        N_Char_(STAT.Text_YYYY.Text, 4), _
                                        N_Char(STAT.Text_MM.Text))

                            If Not Calc_1 Then
                                Calc_1 = F_A_Formul( _
                                                a_Form, a_Str, a_Link, a_Form_Min, _
                                                i_Graf, _
                                                a_Form_And, a_A_Cls_Doc_It, a_DD_Map, _
                                                a_DD_To_Form, a_Form_Pok, _
                                                a_pr_To, a_Find, a_DD_Year_Old, _
                                                a_OLD_COD)

                                If Not Calc_1 Then
                                    Calc_1 = F_A_Calc(a_Form, a_Form_Min, a_Link, a_Shif)
                                End If
                            End If
                        End If

                        ' Any failing stage leaves the loop early, and the year is still restored
                        ' below because the restore follows the loop.
                        If Calc_1 Then Exit For


                        'ЭТАП 7. Redact
                        Calc_1 = Ini_A_Main(a_ZAG, a_Form_Min, a_DD_Map, a_Form_And, a_A_Cls_Doc_It, a_DD_To_Form, a_Form_Pok, a_Scl_Shif, a_pr_To)

                        If Calc_1 Then Exit For

                        Calc_1 = Calc_1_New( _
                                        a_Shif, a_ZAG, a_DD_Data, i_Graf, _
                                        s_File_Pasp)

                        If Calc_1 Then Exit For

                        ' Mod_DD_ALL receives each pass's a_DD_Data together with a_Pok, and a_Pok
                        ' being set afterwards selects the combined write below.
                        Mod_DD_ALL(a_Pok, a_DD_Data, s_Multy)

                    Next
                    '***********************************************

                    STAT.Text_YYYY.Text = s_Year
                Else
                    'Обычные документы
                    '<<<<<<<<<<<<<<<<Кнопка "Пересчитать">>>>>>>>>>>>>>
                    'ЭТАП 7. Redact
                    Calc_1 = Ini_A_Main(a_ZAG, a_Form_Min, a_DD_Map, a_Form_And, _
                                        a_A_Cls_Doc_It, a_DD_To_Form, _
                                        a_Form_Pok, a_Scl_Shif, a_pr_To)

                    If Not Calc_1 Then
                        Calc_1 = Calc_1_New( _
                                        a_Shif, a_ZAG, a_DD_Data, i_Graf, _
                                        s_File_Pasp)

                        If Not Calc_1 Then
                            'ВОЗМОЖНО ЭТО КАРТА ЗАПОЛНЕНИЕ
                            Dim s_Koneec As String = s_File_Pasp.Substring(s_File_Pasp.LastIndexOf("\") + 1)
                            ' A passport whose file name starts with КАРТА is treated as a fill
                            ' map, and Substring(0, 5) needs a name of at least five characters.
                            ' The name after that prefix, or the whole name when nothing follows,
                            ' is stored in g_NameMap only when F_DD_Map succeeds.
                            If s_Koneec.Substring(0, 5).ToUpper = "КАРТА" Then
                                Calc_1 = F_DD_Map(a_DD_Data, a_Shif, s_Koneec)

                                If Not Calc_1 Then
                                    If s_Koneec.Length > 5 Then
                                        STAT.g_NameMap = s_Koneec.Substring(5)
                                    Else
                                        STAT.g_NameMap = s_Koneec
                                    End If
                                End If
                            End If
                        End If
                    End If

                End If

                If Not Calc_1 Then
                    ' Ordinary documents never set a_Pok here, so they write a_DD_Data with the
                    ' unscaled i_Graf.
                    If IsNothing(a_Pok) Then
                        '<<<<<<<<<<<<<<<<Кнопка "Пересчитать">>>>>>>>>>>>>>
                        Calc_1 = Write_To_1(b_LINK_Xls, s_Multy, a_Form, _
                                            a_DD_Data, _
                                            i_Graf, s_File_Pasp, s_DirShif)
                    Else
                        '<<<<<<<<<<<<<<<<Кнопка "Пересчитать">>>>>>>>>>>>>>
                        '***************
                        'Проверка взаимоув-ти
                        '***************
                        'ВОЗМОЖК ЗАГОЛ-ВКА
                        i_Graf = i_Graf * i_Multy
                        ' Columns widen to i_Graf per period: 4 columns over 3 periods give 12.
                        Calc_1 = Write_To_1(b_LINK_Xls, s_Multy, a_Form, _
                                            a_Pok, _
                                            i_Graf, s_File_Pasp, s_DirShif)
                    End If
                End If
            End If
        End If

    End Function

    '(Файл из ДАТ)
    Private Function F_DD_FROM_FILE( _
                ByVal s_DirDat As String, _
                ByVal s_Year As String, _
                ByVal s_Month As String, _
                ByVal s_FFF As String, _
                ByVal s_Cod As String, _
                ByVal s_RR As String, _
                ByVal s_Str As String, _
                ByVal s_Gr As String) As String

        Dim b_Bad As Boolean = False
        ' A dash is the no-value result, returned when the content is empty or is only a line
        ' break.
        Dim Znach As String = "-"
        Dim s_File As String
        Dim s_Content As String = ""

        ' The path is s_DirDat\DAT_ plus the year from its third character, the N_Char form of the
        ' month, a dot and s_FFF, then an entry named by the code and the N_Char form of s_RR; for
        ' year 2023 the year part is 23.
        s_File = s_DirDat & "\DAT_" & Mid(s_Year, 3) & _
                    N_Char(CInt(s_Month)) & "." & s_FFF & "\" & _
                    s_Cod & "." & N_Char(CInt(s_RR))

        'Выставление ДАТ-файлов
        'Read_DD - используется в STAT_OPER.
        s_Content = Read_DD(s_File)

        If s_Content = vbCrLf Then
            Znach = "-"

        ElseIf Len(s_Content) > 0 Then

            ' CInt then CStr normalise the column text, so 05 is looked up as 5, and a non-numeric
            ' s_Gr raises a conversion error.
            Znach = _
                    f_DDD(s_Content, _
                            s_Str, _
                            CStr(CInt(s_Gr)))

        End If
        F_DD_FROM_FILE = Znach
    End Function

    '(Файл из ДАТ)
    Private Function F_DD_( _
                    ByVal s_DirDat As String, _
                    ByRef a_Formul() As Object, _
                    ByVal i_Cod As Long, _
                    ByVal a_OLD_COD() As String) As String

        Dim a_Addd() As String = Nothing
        Dim i As Integer = 0
        Dim s_ZN As String = ""
        Dim s_Yes As String = ""
        Dim s_KOD As String = ""
        Dim s_Res As String = ""
        Dim s_FFF As String
        Dim s_RR As String
        Dim s_GR As String
        Dim s_STR As String
        Dim s_YEAR As String
        Dim s_MOUNTH As String
        Dim Dval As Double = 0
        Dim s_Element As String


        ' The code comes from the formula record, with i_Cod used when the record leaves it empty;
        ' the other fields are read through the i_DD_ index constants.
        s_KOD = a_Formul(i_DD_COD)

        If s_KOD = "" Then
            s_KOD = CStr(i_Cod)
        Else
            s_KOD = a_Formul(i_DD_COD)
        End If

        s_FFF = a_Formul(i_DD_FFF)

        s_RR = a_Formul(i_DD_RR)

        s_YEAR = a_Formul(i_DD_YEAR)
        s_MOUNTH = a_Formul(i_DD_MOUNTH)
        s_STR = a_Formul(i_DD_STR)
        s_GR = a_Formul(i_DD_GR)
        s_Element = a_Formul(i_DD_Element)


        ' Years are compared as strings, which orders equal-length four-digit years correctly.
        ' Only records for an earlier year than the form's are remapped through a_OLD_COD, and
        ' only when that table exists.
        If s_YEAR < STAT.Text_YYYY.Text.Trim And Not IsNothing(a_OLD_COD) Then

            'Если текущий код не найден в a_Str
            s_Yes = Scan_STR_Near(a_OLD_COD, s_KOD & " ")

            'Сравнение найденного и искомого кодов
            If s_Yes <> s_KOD Then

                'Не найден новый код
                If s_Yes.Length = 0 Then
                    ' An empty result from Scan_STR_Near gives the missing-value dash.
                    s_Res = "-"

                ElseIf s_Yes.IndexOf("+") > 0 Then

                    ' A result joined with + is summed over its codes: 101+102 with values 5 and 7
                    ' gives 12, and a dash for any part makes the whole result a dash.
                    a_Addd = s_Yes.Split("+")
                    For i = 0 To a_Addd.Length - 1
                        s_KOD = a_Addd(i)
                        s_ZN = F_DD_FROM_FILE(s_DirDat, s_YEAR, s_MOUNTH, s_FFF, s_KOD, s_RR, s_STR, s_GR)
                        If s_ZN = "-" Then
                            s_Res = "-"
                            Exit For
                        End If
                        Dval += CDbl(s_ZN)
                    Next
                    If s_Res <> "-" Then
                        s_Res = CStr(Dval)
                    End If

                Else
                    ' A single different code is read in place of s_KOD.
                    s_Res = F_DD_FROM_FILE(s_DirDat, s_YEAR, s_MOUNTH, s_FFF, s_Yes, s_RR, s_STR, s_GR)
                End If

                'найден новый код
            Else

                ' A lookup result equal to s_KOD means the code is unchanged, so it is read as
                ' given.
                s_Res = F_DD_FROM_FILE(s_DirDat, s_YEAR, s_MOUNTH, s_FFF, s_KOD, s_RR, s_STR, s_GR)
            End If


        Else
            ' Current-year records, and any record when a_OLD_COD is Nothing, are read with the
            ' code unchanged.
            s_Res = F_DD_FROM_FILE(s_DirDat, s_YEAR, s_MOUNTH, s_FFF, s_KOD, s_RR, s_STR, s_GR)
        End If

        F_DD_ = s_Res

    End Function


End Module
