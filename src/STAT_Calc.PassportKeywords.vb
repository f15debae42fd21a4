' Evaluates passport keywords for a statistics calculation. RANG( expressions are computed for
' every region and replaced by the current region's rank. SnGm references are resolved from block
' and column data before script evaluation. DEC/IND and NOT_CALC blocks become column records, and
' region templates or SHIF files expand or reload the region list. Calc2_MULTY_X runs a multi-step
' Excel export on a copy of the workbook that sits beside the passport, and V_All_Fix colours the
' month and year boxes from the passport text. Boolean results mostly mean an error occurred.
Option Strict Off
Option Explicit On
Partial Module STAT_Calc
    ''' <summary>
    ''' Ranks the current region (i_Cod) against all regions for each RANG(...) in aa, then rewrites
    ''' those lines of aa in place as "left = rank". a_DD_RANG is appended to: first it holds the
    ''' extracted expressions, then each is overwritten by its rank string in the same order.
    ''' Returns True when formula compilation or data loading fails, and the ranking loop stops at
    ''' that expression.
    ''' </summary>
    Private Function F_RANG2(ByVal i_Cod As Integer, ByRef a_DD_RANG() As String, ByVal a_Reg() As Object, _
ByVal aa() As String, ByRef a_Link() As Object, ByRef a_Form() As Object, ByVal s_YYYY As String, ByVal s_MM As String) As Boolean
        Dim a_Formul() As Object
        Dim a_Formul_I() As Object
        Dim i, j As Integer
        Dim s_Cod As String
        Dim a_DAT() As Object
        Dim a_DAT_I() As Object
        Dim a_X() As Double
        Dim a_DD() As Object
        Dim s_Formul_I As String
        Dim a_Not_Calc() As String
        Dim s_Val As String
        Dim s_Val1 As String
        Dim Err_ As Boolean
        Err_ = False
        s_Cod = i_Cod.ToString
        ' One formula record sized up to the NOT_CALC slot; the same array is refilled for every
        ' RANG expression and each time wrapped in fresh a_DD and a_Formul lists.
        ReDim a_Formul_I(STAT_Cod.i_FORMUL_NOTCALC)
        a_Formul = Nothing
        a_DD = Nothing
        a_DAT_I = Nothing
        a_X = Nothing
        a_DAT = Nothing
        a_Not_Calc = Nothing
        s_Val1 = ""
        For i = 0 To aa.GetUpperBound(0)
            s_Formul_I = aa(i)
            s_Val = ""
            ' F_Str leaves the text after RANG( in s_Val; dropping the last character of the
            ' trimmed tail removes the closing parenthesis when the expression ends the line.
            s_Formul_I = STAT_Cod.F_Str(s_Formul_I, "RANG(", s_Val)
            s_Val = s_Val.Trim
            If s_Val.Length > 0 Then
                s_Val = s_Val.Substring(0, s_Val.Length - 1)
                STAT_Cod.A_AddS(a_DD_RANG, s_Val)
            End If
        Next i
        If Not IsNothing(a_DD_RANG) Then
            For i = 0 To a_DD_RANG.GetUpperBound(0)
                s_Formul_I = a_DD_RANG(i)
                a_Formul = Nothing
                a_DD = Nothing
                ' The expression is compiled as a one-formula list numbered 1 with an empty
                ' NOT_CALC list, so F_A_Calc and F_DD treat it like an ordinary passport formula.
                a_Formul_I(STAT_Cod.i_FORMUL_N) = "1"
                a_Formul_I(STAT_Cod.i_FORMUL_FORMULA) = s_Formul_I
                a_Formul_I(STAT_Cod.i_FORMUL_NOTCALC) = ""
                STAT_Cod.A_AddOO(a_DD, a_Formul_I)
                STAT_Cod.A_AddOO(a_Formul, a_DD)
                Err_ = F_A_Calc(STAT.g_A_Form, a_Formul, a_Link, a_Reg)
                If Err_ Then
                    Exit For
                End If
                a_DAT_I = Nothing
                ' F_A_DD_I prepares a_DAT_I for the regions, and F_DD fills it region by region
                ' from the DAT directory; the lookups below read column 1 as the region code and
                ' column 2 as the evaluated value.
                F_A_DD_I(a_DAT_I, a_Reg, 1)
                For j = 0 To a_Reg.GetUpperBound(0)
                    Err_ = F_DD(STAT_Cod.F_Dir(STAT.g_A_CNF, "DAT"), _
                    a_Formul(0), a_DAT_I, j, a_Reg(j)(0), a_DAT, "***", a_Not_Calc)
                    If Err_ Then
                        Exit For
                    End If
                Next j
                If Err_ Then
                    Exit For
                End If
                a_X = Nothing
                ' Only numeric results enter a_X, so a region whose value is not a number is left
                ' out of the ranking.
                For j = 0 To a_DAT_I.GetUpperBound(0)
                    s_Formul_I = a_DAT_I(j)(2) 'формируем массив значений графы 2 в  соответствие с отсортированными кодами региона
                    If STAT_Cod.Is_Digit(s_Formul_I) Then 'контроль на числа в массиве
                        If IsNothing(a_X) Then
                            ReDim a_X(0)
                            a_X(0) = s_Formul_I
                        Else
                            ReDim Preserve a_X(a_X.Length)
                            a_X(a_X.Length - 1) = s_Formul_I
                        End If
                    End If
                Next j
                ' No region produced a number, so the rank is 0.
                If IsNothing(a_X) Then
                    a_DD_RANG(i) = "0"
                    GoTo L_End1
                End If

                s_Val = "0"

                ' a_X is Double, so the sort is numeric and rank 1 goes to the smallest value.
                ' Example: values 7, 3 and 12 sort to 3, 7, 12, and a current region holding 12
                ' gets rank 3. The search stops at the first equal value, so ties share the lower
                ' rank.
                Array.Sort(a_X) 'сортируем значения массива по возрастанию
                For j = 0 To a_DAT_I.GetUpperBound(0) 'отыскиваем в массиве значение кВ-а
                    If a_DAT_I(j)(1) = s_Cod Then
                        s_Formul_I = a_DAT_I(j)(2)
                        Exit For
                    End If
                Next j
                ' If the current region's value is not numeric or is not met in a_X, the rank
                ' stays "0".
                If STAT_Cod.Is_Digit(s_Formul_I) Then 'контроль на числа в массиве
                    For j = 0 To a_X.GetUpperBound(0)
                        If a_X(j) = s_Formul_I Then
                            s_Val = CStr(j + 1)
                            Exit For
                        End If
                    Next j
                End If
                a_DD_RANG(i) = s_Val
L_End1:
            Next i
            ' Second pass: every line that holds RANG( is replaced by its left side, " = " and the
            ' next rank, so j walks a_DD_RANG in the order the first pass collected the
            ' expressions.
            j = 0
            For i = 0 To aa.GetUpperBound(0)
                s_Formul_I = aa(i)
                s_Val = ""
                s_Val1 = STAT_Cod.F_Str(s_Formul_I, "=", s_Val)
                ' The leading space keeps the text in front of RANG( non-empty when RANG( opens
                ' the right side, and that non-empty part is what the test below uses to mark a
                ' line as holding RANG(.
                s_Val = " " & s_Val
                s_Formul_I = STAT_Cod.F_Str(s_Val, "RANG(", s_Val)
                s_Val = s_Val.Trim
                If s_Formul_I.Length > 0 Then
                    s_Formul_I = s_Val1 & " = " & a_DD_RANG(j)
                    aa(i) = s_Formul_I
                    j = j + 1
                End If
            Next i
        End If
        Return Err_
    End Function
    ''' <summary>
    ''' Substitutes every SnGm reference in s_Formul with the value of column m in block n of a_DD
    ''' (element m+1 of block n-1), evaluates the result with DD_ScriptControlEval and returns it
    ''' with dots turned into commas. A reference without G uses i_Gr, and each explicit G
    ''' overwrites i_Gr, so a later bare Sn reuses the last column. A malformed or out-of-range
    ''' reference returns "-"; Err_ is set but not returned.
    ''' </summary>
    Private Function F_DD_SnGn(ByVal a_DD() As Object, ByVal s_Formul As String, ByVal i_Gr As Integer) As String
        ' вычисление формул типа 
        '   { S1G5 / S2G5 * 100 % - 100 % }

        Dim Err_ As Boolean
        Err_ = False
        Dim s_Val1 As String
        Dim s_Val2 As Char
        Dim j As Integer
        Dim j_Start, j_End As Integer
        Dim a_DD_Gr() As String
        j = -1
        j_Start = 0
        s_Val2 = ""

        Dim s_Formul1, s_Formul2, s_Formul3, s_Val, s_Val0 As String

        s_Val = ""
        s_Val1 = ""
        s_Formul3 = ""
        s_Val0 = ""
        Dim F_SnGn As String = "-"
        a_DD_Gr = Nothing
        s_Formul3 = s_Formul

