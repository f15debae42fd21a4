' Parses the text description of a statistical table's formulas and parameters, and reads
' referenced values when the formulas are computed. F_A_Formul walks the description lines and
' hands DAT blocks to Add_A_Formul, which stores each formula line through Add_A_Formul_I. Other
' keyword lines go to their own helpers, and the collected arrays are then checked in a fixed
' order. F_A_Link turns link lines into a_Link entries. F_DD_ resolves one reference either from
' the current table a_DD or from a data file through f_DDD and f_DDD_. The line index ll is passed
' by reference so that Add_A_Formul and Add_A_Formul_I can move it past the lines they consume; a
' True return after a message box signals an error.
Imports System
Imports System.IO ' Каталоги
Imports System.Runtime.InteropServices ' Зыкрытие выходного файла

Partial Public Class STAT_VVOD
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only on a malformed line; False means the formula was stored or the end was
    ''' reached. On return ll has moved to the next line, or b_Exit is True when the last line
    ''' (l_Len) was consumed, so callers must check b_Exit before reading a_Str(ll) again.
    ''' </summary>
    Private Function Add_A_Formul_I(ByVal ss As String, ByVal a_Str() As String, ByRef a_Formul_I() As Object, ByRef ll As Long, ByVal l_Len As Long, ByRef b_empty As Boolean, ByRef b_Exit As Boolean) As Boolean

        '--- Соращает строку формулы, удаляет признак продолжения формулы и заносит в массив
        Dim a_Formul(2) As Object
        Dim s_Str As String : s_Str = ""
        Dim s_Str_1 As String

        ' NN receives the line, and s_Str is then expected to hold the part that begins with "="
        ' while its trimmed return value becomes the first slot of the stored triple.
        s_Str_1 = STAT_Cod.NN(ss, s_Str).Trim

        If s_Str.Substring(0, 1) <> "=" Then
            MsgBox(a_Str(ll), vbCritical, "Неверная формула !!!")
            Add_A_Formul_I = True
        Else
            ' Text after "=" with leading blanks removed; a line of just "=" leaves nothing here
            ' and is rejected below.
            ss = LTrim(Mid(s_Str, 2))
            If Len(ss) = 0 Then
                MsgBox(a_Str(ll), vbCritical, "Не задана формула !!!")
                Add_A_Formul_I = True
            Else
                ' Each stored formula is a 3-slot array: identifier, expression text, and a third
                ' slot left empty here and later filled by Add_Not_Calc for NOT_CALC lines.
                a_Formul(0) = s_Str_1 : a_Formul(1) = ss : a_Formul(2) = ""

                ' b_empty is ByRef and is cleared after the first store, so the first formula
                ' reallocates the array and later ones append with Preserve.
                If b_empty Then
                    ReDim a_Formul_I(0) : a_Formul_I(0) = a_Formul : b_empty = False
                Else
                    ReDim Preserve a_Formul_I(UBound(a_Formul_I) + 1) : a_Formul_I(UBound(a_Formul_I)) = a_Formul
                End If
            End If
        End If

        ' ll is not advanced past l_Len; the b_Exit flag tells Add_A_Formul to stop its loop
        ' instead.
        If ll = l_Len Then b_Exit = True Else ll = ll + 1
    End Function
    ''' <summary>
    ''' Reads a column number from s_Info starting just after position ii, stopping at the first
    ''' operator character, and checks it against the limit a_Int(2) obtained from F_A_Str_Gr. On
    ''' success ii is set to the last consumed position, so the caller resumes at the operator; on
    ''' failure "" is returned and ii is left unchanged.
    ''' </summary>
    Private Function F_Id_Gr(ByVal ss As String, ByVal s_Info As String, ByRef ii As Integer, ByVal a_Link As Object, ByVal s_Link As String) As String

        '---- Функция присвоения программного идентификатора графы
        Dim s_f, s_Gr, s_Gr_Lat, s_Gr_Lat_1, s_Gr_Rus As String, b As Char
        Dim i, j, k As Integer
        Dim a_Int() As Integer
        Dim s_Spravka_1, s_Spravka_2 As String : s_Spravka_1 = "+-*/()\=<>"


        j = Len(s_Info)

        ' Example: s_Info = "12+3", ii = 0 collects "1" and "2", stops at "+" (i = 3), giving "12"
        ' and ii = 2; with no operator the loop ends at i = j + 1, so ii becomes j.
        For i = ii + 1 To j
            b = Mid(s_Info, i, 1)
            If InStr(s_Spravka_1, b) <> 0 Then Exit For
            s_Gr = s_Gr & b
        Next
        a_Int = F_A_Str_Gr(a_Link, s_Link)
        s_Gr = Trim(s_Gr)

        If s_Gr = "" Then
            MsgBox("Не выделен идентификатор графы !!!", vbCritical, s_Info)
            Return ""
        End If

        ' CInt throws if the collected text is not numeric, for example a letter before the next
        ' operator.
        If CInt(s_Gr) > a_Int(2) Then
            MsgBox("Значение идентификатора графы ( " & s_Gr & " ) больше допустимого ( " & a_Int(2) & " ) !!!", vbCritical, s_Info)
            Return ""
        End If

        ii = i - 1
        Return s_Gr

    End Function
    ''' <summary>
    ''' Resolves one data reference of a formula to a string value: "-" when it cannot be resolved,
    ''' "0" for an empty value, otherwise the stored text.
    ''' </summary>
    Private Function F_DD_(ByRef a_DD() As Object, ByVal a_Formul() As Object, ByVal l_Cod As Long, ByVal i_Str As Integer, ByVal i_Gr As Integer, ByVal s_Dir As String) As String

        '-----
        Dim s_FFF_VV, s_Mess, s_Path_VV_Code_VV, s_Code_VV, s_Code_Str, s_Code_Gr, s_FFF, s_RR, s_YYYY_VV, s_MM_VV, s_Info_VV, s_Element As String
        Dim s_A_Info() As String : ReDim s_A_Info(0) : s_Info_VV = ""

        ' An empty code field falls back to l_Cod, the code of the table being computed.
        s_Code_VV = a_Formul(N_DD_COD) : If s_Code_VV = "" Then s_Code_VV = l_Cod Else s_Code_VV = a_Formul(N_DD_COD)
        ' In the year field the tokens "LAST" and "YEAR" (the same tokens F_A_Link stores) become
        ' the previous and current year, taken from the first four characters of g_YYYYMM; any
        ' other value is used as written.
        s_FFF = a_Formul(N_DD_FFF) : s_RR = a_Formul(N_DD_RR)

        '2006-7-1-DAT->RN0301.23->
        s_YYYY_VV = Trim(a_Formul(N_DD_YEAR)) : If s_YYYY_VV = "LAST" Then s_YYYY_VV = Val(g_YYYYMM.Substring(0, 4)) - 1 Else If s_YYYY_VV = "YEAR" Then s_YYYY_VV = g_YYYYMM.Substring(0, 4)

        s_MM_VV = Trim(a_Formul(N_DD_MOUNTH))
        s_Code_Str = a_Formul(N_DD_STR) : s_Code_Gr = a_Formul(N_DD_GR) : s_Element = a_Formul(N_DD_ELEMENT)
        ' Row "I" is the row being computed.
        If s_Code_Str = "I" Then s_Code_Str = i_Str


        ' With no file form the reference points into the current table, and a_DD is indexed as
        ' a_DD(row)(column) with 1-based numbers, so row 2, column 3 reads a_DD(1)(2).
        If s_FFF.Length = 0 Then

            '----- ДАт для производных граф таблицы
            If s_Code_Str.Length = 0 Or s_Code_Gr.Length = 0 Then Return "-"
            s_Info_VV = a_DD(CInt(s_Code_Str) - 1)(CInt(s_Code_Gr) - 1) : If Len(s_Info_VV) = 0 Then Return "0"
            Return s_Info_VV
        End If

        '---- Открытие файла КодВВ.Фф фф - форма файла

        s_MM_VV = NN_(s_MM_VV)

        ' The path is s_Dir\DAT_ + the year from its third character on (so "2006" gives "06") +
        ' N_Char of the month + "." + file form, then the subfolder file named code "." form code.
        s_Path_VV_Code_VV = s_Dir & "\DAT_" & Mid(s_YYYY_VV, 3) & N_Char(CInt(s_MM_VV)) & "." & s_FFF & "\" & s_Code_VV & "." & s_RR '05-07


        s_Info_VV = f_DDD(s_Path_VV_Code_VV, s_Code_Str, CInt(s_Code_Gr))
        ' f_DDD returns "-" only when the file does not exist, and that marker is passed on
        ' unchanged to the caller.
        If s_Info_VV = "-" Then Return "-" Else Return s_Info_VV

    End Function

    ' Возвращение значения данного из строки и очистка (фCode_VV.<…> , номер строки, код графы ) ; RN0705->ЧЧЧ.ЧЧ ; ЧЧЧ ЧЧ ЧЧ (ЧЧ - номер графы)  f_DDD, f_DDD_
    ' (F_DAT)
    Public Function f_DDD_(ByRef ss As String, ByVal i_Gr As Integer) As String
        ' Takes a space-separated data line whose first token is the row number and returns the
        ' token for column i_Gr; ss is ByRef and loses each token as it is read.
        Dim i, ii As Integer
        f_DDD_ = "0"
        ' Example: ss = "5 10 20 30", i_Gr = 2 reads "5", "10", then returns "20"; i_Gr = 3
        ' reaches the last token without a space and returns NN_Back("30"); i_Gr = 5 runs out
        ' early and returns "0".
        For ii = 1 To i_Gr + 1
            i = InStr(ss, " ")
            If i = 0 Then
                ' Both statements after Then belong to the condition, so running out of tokens
                ' before column i_Gr gives "0".
                If ii <> i_Gr + 1 Then f_DDD_ = "0" : Exit For
                f_DDD_ = NN_Back(ss)
                Exit For
            Else
                f_DDD_ = ss.Substring(0, i - 1)
                ss = LTrim(Mid(ss, i + 1))
            End If
        Next ii
    End Function

    ''' <summary>
    ''' Returns True on the first error, after which the remaining lines are not parsed. Keyword
    ''' lines are recognised by prefix, and the helpers receive ll by reference so the For loop
    ''' continues after whatever lines they consumed.
    ''' </summary>
    Private Function F_A_Formul(ByRef a_DD() As Object, ByRef a_Str() As String, ByRef a_Formul() As Object, ByRef i_Graf As Integer, ByRef a_Dec(,) As Integer, ByRef a_Rang(,) As Integer, ByRef a_Ind(,) As Integer, ByRef a_Summ() As Integer, ByRef a_Mid() As Integer, ByRef a_Sort() As String, ByRef a_Link() As Object, ByRef a_VV() As String, ByRef a_Del() As Integer) As Boolean

        '--- Возвращение массива формул - сами формулы, десятичные знаки, ранги и массива сортировок (по столбцам - номер)
        Dim b_Error, b_Empty_Decimal As Boolean : b_empty_Decimal = True : Dim i_Decimal As Integer
        Dim l_Len, ll As Long : l_Len = UBound(a_Str)
        ' Assigning 1 makes this True, so the first DAT block allocates a_Formul and later ones
        ' append to it.
        Dim b_Empty_Formul As Boolean = 1

        For ll = 0 To l_Len

            If Mid(a_Str(ll), 1, 3) = "DAT" Then

                b_Error = Add_A_Formul(a_DD, a_Str, a_Formul, ll, l_Len, b_Empty_Formul, a_Link)
                ' Add_A_Formul takes the flag ByVal, so it has to be cleared here for the next DAT
                ' block to append rather than replace.
                If b_Error Then Exit For Else b_Empty_Formul = False : Continue For
            End If

            '--- Добавление ссылки на вводимую таблицу ! ! !
            If Mid(a_Str(ll), 1, 2) = "VV" Then
                b_Error = Add_A_VV(a_Str, ll, l_Len, a_VV)
                If b_Error Then Exit For
            End If
            '---- Добавление десятичных знаком + код ссылки
            If Mid(a_Str(ll), 1, 3) = "DEC" Then
                b_Error = Add_A_DEC(a_Str, ll, l_Len, a_Dec, 0)
                If b_Error Then Exit For
            End If

            ' A number after the keyword, e.g. "RANG2", is passed as the level; missing or zero
            ' text gives Val = 0, which becomes 1.
            If Mid(a_Str(ll), 1, 4) = "RANG" Then
                i_Decimal = Val(Mid(a_Str(ll), 5)) : i_Decimal = IIf(i_Decimal = 0, 1, i_Decimal)
                b_Error = Add_A_DEC(a_Str, ll, l_Len, a_Rang, i_Decimal)
                If b_Error Then Exit For
            End If

            If Mid(a_Str(ll), 1, 3) = "IND" Then
                i_Decimal = Val(Mid(a_Str(ll), 4)) : i_Decimal = IIf(i_Decimal = 0, 1, i_Decimal)
                b_Error = Add_A_DEC(a_Str, ll, l_Len, a_Ind, i_Decimal)
                If b_Error Then Exit For
            End If

            ' The line prefix is "SUM", but the tag passed to the helper is "SUMM".
            If Mid(a_Str(ll), 1, 3) = "SUM" Then
                b_Error = Add_A_Cod(a_Str, ll, l_Len, a_Summ, "SUMM")
                If b_Error Then Exit For
            End If

            If Mid(a_Str(ll), 1, 3) = "MID" Then
                b_Error = Add_A_Cod(a_Str, ll, l_Len, a_Mid, "MID")
                If b_Error Then Exit For
            End If
            If Mid(a_Str(ll), 1, 3) = "DEL" Then
                b_Error = Add_A_Cod(a_Str, ll, l_Len, a_Del, "DEL")
                If b_Error Then Exit For
            End If

            If Mid(a_Str(ll), 1, 4) = "SORT" Then
                Dim s_Mess As String
                ' A bare "SORT" line means "+" order; otherwise the text after the keyword is
                ' passed as given.
                If Trim(Len(a_Str(ll))) = 4 Then s_Mess = "+" Else s_Mess = Trim(Mid(a_Str(ll), 5))
                b_Error = Add_A_Sort(a_Str, ll, l_Len, a_Sort, s_Mess)
                If b_Error Then Exit For
            End If
        Next ll

        ' The checks run in a fixed chain: columns substituted into formulas, then decimals,
        ' ranks, IND and sort arrays, each only if the previous step returned False.
        If Not b_Error Then
            b_Error = F_Podst_G(a_Formul, i_Graf)

            If Not b_Error Then
                b_Error = V_A_Dec(a_Dec, i_Graf, "")
                If Not b_Error Then
                    b_Error = V_A_Dec(a_Rang, i_Graf, "RANG")
                    If Not b_Error Then
                        b_Error = V_A_Dec(a_Ind, i_Graf, "IND")
                        If Not b_Error Then
                            b_Error = V_A_Sort(a_Sort, i_Graf, "SORT")
                        End If
                    End If
                End If
            End If
        End If

        Return b_Error

    End Function

    ''' <summary>
    ''' Handles one DAT block: it reads the following lines while they are formula lines and stores
    ''' them in a_Formul as one new element. Lines starting with a digit are stored through
    ''' a_Formul_I, and lines starting with a single "V" through a_Formul_V. The first line that is
    ''' neither ends the block, and ll is stepped back so the caller's For loop lands on it again.
    ''' </summary>
    Private Function Add_A_Formul(ByRef a_DD() As Object, ByRef a_Str() As String, ByRef a_Formul() As Object, ByRef ll As Long, ByVal l_Len As Long, ByVal b_Empty_Formul As Boolean, ByRef a_link() As Object) As Boolean

        '--- Соращает строку формулы, удаляет признак продолжения формулы и заносит в массив
        Dim Add_I_Empty As Boolean = 1 : Dim Add_V_Empty As Boolean = 1
        Dim Add_V_Error As Boolean : Dim Add_I_Error As Boolean : Dim a_Formul_I() As Object = Nothing
        Dim s_Str_I As String : Dim s_Str_V As String : s_Str_I = ""
        Dim a_Formul_V() As Object = Nothing

        ' A DAT header on the last line has no formulas after it and is reported as an error.
        If ll = l_Len Then MsgBox("После DAT не описана ни одна формула !!!") : Add_A_Formul = True : Exit Function
        ll = ll + 1

        Do
            s_Str_I = a_Str(ll)
            ' "VV" lines are links to the input table handled by F_A_Formul, so only a single
            ' leading "V" marks a V formula; its text is stored without the "V".
            If s_Str_I.Substring(0, 1) = "V" And Mid(s_Str_I, 2, 1) <> "V" Then
                s_Str_V = Mid(s_Str_I, 2) : Add_A_Formul = Add_A_Formul_I(s_Str_V, a_Str, a_Formul_V, ll, l_Len, Add_V_Empty, Add_V_Error)
                ' Add_V_Error is the b_Exit flag of Add_A_Formul_I, so the loop also ends normally
                ' once the last line has been consumed.
                If Add_V_Error Or Add_A_Formul Then Exit Do Else Continue Do
            End If
            If IsNumeric(s_Str_I.Substring(0, 1)) Then

                Add_A_Formul = Add_A_Formul_I(s_Str_I, a_Str, a_Formul_I, ll, l_Len, Add_I_Empty, Add_I_Error) : If Add_I_Error Or Add_A_Formul Then Exit Do

                '---2015-01-09 если формула помечена тем, что её не надо вычислять 
                If InStr(a_Str(ll), "NOT_CALC") > 0 Then
                    ' Add_A_Formul_I has already moved ll to the line after the formula, which is
                    ' tested for NOT_CALC; the NOT_CALC data is written into slot 2 of the formula
                    ' just stored.
                    ll = ll + 1
                    Add_A_Formul = Add_Not_Calc(a_Str, ll, Add_V_Error, a_Formul_I(UBound(a_Formul_I))(2)) : If Add_A_Formul Or Add_V_Error Then Exit Do

                End If

            ElseIf s_Str_I.Substring(0, 1) = "J" Then

                '-----*** Размножение строки фомрулы по строкам таблицы (при отладке)
                Dim a_m() As String : a_m = a_DD(0) : Dim i_n As Integer = a_m.Length
                ' A "J" line is expanded into numbered copies: the loop rewrites line ll with each
                ' number from the length of a_DD(0) down to 1 and calls AS_Ins after each copy.
                Dim s_F As String : Dim s_Str As String : s_F = a_Str(ll)
                Dim i_k As Integer
                For i_k = i_n To 1 Step -1
                    s_Str = Replace(s_F, "J", i_k)
                    a_Str(ll) = s_Str
                    Add_A_Formul = AS_Ins(a_Str, "", ll)
                Next
                ' Line ll is left as the copy for 1, which now starts with a digit, so the next
                ' pass of the loop stores it as a normal formula; l_Len grows by i_n to cover the
                ' added lines.
                s_Str = Replace(s_F, "J", 1) : a_Str(ll) = s_Str : l_Len = l_Len + i_n

            Else

                ' Stepping back one line is needed because the caller's Next ll will advance
                ' again.
                ll = ll - 1 : Exit Do

            End If
        Loop

        '---- Добвление формулы в длину массива а_Formul()
        If Not Add_A_Formul Then

            If Not Add_V_Empty Then Add_A_Formul = F_Podst_V(a_Formul_I, a_Formul_V)

            If Not Add_A_Formul Then
                If b_Empty_Formul Then
                    ReDim a_Formul(0) : a_Formul(0) = a_Formul_I : b_Empty_Formul = False
                Else
                    ' The whole list of this block's formulas becomes a single element of
                    ' a_Formul.
                    ReDim Preserve a_Formul(UBound(a_Formul) + 1) : a_Formul(UBound(a_Formul)) = a_Formul_I
                End If
            End If
        End If

        Return Add_A_Formul
    End Function
    ' (Учесть ВВ, Год, Месяц, фиксированность таблицы) - M_Expression - F_A_Link - Find_A_Link (STAT)
    Private Function F_A_Link(ByVal aa() As String, ByRef a_Link() As Object, ByVal s_YYYY_VV As String, ByVal s_MM_VV As String) As Boolean

        '---- Заполнение массива ссылок (Stat_Link - F_Link и M_expression)
        Dim i_Stroka, i_Skobka As Integer : Dim s_MM As String
        ' Each link line has the form "<number>: <form code> ..." with an optional FIX marker.
        ' Lines without ":" or containing "=" are skipped. Parsed entries are stored in a_Link
        ' from index 0, overwriting the empty seed entry put at a_Link(0) below; if no line
        ' qualifies, that empty entry remains. The function returns True after a message on the
        ' first bad line.
        Dim a_Link_I(N_LINK_FIX) As String : Dim i_n As Integer
        Dim b_fix As Boolean : Dim s_YYYY_1, s_Info, s_YYYY, s_RR, s_MM_1, s_FFF, s_Pozic As String
        Dim s_Link_Year As String : Dim s_Link_Month As String : Dim s_YYYY_MM As String : Dim l_Len, l_Ll As Long
        s_Link_Year = "" : s_Link_Month = "" : s_Pozic = "" : l_Len = UBound(aa) : a_Link(0) = a_Link_I

        '-----2014-12-04 - года может не быть, ибо это его за величают в текст панелей и потом считывание ввода с панелей для ввода параметров расчета
        If Len(s_YYYY_VV) = 0 Then s_YYYY_VV = Trim(STAT.Text_YYYY.Text)
        ' An empty year or month is taken from the STAT form's text boxes.
        If Len(s_MM_VV) = 0 Then s_MM_VV = Trim(STAT.Text_MM.Text)

        For l_Ll = 0 To l_Len

            '---- Позиция разделителя (всегда есть); formula lines ("=") may hold ":" in IF(cond:value)
            i_Stroka = InStr(aa(l_Ll), ":") : If i_Stroka <= 0 OrElse InStr(aa(l_Ll), "=") > 0 Then Continue For

            '-----Подготовка строки для анализа
            s_Info = aa(l_Ll) : b_fix = Del_SubStr(s_Info, "FIX")
            ' Text before ":" is the link number, which must be digits and must not repeat an
            ' earlier link; FIX has already been removed from s_Info by Del_SubStr.
            s_FFF = Trim(s_Info.Substring(0, i_Stroka - 1))
            If Not IsNothing(a_Link_I(0)) Then If A_Scan1(a_Link, s_FFF) > 0 Then MsgBox("Повторное использование ссылки -> " & aa(l_Ll)) : Return True

            '------- 2006_09-25
            If Is_Digit(s_FFF) = False Then MsgBox("Неверная ссылка -> " & aa(l_Ll)) : Return True
            s_Info = Trim(Mid(s_Info, i_Stroka + 1))
            '-------

            '------- Нахождение отделителя - ( 2) ) - Добавление текста ГГГГ_ММ последнего месяца периода ...
            i_Stroka = InStr(s_Info, " ")
            If i_Stroka = 0 Then
                ' Without a separator only FIX links are accepted, and the form code is then the
                ' first three characters (i_Stroka = 4).
                If b_fix = False Then MsgBox("Не задан код формы -> " & aa(l_Ll)) : Return True Else i_Stroka = 4

                '------- 2014-12-04
            End If

            '------ Нахождение кода формы - 1-я неизменяемая часть строки -----------
            s_RR = s_Info.Substring(0, i_Stroka - 1)

            '---- 25-09-06 - Проверка кода формы !!!
            If A_Scan1(STAT.g_A_Form, s_RR) = -1 Then MsgBox("Недопустимое значение кода формы -> " & s_RR) : Return True


            '----- Подготовка 2-й неизменяемой после кода строки - 2 последние символы этой строки будут изменены во время расчета
            s_Info = Trim(Mid(s_Info, i_Stroka))
            '---- Нахождение номера 3-й создаваемой части строки

            i_Stroka = InStr(s_Info, " ")
            ' Only one token remains: for FIX links its first two characters are the period code
            ' and the rest may carry a LAST marker; otherwise the whole token is the period code
            ' and is also tested for LAST.
            If i_Stroka = 0 Then
                If b_fix Then

                    s_Info = Trim(s_Info) : s_MM_1 = s_Info.Substring(0, 2) : s_Info = Mid(s_Info, 3)
                Else
                    s_Info = Trim(Mid(s_Info, i_Stroka + 1)) : s_MM_1 = s_Info
                End If
                If Not V_RR(s_MM_1, s_YYYY_VV, s_MM_VV, s_RR, s_Pozic) Then Return True
                ' "LAST" followed by text stores year LAST and that text as the month; anything
                ' else stores the tokens YEAR and MOUNTH, which are resolved at calculation time.
                If s_Info.Length > 3 Then
                    If s_Info.Substring(0, 4) = "LAST" Then
                        s_Link_Year = "LAST" : s_Link_Month = Mid(s_Info, 5)
                    Else
                        s_Link_Year = "YEAR" : s_Link_Month = "MOUNTH"
                    End If
                Else
                    s_Link_Year = "YEAR" : s_Link_Month = "MOUNTH"
                End If
            Else
                ' A second token is the year: a leading sign makes it relative to s_YYYY_VV, e.g.
                ' "-1" with 2014 gives Str(2013) trimmed to "2013"; otherwise it is used
                ' literally.
                s_MM_1 = s_Info.Substring(0, i_Stroka - 1) : s_Info = Trim(Mid(s_Info, i_Stroka + 1))
                i_Stroka = InStr(s_Info, " ")
                If i_Stroka = 0 Then
                    s_Link_Year = s_Info
                    '------- 2014-12-04  !!!!!

                    If (s_Link_Year.Substring(0, 1) = "-" Or s_Link_Year.Substring(0, 1) = "+") Then
                        s_YYYY_1 = Trim(Str(Val(s_YYYY_VV) + Val(s_Link_Year)))
                    Else
                        s_YYYY_1 = s_Link_Year
                    End If

                    s_Link_Month = "MOUNTH"
                    ' With no month token the link keeps the calculation month (MOUNTH) and the
                    ' period is checked against s_MM_VV.
                    If V_RR(s_MM_1, s_YYYY_1, s_MM_VV, s_RR, s_Pozic) Then GoTo M10
                    Return True
                Else
                    s_Link_Year = s_Info.Substring(0, i_Stroka - 1)

                    '------- 2014-12-04  !!!!!
                    If (s_Link_Year.Substring(0, 1) = "-" Or s_Link_Year.Substring(0, 1) = "+") Then
                        s_YYYY_1 = Trim(Str(Val(s_YYYY_VV) + Val(s_Link_Year)))
                    Else
                        s_YYYY_1 = s_Link_Year
                    End If

                    s_Info = Trim(Mid(s_Info, i_Stroka + 1))
                    If s_Info = "" Then
                        s_Link_Month = "MOUNTH"
                        If V_RR(s_MM_1, s_YYYY_1, s_MM_VV, s_RR, s_Pozic) Then GoTo M10
                        Return True
                    End If
                    ' A third token gives the month; the year check here also accepts LAST
                    ' (previous year) and YEAR (current year).
                    If s_Link_Year.Substring(0, 1) = "-" Or s_Link_Year.Substring(0, 1) = "+" Then
                        s_YYYY = Trim(Str(Val(s_YYYY_VV) + Val(s_Link_Year)))
                    ElseIf s_Link_Year = "LAST" Then
                        s_YYYY = CInt(s_YYYY_VV) - 1
                    ElseIf s_Link_Year = "YEAR" Then
                        s_YYYY = s_YYYY_VV
                    Else
                        s_YYYY = s_Link_Year
                    End If

                    s_Link_Month = s_Info
                    ' A signed month is relative to s_MM_VV, e.g. "+2" with "05" gives "7"; no
                    ' wrap into the next year is made here.
                    If s_Link_Month.Substring(0, 1) = "-" Or s_Link_Month.Substring(0, 1) = "+" Then

                        s_MM = Trim(Str(Val(s_MM_VV) + Val(s_Link_Month)))

                    Else
                        s_MM = s_Link_Month
                    End If
                    If Not V_RR(s_MM_1, s_YYYY, s_MM, s_RR, s_Pozic) Then Return True
                End If
            End If
