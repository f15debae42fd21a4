''' <summary>
''' Lets the user pick a text file from an import directory and parses it into blocks of statistical
''' form data, checking each block against the form catalogue, the region list and the reporting
''' period chosen on the main STAT form. On load, V_Files lists the files. A double-click or Enter
''' runs ListBox_Import, which calls TXT_Import and then shows the Stat_Imp dialog. TXT_Import
''' cleans the file text, loads recoding tables with F_A_Perecod, splits the text at "! 0000"
''' markers and hands each block to Scan_TXT_Import, which parses the header and validates it
''' through V_Param. Valid blocks are stored in a tree by Add_A_Imp and failures are grouped by
''' message by AADD_A_Imp, both in the same a_Imp array that is finally stored in STAT.g_a_Imp.
''' </summary>
Public Class Stat_Import

    Private g_a_Imp() As Object

    ''' <summary>
    ''' V_Files replaces STAT.g_A_Form with the list built by Stat_Log.F_A_Form_Log, so closing
    ''' clears it and rebuilds it with STAT_Cod.F_A_Form from the configuration and the form
    ''' directory.
    ''' </summary>
    Private Sub Stat_Import_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Dim bFl As Boolean = False

        STAT.g_A_Form = Nothing
        bFl = STAT_Cod.F_A_Form(STAT.g_A_CNF, STAT.g_A_Form, STAT.g_Dir_Form)

    End Sub
    Private Sub Stat_Import_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim b_Fl As Boolean = True

        ' Passing True selects listing mode, so the list box shows bare file names that the user
        ' can pick for import.
        V_Files(STAT.g_A_Form, STAT.g_A_CNF, "TXT", b_Fl)

    End Sub
    ''' <summary>
    ''' Finds the import directory, creating it if needed, and collects its files with extension
    ''' s_Ext. In listing mode the bare names go into the list box; otherwise V_Files_ checks each
    ''' name. Returns the result of Stat_Log.F_A_Form_Log, or False if there is no directory or no
    ''' matching file.
    ''' </summary>
    Public Function V_Files(ByRef a_Form() As Object, _
                            ByRef a_Cnf() As Object, _
                            ByVal s_Ext As String, _
                            ByVal b_Import As Boolean) As Boolean
        '
        Dim a_Files() As String
        Dim b_Fl As Boolean = False
        Dim i_Ind As Integer
        Dim i_k As Integer
        '
        Dim s_Dir_Import As String = STAT_Cod.Param_Cnf(a_Cnf, "DIR_IMPORT").Trim
        Dim s_File As String

        '
        If s_Dir_Import.Length = 0 Then
            ' An empty DIR_IMPORT setting falls back to an IMPORT folder under the current working
            ' directory.
            s_Dir_Import = System.IO.Directory.GetCurrentDirectory & "\IMPORT"
        End If
        '
        If Not System.IO.Directory.Exists(s_Dir_Import) Then
            ' If creation fails, only a message is shown; the Exists test below then skips
            ' everything, so the function returns False.
            Try
                System.IO.Directory.CreateDirectory(s_Dir_Import)
            Catch ex As Exception
                MsgBox("Ошибка при создании директория !!!", MsgBoxStyle.Critical, s_Dir_Import)
            End Try
        End If
        '
        If System.IO.Directory.Exists(s_Dir_Import) Then
            '
            a_Files = System.IO.Directory.GetFiles(s_Dir_Import, "*." & s_Ext)
            ' With no matching files, STAT.g_Dir and STAT.g_A_Form are left untouched.
            If a_Files.Length = 0 Then
                '
                MsgBox("Нет файлов *." & s_Ext, MsgBoxStyle.Critical, s_Dir_Import)
                '
            Else
                '
                STAT.g_Dir = s_Dir_Import
                '
                STAT.g_A_Form = Nothing
                ' STAT.g_Dir is stored first because ListBox_Import later builds the full path
                ' from it and the chosen list entry.
                b_Fl = Stat_Log.F_A_Form_Log(STAT.g_A_Form, STAT.g_A_CNF)
                '
                If b_Import Then
                    List_Box.Items.Clear()
                    '
                    For i_k = 0 To a_Files.GetUpperBound(0)
                        s_File = a_Files(i_k)
                        ' Cuts off the directory part at the last back or forward slash, e.g.
                        ' "C:\IMPORT\12_345_2403.TXT" becomes "12_345_2403.TXT".
                        i_Ind = s_File.LastIndexOfAny("\/".ToCharArray)
                        s_File = s_File.Substring(i_Ind + 1)
                        List_Box.Items.Add(s_File)
                    Next
                    '
                    List_Box.Focus()
                    '
                Else
                    '
                    V_Files_(a_Files, a_Form, a_Cnf, STAT.g_A_Reg)
                    '
                End If
                '
            End If
            '
        End If
        '
        Return b_Fl
        '
    End Function
    ''' <summary>
    ''' Checks file names of the form region_form_period and writes one list entry per file. Valid
    ''' entries start with the region code; rejected ones start with "- ", which ListBox_Import
    ''' refuses because it only loads entries whose first character is a digit. Names without an
    ''' underscore, or with an empty region or form part, are left out of the list without any
    ''' message.
    ''' </summary>
    Private Function V_Files_(ByRef a_Files() As String, _
                              ByRef a_Form() As Object, _
                              ByRef a_Cnf() As Object, _
                              ByRef a_Reg() As Object) As Boolean
        '
        Dim i_Ind As Integer
        Dim i_k As Integer
        '
        Dim s_DD As String
        Dim s_File As String
        '
        Dim s_FFF As String
        Dim s_Form As String
        Dim s_YY As String
        Dim s_YY_MM As String

        '
        s_YY = STAT_Cod.N_Char_(CInt(STAT.Text_YYYY.Text.Trim), 4)
        s_YY = s_YY.Substring(2)
        s_YY_MM = s_YY & STAT_Cod.N_Char(CInt(STAT.Text_MM.Text.Trim))
        '
        List_Box.Items.Clear()
        List_Box.Visible = True
        '
        For i_k = 0 To a_Files.GetUpperBound(0)
            '
            s_File = a_Files(i_k)
            '
            i_Ind = s_File.LastIndexOfAny("\/".ToCharArray)
            s_File = s_File.Substring(i_Ind + 1)
            '
            i_Ind = s_File.IndexOf("_")
            ' The text before the first underscore is treated as the region code, and the rest is
            ' kept in s_Form for the next split.
            If i_Ind >= 0 Then
                '
                s_Form = ""
                s_DD = STAT_Cod.F_Str(s_File, "_", s_Form)
                s_DD = s_DD.Trim
                '
                If s_DD.Length > 0 Then
                    '
                    If STAT_Cod.A_Scan(a_Reg, s_DD) = -1 Then
                        '
                        List_Box.Items.Add("- ОШИБКА - недействительное значение кода региона ( " & s_DD & "_" & s_Form & " )")
                        '
                    Else
                        '
                        i_Ind = s_Form.IndexOf("_")
                        '
                        If i_Ind >= 0 Then
                            '
                            s_File = s_Form
                            ' The remainder is split again: the part before the next underscore
                            ' must be a catalogued form code, and the first four characters after
                            ' it must equal the YYMM key built above.
                            s_FFF = STAT_Cod.F_Str(s_File, "_", s_Form)
                            s_FFF = s_FFF.Trim
                            '
                            If s_FFF.Length > 0 Then
                                '
                                If STAT_Cod.A_Scan(a_Form, s_FFF) = -1 Then
                                    '
                                    List_Box.Items.Add("- ОШИБКА - недействительное значение кода формы ( " & s_DD & "_" & s_File & " )")
                                    '
                                Else
                                    '
                                    s_Form = Mid(s_Form, 1, 4)
                                    '
                                    If s_Form = s_YY_MM Then
                                        '
                                        List_Box.Items.Add(s_DD & "_" & s_File)
                                        '
                                    Else
                                        '
                                        List_Box.Items.Add("- ОШИБКА - недействительное значение отчетного периода ( " & s_DD & "_" & s_File & " )")
                                        '
                                    End If
                                    '
                                End If
                                '
                            End If
                            '
                        End If
                        '
                    End If
                    '
                End If
                '
            End If
            '
        Next
        '
    End Function
    Private Function ListBox_Import() As Boolean
        '
        Dim i_Lst As Integer = List_Box.SelectedIndex
        Dim s_File As String

        '
        If i_Lst >= 0 Then
            '
            If IsNumeric(Mid(List_Box.Items.Item(i_Lst), 1, 1)) Then
                '
                s_File = STAT.g_Dir & "\" & List_Box.Items.Item(i_Lst)
                ' The result of TXT_Import becomes the return value (True means the import was
                ' cancelled), but the Stat_Imp dialog is shown either way.
                ListBox_Import = TXT_Import(i_Lst, s_File, STAT.g_A_Form, STAT.g_A_CNF)
                '
                Stat_Imp.ShowDialog()
                '
            Else
                '
                MsgBox("Файл не предназначен для загрузки !!!", MsgBoxStyle.Information)
                '
            End If
            '
        Else
            '
            MsgBox("Не выбраны файлы для загрузки данных !!!", MsgBoxStyle.Critical)
            '
        End If
        '
    End Function
    ''' <summary>
    ''' Reads every *.cod file in s_Dir_Form. In each file, a line without a space is a form code,
    ''' and a line "X Y" pairs a code X with Y, which must be in a_Reg. Each file adds one {form
    ''' codes, pairs} entry to a_Perecod and copies the table to STAT.g_a_Perecod. Returns True on
    ''' any error; with no .cod files it returns False and a_Perecod stays unchanged.
    ''' </summary>
    Public Function F_A_Perecod(ByVal s_Dir_Form As String, _
                                ByRef a_Perecod() As Object, _
                                ByVal a_Reg As Object()) As Boolean
        '
        Dim a_Cod() As String
        Dim a_Cod_Lst() As Object
        Dim a_Tabl() As Object

        Dim a_File() As String
        Dim a_Txt() As String

        Dim bFl As Boolean
        '
        Dim i_Ind As Integer
        Dim i_k As Integer
        Dim i_p As Integer
        '
        Dim s_Cod As String
        Dim s_File As String = ""
        Dim s_Txt As String

        '
        a_File = System.IO.Directory.GetFiles(s_Dir_Form, "*.cod")
        '
        For i_k = 0 To a_File.GetUpperBound(0)
            '
            a_Txt = Nothing
            a_Cod = Nothing
            a_Cod_Lst = Nothing
            '
            s_File = a_File(i_k)
            s_Txt = System.IO.File.ReadAllText(s_File).Trim()
            '
            If s_Txt.Length > 0 Then
                ' The trailing line break lets the last line be split like the others.
                s_Txt += vbCrLf
                s_Txt = STAT_Cod.Del_All(s_Txt)
                '
                STAT_Cod.Txt_Split(a_Txt, s_Txt, vbCrLf)
                '
                For i_p = 0 To a_Txt.GetUpperBound(0)
                    '
                    s_Txt = a_Txt(i_p).Trim()
                    '
                    If s_Txt.Length > 0 Then
                        ' Only the first space matters: "5 012" gives code "5" and target "012",
                        ' and any further text stays in the target.
                        i_Ind = s_Txt.IndexOf(" ")
                        '
                        If i_Ind = -1 Then
                            STAT_Cod.A_AddS(a_Cod, s_Txt)
                            '
                        Else
                            ReDim a_Tabl(1)
                            a_Tabl(0) = s_Txt.Substring(0, i_Ind)
                            '
                            s_Cod = s_Txt.Substring(i_Ind + 1)
                            a_Tabl(1) = s_Cod
                            '
                            If STAT_Cod.A_Scan(a_Reg, s_Cod) >= 0 Then
                                '
                                STAT_Cod.A_AddOO(a_Cod_Lst, a_Tabl)
                                '
                            Else
                                MsgBox("Недопустимое значение кода подразделения в таблице перекодировки !!!" & vbCrLf & vbCrLf & s_Cod, MsgBoxStyle.Critical, s_File)
                                ' Exit For below leaves only the line loop of the current file.
                                ' bFl is never reset, so one bad line makes the whole call report
                                ' an error, even though later files are still read.
                                bFl = True
                                '
                            End If
                            '
                            If bFl Then Exit For
                            '
                        End If
                        '
                    End If
                    '
                Next
                '
                If Not IsNothing(a_Cod) And Not IsNothing(a_Cod_Lst) Then
                    '
                    ReDim a_Tabl(1)
                    ' A file is only accepted if it has at least one form code and at least one
                    ' valid pair; otherwise the error flag is set and the file adds nothing.
                    a_Tabl(0) = a_Cod
                    a_Tabl(1) = a_Cod_Lst
                    STAT_Cod.A_AddOO(a_Perecod, a_Tabl)
                    STAT.g_a_Perecod = a_Perecod
                    '
                Else
                    bFl = True
                    MsgBox("Ошибка формирования таблицы перекодировки !!!", MsgBoxStyle.Critical, s_File)
                    '
                End If
                '
            End If
            '
        Next
        '
        Return bFl
        '
    End Function
    ''' <summary>
    ''' ss is one block from TXT_Import. Its first line is the header "FFF RR YY MM Cod" and the
    ''' rest are data lines. Each missing space records a specific message, with the whole block,
    ''' through AADD_A_Imp. The function never assigns a return value, so TXT_Import always gets
    ''' False from it and scans every block.
    ''' </summary>
    Public Function Scan_TXT_Import(ByVal a_Perecod() As Object, _
                                    ByVal s_Dir_Dat As String, _
                                    ByVal ss As String, _
                                    ByRef a_Imp As Object(), _
                                    ByVal a_Form As Object(), _
                                    ByVal a_Reg() As Object) As Boolean
        '
        Dim i_Ind As Integer
        '
        Dim s_Cod As String
        Dim s_DD As String = ""
        Dim s_FFF As String
        Dim s_RR As String
        Dim s_YY As String
        Dim s_MM As String
        '
        Dim s_File As String = ""
        Dim s_Inf_DD As String
        Dim s_Inf_FFF As String
        Dim s_Inf_RR As String
        Dim s_Inf_YY As String
        Dim s_Inf_MM As String
        Dim s_Inf_Cod As String
        Dim s_Txt As String

        '
        s_Inf_DD = "Неверный формат текстового файла !!!"
        s_Inf_FFF = "Не выделен код формы !!!"
        s_Inf_RR = "Не выделен индекс раздела !!!"
        s_Inf_YY = "Не выделен год отчетного периода !!!"
        s_Inf_MM = "Не выделен месяц отчетного периода !!!"
        s_Inf_Cod = "Не выделен код подразделения !!!"
        '
        If ss.Length > 0 Then
            i_Ind = ss.IndexOf(vbCrLf)
            If i_Ind = -1 Then
                AADD_A_Imp(a_Imp, s_Inf_DD, ss)
            Else
                ' s_Txt receives the header line and s_File first receives the data lines. s_File
                ' is then reused to hold the rest of the header after each token is taken.
                s_Txt = STAT_Cod.F_Str(ss, vbCrLf, s_File)
                i_Ind = s_Txt.IndexOf(" ")
                If i_Ind = -1 Then
                    AADD_A_Imp(a_Imp, s_Inf_FFF, ss)
                Else
                    ' Example: the header "123 1 24 03 45" gives FFF "123", RR "1", YY "24", MM
                    ' "03", and the remaining "45" becomes s_Cod.
                    s_FFF = STAT_Cod.F_Str(s_Txt, " ", s_File)
                    i_Ind = s_File.IndexOf(" ")
                    If i_Ind = -1 Then
                        AADD_A_Imp(a_Imp, s_Inf_RR, ss)
                    Else
                        s_RR = STAT_Cod.F_Str(s_File, " ", s_File)
                        i_Ind = s_File.IndexOf(" ")
                        If i_Ind = -1 Then
                            AADD_A_Imp(a_Imp, s_Inf_YY, ss)
                        Else
                            s_YY = STAT_Cod.F_Str(s_File, " ", s_File)
                            i_Ind = s_File.IndexOf(" ")
                            If i_Ind = -1 Then
                                AADD_A_Imp(a_Imp, s_Inf_MM, ss)
                            Else
                                s_MM = STAT_Cod.F_Str(s_File, " ", s_File)
                                '
                                s_Cod = s_File
                                ' The argument order is crossed against V_Param's parameter names:
                                ' V_Param's s_Txt receives the whole block and its ss receives
                                ' only the header line, so its messages quote the header.
                                s_DD = V_Param(a_Perecod, ss, s_Txt, _
                                               s_FFF, s_RR, s_YY, s_MM, _
                                               s_Cod, a_Imp, _
                                               a_Form, a_Reg)
                                ' V_Param returns an empty string on every failure, so only
                                ' validated blocks reach the tree.
                                If s_DD.Length > 0 Then
                                    '
                                    Add_A_Imp(s_DD, s_FFF, s_RR, s_YY, s_MM, s_Cod, a_Imp, a_Form, a_Reg)
                                    '
                                End If
                                '
                            End If
                            '
                        End If
                        '
                    End If
                    '
                End If
                '
            End If
            '
        End If
        '
    End Function
    ''' <summary>
    ''' Stores the validated block s_DD in a three-level tree inside a_Imp: form code, then unit
    ''' code, then {section, block text}. Missing levels are created at each step. A repeated form
    ''' and code pair appends another section entry instead of replacing the earlier one.
    ''' </summary>
    Private Function Add_A_Imp(ByVal s_DD As String, _
                               ByVal s_FFF As String, _
                               ByVal s_RR As String, _
                               ByVal s_YY As String, _
                               ByVal s_MM As String, _
                               ByRef s_Cod As String, _
                               ByRef a_Imp() As Object, _
                               ByVal a_Form As Object(), _
                               ByVal a_Reg As Object()) As String
        '
        Dim a_Perem() As Object = Nothing
        Dim a_Cod() As Object = Nothing
        Dim a_RR_Lst() As Object = Nothing
        '
        Dim a_Perem_Lst() As Object = Nothing
        Dim a_Reg_Lst() As String = Nothing
        '
        Dim b_Fl As Boolean
        ' The same a_Imp also holds message groups from AADD_A_Imp, so the form code is searched
        ' among all first elements.
        Dim i_Scan_FFF As Integer = STAT_Cod.A_Scan1(a_Imp, s_FFF)
        Dim i_Scan_Cod As Integer

        '
        If i_Scan_FFF = -1 Then
            '
            ReDim a_Reg_Lst(1)
            ' First block for this form: the section, the code and the form entries are built from
            ' the bottom up and then appended to a_Imp.
            a_Reg_Lst(0) = s_RR
            a_Reg_Lst(1) = s_DD
            STAT_Cod.A_AddOO(a_Cod, a_Reg_Lst)
            '
            ReDim a_Perem_Lst(1)
            a_Perem_Lst(0) = s_Cod
            a_Perem_Lst(1) = a_Cod
            STAT_Cod.A_AddOO(a_Perem, a_Perem_Lst)
            '
            ReDim a_Perem_Lst(1)
            a_Perem_Lst(0) = s_FFF
            a_Perem_Lst(1) = a_Perem
            STAT_Cod.A_AddOO(a_Imp, a_Perem_Lst)
            '
        Else
            '
            a_Perem = a_Imp(i_Scan_FFF)(1)
            i_Scan_Cod = STAT_Cod.A_Scan1(a_Perem, s_Cod)
            '
            If i_Scan_Cod = -1 Then
                '
                ReDim a_Reg_Lst(1)
                a_Reg_Lst(0) = s_RR
                a_Reg_Lst(1) = s_DD
                STAT_Cod.A_AddOO(a_Cod, a_Reg_Lst)
                '
                ReDim a_Perem_Lst(1)
                a_Perem_Lst(0) = s_Cod
                a_Perem_Lst(1) = a_Cod
                STAT_Cod.A_AddOO(a_Perem, a_Perem_Lst)
                '
                a_Imp(i_Scan_FFF)(1) = a_Perem
                '
            Else
                '
                a_Cod = a_Perem(i_Scan_Cod)(1)
                '
                ReDim a_Reg_Lst(1)
                ' The form and the code both exist: the section is appended to the code's list.
                a_Reg_Lst(0) = s_RR
                a_Reg_Lst(1) = s_DD
                STAT_Cod.A_AddOO(a_Cod, a_Reg_Lst)
                '
                ReDim a_Perem_Lst(1)
                a_Perem_Lst(0) = s_Cod
                a_Perem_Lst(1) = a_Cod
                ' The code pair and the form's list are written back so the grown list is kept in
                ' the tree even if appending produced a new array.
                a_Perem(i_Scan_Cod) = a_Perem_Lst
                '
                a_Perem(i_Scan_Cod)(1) = a_Cod
                a_Imp(i_Scan_FFF)(1) = a_Perem
                '
            End If
            '
        End If
        '
        Return b_Fl
        '
    End Function
    ''' <summary>
    ''' Groups failing input by message: a_Imp gets a {message, list of texts} entry per distinct
    ''' s_Inf. A repeated message appends ss to the existing list. A null a_Imp and a message that
    ''' is not found both create a new entry.
    ''' </summary>
    Private Function AADD_A_Imp(ByRef a_Imp() As Object, _
                                ByVal s_Inf As String, _
                                ByVal ss As String) As Boolean
        '
        Dim a_Tmp(1) As Object
        Dim s_Tmp() As String = Nothing
        '
        ReDim a_Tmp(1)
        a_Tmp(0) = s_Inf
        '
        If IsNothing(a_Imp) Then
            STAT_Cod.AAdd_S(s_Tmp, ss)
            a_Tmp(0) = s_Inf
            a_Tmp(1) = s_Tmp
            STAT_Cod.A_AddOO(a_Imp, a_Tmp)
        Else
            Dim i_Scan As Integer = STAT_Cod.A_Scan(a_Imp, s_Inf)
            If i_Scan = -1 Then
                STAT_Cod.AAdd_S(s_Tmp, ss)
                a_Tmp(0) = s_Inf
                a_Tmp(1) = s_Tmp
                STAT_Cod.A_AddOO(a_Imp, a_Tmp)
            Else
                a_Tmp = a_Imp(i_Scan)
                s_Tmp = a_Tmp(1)
                STAT_Cod.AAdd_S(s_Tmp, ss)
                a_Tmp(1) = s_Tmp
                a_Imp(i_Scan) = a_Tmp
            End If
        End If

    End Function
    ''' <summary>
    ''' Maps a unit code through the recoding tables. It uses the first table whose form list
    ''' contains s_FFF and whose pairs contain s_Cod, and returns that pair's second item. If there
    ''' are no tables, or no table matches, s_Cod is returned unchanged, e.g. "7" stays "7".
    ''' </summary>
    Private Function Pere_Cod(ByVal a_Perecod() As Object, _
                              ByVal s_FFF As String, _
                              ByVal s_Cod As String) As String
        '
        Dim a_Cod() As String
        Dim a_Cod_Lst() As Object
        Dim i_Ind As Integer
        Dim i_k As Integer
        '
        Dim s_Txt As String = ""

        '
        If IsNothing(a_Perecod) Then
            '
            s_Txt = s_Cod
            '
        Else
            '
            For i_k = 0 To a_Perecod.GetUpperBound(0)
                '
                a_Cod_Lst = a_Perecod(i_k)(1)
                a_Cod = a_Perecod(i_k)(0)
                i_Ind = STAT_Cod.A_ScanS(a_Cod, s_FFF)
                If i_Ind >= 0 Then
                    ' If the form matches but this table has no pair for the code, the loop moves
                    ' on and later tables may still supply a mapping.
                    i_Ind = STAT_Cod.A_Scan(a_Cod_Lst, s_Cod)
                    If i_Ind >= 0 Then
                        '
                        s_Txt = a_Cod_Lst(i_Ind)(1)
                        '
                        Exit For
                        '
                    End If
                End If
                '
            Next
            '
            If s_Txt.Length = 0 Then s_Txt = s_Cod
            '
        End If
        '
        Return s_Txt
        '
    End Function
    Private Sub List_Box_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles List_Box.DoubleClick
        '
        ListBox_Import()
        '
    End Sub
    Private Sub List_Box_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles List_Box.KeyPress
        Dim bFl As Boolean = False

        ' Enter in the list starts the same import as a double-click.
        If e.KeyChar = ControlChars.Cr Then
            ListBox_Import()
        End If
    End Sub
    ''' <summary>
    ''' Validates one parsed header against the catalogue and the period chosen on the main form,
    ''' then checks the data lines. On success it returns the block rebuilt with a normalised
    ''' header; on any failure it records a message and returns an empty string. Errors are reported
    ''' in order: form, catalogue period, selected period, section, non-numeric code, unknown code,
    ''' column count.
    ''' </summary>
    Private Function V_Param(ByVal a_Perecod() As Object, _
                             ByVal s_Txt As String, _
                             ByVal ss As String, _
                             ByVal s_FFF As String, _
                             ByVal s_RR As String, _
                             ByVal s_YY As String, _
                             ByVal s_MM As String, _
                             ByRef s_Cod As String, _
                             ByRef a_Imp As Object(), _
                             ByVal a_Form As Object(), _
                             ByVal a_Reg As Object()) As String

        '
        Dim i_RR_Ind As Integer
        Dim i_Ind As Integer
        Dim i_k As Integer
        '
        Dim s_Inf_FFF As String
        Dim s_Inf_FFF_Per As String
        Dim s_Inf_YY_MM As String
        Dim s_Inf_RR As String
        Dim s_Inf_Cod_Int As String
        Dim s_Inf_Cod As String
        Dim s_Inf_Num_Col As String
        Dim s_Cod_Lst As String
        Dim s_FFF_Per As String = ""
        Dim s_YYYY As String

        '
        Dim s_RR_Lst() As String = Nothing
        Dim s_Line() As String = Nothing
        Dim s_Col() As String = Nothing
        Dim s_FFF_Per_Lst() As String = Nothing
        Dim s_DD_Lst() As String = Nothing
        '
        Dim a_Tabl() As Object
        Dim b_Fl As Boolean
        Dim s_Txt_Tmp As String = ""
        Dim s_Head_Tmp As String
        '
        s_Inf_FFF = "Недопустимое значение кода формы !!!"
        s_Inf_FFF_Per = "Форма некаталогизирована для данного отчетного периода !!!"
        s_Inf_YY_MM = "Недопустимое значение отчетного периода !!!"
        s_Inf_RR = "Недопустимое значение идентификатора раздела !!!"
        s_Inf_Cod_Int = "Нечисловое значение кода подразделения !!!"
        s_Inf_Cod = "Недопустимое значение кода подразделения !!!"
        s_Inf_Num_Col = "Недопустимое число граф !!!"
        '
        i_Ind = STAT_Cod.A_Scan(a_Form, s_FFF)
        ' Passing this check only shows the form exists; the next loop gathers every catalogue
        ' base period for this form code, and sorting puts the earliest first.
        If i_Ind = -1 Then
            AADD_A_Imp(a_Imp, s_Inf_FFF, ss)
        Else
            ' ===============================================================================================
            For i_k = 0 To a_Form.GetUpperBound(0)
                If a_Form(i_k)(STAT_Cod.i_FORM_COD) = s_FFF Then
                    STAT_Cod.AAdd_S(s_FFF_Per_Lst, a_Form(i_k)(STAT_Cod.i_FORM_BASE_PER))
                End If
            Next
            Array.Sort(s_FFF_Per_Lst)
            '
            If s_YY > "50" Then
                ' Two-digit years above "50" by string comparison go to the 1900s and the rest to
                ' the 2000s: "87" gives "1987" and "24" gives "2024".
                s_YYYY = "19" & s_YY
            Else
                s_YYYY = "20" & s_YY
            End If
            '
            If s_YYYY & s_MM < s_FFF_Per_Lst(0) Then
                ' A period earlier than the form's first base period, e.g. "202312" against an
                ' earliest "202401", means the form is not catalogued yet.
                AADD_A_Imp(a_Imp, s_Inf_FFF_Per, ss)
            Else
                ' Builds the selected YYYYMM: the month "3" becomes "003", then "03", giving
                ' "202403" for the year 2024, and the block's period must match it exactly.
                s_Head_Tmp = "00" & STAT.Text_MM.Text.Trim
                s_Head_Tmp = s_Head_Tmp.Substring(s_Head_Tmp.Length - 2)
                s_Head_Tmp = STAT.Text_YYYY.Text.Trim & s_Head_Tmp
                If s_YYYY & s_MM <> s_Head_Tmp Then
                    AADD_A_Imp(a_Imp, s_Inf_YY_MM, ss)
                Else
                    ' ========= Поиск последнего значения по периоду - < года-месяц > ==============
                    For i_k = s_FFF_Per_Lst.GetUpperBound(0) To 0 Step -1
                        ' -------------------------------------------
                        If s_FFF_Per_Lst(i_k) <= s_YYYY & s_MM Then
                            ' Scanning the sorted list backwards picks the latest base period not
                            ' after the block's period: with "202301" and "202401", the period
                            ' "202403" selects "202401".
                            s_FFF_Per = s_FFF_Per_Lst(i_k)
                            Exit For
                        End If
                        ' -------------------------------------------
                    Next
                    '
                    a_Tabl = Nothing
                    ' The catalogue row with this form code and base period supplies the section
                    ' table.
                    For i_k = 0 To a_Form.GetUpperBound(0)
                        If a_Form(i_k)(STAT_Cod.i_FORM_COD) = s_FFF And _
                           a_Form(i_k)(STAT_Cod.i_FORM_BASE_PER) = s_FFF_Per Then
                            a_Tabl = a_Form(i_k)(STAT_Cod.i_FORM_RR)
                            Exit For
                        End If
                    Next
                    '
                    i_RR_Ind = STAT_Cod.A_Scan(a_Tabl, s_RR)
                    ' The section is looked up both as text and as a number from Val, so "01" can
                    ' match a numeric 1. A numeric match takes priority below.
                    i_Ind = STAT_Cod.A_Scan(a_Tabl, Val(s_RR))
                    '
                    If i_Ind = -1 And i_RR_Ind = -1 Then
                        AADD_A_Imp(a_Imp, s_Inf_RR, ss)
                    Else
                        If i_Ind >= 0 Then
                            s_RR_Lst = a_Tabl(i_Ind)(1)
                            s_Line = a_Tabl(i_Ind)(2)
                        Else
                            s_RR_Lst = a_Tabl(i_RR_Ind)(1)
                            s_Line = a_Tabl(i_RR_Ind)(2)
                        End If
                        '
                        If STAT_Cod.Is_Digit(s_Cod) Then
                            ' CInt drops leading zeros, so "007" becomes "7" before recoding and
                            ' the region check.
                            s_Cod = CInt(s_Cod).ToString
                            s_Cod = Pere_Cod(a_Perecod, s_FFF, s_Cod)
                            ' An empty recoded value or one missing from a_Reg is rejected, and
                            ' the message shows the recoded value.
                            If s_Cod.Length = 0 Or STAT_Cod.A_Scan(a_Reg, s_Cod) = -1 Then
                                AADD_A_Imp(a_Imp, s_Inf_Cod & " ( " & s_Cod & " )", ss)
                            Else
                                '
                                s_Txt_Tmp = Nothing
                                ' Drops one leading zero from each line after the header, e.g. a
                                ' line "012 5 6" becomes "12 5 6". Only the first zero is removed.
                                s_Txt = s_Txt.Replace(vbCrLf & "0", vbCrLf)
                                STAT_Cod.F_Str(s_Txt, vbCrLf, s_Txt_Tmp)
                                ' Takes only the lines after the header, and the added line break
                                ' lets the loop's split return the last line too.
                                s_Txt_Tmp += vbCrLf
                                '
                                s_Cod_Lst = ""
                                Do
                                    s_Cod_Lst = STAT_Cod.F_Str(s_Txt_Tmp, vbCrLf, s_Txt_Tmp)
                                    ' Each line is stored before it is checked.
                                    STAT_Cod.A_AddS(s_DD_Lst, s_Cod_Lst)
                                    '
                                    s_Col = s_Cod_Lst.Split(" "c)
                                    ' Each line must have one more space-separated field than
                                    ' s_Line has entries: with three entries, "12 5 6 7" passes.
                                    If s_Col.GetUpperBound(0) <> s_Line.GetUpperBound(0) + 1 Then
                                        AADD_A_Imp(a_Imp, s_Inf_Num_Col, ss & " - " & s_Cod_Lst)
                                        b_Fl = True
                                        s_Txt_Tmp = ""
                                        Exit Do
                                    End If
                                    '
                                    If s_Txt_Tmp.Length = 0 Then Exit Do
                                    '
                                Loop
                                '
                                If Not b_Fl Then
                                    ' The block is rebuilt with the "! 0000" marker and a header
                                    ' that carries the recoded unit code, so the stored text can
                                    ' be split again the same way.
                                    s_Txt_Tmp = "! 0000" & " " & s_FFF & " " & s_RR & " " & _
                                                s_YY & " " & s_MM & " " & s_Cod & vbCrLf
                                    For i_k = 0 To s_DD_Lst.GetUpperBound(0)
                                        s_Txt_Tmp += s_DD_Lst(i_k) & vbCrLf
                                    Next
                                End If
                                '
                            End If
                            '
                        Else
                            AADD_A_Imp(a_Imp, s_Inf_Cod_Int, ss)
                        End If
                        '
                    End If
                End If
            End If
            '
        End If
        '
        Return s_Txt_Tmp
        '
    End Function
    ''' <summary>
    ''' Reads the file with the system default encoding, normalises whitespace, strips ";" at line
    ''' ends and splits at "! 0000" into blocks. It loads fresh recoding tables, scans each block
    ''' while updating the progress bar, and stores the collected a_Imp in STAT.g_a_Imp. The window
    ''' title shows each stage and is restored afterwards. Returns True when the file is missing or
    ''' unreadable, no blocks are found, or the recoding tables fail.
    ''' </summary>
    Private Function TXT_Import(ByVal i_List_Box As Integer, _
                                ByVal s_File As String, _
                                ByRef a_Form() As Object, _
                                ByRef a_Cnf() As Object) As Boolean
        '
        Dim i_i As Integer = 0
        '
        Dim a_Imp() As Object = Nothing
        Dim a_Perecod() As Object = Nothing
        '
        Dim s_Dir_Arm As String
        Dim s_Dir_Dat As String
        Dim a_Dat() As String
        Dim bCancellation As Boolean
        Dim s_Text As String
        Dim s_Head_MF As String
        Dim s_Txt As String = ""

        '
        If System.IO.File.Exists(s_File) Then
            '
            s_Head_MF = Me.Text
            '
            Try
                Me.Text = "открываю файл ..."
                ' The title is saved before this Try so it can be restored even when reading
                ' fails.
                s_Txt = System.IO.File.ReadAllText(s_File, System.Text.Encoding.Default).Trim()
            Catch ex As Exception
                bCancellation = True
                MsgBox("Ошибка!!! Не могу открыть файл.", MsgBoxStyle.Critical, s_File)
            End Try
            '
            If Not bCancellation Then
                '
                Me.Text = "удаление символов табуляции ..."
                ' Tabs become spaces before the STAT_Cod cleanup passes, which work on s_Text.
                s_Txt = s_Txt.Replace(vbTab, " ").Trim
                s_Text = s_Txt
                '
                Me.Text = "удаление двойных пробелов ..."
                STAT_Cod.Del_2Space(s_Text)
                '
                Me.Text = "удаление хвостовых пробелов ..."
                STAT_Cod.Del_Hvost(s_Text)
                '
                Me.Text = "удаление лидирующих пробелов ..."
                STAT_Cod.Del_HeadSpace(s_Text)
                '
                Me.Text = "удаление пустых строк ..."
                STAT_Cod.Del_PustStr(s_Text)
                '
                Me.Text = "удаление ;"
                ' The added line break lets a ";" on the last line be removed as well.
                s_Text += vbCrLf
                If s_Text.IndexOf(";" & vbCrLf) >= 0 Then
                    s_Txt = s_Text.Replace(";" & vbCrLf, vbCrLf)
                Else
                    s_Txt = s_Text
                End If
                '
                a_Dat = Nothing
                Me.Text = "выделение матриц ..."
                STAT_Cod.Txt_Split(a_Dat, s_Txt, "! 0000")
                '
                If IsNothing(a_Dat) Then
                    bCancellation = True
                Else
                    '
                    s_Dir_Arm = STAT_Cod.Param_Cnf(a_Cnf, "DIR_ARM")
                    s_Dir_Dat = STAT_Cod.Param_Cnf(a_Cnf, "DIR_DAT")
                    ' An empty DIR_DAT setting falls back to a DAT folder under DIR_ARM.
                    If s_Dir_Dat.Length = 0 Then s_Dir_Dat = s_Dir_Arm & "\DAT"
                    '
                    bCancellation = F_A_Perecod(STAT.g_Dir_Form, a_Perecod, STAT.g_A_Reg)
                    If Not bCancellation Then
                        '
                        Me.Text = "сканирование матриц данных ..."
                        With Me.Progress_Bar
                            ' The maximum is the upper bound, so with one block both the maximum
                            ' and the value are 0.
                            .Maximum = a_Dat.GetUpperBound(0)
                            .Minimum = 0
                            For i_i = 0 To a_Dat.GetUpperBound(0)
                                .Value = i_i
                                s_Text = a_Dat(i_i).Trim
                                bCancellation = Scan_TXT_Import(a_Perecod, s_Dir_Dat, s_Text, a_Imp, STAT.g_A_Form, STAT.g_A_Reg)
                                If bCancellation Then Exit For
                            Next
                            .Value = 0
                        End With
                    End If
                    '
                End If
                '
                STAT.g_a_Imp = a_Imp
                '
            End If
            '
            Me.Text = s_Head_MF
            '
        Else
            '
            Call MsgBox("Файл не найден !!!", MsgBoxStyle.Critical, s_File)
            ' A missing file skips all processing and leaves STAT.g_a_Imp unchanged.
            bCancellation = True
            '
        End If
        '
        Return bCancellation
        '
    End Function
End Class
