' Turns text exports of statistical forms into nested arrays and checks them before loading; it
' also writes control-rule text and lets the user manage import files in a tree view. Txt_F_DD
' splits a file into forms, sections and columns. Each form is appended to the caller's a_DD as an
' array of column arrays. F__A_Dec builds a decimals table and rounds or validates a_DD cells
' against it, using Empty_File_Dec to decide whether a Dec file should be read. Tree_View key and
' selection handlers and Load_Node act on the selected node, whose Tag holds a file path. The
' configuration in STAT.g_A_CNF is shared by all of them, and most Boolean functions return True
' to signal an error.
Partial Public Class Stat_LoadDD
    Inherits System.Windows.Forms.Form

#Region "Синтаксический разбор текстового файла"
    ''' <summary>
    ''' Returns True on failure and False when at least one form was parsed. Parsed forms are
    ''' appended to the ByRef a_DD, so anything already in it is kept, and on an early exit the
    ''' forms parsed before the error stay in a_DD.
    ''' </summary>
    Function Txt_F_DD _
            (ByVal s_File As String, _
             ByRef a_DD As Object(), _
             ByVal s_Cod As String, _
             ByVal s_FFF As String, _
             ByVal s_YYMM As String _
             ) As Boolean
        '-----------------------------------------------------------------------
        Txt_F_DD = False                                    '--- инициализация признака ошибки
        '---
        Dim s As String = IO.File.ReadAllText(s_File, System.Text.Encoding.Default)
        ' The whole file is cleaned first, then semicolons are removed, so a ';' can never reach a
        ' header or a column value.
        s = Del_All_(s)
        s = s.Replace(";", "")
        ' Each '!' starts a new form chunk, so any text before the first '!' forms a chunk of its
        ' own.
        Dim A_Str() As String = s.Split("!")                '--- Получаем массив клочков форм
        Dim s_Param As String                               '--- Тип формы
        Dim s_Cnt As String                                 '--- Содержимое 
        Dim A_Form_raz As String()                          '--- Массив разделов 
        Dim A_Strok As String()
        Dim Form_raz As Object()                            '--- Раздел формы
        Dim A_Form_stol As String()                         '--- Столбец раздела
        Dim Form_stol As Object()
        Dim A_Stol_sim As String()                          '--- Массив формы по символам
        '-----------------------------------------------------------------------
        Const Zero As Char = " "                      '--- Пробел
        Dim Razd_form As String                             '--- Номер раздела формы
        Dim Stolb As String                                 '--- Номер графы
        Dim i, j, k, I_Raz, I_Str, I_Gra As Integer     '--- Счетчик по всему содержимому
        Dim s_l As String
        Dim A_Form_Zag() As String = Nothing                '--- Массив названий принятых заголовков
        '-----------------------------------------------------------------------
        For i = 0 To A_Str.GetUpperBound(0)
            s = A_Str(i)
            s_Cnt = ""
            ' As used here, F_Str returns the part before the first line break, which becomes the
            ' table name, and puts the rest into s_Cnt. Example: "F1" + newline + "1 5 6" gives
            ' header "F1" and content "1 5 6".
            s = F_Str(s, vbNewLine, s_Cnt)                  '--- Выделяем непустой заголовок и содержимое
            s_Param = s.Trim                                '--- Выделяем название таблицы
            ' A chunk with no body after its header line is skipped without error, including the
            ' leading chunk before the first '!'.
            If s_Cnt.Length > 0 Then
                ' Header parameters are checked against the file, code, form and period before any
                ' data from this chunk is kept; the first rejection stops the whole parse.
                If ERR_Param_Load(s_File, s_Param, s_Cod, s_FFF, s_YYMM) Then
                    Txt_F_DD = True
                    Exit For
                End If
                ' The same header appearing twice in one file counts as a repeated load and aborts
                ' parsing; headers are compared exactly, after Trim.
                If IsNothing(A_Form_Zag) = False Then
                    If Array.IndexOf(A_Form_Zag, s_Param) >= 0 Then
                        MsgBox("Попытка загрузки уже загруженных данных !!!", MsgBoxStyle.Critical, s_Param)
                        Txt_F_DD = True
                        Exit For
                    End If
                End If
                ' The header is recorded only after both checks pass, so only accepted headers are
                ' compared later.
                A_AddS(A_Form_Zag, s_Param)
                '---
                A_Form_raz = Nothing
                ' Each line of the body is one section of the form.
                Txt_Split(A_Form_raz, s_Cnt, vbNewLine)     '--- Выделяем разделы формы
                Form_raz = Nothing
                '---------------------------------
                For I_Raz = 0 To A_Form_raz.GetUpperBound(0)
                    s = A_Form_raz(I_Raz)
                    ' The first space-separated token of a section line is its section number. It
                    ' is checked for emptiness but not stored, so sections keep only their file
                    ' order.
                    s = F_Str(s, " ", s_Cnt)                '--- Выделяем раздел и содержимое
                    If s.Length > 0 Then
                        ' String.Split on a single space gives an empty element for every extra
                        ' space, so values must be separated by exactly one space. Example: "1 5
                        ' 6" yields section "1" with columns "5" and "6".
                        A_Form_stol = s_Cnt.Split(" ")          '--- Выделяем строки раздела - массив столбцов раздела
                        A_AddOS(Form_raz, A_Form_stol)          '--- Добавляем раздел в форму
                    End If
                Next
                '----------------------------------
                If IsNothing(Form_raz) = False Then             '--- Добавляем форму в таблицу
                    A_AddOO(a_DD, Form_raz)
                End If
                '---------------------------------
            End If
        Next
        '-----------------------------------------------------------------------
        If IsNothing(a_DD) Then
            ' The "no data" message is shown only if no earlier error already produced a message;
            ' either way the result is True.
            If Txt_F_DD = False Then MsgBox("Не выделены данные !!!", MsgBoxStyle.Critical, s_File)
            Txt_F_DD = True
        End If
        '-----------------------------------------------------------------------
    End Function
#End Region

#Region "Старое"
    ''' <summary>
    ''' Returns True when the file has no lines or every line is blank after Trim, and False as soon
    ''' as one line has visible text.
    ''' </summary>
    Private Function All_Zero(ByVal s_File_Zero As String) As Boolean
        Dim b_ret As Boolean = False
        Dim A_line As String() = IO.File.ReadAllLines(s_File_Zero, System.Text.Encoding.Default)
        If A_line.Length = 0 Then
            b_ret = True
        Else
            b_ret = True
            Dim i As Integer
            Dim s As String
            For i = 0 To A_line.Length - 1
                s = A_line(i).Trim
                If s.Length > 0 Then
                    b_ret = False
                    Exit For
                End If
            Next

        End If
        Return b_ret
    End Function
    '-----------------------------------------------------------------------------
    Function F__A_Dec(ByVal a_DD As Object(), ByVal a_Dec As Object(), ByVal i_RR As Integer, ByVal s_FFF As String, ByVal s_BasePer As String) As Boolean
        '-----------------------------------------------------------------------
        F__A_Dec = False
        '-----------------------------------------------------------------------
        Dim A_Gra As Object() = Nothing
        ' a_DD is taken as rows of cells, and its first row gives the column count for every row.
        ' a_Dec is filled here and read back below, while the changes to cells of a_DD reach the
        ' caller because the row arrays are shared by reference.
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim m_Str_LEN As Integer
        Dim m_Gra_LEN As Integer
        Dim s As String
        '-----------------------------------------------------------------------
        A_Gra = a_DD(0)
        m_Str_LEN = a_DD.Length                                 '--- Количество строк заполняемого раздела 
        m_Gra_LEN = A_Gra.Length                                ' --- Количество граф заполняемого раздела
        '-----------------------------------------------------------------------
        For i = 0 To m_Str_LEN - 1                              '--- Создаем Dec - таблицу
            ReDim A_Gra(m_Gra_LEN - 1)
            For j = 0 To m_Gra_LEN - 1
                A_Gra(j) = "0"
            Next
            A_AddOO(a_Dec, A_Gra)
        Next
        '-----------------------------------------------------------------------
        If Empty_File_Dec(s_FFF, N_Char(i_RR), s_BasePer) = False Then
            ' The Dec table is read only when the matching Dec file exists and has a non-blank
            ' line; otherwise the "0" defaults stay.
            STAT_VVOD.F_A_Dec(a_Dec, i_RR, m_Str_LEN, m_Gra_LEN, s_FFF, s_BasePer)  '--- Читаем Dec - таблицу
        End If
        '-----------------------------------------------------------------------
        If IsNothing(a_Dec) Then
            ' With the V_DEC setting present, cells are only validated, never changed. Without it,
            ' fractional cells are rounded.
            If In_A_Cnf(STAT.g_A_CNF, "V_DEC", "STAT_WIN") Then
                '--- тогда при отсутствии файла Dec контролируем целочисленность Dd
                For i = 0 To m_Str_LEN - 1
                    For j = 0 To m_Gra_LEN - 1
                        s = a_DD(i)(j)
                        ' A dot is turned into a comma, so a decimal value in either notation is
                        ' detected by the comma test that follows.
                        If s.IndexOf(".") >= 0 Then s = s.Replace(".", ",")
                        ' The first fractional cell stops the check. The message gives the
                        ' section, and the row and column counted from 1.
                        If s.IndexOf(",") >= 0 Then
                            MsgBox("Раздел " & i_RR & vbNewLine & _
                                   "строка " & i + 1 & ", графа " & j + 1, _
                                   MsgBoxStyle.Critical, _
                                   "Нецелочисленное данное !!!")
                            F__A_Dec = True
                            Exit For
                        End If
                    Next
                    ' Exit For above leaves only the column loop; this flag test also ends the row
                    ' loop.
                    If F__A_Dec Then Exit For
                Next
            Else
                '--- тогда округляем Dd до целых
                For i = 0 To m_Str_LEN - 1
                    For j = 0 To m_Gra_LEN - 1
                        s = a_DD(i)(j)
                        ' The same dot-to-comma change is made here, and IsNumeric and CDbl then
                        ' parse the comma form according to the current culture.
                        If s.IndexOf(".") >= 0 Then s = s.Replace(".", ",")
                        If s.IndexOf(",") >= 0 Then
                            If IsNumeric(s) Then
                                ' Math.Round with no digit count uses round-half-to-even, so "2.5"
                                ' becomes "2" and "3.5" becomes "4". The Double result is stored
                                ' back as a string.
                                s = Math.Round(CDbl(s))
                                a_DD(i)(j) = s
                            Else
                                MsgBox("Раздел " & i_RR & vbNewLine & _
                                       "строка " & i + 1 & ", графа " & j + 1, _
                                       MsgBoxStyle.Critical, _
                                       "Нечисловое данное !!!")
                                F__A_Dec = True
                                Exit For
                            End If
                        End If
                    Next
                    If F__A_Dec Then Exit For
                Next
            End If
            '---------------------------------------------------------------------------------------------------------------
        Else
            '--- если есть Dec - таблица, то округляем Dd согласно Dec - таблице
            If In_A_Cnf(STAT.g_A_CNF, "V_DEC", "STAT_WIN") Then
                '--- тогда при l=0 - целочисленность Dd
                For i = 0 To m_Str_LEN - 1
                    For j = 0 To m_Gra_LEN - 1
                        s = a_DD(i)(j)
                        If s.IndexOf(".") >= 0 Then s = s.Replace(".", ",")
                        ' In validate mode only a cell whose Dec entry is "0" must be an integer;
                        ' cells with other Dec entries may hold fractions.
                        If a_Dec(i)(j) = "0" And s.IndexOf(",") >= 0 Then
                            MsgBox("Раздел " & i_RR & vbNewLine & _
                                   "строка " & i + 1 & ", графа " & j + 1, _
                                   MsgBoxStyle.Critical, _
                                   "Нецелочисленное данное !!!")
                            F__A_Dec = True
                            Exit For
                        End If
                    Next
                    If F__A_Dec Then Exit For
                Next
            Else
                '--- тогда при l=0 - округляем Dd до целых
                For i = 0 To m_Str_LEN - 1
                    For j = 0 To m_Gra_LEN - 1
                        s = a_DD(i)(j)
                        If s.IndexOf(".") >= 0 Then s = s.Replace(".", ",")
                        If s.IndexOf(",") >= 0 Then
                            If IsNumeric(s) Then
                                ' Val reads the leading number of the Dec entry, and text that
                                ' does not start with a number gives 0. A result of 0 rounds to an
                                ' integer; other values round to that many places.
                                k = Val(a_Dec(i)(j))
                                If k = 0 Then
                                    s = Math.Round(CDbl(s))
                                Else
                                    ' Example: a cell of "3.14159" with Dec entry "2" becomes
                                    ' "3,14159" and then 3.14. Math.Round accepts digit counts
                                    ' only from 0 to 15 and throws outside that range.
                                    s = Math.Round(CDbl(s), k)
                                End If
                                a_DD(i)(j) = s
                            Else
                                MsgBox("Раздел " & i_RR & vbNewLine & _
                                       "строка " & i + 1 & ", графа " & j + 1, _
                                       MsgBoxStyle.Critical, _
                                       "Нечисловое данное !!!")
                                F__A_Dec = True
                                Exit For
                            End If
                        End If
                    Next
                    If F__A_Dec Then Exit For
                Next
            End If
        End If
        '-----------------------------------------------------------------------
    End Function
#End Region

#Region "Файл Dec"
    ''' <summary>
    ''' Returns True when the Dec file for the form, section and base period is missing or holds
    ''' only blank lines. s_BasePer must have at least six characters: the first four and the next
    ''' two make up the folder and file names.
    ''' </summary>
    Private Function Empty_File_Dec _
            (ByVal s_FFF As String, _
             ByVal s_RR As String, _
             ByVal s_BasePer As String) As Boolean
        '-----------------------------------------------------------------------
        Empty_File_Dec = False
        '-------------------------------------------------------------------
        Dim i As Integer
        Dim A_Str() As String = Nothing
        Dim s_Str As String
        '-------------------------------------------------------------------
        Dim s_Pred As String = s_BasePer.Substring(0, 4)
        ' Example: s_BasePer "123456", s_FFF "F1" and s_RR "A" give the path
        ' FORM-directory\1234_56.F1\F1_3456.A.DEC.
        Dim s_Mes As String = s_BasePer.Substring(4, 2)
        '-------------------------------------------------------------------
        Dim s_file_Dec As String = F_Dir(STAT.g_A_CNF, "FORM") & "\" & _
                                    s_Pred & "_" & s_Mes & "." & s_FFF & "\" & _
                                    s_FFF & "_" & s_Pred.Substring(2, 2) & s_Mes & "." & s_RR & ".DEC"
        '-------------------------------------------------------------------
        Empty_File_Dec = True
        ' Starting from True means a missing file and a file without visible text are treated the
        ' same way.
        If IO.File.Exists(s_file_Dec) Then
            A_Str = IO.File.ReadAllLines(s_file_Dec, System.Text.Encoding.Default)
            If A_Str.Length > 0 Then
                For i = 0 To A_Str.Length - 1
                    s_Str = A_Str(i).Trim
                    If s_Str.Length > 0 Then
                        Empty_File_Dec = False
                        Exit For
                    End If
                Next
            End If
        End If
        '-------------------------------------------------------------------
    End Function
