' Drives the data-entry grid Data_DD for one section: Enter-key navigation, loading a section file
' into the grid, recalculating formula cells, and saving changed data with an archive copy.
' Color_Zero must run before Load_DD_, because Load_DD_ turns blue-on-yellow cells red when they
' receive nonzero values. Load_DD_ then runs Re_Calc, which fills and locks formula cells.
' MenuSaveClick formats the grid with V_DD_Format, compares it with the stored file through
' Is_Changed, writes it, calls Write_Arch and posts a status to STAT_VV. The key handlers share
' g_CurrentCell and g_Edit, and both archive menu items set g_Retro before opening STAT_VArch.
Imports System.Text
Imports System.IO

Partial Public Class STAT_VVOD
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When Menu_MoveRight is checked, Enter moves the current cell to the right instead of down.
    ''' g_CurrentCell remembers the row where the last move was made. g_Edit, when set, makes the
    ''' handler target the row above the current one.
    ''' </summary>
    Private Sub Data_DD_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Data_DD.KeyUp

        Dim v_RowIndex, v_ColIndex As Integer

        Dim s_Value As String = ""

        If (e.KeyCode = Keys.Enter) AndAlso (Menu_MoveRight.Checked) Then

            v_RowIndex = Data_DD.CurrentCell.RowIndex
            v_ColIndex = Data_DD.CurrentCell.ColumnIndex

            ' With a single row the cursor only moves right and stops at the last column;
            ' g_CurrentCell is left unchanged.
            If Data_DD.Rows.Count = 1 Then
                If v_ColIndex < Data_DD.Columns.Count - 1 Then
                    Data_DD.CurrentCell = Data_DD.Rows(v_RowIndex).Cells(v_ColIndex + 1)

                End If
            Else

                ' At the last column the cursor returns to column 0 of the same row, but only once
                ' per row. After that g_CurrentCell equals the row, so further Enters there do
                ' nothing.
                If v_ColIndex = Data_DD.Columns.Count - 1 Then
                    'вниз
                    If (v_RowIndex <= Data_DD.Rows.Count - 1) And (g_CurrentCell <> v_RowIndex) Then
                        Data_DD.CurrentCell = Data_DD.Rows(v_RowIndex).Cells(0)
                        g_CurrentCell = v_RowIndex
                    End If
                Else

                    If v_RowIndex = 0 Then
                        'первая строка
                        If g_CurrentCell >= 0 Then
                            Data_DD.CurrentCell = Data_DD.Rows(0).Cells(v_ColIndex + 1)
                        End If
                        g_CurrentCell = 0

                    Else
                        'СЛЕДУЮЩАЯ строка 
                        If g_CurrentCell = v_RowIndex Then
                            Data_DD.CurrentCell = Data_DD.Rows(v_RowIndex).Cells(v_ColIndex + 1)
                        Else
                            ' Example: the current cell is row 4, column 2, g_CurrentCell is 2 and
                            ' g_Edit is True. The cursor goes to row 3, column 3, and
                            ' g_CurrentCell becomes 3.
                            If g_Edit Then
                                Data_DD.CurrentCell = Data_DD.Rows(v_RowIndex - 1).Cells(v_ColIndex + 1)
                            Else
                                Data_DD.CurrentCell = Data_DD.Rows(v_RowIndex).Cells(v_ColIndex + 1)
                            End If

                            g_CurrentCell = v_RowIndex - 1
                        End If

                    End If

                End If
            End If

            ' g_Edit is cleared after each Enter handled here, so a set flag affects only one key
            ' press.
            g_Edit = False
        End If

    End Sub

    ''' <summary>
    ''' Marking Enter as handled and suppressing it stops the grid's own move down on Enter, which
    ''' leaves navigation to the KeyUp handler.
    ''' </summary>
    Private Sub Data_DD_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Data_DD.KeyDown
        If (e.KeyCode = Keys.Enter) Then
            e.SuppressKeyPress = True
            e.Handled = True
        End If
    End Sub


    ''' <summary>
    ''' Reads a section file of lines "rowNumber v1 v2 ...", checks and formats each value, and
    ''' writes it into both the grid and a_DD(row-1)(col). Returns True on any error. Each a_RR
    ''' entry holds a section id followed by that section's row and column counts. a_DD must already
    ''' hold i_Row rows of i_Col items. An error stops reading at the failing line and keeps the
    ''' lines loaded before it.
    ''' </summary>
    Private Function Load_DD_(ByRef a_DD() As Object, ByRef a_Dec() As Object, ByVal s_File As String, _
                             ByVal a_RR() As Object, ByVal i_RR As Integer, ByVal b_ReadOnly As Boolean, ByVal a_Calc() As Object, ByVal a_N_Str() As String) As Boolean

        Dim a_DD_() As String = Nothing
        Dim a_L() As String = Nothing
        Dim a_Val(,) As String = Nothing

        Dim b_Err As Boolean

        Dim d_Val As Double = 0

        Dim i_Dec, i_Col, i_Row, i, j, v As Integer
        Dim o_Row As DataGridViewRow
        Dim Value, s_Cell, s_ax, s_c As String

        Dim s As String = ""

        ' If i_RR is not in a_RR, i_Row and i_Col stay 0, so no column is zeroed and every
        ' numbered data line is rejected.
        For i = 0 To a_RR.GetUpperBound(0)
            If a_RR(i)(0) = i_RR Then
                i_Row = a_RR(i)(1)
                i_Col = a_RR(i)(2)
                Exit For
            End If
        Next

        ' When reading fails, s stays empty and processing goes on with it after the message.
        Try
            s = System.IO.File.ReadAllText(s_File, Encoding.Default)
        Catch ex As Exception
            MsgBox(s_File, MsgBoxStyle.Critical, "Ошибка чтения !!!")
        End Try
        Del_All(s)
        ' Dots become commas before splitting, so all decimal handling below works on "," only.
        s = s.Replace(".", ",")
        Txt_Split(a_DD_, s, vbCrLf)

        If IsNothing(a_DD_) Then
            b_Err = True
            MsgBox("Разрушены данные !!!" & vbCrLf & vbCrLf & s_File, MsgBoxStyle.Critical, "ОШИБКА !!!")
        Else

            o_Row = Data_DD.Rows(0)
            For j = 0 To i_Col - 1
                o_Row.Cells(j).Value = "0"
            Next

            ' Lines with no space after trimming, or whose first word is not numeric, are skipped
            ' without a message.
            For i = 0 To a_DD_.GetUpperBound(0)

                a_L = Nothing
                s_Cell = a_DD_(i).Trim
                If s_Cell.IndexOf(" ") >= 0 Then
                    s_c = ""
                    s_Cell = F_Str(s_Cell, " ", s_c)
                    If IsNumeric(s_Cell) Then
                        v = s_Cell
                        If v > i_Row Then
                            b_Err = True
                            MsgBox("Номер строки превышает допустимое значение !!!" & vbCrLf & vbCrLf & s_File, MsgBoxStyle.Critical, v & " ( максимум= " & i_Row & " )")
                            Exit For
                        Else

                            ' Values are split on single spaces, so two spaces in a row give an
                            ' empty item and the line fails the column-count check.
                            a_L = s_c.Split(" ")

                            If a_L.Length = i_Col Then
                                d_Val = 0
                                For j = 0 To i_Col - 1
                                    Try
                                        ' The sum of magnitudes only tells whether the row holds
                                        ' anything. Rows of zeros, such as "0 0", are not written.
                                        d_Val = d_Val + Math.Abs(CDbl(a_L(j)))
                                    Catch ex As Exception
                                        ' A non-numeric value ends the column loop. The row is not
                                        ' written, and the outer loop then stops.
                                        b_Err = True
                                        MsgBox("Нечисловое данное !!!" & vbCrLf & vbCrLf & s_File, MsgBoxStyle.Critical, "строка = " & v & ", графа = " & j + 1)
                                        Exit For
                                    End Try
                                Next

                                If d_Val <> 0 AndAlso Not b_Err Then

                                    o_Row = Data_DD.Rows(v - 1)

                                    For j = 0 To i_Col - 1
                                        Value = a_L(j).ToLower
                                        If Not IsNothing(a_Dec) Then
                                            If Value.IndexOf(".") >= 0 Then
                                                Value = Value.Replace(".", ",")
                                            End If
                                            ' a_Dec(v-1)(j) gives the decimals for each cell. "0"
                                            ' drops the fraction without rounding, so "7,9"
                                            ' becomes "7".
                                            If a_Dec(v - 1)(j) = "0" Then
                                                If Value.IndexOf(",") >= 0 Then
                                                    Value = Value.Substring(0, Value.IndexOf(","))
                                                End If
                                            Else
                                                i_Dec = a_Dec(v - 1)(j)
                                                If Value.IndexOf(",") >= 0 Then
                                                    s_ax = Value.Substring(0, Value.IndexOf(","))
                                                    ' The fraction is padded with zeros and cut to i_Dec
                                                    ' digits. With 2 decimals, "3,5" becomes "3,50" and
                                                    ' "3,456" becomes "3,45".
                                                    s_Cell = Value.Substring(Value.IndexOf(",") + 1).PadRight(i_Dec, "0"c)
                                                    s_Cell = s_Cell.Substring(0, i_Dec)
                                                    Value = s_ax & "," & s_Cell
                                                Else
                                                    ' A value with no fraction gets a comma followed by
                                                    ' what N_Char_(0, i_Dec) returns.
                                                    Value = Value & "," & N_Char_(0, i_Dec)
                                                End If
                                            End If
                                        End If
                                        o_Row.Cells(j).Value = Value
                                        ' Blue on yellow marks a cell that Color_Zero expects to
                                        ' be zero, and a nonzero value there turns it red. Without
                                        ' a_Dec, any value with a decimal separator is also marked
                                        ' red, since integers are expected.
                                        If (o_Row.Cells(j).Style.BackColor = Color.Blue) And (o_Row.Cells(j).Style.ForeColor = Color.Yellow) Then
                                            If Value <> "0" Then
                                                o_Row.Cells(j).Style.BackColor = Color.Red
                                            End If
                                        Else
                                            If IsNothing(a_Dec) AndAlso (Value.IndexOf(".") >= 0 Or Value.IndexOf(",") >= 0) Then
                                                o_Row.Cells(j).Style.BackColor = Color.Red
                                            End If
                                        End If
                                        a_DD(v - 1)(j) = Value
                                    Next

                                End If
                            Else
                                b_Err = True
                                MsgBox("Недопустимое значение номера графы !!!" & vbCrLf & vbCrLf & s_File, MsgBoxStyle.Critical, a_L.Length & " ( должно быть = " & i_Col & " )")
                                Exit For
                            End If
                        End If
                    End If
                End If
                If b_Err Then Exit For

            Next

            ' The loaded values are copied into a_Val before Re_Calc overwrites formula cells in
            ' a_DD, and both arrays go to V_ReCalc. A recalculation error is ORed into b_Err, so
            ' an earlier error is kept.
            If Not b_ReadOnly AndAlso Not IsNothing(a_Calc) Then
                ReDim a_Val(i_Row - 1, i_Col - 1)
                For i = 0 To a_Val.GetUpperBound(0)
                    For j = 0 To a_Val.GetUpperBound(1)
                        a_Val(i, j) = a_DD(i)(j)
                    Next
                Next

                b_Err = Re_Calc(a_DD, a_Calc, a_N_Str) Or b_Err
                V_ReCalc(a_DD, a_Val)

            End If
        End If


        Return b_Err
    End Function

    ''' <summary>
    ''' Returns True at the first grid cell that differs from the saved values in a_DD.
    ''' EditedFormattedValue is preferred, so a cell still being edited counts with its typed text.
    ''' Nothing or blank is taken as "0", and spaces are trimmed. Example: a cell being edited to "
    ''' 5 " with stored Value "4", compared against a saved "4", gives "5" and the result True. The
    ''' grid must have at least as many rows and columns as a_DD.
    ''' </summary>
    Private Function Is_Changed(ByVal a_DD(,) As String) As Boolean
        Is_Changed = False
        With Data_DD

            Dim i, j As Integer
            Dim s_V, s_F As String

            For i = 0 To a_DD.GetUpperBound(0)
                For j = 0 To a_DD.GetUpperBound(1)
                    s_V = .Rows(i).Cells(j).EditedFormattedValue
                    s_F = .Rows(i).Cells(j).Value
                    If s_V <> s_F Then s_F = s_V
                    If IsNothing(s_F) Then s_F = "0" Else s_F = s_F.Trim
                    If s_F.Length = 0 Then s_F = "0"
                    If s_F <> a_DD(i, j) Then
                        Is_Changed = True
                        Exit For
                    End If
                Next
                If Is_Changed Then Exit For
            Next
        End With

    End Function

    ''' <summary>
    ''' Copies the saved text into an ARCHIVE folder beside s_File. The copy is named after the
    ''' original plus " - " and the current time, with colons changed to underscores because Windows
    ''' file names cannot hold colons. s_File must contain a backslash. The result is True only when
    ''' the folder cannot be created. A failed write is ignored and leaves Menu_VArch as it was.
    ''' </summary>
    Private Function Write_Arch(ByVal s_File As String, ByVal s_DD As String) As Boolean

        Write_Arch = False

        Dim i As Integer = s_File.LastIndexOf("\")
        Dim s_Path As String = s_File.Substring(0, i)

        Dim s_x = Now.ToString
        s_x = " - " & s_x.Replace(":", "_")

        'ARCHIVE 
        s_Path = s_Path & "\ARCHIVE"

        If Not System.IO.Directory.Exists(s_Path) Then
            Try
                System.IO.Directory.CreateDirectory(s_Path)
            Catch ex As Exception
                Write_Arch = True
            End Try
        End If

        If Not Write_Arch Then

            s_File = s_Path & "\" & s_File.Substring(i + 1) & s_x

            Try
                System.IO.File.WriteAllText(s_File, s_DD, Encoding.Default)
                Menu_VArch.Enabled = True
            Catch ex As Exception
            End Try

        End If

    End Function

    ''' <summary>
    ''' Reads a mask file and paints the cells that should stay zero blue on yellow. With s_BasePer
    ''' "ABCDEF", the path is
    ''' g_Dir_Form\ABCD_EF.&lt;s_FFF&gt;\&lt;s_FFF&gt;_CDEF.&lt;N_Char(i_RR)&gt;.ZERO. A missing
    ''' file changes nothing, and an empty file marks the whole grid.
    ''' </summary>
    Private Function Color_Zero(ByVal s_FFF As String, ByVal s_BasePer As String, ByVal i_RR As Integer) As Boolean

        Dim v_Rows, v_Col, v_Row, i, j As Integer
        Dim c As Char
        Dim s_File, s_DD() As String
        Dim s As String

        s_File = STAT.g_Dir_Form & "\" & s_BasePer.Substring(0, 4) & "_" & s_BasePer.Substring(4, 2) & "." & s_FFF & "\" & s_FFF & "_" & s_BasePer.Substring(2, 4) & "." & N_Char(i_RR) & ".ZERO"

        If System.IO.File.Exists(s_File) Then

            s_DD = System.IO.File.ReadAllLines(s_File, Encoding.Default)
            If s_DD.Length = 0 Then

                With Data_DD
                    For i = 0 To .RowCount - 1
                        For j = 0 To .ColumnCount - 1
                            .Rows(i).Cells(j).Style.BackColor = Color.Blue
                            .Rows(i).Cells(j).Style.ForeColor = Color.Yellow
                        Next
                    Next
                End With
            Else

                v_Row = 0
                With Data_DD
                    v_Col = .ColumnCount
                    v_Rows = .RowCount
                    ' Line i of the mask is row i and character j is column j. "0" or "-" marks
                    ' the cell and any other character leaves it alone. Characters or lines beyond
                    ' the grid are ignored.
                    For i = 0 To s_DD.GetUpperBound(0)

                        If v_Row < v_Rows Then

                            s = s_DD(i)

                            If s.Length > 0 Then
                                For j = 0 To s.Length - 1

                                    c = s.Substring(j, 1)

                                    If j >= v_Col Then Exit For

                                    If (c = "0") Or (c = "-") Then
                                        .Rows(v_Row).Cells(j).Style.BackColor = Color.Blue
                                        .Rows(v_Row).Cells(j).Style.ForeColor = Color.Yellow
                                    End If
                                Next
                            End If
                        End If

                        v_Row = v_Row + 1

                    Next
                End With

            End If

        End If

    End Function

    ''' <summary>
    ''' Builds the section's file name from the form's title and formats the grid into text with
    ''' V_DD_Format. The text is written only if it differs from the file on disk; the file is then
    ''' archived and the status cell in STAT_VV is set. b_Err is returned by reference, and b_Inf
    ''' turns the information messages on.
    ''' </summary>
    Private Sub MenuSaveClick(ByVal sender As Object, ByVal e As System.EventArgs, _
                            ByVal b_Inf As Boolean, ByRef b_Err As Boolean, ByVal a_Dec() As Object)

        Dim a_Val(,) As String = Nothing

        Dim b_Changed As Boolean
        Dim v_Sum As Double = 0

        Dim i_RR, i, j, v_Rows, v_Col As Integer
        Dim s As String
        Dim s_0, s_2, s_6, s_D, s_File, s_DD, s_Err, s_FF, s_NNN, s_Net, s_Dir_Let As String


        ' The title is cut with F_Str at a space, "[" and "]". The first part is s_NNN, and the
        ' last word before "[" is the section number i_RR. The bracketed part gives s_0 and s_D.
        ' The text after the last "(", without its final character, is s_Net. s_D needs at least
        ' four characters for Substring(2, 2).
        s = Text

        s_6 = ""
        s_NNN = F_Str(s, " ", s_6)
        s_NNN = s_NNN.ToString.Trim

        s = F_Str(s_6, "[", s_6)
        s = s.Trim
        s = s.Substring(s.LastIndexOf(" ")).Trim
        i_RR = s

        s_2 = F_Str(s_6, "]", s_6).ToString.Trim

        s_Net = s_6.Substring(s_6.LastIndexOf("(") + 1).Trim
        s_Net = s_Net.Substring(0, s_Net.Length - 1).Trim

        s_D = ""
        s_0 = F_Str(s_2, " ", s_D)
        s_0 = N_Char(s_0)

        s_D = s_D.Trim

        v_Sum = 0

        ' The header line starts with "! 0000". V_DD_Format adds the grid text and sets v_Sum,
        ' which only chooses the status prefix "PR_0 " or "PR_? " placed before the header.
        s_DD = "! 0000 " & s_NNN & " " & N_Char(i_RR) & " " & s_D.Substring(2, 2) & " " & s_0 & " " & s_Net & vbCrLf

        b_Err = V_DD_Format(v_Sum, s_DD)

        If Not b_Err Then

            If v_Sum = 0 Then
                s_Err = "PR_0 "
            Else
                s_Err = "PR_? "
            End If

            s_DD = s_Err & vbCrLf & s_DD

            s_Dir_Let = STAT.g_Dir_Dat & "\DAT_" & s_D.Substring(2, 2) & s_0 & "." & s_NNN

            If Not System.IO.Directory.Exists(s_Dir_Let) Then
                Try
                    System.IO.Directory.CreateDirectory(s_Dir_Let)
                Catch ex As Exception
                    b_Err = True
                    MsgBox("Ошибка при создании директория !!!", MsgBoxStyle.Critical, s_Dir_Let)
                End Try
            End If

            If Not b_Err Then

                s_File = s_Dir_Let & "\" & s_Net & "." & N_Char(i_RR)

                b_Changed = False
                v_Rows = Data_DD.RowCount
                v_Col = Data_DD.ColumnCount

                ' An existing file is read into a_Val by F_A_DD and compared cell by cell; a
                ' missing file always counts as changed.
                If System.IO.File.Exists(s_File) Then

                    ReDim a_Val(v_Rows - 1, v_Col - 1)

                    s_FF = F_A_DD(a_Val, s_File, v_Rows, v_Col)

                    b_Changed = Is_Changed(a_Val)

                Else
                    b_Changed = True
                End If

                If b_Changed Then

                    ' Without a_Dec every value must be an integer, and the first cell holding ","
                    ' or "." aborts the save.
                    If IsNothing(a_Dec) Then
                        For i = 0 To v_Rows - 1
                            For j = 0 To v_Col - 1
                                s_D = Data_DD_(Data_DD.Rows(i).Cells(j).FormattedValue)
                                If Not IsNothing(s_D) AndAlso (s_D.IndexOf(",") >= 0 Or s_D.IndexOf(".") >= 0) Then
                                    MsgBox("Нецелочисленные данные !!!", MsgBoxStyle.Critical, "стр." & i + 1 & ", гр." & j + 1)
                                    b_Err = True
                                    Exit For
                                End If
                            Next
                            If b_Err Then Exit For
                        Next
                    End If

                    If Not b_Err Then
                        Try
                            System.IO.File.WriteAllText(s_File, s_DD, Encoding.Default)
                            ' The result of Write_Arch is not checked, so an archive failure does
                            ' not fail the save.
                            Call Write_Arch(s_File, s_DD)

                        Catch ex As Exception
                            b_Err = True
                            MsgBox("Ошибка при записи данных в файл !!!" & vbCrLf & vbCrLf & s_File, MsgBoxStyle.Critical, vbNullString)
                        End Try

                        If Not b_Err Then
                            If b_Inf Then
                                MsgBox("Данные сохранены !!!", MsgBoxStyle.Information, vbNullString)
                            End If

                        End If

                    End If

                ElseIf b_Inf Then
                    MsgBox("Данные не изменялись !!!", MsgBoxStyle.Information, vbNullString)
                End If

                If Not b_Err Then
                    If b_Changed Then
                        ' The status is the prefix without "PR_" and spaces, so "PR_0 " gives "0"
                        ' and "PR_? " gives "?". It goes in column i_RR + 1 of STAT_VV's current
                        ' row.
                        s_Err = s_Err.Substring(3).Trim
                        STAT_VV.Data_Grid.CurrentRow.Cells(i_RR + 1).Value = s_Err
                    End If

                End If


            End If


        End If

    End Sub


    ''' <summary>
    ''' The two archive menu items differ only in g_Retro, which is set before STAT_VArch opens
    ''' modally.
    ''' </summary>
    Private Sub Menu_VArch1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_VArch1.Click
        g_Retro = False
        STAT_VArch.ShowDialog()
    End Sub
    Private Sub Menu_VArch2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_VArch2.Click
        g_Retro = True
        STAT_VArch.ShowDialog()
    End Sub

    ''' <summary>
    ''' Walks the formula table. a_N_Str holds 1-based row numbers, and a_Calc holds, in the same
    ''' order, groups of (column, formula) pairs for each row. Each target cell is painted green on
    ''' white before DD_Recalc evaluates it. The function's own result variable is passed to
    ''' DD_Recalc and is not assigned anywhere else here. Targets beyond the grid's row or column
    ''' count are skipped.
    ''' </summary>
    Private Function Re_Calc(ByRef a_DD() As Object, _
                             ByVal a_Calc() As Object, ByVal a_N_Str() As String) As Boolean


        Dim t_Calc(), d_Calc() As Object

        Dim i_Col, i_strNo, i_G, i_Z, i_D As Integer

        Dim s_RR, s_FF, s_Value As String

        s_RR = STAT_VV.Data_Grid.CurrentRow.HeaderCell.Value
        s_FF = STAT.g_Dir_Dat

        With Data_DD
            For i_strNo = 0 To a_N_Str.GetUpperBound(0)


                i_Z = a_N_Str(i_strNo)
                t_Calc = a_Calc(i_strNo)

                For i_G = 0 To t_Calc.GetUpperBound(0)

                    d_Calc = t_Calc(i_G)

                    For i_D = 0 To d_Calc.GetUpperBound(0)

                        i_Col = d_Calc(i_D)(0)

                        If (i_Col <= .ColumnCount) And (i_Z <= .RowCount) Then

                            .Rows(i_Z - 1).Cells(i_Col - 1).Style.BackColor = Color.Green
                            .Rows(i_Z - 1).Cells(i_Col - 1).Style.ForeColor = Color.White

                            s_Value = DD_Recalc(a_DD, d_Calc(i_D)(1), s_RR, s_FF, i_Z, i_Col, Re_Calc)

                            ' An empty result leaves the cell editable, and "-" restores the
                            ' stored value in grey. Any other value is written to the grid and
                            ' a_DD and the cell is locked. Red marks the cell while the result
                            ' flag is True.
                            If s_Value.Length = 0 Then
                                If Re_Calc Then .Rows(i_Z - 1).Cells(i_Col - 1).Style.BackColor = Color.Red
                                .Rows(i_Z - 1).Cells(i_Col - 1).ReadOnly = False

                            ElseIf s_Value = "-" Then

                                .Rows(i_Z - 1).Cells(i_Col - 1).Value = a_DD(i_Z - 1)(i_Col - 1)
                                .Rows(i_Z - 1).Cells(i_Col - 1).Style.BackColor = Color.Gray
                                .Rows(i_Z - 1).Cells(i_Col - 1).Style.ForeColor = Color.White

                            Else
                                .Rows(i_Z - 1).Cells(i_Col - 1).Value = s_Value
                                a_DD(i_Z - 1)(i_Col - 1) = s_Value
                                If Re_Calc Then .Rows(i_Z - 1).Cells(i_Col - 1).Style.BackColor = Color.Red
                                .Rows(i_Z - 1).Cells(i_Col - 1).ReadOnly = True

                            End If


                        End If

                    Next
                Next
            Next
        End With

    End Function

    ''' <summary>
    ''' Makes the same walk and DD_Recalc calls as Re_Calc but changes only values. It sets no
    ''' colours and no ReadOnly, and an empty result leaves the cell as it is.
    ''' </summary>
    Private Function Re_Calc_PLUS(ByRef a_DD() As Object, _
                                 ByVal a_Calc() As Object, ByVal a_N_Str() As String) As Boolean


        Dim t_Calc(), d_Calc() As Object

        Dim i_Col, i_strNo, i_G, i_Z, i_D As Integer

        Dim s_RR, s_FF, s_Value As String

        s_RR = STAT_VV.Data_Grid.CurrentRow.HeaderCell.Value
        s_FF = STAT.g_Dir_Dat

        With Data_DD
            For i_strNo = 0 To a_N_Str.GetUpperBound(0)

                i_Z = a_N_Str(i_strNo)
                t_Calc = a_Calc(i_strNo)

                For i_G = 0 To t_Calc.GetUpperBound(0)

                    d_Calc = t_Calc(i_G)

                    For i_D = 0 To d_Calc.GetUpperBound(0)

                        i_Col = d_Calc(i_D)(0)

                        If (i_Col <= .ColumnCount) And (i_Z <= .RowCount) Then

                            s_Value = DD_Recalc(a_DD, d_Calc(i_D)(1), s_RR, s_FF, i_Z, i_Col, Re_Calc_PLUS)

                            If s_Value.Length = 0 Then

                            ElseIf s_Value = "-" Then

                                .Rows(i_Z - 1).Cells(i_Col - 1).Value = a_DD(i_Z - 1)(i_Col - 1)

                            Else
                                .Rows(i_Z - 1).Cells(i_Col - 1).Value = s_Value
                                a_DD(i_Z - 1)(i_Col - 1) = s_Value
                            End If

                        End If

                    Next
                Next
            Next
        End With

    End Function

    ''' <summary>
    ''' Creates s_File or empties an existing one. Any exception is swallowed and the result is
    ''' never assigned, so it is always False.
    ''' </summary>
    Private Function File_Create(ByVal s_File As String) As Boolean

        File_Create = False

        Try
            System.IO.File.WriteAllText(s_File, "")
        Catch ex As Exception

        End Try

    End Function


End Class