' Each pass replaces the first S reference and restarts on prefix plus remaining text. Example:
' "S1G5/S2G5*100-100" with block 1 column 5 = 200 and block 2 column 5 = 100 becomes
' "200/S2G5*100-100", then "200/100*100-100", which evaluates to 100.
L_Init:
        s_Formul = s_Formul3 & s_Val0
L_Sn:
        ' Every capital S in the text is taken as the start of a block reference.
        j = s_Formul.IndexOf("S")
        If j >= 0 Then
            s_Formul3 = STAT_Cod.F_Str(s_Formul, "S", s_Val0)
            If s_Val0.Length > 0 Then 'определяем номер блока
                ' NN splits the leading block number off s_Val0 and leaves the rest of the text in
                ' s_Val0.
                s_Val = STAT_Cod.NN(s_Val0, s_Val0)
                If IsNumeric(s_Val) Then
                    s_Val1 = s_Val
                    If s_Val0.Length = 0 Then
                        s_Val0 = "G" & i_Gr
                    End If
                    s_Val2 = s_Val0.Substring(0, 1)
                    If s_Val2 = "G" Then
                        s_Val0 = s_Val0.Substring(1)
                        s_Val = STAT_Cod.NN(s_Val0, s_Val0)
                        If IsNumeric(s_Val) Then
                            i_Gr = s_Val
                            j_Start = Val(s_Val1)
                            ' Block numbers are 1-based and must not pass the end of a_DD; column
                            ' m is read from element m+1, so m+1 must lie inside the block array.
                            If j_Start <= a_DD.GetUpperBound(0) + 1 Then

                                a_DD_Gr = a_DD(j_Start - 1)
                                If i_Gr + 1 <= a_DD_Gr.Length - 1 Then
                                    ' When the reference ended the text, the formula is complete
                                    ' and is evaluated at once; otherwise the value is spliced
                                    ' into the prefix and the scan restarts on the rest.
                                    If s_Val0.Length = 0 Then
                                        s_Formul = s_Formul3 & a_DD_Gr(i_Gr + 1)
                                        F_SnGn = DD_ScriptControlEval(s_Formul)
                                        ' Dots become commas, so the result uses a comma as
                                        ' decimal separator.
                                        F_SnGn = F_SnGn.Replace(".", ",")
                                        GoTo L_Exit
                                    End If
                                    s_Formul3 = s_Formul3 & a_DD_Gr(i_Gr + 1)
                                    GoTo L_Init
                                End If
                                Err_ = True
                                GoTo L_Exit
                            End If
                            Err_ = True
                            GoTo L_Exit
                        End If
                        Err_ = True
                        GoTo L_Exit
                    End If
                    Err_ = True
                    GoTo L_Exit
                End If
                Err_ = True
                GoTo L_Exit
            End If
            Err_ = True
            GoTo L_Exit
        End If
        ' Reached when no S remains, either at the start or after all references were spliced in.
        F_SnGn = DD_ScriptControlEval(s_Formul)
        F_SnGn = F_SnGn.Replace(".", ",")