#End Region

#Region "Контроли"
    ''' <summary>
    ''' Same test as All_Zero: True for an empty file or one with only whitespace lines.
    ''' </summary>
    Private Function All_PLUS(ByVal s_File As String) As Boolean
        Dim b_ret As Boolean = False
        Dim A_line As String() = IO.File.ReadAllLines(s_File, System.Text.Encoding.Default)
        If A_line.Length = 0 Then
            b_ret = True
        Else
            b_ret = True
            Dim i As Integer
            Dim s As String
            For i = 0 To A_line.Length - 1
                s = A_line(i).Trim
                If s.Length > 0 Then
                    b_ret = False
                    Exit For
                End If
            Next

        End If
        Return b_ret
    End Function
    '-----------------------------------------------------------------------------
    Private Function Add_Log_Zero(ByVal b_Zero As Boolean, ByVal a_Files As String(), ByRef a_Txt As String(), ByVal a_DD As Object()) As Boolean
        ' When b_Zero is set, a zero-value control block is appended to a_Txt, with the range
        ' header written as "S=" for rows and "G=" for columns.
        Add_Log_Zero = False

        If b_Zero Then
            ' With no files, the control covers only the single cell at row 1, column 1.
            If a_Files.Length = 0 Then
                A_AddS(a_Txt, "// контроль нулевых значений" & vbNewLine & _
                              "S= 1" & vbNewLine & _
                              "G= 1" & vbNewLine & _
                              "1\S\G = 0" & vbNewLine)
            Else
                If Add_Log_Zero Then
                    A_AddS(a_Txt, "// контроль нулевых значений" & vbNewLine & _
                                  "S= 1" & vbNewLine & _
                                  "G= 1" & vbNewLine & _
                                  "1\S\G = 0" & vbNewLine)
                Else
                    ' Otherwise the range spans all rows and all columns of the first row.
                    ' Example: 3 rows of 4 cells give "S= 1-3" and "G= 1-4" with the rule "1\S\G =
                    ' 0".
                    A_AddS(a_Txt, "// контроль нулевых значений" & vbNewLine & _
                                  "S= 1-" & a_DD.Length & vbNewLine & _
                                  "G= 1-" & a_DD(0).Length & vbNewLine & _
                                  "1\S\G = 0" & vbNewLine)
                End If
            End If
        End If

    End Function
    '-----------------------------------------------------------------------------
    Private Function Add_Log_PLUS(ByVal b_PLUS As Boolean, ByVal a_Files As String(), ByRef a_Txt As String(), ByVal a_DD As Object()) As Boolean
        ' Same layout as Add_Log_Zero, but the block requires values of zero or more instead of
        ' exactly zero.
        Add_Log_PLUS = False

        If b_PLUS Then
            If a_Files.Length = 0 Then
                A_AddS(a_Txt, "// контроль отрицательных значений" & vbNewLine & _
                              "S= 1" & vbNewLine & _
                              "G= 1" & vbNewLine & _
                              "1\S\G >= 0" & vbNewLine)
            Else
                If Add_Log_PLUS Then
                    A_AddS(a_Txt, "// контроль отрицательных значений" & vbNewLine & _
                                  "S= 1" & vbNewLine & _
                                  "G= 1" & vbNewLine & _
                                  "1\S\G >= 0" & vbNewLine)
                Else
                    ' Example: 2 rows of 5 cells give "S= 1-2", "G= 1-5" and the rule "1\S\G >=
                    ' 0".
                    A_AddS(a_Txt, "// контроль отрицательных значений" & vbNewLine & _
                                  "S= 1-" & a_DD.Length & vbNewLine & _
                                  "G= 1-" & a_DD(0).Length & vbNewLine & _
                                  "1\S\G >= 0" & vbNewLine)
                End If
            End If
        End If

    End Function
    '-----------------------------------------------------------------------------
    Private Function Add_Log_PLUS_(ByVal s_File_PLUS As String, ByRef a_Txt As String(), ByVal a_DD As Object()) As Boolean
        '------------------------------------------------------------------------
        Add_Log_PLUS_ = False
        '------------------------------------------------------------------------
        Dim s As String                                     '--- Строка контроля
        ' Builds one "not negative" control per cell from a mask file. Row i of the file matches
        ' row i of a_DD, and a '-' at character j exempts column j+1. a_Txt must already have an
        ' element 0, because it is read for the link prefix.
        Dim A_Gra As Object() = Nothing                     '--- Массив значений графы DD
        Dim A_Raz As String() = Nothing                     '--- Массив строк контролей класса контроля
        '--- Количество строк вертикальных и горизонтальных контролей на один раздел
        Dim m_Im1, m_Gra_DD, m_Str_DD As Integer
        Dim i, j, k As Integer
        Dim b As Char
        '--- Наименование подразделов 
        Dim s_Im_Class As String = ""
        Dim s_No_Class As String = ""
        Dim s_Im As String
        '------------------------------------------------------------------------
        s_Im = F_Link_RR(a_Txt(0), s_File_PLUS)
        '------------------------------------------------------------------------
        m_Str_DD = a_DD.Length                              '--- Количество строк заполняемого раздела 
        ' As elsewhere, the column count comes from the first row of a_DD.
        A_Gra = a_DD(0)
        m_Gra_DD = A_Gra.Length                             ' --- Количество граф заполняемого раздела
        '-------------------------------------------
        A_Raz = IO.File.ReadAllLines(s_File_PLUS, System.Text.Encoding.Default)
        ' An empty mask file produces no controls, so nothing is appended.
        If A_Raz.Length > 0 Then
            '----------------------------------
            s_Im_Class = "// контроль отрицательных значений" & vbNewLine
            s_No_Class = s_Im_Class
            For i = 0 To m_Str_DD - 1                       '--- Обрабатываем строки Dd
                ' a_DD rows beyond the last mask line get controls on every column, the same as an
                ' empty mask line.
                If i < A_Raz.Length Then                    '--- Если раздел прочитан 
                    s = A_Raz(i)
                    ' Lines are not trimmed, so a line of spaces is not empty and marks each of
                    ' its columns as controlled.
                    If s.Length = 0 Then                    '--- Если строка раздела прочитана пустая, то вместо строки в файле минус
                        For j = 1 To m_Gra_DD
                            s_Im_Class = s_Im_Class & s_Im & "\" & i + 1 & "\" & j & " >= 0" & vbNewLine
                        Next
                        '-----------------------------------
                    Else                                    '--- иначе обработать строку раздела
                        ' Only characters actually present on the line are examined, so columns
                        ' past the end of a short line get no control. Example: with 3 columns,
                        ' the line "-" yields none and the line "--x" yields only "\1\3 >= 0" for
                        ' row 1.
                        For j = 0 To s.Length - 1               '--- Если не пустая строка, то для каждой графы
                            b = s.Substring(j, 1)
                            ' Characters beyond the column count are ignored, so an overlong mask
                            ' line cannot create controls for columns that do not exist.
                            If CStr(b) <> "-" AndAlso j < m_Gra_DD Then        '--- если нет минуса, то получаем контроль >= 0
                                s_Im_Class = s_Im_Class & s_Im & "\" & i + 1 & "\" & j + 1 & " >= 0" & vbNewLine
                            End If
                        Next
                    End If
                    '-----------------------------------
                Else                                    '--- иначе, если прочитали не все строки раздела
                    ' Example: a 2-row, 3-column a_DD with a one-line mask adds "\2\1", "\2\2" and
                    ' "\2\3" controls for row 2.
                    For j = 1 To m_Gra_DD              '--- то для строк, которые не прочитаны получаем контроли >= 0
                        s_Im_Class = s_Im_Class & s_Im & "\" & i + 1 & "\" & j & " >= 0" & vbNewLine
                    Next
                End If
            Next
            '----------------------------------
        End If
        '------------------------------------------------------------------------
        If s_Im_Class.Length > s_No_Class.Length Then
            ' The block is appended only if at least one control line was added after the heading.
            A_AddS(a_Txt, s_Im_Class)
        End If
        '------------------------------------------------------------------------
    End Function
#End Region

#Region "Tree"
    ''' <summary>
    ''' Button1 is enabled only while the selected node's Tag names an existing file, so nodes
    ''' without a file path cannot start a load.
    ''' </summary>
    Private Sub Tree_View_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles Tree_View.AfterSelect
        If IsNothing(Tree_View.SelectedNode) = False Then
            Dim s_File As String = Tree_View.SelectedNode.Tag
            If IO.File.Exists(s_File) Then
                Button1.Enabled = True
            Else
                Button1.Enabled = False
            End If
        End If
    End Sub
    '--------------------------------------------------------------------------------------------
    Private Sub Tree_View_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Tree_View.KeyPress
        '-------------------------------------------------------------------
        Dim keys As String = e.KeyChar
        ' Enter loads, D deletes and R renames; letters are matched through ToUpper, so lower-case
        ' letters work too.
        Dim s_New As String
        ' Without a selected node every key is ignored, so the code below may rely on
        ' SelectedNode.
        If IsNothing(Tree_View.SelectedNode) Then Exit Sub
        Dim s_File As String = Tree_View.SelectedNode.Tag
        Dim s_Cat As String
        '-------------------------------------------------------------------
        If keys = vbCr Then
            '-----------------------------------
            Call Load_File()
            '-----------------------------------
        ElseIf keys.ToUpper = "D" Then
            '-----------------------------------
            If IsNothing(Tree_View.SelectedNode) = False Then
                If IO.File.Exists(s_File) Then
                    Try
                        ' The node is removed only after the delete succeeds; if the delete
                        ' throws, the tree and the disk stay in step and an error is shown.
                        IO.File.Delete(s_File)
                        Tree_View.Nodes.Remove(Tree_View.SelectedNode)
                    Catch ex As Exception
                        MsgBox(s_File, MsgBoxStyle.Critical, "Ошибка при удалении файла !!!")
                    End Try
                End If
            End If
            '-----------------------------------
        ElseIf keys.ToUpper = "R" AndAlso IsNothing(s_File) = False Then
            '-----------------------------------
            s_Cat = F_Dir(STAT.g_A_CNF, "IMPORT")
            ' Only the file name is kept from the Tag; the rename always works in the configured
            ' IMPORT directory, whatever folder the Tag held.
            s_File = s_File.Substring(s_File.LastIndexOfAny("\/".ToCharArray) + 1)
            ' The current name is both the dialog title and the default answer. Cancel returns an
            ' empty string, which the checks below treat as "do nothing".
            s_New = InputBox("Введите новое имя :", s_File, s_File)
            s_New = s_New.Trim
            ' A blank or unchanged name skips the move.
            If s_New.Length > 0 Then
                If s_File <> s_New Then
                    Try
                        ' File.Move throws if the target already exists or the source is missing;
                        ' in that case the node keeps its old text and Tag.
                        IO.File.Move(s_Cat & "\" & s_File, s_Cat & "\" & s_New)
                        Tree_View.SelectedNode.Text = s_New
                        Tree_View.SelectedNode.Tag = s_Cat & "\" & s_New
                    Catch ex As Exception
                        MsgBox(s_Cat & "\" & s_File & vbNewLine & vbNewLine & s_Cat & "\" & s_New, MsgBoxStyle.Critical, "Ошибка переименования файла !!!")
                    End Try
                End If
            End If
            '-----------------------------------
        End If
        '-------------------------------------------------------------------
    End Sub
#End Region

#Region "Загрузка в базу"
    ''' <summary>
    ''' Loads the file in o_Node.Tag. Returns False when the load and archiving succeed, or when
    ''' Is_Absent returns False and the file is skipped; returns True on failure. The node's text
    ''' and colour show the outcome.
    ''' </summary>
    Private Function Load_Node(ByVal a_Form As Object(), _
                               ByRef o_Node As TreeNode, _
                               ByVal s_File_SLOG As String) _
            As Boolean
        '--- Загрузка одного файла
        '-----------------------------------------------------------------------
        Load_Node = False
        '-----------------------------------------------------------------------
        Dim s_File As String = o_Node.Tag
        Dim s_Cod As String
        Dim s_FFF As String
        Dim s_YYMM As String
        Dim s As String = ""

        Dim s_Ext As String
        '-----------------------------------------------------------------------
        s_FFF = s_File.Substring(s_File.LastIndexOfAny("\/".ToCharArray) + 1)
        ' The file name is split at underscores: the part before the first one is the code, and
        ' Val reduces it to its leading number, so "007" becomes "7".
        s_Cod = F_Str(s_FFF, "_", s)
        s_Cod = Val(s_Cod)
        s_YYMM = ""
        ' s keeps the second underscore-separated part, and s_YYMM gets what follows up to the
        ' first dot. s_FFF is overwritten with the text after that dot.
        s = F_Str(s, "_", s_YYMM)
        s_YYMM = F_Str(s_YYMM, ".", s_FFF)
        ' Example: "12_AB_5678X.TXT" gives s_Cod "12" and s "AB"; s_YYMM becomes "5678X" and is
        ' then cut to "5678".
        If s_YYMM.Length > 4 Then s_YYMM = s_YYMM.Substring(0, 4)
        '---
        s_Ext = s_File.Substring(s_File.Length - 4).ToUpper
        '-----------------------------------------------------------------------

        If Is_Absent(s_Cod, s, s_YYMM, o_Node) Then

            ' Only a name ending exactly in ".XLS", in any case, goes to the Excel loader; every
            ' other extension, ".XLSX" included, goes to the text loader.
            If s_Ext = ".XLS" Then
                '--- Если Excel, то
                Load_Node = XLS_Load(Nothing, s_File, a_Form, STAT.g_A_CNF, STAT.g_Excel, s_File_SLOG)
            Else
                '--- Если не Excel, то
                Load_Node = TXT_Load(Nothing, s_File, a_Form, STAT.g_A_CNF, o_Node, s_File_SLOG)
            End If

            ' Archiving happens only after a load without error; a failed load leaves the node
            ' unchanged and returns True.
            If Load_Node = False Then
                Load_Node = XLS_Archive(s_File, STAT.g_A_CNF, o_Node)
                ' A failed archive turns the node red. A successful one marks the node as loaded
                ' and turns it green.
                If Load_Node Then
                    o_Node.ForeColor = Color.Red
                Else
                    o_Node.Text = o_Node.Text & " - ЗАГРУЖЕН !!!"
                    o_Node.ForeColor = Color.Green
                End If
            End If
        End If
        '-----------------------------------------------------------------------
    End Function
