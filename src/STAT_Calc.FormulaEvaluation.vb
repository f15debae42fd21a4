' Fills a jagged data array with values computed from breakdown formulas, then copies those values
' into Excel worksheet rows. F_DD walks the breakdowns for one row and builds a formula string
' from parts via F_DD_ and F_DD_SnGn. DD_Formul then writes a plain number directly, or sends a
' text formula to Script_Control_Eval. Script_Control_Eval substitutes values (Podst_G, Podst_S),
' resolves IF branches through V_IF, evaluates the result with STAT.g_Excel.Evaluate and stores it
' rounded. In the shared array a_DD, element 0 of each row holds the row code and column k is kept
' at index k+1; F_StrDD reads that layout back into template cells, and Wright_Rest fills the
' period and region placeholders on a sheet.
Partial Module STAT_Calc

    ''' <summary>
    ''' Заменяем слово "отчетный_период" && "наименование_региона"
    ''' </summary>
    ''' <param name="o_Sheet"></param>
    ''' <param name="s_Reg"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Wright_Rest(ByRef o_Sheet As Object, s_Reg As String) As Boolean
        Wright_Rest = False
        Dim ii, jj As Integer
        Dim o_Range As Object = Nothing
        Dim s_text As String

        Dim o_Rows As Object
        o_Rows = o_Sheet.usedrange

        ' UsedRange rows are addressed 1-based, hence ii + 1, and every cell of each row is
        ' visited.
        For ii = 0 To o_Rows.rows.count - 1
            o_Range = o_Rows.rows(ii + 1)
            For jj = 1 To o_Range.cells.count
                ' Prefixing "" makes an empty cell give an empty string instead of Nothing, so
                ' IndexOf can run on every cell.
                s_text = "" & o_Range.cells(jj).value
                ' A cell holding both placeholders gets both of them replaced.
                If s_text.IndexOf("отчетный_период") >= 0 Then
                    s_text = Replace(s_text, "отчетный_период", Name_Mes(STAT.Text_MM.Text) + " " + STAT.Text_YYYY.Text)
                    o_Range.cells(jj).value = s_text
                End If
                ' This test runs on the already replaced text, so a cell holding both placeholders
                ' is written twice and ends with both substituted.
                If s_text.IndexOf("наименование_региона") >= 0 Then
                    s_text = Replace(s_text, "наименование_региона", s_Reg)
                    o_Range.cells(jj).value = s_text
                End If
            Next
        Next

        o_Rows = Nothing

    End Function

    ''' <summary>
    ''' ввод значений из базы для Бух_данных 
    ''' </summary>
    ''' <param name="s_DirDat"></param>
    ''' <param name="a_DD"></param>
    ''' <param name="a_Calc"></param>
    ''' <param name="i_cod"></param>
    ''' <param name="iii"></param>
    ''' <param name="a_Dec"></param>
    ''' <param name="s_Perep"></param>
    ''' <param name="a_OLD_COD"></param> 
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function F_DD(ByVal s_DirDat As String, ByRef a_Calc() As Object, ByRef a_DD() As Object, _
                          ByVal iii As Integer, i_Cod As Integer, ByRef a_Dec() As Object, _
                          s_Perep As String, ByVal a_OLD_COD() As String) As Boolean
        Dim a_Clc() As Object
        Dim a_scan() As String
        Dim zero_right As Boolean
        ' True tells the caller to stop. It is set when F_DD_ returns an empty string or when
        ' DD_Formul reports a failure; otherwise it stays False.
        F_DD = False
        Dim i_Scan As Integer = 0
        Dim ii, jj As Integer ' "счетчики"
        a_scan = Nothing : a_Clc = Nothing
        Dim err_st As Boolean ' было деление на ноль
        Dim cod_pok As Integer ' код разбивки
        Dim s_DD As String = ""
        Dim s_Formul_left As String = ""
        Dim dD As Double = 0
        Dim i_dec_dd As Integer

        'цикл по разбивкам
        If IsNothing(a_Calc) Then Exit Function
        For jj = 0 To a_Calc.GetUpperBound(0)

            ' These flags are reset for every breakdown, so one column's error or blanking never
            ' carries into the next.
            i_Scan = -1 : err_st = False : zero_right = False
            ' Each a_Calc entry holds the column code at (0) and the formula parts at (1). At (2)
            ' it may hold an array of row codes; if i_Cod is found there, the row is not
            ' calculated and its existing a_DD value is kept.
            cod_pok = a_Calc(jj)(0)
            a_Clc = a_Calc(jj)(1)
            If IsArray(a_Calc(jj)(2)) Then
                a_scan = a_Calc(jj)(2)
                i_Scan = A_Scan_not_calc(a_scan, i_Cod.ToString) 'есть строка? (= -1 нет строки)
            End If

            If i_Scan = -1 Then ' расчет
                ' A first part equal to "0" marks the column as blank for this row, and no formula
                ' is built.
                If a_Clc(0)(0) = "0" Then
                    zero_right = True
                Else
                    zero_right = False
                    s_Formul_left = ""

                    'цикл фомулы левого _столбца
                    For ii = 0 To a_Clc.GetUpperBound(0) 'последний столбец

                        ' Parts are appended in order, each contributing its i_DD_LEFT text before
                        ' any value fetched for it.
                        s_Formul_left = s_Formul_left & a_Clc(ii)(i_DD_LEFT)

                        ' Once the accumulated text contains "S", every later part is routed to
                        ' F_DD_SnGn with the whole text. Its result replaces s_DD rather than
                        ' being appended.
                        If s_Formul_left.IndexOf("S") >= 0 Then
                            s_DD = F_DD_SnGn(a_DD, s_Formul_left, cod_pok)
                        Else
                            ' A part whose element 1 is empty adds only its left text and fetches
                            ' no value.
                            If Len(a_Clc(ii)(1)) = 0 Then
                                s_Formul_left = s_Formul_left
                            Else
                                s_DD = F_DD_(s_DirDat, a_Clc(ii), i_Cod, a_OLD_COD)

                                ' A "-" from F_DD_ abandons this breakdown without writing to
                                ' a_DD. An empty string aborts all of F_DD with True.
                                If s_DD = "-" Then
                                    err_st = True
                                    Exit For 'в разбивке ошибка деления
                                ElseIf s_DD = "" Then
                                    F_DD = True
                                    Exit For
                                Else
                                    s_Formul_left = s_Formul_left & s_DD
                                End If
                            End If
                        End If

                    Next
                End If
            Else
                err_st = True 'Берем строку

            End If

            If F_DD Then Exit For

            If zero_right Then 'дальше не идем

                ' Blanking writes an empty string at cod_pok + 1, the slot of column cod_pok.
                a_DD(iii)(cod_pok + 1) = ""

            ElseIf err_st Then 'деление на ноль? 

            Else 'расчёт и вставка в Ячейку

                i_dec_dd = F_I_Dec(a_Dec, cod_pok)


                If Is_Digit(s_Formul_left) Then
                    s_DD = s_Formul_left
                    F_DD = DD_Formul(s_Formul_left, s_DD, i_dec_dd, a_DD, iii, cod_pok, s_Perep, i_Cod)
                Else
                    ' With both S and G present, the value computed by F_DD_SnGn is passed on as
                    ' the formula. Otherwise the built text serves as both formula and value, and
                    ' DD_Formul decides by IsNumeric which path to take.
                    If s_Formul_left.IndexOf("S") >= 0 And s_Formul_left.IndexOf("G") >= 0 Then
                        s_Formul_left = s_DD
                    Else
                        s_DD = s_Formul_left
                    End If
                    F_DD = DD_Formul(s_Formul_left, s_DD, i_dec_dd, a_DD, iii, cod_pok, s_Perep, i_Cod)

                End If

                If F_DD Then Exit For
            End If

        Next

    End Function
 
    ''' <summary>
    ''' Rewrites s_Formul in place and uppercases it even when it holds no IF(. It returns True only
    ''' when Excel throws while evaluating a condition.
    ''' </summary>
    Public Function V_IF(ByRef s_Formul As String) As Boolean
        Dim a_FP() As String
        Dim S_F As String
        Dim ii, jj As Integer
        Dim ss As String
        Dim re_f As Boolean
        Dim ss_right As String
        Dim ss_left As String

        s_Formul = UCase(s_Formul)

        If InStr(s_Formul, "IF(") > 0 Then

            ' Every occurrence of the letters AND and OR is padded with spaces before conditions
            ' are evaluated.
            s_Formul = Replace(s_Formul, "AND", " AND ")
            s_Formul = Replace(s_Formul, "OR", " OR ")

            ' Example: "A+IF(1>0:5)*2" splits into "A+" and "1>0:5)*2". The last ")" leaves "*2"
            ' on the right and "1>0:5" on the left, and "1>0" evaluates true, giving "A+5*2". A
            ' false condition would give "A+0*2".
            a_FP = Split(s_Formul, "IF(")
            S_F = ""

            For ii = 0 To a_FP.GetUpperBound(0)

                ss = Trim(a_FP(ii))
                If Len(ss) > 0 Then
                    jj = InStrRev(ss, ")")
                    ' The first piece is the text before the first IF( and is kept unchanged, as
                    ' is any piece without a ")".
                    If jj = 0 Or ii = 0 Then 'в строке нет ")", тогда просто добавляем строку и идем далее
                        S_F = S_F & ss
                    Else
                        ss_right = Mid(ss, jj + 1) 'правая часть

                        ss = Left(ss, jj - 1) 'левая часть

                        If jj > 0 Then 'Если нет "у пользователя"-> деление на ноль.
                            ' The last ":" separates the condition from the value. A piece that
                            ' has a ")" but no ":" is dropped from the result entirely.
                            jj = InStrRev(ss, ":")
                            If jj > 0 Then ' Есть "У"?
                                ss_left = Left(ss, jj - 1)
                                Try
                                    re_f = STAT.g_Excel.Evaluate(ss_left)
                                Catch ex As Exception
                                    MsgBox(s_Formul, MsgBoxStyle.Critical, "Ошибка при вычислении формулы !!!")
                                    V_IF = True
                                End Try
                                If V_IF Then Exit For
                                If re_f Then 'Провер. за-й "IF"
                                    ss = Mid(ss, jj + 1) & ss_right '  - пропускает ИСТИНА
                                Else
                                    ss = "0" & ss_right '  - пропускает ЛОЖЬ, блокируем расчет
                                End If
                                S_F = S_F & ss
                            End If
                        End If
                    End If
                End If
            Next

            s_Formul = S_F

        End If

    End Function
    
    ''' <summary>
    ''' ВЫЧИСЛЕНИЕ ФОРМУЛЫ
    ''' </summary>
    ''' <param name="s_Formul">формула левого столбца</param>
    ''' <param name="s_DD">число | левая_сторона(формулы левого столбца)</param>
    ''' <param name="i_Dec"></param>
    ''' <param name="a_DD"></param> Массив БД  ([iii][i_cod, "значение"]) 
    ''' <param name="ii">номер строки по названию ()</param>
    ''' <param name="i_gr">номер строки ((a_Calc(j)(0) + 1)</param>
    ''' <param name="s_Perep">= "-</param>
    ''' <returns>Правдивость</returns>
    ''' <remarks></remarks>
    Private Function DD_Formul(ByVal s_Formul As String,
                               ByVal s_DD As String,
                               ByVal i_Dec As Integer,
                               ByVal a_DD() As Object,
                               ByVal iii As Integer,
                               ByVal i_Gr As Integer,
                               s_Perep As String,
                               ByVal s_COD As String) As Boolean

        DD_Formul = False

        ' A numeric s_DD is stored directly. With i_Dec above zero it is rounded through Round_
        ' and its decimal point turned into a comma; with i_Dec of zero the text is stored
        ' unchanged.
        If IsNumeric(s_DD) Then
            If i_Dec > 0 Then
                Dim d_dd As Double
                d_dd = s_DD
                s_DD = Round_(d_dd, i_Dec)
                s_DD = s_DD.Replace(".", ",")
            End If
            ' a_DD is passed ByVal, but the inner arrays are shared references, so this write is
            ' visible to the caller.
            a_DD(iii)(i_Gr + 1) = s_DD
            Exit Function
        End If

        '=====================================================
        ' обрабатываем полученную строку
        '
        DD_Formul = Script_Control_Eval(s_Formul, i_Dec, a_DD, iii, i_Gr, s_Perep, s_COD)

    End Function

    ''' <summary>
    ''' Обработка скрипта
    ''' </summary>
    ''' <param name="s_Formul"></param>
    ''' <param name="i_Dec"></param>
    ''' <param name="ii"></param>
    ''' <param name="a_DD"></param>
    ''' <param name="s_Perep"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Script_Control_Eval(s_Formul As String, ByVal i_Dec As Integer,
                                        ByRef a_DD() As Object, ByVal ii As Integer, ByVal i_Gr As Integer,
                                        ByVal s_Perep As String, ByVal s_COD As String) As Boolean
        Dim b_Err As Boolean
        Dim i_ As Integer
        Dim s_2 As String
        Dim val_ As Object = Nothing
        s_2 = s_Formul

        '---------------------------------- - подстановка значений их бух данных ----------------------
        b_Err = Podst_G(a_DD, ii, i_Gr, s_Formul) 'результат подстановки ()
        s_Formul = s_Formul.Replace(".", ",")
        ' The token COD in the formula becomes the row code s_COD.
        s_Formul = s_Formul.Replace("COD", s_COD)

        If b_Err Then Return b_Err

        '---------------------------------- - подстановка из строк(ы) ----------------------
        b_Err = Podst_S(a_DD, s_Formul, i_Gr) 'подстановка из строк(ы)
        ' A Podst_S failure jumps to 777, which returns False, so the caller continues and this
        ' column's a_DD slot is not written.
        If b_Err Then GoTo 777

        '---------------------------------- - обрабатываем формулу ----------------------
        b_Err = V_IF(s_Formul)
        If b_Err Then Return b_Err
        '----------------------------------- Расчет, проверка ---------------------------

        If Is_Del_Null(s_Formul) Then ' - есть "///" (деление на ноль)?
            'записываем в БД "-"
            a_DD(ii)(i_Gr + 1) = s_Perep

        ElseIf s_Formul.Length > 0 Then ' "Скрипт"
            '----------------------------------- Скрипт расчета ------------------------------------------------
            s_Formul = s_Formul.Replace(",", ".")
            s_Formul = s_Formul.Replace(" ", "")
            If Not s_Formul.IndexOf("***") >= 0 Then 'в формуле нет ***

                '----- Вычисление результата формулы-------------------------------------------------
                val_ = STAT.g_Excel.Evaluate(s_Formul)

                ' Of the three result codes checked here, the first stores "***". The other two
                ' show a message, store "???" and make the method return True.
                If val_ = "-2146826281" Or val_ = "-2146826273" Or val_ = "-2146826265" Then
                    If val_ = "-2146826281" Then
                        val_ = "***" 'ячейка - прочерк
                    Else
                        MsgBox(s_Formul, MsgBoxStyle.Critical, "Ошибка вычисления !!!")
                        b_Err = True
                        val_ = "???" 'ячейка  = ???
                    End If
                End If

                ' Rounding is skipped whenever an error is flagged, so the raw result is written.
                If Not b_Err Then
                    ' Results starting with "*" are stored as they are, without rounding.
                    If Not Left(val_, 1) = "*" Then

                        ''----------------------- - округляем результат ---------------------------------------
                        If i_Dec > 0 Then
                            val_ = Round_(val_, i_Dec)
                            If Not IsNothing(val_) Then
                                val_ = val_.ToString.Replace(".", ",")
                            End If
                        Else
                            ' With i_Dec of zero the text is cut at the first comma, so "12,7"
                            ' becomes "12" (truncation, not rounding). The test i_ > 0 leaves a
                            ' string that begins with a comma untouched.
                            If Not IsNothing(val_) Then
                                val_ = CStr(val_)
                                i_ = val_.ToString.IndexOf(",")
                                If i_ > 0 Then
                                    val_ = val_.ToString.Substring(0, i_)
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                ' A formula containing "***" stores an empty string instead of being evaluated.
                val_ = ""
            End If

            ' An empty formula after substitution skips this branch, so nothing is written for the
            ' column.
            a_DD(ii)(i_Gr + 1) = val_

        End If

        Return b_Err

777:
        Return False
    End Function

    ''' <summary>
    ''' Finds the first CRLF-separated line of ss for which NN returns s_Str with a non-empty s1. It
    ''' returns field i_Gr of s1, counted from 1, or "0" when no line matches. For example, s1 "10
    ''' 20 30" with i_Gr "2" returns "20".
    ''' </summary>
    Private Function f_DDD(ByVal ss As String,
                           ByVal s_Str As String,
                           ByVal i_Gr As String) As String

        Dim aa() As String
        Dim ii As Integer
        f_DDD = ""
        aa = Nothing
        Dim s1 As String
        Dim s2 As String
        Txt_Split(aa, ss, vbCrLf)
        For ii = 0 To aa.GetUpperBound(0)
            s1 = ""
            s2 = NN(aa(ii), s1)
            If s1.Length > 0 And s2 = s_Str Then
                'Первая строка найдена
                'Вставляем по коду
                aa = s1.Trim.Split(" ")
                f_DDD = aa(i_Gr - 1)
                Exit For
            End If
        Next
        If f_DDD.Length = 0 Then f_DDD = "0"
    End Function

    ''' <summary>
    ''' ТАБЛИЦЫ "бух._данные" создание строк
    ''' </summary>
    ''' <param name="ii">номер строки старого ЕДО в DD</param>
    ''' <param name="o_Range">строка таблицы( EXCEL OBJECT)</param>
    ''' <param name="o_Sheet">EXCEL OBJECT</param>
    ''' <param name="o_Shif">EXCEL OBJECT</param>
    ''' <param name="i_Str">текущий номер строки</param>
    ''' <param name="s_Multy">Режим..</param>
    ''' <param name="a_DD">Массив БД  [iii][i_cod, "значение"]</param>
    ''' <param name="i_GrMax"></param>
    ''' <param name="i_Multy">Число если есть МНОГО_Y</param>
    ''' <param name="i_Step_Multy"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function F_StrDD(ByVal ii As Integer, ByRef o_Range As Object, ByRef o_Sheet As Object,
                             ByVal o_Shif As Object, ByRef i_Str As Integer, ByVal s_Multy As String,
                             ByVal a_DD() As Object, ByVal i_GrMax As Integer,
                             ByVal i_Multy As Integer, ByRef i_Step_Multy As Integer
                             ) As Boolean

        ' Fills one template row, cell by cell, from a_DD row i_Str, and advances the row counters
        ' for the next call. It returns False on every path.
        F_StrDD = False
        Dim i_gr As Integer = 0
        Dim val_row As Integer
        val_row = 0
        Dim val_cod As String
        Dim s_Text As String = ""
        Dim s_Val As String = ""

        For Each o_Map In o_Range.cells
            i_gr = i_gr + 1
            s_Text = "" & o_Map.value
            ' A cell text of "1\1\n" marks a placeholder: n = 0 is the row-code cell, and any
            ' other n is data column n, read from index n + 1.
            If Left(s_Text, 4) = "1\1\" Then ' в ячейке код строки
                val_row = s_Text.Substring(4) ' номер строки

                If val_row = 0 Then 'с расчета или строковая
                    'Заполняем строки "Бух._данные" с расчета
                    If s_Multy = "MULTY_Y" Then
                        val_cod = a_DD(i_Step_Multy)(i_Str)(0)
                    Else
                        val_cod = a_DD(i_Str)(0)
                    End If
                    ' On the first pass the row is formatted by Format_Bok and receives its code.
                    ' In multi-year mode, later passes write the Text_YYYY year minus the step, so
                    ' step 2 gives a value two less than the year.
                    If i_Step_Multy = 0 Then
                        'Формируем строки "бух._данные"
                        Format_Bok(o_Sheet, o_Shif, s_Text, i_Str, ii, i_gr)
                        o_Map.Value = val_cod
                    Else 'Формируем столбца прошлого года
                        o_Map.Value = CInt(STAT.Text_YYYY.Text) - i_Step_Multy
                    End If
                Else 'Заполняем строки "Бух._данные" с Таблицы
                    If Not IsNothing(o_Shif) Then
                        Format_DD(o_Sheet, o_Shif, s_Text, i_Str, ii, i_gr)
                    End If

                    ' Columns above i_GrMax are not written, so those cells keep their marker
                    ' text.
                    If val_row <= i_GrMax Then
                        If s_Multy.ToUpper = "MULTY_Y" Then
                            val_cod = a_DD(i_Step_Multy)(i_Str)(val_row + 1)
                            o_Map.Value = val_cod
                        Else
                            val_cod = a_DD(i_Str)(val_row + 1)
                            ' Only values outside the multi-year mode pass through FORMAT_SPACE
                            ' before being written.
                            FORMAT_SPACE(val_cod)
                            o_Map.Value = val_cod
                        End If
                    End If
                End If
            End If
        Next

        ' Both counters are ByRef. With i_Multy = 3, three calls write steps 0, 1 and 2, and the
        ' third resets the step and moves i_Str to the next data row.
        If s_Multy = "MULTY_Y" Then
            If i_Step_Multy < i_Multy - 1 Then
                i_Step_Multy = i_Step_Multy + 1
            Else
                i_Step_Multy = 0
                i_Str = i_Str + 1
            End If
        Else
            i_Str = i_Str + 1
        End If
    End Function

End Module