L_Exit:
        Return F_SnGn
    End Function
    ''' <summary>
    ''' Runs the MULTY_X report. It opens a working copy of the passport's workbook, then for each
    ''' of i_MULTY_X steps positions the sheets, calculates the step with Calc2_Step_I and writes it
    ''' with Write2multy_XLS. The year box text is restored on every path, and the copy is finished
    ''' with Wright_Rest and saved only when nothing failed. Returns True on a missing workbook or
    ''' any failure.
    ''' </summary>
    Private Function Calc2_MULTY_X(ByVal s_Txt As String, ByVal a_Reg() As Object, ByVal a_Form() As Object, _
    ByVal a_Cnf() As Object, ByRef a_Str() As Object, ByRef a_Link() As Object, ByVal s_File_Pasp As String, _
    ByVal s_Multy As String) As Boolean
        Dim xlApp As Object
        xlApp = CreateObject("Excel.Application") 'создание объект Application
        Dim xlBook As Object 'объявление переменной xlBook типа Workbook
        xlBook = Nothing 'инициализация переменной xlBook
        Dim xlSheet, xlSheet_M, xlSheet_T As Object 'объявление переменной xlSheet, xlSheet_M, xlSheet_T типа Worksheet
        xlSheet = Nothing 'инициализация переменной xlSheet
        xlSheet_M = Nothing 'инициализация переменной xlSheet_M
        xlSheet_T = Nothing 'инициализация переменной xlSheet_T

        Dim xlSheet_Star As Object
        xlSheet_Star = Nothing

        Dim Err_ As Boolean
        Dim s_Str As String
        Dim s_Str1 As String
        Dim i_Reg, i_MULTY_X, i, j, i_Start, i_Start_Reg, i_STEP, i_Step_X As Integer
        Dim a_Str_DEC() As Object
        Dim a_Str_IND() As Object
        Dim s_Val_MM_YYYY As String
        Dim a_Str_All() As String
        Dim a_TXT() As String
        Dim a_RUB() As Object
        Dim a_Formul() As Object
        Dim a_Cnf1() As Object
        Dim s_Val_Str() As Object
        Dim a_Paramsv() As Object
        Dim a_Texts() As String
        Dim a_Link_X() As Object
        Dim a_Gr_DEC() As Integer
        Dim a_Gr_IND() As Integer
        Dim a_Str_SHAPKA() As Object
        Dim a_DD_imja_file() As Object
        Dim a_imja_file() As String
        Dim a_Str_TITUL() As Object
        Dim s_File1 As String
        Dim s_File_EXL As String
        Dim s_File_EXL1 As String
        Dim s_Reg As String
        Err_ = False
        s_Reg = ""
        s_File_EXL1 = ""
        xlBook = Nothing 'инициализация переменной xlBook
        xlSheet_M = Nothing 'инициализация переменной xlSheet_M
        xlSheet_T = Nothing 'инициализация переменной xlSheet_T
        xlSheet_Star = Nothing
        ' Saved so it can be written back into STAT.Text_YYYY after the steps, whatever the
        ' outcome.
        s_Val_MM_YYYY = STAT.Text_YYYY.Text
        ' Plain MULTY_X is handled exactly as MULTY_X2.
        If s_Multy = "MULTY_X" Then
            s_Multy = "MULTY_X2"
        End If
        'определяем количество строк для сводных регионов mulity_x
        s_File_EXL = Microsoft.VisualBasic.Left(s_File_Pasp, (s_File_Pasp.Length - 3)) & "XLS"
        If IO.File.Exists(s_File_EXL) Then
            ' The workbook that is opened and later saved is the copy named in s_File_EXL1, not
            ' s_File_EXL.
            Err_ = Copy_TO_File1(s_File_EXL, s_File_EXL1)
            If Not Err_ Then
                Err_ = Open_XLS(s_File_EXL1, xlApp, xlBook, xlSheet)
            End If
            If Not Err_ Then
                If Microsoft.VisualBasic.Left(s_Multy, 7) = "MULTY_X" Then
                    ' If s_Multy does not start with MULTY_X, i_MULTY_X stays 0 and the step loop
                    ' does not run.
                    i_MULTY_X = STAT_Cod.NN_Back(s_Multy)
                End If

                i_Start = F_Col_Start(xlSheet, i_Start_Reg)
                Err_ = F__A_Str_All(a_Form, a_Str, a_Str_TITUL, a_Link, a_Str_All, a_Texts)
                ' And does not short-circuit, so V_Cod_Reg runs even when F__A_Str_All reported an
                ' error; a positive global region code then overrides the one V_Cod_Reg found.
                If (Not Err_) And (V_Cod_Reg(a_Str, a_Reg, i_Reg, a_Str_SHAPKA)) Then
                    If STAT.g_Cod_Reg > 0 Then
                        i_Reg = STAT.g_Cod_Reg
                    End If
                    F_Cod_S(STAT.g_a_Summ, a_Str_TITUL, i_Reg)

                    s_Reg = Name_Reg(a_Reg, i_Reg)

                    If Not Err_ Then
                        For i = 1 To i_MULTY_X
                            ' The first step lays out the sheets and returns i_STEP, which
                            ' F_Step_I and Calc2_Step_I use for every step.
                            If i = 1 Then
                                i_STEP = F_Step1(xlSheet, xlSheet_Star, xlSheet_M, xlSheet_T, i_Start, i_Start_Reg, i_Step_X, i_MULTY_X)
                            Else
                                F_Step_I(xlSheet, xlSheet_Star, xlSheet_T, i, i_Start, i_Start_Reg, i_STEP, i_Step_X)
                            End If
                            Err_ = Calc2_Step_I(s_Txt, i_STEP, a_Form, a_DD_imja_file, a_Reg, i_Reg)
                            If Err_ Then
                                Exit For
                            End If
                            Write2multy_XLS(xlSheet_T, a_DD_imja_file, i_Start, s_Reg)
                        Next i
                    End If
                End If
            End If
L_Final:
        Else
            MsgBox("Отсутствует файл" & vbCrLf & vbCrLf & s_File_EXL, MsgBoxStyle.Critical, "Запрос не выполняется !!!")
            Err_ = True
        End If
        ' The helper sheet is cleared on every path, including failures.
        If Not IsNothing(xlSheet_Star) Then
            xlSheet_Star.clear()
        End If
        STAT.Text_YYYY.Text = s_Val_MM_YYYY
        If Not Err_ Then
            Wright_Rest(xlSheet, s_Reg)
            If Not IsNothing(xlBook) Then
                xlBook.save()
            End If
        End If
        Return Err_
    End Function
    ''' <summary>
    ''' Reads the passport as upper-case text, normalises it with Del_All and SS_Replace, and
    ''' returns it in s_TXT with a trailing line break. If any line has a colon after its first
    ''' character but no FIX, the month and year boxes turn white. Otherwise they turn black, unless
    ''' the file name contains .LINK, in which case the colours stay unchanged. Always returns
    ''' False.
    ''' </summary>
    Public Function V_All_Fix(ByVal s_File As String, ByRef s_TXT As String) As Boolean
        Dim Err_ As Boolean
        Dim Err__ As Boolean
        Err_ = False
        Err__ = True
        Dim i As Integer
        Dim s_TXT1 As String
        Dim a_TXT() As String
        s_TXT1 = ""

        a_TXT = Nothing
        s_TXT = System.IO.File.ReadAllText(s_File, System.Text.Encoding.Default).ToUpper

        s_TXT = STAT_Cod.Del_All(s_TXT) & vbCrLf
        SS_Replace(s_TXT)
        STAT_Cod.Txt_Split(a_TXT, s_TXT, vbCrLf)
        For i = 0 To a_TXT.Length - 1
            s_TXT1 = a_TXT(i).ToUpper
            ' A colon at position 0 does not count.
            If s_TXT1.IndexOf(":") > 0 Then
                If s_TXT1.IndexOf("FIX") = -1 Then
                    'в тексте имеются переменные, периодичность № отчета является произвольной
                    Err__ = False
                    Exit For
                End If
            End If
        Next i
        If Err__ Then
            If s_File.ToUpper.IndexOf(".LINK") = -1 Then
                STAT.Text_MM.BackColor = Color.Black
                STAT.Text_YYYY.BackColor = Color.Black
            End If
        Else
            STAT.Text_MM.BackColor = Color.White
            STAT.Text_YYYY.BackColor = Color.White
        End If

        Return Err_
    End Function
    ''' <summary>
    ''' Collects the codes that follow a NOT_CALC line, one bare number per line from aa(ii), and
    ''' stores them in the NOT_CALC slot of a_Formul_I. It stops at the first line that is not just
    ''' a number, leaving ii on it, or sets b_Exit when the list reaches the last line. Example:
    ''' with ii on "12" in NOT_CALC, 12, 15, DEC the slot gets 12 and 15 and ii ends on DEC.
    ''' </summary>
    Private Function Add_Not_Calc(ByVal aa() As String, ByRef ii As Integer, ByRef b_Exit As Boolean, ByRef a_Formul_I() As Object) As Boolean
        Dim Err_ As Boolean
        Dim a() As Object
        ReDim a(0)
        a(0) = 0
        Dim a_Not_Calc() As Object
        a_Not_Calc = Nothing
        Dim j As Integer
        Dim s_Val, s_Val1 As String
