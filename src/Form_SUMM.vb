' Lets the user build summator groups from a code register. On load the register is read from
' SHIF.TXT in STAT.g_Dir_Shif, and old SUMM*.TXT files there are deleted. The grid lists register
' entries, and double clicks move them into a tree, of which three levels are saved. Saving walks
' the tree through AAdd_0 and AAdd_1 into two lists and writes them as SUMM1.TXT, SUMM2.TXT and
' SUMM3.TXT. menu_Сохранить.Enabled doubles as the unsaved-changes flag: a double click sets it, a
' save clears it, and closing is refused while it is set.
Imports System.IO

Public Class Form_SUMM
    ''' <summary>
    ''' Filled from SHIF.TXT by STAT_Cod.F_A_Reg; element (i)(0) is used as the code in grid column
    ''' 0 and in the tree text, and (i)(1) goes to column 1.
    ''' </summary>
    Dim a_REG() ' полный массив команд

    ''' <summary>
    ''' True after menu_Группу fills the grid, false after menu_Подразделения; while true, every new
    ''' tree node is blue.
    ''' </summary>
    Dim b_group As Boolean = False
    Dim b_podr As Boolean = False
    ''' <summary>
    ''' Reset to False on load; while Save is enabled, exit and close go through only when it is
    ''' True.
    ''' </summary>
    Dim b_Exit As Boolean = False
    Private Sub menu_Выход_Click(sender As Object, e As EventArgs) Handles menu_Выход.Click
        ' Save still enabled means the tree holds changes that are not written yet.
        If (menu_Сохранить.Enabled = True) Then
            If (b_Exit) Then
                Me.Close()
            Else
                MsgBox("Сумматоры не сохранены !!!", MsgBoxStyle.Critical, "ВНИМАНИЕ !!!")
            End If
        Else
            Me.Close()
        End If
    End Sub

    Private Sub Form_SUMM_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If (menu_Сохранить.Enabled = True) Then
            If Not (b_Exit) Then
                MsgBox("Сумматоры не сохранены !!!", MsgBoxStyle.Critical, "ВНИМАНИЕ !!!")
                ' Cancelling the close keeps the unsaved tree on screen.
                e.Cancel = True
            End If

        End If

    End Sub

    Private Sub Form_SUMM_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim a_Files() As String
        Dim i As Integer = 0
        Dim s_File_shif = STAT.g_Dir_Shif + "\SHIF.TXT"

        ' ФУНКЦИЯ
        a_Files = Directory.GetFiles(STAT.g_Dir_Shif, "SUMM*.TXT")

        '----------------------------------
        menu_Сохранить.Enabled = False
        menu_Добавить.Enabled = True
        Tree_View.Nodes.Clear()
        b_Exit = False


        ' Old SUMM*.TXT files are deleted only when the register was read, so a failed load leaves
        ' them in place; a file that cannot be deleted is reported and the loop goes on with the
        ' next one.
        If File.Exists(s_File_shif) = True Then
            STAT_Cod.F_A_Reg(a_REG, s_File_shif)
            If IsNothing(a_REG) = False Then
                ' The first register entry names the form, and menu_Сохранить_Click reads this
                ' title back for the SUMM3.TXT header.
                Me.Text = a_REG(0)(0) & " - " & a_REG(0)(1)
                If a_Files.Length > 0 Then
                    For i = 0 To a_Files.Length - 1
                        Try
                            File.Delete(a_Files(i))
                        Catch ex As Exception
                            MsgBox(ex.Message, MsgBoxStyle.Critical, "Ошибка при удалении файла !!!")
                        End Try
                    Next
                End If
            Else
                ' With no register the grid cannot be filled, so adding and saving are hidden.
                menu_Добавить.Visible = False
                menu_Сохранить.Visible = False
            End If
        Else
            ' Without the register there is nothing to list, so adding and saving are hidden (as for
            ' a register without entries above) and old files stay.
            menu_Добавить.Visible = False
            menu_Сохранить.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Marks the row with "+" in column 2, which the double-click handler checks so a row enters
    ''' the tree only once, and paints it blue; the result is always False.
    ''' </summary>
    Private Function Mod_Data_Grid(ByVal i_row As Integer) As Boolean
        Dim b_ret As Boolean = False
        Dim j As Integer = 0

        Data_Grid.Rows(i_row).Cells(2).Value = "+"
        For j = 0 To Data_Grid.ColumnCount - 1
            Data_Grid.Rows(i_row).Cells(j).Style.BackColor = Color.Blue
        Next
        Return b_ret
    End Function

    Private Function F_s_COD(ByVal ii As Integer) As String
        Return Data_Grid.Rows(ii).Cells(0).Value
    End Function

    Private Sub menu_Группу_Click(sender As Object, e As EventArgs) Handles menu_Группу.Click
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim s_Shifr As String = ""
        Dim s_Shifr_prov As String = ""

        '-------------------------------------------------------

        Data_Grid.Rows.Clear()

        ' Row i mirrors register entry i, because the grid is cleared first and rows are added in
        ' order.
        For i = 0 To a_REG.GetUpperBound(0)
            Data_Grid.Rows.Add()
            Data_Grid.Rows(i).Cells(0).Value = a_REG(i)(0)
            Data_Grid.Rows(i).Cells(1).Value = a_REG(i)(1)

            s_Shifr = F_s_COD(i)

            ' Rows for which STAT_Cod.A_Scan returns 0 are painted red and pre-marked "+", so a
            ' double click skips them.
            If STAT_Cod.A_Scan(a_REG, s_Shifr) = 0 Then
                For j = 0 To Data_Grid.ColumnCount - 1
                    Data_Grid.Rows(i).Cells(j).Style.BackColor = Color.Red
                    Data_Grid.Rows(i).Cells(2).Value = "+"
                Next
            End If

        Next

        b_group = True
        b_podr = False


    End Sub


    ' Mono never raises RowHeaderMouseDoubleClick, so a double click on a row's cells adds it too.
    Private Sub Data_Grid_RowHeaderMouseDoubleClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles Data_Grid.RowHeaderMouseDoubleClick, Data_Grid.CellMouseDoubleClick

        Dim treeNode_AC As TreeNode = Nothing 'Объявление пустого элемента дерева

        Dim i_r As Integer = e.RowIndex

        ' для формирования сумматоров
        ' 06.06.2012
        Dim s_Shifr As String = ""

        ' Any double click enables Save, even on a row already marked, so closing afterwards asks
        ' for a save.
        menu_Сохранить.Enabled = True

        treeNode_AC = Tree_View.SelectedNode
        s_Shifr = F_s_COD(i_r)

        ' An unmarked cell holds Nothing, which the late-bound comparison treats as an empty
        ' string, so it differs from "+".
        If Data_Grid.Rows(i_r).Cells(2).Value <> "+" Then
            If IsNothing(treeNode_AC) Then '  Функция IsNothing проверяет, пустая ли переменная
                ' With no selected node the entry becomes a root; otherwise it is a child of the
                ' selection. Without group mode, roots and their children are green and deeper
                ' nodes black.
                Tree_View.Nodes.Add("Add", s_Shifr + " - " & Data_Grid.Rows(i_r).Cells(1).Value) 'Добавление в коллекцию корневых элементов очередного элемента
                If b_group = True Then
                    Tree_View.Nodes(Tree_View.Nodes.Count - 1).ForeColor = Color.Blue
                Else
                    Tree_View.Nodes(Tree_View.Nodes.Count - 1).ForeColor = Color.Green
                End If
                Mod_Data_Grid(i_r)
            Else
                treeNode_AC.Nodes.Add("Add", s_Shifr + " - " & Data_Grid.Rows(i_r).Cells(1).Value) ' Добавление нового элемента в выделенный элемент
                If b_group = True Then
                    treeNode_AC.Nodes(treeNode_AC.Nodes.Count - 1).ForeColor = Color.Blue
                Else
                    If IsNothing(treeNode_AC.Parent) = True Then
                        treeNode_AC.Nodes(treeNode_AC.Nodes.Count - 1).ForeColor = Color.Green
                    Else
                        treeNode_AC.Nodes(treeNode_AC.Nodes.Count - 1).ForeColor = Color.Black
                    End If
                End If
                treeNode_AC.Expand() 'Раскрываем ветвь дерева с целью предотвращения скрытия новых элементов
                Mod_Data_Grid(i_r)
            End If
        End If

    End Sub

    Private Sub menu_Подразделения_Click(sender As Object, e As EventArgs) Handles menu_Подразделения.Click
        b_group = False
        b_podr = True

    End Sub

    ''' <summary>
    ''' For a root node, builds [root code, codes of all its children] and appends it to a_Summ,
    ''' which is slot 0 of a_Summ_ALL. A child that has children of its own is listed as well and is
    ''' also passed to AAdd_1, which fills slot 1. A root without children adds nothing.
    ''' </summary>
    Private Function AAdd_0(ByRef a_Summ_ALL As Object(), ByRef a_Summ() As Object, ByVal o_Node As TreeNode) As Boolean
        Dim b_ret As Boolean = False
        Dim a_AA() As Object = Nothing

        Dim o_Node_tt As TreeNode = Nothing
        Dim s_Shifr As String
        Dim s_str As String = o_Node.Text
        Dim str_return As String = ""

        ' Node text was built as code + " - " + name, so F_Str is given that separator to take the
        ' code back.
        s_Shifr = STAT_Cod.F_Str(s_str, " - ", str_return)

        a_AA = Nothing
        o_Node_tt = Nothing

        If o_Node.Nodes.Count > 0 Then

            ReDim a_AA(1)
            a_AA(0) = s_Shifr

            For Each o_Node_tt In o_Node.Nodes
                s_str = o_Node_tt.Text
                s_Shifr = STAT_Cod.F_Str(s_str, " - ", str_return)

                If o_Node_tt.Nodes.Count > 0 Then
                    AAdd_1(a_Summ_ALL(1), o_Node_tt)
                End If

                STAT_Cod.A_AddS(a_AA(1), s_Shifr)
            Next

            STAT_Cod.A_AddOO(a_Summ, a_AA)

        End If

        Return b_ret
    End Function

    '
    'Вторая карзина имеет вложения
    '
    Private Function AAdd_1(ByRef a_Summ() As Object, ByVal o_Node As TreeNode) As Boolean
        ' Builds [node code, codes of its childless children] and appends it to a_Summ; children
        ' that have their own children are skipped, so tree levels below the third never reach the
        ' files.
        Dim b_ret As Boolean = False
        Dim a_AA() As Object = Nothing

        Dim o_Node_tt As TreeNode = Nothing
        Dim s_Shifr As String
        Dim s_str As String = o_Node.Text
        Dim str_return As String = ""

        s_Shifr = STAT_Cod.F_Str(s_str, " - ", str_return)

        a_AA = Nothing
        o_Node_tt = Nothing

        If o_Node.Nodes.Count > 0 Then
            ReDim a_AA(1)
            a_AA(0) = s_Shifr

            For Each o_Node_tt In o_Node.Nodes
                If o_Node_tt.Nodes.Count = 0 Then
                    s_str = o_Node_tt.Text
                    s_Shifr = STAT_Cod.F_Str(s_str, " - ", str_return)
                    STAT_Cod.A_AddS(a_AA(1), s_Shifr)
                End If
            Next

            ' A group whose children all have children of their own has no member to write.
            If Not IsNothing(a_AA(1)) Then STAT_Cod.A_AddOO(a_Summ, a_AA)
        End If

        Return b_ret
    End Function

    ''' <summary>
    ''' Example: root A with children B and D, where B has child C, gives slot 0 = [A,[B,D]] and
    ''' slot 1 = [B,[C]]. SUMM1.TXT then gets "B:" and C, SUMM2.TXT gets "A:", B and D, and
    ''' SUMM3.TXT gets the title part with a colon and then A.
    ''' </summary>
    Private Sub menu_Сохранить_Click(sender As Object, e As EventArgs) Handles menu_Сохранить.Click
        Dim b_type_Tree As Boolean = False
        Dim i_col_tree = 0

        Dim o_Node As TreeNode = Nothing
        Dim s_Name, s_Name_SUMM As String
        Dim str_return As String = ""


        s_Name = STAT_Cod.F_Str(Text, " - ", str_return)
        ' Header line of SUMM3.TXT: the part of the title taken by F_Str (from the first register
        ' entry) followed by a colon.
        s_Name_SUMM = "" + s_Name + ":" + Chr(13) + Chr(10)

        Dim a_Summ_ALL() As Object = Nothing
        Dim a_Summ() As Object = Nothing

        Dim nn As Integer = 0
        Dim ff As Integer = 0

        '----------------------------------------
        If Tree_View.Nodes.Count = 0 Then
            ' An empty tree writes nothing, yet the code below still disables Save and closes the
            ' form.
            b_type_Tree = True
        Else
            ReDim a_Summ_ALL(1)

            For Each o_Node In Tree_View.Nodes
                s_Name = o_Node.Text
                If o_Node.Nodes.Count <> 0 Then
                    ' a_Summ_ALL(0) is passed ByRef so AAdd_0 can grow the array held in that
                    ' slot.
                    Me.AAdd_0(a_Summ_ALL, a_Summ_ALL(0), o_Node)
                End If
            Next
        End If
        '----------------------------------------

        If b_type_Tree = False Then

            ' Slot 1 is written first, as SUMM1.TXT (2 - 1), then slot 0 as SUMM2.TXT together
            ' with SUMM3.TXT; a write error shows a message and Exit For skips the remaining
            ' files.
            For ff = 1 To 0 Step -1
                a_Summ = a_Summ_ALL(ff)
                s_Name = ""
                ' An empty slot, such as slot 1 when no child has children, produces no file, and
                ' the old one was already deleted on load.
                If (IsNothing(a_Summ) = False) Then
                    For nn = 0 To a_Summ.GetUpperBound(0)
                        If ff = 0 Then
                            ' Only slot 0 contributes root codes to the SUMM3.TXT list.
                            s_Name_SUMM = s_Name_SUMM & a_Summ(nn)(0) & vbCrLf
                        End If
                        s_Name = s_Name & a_Summ(nn)(0) & ":" & vbCrLf
                        For i_col_tree = 0 To a_Summ(nn)(1).GetUpperBound(0)
                            s_Name = s_Name & a_Summ(nn)(1)(i_col_tree) & vbCrLf
                        Next
                    Next
                    ' запись в файл.
                    Try
                        File.WriteAllText(STAT.g_Dir_Shif + "\" + "SUMM" + CStr(2 - ff) + ".TXT", s_Name)
                    Catch ex As Exception
                        MsgBox(ex.Message, MsgBoxStyle.Critical)
                        Exit For
                    End Try

                    If ff = 0 Then
                        Try
                            File.WriteAllText(STAT.g_Dir_Shif + "\" + "SUMM3.TXT", s_Name_SUMM)
                        Catch ex As Exception
                            MsgBox(ex.Message, MsgBoxStyle.Critical)
                            Exit For
                        End Try
                    End If
                End If
            Next
        End If

        '----------------------------------------
        menu_Сохранить.Enabled = False
        menu_Добавить.Enabled = False
        ' Save was just disabled, so FormClosing lets this close through without the warning.
        Me.Close()

    End Sub

    ''' <summary>
    ''' Always returns False; it reads and changes nothing.
    ''' </summary>
    Private Function F_() As Boolean
        Dim b_ret As Boolean = False

        Return b_ret
    End Function
End Class
