Imports System.IO

Partial Public Class STAT_VVOD
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Реализация блока замены ссылки на вирт графу на ее номер в SUMM и др.
    ''' </summary>
    ''' <param name="a1">массив с описанием разделов</param>
    ''' <param name="aa">глобальные виртуальные графы</param>
    ''' <returns>возвращает 1 - ошибка</returns>
    ''' <remarks>ТЕХНОЛОГИЯ исполнения запроса должна обновлять номер глобальной ссылки, т.к. по нему идет основное обращение при выборке и записи данных в БД</remarks>
    Private Function F_Podst_VV(ByRef a1() As Object, ByRef aa() As String) As Boolean
        Dim ll_Poz, ll_Len, ll_Temp As Long
        Dim s_Str, s_Info, s_New, s_Num As String
        Dim b_Err As Boolean
        Dim i, j, i_VV As Integer
        ' Returns True only on error. Each a1(i)(j) is a pair of a name in (0) and an expression
        ' in (1); every VVn in the expression is replaced in place by the global expression
        ' aa(n-1).
        ll_Len = UBound(a1)
        F_Podst_VV = True
        For i = 0 To ll_Len
            i_VV = UBound(a1(i))
            For j = 0 To i_VV
                s_Str = a1(i)(j)(1)
                s_New = ""
                ll_Poz = 1
                Do
                    ll_Temp = InStr(CInt(ll_Poz), s_Str, "VV")
                    If ll_Temp = 0 Then
                        s_New &= s_Str
                        Exit Do
                    Else
                        ' Text before "VV" is kept. The search always starts at position 1 because
                        ' s_Str is cut down to what follows the current "VV".
                        s_Info = s_Str.Substring(0, ll_Temp - 1)
                        s_Str = Mid(s_Str, ll_Temp + 2)
                        Dim s_Temp As String = ""
                        s_Num = NN(s_Str, s_Temp)
                        ' VV numbers are 1-based. With three global references, VV3 takes aa(2)
                        ' and VV4 is rejected.
                        If Val(s_Num) < 1 Or Val(s_Num) > UBound(aa) + 1 Then
                            MsgBox("Недопустимое значение ссылки (" & s_Num & ") на глобальную виртуальную графу -> " & a1(i)(j)(0) & "=" & a1(i)(j)(1))
                            b_Err = True
                            Exit Do
                        End If
                        s_New &= s_Info & aa(Val(s_Num) - 1)
                    End If
                Loop
                ' On error the current expression keeps its old text, and both loops stop.
                If b_Err Then
                    Exit For
                End If
                a1(i)(j)(1) = s_New
            Next
            If b_Err Then
                Exit For
            End If
        Next
        Return b_Err
    End Function

    ''' <summary>
    ''' Проверка расчета номера строки (графы) в массиве последовательной сортировки данных
    ''' </summary>
    ''' <param name="aa">массив разобранной строки ПРОГРАММЫ</param>
    ''' <param name="ll">номер слова SORT в строке</param>
    ''' <param name="l_Len">номер последнего слова в строке строке</param>
    ''' <param name="a_Sort">массив последовательной сортировки данных</param>
    ''' <param name="s_Sign">знак сортировки данных</param>
    Private Function Add_A_Sort(ByVal aa() As String, ByVal ll As Long, ByVal l_Len As Long, ByRef a_Sort() As String, ByVal s_Sign As String) As Boolean
        ' Returns True only when SORT with a + or - sign is the last word. A zero column is
        ' reported but does not stop parsing.
        Dim i_Num As Integer

        If ll = l_Len Then
            If s_Sign = "+" Or s_Sign = "-" Then
                MsgBox("После строки SORT не определена графа сортировки данных !!!")
                Return True
            End If
        Else
            i_Num = Val(aa(ll + 1))
            If i_Num = 0 Then
                MsgBox("Неверно определена графа сортировки данных !!!")
            Else
                ' Column numbers are 1-based, so SORT 4 stores the sign in a_Sort(3).
                a_Sort(i_Num - 1) = s_Sign
            End If
        End If
    End Function

    ''' <summary>
    ''' Реализация последовательного добавления номеров граф в массив суммирования, или расчета средних значений
    ''' </summary>
    ''' <param name="aa">массив разобранной строки ПРОГРАММЫ</param>
    ''' <param name="ll">номер слова SUMM в строке</param>
    ''' <param name="l_Len">номер последнего слова в строке строке</param>
    ''' <param name="aaa">массив номеров суммируемых граф при расчете итогов (SUMM) или расчета средних (MID)</param>
    Private Function Add_A_Cod(ByVal aa() As String, ByRef ll As Long, ByVal l_Len As Long, ByRef aaa() As Integer, ByVal s_Info As String) As Boolean
        ' Reads the run of plain numbers after the keyword. It leaves ll on the last word it used,
        ' so the caller's next step lands on the following keyword.
        Dim i_Code As Long
        Dim s_Str, s_Temp As String
        Dim b_First As Boolean
        If ll = l_Len Then
            If s_Info = "SUMM" Then
                MsgBox("Не перечислены графы суммирования !!!")
                Return True
            ElseIf s_Info = "MID" Then
                MsgBox("Не перечислены графы расчета средних значений !!!")
                Return True
            End If
            ' A bare DEL with nothing after it resets the list to a single 0.
            If s_Info = "DEL" Then
                ReDim aaa(0)
                aaa(0) = "0"
            End If
        Else
            ll += 1
            b_First = True
            Do
                s_Str = aa(ll)
                s_Temp = ""
                i_Code = Val(NN(s_Str, s_Temp))
                If i_Code = 0 Then
                    ll -= 1
                    Exit Do
                End If
                ' A word with text left after its number ends the list and is handed back to the
                ' caller. For example, "SUMM 2 5 7X" collects 2 and 5.
                If Len(s_Str) = 0 Then
                    ' The first number replaces whatever aaa held before. Later numbers are
                    ' appended.
                    If b_First Then
                        ReDim aaa(0)
                        aaa(0) = i_Code
                        b_First = False
                    Else
                        ReDim Preserve aaa(UBound(aaa) + 1)
                        aaa(UBound(aaa)) = i_Code
                    End If
                Else
                    ll -= 1
                    Exit Do
                End If
                If ll = l_Len Then
                    Exit Do
                Else
                    ll += 1
                End If
            Loop
        End If
    End Function

    ''' <summary>
    ''' проверка описания кода точности вычислений
    ''' </summary>
    ''' <param name="a_Str">массив разобранной стр ПРОГРАММЫ</param>
    ''' <param name="ll">номер слова ПРОГРАММЫ</param>
    ''' <param name="l_Len">номер последнего</param>
    ''' <param name="a_Dec">массив с описанием точности вычислений</param>
    ''' <param name="i_Type">тип массива точности (0-> расчет, 1-> ранжирование, 2 -> индексирование)</param>
    Private Function Add_A_DEC(ByVal a_Str() As String, ByRef ll As Long, ByVal l_Len As Long, ByRef a_Dec(,) As Integer, ByVal i_Type As Integer) As Boolean
        ' Rows of a_Dec are indexed by column number minus 1. Slot 0 holds the column, 1 the
        ' precision, 2 the type (written only for RANG/IND), and 3 the NOT_CALC codes.
        Dim i_Grafa, i_DEC As Integer
        Dim s_Temp, s_Info As String
        Dim b_NotCalc As Boolean

        ll += 1
        s_Temp = a_Str(ll)
        ' The word after the keyword must start with a digit. Otherwise the block is empty and an
        ' error is returned.
        If IsNumeric(s_Temp.Substring(0, 1)) Then
            Do
                s_Temp = a_Str(ll)
                If Not IsNumeric(s_Temp.Substring(0, 1)) Then
                    If s_Temp = "DAT" Then
                        ll -= 1
                    End If
                    Exit Do
                Else
                    s_Info = ""
                    i_Grafa = Val(NN(s_Temp, s_Info))
                    If i_Grafa = 0 Then
                        MsgBox("Нулевое значение номера графы в блоке определения точности вычислений")
                        Return True
                    End If
                    s_Info = ""
                    i_DEC = Val(NN(s_Temp, s_Info))
                    a_Dec(i_Grafa - 1, 0) = i_Grafa
                    a_Dec(i_Grafa - 1, 1) = i_DEC
                    If i_Type > 0 Then
                        a_Dec(i_Grafa - 1, 2) = i_Type
                    End If
                    ll += 1
                    ' Stops at the end of the word array with ll still on the last word.
                    If ll > UBound(a_Str) Then
                        ll -= 1
                        Exit Do
                    End If
                    s_Temp = a_Str(ll)
                    If Not IsNumeric(s_Temp.Substring(0, 1)) Then
                        If a_Str(ll) = "NOT_CALC" Then
                            If ll >= UBound(a_Str) Then
                                Exit Do
                            Else
                                ll += 1
                                b_NotCalc = False
                                ' NOT_CALC codes belong to the column read just before them.
                                Add_A_DEC = Add_Not_Calc(a_Str, ll, b_NotCalc, a_Dec(i_Grafa - 1, 3))
                                If Add_A_DEC Or b_NotCalc Then
                                    If Not Add_A_DEC Then
                                        Exit Do
                                    Else
                                        Exit Do
                                    End If
                                End If
                                ' Steps over the NOT_CALC code lines (Add_Not_Calc takes ll ByVal).
                                Do While ll < UBound(a_Str) AndAlso STAT_Cod.Is_Digit(a_Str(ll))
                                    ll += 1
                                Loop
                                If STAT_Cod.Is_Digit(a_Str(ll)) Then Exit Do
                            End If
                        Else
                            ' Steps back so the caller's next step reads this non-numeric word as
                            ' a keyword.
                            ll -= 1
                            Exit Do
                        End If
                    End If
                End If
            Loop
        Else
            If i_Type = 0 Then
                MsgBox("После слова DEC не перечислена точность вычислений граф", MsgBoxStyle.Critical)
            Else
                MsgBox("После слова RANG (IND) не перечислены графы ранжирования (индексирования)", MsgBoxStyle.Critical)
            End If
            Return 1
        End If
    End Function

    ''' <summary>
    ''' Добавление виртуальной ссылки в массив
    ''' </summary>
    ''' <param name="aa">массив разобранной строки ПРОГРАММЫ</param>
    ''' <param name="ll">номер слова со словом VV(ном реально в строке)=выражение в строке и выражение для VV</param>
    ''' <param name="l_Len">номер последнего слова в строке строке</param>
    ''' <param name="aaa">массив глобальных виртуальных ссылок</param>
    Private Function Add_A_VV(ByVal aa() As String, ByRef ll As Long, ByVal l_Len As Long, ByRef aaa() As String)
        ' Problems are reported only by message box. The returned flag stays False in every path.
        Dim b_Err As Boolean
        Dim i_VV As Long
        Dim s_VV, s_Temp As String

        s_VV = aa(ll)
        ' The word looks like "VV3=expr". Dropping the first two characters leaves "3=expr" for
        ' NN.
        s_VV = Mid(s_VV, 3)
        s_Temp = ""
        i_VV = Val(NN(s_VV, s_Temp))
        If i_VV = 0 Then
            MsgBox("Не определен номер глобальной виртуальной ссылки !!!")
        Else
            s_VV = Trim(s_VV)
            If s_VV.StartsWith("=") Then
                s_VV = LTrim(Mid(s_VV, 2))
            End If
            If Len(s_VV) = 0 Then
                MsgBox("Не определена глобальная виртуальная ссылка !!!")
            Else
                ' An empty aaa(0) marks an unused array. The number after VV does not pick the
                ' slot; the order of declaration does. F_Podst_VV maps VVn to aa(n-1), so
                ' declarations must run 1, 2, 3 in order.
                If Len(aaa(0)) = 0 Then
                    aaa(0) = s_VV
                Else
                    ReDim Preserve aaa(UBound(aaa) + 1)
                    aaa(UBound(aaa)) = s_VV
                End If
            End If
        End If
        Return b_Err
    End Function


    ''' <summary>
    ''' Expands single-V references (V followed by a number) in each a1 expression into the
    ''' expression of the matching a2 entry. Returns True on error.
    ''' </summary>
    Private Function F_Podst_V(ByRef a1() As Object, ByRef a2() As Object) As Boolean
        Dim s_Str, s_Temp, s_Info, s_New As String
        Dim l_Poz, l_Len, l, lii As Long
        Dim b_Err As Boolean
        l_Len = UBound(a1)
        ' проверка повторяемости
        For l = 0 To l_Len
            s_Str = a1(l)(1)
            s_Temp = a1(l)(0)
            lii = AA_Scan(a1, s_Temp, 0)
            ' AA_Scan returns the first match as its index plus 1. An entry finds itself at l+1,
            ' so a value of l or less means an earlier entry has the same name.
            If lii > 0 And lii <= l Then
                MsgBox("Повторное использование ссылки на графу -> " & a1(l)(0) & "=" & a1(l)(1))
                Return True
            End If
            s_New = ""
            l_Poz = 1
            Do
                lii = InStr(CInt(l_Poz), s_Str, "V")
                If lii = 0 Then
                    s_New &= s_Str
                    Exit Do
                Else
                    ' проверяем, есть ли перед V слева v
                    If s_Str.Substring(0, 2) = "VV" Then
                        s_New = s_Str
                        Exit Do
                    ElseIf Mid(s_Str, lii + 1, 1) <> "V" Then
                        If lii > 1 Then
                            ' The second V of "VV" is skipped so that global references are not
                            ' expanded here.
                            If Mid(s_Str, lii - 1, 1) = "V" Then
                                l_Poz = lii + 2
                            Else
                                s_Temp = s_Str.Substring(0, lii - 1)
                                s_Str = Mid(s_Str, lii + 1)
                                l_Poz = 1
                                s_Info = ""
                                Dim s As String
                                s = NN(s_Str, s_Info)
                                Dim ii As Integer
                                ii = AA_Scan(a2, s, 0)
                                If ii = 0 Then
                                    MsgBox("Недопустимое значение ссылки (" & s & ") на виртуальную графу -> " & a1(l)(0) & "=" & a1(l)(1))
                                    Return True
                                Else
                                    ' Parentheses keep precedence. For example, with V1 = "A+B",
                                    ' "2*V1" becomes "2*(A+B)".
                                    s_New &= s_Temp & "(" & a2(ii - 1)(1) & ")"
                                End If
                            End If
                        Else
                            s_Temp = s_Str.Substring(0, lii - 1)
                            s_Str = Mid(s_Str, lii + 1)
                            s_Info = ""
                            Dim s As String
                            s = NN(s_Str, s_Info)
                            Dim ii As Integer
                            ii = AA_Scan(a2, s, 0)
                            If ii = 0 Then
                                MsgBox("Недопустимое значение ссылки (" & s & ") на виртуальную графу -> " & a1(l)(0) & "=" & a1(l)(1))
                                Return True
                            Else
                                s_New &= s_Temp & "(" & a2(ii - 1)(1) & ")"
                            End If
                        End If
                    Else
                        l_Poz = lii + 2
                    End If
                End If
            Loop	' Новый обрезанный код для записи в a1
            If b_Err Then
                Exit For
            End If
            a1(l)(1) = s_New
        Next
    End Function

    ''' <summary>
    ''' Сканирование массива аa и поиск элемнта=VV
    ''' </summary>
    ''' <param name="aa">Массив</param>
    ''' <param name="VV"> Искомое значение</param>
    ''' <param name="ii">индекс элемента в сроке-> 0,1, </param>
    ''' <returns>указатель найденного элемента + 1-> ( 0 - не найден)</returns>
    Private Function AA_Scan(ByVal aa() As Object, ByVal VV As Object, ByVal ii As Integer) As Long
        ' Non-array elements are skipped. ii selects which field of each element is compared.
        Dim l_Len As Long
        Dim Rez As Object
        Dim l As Long
        l_Len = UBound(aa)
        For l = 0 To l_Len
            Rez = aa(l)
            If IsArray(Rez) Then
                If Rez(ii) = VV Then Exit For
            End If
        Next
        ' Without Exit For the counter ends at l_Len+1, which means nothing was found.
        If l = l_Len + 1 Then
            Return 0
        Else
            Return l + 1
        End If
    End Function

    ''' <summary>
    ''' ll is passed by value, so the caller does not see how far the codes reached. b_Exit is set
    ''' when the end of the word array is hit.
    ''' </summary>
    Private Function Add_Not_Calc(ByVal aa() As String, ByVal ll As Long, ByRef b_Exit As Boolean, ByRef var_Not_Calc As Object) As Boolean
        Dim a_NotCalc(0) As Long
        Dim s_Temp As String
        Dim s_Code As String
        Dim b_First As Boolean = True
        Dim b_Err As Boolean
        Dim a_NotCalc_One() As Long

        a_NotCalc(0) = 0
        Do
            Dim s As String
            s = aa(ll)
            s_Temp = ""
            s_Code = NN(s, s_Temp)
            ' A word that starts with a digit but yields no number is an invalid code.
            If IsNumeric(s_Code.Substring(0, 1)) And Val(s_Code) = 0 Then
                MsgBox("Не выделен код в блоке NOT_CALC -> " & aa(ll))
                b_Err = True
                Exit Do
            End If
            If Not b_Err Then
                ' Text left after the number ends the code list.
                If Len(s) > 0 Then
                    Exit Do
                Else
                    If b_First Then
                        ReDim a_NotCalc_One(0)
                        a_NotCalc_One(0) = Val(s_Code)
                        b_First = False
                    Else
                        ReDim Preserve a_NotCalc_One(UBound(a_NotCalc_One) + 1)
                        a_NotCalc_One(UBound(a_NotCalc_One)) = Val(s_Code)
                    End If
                End If
            End If
            If ll = UBound(aa) Then
                b_Exit = True
                Exit Do
            Else
                ll += 1
            End If
        Loop
        If Not b_Err Then
            ' If the first word already ended the list, nothing was collected and the result is
            ' Nothing. On error the result is {0}.
            var_Not_Calc = a_NotCalc_One
        Else
            var_Not_Calc = a_NotCalc
        End If
        Return b_Err
    End Function

    ''' <summary>
    ''' Заполнение массива кодов точности
    ''' </summary>
    ''' <param name="aa">массив кодов точности</param>
    ''' <param name="iii">значение для заполнения</param>
    ''' <param name="i_Poz">позиция заполнения</param>
    Private Function AI_Fill(ByRef aa(,) As Integer, ByVal iii As Integer, ByVal i_Poz As Integer) As Boolean
        ' UBound of a two-dimensional array gives the last row index.
        Dim lll_Len As Long
        Dim lll As Long
        lll_Len = UBound(aa)
        If i_Poz = 0 Then
            For lll = 0 To lll_Len
                aa(lll, 0) = iii
            Next
        Else
            For lll = 0 To lll_Len
                aa(lll, i_Poz) = iii
            Next
        End If
    End Function

    ''' <summary>
    ''' Проверка номера раздела
    ''' </summary>
    ''' <param name="s_RR">Номер раздела</param>
    ''' <param name="s_YYYY">Год - строка</param>
    ''' <param name="s_MM">Месяц - строка</param>
    ''' <param name="s_FFF">Код формы</param>
    ''' <param name="s_Poz_Base_Per">выходной параметр - значение позиции базового периода</param>
    ''' <remarks>При наличии в конфигурационном файле массива форм указанной формы на указанный базовый период выполняется просмотр значений номеров разделов в форме, данная форма, из указанного в конфигурационом файле базового периода с указанным в параметрах номером раздела, и возвращает значение -> True, ( ошибка -> False).  При отсутствии в конфигурационном файле массива форм указанной формы на указанный базовый период выполняется вывод сообщения "Форма некаталогизирована для данного отчетного периода" и возвращается значение False.</remarks>
    Private Function V_RR(ByVal s_RR As String, ByVal s_YYYY As String, ByVal s_MM As String, ByVal s_FFF As String, ByRef s_Poz_Base_Per As String) As Boolean
        Dim s_Base_Per As String = ""
        Dim s_Razdel As String = s_RR
        Dim aaa() As Object = Nothing
        Dim l_OK As Boolean = False
        Dim l As Integer
        ' нахождение базового периода для s_YYYY, s_MM
        Found_BasePer(STAT.g_A_Form, s_YYYY, s_MM, s_FFF, s_Base_Per)
        If s_Base_Per.Length = 0 Then
            MsgBox("Форма некаталогизирована для данного отчетного периода !!!", MsgBoxStyle.Critical, s_FFF & " " & s_YYYY & " " & s_MM)
        Else
            ' поиск в массиве описания формы номера раздела
            For l = 0 To STAT.g_A_Form.GetUpperBound(0)
                ' The first form entry matching both the code and the base period supplies the
                ' section list.
                If STAT.g_A_Form(l)(STAT.i_FORM_COD) = s_FFF And STAT.g_A_Form(l)(STAT.i_FORM_BASE_PER) = s_Base_Per Then
                    aaa = STAT.g_A_Form(l)(STAT.i_FORM_RR)
                    Exit For
                End If
            Next
            For l = 0 To aaa.GetUpperBound(0)
                ' Sections are compared as integers, so "03" matches section 3.
                If CInt(s_Razdel) = aaa(l)(0) Then		' поиск раздела
                    l_OK = True
                    Exit For
                End If
            Next
        End If
        ' When the form is not catalogued, l_OK stays False, so this message follows the first
        ' one.
        If Not l_OK Then
            MsgBox("Неверное значение идентификатора раздела -> " & s_RR)
        End If
        Return l_OK
    End Function

    ''' <summary>
    ''' Проверка на правильность расстановки скобок в сроке
    ''' </summary>
    ''' <param name="aa">массив строк</param>
    ''' <returns>ошибка скобок -> True</returns>
    ''' <remarks>С целью последующей реорганизации расстановки скобок в сроке выполняется проверка на правильность расстановки скобок в сроке.  При ошибке -> True</remarks>
    Private Function Scan_A_Strings(ByVal aa() As String) As Boolean
        Dim l_Len As Long
        Dim l As Long
        Dim s_Str As String
        l_Len = UBound(aa)
        For l = 0 To l_Len
            s_Str = aa(l)
            s_Str = Del_2Space(s_Str)		' удаление лишних пробелов в выражении
            ' aa is an array reference even though it is passed ByVal, so the trimmed strings
            ' replace the caller's elements. Strings after the first bracket error stay untrimmed.
            aa(l) = s_Str
            Scan_A_Strings = V_Scobki(s_Str)
            If Scan_A_Strings Then Exit For
        Next
    End Function

    ''' <summary>
    ''' Returns True when the counts differ. Only the totals of "(" and ")" are compared, not their
    ''' order.
    ''' </summary>
    Private Function V_Scobki(ByVal ss As String) As Boolean
        Dim l_Poz, i_Skob1, i_Skob2 As Integer
        Dim s_Temp As String
        s_Temp = ss
        Do
            l_Poz = InStr(s_Temp, "(")
            If l_Poz = 0 Then
                Exit Do
            Else
                i_Skob1 += 1
                s_Temp = Mid(s_Temp, l_Poz + 1)
            End If
        Loop
        s_Temp = ss
        Do
            l_Poz = InStr(s_Temp, ")")
            If l_Poz = 0 Then
                Exit Do
            Else
                i_Skob2 += 1
                s_Temp = Mid(s_Temp, l_Poz + 1)
            End If
        Loop
        If i_Skob1 <> i_Skob2 Then
            MsgBox("Количество открывающих скобок не равно количеству закрывающих -> " & ss)
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub Menu_Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_Save.Click
        Dim b_Exit As Boolean = True
        Dim b_Err As Boolean = False
        MenuSaveClick(sender, e, b_Exit, b_Err, g_a_Dec)
    End Sub

    ''' <summary>
    ''' The form closes whatever b_Err reports.
    ''' </summary>
    Private Sub Menu_ExitWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_ExitWrite.Click
        Dim b_Exit As Boolean = False
        Dim b_Err As Boolean
        MenuSaveClick(sender, e, b_Exit, b_Err, g_a_Dec)

        Me.Close()
    End Sub

    Private Sub Menu_Exit_NotWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_Exit_NotWrite.Click
        b_Save = False
        Me.Close()
    End Sub

    Private Sub Menu_MoveRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_MoveRight.Click
        ' Move-right is checked and move-down cleared, so exactly one of them stays checked.
        Menu_MoveRight.Checked = True
        Menu_MoveDown.Checked = False
        ' The KEY_DOWN file in the EXPORT folder marks downward movement. Moving right removes it,
        ' and File.Delete does not fail when the file is already absent.
        Dim s_FileName As String = F_Dir(STAT.g_A_CNF, "EXPORT") & "\KEY_DOWN"
        Try
            File.Delete(s_FileName)
            If Menu_MoveRight.Checked Then
                Menu_Move.Text = "Перемещение " & Menu_MoveRight.Text
            Else
                Menu_Move.Text = "Перемещение " & Menu_MoveDown.Text
            End If
        Catch ex As Exception
            MsgBox("Ошибка при удалении файла !!!" & vbNewLine & vbNewLine & s_FileName, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Menu_MoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_MoveDown.Click
        Menu_MoveRight.Checked = False
        Menu_MoveDown.Checked = True
        Dim s_FileName As String = F_Dir(STAT.g_A_CNF, "EXPORT") & "\KEY_DOWN"
        Try
            ' File.Create returns an open stream. Disposing it releases the handle so the file can
            ' later be deleted.
            File.Create(s_FileName).Dispose()
            If Menu_MoveRight.Checked Then
                Menu_Move.Text = "Перемещение " & Menu_MoveRight.Text
            Else
                Menu_Move.Text = "Перемещение " & Menu_MoveDown.Text
            End If
        Catch ex As Exception
            MsgBox("Ошибка при создании файла !!!" & vbNewLine & vbNewLine & s_FileName, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Menu_Zero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_Zero.Click
        Dim i_Result As Integer = MsgBox("Обнулить данные?", MsgBoxStyle.OkCancel)
        ' A return value of 1 is OK in the MsgBox result.
        If i_Result = 1 Then
            With Data_DD
                Dim i, j As Integer
                For j = 0 To .RowCount - 1
                    For i = 0 To .ColumnCount - 1
                        ' Every cell is set to the text "0", not a number. The form then closes.
                        .Rows(j).Cells(i).Value = "0"
                    Next
                Next
                Me.Close()
            End With
        End If
    End Sub

    Private Sub Menu_Print_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Print.Click
        Print_Matrix()
    End Sub
End Class