10:
        s_Val = aa(ii)
        s_Val1 = STAT_Cod.NN(s_Val, s_Val)
        ' A number starting with a digit but worth 0, such as 0 or 00, is reported, and the slot
        ' gets the one-element array {0}.
        If IsNumeric(Microsoft.VisualBasic.Left(s_Val1, 1)) And Microsoft.VisualBasic.Val(s_Val1) = 0 Then
            MsgBox("Не выделен код в блоке NOT_CALC -> " & aa(ii), _
            MsgBoxStyle.Critical, aa(ii))
            Err_ = True
            GoTo L_Exit
        End If
        ' Only a line that is wholly a number is taken; a number followed by other text ends the
        ' list without error.
        If IsNumeric(s_Val1) And s_Val.Length = 0 Then
            STAT_Cod.A_AddS(a_Not_Calc, s_Val1)
            If ii = aa.GetUpperBound(0) Then
                b_Exit = True
                GoTo L_Exit
            End If
            ii = ii + 1
            GoTo 10
        End If
L_Exit:
        ' If the first line was not a number, a_Not_Calc is still Nothing and that is what is
        ' stored.
        If Not Err_ Then
            a_Formul_I(STAT_Cod.i_FORMUL_NOTCALC) = a_Not_Calc
        Else
            a_Formul_I(STAT_Cod.i_FORMUL_NOTCALC) = a
        End If
        Return Err_
    End Function
    ''' <summary>
    ''' Looks for the КОД_РЕГИОНА placeholder in the passport lines and, when it is found, rewrites
    ''' the file s_File with one STR block per region. Lines before the first STR line stay in
    ''' front; after it, lines with = or the exact line DEC form the per-region template, and the
    ''' other lines follow all region blocks. Returns True when the placeholder was found, whether
    ''' or not a file was written.
    ''' </summary>
    Private Function Is_Cod_Reg(ByVal a_Reg() As Object, ByVal a_Cnf() As Object, ByRef a_Str() As String, ByVal s_File As String) As Boolean
        Dim Err_, Err_0 As Boolean
        Err_ = False
        Err_0 = False
        Dim i, j As Integer
        Dim s_Val_Str As String
        Dim s_Val_Col_Str As String = "код_региона"
        Dim s_Cod_Reg As String
        Dim s_TXT As String
        s_TXT = ""
        Dim a_2() As Object

        Dim a_Col() As String
        Dim a_Str_Cod As String() 'строки кодов специальные (1 позиция)
        Dim a_Str_ As String() 'все остальные строки 
        Dim a_s() As String 'временная переменная

        a_Col = Nothing
        a_Str_Cod = Nothing
        a_Str_ = Nothing
        s_Val_Col_Str = s_Val_Col_Str.ToUpper
        For i = 0 To a_Str.Length - 1 'поиск наличие кодов региона в паспорте счета
            s_Cod_Reg = a_Str(i)
            ' The placeholder must not open the line, and the loop stops at the first hit, so Err_
            ' ends True only if some line holds it.
            If s_Cod_Reg.IndexOf(s_Val_Col_Str) > 0 Then
                Err_ = True
                Exit For
            Else
                Err_ = False
            End If
        Next i
        If Err_ Then
            For i = 0 To a_Str.Length - 1
                s_Cod_Reg = a_Str(i)
                ' Existing STR lines are dropped here, because the blocks are renumbered below.
                If s_Cod_Reg.IndexOf("STR") = 0 Then
                    Err_0 = True 'выделяем строки перечисления регионов
                    GoTo 20
                Else
                    If Err_0 Then 'если строки региона изначально самые верхние то Err_0 не меняется

                        If s_Cod_Reg.IndexOf("=") > 0 Or s_Cod_Reg = "DEC" Then 'определение диапазона считается выполненным если существует переменная а=?
                            If s_Cod_Reg.Length > 0 Then
                                STAT_Cod.A_AddS(a_Col, s_Cod_Reg)
                            End If
                        Else
                            STAT_Cod.A_AddS(a_Str_, s_Cod_Reg) 'массив после карточки региона
                        End If
                    Else 'если строки региона НЕ изначально самые верхние 
                        STAT_Cod.A_AddS(a_Str_Cod, s_Cod_Reg) 'массив до карточки региона
                    End If

                End If

20:
            Next i

            If Not IsNothing(a_Col) Then

                s_Val_Col_Str = "код_региона".ToUpper

                ' Example: template lines X=КОД_РЕГИОНА and DEC with regions coded 45 and 46 give
                ' STR 1, X=45, DEC, STR 2, X=46, DEC, then the trailing lines. Only the upper-case
                ' placeholder is replaced.
                For i = 0 To a_Reg.GetUpperBound(0)
                    STAT_Cod.A_AddS(a_Str_Cod, "STR " & i + 1)
                    For j = 0 To a_Col.Length - 1
                        s_Cod_Reg = a_Col(j)
                        s_Cod_Reg = s_Cod_Reg.Replace(s_Val_Col_Str, a_Reg(i)(0))
                        STAT_Cod.A_AddS(a_Str_Cod, s_Cod_Reg)
                    Next j
                Next i
                If Not IsNothing(a_Str_) Then
                    For j = 0 To a_Str_.Length - 1
                        STAT_Cod.A_AddS(a_Str_Cod, a_Str_(j))
                    Next j
                End If
                For j = 0 To a_Str_Cod.Length - 1
                    s_TXT = s_TXT & a_Str_Cod(j) & vbCrLf
                Next j
                Try
                    ' The passport is overwritten with the default encoding; a write failure is
                    ' shown but does not change the return value.
                    System.IO.File.WriteAllText(s_File, s_TXT, System.Text.Encoding.Default)
                    MsgBox(s_File, MsgBoxStyle.Critical, "Паспорт счета сгенерирован !!!")
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Critical, "Ошибка при перезаписи паспорта счета !!!")
                End Try
            End If
        End If
        Return Err_
    End Function
    ''' <summary>
    ''' Parses the numbered lines after a DEC (i_Type 0) or RANG/IND (i_Type 1) keyword at a_Str(ii)
    ''' into records appended to a_Dec. In each record element 0 is the column, element 1 the value
    ''' and the last element the type. A line such as 3=2 gives column 3 and value 2. Parsing stops
    ''' at the first line not starting with a digit. Returns True on column 0 under DEC or when no
    ''' numbered line follows the keyword.
    ''' </summary>
    Private Function Add_A_DEC(ByRef a_Str() As String, ByRef ii As Integer, _
    ByVal i_Len As Integer, ByRef a_Dec() As Object, ByVal i_Type As Integer) As Boolean
        Dim Err_ As Boolean
        Dim a_Str_type() As Object
        ReDim a_Str_type(STAT_Cod.i_FORMUL_NOTCALC + 1) 'массив индексируемого массива DEC
        Dim a_Copy() As Integer
        ReDim a_Copy(0)
        Dim i As Integer
        Dim bExit As Boolean
        Dim s_Val As String
        Dim j, k As Integer
        ii = ii + 1 'переход к записи первого значения точности
        s_Val = a_Str(ii)
        If IsNumeric(Microsoft.VisualBasic.Left(s_Val, 1)) Then
            Do
                s_Val = a_Str(ii)
                s_Val = s_Val.Replace("=", " ") 'меняем все 
                'знаки равно на пробел, т е для детального парсинга записей
                s_Val = s_Val.Replace("  ", " ") 'меняем двойные пробелы на один символ
                If Not IsNumeric(Microsoft.VisualBasic.Left(s_Val, 1)) Then
                    ' DAT ends the block with ii stepped back, so ii stays on the last line read.
                    If s_Val <> "DAT" Then
                        Exit Do
                    Else
                        ii = ii - 1
                        Exit Do
                    End If
                End If
                j = Microsoft.VisualBasic.Val(STAT_Cod.NN(s_Val, s_Val)) 'номер 
                'блока и убираем номер (N ЕСЛИ n<10!!!)
                s_Val = s_Val.Trim
                ' Column 0 is an error only for DEC; for RANG/IND it is accepted.
                If j = 0 And i_Type = 0 Then
                    MsgBox("Нулевое значение номера графы в блоке определения точности вычислений", _
                    MsgBoxStyle.Critical, "ВНИМАНИЕ !!!")
                    Err_ = True
                    GoTo L_Exit
                End If
                ' A non-numeric value is reported but skipped, and parsing goes on without setting
                ' the error flag.
                If STAT_Cod.Is_Digit(s_Val) And s_Val.Length > 0 Then
                    k = s_Val
                    ReDim a_Str_type(STAT_Cod.i_FORMUL_NOTCALC + 1)
                    a_Str_type(0) = j 'номер графы
                    a_Str_type(1) = k
                    a_Str_type(STAT_Cod.i_FORMUL_NOTCALC + 1) = i_Type 'DEC=0 или IND=1
                    STAT_Cod.A_AddOO(a_Dec, a_Str_type) 'массив текстов, где ао(0)-номер графы, 
                    'ао(1)-значение точности
                ElseIf s_Val.Length > 0 Then
                    MsgBox("Нечисловое значение номера графы в блоке определения точности вычислений", _
                    MsgBoxStyle.Critical, a_Str(ii))
                End If
                ii = ii + 1 'номер следующей строки
                ' At the end of the list ii is put back on the last line.
                If ii > UBound(a_Str) Then
                    ii = ii - 1
                    Exit Do
                End If
                s_Val = a_Str(ii)
                ' The next line decides: NOT_CALC hands its following codes to Add_Not_Calc, RANG
                ' or IND ends the block with ii on that keyword, and any other word ends it with
                ' ii back on the last numbered line.
                If Not IsNumeric(Microsoft.VisualBasic.Left(s_Val, 1)) Then
                    'проверка - первый символ строки не численное значение
                    If a_Str(ii) = "NOT_CALC" Then
                        a_Copy(0) = 0
                        'Не вычислять 
                        If ii < a_Str.GetUpperBound(0) Then
                            ii = ii + 1
                            bExit = False
                            Err_ = Add_Not_Calc(a_Str, ii, bExit, a_Str_type)
                            ' When Add_Not_Calc stops on a later line, the loop goes round again
                            ' and the test at its top decides. On error the codes are replaced by
                            ' a_Copy, the one-element array {0}, before the last record of a_Dec
                            ' is replaced.
                            If Err_ Or bExit Then
                                If Err_ Then
                                    a_Str_type(STAT_Cod.i_FORMUL_NOTCALC) = a_Copy
                                End If
                                a_Dec(a_Dec.GetUpperBound(0)) = a_Str_type
                                Exit Do
                            End If
                        End If
                    ElseIf a_Str(ii) = "RANG" Or a_Str(ii) = "IND" Then
                        Exit Do
                    Else
                        ii = ii - 1
                        Exit Do
                    End If
                End If
            Loop
        Else
            If i_Type = 0 Then
                'Если i_type=0 это DEC
                'Если i_type=1 это IND
                MsgBox("После слова DEC не перечислена точность вычислений граф", _
                    MsgBoxStyle.Critical, "ВНИМАНИЕ !!!")
            Else
                MsgBox("После слова RANG (IND) не перечислены графы ранжирования (индексирования)", _
                    MsgBoxStyle.Critical, "ВНИМАНИЕ !!!")
            End If
            Err_ = True
        End If