#End Region

#Region "Контроли при загрузке"
    ''' <summary>
    ''' Returns True, after a message, when the row range in ss cannot be parsed or its last row is
    ''' beyond the row count of a_DD; otherwise it returns the default False.
    ''' </summary>
    Private Function V_S_Diap(ByVal ss As String, ByVal a_DD As Object(), ByVal i_RR As Integer) As Boolean
        ' The original text is kept for message titles, because ss is overwritten with the last
        ' range piece below.
        Dim sss As String = ss
        Dim A_Diap As String() = Nothing
        Dim s As String
        Call F_A_Diap(ss, A_Diap)
        If IsNothing(A_Diap) Then                           '--- Проверяем, если не выделен диапазон 
            MsgBox("Не выделен диапазон строк !!!", MsgBoxStyle.Critical, sss)
            Return True
        Else
            ' Only the last piece of the parsed range is checked, as it holds the highest row
            ' number.
            ss = A_Diap(A_Diap.GetUpperBound(0))            '--- Иначе, выделяем номер последней строки
            s = NN_Back(ss)
            If s.Length = 0 Then                                          '--- Проверяем, если не выделен диапазон 
                MsgBox("Не выделен диапазон строк !!!", MsgBoxStyle.Critical, sss)
                Return True
            Else                                                          '--- Проверяем номер последней строки
                ' The limit is the number of rows in a_DD. Example: with 10 rows, a range ending
                ' in 12 fails with the title "Раздел i : 12 > 10".
                If CInt(s) > a_DD.GetUpperBound(0) + 1 Then
                    MsgBox("Номер строки превышает допустимое значение !!!", _
                            MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, _
                            "Раздел " & i_RR & " : " & s & " > " & (a_DD.GetUpperBound(0) + 1))
                    Return True
                End If
            End If
        End If

    End Function
    '-----------------------------------------------------------------------------
    Private Function V_G_Diap(ByVal ss As String, ByVal a_DD As Object(), ByVal i_RR As Integer) As Boolean
        ' Same flow as V_S_Diap, but its messages refer to columns.
        Dim sss As String = ss
        Dim A_Diap As String() = Nothing
        Dim s As String
        Call F_A_Diap(ss, A_Diap)
        If IsNothing(A_Diap) Then                                         '--- Проверяем, если не выделен диапазон 
            MsgBox("Не выделен диапазон граф !!!", MsgBoxStyle.Critical, sss)
            Return True
        Else
            ' The last parsed piece holds the highest column number.
            ss = A_Diap(A_Diap.GetUpperBound(0))                          '--- Иначе, выделяем номер последней графы
            s = NN_Back(ss)
            If s.Length = 0 Then                                          '--- Проверяем, если не выделен диапазон 
                MsgBox("Не выделен диапазон граф !!!", MsgBoxStyle.Critical, sss)
                Return True
            Else                                                          '--- Проверяем номер последней графы
                ' The number is compared with a_DD.GetUpperBound(0) + 1, the element count of the
                ' array passed in.
                If CInt(s) > a_DD.GetUpperBound(0) + 1 Then
                    MsgBox("Номер графы превышает допустимое значение !!!", _
                            MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, _
                            "Раздел " & i_RR & " : " & s & " > " & (a_DD.GetUpperBound(0) + 1))
                    Return True
                End If
            End If
        End If
    End Function
#End Region


End Class
