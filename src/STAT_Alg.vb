''' <summary>
''' Shows, as a grid of buttons, which register entries each summation record uses, with one row per
''' entry and one column per record. The register and summation groups come either from data already
''' in memory or, when STAT.Dir_Shif_OLD is set, from SHIF.TXT and the SUMM*.TXT files in that
''' directory, which F_a_Summ_OLD parses. Each group is an array of records, and each record is
''' {code, string array of block codes}. The load handler builds the columns, then the rows, then
''' the marks, matching records to rows through A_Scan1 on the register.
''' </summary>
Public Class STAT_Alg

    Private Sub STAT_Alg_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim l_a_Summ() As Object = Nothing, l_a_Reg() As Object = Nothing, l_t_Rec() As Object = Nothing
        Dim l_File_SUMM() As String = Nothing, l_LCM_Typ() As String

        ' An empty Dir_Shif_OLD means in-memory data is used. The selected tree node's Tag is used
        ' only when it holds an array; otherwise the global summation list is used.
        If STAT.Dir_Shif_OLD.Length = 0 Then
            l_a_Reg = STAT.g_A_Reg
            If IsNothing(STAT_Summ.Tree_View.SelectedNode) Then
                l_a_Summ = STAT.g_a_Summ
            ElseIf IsArray(STAT_Summ.Tree_View.SelectedNode.Tag) Then
                l_a_Summ = STAT_Summ.Tree_View.SelectedNode.Tag
            Else
                l_a_Summ = STAT.g_a_Summ
            End If
        Else
            l_File_SUMM = System.IO.Directory.GetFiles(STAT.Dir_Shif_OLD, "SUMM*.TXT")
            If l_File_SUMM.Length = 0 Then
                MsgBox(STAT.Dir_Shif_OLD, vbCritical, "Нет файлов суммирования !!!")
            Else
                ' Sorting by file name puts the groups, and so the columns, in file-name order.
                Array.Sort(l_File_SUMM)
                F_a_Summ_OLD(l_a_Summ, l_File_SUMM, l_a_Reg)
            End If
        End If

        ' With no data, either because there are no files or nothing was parsed, the grid is left
        ' as it was.
        If IsNothing(l_a_Summ) Then Exit Sub
        With Data_Grid
            Dim N_X As Integer, N_I As Integer, N_J As Integer, S_A As String, S_Z As String, N_F As Integer, N_X2 As Integer
            Dim Row As System.Windows.Forms.DataGridViewRow, s_Name As String, s_Cod As String

            .Visible = False
            ' Rows first, then columns: the grid is left empty (RowCount = 1 on a grid without
            ' columns would add a column of its own), so the name column added below is column 0.
            .RowCount = 1
            .ColumnCount = 0
            .Refresh()

            'Формируем таблицу
            .Columns.Add(New System.Windows.Forms.DataGridViewButtonColumn())
            .Columns(0).HeaderText = "наименование"
            .Columns(0).Width = 222
            ' Columns are numbered from 1 across all groups in order. For example, groups of 3 and
            ' 2 records give columns 1–5, and ColumnCount becomes 6.
            N_X = 1
            For N_I = 0 To l_a_Summ.GetUpperBound(0)
                l_t_Rec = l_a_Summ(N_I)
                For N_J = 0 To l_t_Rec.GetUpperBound(0)
                    .Columns.Add(New System.Windows.Forms.DataGridViewButtonColumn())
                    .Columns(N_X).HeaderText = N_X
                    .Columns(N_X).Width = 22
                    .Columns(N_X).SortMode = DataGridViewColumnSortMode.Automatic
                    N_X = N_X + 1
                Next N_J
            Next N_I
            .ColumnCount = N_X
            .Refresh()
            .Visible = True

            ' Row index equals register index, so an index returned by A_Scan1 addresses the
            ' matching row directly.
            For N_I = 0 To l_a_Reg.GetUpperBound(0)
                Row = New System.Windows.Forms.DataGridViewRow
                Row.HeaderCell.Value = l_a_Reg(N_I)(0)
                .Rows.Add(Row)
                .Rows(N_I).Cells(0).Value = l_a_Reg(N_I)(1)
            Next N_I

            ' N_X restarts at 1 and walks the records in the same nested order as the column loop,
            ' so each record fills its own column.
            N_X = 1
            For N_I = 0 To l_a_Summ.GetUpperBound(0)
                l_t_Rec = l_a_Summ(N_I)
                For N_J = 0 To l_t_Rec.GetUpperBound(0)
                    s_Cod = l_t_Rec(N_J)(0)
                    N_F = A_Scan1(l_a_Reg, s_Cod)
                    ' A record's own code, when found in the register, is marked "S" and its row
                    ' name is highlighted blue.
                    If N_F >= 0 Then
                        .Rows(N_F).Cells(N_X).Value = "S"

                        .Rows(N_F).Cells(N_X).Style.BackColor = Color.Blue
                        .Rows(N_F).Cells(0).Style.BackColor = Color.Blue
                    End If

                    l_LCM_Typ = l_t_Rec(N_J)(1)
                    ' Each block code in the record's list marks "+" in that entry's row of the
                    ' record's column.
                    For N_X2 = 0 To l_LCM_Typ.GetUpperBound(0)
                        s_Cod = l_LCM_Typ(N_X2)  'Код
                        N_F = A_Scan1(l_a_Reg, s_Cod)
                        .Rows(N_F).Cells(N_X).Value = "+"
                    Next N_X2
                    N_X = N_X + 1
                Next N_J

            Next N_I

            ' A row whose record cells join into an empty string has no mark, so it is greyed and
            ' filled with "---". The last grid row is not checked.
            For N_I = 0 To .RowCount - 2
                S_Z = ""
                For N_J = 1 To .ColumnCount - 1
                    S_Z = S_Z & .Rows(N_I).Cells(N_J).Value
                Next N_J
                If S_Z.Length = 0 Then
                    For N_J = 0 To .ColumnCount - 1
                        If N_J > 0 Then
                            .Rows(N_I).Cells(N_J).Value = "---"
                        End If
                        .Rows(N_I).Cells(N_J).Style.BackColor = Color.Gray
                        .Rows(N_I).Cells(N_J).Style.ForeColor = Color.White
                    Next N_J
                End If
            Next N_I
        End With
    End Sub
    ''' <summary>
    ''' Fills a_Reg from SHIF.TXT and appends to a_ALL one group of {code, block list} records per
    ''' parsed SUMM file.
    ''' </summary>
    Private Function F_a_Summ_OLD(ByRef a_ALL() As Object, ByVal a_File_SUMM() As String, ByRef a_Reg() As Object) As Boolean
        Dim Txt As String = STAT.Dir_Shif_OLD & "\SHIF.TXT", Error_b As Boolean
        Dim St As String = "", l_St() As String = Nothing, St_t() As String = Nothing
        Dim l_A_File() As Object = Nothing, l_a_Sum() As Object = Nothing, l_X() As Object = Nothing
        Dim l_TT() As String = Nothing, St_A As String
        Dim i As Integer, N_Err As Integer, b_Rec As Boolean, St_Fun As String

        ' Error_b is never reset. If it is True here, or after the first parse error, no later
        ' file's group is added.
        Error_b = F_A_Reg(a_Reg, Txt)
        For i = 0 To a_File_SUMM.GetUpperBound(0)
            Txt = a_File_SUMM(i)
            St = System.IO.File.ReadAllText(Txt)
            St = STAT_Cod.Del_All(St)
            l_St = Nothing
            Txt_Split(l_St, St, vbCrLf)
            If IsNothing(l_St) Then
                MsgBox(Txt, vbCritical, "Ошибка в файле суммирования !!!")
                Continue For
            End If
            l_a_Sum = Nothing
            b_Rec = False
            St_Fun = ""
            For N_Err = 0 To l_St.GetUpperBound(0)
                St_A = l_St(N_Err)
                ' A colon after the first character marks a header line that starts a new record.
                ' For example, header, block, block, header, block yields two records holding two
                ' blocks and one block.
                If St_A.IndexOf(":") > 0 Then 'Функциональный формуляр 
                    ' A new header closes the open record. A record with no blocks is treated as
                    ' an error and ends parsing of this file.
                    If b_Rec Then 'Добавляем результат
                        If IsNothing(l_TT) Then
                            MsgBox(Txt, vbCritical, "Ошибка при формировании алгоритма суммирования !!!")
                            Error_b = True
                            Exit For
                        End If
                        l_X = {St_Fun, l_TT}
                        A_AddOO(l_a_Sum, l_X)
                    End If
                    b_Rec = True
                    St_Fun = NN_(St_A)
                    If A_Scan1(a_Reg, St_Fun) = -1 Then
                        A_AddS(l_A_File, St_Fun)
                    End If
                    ' Clearing St_A keeps the header line from also being taken as a block.
                    l_TT = Nothing
                    St_A = ""
                Else
                    St_A = NN_(St_A) 'Номер блока
                End If
                ' Codes missing from the register go to l_A_File, not into the record.
                If St_A.Length > 0 Then
                    If A_Scan1(a_Reg, St_A) = -1 Then
                        A_AddS(l_A_File, St_A)
                    Else
                        AAdd_S(l_TT, St_A)
                    End If
                End If
                ' The final record is added on the last line only if it holds blocks.
                If N_Err = l_St.GetUpperBound(0) AndAlso Not IsNothing(l_TT) Then
                    l_X = {St_Fun, l_TT}
                    A_AddOO(l_a_Sum, l_X)
                End If
            Next N_Err
            If Not Error_b AndAlso Not IsNothing(l_a_Sum) Then
                A_AddOO(a_ALL, l_a_Sum)
            End If
        Next i
        Return Error_b
    End Function
End Class