L_Exit:
        Return Err_
    End Function

    ''' <summary>
    ''' If the text has a line starting with SHIF, the rest of that line names the file
    ''' SHIF&lt;rest&gt;.TXT in the SHIF directory, and when that file exists a_Reg is reloaded from
    ''' it by F_A_Reg. If loading fails, a_Reg gets back the array it held on entry and True is
    ''' returned. With no SHIF line or no file, a_Reg is untouched.
    ''' </summary>
    Public Function V_SHIF(ByVal s_Txt As String, ByRef a_Reg() As Object) As Boolean
        ' перезапись массива а_REG в файл шифратора
        Dim a_Reg_Copy() As Object
        Dim Err_ As Boolean = False
        Dim s_an As String = ""
        Dim s_File_SHIF As String = ""
        Dim s_SHIF As String = ""
        a_Reg_Copy = a_Reg
        ' The added line break gives the SHIF line an end even when it is the last line; SHIF on
        ' the very first line is never matched, since a preceding break is required.
        s_Txt = s_Txt & vbCrLf
        If s_Txt.IndexOf(vbCrLf & "SHIF") > 0 Then
            s_SHIF = STAT_Cod.F_Str(s_Txt, vbCrLf & "SHIF", s_an)
            s_SHIF = STAT_Cod.F_Str(s_an, vbCrLf, s_an)
            s_File_SHIF = STAT_Cod.F_Dir(STAT.g_A_CNF, "SHIF") & "\SHIF" & s_SHIF & ".TXT"
            If System.IO.File.Exists(s_File_SHIF) Then
                a_Reg = Nothing
                Err_ = STAT_Cod.F_A_Reg(a_Reg, s_File_SHIF)
                If Err_ Then
                    a_Reg = a_Reg_Copy
                End If
            End If
        End If
        Return Err_
    End Function

End Module
