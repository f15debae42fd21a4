' Displays a tree of collected data directories and exports a chosen form, for one region or for
' all regions, into Excel, Word or HTML templates. On load the tree comes either from a scan for
' the period typed in the STAT window or from the list already held in STAT.g_a_Dat. Selecting a
' node adds region children tagged directory\code. F_Otchet sends a tag to F_Otchet_ for one
' region or to Otchet_FFF_YYMM for all of them. F_Otchet_ reads the section files, and F_Cnv picks
' the template kind and output name before the matching fill routine runs.
Imports System.IO
Imports System.Text

Public Class STAT_Otchet
    ''' <summary>
    ''' Set True only while Button_FFF_YYMM_Click runs its export and reset right after;
    ''' Button_YYMM_Click forces it False before exporting every node.
    ''' </summary>
    Private bb_Diag As Boolean = False
    ''' <summary>
    ''' Turned on by F_Otchet when the configuration holds XLS_ZERO under STAT_WIN; nothing here
    ''' turns it off again, so it stays on for the rest of this form's life. XLS_Write_RR reads it
    ''' to decide whether zero values such as "0" or "0,00" are written.
    ''' </summary>
    Private b_Write_ZERO As Boolean = False                         ' Выгружать нулевые данные ?

    Private Sub STAT_Otchet_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' The nodes carry directory paths in their tags; they are dropped on close, and
        ' STAT_Otchet_Load clears and rebuilds the tree on the next open anyway.
        Tree_View.Nodes.Clear()
    End Sub

    ''' <summary>
    ''' Builds the tree in one of two modes chosen by STAT.g_b_Otch_Per. In period mode the form
    ''' codes come from a fresh directory scan for the year and month typed in STAT and become
    ''' top-level nodes. Otherwise each entry of STAT.g_a_Dat becomes a year/month node with its
    ''' form codes as children, and the whole tree is sorted by text.
    ''' </summary>
    Private Sub STAT_Otchet_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim a_Outs() As Object
        Dim a_Regs() As Object
        Dim a_RR() As String

        Dim b_Otch As Boolean
        Dim ii As Integer
        Dim i_RR As Integer
        Dim t_Node_FFF As TreeNode
        Dim t_Node_RR As TreeNode
        Dim s_FFF As String
        Dim s_Path As String
        ' Year and month are read from the main STAT window; the month goes through N_Char first.
        ' In the second mode both are overwritten for each entry from its directory name.
        Dim s_YYYY As String = STAT.Text_YYYY.Text.Trim()
        Dim s_MM As String = N_Char(Val(STAT.Text_MM.Text.Trim()))
        b_Otch = False
        Tree_View.Nodes.Clear()

        If STAT.g_b_Otch_Per Then
            ' Все отчеты за отчетный период

            STAT.g_a_Dat = Nothing
            ' F_Otchet_Per starts its first entry only when it receives Nothing, so the shared
            ' list has to be emptied before the call.
            F_Otchet_Per(STAT.g_a_Dat, STAT.g_A_Form, STAT.g_A_CNF)

            ' When no directory matches the period, g_a_Dat stays Nothing; this is reported as no
            ' data and the tree stays empty.
            If IsNothing(STAT.g_a_Dat) Then
                MsgBox("Нет данных !!!", MsgBoxStyle.Information)
            Else
                ' All directories matching one period share the same name before the dot, so
                ' F_Otchet_Per groups them into entry 0 and only that entry's codes are shown.
                a_RR = STAT.g_a_Dat(0)(1)
                Array.Sort(a_RR)

                For i_RR = 0 To a_RR.Length - 1
                    t_Node_FFF = New TreeNode()
                    t_Node_FFF.Text = a_RR(i_RR) & " - " & Name_Form(STAT.g_A_Form, a_RR(i_RR), s_YYYY, s_MM)
                    ' The tag is the full directory of that form: "...\DAT_2403" plus ".012" gives
                    ' "...\DAT_2403.012". Scan_Dir lists regions inside it, and F_Otchet treats
                    ' its 12-character last segment as a request to export every region.
                    t_Node_FFF.Tag = STAT.g_a_Dat(0)(0) & "." & a_RR(i_RR)
                    Tree_View.Nodes.Add(t_Node_FFF)
                Next
            End If
        Else
            a_Outs = STAT.g_a_Dat
            a_Regs = STAT.g_A_Form
            For ii = 0 To a_Outs.GetUpperBound(0)
                s_Path = a_Outs(ii)(0)
                ' The text after the last underscore is YYMM: "...\DAT_2403" yields "2403", which
                ' is split into year digits "24" and month "03".
                s_FFF = s_Path.Substring(s_Path.LastIndexOf("_") + 1)
                s_MM = s_FFF.Substring(2)
                s_FFF = s_FFF.Substring(0, 2)
                ' Two-digit years are windowed by string comparison: "97" is greater than "50" and
                ' becomes "1997", while "24" and "50" itself become "2024" and "2050".
                If s_FFF > "50" Then
                    s_YYYY = "19" & s_FFF
                Else
                    s_YYYY = "20" & s_FFF
                End If
                ' The directory path is both the node key and the tag. The text is year and month,
                ' e.g. "2024 03", which is what the final Sort orders by.
                t_Node_FFF = Tree_View.Nodes.Add(s_Path, s_YYYY & " " & s_MM)
                t_Node_FFF.Tag = s_Path
                a_RR = a_Outs(ii)(1)

                For i_RR = 0 To a_RR.GetUpperBound(0)
                    s_FFF = a_RR(i_RR)
                    t_Node_RR = New TreeNode()
                    t_Node_RR.Text = s_FFF & " - " & Name_Form(a_Regs, s_FFF, s_YYYY, s_MM)
                    ' Child tags use the same path.code form as in period mode, so Scan_Dir and
                    ' F_Otchet handle both trees the same way.
                    t_Node_RR.Tag = s_Path & "." & s_FFF
                    t_Node_FFF.Nodes.Add(t_Node_RR)
                Next
            Next

            ' TreeView.Sort orders nodes alphabetically by text at every level, so children end up
            ' ordered by their "code - name" text.
            Tree_View.Sort()
        End If

    End Sub

    ''' <summary>
    ''' Adds one child per region that has data files in the selected node's directory, and expands
    ''' the node. Nothing happens when the tag is not an existing directory, which is the case for
    ''' region nodes tagged directory\code. Node_Exist prevents duplicates because this runs on
    ''' every selection. The result is always False.
    ''' </summary>
    Private Function Scan_Dir(ByVal a_Reg() As Object) As Boolean
        Scan_Dir = False

        Dim a_DIRS() As String = Nothing
        Dim a_Summ() As Object = Nothing
        Dim i_ID As Integer
        Dim t_Node_select As TreeNode

        Dim s_Cod As String
        Dim s_DIR As String
        Dim s_Path As String = Tree_View.SelectedNode.Tag
        Dim s_Reg As String
        If System.IO.Directory.Exists(s_Path) Then
            If STAT.g_b_Otch_Per Then
                ' In period mode the regions come from STAT.g_a_Summ instead of a_Reg; when that
                ' is Nothing, no children are added and the node is not expanded.
                If Not IsNothing(STAT.g_a_Summ) Then
                    ' The outer list is walked from its last entry back to the first. Each entry's
                    ' rows carry a region code in column 0, and a region is added only when
                    ' Name_Reg returns a non-empty name for it from a_Reg.
                    For i_ID = STAT.g_a_Summ.GetUpperBound(0) To 0 Step -1
                        a_Summ = STAT.g_a_Summ(i_ID)

                        For ii = 0 To a_Summ.GetUpperBound(0)
                            s_Cod = a_Summ(ii)(0)
                            s_Reg = Name_Reg(a_Reg, s_Cod)
                            If s_Reg.Length > 0 Then
                                s_DIR = s_Path & "\" & s_Cod
                                ' Only files whose extension has exactly two characters, such as
                                ' "45.01", count as region data here; this is the same pattern
                                ' F_Otchet_ later reads.
                                a_DIRS = System.IO.Directory.GetFiles(s_Path, s_Cod & ".??")
                                If a_DIRS.Length > 0 Then
                                    ' s_DIR is the directory plus the code, e.g.
                                    ' "...\DAT_2403.012\45". It is not a real directory but the
                                    ' tag that F_Otchet splits into a directory and a digit code.
                                    If Not Node_Exist(Tree_View.SelectedNode, s_DIR) Then
                                        t_Node_select = New TreeNode()
                                        t_Node_select.Text = s_Reg
                                        t_Node_select.Tag = s_DIR
                                        Tree_View.SelectedNode.Nodes.Add(t_Node_select)
                                    End If
                                End If
                            End If
                        Next
                    Next

                    Tree_View.SelectedNode.Expand()
                End If
            Else
                ' Outside period mode every a_Reg row is tried, with column 0 as the code and
                ' column 1 as the node text, and a file with any extension counts.
                For ii = 0 To a_Reg.GetUpperBound(0)
                    s_Cod = a_Reg(ii)(0)
                    a_DIRS = System.IO.Directory.GetFiles(s_Path, s_Cod & ".*")
                    If a_DIRS.Length > 0 Then
                        s_DIR = s_Path & "\" & s_Cod
                        If Not Node_Exist(Tree_View.SelectedNode, s_DIR) Then
                            t_Node_select = New TreeNode()
                            t_Node_select.Text = a_Reg(ii)(1)
                            t_Node_select.Tag = s_DIR
                            Tree_View.SelectedNode.Nodes.Add(t_Node_select)
                        End If
                    End If
                Next

                Tree_View.SelectedNode.Expand()
            End If
        End If

    End Function

    ''' <summary>
    ''' Collects the form directories named DAT_YYMM.xxx under the configured DAT directory into
    ''' a_Dat, for the year and month typed in STAT. Each entry is a pair: (0) the DAT directory
    ''' joined with the name before the dot, (1) the list of suffixes after it. a_Dat must be
    ''' Nothing on entry and stays Nothing when nothing matches. The return value is never assigned,
    ''' so it is False.
    ''' </summary>
    Public Function F_Otchet_Per(ByRef a_Dat() As Object, ByRef a_Form() As Object, ByRef a_Cnf() As Object) As Boolean
        Dim a_Dir() As String                                       ' Каталоги
        Dim a_DD() As Object = Nothing
        Dim a_RR() As String = Nothing
        Dim s_Name_DAT As String = ""
        Dim i_FFF As Integer = 0
        Dim i_ID As Integer
        Dim s_FFF As String
        Dim s_Path_DAT As String
        Dim s_Path As String                                        ' Путь (каталог)

        Dim s_YYYY As String = STAT.Text_YYYY.Text.Trim()
        Dim s_MM As String = N_Char(Val(STAT.Text_MM.Text.Trim()))

        s_Path_DAT = F_Dir(a_Cnf, "DAT")                                        ' Каталог DAT

        ' For year "2024" and month "03" the pattern is "DAT_2403.???", so only three-character
        ' suffixes come back. s_YYYY needs at least four characters, otherwise Substring throws.
        a_Dir = System.IO.Directory.GetDirectories(s_Path_DAT, "DAT_" & s_YYYY.Substring(2, 2) & s_MM & ".???")

        ' Sorting keeps directories with the same name before the dot next to each other, which
        ' the grouping below relies on, and puts their suffixes in order.
        Array.Sort(a_Dir)

        a_DD = Nothing
        a_RR = Nothing
        For ii = 0 To a_Dir.GetUpperBound(0)
            s_Path = a_Dir(ii)
            ' Only the last path segment is kept, e.g. "DAT_2403.012"; a segment without a dot is
            ' ignored.
            i_ID = s_Path.LastIndexOfAny("\/".ToCharArray)
            s_Path = s_Path.Substring(i_ID + 1)

            i_ID = s_Path.IndexOf(".")
            If i_ID >= 0 Then
                s_FFF = s_Path.Substring(i_ID + 1)
                s_Path = s_Path.Substring(0, i_ID)

                ' The first directory starts the list with one entry. Later directories are
                ' compared with s_Name_DAT to decide whether to extend the current entry or start
                ' a new one.
                If IsNothing(a_Dat) Then
                    ReDim a_RR(0)
                    a_RR(0) = s_FFF
                    ReDim a_DD(1)
                    a_DD(0) = s_Path_DAT & "\" & s_Path
                    a_DD(1) = a_RR
                    A_AddOO(a_Dat, a_DD)

                    s_Name_DAT = s_Path
                ElseIf s_Path = s_Name_DAT Then
                    ' В одном отчетном году новая форма
                    a_RR = a_DD(1)

                    ' The grown code list is stored back into the pair, and the pair back at
                    ' position i_FFF, so the entry in a_Dat holds the list that A_AddS returned.
                    A_AddS(a_RR, s_FFF)
                    a_DD(1) = a_RR
                    a_Dat(i_FFF) = a_DD
                Else
                    ' Новый отчет
                    ReDim a_RR(0)
                    a_RR(0) = s_FFF
                    ReDim a_DD(1)
                    a_DD(0) = s_Path_DAT & "\" & s_Path
                    a_DD(1) = a_RR
                    A_AddOO(a_Dat, a_DD)
                    ' i_FFF is the index of the entry being extended. It counts from 0 because the
                    ' first entry is appended without incrementing it.
                    i_FFF += 1
                End If

                s_Name_DAT = s_Path
            End If
        Next

    End Function

    ''' <summary>
    ''' Returns the catalogued name of form s_FFF for the base period that Found_BasePer resolves
    ''' from the year and month. It returns an empty string when no base period is found. A row
    ''' matches only when both its code column and its base-period column agree.
    ''' </summary>
    Public Function Name_Form(ByVal a_Form() As Object, ByVal s_FFF As String, ByVal s_YYYY As String, ByVal s_MM As String) As String
        Name_Form = ""
        Dim b_Base As Boolean                                       ' Успех ?
        Dim i_Form As Integer
        Dim s_Base As String = ""

        b_Base = Found_BasePer(a_Form, s_YYYY, s_MM, s_FFF, s_Base)
        If b_Base Then
            For i_Form = 0 To a_Form.GetUpperBound(0)
                If (a_Form(i_Form)(i_FORM_COD) = s_FFF) And (a_Form(i_Form)(i_FORM_BASE_PER) = s_Base) Then Exit For
            Next
            Name_Form = a_Form(i_Form)(i_FORM_NAME)
        End If
    End Function

    ''' <summary>
    ''' Checks that a sheet's layout matches the catalogue before data is written. Header cells
    ''' listed in a_Cnv(0), from index 1 on, must read "1", "2", ... up to the column count
    ''' catalogued for section i_RR. The identifier cell in column 0 of each later a_Cnv row must
    ''' read its row number. Cell text is trimmed and stripped of tabs before comparing, each
    ''' problem is shown in a message box, and True means an error.
    ''' </summary>
    Private Function V_Format(ByVal o_Sheet As Object, ByVal a_Cnv() As Object, ByVal a_Form() As Object, ByVal s_FFF As String, ByVal s_BasePer As String, ByVal i_RR As Integer) As Boolean
        Dim a20_RR() As Object
        Dim a_RR() As Object = Nothing
        Dim a_RR_1() As String = Nothing
        Dim a_RR_2() As String = Nothing
        Dim bb_Error As Boolean
        Dim i_IND As Integer
        Dim i_STR As Integer
        Dim i_COL As Integer
        Dim s_cell_ref As String
        Dim s_val As String

        ' Шаблон
        For i_STR = 0 To a_Form.GetUpperBound(0)
            ' The template row is found by form code plus base period. Its i_FORM_RR entry lists
            ' per-section descriptors whose items 0 and 2 are the section number and the number of
            ' columns.
            If ((a_Form(i_STR)(i_FORM_COD) = s_FFF) And (a_Form(i_STR)(i_FORM_BASE_PER) = s_BasePer)) Then
                a_RR = a_Form(i_STR)(i_FORM_RR)
                Exit For
            End If
        Next
        For i_STR = 0 To a_RR.GetUpperBound(0)
            If (a_RR(i_STR)(0) = i_RR) Then
                i_IND = a_RR(i_STR)(1)
                i_COL = a_RR(i_STR)(2)
                Exit For
            End If
        Next
        a20_RR = a_Cnv(0)
        ' Идентификаторы граф
        For ii = 1 To a20_RR.GetUpperBound(0)
            ' Each header cell is read through the late-bound sheet, and an invalid reference
            ' throws, ending the check with an error. A blank cell becomes an empty string so the
            ' comparison below still works.
            s_cell_ref = a20_RR(ii)
            Try
                s_val = o_Sheet.Range(s_cell_ref).Value

                If IsNothing(s_val) Then s_val = ""

                s_val = s_val.ToString().Trim()
                s_val = s_val.Replace(vbTab, "")
                s_val = s_val.Trim()

                AAdd_S(a_RR_1, s_val)
            Catch ex As Exception
                MsgBox("Недопустимое значение ссылки на ячейку !!!", MsgBoxStyle.Critical, s_cell_ref)
                bb_Error = True
                Exit For
            End Try
        Next
        If Not bb_Error Then
            ' Only the first i_COL headers are compared, so extra header cells are allowed. A
            ' mismatch is rewritten as "expected - found": a third header reading "4" becomes "3 -
            ' 4", and the message then lists every header with the bad ones marked. Fewer header
            ' cells than i_COL is reported as a column-count mismatch.
            For ii = 0 To i_COL - 1
                If (ii <= a_RR_1.GetUpperBound(0)) Then
                    If (CStr(ii + 1) <> a_RR_1(ii)) Then
                        a_RR_1(ii) = CStr(ii + 1) & " - " & a_RR_1(ii)
                        bb_Error = True
                    End If
                Else
                    MsgBox("Число граф в матрице данных не совпадает с каталогизированным значением для раздела", MsgBoxStyle.Critical, i_RR)
                    bb_Error = True
                    Exit For
                End If
            Next
            If bb_Error Then
                s_val = "Ошибка в идентификаторах граф !!!" & vbCrLf
                For ii = 0 To a_RR_1.GetUpperBound(0)
                    s_val = s_val & a_RR_1(ii) & vbCrLf
                Next
                MsgBox(s_val, MsgBoxStyle.Critical, i_RR)
            Else
                ' Идентификаторы строк
                For ii = 1 To a_Cnv.GetUpperBound(0)
                    If (ii <= a_Cnv.GetUpperBound(0)) Then
                        s_cell_ref = a_Cnv(ii)(0)
                        ' Проверка идентификатора
                        Try
                            s_val = o_Sheet.Range(s_cell_ref).Value

                            If IsNothing(s_val) Then s_val = ""

                            s_val = s_val.ToString().Trim()
                            s_val = s_val.Replace(vbTab, "")
                            s_val = s_val.Trim()
                            AAdd_S(a_RR_2, s_val)
                        Catch ex As Exception
                            MsgBox("Недопустимое значение ссылки на ячейку !!!", MsgBoxStyle.Critical, s_cell_ref)
                            bb_Error = True
                            Exit For
                        End Try

                        a_RR_2(ii - 1) = CStr(ii) & " - " & a_RR_2(ii - 1)
                        If CStr(ii) <> s_val Then
                            bb_Error = True
                        End If
                    Else
                        MsgBox("Число строк в матрице данных не совпадает с каталогизированным значением для раздела", MsgBoxStyle.Critical, i_RR)
                        bb_Error = True
                        Exit For
                    End If
                Next
                If bb_Error Then
                    s_val = "Ошибка в идентификаторах строк !!!" & vbCrLf
                    For ii = 0 To a_RR_2.GetUpperBound(0)
                        s_val = s_val & a_RR_2(ii) & vbCrLf
                    Next
                    MsgBox(s_val, MsgBoxStyle.Critical, i_RR)
                    bb_Error = True
                End If
            End If
        End If
        V_Format = bb_Error
    End Function

    ''' <summary>
    ''' Each selection rescans the node's directory for regions, using the region catalogue in
    ''' STAT.g_A_Reg.
    ''' </summary>
    Private Sub Tree_View_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles Tree_View.AfterSelect
        Scan_Dir(STAT.g_A_Reg)
    End Sub

    Private Sub Tree_View_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tree_View.DoubleClick
        F_Otchet(Tree_View.SelectedNode.Tag)
    End Sub

    Private Sub Tree_View_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Tree_View.KeyPress
        ' Enter (character 13) or the apostrophe key (character 39) exports the selected node, the
        ' same as a double-click.
        If (e.KeyChar = ChrW(13)) Or (e.KeyChar = ChrW(39)) Then
            F_Otchet(Tree_View.SelectedNode.Tag)
        End If
    End Sub

    ''' <summary>
    ''' Refuses to run unless the selected node carries a non-empty tag, then exports that node.
    ''' </summary>
    Private Sub Button_FFF_YYMM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_FFF_YYMM.Click
        Dim b_Break As Boolean = False
        Dim s_Path As String = Tree_View.SelectedNode.Tag
        If IsNothing(s_Path) Then
            MsgBox("Выделите форму !!!", MsgBoxStyle.Critical)
            b_Break = True
        ElseIf s_Path.Length = 0 Then
            MsgBox("Выделите форму !!!", MsgBoxStyle.Critical)
            b_Break = True
        End If
        If Not b_Break Then
            bb_Diag = True
            F_Otchet(Tree_View.SelectedNode.Tag)
            bb_Diag = False
        End If
    End Sub

    ''' <summary>
    ''' Sends every top-level node's tag to F_Otchet in upper case, so a lower-case "dat_" segment
    ''' still passes the "DAT_" prefix test there.
    ''' </summary>
    Private Sub Button_YYMM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_YYMM.Click
        Dim s_YYMM As String = ""
        Dim t_Node As TreeNode = Nothing
        bb_Diag = False
        For ii = 0 To Tree_View.Nodes.Count - 1
            t_Node = Tree_View.Nodes(ii)
            s_YYMM = t_Node.Tag.ToString().ToUpper()
            F_Otchet(s_YYMM)
        Next
    End Sub

    ''' <summary>
    ''' Always returns False and does nothing else.
    ''' </summary>
    Private Function Otchet_YYMM(ByVal s_YYMM As Object) As Boolean
        Otchet_YYMM = False
    End Function

    ''' <summary>
    ''' Dispatches a node tag by its last path segment. An all-digit segment, such as "45" in
    ''' "...\DAT_2403.012\45", is a region code: the rest of the path is the form directory, and
    ''' F_Otchet_ exports that region. A 12-character segment starting with DAT_, such as
    ''' "DAT_2403.012", exports every region of that directory through Otchet_FFF_YYMM. Any other
    ''' tag does nothing and returns False.
    ''' </summary>
    Public Function F_Otchet(ByVal ss As String) As Boolean
        Dim b_FFF As Boolean
        Dim ii As Integer
        Dim s As String
        F_Otchet = False
        b_FFF = False

        ' The zero-export switch is checked against the configuration on every export, but here it
        ' can only be switched on.
        If In_A_Cnf(STAT.g_A_CNF, "XLS_ZERO", "STAT_WIN") Then b_Write_ZERO = True

        ' For a tag without a backslash the index is -1, so the whole tag is taken as the segment.
        ii = ss.LastIndexOf("\")
        s = ss.Substring(ii + 1)

        If Is_Digit(s) Then
            ss = ss.Substring(0, ii)
            b_FFF = True
            ' b_FFF is passed as the diagnostic flag. A single-region export therefore names its
            ' output after the selected node and shows a success message for a workbook.
            F_Otchet = F_Otchet_(ss, s, b_FFF)
        ElseIf s.Length = 12 Then
            ' Другое значение
            s = s.ToUpper()
            If s.Substring(0, 4) = "DAT_" Then
                Otchet_FFF_YYMM(s)
            End If
        End If
    End Function

    ''' <summary>
    ''' Uses the same grouping as F_Otchet_Per but over every directory starting with DAT, whatever
    ''' the period. a_Dat gets one entry per distinct name before the dot, each with its list of
    ''' suffixes. a_Dat must be Nothing on entry, and the return value is never assigned.
    ''' </summary>
    Public Function F_Otchet__(ByRef a_Dat() As Object, ByRef a_Form() As Object, ByRef a_Cnf() As Object) As Boolean
        Dim a_Dir() As String                                       ' Каталоги
        Dim a_DD() As Object = Nothing
        Dim a_RR() As String = Nothing
        Dim s_Name_DAT As String = ""
        Dim i_FFF As Integer = 0
        Dim i_ID As Integer
        Dim s_FFF As String
        Dim s_Path_DAT As String
        Dim s_Path As String                                        ' Путь (каталог)

        s_Path_DAT = F_Dir(a_Cnf, "DAT")                                        ' Каталог DAT

        ' DAT* also matches directories without a dot; those are skipped below.
        a_Dir = System.IO.Directory.GetDirectories(s_Path_DAT, "DAT*")

        Array.Sort(a_Dir)

        a_DD = Nothing
        a_RR = Nothing
        For ii = 0 To a_Dir.GetUpperBound(0)
            s_Path = a_Dir(ii)
            i_ID = s_Path.LastIndexOfAny("\/".ToCharArray)
            s_Path = s_Path.Substring(i_ID + 1)

            i_ID = s_Path.IndexOf(".")
            If i_ID >= 0 Then
                s_FFF = s_Path.Substring(i_ID + 1)
                s_Path = s_Path.Substring(0, i_ID)

                If IsNothing(a_Dat) Then
                    ReDim a_RR(0)
                    a_RR(0) = s_FFF
                    ReDim a_DD(1)
                    a_DD(0) = s_Path_DAT & "\" & s_Path
                    a_DD(1) = a_RR
                    A_AddOO(a_Dat, a_DD)

                    s_Name_DAT = s_Path
                ElseIf s_Path = s_Name_DAT Then
                    ' В одном отчетном году новая форма
                    a_RR = a_DD(1)

                    A_AddS(a_RR, s_FFF)
                    a_DD(1) = a_RR
                    a_Dat(i_FFF) = a_DD
                Else
                    ' Новый отчет
                    ReDim a_RR(0)
                    a_RR(0) = s_FFF
                    ReDim a_DD(1)
                    a_DD(0) = s_Path_DAT & "\" & s_Path
                    a_DD(1) = a_RR
                    A_AddOO(a_Dat, a_DD)
                    i_FFF += 1
                End If

                s_Name_DAT = s_Path
            End If
        Next

    End Function

    ''' <summary>
    ''' Fills a Word template. It copies s_File_Shb over s_File_New, opens the copy in a visible
    ''' Word instance, substitutes the period and region placeholders, replaces each data marker
    ''' with its value and saves. It returns True only when the copy fails; Word has already been
    ''' started by then, but no document is opened.
    ''' </summary>
    Private Function F_Otchet_DOC(ByVal a_DD() As Object, ByVal s_File_Shb As String, ByVal s_File_New As String, ByVal s_Cod As String, ByVal s_MM As String, ByVal s_YYYY As String) As Boolean
        F_Otchet_DOC = False
        Dim a_DD_Dat() As Object
        Dim a_DD_RR() As Object
        Dim a_DD_Str() As String
        Dim i_DAT As Integer
        Dim i_RR As Integer
        Dim i_Row As Integer
        Dim i_Col As Integer
        Dim i_SS As Integer
        Dim s_Range As String
        Dim s_Replace As String
        Dim o_Word As Object = Nothing
        Dim o_Doc As Object = Nothing
        Dim o_Range As Object = Nothing

        o_Word = CreateObject("Word.Application")                                           ' Создаем объект - приложение Word

        Try
            System.IO.File.Copy(s_File_Shb, s_File_New, True)                             ' Копирование файла
        Catch ex As Exception
            F_Otchet_DOC = True
            MsgBox("Ошибка при копировании файла !!!", MsgBoxStyle.Critical, s_File_Shb)
        End Try

        If Not F_Otchet_DOC Then
            o_Word.Visible = True
            o_Doc = o_Word.Documents.Open(s_File_New)

            ' The period and unit are those of the report exported, not the main window's.
            F_Replace_(o_Doc.Range, "отчетный_период", Name_Mes(CInt(s_MM)) & " " & s_YYYY)
            F_Replace_(o_Doc.Range, "наименование_региона", Name_Reg(STAT.g_A_Reg, s_Cod))

            o_Range = o_Doc.Range

            ' a_DD holds one pair per section: (0) the section number and (1) its rows. Each row
            ' is a string array with the row number in element 0 and values from element 1 on.
            ' Sections and rows are walked from last to first.
            For i_DAT = a_DD.GetUpperBound(0) To 0 Step -1
                a_DD_Dat = a_DD(i_DAT)
                i_Col = a_DD_Dat(0)
                a_DD_RR = a_DD_Dat(1)

                For i_RR = a_DD_RR.GetUpperBound(0) To 0 Step -1
                    a_DD_Str = a_DD_RR(i_RR)
                    i_Row = a_DD_Str(0)

                    For i_SS = 1 To a_DD_Str.Length - 1
                        ' The marker is a tab followed by section, row and value position joined
                        ' by backslashes: section 2, row 5, third value gives tab & "2\5\3".
                        s_Range = vbTab & CStr(i_Col) & "\" & CStr(i_Row) & "\" & CStr(i_SS)
                        s_Replace = a_DD_Str(i_SS)

                        F_Replace_(o_Range, s_Range, s_Replace)
                    Next
                Next
            Next

            ' The filled copy is saved and left open in the Word window.
            o_Doc.Save()

            MsgBox("Отчет выгружен в файл !!!" & vbCrLf & vbCrLf & s_File_New, MsgBoxStyle.Information, "OK !!!")
        End If
    End Function

    ''' <summary>
    ''' Exports every region found in one form directory, named like "DAT_2403.012" under the
    ''' configured DAT directory. Region codes are the numeric base names of files with
    ''' two-character extensions, each taken once in listing order. F_Otchet_ runs for each code
    ''' with diagnostics off, and the loop stops at the first code that reports an error. The window
    ''' title shows the directory, then the current code, and is restored at the end.
    ''' </summary>
    Private Function Otchet_FFF_YYMM(ByVal s_FFF_YYMM As String) As Boolean
        Otchet_FFF_YYMM = False
        Dim b_Diag As Boolean = False
        Dim s_Path_FFF_YYMM As String = F_Dir(STAT.g_A_CNF, "DAT") & "\" & s_FFF_YYMM
        Dim s_Text As String = Text
        Dim s_File As String = ""
        Dim a_File() As String
        Dim a_Cod() As String
        a_Cod = Nothing
        a_File = Nothing
        Text = s_Path_FFF_YYMM

        a_File = System.IO.Directory.GetFiles(s_Path_FFF_YYMM, "*.??")
        If a_File.Length > 0 Then
            For ii = 0 To a_File.Length - 1
                s_File = a_File(ii)
                s_File = s_File.Substring(s_File.LastIndexOfAny("\/".ToCharArray) + 1)
                s_File = s_File.Substring(0, s_File.IndexOf("."))
                ' Files "45.01" and "45.02" both yield "45", so that code is added only once;
                ' non-numeric base names are ignored.
                If IsNumeric(s_File) Then
                    If IsNothing(a_Cod) Then
                        A_AddS(a_Cod, s_File)
                    ElseIf Array.IndexOf(a_Cod, s_File) = -1 Then
                        A_AddS(a_Cod, s_File)
                    End If
                End If
            Next
            ' When files exist but none has a numeric base name, no message is shown at all.
            If Not IsNothing(a_Cod) Then
                For ii = 0 To a_Cod.Length - 1
                    s_File = a_Cod(ii)
                    Text = s_File
                    Otchet_FFF_YYMM = F_Otchet_(s_Path_FFF_YYMM, s_File, b_Diag)
                    If Otchet_FFF_YYMM Then Exit For
                Next
                ' The summary message appears only if every region exported without error.
                If Not Otchet_FFF_YYMM Then
                    MsgBox("Отчеты выгружены !!!!", MsgBoxStyle.Information)
                End If
            End If
        Else
            MsgBox("Нет данных !!!", MsgBoxStyle.Critical)
        End If
        Text = s_Text
    End Function

    ''' <summary>
    ''' Fills HTML templates instead of a workbook. Each file in a_HTM is read whole, markers such
    ''' as "&gt;1\1\2&lt;" (section, row, value position) are replaced with data text, and the
    ''' result is written next to s_File_XLS. Section numbering runs on across the files, so a later
    ''' file continues with the section where the earlier ones stopped. Returns True only when
    ''' writing a file fails.
    ''' </summary>
    Private Function XLS_Otchet_HTM(ByVal a_DD() As Object, ByVal a_Cnv() As Object, ByVal s_File_XLS As String, _
        ByVal a_Form() As Object, ByVal s_FFF As String, ByVal s_BasePer As String, _
        ByVal s_MM As String, ByVal s_YYYY As String, ByVal s_Reg As String, ByVal s_Cod As String, _
        ByVal a_HTM() As String, ByVal b_Diag As Boolean) As Boolean

        Dim a_DD_RR() As Object = Nothing
        Dim a_DD_Str() As String = Nothing
        Dim a_Result() As String = Nothing

        Dim i_Err As Boolean                                        ' Ошибка
        Dim i_Error As Boolean                                      ' Ошибка
        Dim i_Skip As Boolean                                       ' Ошибка
        Dim i_KF As Integer                                         ' Число контрольных форм
        Dim i_Step As Integer                                       ' Число выгруженных данных
        Dim ii As Integer                                           ' Номер раздела в тэге
        Dim i_DD As Integer                                         ' Индекс раздела
        Dim i_DAT As Integer                                        ' Индекс раздела данных
        Dim i_RR As Integer                                         ' Индекс подраздела данных
        Dim i_Col As Integer                                        ' Индекс графы
        Dim i_SS As Integer                                         ' Индекс строки
        Dim i_S As Long                                             ' Найденная позиция
        Dim i_File As Integer
        Dim s_SS As String
        Dim s_Tag As String                                         ' Искомый тэг
        Dim s_HTM As String                                         ' Содержание выходного HTML-файла
        Dim s_Val As String                                         ' Разделяемое значение
        Dim s_File_Out As String = ""                               ' Выходной файл выгрузки
        Dim s_Old_VV As String
        Dim s_Text As String

        Dim x_Error As Exception = Nothing

        Progress_Bar.Minimum = 0                                                ' В PROGRESS_BAR - Минимум
        ' i_KF is the expected total number of values from F_I_Max. Each value processed adds one
        ' to i_Step, and comparing the two at the end tells whether all data was placed.
        i_KF = F_I_Max(a_DD)                                                    ' Число контрольных форм
        Progress_Bar.Maximum = i_KF + 1                                         ' В PROGRESS_BAR - Максимум
        i_Step = 0
        ii = 1

        s_Old_VV = STAT_VV.Text
        For i_File = 0 To a_HTM.GetUpperBound(0)
            s_File_Out = a_HTM(i_File)
            s_HTM = System.IO.File.ReadAllText(s_File_Out, System.Text.Encoding.Default)                    ' Чтение HTML-файла
            i_Error = False
            i_Skip = False
            ' The section loop starts at ii - 1, the first section not yet placed, which is
            ' carried over from the previous file.
            For i_DD = ii - 1 To a_DD.GetUpperBound(0)
                a_DD_RR = a_DD(i_DD)(1)                                         ' Цифровые данные

                For i_DAT = 0 To a_DD_RR.GetUpperBound(0)
                    a_DD_Str = a_DD_RR(i_DAT)                                   ' Строки
                    For i_RR = 1 To a_DD_Str.GetUpperBound(0)
                        i_Step += 1
                        Progress_Bar.Value = i_Step

                        ' ii is a running section counter, not the section number stored in a_DD.
                        ' For the first section, first row, second value the tag is ">1\1\2<", and
                        ' Replace changes every occurrence of it.
                        s_Tag = ">" & ii & "\" & i_DAT + 1 & "\" & i_RR & "<"   ' Формирование тэга в формате ">1\1\2<"
                        i_S = s_HTM.IndexOf(s_Tag)                              ' Найденная позиция

                        ' A match at position 0 is treated as not found.
                        If i_S > 0 Then
                            ' Тэг найден 
                            s_Val = a_DD_Str(i_RR)                              ' Данные
                            s_HTM = s_HTM.Replace(s_Tag, ">" & s_Val & "<")     ' Вставка данных
                        Else
                            ' Тэг не найден
                            If i_Step >= i_KF Then
                                i_Error = True
                                Exit For
                            ElseIf (i_DAT = 0) And (i_RR = 1) Then
                                i_Skip = True
                                i_Step -= 1
                                ii -= 1
                                Exit For
                            End If
                        End If
                    Next

                    If i_Error Or i_Skip Then Exit For
                Next

                ii = ii + 1
                If i_Error Then Exit For
            Next

            ' A file is written when all its tags were processed; the last template is always
            ' written, even after an error.
            If Not i_Error Or i_File = a_HTM.GetUpperBound(0) Then
                s_File_Out = a_HTM(i_File)
                ' Output name example: s_File_XLS "E:\EXP\45_012_2403 - R.XLS", form "012", year
                ' "2024", month "03", region name "R" and template "F1.HTM" give "E:\EXP\012_2403
                ' - R - F1.HTM". The region name is fetched again from Name_Reg, replacing the
                ' s_Reg argument.
                s_SS = s_File_Out.Substring(s_File_Out.LastIndexOfAny("\/".ToCharArray) + 1)
                s_Reg = Name_Reg(STAT.g_A_Reg, s_Cod)
                s_File_Out = s_File_XLS.Substring(0, s_File_XLS.LastIndexOf("\") + 1) & _
                    s_FFF & "_" & s_YYYY.Substring(2) & s_MM & " - " & s_Reg & " - " & s_SS

                STAT_VV.Text = s_File_Out
                A_AddS(a_Result, s_File_Out)                                                                    ' Запись наименования файла в массив результатов         

                Try
                    ' Written with the system default code page, the same encoding used to read
                    ' the template.
                    System.IO.File.WriteAllText(s_File_Out, s_HTM, System.Text.Encoding.Default)                    ' Запись преобразованной формы в HTML-файл
                Catch ex As Exception
                    i_Err = True
                    x_Error = ex
                End Try

                If i_Err Then
                    MsgBox(s_File_Out, MsgBoxStyle.Critical, "Ошибка при записи в файл !!!")
                    i_Err = True
                    Exit For
                End If
            End If
        Next

        Progress_Bar.Value = 0                                                  ' Обнуление в PROGRESS_BAR
        STAT_VV.Text = s_Old_VV

        ' A count mismatch is only reported, and files already written stay in place. When the
        ' counts match, the output names are listed if b_Diag is set, with a singular or plural
        ' title.
        If i_Step <> i_KF Then
            ' Выгружены не все данные !!!
            MsgBox("Выгружены не все данные !!!", MsgBoxStyle.Critical, i_Step & " <> " & i_KF)
        Else
            s_Text = ""
            For ii = 0 To a_Result.GetUpperBound(0)
                s_Text = s_Text & vbCrLf & a_Result(ii)
            Next
            If b_Diag Then
                If a_Result.Length = 1 Then
                    MsgBox(s_Text, MsgBoxStyle.Information, "Информация выгружена в файл !!!")
                Else
                    MsgBox(s_Text, MsgBoxStyle.Information, "Информация выгружена в файлы !!!")
                End If
            End If
        End If

        XLS_Otchet_HTM = i_Err
    End Function

    ''' <summary>
    ''' Replaces placeholders in an Excel range: the period placeholder with month name and year,
    ''' the region-name placeholder with Name_Reg's result, and the region-code placeholder with
    ''' s_Cod. Each Replace runs only after Find locates the text. Per-region substitutions then
    ''' come from SHIF.CSV in STAT.g_Dir_Shif. The return value is always False.
    ''' </summary>
    Private Function Replace_ALL(ByRef o_Range As Object, ByVal s_MM As String, ByVal s_YYYY As String, ByVal s_Cod As String, ByVal s_Reg As String) As Boolean
        Replace_ALL = False

        Dim a_Text_Dir() As String = Nothing
        Dim a_Text_Tab() As String = Nothing
        Dim a_Text_File() As String = Nothing
        Dim ii_1 As Integer
        Dim ii_2 As Integer
        Dim o_Test As Object = Nothing
        Dim s_FILE As String
        Dim s_Text As String
        Dim s_Text_Dir As String


        o_Test = o_Range.find("отчетный_период")
        If Not IsNothing(o_Test) Then
            o_Range.Replace("отчетный_период", Name_Mes(CInt(s_MM)) & " " & s_YYYY)
        End If

        o_Test = o_Range.find("наименование_региона")
        If Not IsNothing(o_Test) Then
            s_Reg = Name_Reg(STAT.g_A_Reg, s_Cod)
            o_Range.Replace("наименование_региона", s_Reg)
        End If

        o_Test = o_Range.find("код_региона")
        If Not IsNothing(o_Test) Then
            o_Range.Replace("код_региона", s_Cod)
        End If

        s_Text_Dir = STAT.g_Dir_Shif & "\SHIF.CSV"                             ' Подстановки в чтение *.CSV-файла

        If File.Exists(s_Text_Dir) Then
            s_Text = File.ReadAllText(s_Text_Dir, System.Text.Encoding.Default).Trim() & vbCrLf

            ' SHIF.CSV is tab-separated. Its first line names one placeholder per column, and the
            ' first field of each line is a region code. For code "45", header "CODE<tab>HEAD" and
            ' line "45<tab>X", "HEAD" becomes "X" and "CODE" becomes "45". The header line is also
            ' tested against the code, and a file whose header has a single column is ignored.
            Txt_Split(a_Text_File, s_Text, vbCrLf)
            s_Text = a_Text_File(0)
            a_Text_Dir = s_Text.Split(vbTab)
            If a_Text_Dir.Length > 1 Then
                For ii_1 = 0 To a_Text_File.GetUpperBound(0)
                    s_Text = a_Text_File(ii_1)
                    a_Text_Tab = s_Text.Split(vbTab)
                    If a_Text_Tab.Length > 1 Then
                        s_FILE = a_Text_Tab(0)
                        If s_FILE.Trim() = s_Cod Then
                            For ii_2 = 0 To a_Text_Dir.GetUpperBound(0)
                                ' A line with fewer fields than the header only fills the
                                ' placeholders it has values for.
                                If a_Text_Tab.Length > ii_2 Then
                                    o_Test = o_Range.find(a_Text_Dir(ii_2))
                                    If Not IsNothing(o_Test) Then
                                        o_Range.Replace(a_Text_Dir(ii_2), a_Text_Tab(ii_2))
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads one region's section files from form directory ss and hands them to F_Cnv. Files named
    ''' s_Cod with a two-character extension are read in sorted order. Digit extensions become
    ''' section numbers ("45.01" is section 1), and DD_Array loads each file. a_DD collects (section
    ''' number, data) pairs. Returns True on a read or export error.
    ''' </summary>
    Private Function F_Otchet_(ByVal ss As String, ByVal s_Cod As String, ByVal b_Diag As Boolean) As Boolean
        Dim b_Err As Boolean = False
        Dim a_DD() As Object = Nothing
        Dim a_DD_Str() As Object = Nothing
        Dim a_DD_FFF() As Object = Nothing
        Dim a_Files() As String = System.IO.Directory.GetFiles(ss, s_Cod & ".??")
        Dim i_FFF As Integer
        Dim s_FFF As String
        Dim s_Path As String
        Array.Sort(a_Files)
        For ii = 0 To a_Files.GetUpperBound(0)
            s_Path = a_Files(ii)
            s_FFF = s_Path.Substring(s_Path.LastIndexOf(".") + 1)
            If Is_Digit(s_FFF) Then
                i_FFF = s_FFF
                a_DD_Str = Nothing
                b_Err = DD_Array(a_DD_Str, s_Path)
                ' A read error stops at that file, the pairs gathered so far are dropped, and the
                ' user is asked to pick a form or region.
                If b_Err Then Exit For
                ReDim a_DD_FFF(1)
                a_DD_FFF(0) = i_FFF
                a_DD_FFF(1) = a_DD_Str
                A_AddOO(a_DD, a_DD_FFF)
            End If
        Next
        If Not b_Err Then
            ' Only the last segment is passed, with its leading backslash, e.g. "\DAT_2403.012".
            ' F_Cnv relies on that backslash because it takes the period from characters 5 to 8.
            b_Err = F_Cnv(a_DD, STAT.g_A_Form, STAT.g_A_CNF, ss.Substring(ss.LastIndexOf("\")), s_Cod, b_Diag)
        Else
            MsgBox("Выберите форму или регион !!!", MsgBoxStyle.Information)
        End If

        F_Otchet_ = b_Err
    End Function

    ''' <summary>
    ''' Chooses the template and output file for one region export. The form code follows the last
    ''' dot of ss, and the period is its characters 5-8: "\DAT_2403.012" gives code "012", YYMM
    ''' "2403", year "2024", month "03". Using the base period from Found_BasePer, it looks in the
    ''' FORM directory for an XLS template, then a DOC template, then HTML templates, and writes to
    ''' the EXPORT directory. Returns True when the form is not catalogued for the period or an
    ''' earlier step fails.
    ''' </summary>
    Public Function F_Cnv(ByVal a_DD() As Object, ByRef a_Form() As Object, ByRef a_Cnf() As Object, ByVal ss As String, ByVal s_Cod As String, ByVal b_Diag As Boolean) As Boolean

        Dim a_Conv() As Object = Nothing
        Dim a_Sheet_D() As String = Nothing
        Dim a_Sheet_S() As String = Nothing
        Dim b_Err As Boolean
        Dim b_Found As Boolean
        Dim i_POS As Integer
        Dim i_Error As Boolean = False

        i_POS = ss.LastIndexOf(".")
        Dim s_FFF As String = ss.Substring(i_POS + 1)                       ' Код формы
        Dim s_File As String                                                ' Шаблон
        Dim s_FILE_New As String                                            ' Файл выгрузки
        Dim s_YYMM As String = ss.Substring(5, 4)                           ' Отчетный год и месяц
        ' The whole YYMM is compared as a string: "9701" is above "50" and gives "1997", while
        ' "2403" gives "2024".
        Dim s_YYYY As String = IIf(s_YYMM > "50", "19" & s_YYMM.Substring(0, 2), "20" & s_YYMM.Substring(0, 2))      ' Отчетный год
        Dim s_BASE As String = ""                                           ' Отчетность за базовый период

        b_Found = Found_BasePer(a_Form, s_YYYY, s_YYMM.Substring(2), s_FFF, s_BASE)
        If b_Found Then
            Dim s_Dir As String = F_Dir(a_Cnf, "FORM")
            ' The template name is the form code, an underscore, the base period from its third
            ' character on, and .XLS, in the FORM directory.
            s_File = s_Dir & "\" & s_FFF & "_" & s_BASE.Substring(2) & ".XLS"

            If File.Exists(s_File) Then
                ' The i_Error set by F_A_FilesCnv is later passed to XLS_Otchet as b_New. There it
                ' turns on V_Format and the layout in which conversion rows start at element 1.
                i_Error = Stat_LoadDD.F_A_FilesCnv(a_Sheet_D, s_Dir, a_Cnf, s_FFF, s_BASE)
                If a_Sheet_D.Length > 0 Then
                    b_Err = Stat_LoadDD.F_A_Cnv(a_Sheet_D, a_Conv, i_Error)
                    If Not b_Err Then
                        s_File = s_Dir & "\" & s_FFF & "_" & s_BASE.Substring(2) & ".XLS"
                        If Not System.IO.File.Exists(s_File) Then
                            MsgBox("Нет файла " & vbCrLf & s_File, MsgBoxStyle.Information, "ОШИБКА !!!")
                            b_Err = True
                        End If

                        If Not b_Err Then
                            ' Исправления от 3.04.2014
                            s_Dir = F_Dir(a_Cnf, "EXPORT")
                            Dim s_MES As String = ""
                            Dim s_OutTree As String
                            Try
                                ' When b_Diag is set, the selected node's text names the output.
                                ' With no selected node the exception is swallowed, and the name
                                ' falls back to the region name.
                                s_OutTree = Tree_View.SelectedNode.Text
                                s_MES = " - " & s_OutTree
                            Catch ex As Exception
                            End Try
                            If Not b_Diag Then s_MES = ""
                            ' Naming examples with code "45", form "012", YYMM "2403": diagnostics
                            ' with node text "T" give "012_2403 - T.XLS". Otherwise region name
                            ' "R" gives "45_012_2403 - R.XLS", or "45_012_2403.XLS" when the
                            ' region has no name.
                            If s_MES.Length = 0 Then
                                s_MES = Name_Reg(STAT.g_A_Reg, s_Cod)
                                If s_MES.Length = 0 Then
                                    s_FILE_New = s_Dir & "\" & s_Cod & "_" & s_FFF & "_" & s_YYMM & ".XLS"
                                Else
                                    s_FILE_New = s_Dir & "\" & s_Cod & "_" & s_FFF & "_" & s_YYMM & " - " & s_MES & ".XLS"
                                End If
                            Else
                                s_FILE_New = s_Dir & "\" & s_FFF & "_" & s_YYMM & s_MES & ".XLS"
                            End If
                            ' Копирование шаблона в файл выгрузки
                            Try
                                ' The template is copied over any existing file of that name, so
                                ' every export starts from the unfilled template.
                                System.IO.File.Copy(s_File, s_FILE_New, True)
                            Catch ex As Exception
                                MsgBox(s_File, MsgBoxStyle.Critical, "Ошибка при копировании файла !!!")
                                b_Err = True
                            End Try

                            If Not b_Err Then
                                ' Выгрузка данных
                                XLS_Otchet(a_DD, a_Conv, s_FILE_New, i_Error, a_Form, s_FFF, s_BASE, s_YYMM.Substring(2, 2), s_YYYY, s_MES, s_Cod, a_Sheet_S, b_Diag)
                            End If
                        End If
                    End If
                End If
            Else
                s_Dir = F_Dir(a_Cnf, "EXPORT")
                Dim s_MES As String
                ' With no XLS template, a DOC template with the same base name is tried, then HTML
                ' templates; a_Conv stays Nothing on these paths.
                Dim s_FILE_DOC As String = s_File.Replace(".XLS", ".DOC")              ' Файл отчета с расширением DOC

                If System.IO.File.Exists(s_FILE_DOC) Then
                    s_FILE_New = s_Dir & "\" & s_Cod & "_" & s_FFF & "_" & s_YYMM & ".DOC"
                    F_Otchet_DOC(a_DD, s_FILE_DOC, s_FILE_New, s_Cod, s_YYMM.Substring(2, 2), s_YYYY)
                Else
                    ' Поиск файлов HTML
                    F_A_HTM(a_Sheet_S, s_FFF, s_BASE)
                    If IsNothing(a_Sheet_S) Then
                        MsgBox("Нет файлов *.HTM", MsgBoxStyle.Information, "ОШИБКА !!!")
                        b_Err = True
                    Else
                        Dim s_OutTree As String
                        s_MES = ""
                        Try
                            s_OutTree = Tree_View.SelectedNode.Text
                            s_MES = " - " & s_OutTree
                        Catch ex As Exception
                        End Try
                        ' Here the node text is used whatever b_Diag is, so the region name is
                        ' appended only when no node is selected. The .XLS name only supplies the
                        ' output directory, because XLS_Otchet_HTM builds its own file names.
                        s_FILE_New = s_Dir & "\" & s_Cod & "_" & s_FFF & "_" & s_YYMM
                        If s_MES.Length = 0 Then
                            s_MES = Name_Reg(STAT.g_A_Reg, s_Cod)
                            If s_MES.Length > 0 Then s_FILE_New = s_FILE_New & " - " & s_MES
                        End If
                        s_FILE_New = s_FILE_New & ".XLS"

                        XLS_Otchet(a_DD, a_Conv, s_FILE_New, i_Error, a_Form, s_FFF, s_BASE, s_YYMM.Substring(2, 2), s_YYYY, s_MES, s_Cod, a_Sheet_S, b_Diag)
                    End If
                End If
            End If
        Else
            MsgBox("Форма не каталогизирована для данного отчетного периода !!!", MsgBoxStyle.Critical, s_FFF)
            b_Err = True
        End If

        F_Cnv = b_Err
    End Function

    ''' <summary>
    ''' Fills a workbook copy through Excel automation, or passes the work to XLS_Otchet_HTM when
    ''' HTML templates are given. Excel is started either way and quit at the end. For a workbook,
    ''' XLS_V_Lists and Replace_ALL substitute identifiers and placeholders, and then each
    ''' conversion block is written as one section. In the workbook path it returns True on an open,
    ''' check or write error.
    ''' </summary>
    Private Function XLS_Otchet(ByVal a_DD() As Object, ByVal a_Cnv() As Object, ByVal s_File As String, ByVal b_New As Boolean, _
        ByVal a_Form() As Object, ByVal s_FFF As String, ByVal s_BasePer As String, _
        ByVal s_MM As String, ByVal s_YYYY As String, ByVal s_Reg As String, ByVal s_Cod As String, _
        ByVal a_HTM() As String, ByVal b_Diag As Boolean) As Boolean

        Dim b_Error As Boolean

        Dim i_L As Integer
        Dim i_R As Integer
        Dim i_C As Integer
        Dim i_Cnv As Integer

        Dim st_Old_VV As String = STAT_VV.Text

        Dim a20_RR() As Object = Nothing
        Dim o_Excel As Object = Nothing
        Dim o_WorkBook As Object = Nothing
        Dim o_WorkSheet As Object = Nothing
        Dim o_UseRange As Object = Nothing
        Dim o_Rows_Column As Object = Nothing

        o_Excel = CreateObject("Excel.Application")                                         ' Создаем объект - приложение Excel

        If IsNothing(a_HTM) Then
            o_Excel.Visible = False

            If System.IO.File.Exists(s_File) Then
                Try
                    o_Excel.Workbooks.Open(s_File)                                                      ' Открываем рабочую книгу.
                Catch ex As Exception
                    MsgBox("Ошибка при открытии рабочей книги MS EXCEL !!!", MsgBoxStyle.Critical, s_File)
                    b_Error = True
                End Try

                If Not b_Error Then
                    ' Замена идентификаторов файла
                    b_Error = Stat_LoadDD.XLS_V_Lists(a_Cnv, o_Excel)
                    If Not b_Error Then
                        o_WorkBook = o_Excel.ActiveWorkbook                                                     ' Рабочая книга. В книге содержится один или несколько листов данных

                        For i_L = 1 To o_WorkBook.Worksheets.count
                            STAT_VV.Text = "ЛИСТ " & CStr(i_L)
                            o_WorkSheet = o_WorkBook.Worksheets.Item(i_L)                                       ' Лист - основная структурная единица XLS-файла. Содержит одну или несколько таблиц
                            o_WorkSheet.Activate()
                            o_UseRange = o_WorkSheet.UsedRange                                                  ' Используемый лист
                            ' Placeholders are replaced on every sheet of the workbook, not only
                            ' on the sheets named in a_Cnv.
                            Replace_ALL(o_UseRange, s_MM, s_YYYY, s_Cod, s_Reg)
                        Next

                        i_R = 0                                                                             ' Начальная строка данных
                        With Progress_Bar                                                                   ' Шкала вызванного процесса
                            .Minimum = 0                                                                    ' В PROGRESS_BAR - Минимум
                            i_L = 1                                                                         ' Раздел
                            STAT_VV.Text = "Раздел " & CStr(i_L)
                            .Maximum = F_I_Max(a_DD) + 1                                                       ' В PROGRESS_BAR - Максимум
                            If STAT_VV.Progress_Bar.Visible Then
                                STAT_VV.Progress_Bar.Minimum = 0
                                STAT_VV.Progress_Bar.Maximum = .Maximum
                            End If

                            ' Each a_Cnv entry holds a sheet index in (0) and a list of conversion
                            ' blocks in (1). i_L counts sections across all sheets, so the third
                            ' block overall is section 3 wherever it sits.
                            For i_Cnv = 0 To a_Cnv.GetUpperBound(0)
                                i_C = a_Cnv(i_Cnv)(0)                                                       ' Индекс листа
                                o_WorkSheet = o_WorkBook.Worksheets.Item(i_C)                               ' Лист - основная структурная единица XLS-файла. Содержит одну или несколько таблиц
                                o_WorkSheet.Activate()
                                a20_RR = a_Cnv(i_Cnv)(1)

                                For i_S = 0 To a20_RR.GetUpperBound(0)
                                    If b_New Then
                                        ' With b_New, the sheet's header and row identifiers are
                                        ' checked for section i_L before any of its data is
                                        ' written.
                                        b_Error = V_Format(o_WorkSheet, a20_RR(i_S), a_Form, s_FFF, s_BasePer, i_L)
                                    End If
                                    ' Форматы:
                                    If Not b_Error Then
                                        ' A_Scan1 confirms that section i_L is present in a_DD,
                                        ' but the data is then taken by position, a_DD(i_L - 1),
                                        ' so a_DD has to hold its sections in order from 1.
                                        If (A_Scan1(a_DD, i_L) >= 0) Then
                                            ' i_R is passed by reference and keeps counting across
                                            ' sections to drive the progress bars.
                                            b_Error = XLS_Write_RR(o_WorkSheet, a_DD(i_L - 1)(1), a20_RR(i_S), i_R, b_New)
                                        Else
                                            MsgBox("Ошибка при чтении данных !!!", MsgBoxStyle.Critical, "РАЗДЕЛ " & CStr(i_L))
                                            b_Error = True
                                            Exit For
                                        End If
                                    End If
                                    If b_Error Then Exit For
                                    i_L += 1

                                    STAT_VV.Text = "Раздел " & CStr(i_L)
                                Next
                                If b_Error Then Exit For
                            Next
                            .Value = 0                                                                          ' Обнуление в PROGRESS_BAR
                            o_UseRange = Nothing
                            o_WorkSheet = Nothing

                            ' A section that failed leaves the workbook unsaved.
                            If Not b_Error Then Workbook_Save(o_Excel, b_Diag, s_File, a_Cnv)
                        End With
                    End If
                End If
            Else
                MsgBox(s_File, MsgBoxStyle.Critical, "Файл не найден !!!")
                b_Error = True
            End If

            STAT_VV.Text = st_Old_VV
        Else
            XLS_Otchet_HTM(a_DD, a_Cnv, s_File, _
                    a_Form, s_FFF, s_BasePer, s_MM, s_YYYY, s_Reg, s_Cod, a_HTM, b_Diag)
        End If

        ' Excel is quit on both paths, including after an error.
        o_Excel.quit
        o_Excel = Nothing
        XLS_Otchet = b_Error
    End Function

    ''' <summary>
    ''' Saves the workbook. When the configuration has XLS_PROTECT under STAT_WIN, it also protects
    ''' each sheet named in a_Cnv and saves again. The Excel window is then made visible, and with
    ''' b_Diag the file name is shown. A save exception shows a message and is otherwise absorbed.
    ''' </summary>
    Private Function Workbook_Save(ByRef o_Excel As Object, ByVal b_Diag As Boolean, ByVal s_File As String, ByVal a_Cnv() As Object) As Boolean
        Workbook_Save = False
        Dim i_Cnv As Integer
        Dim i_SS As Integer
        Dim a20_RR() As Object = Nothing
        Dim o_WorkBook As Object = o_Excel.ActiveWorkbook
        If STAT_VV.Progress_Bar.Visible Then STAT_VV.Progress_Bar.Value = 0
        Try
            o_WorkBook.Save()

            If In_A_Cnf(STAT.g_A_CNF, "XLS_PROTECT", "STAT_WIN") Then
                ' ЗАЩИТА
                For i_Cnv = 0 To a_Cnv.GetUpperBound(0)
                    i_SS = a_Cnv(i_Cnv)(0)
                    a20_RR = a_Cnv(i_Cnv)(1)
                    For i_L = 0 To a20_RR.GetUpperBound(0)
                        Workbook_Save = XLS_PROTECT(o_Excel, a20_RR, i_SS)
                        If Workbook_Save Then Exit For
                    Next

                    If Workbook_Save Then Exit For
                Next

                o_WorkBook.Save()

            End If
            o_Excel.visible = True
            If b_Diag Then MsgBox(s_File, MsgBoxStyle.Information, "Информация выгружена в файл !!!")
        Catch ex As Exception
            MsgBox("Ошибка при сохранении рабочей книги !!!", MsgBoxStyle.Critical, s_File)
        End Try
    End Function

    ''' <summary>
    ''' Tells whether cell reference ss appears anywhere in a list of conversion blocks, searching
    ''' inside each row array of each block. The comparison is exact, so "c5" does not match "C5".
    ''' </summary>
    Private Function In_A_Cnv(ByVal a_Cnv() As Object, ByVal ss As String) As Boolean
        In_A_Cnv = False
        Dim i_Cnv, i_P As Integer
        Dim a_LR() As Object = Nothing

        For i_Cnv = 0 To a_Cnv.GetUpperBound(0)
            a_LR = a_Cnv(i_Cnv)
            For i_P = 0 To a_LR.GetUpperBound(0)
                If Array.IndexOf(a_LR(i_P), ss) >= 0 Then
                    In_A_Cnv = True
                    Exit For
                End If
            Next
            If In_A_Cnv Then Exit For
        Next
    End Function

    ''' <summary>
    ''' Unlocks every cell in the used range of sheet i_List that is not referenced in the
    ''' conversion blocks, then protects the sheet, so only the referenced cells stay locked.
    ''' Addresses come from counters that start at 1, which treats the used range's first cell as
    ''' A1. The return value is never assigned, so it is False.
    ''' </summary>
    Private Function XLS_PROTECT(ByRef o_Excel As Object, ByVal a_Cnv() As Object, ByVal i_List As Integer) As Boolean
        Dim s_L As String = ""
        Dim s_C As String = ""
        Dim i_1, i_2 As Integer
        Dim o_Cell As Object
        Dim o_Row As Object
        Dim o_Used As Object
        Dim o_Sheet As Object
        i_1 = 1
        i_2 = 1
        o_Sheet = o_Excel.ActiveWorkbook.Worksheets()
        o_Row = Nothing
        o_Cell = Nothing
        o_Used = o_Sheet.item(i_List).usedrange
        For Each o_Row In o_Used.rows
            STAT_VV.Text = "Установка защиты : ЛИСТ " & CStr(i_List) & ", СТРОКА : " & CStr(i_1)
            i_2 = 1
            For Each o_Cell In o_Row.columns
                ' The column letter comes from the counter: column 3 of row 5 gives "C5". Only
                ' columns 1-26 give letters; column 27 of row 5 gives "[5".
                s_C = Chr(Asc("A") - 1 + i_2) & CStr(i_1)
                If Not In_A_Cnv(a_Cnv, s_C) Then
                    Try
                        o_Sheet.Item(i_List).range(s_C).locked = False
                    Catch ex As Exception
                        ' When a cell cannot be unlocked, the jump skips the rest of that row and
                        ' goes on with the next one.
                        GoTo ZAMENA
                    End Try
                End If
                i_2 = i_2 + 1
            Next
ZAMENA:     i_1 = i_1 + 1
        Next
        o_Sheet.item(i_List).protect("SHEET_PASSWORD")
        o_Used = Nothing
        o_Sheet = Nothing
    End Function

    ''' <summary>
    ''' Writes one section's values into the cells listed in a conversion block and advances the
    ''' shared progress counter i_Step. With b_New, the block's element 0 (headers) and each row's
    ''' element 0 (identifier cell) are skipped, and block row r takes data row r - 1 at the same
    ''' position. Without it, every reference is used and data row r supplies value i_L + 1. Returns
    ''' True on the first invalid cell reference.
    ''' </summary>
    Private Function XLS_Write_RR(ByRef o_Sheet As Object, ByVal a_DD() As Object, ByVal a_Cnv() As Object, ByRef i_Step As Integer, ByVal b_New As Boolean) As Boolean
        Dim a_LRC() As Object
        Dim i_L, i_RR, i_S As Integer

        If b_New Then
            i_L = 1
            i_S = 1
        Else
            i_L = 0
            i_S = 0
        End If

        For i_RR = i_L To a_Cnv.GetUpperBound(0)
            Dim s_cell_ref As String = ""
            a_LRC = a_Cnv(i_RR)

            For i_L = i_S To a_LRC.GetUpperBound(0)
                s_cell_ref = a_LRC(i_L)
                Dim s_CELL As String

                ' Example with b_New: block row 2 {"B7", "C7", "D7"} and data row 1 {"2", "10",
                ' "0"} put "10" in C7 and "0" in D7. Without b_New, block row 0 {"C7", "D7"} and
                ' data row 0 {"1", "10", "0"} fill the same cells.
                If b_New Then
                    s_CELL = a_DD(i_RR - 1)(i_L)
                Else
                    s_CELL = a_DD(i_RR)(i_L + 1)
                End If

                Try
                    ' A zero in the forms "0", "0,0", "0,00" or "0,000" is skipped unless
                    ' b_Write_ZERO is on, which leaves the template cell as it was. Other
                    ' spellings such as "0.00" are written.
                    If (s_CELL <> "0") And (s_CELL <> "0,0") And (s_CELL <> "0,00") And (s_CELL <> "0,000") Then
                        o_Sheet.Range(s_cell_ref).Value = s_CELL ' - Запись результата
                    Else
                        If b_Write_ZERO Then
                            o_Sheet.Range(s_cell_ref).Value = s_CELL
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Недопустимое значение ссылки на ячейку !!!", MsgBoxStyle.Critical, s_cell_ref)
                    XLS_Write_RR = True
                    Exit For
                End Try

                i_Step = i_Step + 1
                ' The bars move only while the count is below this form's bar maximum of F_I_Max +
                ' 1.
                If i_Step < Progress_Bar.Maximum Then
                    Progress_Bar.Value = i_Step
                    If STAT_VV.Progress_Bar.Visible Then
                        STAT_VV.Progress_Bar.Value = i_Step
                    End If
                End If
            Next
            If XLS_Write_RR Then Exit For
        Next
    End Function

    ''' <summary>
    ''' Always returns False.
    ''' </summary>
    Private Function F_() As Boolean
        F_ = False
    End Function
End Class