M10:
            If F_A_Link Then Exit Function

            a_Link_I = New String(N_LINK_FIX) {}
            ' The raw year and month tokens (LAST, YEAR, MOUNTH, signed or literal values) are
            ' stored, not the resolved dates, together with the form code, period code, position
            ' from V_RR and FIX flag.
            a_Link_I(N_LINK) = s_FFF : a_Link_I(N_LINK_FFF) = s_RR : a_Link_I(N_LINK_RR) = s_MM_1 : a_Link_I(N_LINK_YEAR) = s_Link_Year : a_Link_I(N_LINK_MOUNTH) = s_Link_Month
            a_Link_I(N_POZ_BASE_PER) = s_Pozic : If b_fix Then a_Link_I(N_LINK_FIX) = "FIX" Else a_Link_I(N_LINK_FIX) = ""

            ' i_n starts at 0, so the first parsed link replaces the empty seed entry.
            ReDim Preserve a_Link(i_n) : a_Link(i_n) = a_Link_I : i_n = i_n + 1
        Next

    End Function
    ''' <summary>
    ''' Reads the value of row s_Str, column i_Gr from the data file s_File: "-" if the file is
    ''' missing, "0" if the row or column is absent or the value is empty.
    ''' </summary>
    Public Function f_DDD(ByVal s_File As String, ByVal s_Str As String, ByVal i_Gr As String) As String

        '--- 2007-11-06!!! Возвращение данного из строки и очистка (фCode_VV.<…> , номер строки, код графы ) ; RN0705->ЧЧЧ.ЧЧ ; ЧЧЧ ЧЧ ЧЧ (ЧЧ - номер графы)

        Dim s_RR, s_Str_1, s_Str_2 As String : f_DDD = ""
        Dim l_Pozic_RR As Long
        If File.Exists(s_File) Then

            '---- Чтение кода формы из файла
            Dim s As String = System.IO.File.ReadAllText(s_File, System.Text.Encoding.Default)

            '--- Очистка строки от лишних символов - разделителей строк стоками (120-е символы в строке)
            Dim s_Buf As String : s_Buf = Del_All(s)

            ' Fast path: the row number is searched as a whole line start (CRLF, number, space); a
            ' row on the first line or a row written differently, e.g. "05" for "5", is not found
            ' here.
            l_Pozic_RR = InStr(s_Buf, vbCrLf + s_Str + " ")

            ' Slow path: lines are taken one at a time, and the first token is compared
            ' numerically, so "05" matches "5"; the scan stops when both the line and the rest of
            ' the buffer are empty.
            If l_Pozic_RR = 0 Then

                '--- Поиск строки 
                While 1
                    Dim s_S As String = Trim(F_Str(s_Buf, vbCrLf, s_Buf))
                    s_Buf = Trim(s_Buf)
                    If Len(s_S) = 0 And Len(s_Buf) = 0 Then Exit While
                    ' Номер строки -> 
                    Dim s_Str_VV As String = Trim(F_Str(s_S, " ", s_S))
                    ' The row number is put back in front so that f_DDD_ can skip it as its first
                    ' token.
                    If Val(s_Str_VV) = Val(s_Str) Then f_DDD = f_DDD_(s_Str + " " + s_S, i_Gr) : Exit While
                End While
            Else

                '---- Обрезание строки по конец (vbCrLf) текущей строки
                s_Buf = Mid(s_Buf, l_Pozic_RR + 2) : Dim i As Integer = InStr(s_Buf, vbCrLf)
                ' Skipping two characters drops the CRLF so the line starts at the row number; it
                ' is then cut at the next line break, or runs to the end of the buffer on the last
                ' line.
                If i > 0 Then

                    '--- Номер данных из строки
                    s_Buf = s_Buf.Substring(0, i - 1).Trim
                End If

                '---- Обрезание строки по i_Gr-й запятой
                f_DDD = f_DDD_(s_Buf, i_Gr)


            End If
            ' An empty result from f_DDD_, or no matching row, is reported as "0", which keeps "-"
            ' reserved for a missing file.
            If Len(f_DDD) = 0 Then f_DDD = "0"
        Else
            f_DDD = "-"
        End If

    End Function
End Class
