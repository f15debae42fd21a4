' Loads a statistical text file whose name carries a form code, a form identifier and a YYMM
' period, then checks and saves its data and builds HTML error protocols. TXT_Load takes the file
' name apart and hands the pieces to TXT_Load_. TXT_Load_ finds the catalogued base period, reads
' the data, optionally decodes it, verifies it and writes it out. XLS_V_Log_ runs the
' control-formula script for one section. The HTML helpers, the mail and browser helpers and the
' period helpers serve that chain. Most functions return True on failure and False on success.
Imports System.IO

Partial Public Class Stat_LoadDD
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True when the file is missing or when TXT_Load_ reports a failure. Only the name
    ''' after the last slash or backslash is parsed, so directory names with underscores do not
    ''' affect the pieces.
    ''' </summary>
    Public Function TXT_Load(ByVal s_Mail_Adr As String, ByVal s_File As String, ByRef a_Form() As Object, ByRef a_Cnf() As Object, _
                             ByRef o_Node As Windows.Forms.TreeNode, ByVal s_File_SLOG As String) As Boolean
        Dim Bad As Boolean
        Dim s_Cod As String
        Dim s_YYMM As String
        Dim s_FFF As String
        Dim i1 As Integer
        Dim s As String

        s = s_File
        If IO.File.Exists(s_File) Then
            If Not Bad Then
                i1 = s.LastIndexOfAny("\/".ToCharArray)
                s = s.Substring(i1 + 1)
                i1 = s.IndexOf("_")
                s_YYMM = ""
                ' The text before the first underscore is the form code, and the rest of the name
                ' is carried on in s_YYMM for the next split.
                s_Cod = F_Str(s, "_", s_YYMM) 'код формы
                ' Val turns the code into a number, so leading zeros are dropped: "0601" becomes
                ' 601, and that is stored back as "601".
                s_Cod = Val(s_Cod)

                i1 = s_YYMM.IndexOf("_")
                s = s_YYMM
                ' The second underscore-separated piece is the form identifier, and what follows
                ' it is left in s_YYMM.
                s_FFF = F_Str(s, "_", s_YYMM)
                s_FFF = s_FFF.Trim
                ' Only the first four characters are kept as YYMM. For a remainder such as
                ' "0503.txt" this gives "0503" and drops the extension.
                s_YYMM = Mid(s_YYMM, 1, 4)

                '--- обработка в зависимости от формы
                Bad = TXT_Load_(s_Mail_Adr, s_File, a_Form, a_Cnf, s_Cod, s_FFF, s_YYMM, o_Node, s_File_SLOG)
            End If
        Else
            MsgBox("Файл не найден !!!", MsgBoxStyle.Critical, s_File)
            Bad = True
        End If
        Return Bad
    End Function

    ''' <summary>
    ''' Sends the text of an HTML protocol file as the body of a message, through the late-bound
    ''' mail object held in STAT.g_Mail. The subject is built as code_form_YYMM plus a suffix. When
    ''' s_Mail_Adr is Nothing, the file is still read but nothing is sent. A send error is shown in
    ''' a message box and does not change the returned value.
    ''' </summary>
    Private Function F_MAIL_OUT(ByVal s_Mail_Adr As String, ByVal s_File_HTM As String, ByVal s_Cod As String, ByVal s_FFF As String, ByVal s_YYMM As String) As Boolean
        Dim Bad As Boolean = False
        Dim a_Mail, s_Mail As String
        Dim Mail, m_Mess

        '--- прочитать файл
        a_Mail = IO.File.ReadAllText(s_File_HTM, System.Text.Encoding.Default)
        ' Mail and m_Mess are declared without a type, so they are Object and every member call on
        ' them is resolved at run time.
        Mail = Nothing
        m_Mess = Nothing

        '--- письмо
        If Not IsNothing(s_Mail_Adr) Then
            s_Mail = s_Cod & "_" & s_FFF & "_" & s_YYMM
            Mail = STAT.g_Mail
            m_Mess = Mail.createitem(0)
            m_Mess.subject = s_Mail & " - протокол ошибок"
            m_Mess.htmlbody = a_Mail
            m_Mess.To = s_Mail_Adr
            Try
                m_Mess.send()
            Catch er As Exception
                MsgBox(er.Message, MsgBoxStyle.Critical, "Ошибка при отправлении письма !!!")
            End Try

        End If

        Return Bad
    End Function

    ''' <summary>
    ''' With an empty path, GetObject starts a new Internet Explorer automation instance. The
    ''' instance is made visible and then opened on s_File. Returns True if any of these COM steps
    ''' throws.
    ''' </summary>
    Private Function o_IE_navigate(ByVal s_File As String) As Boolean
        Dim Bad As Boolean = False
        Dim oIE As Object = Nothing

        Try
            oIE = GetObject("", "InternetExplorer.application")
            If Not oIE.Visible Then oIE.Visible = True
            oIE.navigate(s_File)

        Catch er As Exception
            MsgBox("Ошибка при запуске Internet Explorer !!!" & vbNewLine & vbNewLine & er.Message, MsgBoxStyle.Critical, s_File)
            Bad = True
        End Try
        Return Bad
    End Function

    ''' <summary>
    ''' Builds the full HTML log page. a_Inf_All holds one entry per group, and each entry is a
    ''' pair. Element 0 of the pair is the group heading. Element 1 is an array of messages, and
    ''' each message is a pair of a title and a string array of detail lines. When a_Inf_All is
    ''' Nothing, the page only says there are no errors.
    ''' </summary>
    Private Function Log_Write_HTM(ByVal a_Inf_All() As Object, ByVal a_NotNum() As String, ByVal ss As String) As String
        Dim Bad As Boolean = False
        Dim i_Knd, i1, i_RR As Integer
        Dim a_Mess() As Object
        Dim a_Txt() As String
        Dim s_Txt, s_Mess As String

        s_Txt = "" 'init 

        '**** --- создать заголовок HTM
        s_Txt = Head_HTM("Логический контроль. " & ss, "", a_NotNum)

        '*** добавить ошибки
        If IsNothing(a_Inf_All) Then
            s_Txt &= "<p> НЕТ_ОШИБОК!!! </p>" & vbNewLine
        Else
            For i_Knd = 0 To a_Inf_All.GetUpperBound(0)
                s_Txt &= "<tr>" & vbNewLine
                ' A row of asterisks separates the groups visually inside the one-column table
                ' opened by Head_HTM.
                s_Txt &= "<td><b>" & "****************************************************" & "</b></td>"
                s_Txt &= "</tr>" & vbNewLine
                s_Txt &= "<tr>" & vbNewLine
                s_Mess = a_Inf_All(i_Knd)(0)
                s_Txt &= "<td><b>" & (s_Mess) & "</b></td>"
                s_Txt &= "</tr>" & vbNewLine
                a_Mess = a_Inf_All(i_Knd)(1)
                For i1 = 0 To a_Mess.GetUpperBound(0)
                    s_Txt &= "<tr>" & vbNewLine
                    a_Txt = a_Mess(i1)(1)
                    s_Mess = ""
                    If Not IsNothing(a_Txt) Then
                        For i_RR = 0 To a_Txt.GetUpperBound(0)
                            s_Mess &= "<p>" & a_Txt(i_RR) & "</p>"
                        Next
                        ' These replacements shorten the row and column abbreviations, but only in
                        ' the detail lines. The message titles keep their original text.
                        s_Mess = s_Mess.Replace("стр.", "с.")
                        s_Mess = s_Mess.Replace("гр.", "г.")
                    End If
                    s_Txt &= "<td>" & "<p><b><i>" & a_Mess(i1)(0) & "</b></i></p>" & s_Mess & "</td>"
                    s_Txt &= "</tr>" & vbNewLine

                Next
            Next

        End If
        ' These tags close the table and the page. That is why Head_HTM leaves its table open.
        s_Txt &= "</table>" & vbNewLine & "</font>" & vbNewLine & "</center>" & vbNewLine & "</body>" & vbNewLine & "</html>" & vbNewLine

        Return s_Txt
    End Function

    ''' <summary>
    ''' Returns the page head and opens the one-column table. The first table row lists the
    ''' non-numeric values, depending on the STAT_WIN settings in STAT.g_A_CNF. NOT_V_DIGIT or
    ''' V_DIGIT suppresses the list. Without either setting, the list is printed by default. The
    ''' incoming ss is ignored, because the parameter is only used as the build buffer.
    ''' </summary>
    Private Function Head_HTM(ByVal s_Title As String, ByVal ss As String, ByVal a_NotNum() As String) As String
        Dim i As Integer
        Dim s_NotNum As String = ""

        If In_A_Cnf(STAT.g_A_CNF, "NOT_V_DIGIT", "STAT_WIN") Then
            '***** не определять нечисловые данные
        Else
            If Not In_A_Cnf(STAT.g_A_CNF, "V_DIGIT", "STAT_WIN") Then
                '***** определять нечисловые данные по умолчанию
                If Not IsNothing(a_NotNum) Then
                    ' Element 0 of a_NotNum is never printed, so the list starts at index 1. An
                    ' array of three elements gives two paragraphs, and an array of one element
                    ' gives an empty cell.
                    If a_NotNum.Length > 1 Then
                        s_NotNum = "<p> НЕЧИСЛОВЫЕ ДАННЫЕ : </p>"
                        For i = 1 To a_NotNum.Length - 1
                            s_NotNum &= "<p>" & a_NotNum(i) & "</p>"
                        Next
                    End If
                End If
            Else
                '***** не определять нечисловые данные
            End If
        End If


        ss = "<html>" & vbNewLine _
            & "<head>" & vbNewLine _
            & "<title>" & vbNewLine & s_Title & vbNewLine & "</title>" & vbNewLine _
            & "</head>" & vbNewLine _
            & "<body>" & vbNewLine _
            & "<font face='Arial, Helvetica'>" & vbNewLine _
            & "<p aline= center><b>" & s_Title & "</b><br>" & vbNewLine _
            & "</font>" & vbNewLine _
            & "<hr>" & vbNewLine _
            & "<font face='Courier New, Courier', charset=204>" & vbNewLine _
            & "<table border>" & vbNewLine _
            & "<tr>" & vbNewLine _
            & "<td><b>" & s_NotNum & "</b></td></tr>" & vbNewLine

        Return ss
    End Function

    ''' <summary>
    ''' Runs the processing chain for one parsed file. It finds the base period for the form, reads
    ''' the file into a_DD_Sav with Txt_F_DD, decodes it if V_DEC is configured, verifies it with
    ''' XLS_V_DD and, only if verification succeeds, writes it with XLS_Write_DD. Each step runs
    ''' only when the previous one returned False.
    ''' </summary>
    Public Function TXT_Load_(ByVal s_Mail_Adr As String, ByVal s_File As String, ByRef a_Form() As Object, ByRef a_Cnf() As Object, _
                             ByVal s_Cod As String, ByVal s_FFF As String, ByVal s_YYMM As String, _
                             ByRef o_Node As Windows.Forms.TreeNode, ByVal s_File_SLOG As String) As Boolean
        Dim Bad As Boolean
        Dim a_Inf() As Object = Nothing ' information
        Dim s_YYYY As String
        Dim a_DD_Sav() As Object 'Save data
        Dim a_Chk() As Boolean
        Dim a_Res(), a_Res_All() As Object
        Dim b_Chk As Boolean
        Dim i1 As Integer
        Dim b_Form As Boolean
        Dim sBasePer As String
        Dim s_Dir_Source As String

        '*** проверка на наличие формы

        s_YYYY = IIf((s_YYMM > "50"), "19" & s_YYMM.Substring(0, 2), "20" & s_YYMM.Substring(0, 2))
        sBasePer = ""
        ' The month is the part of YYMM after the first two characters. sBasePer is filled only
        ' when the form is catalogued for that year and month.
        b_Form = Found_BasePer(a_Form, s_YYYY, s_YYMM.Substring(2), s_FFF, sBasePer)

        If b_Form Then

            '--- корректировать путь к файлу источника
            s_Dir_Source = F_Dir(a_Cnf, "FORM") & "\" & sBasePer.Substring(0, 4) & "_" & sBasePer.Substring(sBasePer.Length - 2, 2) & "." & s_FFF

            a_DD_Sav = Nothing
            Bad = Txt_F_DD(s_File, a_DD_Sav, s_Cod, s_FFF, s_YYMM)
            If Not Bad Then

                '--- обработать
                a_Chk = Nothing
                a_Res = Nothing
                a_Res_All = Nothing
                b_Chk = False

                '--- декодирование
                If In_A_Cnf(STAT.g_A_CNF, "V_DEC", "STAT_WIN") Then
                    '--- прочитать декодированные файлы
                    For i1 = 0 To a_DD_Sav.GetUpperBound(0)
                        a_Inf = Nothing ' не нужна настройка стат.
                        ' Each decoded section is numbered from 1, matching the 1-based section
                        ' numbers used elsewhere, such as i_RR in XLS_V_Log_. a_Inf is reset
                        ' first, so no statistics settings are passed in.
                        F__A_Dec(a_DD_Sav(i1), a_Inf, i1 + 1, s_FFF, sBasePer)
                    Next

                End If

                Bad = XLS_V_DD(s_Mail_Adr, a_Cnf, a_Form, a_DD_Sav, s_FFF, sBasePer, s_Cod, s_YYMM, a_Chk, b_Chk, a_Res, a_Res_All, s_File_SLOG)

                '--- запись данных в SLOG
                If Not Bad Then Bad = XLS_Write_DD(a_Cnf, a_DD_Sav, s_Cod, s_FFF, s_YYMM.Substring(0, 2), s_YYMM.Substring(s_YYMM.Length - 2, 2), a_Chk)

            End If

        Else
            MsgBox("Форма не каталогизирована для данного отчетного периода !!!", MsgBoxStyle.Critical, s_FFF)
            Bad = True
        End If

        Return Bad
    End Function

    ''' <summary>
    ''' Builds a sum over the 1-based rows i1 to i2 of the 1-based column i_Gr. Each step passes the
    ''' running expression plus the next cell to Script_Summ. For i1=2 and i2=4, it starts from
    ''' a_DD(1)(g), then adds a_DD(2)(g), then a_DD(3)(g). When i2 is not greater than i1, only the
    ''' first cell is returned.
    ''' </summary>
    Private Function Summ_S(ByVal a_DD() As Object, ByVal i1 As Integer, ByVal i2 As Integer, ByVal i_Gr As Integer) As String
        Dim ss As String
        Dim i As Integer

        i = 0 'Init

        ss = a_DD(i1 - 1)(i_Gr - 1)

        For i = i1 + 1 To i2
            ss = Script_Summ(ss & "+" & a_DD(i - 1)(i_Gr - 1))
        Next

        Return ss
    End Function

    Private Function Add_Log_Zero_(ByVal s_File_Zero As String, ByRef a_Txt() As String, ByVal a_DD() As Object) As Boolean
        Dim Bad As Boolean = False
        Dim a_Zero() As String
        Dim s_Txt, s_Link, s_RR As String
        Dim a_Sud() As Object
        Dim c_Sud As Char
        Dim i, j, i_Len_Sud, i_Len_Sud1 As Integer

        s_Txt = "" 'Init

        '--- формирование строки
        s_Link = F_Link_RR(a_Txt(0), s_File_Zero)

        '--- считать
        a_Zero = Nothing
        a_Sud = Nothing
        '-судебные
        i_Len_Sud1 = a_DD.Length
        a_Sud = a_DD(0)
        i_Len_Sud = a_Sud.Length
        a_Zero = System.IO.File.ReadAllLines(s_File_Zero, System.Text.Encoding.Default)
        ' No control block is produced when the mask file is empty or no link was found. The link
        ' is empty only when the script text splits into no lines.
        If a_Zero.Length > 0 And s_Link.Length > 0 Then
            s_Txt = "// контроль нулевых значений" & vbNewLine
            For i = 0 To a_Zero.Length - 1
                If i >= i_Len_Sud1 Then
                    Exit For
                End If


                s_RR = a_Zero(i)

                If s_RR.Length > 0 Then
                    '---цикл по строке
                    For j = 0 To s_RR.Length - 1
                        c_Sud = s_RR.Substring(j, 1)
                        If c_Sud = "0" AndAlso j < i_Len_Sud Then
                            s_Txt &= s_Link & "\" & CStr(i + 1) & "\" & CStr(j + 1) & "= 0" & vbNewLine
                        End If
                    Next


                End If

            Next

        End If

        ' The block is appended only when at least its heading was written, so the script is left
        ' untouched when nothing applies.
        If s_Txt.Length > 0 Then
            A_AddS(a_Txt, s_Txt)
        End If


        Return Bad
    End Function


    ''' <summary>
    ''' Finds the label of the script line that matches the given file. The file's code is the part
    ''' of its name before "_". Its group is the second dot-separated piece after that, and it must
    ''' be a two-digit number above zero. A script line qualifies when it has a label before a colon
    ''' and, before any "//", the text "code group". Returns "1" when no line matches, and an empty
    ''' string when the text has no lines.
    ''' </summary>
    Private Function F_Link_RR(ByVal s_Txt As String, ByVal s_File As String) As String
        Dim Bad As Boolean = False
        Dim s_Link, s_RR As String

        '--- Привязать раздел
        Dim a_Txt() As String
        Dim c_Txt() As String
        Dim sT As String
        Dim sT_File, sT_RR, sT1, sT_Cod, sT_Num, sT_Gr As String
        Dim i As Integer

        s_RR = ""
        s_Link = ""
        '---
        a_Txt = Nothing
        Txt_Split(a_Txt, s_Txt, vbNewLine)
        If a_Txt.Length > 0 Then
            s_File = s_File.Substring(s_File.LastIndexOfAny("\/".ToCharArray) + 1)
            For i = 0 To a_Txt.Length - 1
                '--- отдельная строка
                sT1 = a_Txt(i).Trim
                ' A colon at position 0 does not count, so only a line with a non-empty label
                ' before the colon is considered.
                If sT1.IndexOf(":") > 0 Then
                    ' == Есть признак
                    sT_File = ""
                    sT_RR = ""
                    s_Link = F_Str(sT1, ":", sT_RR)
                    sT1 = sT_RR
                    If sT1.Length > 0 Then
                        ' -- есть рабочая строка
                        sT_Cod = F_Str(s_File, "_", sT_File)
                        c_Txt = sT_File.Split(".")

                        If c_Txt.Length > 1 Then
                            sT = c_Txt(1)
                            If IsNumeric(sT) AndAlso (CInt(sT) > 0 And sT.Length = 2) Then
                                ' Appending "//" makes sure the delimiter exists, so the split
                                ' below always has text before it even when the line has no
                                ' trailing comment.
                                sT_RR = sT_RR & "//"
                                sT_RR = F_Str(sT_RR, "//", sT_File)
                                sT_RR = sT_RR.Trim
                                If sT_RR.Length > 0 Then
                                    sT_Gr = ""
                                    sT_Num = F_Str(sT_RR, " ", sT_Gr)
                                    ' Both parts must match exactly as text. A script line "0601
                                    ' 3" therefore does not match a file whose group is "03".
                                    If sT_Num = sT_Cod And sT_Gr = sT Then
                                        s_RR = s_Link.Trim
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

            Next

            If s_RR.Length = 0 Then
                s_RR = "1"
            End If

        End If
        Return s_RR
    End Function

    ''' <summary>
    ''' Runs the control script for section i_RR. Log_A_Txt prepares the script lines. F_A_Sel
    ''' builds a_Verif_All, the list of data sets for earlier periods. Entries without data add a
    ''' warning to a_Inf_All. Range checks and group substitutions follow. Finally each "//" formula
    ''' block is evaluated by XLS_F_Log in order, and the run stops at the first failure.
    ''' </summary>
    Private Function XLS_V_Log_(ByRef a_Inf_All() As Object, ByRef a_Info() As Object, ByVal i_RR As Integer, ByVal s_File As String, _
                               ByRef a_Cnf() As Object, ByRef a_Form() As Object, ByRef a_DD() As Object, ByVal s_FFF As String, ByVal s_BasePer As String, _
                               ByVal s_Cod As String, ByVal s_YYMM As String, ByVal s_File_SLOG As String) As Boolean
        Dim Bad As Boolean
        Dim a_Verif_All() As Object = Nothing ' информаторы
        Dim a_Verif() As Object
        Dim a_Inf_Res() As String ' информаторы
        Dim a_Txt() As String = Nothing ' файл скрипт
        Dim i As Integer
        Dim s As String
        Dim a_Mess() As Object
        Dim j_Mess As Object = Nothing

        '**** --- перфекционируем a_Txt
        Bad = Log_A_Txt(a_Txt, s_File, s_FFF, N_Char(i_RR), s_YYMM)

        '**** --- дешифруем строки в массивы входных данных
        If Not Bad Then
            Bad = F_A_Sel(s_Cod, a_Verif_All, a_DD, a_Txt, a_Cnf, a_Form, s_FFF, i_RR, s_BasePer, s_YYMM)
            ' a_Verif_All - массив ПП для формирования кумулятивных сумм за различные периоды
            For i = 0 To a_Verif_All.GetUpperBound(0)
                a_Verif = Nothing
                a_Mess = Nothing
                a_Inf_Res = Nothing
                ' Element 3 holds the loaded data. When it is Nothing, a warning group is added
                ' instead of the data being prepared for the formulas.
                If IsNothing(a_Verif_All(i)(3)) Then
                    ' -- Сообщить : Отсутствуют данные
                    ReDim a_Mess(0 To 1)
                    ' The period is cut from element 2 by dropping its last four characters and
                    ' keeping the last four of what remains. A value ending in "0503.xls" gives
                    ' "0503".
                    s = a_Verif_All(i)(2) : s = s.Substring(0, s.Length - 4) : s = s.Substring(s.Length - 4)
                    a_Mess(0) = "Отсутствуют данные : " & a_Verif_All(i)(4) & " за период " & s
                    a_Mess(1) = a_Inf_Res
                    A_AddOO(a_Verif, a_Mess)
                    ReDim a_Mess(0 To 1)
                    a_Mess(0) = "ВНИМАНИЕ !!!"
                    a_Mess(1) = a_Verif
                    A_AddOO(a_Inf_All, a_Mess)

                Else
                    F_Str_Alt(a_Verif_All(i), j_Mess)

                End If

            Next


            If Not Bad Then
                '**** --- 11_12 проверяем попадают ли И в нужные диапазон строк
                Bad = V_SG_Diap(a_Txt, a_DD(i_RR - 1), i_RR)

                '**** --- 01_10 проверяем наличие смесей  и групподстановок
                If Not Bad Then
                    Bad = Podst_SG(a_Txt)

                    '**** --- 02_02 Интерпретация разделов
                    If Not Bad Then
                        '-- блоки контрольных формул
                        If Not Bad Then
                            For i = 0 To a_Txt.GetUpperBound(0)

                                s = a_Txt(i).Trim
                                If s.Length > 0 Then
                                    ' A formula block starts with "//". Any other non-empty line
                                    ' must contain a colon, or the whole run stops with a message.
                                    If s.StartsWith("//") Then
                                        ' -- блоки формул
                                        ' ПЕРВЫЙ ТЕСТ
                                        If s.IndexOf("OLD(") > 0 Then
                                            ' -- подстановка ОЛД
                                            Podst_Old(s_Cod, s, a_Form, a_Verif_All)
                                            ' The substituted text is written back so that
                                            ' XLS_F_Log, which reads a_Txt by index, sees the
                                            ' replaced values. OLD is replaced before OST.
                                            a_Txt(i) = s
                                        End If
                                        ' ВТОРОЙ ТЕСТ
                                        If s.IndexOf("OST(") > 0 Then
                                            ' -- подстановка ОСТ
                                            Podst_Ost(s_Cod, s, a_Form, a_Verif_All)
                                            a_Txt(i) = s
                                        End If

                                        Bad = XLS_F_Log(j_Mess, a_Info, a_Txt, i, i_RR, s_File, a_Cnf, a_Form, a_DD, _
                                            s_FFF, s_BasePer, s_Cod, s_YYMM, a_Verif_All, s_File_SLOG)
                                        If Bad Then
                                            Exit For
                                        End If
                                    Else

                                        ' -- должен быть комментарий, иначе вместо формулы изобразили текст,
                                        ' или забыли //пихнуть.
                                        If s.IndexOf(":") = -1 Then
                                            '--- *** Диагностика 
                                            If s.IndexOf(vbNewLine) > 0 Then
                                                ' Only the first physical line is shown as the
                                                ' message box title, so long blocks stay readable.
                                                s = s.Substring(0, s.IndexOf(vbNewLine))
                                            End If
                                            MsgBox("В блоке формул отсутствует комментарий !!!", MsgBoxStyle.Critical, s)
                                            Bad = True
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next


                            If IsNothing(a_Info) AndAlso s_File_SLOG.Length = 0 Then
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return Bad
    End Function

    ''' <summary>
    ''' Returns how many reporting periods a year has, taken from the first catalogue row whose code
    ''' and base period match. It also sets i_Delta to the number of months per period: 1 gives 12,
    ''' 2 gives 6, 4 gives 3 and 12 gives 1. When no row matches, it returns 0. For any other value,
    ''' i_Delta is left as passed.
    ''' </summary>
    Private Function F_i_Period(ByVal a_Form() As Object, ByVal s_FFF As String, ByVal s_BasePer As String, ByRef i_Delta As Integer) As Integer
        Dim Bad As Boolean = False
        Dim i, i_Period As Integer

        i = 0 'Init
        i_Period = 0 'Init

        For i = 0 To a_Form.GetUpperBound(0)
            If a_Form(i)(STAT.i_FORM_COD) = s_FFF And a_Form(i)(STAT.i_FORM_BASE_PER) = s_BasePer Then
                i_Period = a_Form(i)(STAT.i_FORM_PERIOD)
                Exit For
            End If
        Next

        '**** --- период, базовый период, период приведения, интервал _time
        Select Case i_Period
            Case 1
                i_Delta = 12
            Case 2
                i_Delta = 6
            Case 4
                i_Delta = 3
            Case 12
                i_Delta = 1
        End Select


        Return i_Period
    End Function

    ''' <summary>
    ''' Splits i_Prev as YYYYMM, for example 200112 into "2001" and "12". It then looks up the
    ''' form's base period for that month and returns True when the form is not catalogued then or
    ''' when that base period differs from s_BasePer. The previous period's year, month and base
    ''' period are returned through the ByRef arguments.
    ''' </summary>
    Private Function Changed_Form(ByVal a_Form() As Object, ByVal s_FFF As String, ByVal s_BasePer As String, i_Prev As Integer, _
                                  ByRef s_YYYY_prev As String, ByRef s_MM_prev As String, ByRef s_BasePer_prev As String) As Boolean
        Dim Bad As Boolean = False
        Dim b_Form As Boolean

        '**** --- ф-ии Base_ PER
        s_YYYY_prev = CStr(i_Prev).Substring(0, 4)
        s_MM_prev = CStr(i_Prev).Substring(4)

        '--- проверка на наличие формы
        b_Form = Found_BasePer(a_Form, s_YYYY_prev, s_MM_prev, s_FFF, s_BasePer_prev)

        '--- сравниваем базовые периоды
        If b_Form Then
            If s_BasePer_prev <> s_BasePer Then
                Bad = True ' меняется форма и базовый период является другим
            Else
                ' с декабря по январь, с 2001 на 2002 год форма прежняя и базовый период прежний
            End If
        Else
            ' или с декабря по январь, с 2001 на 2002 год форма новая
            Bad = True
        End If
        Return Bad
    End Function
End Class
