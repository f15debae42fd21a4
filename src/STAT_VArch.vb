' Lets the user pick one archived copy of a data table and shows, cell by cell, how it differs
' from another copy. On load, the form collects the archive files named after the path prefix in
' Label1 and lists their suffixes in Combo_Box. Each change of selection either compares the
' chosen file with the previously selected file or calls View_Retro. View_Retro compares the
' chosen file with the live values in STAT_VVOD.Data_DD. s_Prev carries the last selection between
' events, and the grid shape always comes from Data_DD.
Imports System.IO

Public Class STAT_VArch
    ''' <summary>
    ''' Suffix of the selection before the current one; it is empty right after Load, so the first
    ''' selection always goes to View_Retro when g_Retro is set.
    ''' </summary>
    Private s_Prev As String

    Private Sub STAT_VArch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim arr_Files() As String = Nothing

        ' Clearing the grid and the list first means reloading the form never keeps rows or
        ' suffixes from an earlier path.
        DataGrid_View.RowCount = 0
        Combo_Box.Text = ""
        Combo_Box.Items.Clear()

        Dim i_Dash, i As Integer
        Dim sDir_Data, sFile_data As String

        ' Label1.Text holds a full path prefix, for example D\rep, which is split at the last
        ' backslash into the folder D and the file prefix rep. A text without a backslash gives -1
        ' here and makes Substring throw.
        Dim str As String = Label1.Text
        i = str.LastIndexOf("\")
        sDir_Data = str.Substring(0, i)
        sFile_data = str.Substring(i + 1)

        ' Every file in the folder whose name starts with the prefix is a candidate, for example
        ' "D\rep - 2".
        arr_Files = System.IO.Directory.GetFiles(sDir_Data, sFile_data & "*")

        ' Items are added in the reverse of the order GetFiles returned them.
        For i = arr_Files.Length - 1 To 0 Step -1
            str = arr_Files(i)
            ' The suffix is whatever follows the last dash, trimmed, so "D\rep - 2" yields "2".
            ' The other handlers rebuild the name as Label1.Text & " - " & suffix. Files with no
            ' dash are skipped.
            i_Dash = str.LastIndexOf("-")
            If i_Dash > 0 Then
                str = str.Substring(i_Dash + 1)
                Combo_Box.Items.Add(str.Trim)
            End If
        Next i

        ' Combo_Box.Text was cleared above and adding items does not set it, so this stores an
        ' empty string.
        s_Prev = Combo_Box.Text
    End Sub

    ''' <summary>
    ''' Runs on every edit or pick in the combo box, and s_Prev is updated at the end, so each
    ''' comparison is against the selection that came just before.
    ''' </summary>
    Private Sub Combo_Box_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Combo_Box.TextChanged
        Dim arr_Tmp1(), arr_Tmp2(), arr_Tmp4(), arr_Tmp3() As String
        Dim bool, i_Razn As Boolean
        i_Razn = False
        bool = False
        arr_Tmp1 = Nothing
        arr_Tmp2 = Nothing

        arr_Tmp4 = Nothing
        arr_Tmp3 = Nothing

        If STAT_VVOD.g_Retro Then
            Dim strRazn, sFile_Rasn, sFile_Prev, str_Tmp As String
            str_Tmp = Combo_Box.Text
            ' Reselecting the same suffix hides the grid instead of recomputing it.
            If str_Tmp = s_Prev Then
                DataGrid_View.Visible = False
            ElseIf s_Prev.Length = 0 OrElse Not System.IO.File.Exists(Label1.Text & " - " & s_Prev) Then
                View_Retro()
            Else
                With DataGrid_View
                    .Visible = True

                    Dim i_ColCount, k, i_RowCount, i_Row, i_Col As Integer
                    Dim dRazn As Double
                    Dim Dg_TextCol As DataGridViewTextBoxColumn
                    Dim Dg_Row As DataGridViewRow
                    Dim uPrev, uCurrent As String

                    sFile_Prev = Label1.Text & " - " & s_Prev
                    sFile_Rasn = Label1.Text & " - " & Combo_Box.Text

                    ' Проверка наличия файла
                    If System.IO.File.Exists(sFile_Rasn) Then

                        i_ColCount = STAT_VVOD.Data_DD.Rows(0).Cells.Count
                        If DataGrid_View.Visible Then
                            If .ColumnCount < i_ColCount Then
                                For k = 0 To i_ColCount - 1
                                    Dg_TextCol = New DataGridViewTextBoxColumn()
                                    Dg_TextCol.SortMode = DataGridViewColumnSortMode.NotSortable
                                    Dg_TextCol.Width = 77
                                    Dg_TextCol.HeaderText = "графа " & k + 1
                                    .Columns.Add(Dg_TextCol)
                                Next
                            End If
                        End If
                        ' The grid stays hidden while rows are rebuilt and colored, and it is
                        ' shown again after the loop.
                        .Visible = False


                        ' One empty row per Data_DD row, with headers "1", "2" and so on, so a row
                        ' number read from a file maps straight to grid row number minus one.
                        i_RowCount = STAT_VVOD.Data_DD.RowCount
                        .RowCount = 0
                        .RowHeadersWidth = 77

                        ' Add rows and set values.
                        For k = 0 To i_RowCount - 1
                            Dg_Row = New DataGridViewRow()
                            Dg_Row.HeaderCell.Value = CStr(k + 1)
                            .Rows.Add(Dg_Row)
                        Next

                        ' ****************************************************
                        ' Просмотр изменений
                        strRazn = System.IO.File.ReadAllText(sFile_Prev, System.Text.Encoding.Default)
                        ' Both files are read with the system default encoding and split on CRLF
                        ' into one element per line.
                        Txt_Split(arr_Tmp1, strRazn, vbCrLf) ' Предыдущий вариант

                        str_Tmp = System.IO.File.ReadAllText(sFile_Rasn, System.Text.Encoding.Default)
                        Txt_Split(arr_Tmp2, str_Tmp, vbCrLf)

                        ' Lines are paired by position, not by row number. A line missing from
                        ' the earlier copy counts as all zeros.
                        For k = 0 To arr_Tmp2.Length - 1
                            str_Tmp = arr_Tmp2(k)
                            str_Tmp = str_Tmp.Trim
                            ' Splitting on a single space makes runs of spaces produce empty
                            ' tokens, which are treated as "0" below.
                            arr_Tmp4 = str_Tmp.Split(New Char() {" "c})

                            ' Token 0 of each line is the row number, and token n goes to grid
                            ' column n-1.
                            strRazn = arr_Tmp4(0)

                            If Not IsNothing(arr_Tmp1) AndAlso k < arr_Tmp1.Length Then
                                str_Tmp = arr_Tmp1(k)
                            Else
                                str_Tmp = ""
                            End If
                            str_Tmp = str_Tmp.Trim
                            arr_Tmp3 = str_Tmp.Split(New Char() {" "c})

                            uCurrent = arr_Tmp4(0)

                            ' Lines whose first token is not a number, or that name a row beyond
                            ' Data_DD, are ignored.
                            If IsNumeric(strRazn) Then
                                If CInt(strRazn) <= i_RowCount Then
                                    i_Row = CInt(strRazn) ' номер строки
                                    For i_Col = 1 To i_ColCount
                                        If i_Col < arr_Tmp4.Length Then
                                            strRazn = arr_Tmp4(i_Col)
                                            If strRazn.Length = 0 Then strRazn = "0"
                                            ' A previous line that is shorter than the current one
                                            ' supplies "0" for the missing columns.
                                            If i_Col < arr_Tmp3.Length Then
                                                uPrev = arr_Tmp3(i_Col)
                                            Else
                                                uPrev = Nothing
                                            End If
                                            If IsNothing(uPrev) Then
                                                uPrev = "0"
                                            ElseIf uPrev.Length = 0 Then
                                                uPrev = "0"
                                            Else
                                                uPrev = uPrev.ToString.Trim
                                            End If

                                            ' Worked example: current line "3 10 5" and previous
                                            ' line "3 7 5" put "+ 3" on green in row 3, column 1,
                                            ' and mark column 2 white because 5 minus 5 is 0. A
                                            ' non-numeric current token leaves its cell untouched.
                                            If IsNumeric(strRazn) Then
                                                dRazn = CDbl(strRazn) - CDbl(uPrev)
                                                If dRazn > 0 Then
                                                    .Rows(i_Row - 1).Cells(i_Col - 1).Style.BackColor = Color.Green
                                                    .Rows(i_Row - 1).Cells(i_Col - 1).Style.ForeColor = Color.White
                                                    .Rows(i_Row - 1).Cells(i_Col - 1).Value = "+ " & CStr(dRazn)
                                                    bool = True
                                                ElseIf dRazn < 0 Then
                                                    .Rows(i_Row - 1).Cells(i_Col - 1).Style.BackColor = Color.Cyan
                                                    .Rows(i_Row - 1).Cells(i_Col - 1).Value = CStr(dRazn)
                                                    bool = True
                                                ElseIf dRazn = 0 Then
                                                    .Rows(i_Row - 1).Cells(i_Col - 1).Style.BackColor = Color.White
                                                End If
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        Next k

                        .Visible = True

                        ' bool is set only by a nonzero difference, so the message appears when
                        ' every compared cell was equal or nothing could be compared.
                        If Not bool Then
                            MsgBox("Данные не изменены !!!", MsgBoxStyle.Information)
                        End If
                    End If
                End With
            End If
        Else
            ' Without STAT_VVOD.g_Retro, every selection is compared with the live data.
            View_Retro()
        End If

        ' Updated on every path, including the hide and View_Retro branches.
        s_Prev = Combo_Box.Text
    End Sub

    ''' <summary>
    ''' Compares the selected archive file with the current values in STAT_VVOD.Data_DD. It uses the
    ''' same grid setup, line parsing and coloring as the two-file comparison, but takes the other
    ''' operand from the live cell. Every return yields False, since i_Razn is never changed.
    ''' </summary>
    Private Function View_Retro() As Boolean
        Dim i_Razn, bool As Boolean
        i_Razn = False
        bool = False
        Dim arr_Tmp1(), arr_Tmp2() As String
        arr_Tmp1 = Nothing
        arr_Tmp2 = Nothing

        With DataGrid_View

            Dim i_ColCount, k, i_RowCount, i_Row, i_Col As Integer
            Dim dRazn As Double
            Dim Dg_TextCol As DataGridViewTextBoxColumn
            Dim Dg_Row As DataGridViewRow
            Dim uCurrent As String

            Dim sFile_Rasn As String = Label1.Text & " - " & Combo_Box.Text

            ' Проверка наличия файла
            If Not System.IO.File.Exists(sFile_Rasn) Then
                Exit Function
            End If

            i_ColCount = STAT_VVOD.Data_DD.Rows(0).Cells.Count
            If DataGrid_View.Visible Then
                If .ColumnCount < i_ColCount Then
                    For k = 0 To i_ColCount - 1
                        Dg_TextCol = New DataGridViewTextBoxColumn()
                        Dg_TextCol.SortMode = DataGridViewColumnSortMode.NotSortable
                        Dg_TextCol.Width = 77
                        Dg_TextCol.HeaderText = "графа " & k + 1
                        .Columns.Add(Dg_TextCol)
                    Next
                End If
            End If
            .Visible = False


            i_RowCount = STAT_VVOD.Data_DD.RowCount
            .RowCount = 0
            .RowHeadersWidth = 77

            ' Add rows and set values.
            For k = 0 To i_RowCount - 1
                Dg_Row = New DataGridViewRow()
                Dg_Row.HeaderCell.Value = CStr(k + 1)
                .Rows.Add(Dg_Row)
            Next

            ' ****************************************************
            ' Просмотр изменений
            Dim strRazn As String = System.IO.File.ReadAllText(sFile_Rasn, System.Text.Encoding.Default)
            Txt_Split(arr_Tmp1, strRazn, vbCrLf)

            For k = 0 To arr_Tmp1.Length - 1
                strRazn = arr_Tmp1(k)
                strRazn = strRazn.Trim
                ' As above, token 0 is the row number and token n maps to grid column n-1.
                Dim Массив_id() As String = strRazn.Split(New Char() {" "c})

                strRazn = Массив_id(0)
                If IsNumeric(strRazn) Then
                    If CInt(strRazn) <= i_RowCount Then
                        i_Row = CInt(strRazn) ' номер строки
                        For i_Col = 1 To i_ColCount
                            If i_Col < Массив_id.Length Then
                                strRazn = Массив_id(i_Col)
                                If strRazn.Length = 0 Then strRazn = "0"

                                ' The live cell at the same row and column is read as text, and
                                ' Nothing or empty counts as "0".
                                uCurrent = CStr(STAT_VVOD.Data_DD.Rows.Item(i_Row - 1).Cells(i_Col - 1).Value)

                                If IsNothing(uCurrent) Then
                                    uCurrent = "0"
                                ElseIf uCurrent.Length = 0 Then
                                    uCurrent = "0"
                                Else
                                    uCurrent = uCurrent.ToString.Trim
                                End If

                                If IsNumeric(strRazn) Then
                                    ' The sign is live minus archived. For example, an archived 7
                                    ' against a live 10 shows "+ 3" on green, and an archived 12
                                    ' shows "-2" on cyan.
                                    dRazn = CDbl(uCurrent) - CDbl(strRazn)
                                    If dRazn > 0 Then
                                        .Rows(i_Row - 1).Cells(i_Col - 1).Style.BackColor = Color.Green
                                        .Rows(i_Row - 1).Cells(i_Col - 1).Style.ForeColor = Color.White
                                        .Rows(i_Row - 1).Cells(i_Col - 1).Value = "+ " & CStr(dRazn)
                                        bool = True
                                    ElseIf dRazn < 0 Then
                                        .Rows(i_Row - 1).Cells(i_Col - 1).Style.BackColor = Color.Cyan
                                        .Rows(i_Row - 1).Cells(i_Col - 1).Value = CStr(dRazn)
                                        bool = True
                                    ElseIf dRazn = 0 Then
                                        .Rows(i_Row - 1).Cells(i_Col - 1).Style.BackColor = Color.White
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            Next k

            .Visible = True

            ' The message appears when no compared cell differs, including the case where no line
            ' was usable.
            If Not bool Then
                MsgBox("Данные не изменены !!!", MsgBoxStyle.Information)
            End If
        End With
        Return i_Razn

    End Function

    ''' <summary>
    ''' Returns False and does nothing else.
    ''' </summary>
    Private Function F_() As Boolean
        Dim bool As Boolean
        bool = False

        Return bool
    End Function


End Class
