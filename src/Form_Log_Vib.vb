''' <summary>
''' Lets the user pick logical-check blocks for a statistical form and run them over the units
''' ticked in STAT_VV's grid. On load it first checks that every ticked grid row is filled in. It
''' then reads the form's .LOG files for the base period into a two-level tree, with one node per
''' section and one checkable child per block that starts with "//". Button1 writes one .LOG file
''' per section into the current directory from the ticked blocks, then runs the check for each
''' ticked grid row and shows the resulting SLOG file. The tree nodes' Tag values carry the text
''' that is written back, so the tree must be built before any file is written.
''' </summary>
Public Class form_Log_Vib
    ' The period is STAT_VV's, whose grid the ticked units come from.
    Private Sub form_Log_Vib_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim b_Err As Boolean = False
        Dim b As Boolean = False
        Dim s_File_SLOG As String
        Dim s_File As String
        Dim s_FFF As String = STAT_VV.Combo_FFF.Text
        Dim s_RR As String = ""
        Dim s_Form_Sub As String = ""
        Dim s_Text As String = ""
        Dim s_Comment As String = ""
        s_File_SLOG = STAT_Cod.F_File_SLOG()
        If (s_FFF.Length > 0) Then
            ' The tree is built only when If_Vibrano returns True and V_All_DD finds every ticked
            ' row complete; b is handed to If_Vibrano and then reused for V_All_DD's result.
            If (STAT_VV.If_Vibrano(s_File_SLOG, b) = True) Then
                s_Form_Sub = Me.Text
                b = V_All_DD()
                If (b = True) Then
                    ' F_Tree_LOG gets the trimmed value F_Str returns for the combo text split at
                    ' "-", the same reduction Log_Vib and Button1_Click apply before naming files.
                    s_RR = STAT_Cod.F_Str(s_FFF, "-", s_Comment).ToString.Trim
                    F_Tree_LOG(s_RR)
                End If
            End If
        Else
            ' With no form chosen the tree stays empty, so Button1 will report that no block is
            ' ticked.
            MsgBox("Выберите форму !!!", MsgBoxStyle.Critical, "ВНИМАНИЕ !!!")
        End If

    End Sub
    '--------------------------------------------------------------------------------------
    Private Function V_All_DD() As Boolean
        Dim b_Err As Boolean = False
        Dim s_DD_Column As String
        Dim s_DD As String = ""
        Dim sCellXX As String = ""
        Dim s_Text As String = ""
        Dim s_Form_Sub As String = ""

        Dim i_Row, i_Column As Integer
        ' Cells(0) holds the tick and Cells(1) the unit name; every column from index 2 onward is
        ' a data cell that must be non-empty.
        With STAT_VV.Data_Grid()
            For i_Row = 0 To .Rows.Count - 1
                If .Rows(i_Row).Cells(0).Value Then

                    s_DD_Column = .Rows(i_Row).Cells(1).Value
                    Me.Text = s_DD_Column
                    s_DD = ""
                    For i_Column = 2 To .Columns.Count - 1
                        sCellXX = .Rows(i_Row).Cells(i_Column).Value
                        ' A Nothing cell counts as empty, so an untouched cell fails the check
                        ' instead of throwing on Length.
                        If IsNothing(sCellXX) Then sCellXX = ""
                        If sCellXX.Length = 0 Then
                            MsgBox("Введены не все ёданные!!!", MsgBoxStyle.Critical, s_DD_Column)
                            b_Err = True
                            ' The first empty cell ends the column loop, and b_Err then ends the
                            ' row loop, so at most one message is shown per call.
                            Exit For
                        Else
                            s_DD = s_DD & sCellXX
                        End If
                    Next
                    If b_Err Then Exit For
                    ' This can fire only when the grid has no column past index 1, since every
                    ' data cell above either aborts or appends a non-empty string.
                    If s_DD.Length = 0 Then
                        MsgBox("Не введены данные!!!", MsgBoxStyle.Critical, s_DD_Column)
                        b_Err = True
                        Exit For
                    End If
                End If
            Next
        End With
        ' s_Text is empty, so the caption is cleared rather than restored to its earlier text.
        Me.Text = s_Text
        ' Unticked rows are skipped, so a grid with nothing ticked passes and returns True.
        V_All_DD = Not (b_Err)
    End Function
    '-----------------------------------------------------------------------------------
    Private Sub Tree_View_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles Tree_View.AfterCheck
        Dim b_Err As Boolean = False
        Dim i_Row As Integer = 0
        Dim node_log As TreeNode = Nothing

        ' Section nodes have "Раздел ..." text without "//"; ticking or unticking one sets every
        ' child the same way, and each child assignment raises this handler again for that child,
        ' whose loops run zero times when it has no children.
        If e.Node.Text.IndexOf("//") = -1 Then
            If e.Node.Checked = True Then
                For i_Row = 0 To e.Node.Nodes.Count - 1
                    node_log = e.Node.Nodes.Item(i_Row)
                    node_log.Checked = True
                Next
            Else
                For i_Row = 0 To e.Node.Nodes.Count - 1
                    node_log = e.Node.Nodes.Item(i_Row)
                    node_log.Checked = False
                Next
            End If
        Else
            If e.Node.Text.IndexOf("//") = 0 Then
            End If
        End If

    End Sub
    '--------------------------------------------------------------------------------------
    Private Function Write_LOG_Files(ByVal s_FFF As String) As Boolean
        Dim b_Err As Boolean = False
        Dim i_File As Integer = 0
        Dim a_file() As String
        Dim i_Node, j_Node As Integer
        Dim node_dir As TreeNode = Nothing
        Dim s_File_LOG As String = ""
        Dim s_YYMMDD As String = ""
        Dim s_Form_Sub As String = ""
        Dim s_BasePer As String
        Dim s_MM, s_YYYY, s_YY As String
        Dim s_REG As String = ""

        s_BasePer = ""
        '
        s_YYYY = STAT_VV.Txt_YYYY.Text
        ' Txt_YYYY needs at least four characters or Substring throws; this YYMM value is replaced
        ' by one taken from the base period before any file is named.
        s_YY = s_YYYY.Substring(2, 2)
        s_MM = STAT_Cod.N_Char(STAT_VV.Txt_MM.Text)
        s_YYMMDD = s_YY & s_MM
        '
        a_file = IO.Directory.GetFiles(IO.Directory.GetCurrentDirectory(), "*.LOG")
        node_dir = Nothing
        STAT_Cod.Found_BasePer(STAT.g_A_Form, s_YYYY, s_MM, s_FFF, s_BasePer)
        If (s_BasePer.Length > 0) Then
            If a_file.Length > 0 Then
                Try
                    For i_File = 0 To a_file.Length - 1
                        ' If a delete fails midway, the files already deleted stay deleted and
                        ' nothing is written.
                        System.IO.File.Delete(a_file(i_File))
                    Next
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Critical, "Ошибка при удалении файла !!!")
                    b_Err = True
                End Try
            End If
            If (Not b_Err) Then
                For Each node_dir In Me.Tree_View.Nodes()
                    ' s_Form_Sub receives the value F_Str yields for the section text split at a
                    ' space and becomes the middle part of the file name.
                    s_REG = STAT_Cod.F_Str(node_dir.Text, " ", s_Form_Sub)
                    s_File_LOG = ""
                    For j_Node = 0 To node_dir.Nodes.Count - 1
                        If (node_dir.Nodes(j_Node).Checked = True) Then
                            s_File_LOG = s_File_LOG & node_dir.Nodes(j_Node).Tag & vbCrLf & vbCrLf
                        End If
                    Next
                    If s_File_LOG.Length = 0 Then
                        ' A section with no ticked block still gets a file holding this fixed
                        ' two-line text, so no file from an earlier run survives for it.
                        s_File_LOG = "// 1\1\1= 1\1\1" & vbCrLf _
                            & "1\1\1= 1\1\1" & vbCrLf
                    Else
                        ' The section Tag holds the section's non-"//" lines from Tree_LOG_Add, so
                        ' that header comes first, followed by the ticked blocks, each trailed by
                        ' two line breaks.
                        s_File_LOG = node_dir.Tag & s_File_LOG
                    End If
                    Try
                        ' Example: s_FFF "F1", base period "202403" and sub "X" give Substring(2)
                        ' = "2403" and the file F1_2403.X.LOG, a relative path in the current
                        ' directory.
                        s_YYMMDD = s_BasePer.Substring(2)
                        System.IO.File.WriteAllText(s_FFF & "_" & s_YYMMDD & "." & s_Form_Sub & ".LOG", s_File_LOG, System.Text.Encoding.Default)
                    Catch ex As Exception
                        MsgBox(ex.Message, MsgBoxStyle.Critical, "Ошибка при записи в файл !!!")
                        b_Err = True
                        ' A write failure stops the loop, so later sections are left with no file,
                        ' since they were all deleted above.
                        Exit For
                    End Try
                Next
            End If
        End If

        ' Returns True on a delete or write failure. If no base period is found it returns False without
        ' writing any file.
        Write_LOG_Files = b_Err
    End Function

    Private Function Log_Vib() As Boolean
        Dim d4data As Object()
        Dim d4form As Object()
        Dim b_Err As Boolean = False
        Dim s_COD, s_REG, s_RR, sFFF, s_Text, s_Form_Sub As String
        Dim s_BasePer, s_File_SLOG, s_MM, s_YYYY, s_YY, s_YYMMDD As String
        '
        sFFF = STAT_VV.Combo_FFF.Text
        Dim s_Comment As String = ""
        '
        sFFF = STAT_Cod.F_Str(sFFF, "-", s_Comment).ToString.Trim
        s_Text = ""
        s_COD = ""
        s_RR = ""
        s_Form_Sub = ""
        '
        s_File_SLOG = STAT_Cod.F_File_SLOG()
        '
        s_YYYY = STAT_VV.Txt_YYYY.Text
        s_YY = s_YYYY.Substring(2, 2)
        s_MM = STAT_Cod.N_Char(STAT_VV.Txt_MM.Text)
        s_YYMMDD = s_YY & s_MM
        '
        d4data = Nothing
        d4form = Nothing
        Dim j_G, i, j, k, i_CountRows, i_N, i_Row As Integer
        Dim s_File_D4 As String
        Dim a_Form_D4(,) As String
        With STAT_VV.Data_Grid
            '
            Progress_Bar.Minimum = 0
            ' Maximum is the full row count while Value is set to a row index, so the bar never
            ' quite reaches its end.
            Progress_Bar.Maximum = .Rows.Count
            '
            '
            If (b_Err = False) Then b_Err = Stat_Log.F_A_Form_Log(d4form, STAT.g_A_CNF)
            '
            STAT_Cod.Found_BasePer(d4form, s_YYYY, s_MM, sFFF, s_Form_Sub)
            ' VV_A_RR fills d4data, whose size sets the column flags and the count passed to
            ' F_A_DD in Log_Vib_.
            STAT_Cod.VV_A_RR(d4data, d4form, sFFF, s_Form_Sub)
            '
            '
            For i_Row = 0 To .Rows.Count - 1
                If .Rows(i_Row).Cells(0).Value Then
                    s_RR = .Rows(i_Row).Cells(1).Value
                    ' The row header cell supplies the unit code; column 1 supplies its name for
                    ' the caption.
                    s_COD = .Rows(i_Row).HeaderCell.Value
                    Me.Text = s_RR
                    Progress_Bar.Value = i_Row
                    Log_Vib_(s_RR, s_COD, s_File_SLOG, d4data, sFFF, s_YYMMDD, d4form, s_Form_Sub)
                End If
            Next
            Me.Text = s_Text
            ' The SLOG file is shown once, after every ticked row has been checked.
            STAT_Cod.View_File_SLOG(s_File_SLOG)
        End With
        ' Only F_A_Form_Log's result is returned; the per-row results of Log_Vib_ are not used
        ' here.
        Return b_Err
    End Function
    '-----------------------------------------------------------------------------------------------------------------------
    Private Function Log_Vib_(ByVal s_REG As String, ByVal s_COD As String, ByVal s_File_SLOG As String,
                              ByVal a_RR As Object(), ByVal s_FFF As String, ByVal s_YYMM As String,
                              ByVal a_Form As Object(), ByVal s_BasePer As String) As Boolean
        Dim a_XLS As Object()
        Dim b_Err As Boolean = False
        Dim b_Col() As Boolean
        a_XLS = Nothing
        b_Col = Nothing
        ' ReDim with upper bound n gives n+1 flags, one per element of a_RR, matching the count
        ' given to F_A_DD.
        ReDim b_Col(a_RR.GetUpperBound(0))
        ' F_A_DD fills a_XLS for unit s_COD and period s_YYMM, and the check runs only when it
        ' reports no error.
        b_Err = STAT_VV.F_A_DD(a_RR, a_XLS, s_FFF, a_RR.GetUpperBound(0) + 1,
      s_YYMM, s_COD)
        ' The current directory passed last is where Write_LOG_Files has just put this run's .LOG
        ' files.
        If b_Err = False Then
            ' No address (Nothing): the protocol of an interactive check is not mailed.
            Stat_LoadDD.XLS_V_Log(Nothing, STAT.g_A_CNF, a_Form, a_XLS, s_FFF, s_BasePer, s_COD,
                                 s_YYMM, s_File_SLOG, b_Col, System.IO.Directory.GetCurrentDirectory())
        End If
        Return b_Err
    End Function
    '------------------------------------------------------------------------------------------------------------------------
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' b_Err starts True and means "no block ticked" until a ticked child is found in any
        ' section.
        Dim b_Err As Boolean = True
        Dim i_Dir, j_Dir As Integer
        Dim node_dir As TreeNode = Nothing
        Dim s_Form_Sub As String = ""
        Dim sFFF As String = STAT_VV.Combo_FFF.Text
        sFFF = STAT_Cod.F_Str(sFFF, "-", s_Form_Sub).ToString.Trim
        '
        If Tree_View.Nodes.Count > 0 Then
            For i_Dir = 0 To Tree_View.Nodes.Count - 1
                node_dir = Tree_View.Nodes.Item(i_Dir)
                For j_Dir = 0 To node_dir.Nodes.Count - 1
                    If (node_dir.Nodes(j_Dir).Checked = True) Then b_Err = False
                Next
                ' Scanning stops at the first section that has a ticked child.
                If Not b_Err Then Exit For
            Next
        End If
        If (b_Err = True) Then
            MsgBox("Не помечен ни один блок логического контроля !!!", MsgBoxStyle.Critical, "ВНИМАНИЕ!!!")
        Else
            ' Files must be written before Log_Vib runs; Log_Vib runs whenever Write_LOG_Files
            ' returns False, including the case where it wrote nothing.
            b_Err = Write_LOG_Files(sFFF)
            If (Not b_Err) Then
                Log_Vib()
                Progress_Bar.Value = 0
            End If
        End If

    End Sub
    '----------------------------------------------------------------------------------------------------------------------------
    Private Function F_Tree_LOG(ByVal s_FFF As String) As Boolean
        Dim a_Form_Log() As String
        Dim a_Form As Object()
        Dim b_Error As Boolean = False
        Dim i_Form, j_File As Integer
        Dim s_Text As String = ""
        Dim s_File As String
        Dim s_File_LOG As String
        Dim s_YYMM, sCODE, s_BasePer, s_MM, s_YY, s_YYYY As String
        '
        sCODE = ""
        s_File_LOG = ""
        s_BasePer = ""
        '
        s_YYYY = STAT_VV.Txt_YYYY.Text
        s_YY = s_YYYY.Substring(2, 2)
        s_MM = STAT_Cod.N_Char(STAT_VV.Txt_MM.Text)
        s_YYMM = s_YY & s_MM
        '
        s_File = STAT_Cod.F_Dir(STAT.g_A_CNF, "FORM")
        '
        a_Form = Nothing
        Dim a_File As String() = Nothing
        a_Form_Log = Nothing
        ' The tree is cleared first, so a missing base period leaves it empty.
        Tree_View.Nodes.Clear()
        STAT_Cod.Found_BasePer(STAT.g_A_Form, s_YYYY, s_MM, s_FFF, s_BasePer)
        If s_BasePer.Length > 0 Then
            STAT_Cod.VV_A_RR(a_Form, STAT.g_A_Form, s_FFF, s_BasePer)
            ' Example: base period "202403" and s_FFF "F1" give <FORM dir>\2024_03.F1; that
            ' directory must exist, or GetFiles throws.
            s_File = s_File & "\" & s_BasePer.Substring(0, 4) & "_" & s_BasePer.Substring(s_BasePer.Length - 2, 2) & "." & s_FFF
            a_File = IO.Directory.GetFiles(s_File, s_FFF & "*.LOG")
            ' Sorting makes the first matching file in name order win for each code.
            If a_File.Length > 0 Then System.Array.Sort(a_File)
            For i_Form = 0 To a_Form.Length - 1
                ' Codes are tried for indexes 1 to a_Form.Length in turn, so sections appear in
                ' the tree in that order.
                sCODE = STAT_Cod.N_Char(i_Form + 1)
                s_File_LOG = ""
                For j_File = 0 To a_File.Length - 1
                    s_Text = a_File(j_File).ToUpper
                    ' The match is on the upper-cased full path, and a_Form_Log keeps each code to
                    ' one section even if several files end with it.
                    If s_Text.IndexOf(sCODE & ".LOG") > 0 Then
                        If (STAT_Cod.A_ScanS(a_Form_Log, sCODE) = -1) Then
                            s_File_LOG = a_File(j_File)
                            Tree_LOG_Add(s_File_LOG, s_FFF, sCODE, s_YYMM)
                            STAT_Cod.A_AddS(a_Form_Log, sCODE)
                        End If
                    End If
                Next j_File
            Next i_Form
            Tree_View.ExpandAll()
        End If
        '
        F_Tree_LOG = b_Error
    End Function
    '------------------------------------------------------------------------------------------------------------------
    Private Function Tree_LOG_Add(ByVal s_File As String, ByVal s_FFF As String, ByVal s_RR As String, ByVal s_YYMM As String) As Boolean
        Dim a_Text As String()
        Dim b_Err As Boolean = False
        Dim s_Text As String = ""
        Dim s_Comment As String = ""
        Dim s_Field_Log As String
        Dim node_RR As TreeNode
        Dim node_LOG As TreeNode
        '
        s_Field_Log = ""
        node_RR = Nothing
        node_LOG = Nothing

        a_Text = Nothing
        If s_File.Length > 0 Then
            a_Text = Nothing
            ' Log_A_Txt fills a_Text; if it stays Nothing, the section node is still added with an
            ' empty header.
            Stat_LoadDD.Log_A_Txt(a_Text, s_File, s_FFF, s_RR, s_YYMM)
            node_RR = New TreeNode
            node_RR.Text = "Раздел " & s_RR
            If Not IsNothing(a_Text) Then
                For j As Integer = 0 To a_Text.Length - 1
                    ' Each element is upper-cased before it is stored, so the .LOG files written
                    ' from these Tags are upper-case.
                    s_Text = a_Text(j).ToUpper
                    ' Only elements starting with "//" become checkable blocks; everything else
                    ' joins the section header kept in node_RR.Tag.
                    If s_Text.IndexOf("//") = 0 Then
                        node_LOG = New TreeNode
                        ' The node text is what F_Str returns for the element split at a line
                        ' break, and the part it yields in s_Comment becomes the tooltip that
                        ' AfterSelect shows.
                        node_LOG.Text = STAT_Cod.F_Str(s_Text, vbCrLf, s_Comment)
                        node_LOG.Tag = s_Text
                        node_LOG.ToolTipText = s_Comment
                        node_RR.Nodes.Add(node_LOG)
                    Else
                        s_Field_Log = s_Field_Log & s_Text & vbCrLf

                    End If
                Next
            End If
            ' The extra line break separates the header from the first ticked block when
            ' Write_LOG_Files joins them.
            node_RR.Tag = s_Field_Log & vbCrLf
            Tree_View.Nodes.Add(node_RR)
        End If

        '
        Tree_LOG_Add = b_Err
    End Function
    '-------------------------------------------------------------------------------------------------------------------------------
    Private Sub Tree_View_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles Tree_View.AfterSelect
        ' Section nodes have no tooltip, so selecting one clears the caption.
        Me.Text = Tree_View.SelectedNode.ToolTipText

    End Sub
    '------------------------------------------------------------------------------------------------------------------------------
    Private Function F_() As Boolean
        Dim b As Boolean = False
        Return b
    End Function
    '------------------------------------------------------------------------------------------------------------------------------

End Class
