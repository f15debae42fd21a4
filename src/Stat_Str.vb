' Shows one line of one report section for every region side by side in an editable grid, and
' writes edited values back to per-region data files or to one export file. The load handler looks
' up the section's sizes in the form layout and labels the section and line from the layout's
' S/.STR and .TXT files. Load_DD_Str then reads each region's file into a 2-D array kept in
' a_DD_ALL in grid row order. Rows with a red name cell come from read-only files and are kept out
' of checking, zeroing and saving. Saving archives and rewrites each checked region's file through
' Write_DD, while exporting joins all non-empty regions into one text file.
Imports System.IO

Public Class Stat_Str

    ''' <summary>
    ''' One 2-D array per grid row, appended by Load_DD_Str in the order of STAT.g_A_Reg; Button_Exp
    ''' indexes it by grid row number, so grid rows must keep that order.
    ''' </summary>
    Private a_DD_ALL() As Object = Nothing

    ''' <summary>
    ''' Period, form code, section and line all come from the STAT_VV form; CInt throws if any of
    ''' those boxes holds non-numeric text.
    ''' </summary>
    Private Sub STAT_Str_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Text = STAT_VV.Txt_YYYY.Text & " " & N_Char(CInt(STAT_VV.Txt_MM.Text)) & " // " & STAT_VV.Combo_FFF.Text

        Dim s_BasePer As String = ""
        Dim s_Found_BasePer As String = ""
        Dim a_Rrrr() As String = Nothing
        Dim a_VV() As Object = Nothing
        Dim i_RR As Integer = CInt(STAT_VV.Txt_RR.Text)
        Dim s_FFF As String = F_Str(STAT_VV.Combo_FFF.Text, "-", s_BasePer).ToString.Trim
        Dim s_GR_STR As String = s_BasePer.Trim
        Dim s_YY As String = STAT_VV.Txt_YYYY.Text
        Dim s_YP As String = s_YY.Substring(2, 2)
        Dim s_MM As String = N_Char(CInt(STAT_VV.Txt_MM.Text))
        Dim i_Group As Integer
        Dim i_Str As Integer
        Dim c_Char As Char
        Dim s_MSTR As String

        ' Found_BasePer picks the layout period for this form, year and month, and VV_A_RR fills
        ' a_VV from that layout.
        Found_BasePer(STAT.g_A_Form, s_YY, s_MM, s_FFF, s_Found_BasePer)

        VV_A_RR(a_VV, STAT.g_A_Form, s_FFF, s_Found_BasePer)

        ' Each a_VV entry is read as (section number, first size, second size); if no entry
        ' matches i_RR both sizes stay 0 and the grid gets no value columns.
        For i = 0 To a_VV.GetUpperBound(0)
            If a_VV(i)(0) = i_RR Then
                i_Group = CInt(a_VV(i)(1))
                i_Str = CInt(a_VV(i)(2))
                Exit For
            End If
        Next i

        Label_RR.Text = "Раздел " & STAT_VV.Txt_RR.Text
        ' Needs s_Found_BasePer of at least six characters: for ABCDEF and form code F1 the base
        ' is g_Dir_Form\ABCD_EF.F1\F1_CDEF. followed by N_Char(i_RR), and the S, .STR and .TXT
        ' suffixes below are appended to it.
        Dim s_File_RR As String = STAT.g_Dir_Form & "\" & s_Found_BasePer.Substring(0, 4) & "_" _
                                & s_Found_BasePer.Substring(4, 2) & "." & s_FFF _
                                & "\" & s_FFF & "_" & s_Found_BasePer.Substring(2, 2) _
                                & s_Found_BasePer.Substring(4, 2) & "." & N_Char(i_RR)
        s_BasePer = ""
        ' The file with the bare S suffix takes precedence; .STR is read only when it is absent.
        If System.IO.File.Exists(s_File_RR & "S") Then
            s_BasePer = System.IO.File.ReadAllText(s_File_RR & "S", System.Text.Encoding.Default)
        ElseIf System.IO.File.Exists(s_File_RR & ".STR") Then
            s_BasePer = System.IO.File.ReadAllText(s_File_RR & ".STR", System.Text.Encoding.Default)
        End If
        If s_BasePer.Length > 0 Then
            s_GR_STR = F_Str(s_BasePer, vbCrLf, s_BasePer).ToString.Trim
            ' Only a first line longer than two characters that starts with // is added to the
            ' section caption.
            If s_GR_STR.Length > 2 Then
                If s_GR_STR.Substring(0, 2) = "//" Then
                    Label_RR.Text = Label_RR.Text & " " & s_GR_STR
                End If
            End If
        End If
        Label_Str.Text = "Cтрока " & STAT_VV.Txt_Str.Text
        If System.IO.File.Exists(s_File_RR & ".TXT") Then
            s_BasePer = System.IO.File.ReadAllText(s_File_RR & ".TXT", System.Text.Encoding.Default).Trim
            If s_BasePer.Length > 0 Then
                Txt_Split(a_Rrrr, s_BasePer, vbCrLf)
                If CInt(STAT_VV.Txt_Str.Text) - 1 + i_Str <= a_Rrrr.GetUpperBound(0) Then
                    s_BasePer = a_Rrrr(CInt(STAT_VV.Txt_Str.Text) - 1 + i_Str).Trim
                    ' Blank lines are skipped so Substring(0, 1) cannot fail.
                    If s_BasePer.Length > 0 Then
                        c_Char = s_BasePer.Substring(0, 1)
                        If IsNumeric(c_Char) Then s_MSTR = CStr(F_Str(s_BasePer, " ", s_BasePer))
                        Label_Str.Text = Label_Str.Text & " // " & s_BasePer
                    End If
                End If
            End If
        End If

        ' Sizes cross over here: a_VV's third field (i_Str) becomes Load_DD_Str's i_Gr, the column
        ' count, and its second field (i_Group) becomes its i_Str, the array's line count; the
        ' two-digit year s_YP goes in as s_YY.
        Load_DD_Str(a_DD_ALL, s_FFF, s_YP, s_MM, STAT.g_A_Reg, i_RR, CInt(STAT_VV.Txt_Str.Text), i_Str, i_Group)

    End Sub

    ''' <summary>
    ''' Rebuilds the grid with a check column, a name column and i_Gr value columns, then adds one
    ''' row per region, showing line ii_Str of that region's data file. Returns the Add_DD result of
    ''' the last region whose file existed, or False if none did.
    ''' </summary>
    Private Function Load_DD_Str(ByRef a_DD_ALL() As Object, _
                                 ByVal s_FFF As String, _
                                 ByVal s_YY As String, _
                                 ByVal s_MM As String, _
                                 ByVal a_Reg() As Object, _
                                 ByVal i_RR As Integer, _
                                 ByVal ii_Str As Integer, _
                                 ByVal i_Gr As Integer, _
                                 ByVal i_Str As Integer) _
                                 As Boolean

        Dim a_DD(,) As Object
        Dim b_Err As Boolean
        Dim b_ReadOnly As Boolean
        Dim i_Col As Integer
        Dim s_Reg As String
        Dim s_File As String

        With Data_Grid
            .Focus()
            .ColumnCount = 0
            .Refresh()

            Dim r_Column As New DataGridViewCheckBoxColumn
            r_Column.HeaderText = "+"
            r_Column.Width = 18
            .Columns.Add(r_Column)

            Dim s_Column As New DataGridViewTextBoxColumn
            s_Column.HeaderText = "наименование"
            s_Column.Width = 222
            .Columns.Add(s_Column)

            ' Value columns are headed 1 to i_Gr, so grid column 2 + k shows array column k.
            For i = 0 To i_Gr - 1
                s_Column = New DataGridViewTextBoxColumn
                s_Column.HeaderText = CStr(i + 1)
                s_Column.Width = 44 + 11
                s_Column.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                .Columns.Add(s_Column)
            Next

            For r = 0 To a_Reg.GetUpperBound(0)
                Dim r_Row As New DataGridViewRow()
                r_Row.HeaderCell.Value = a_Reg(r)(0)
                .Rows.Add(r_Row)
                .Rows(r).Cells(1).Value = a_Reg(r)(1)
                .Rows(r).Cells(1).Style.Alignment = DataGridViewContentAlignment.MiddleLeft

                ' Same folder layout, DAT_ plus two-digit year and month, that Button_Save writes
                ' to.
                s_File = STAT.g_Dir_Dat & "\DAT_" & s_YY & s_MM & "." & s_FFF & "\" & a_Reg(r)(0) & "." & N_Char(i_RR)
                ' A new array for each region, since the variable is then stored in a_DD_ALL and
                ' must not be shared between rows.
                ReDim a_DD(i_Str - 1, i_Gr - 1)
                If System.IO.File.Exists(s_File) Then
                    s_Reg = CStr(.Rows(r).HeaderCell.Value)
                    ' b_Err is overwritten for each region whose file exists, so only the last
                    ' one's result survives.
                    b_Err = STAT_Summ.Add_DD(a_DD, s_File, s_Reg, i_Col + 1)
                    ' The red back colour of the name cell is the lock flag tested by CellClick,
                    ' Button_Zero and Button_Save, so changing the colour changes behaviour.
                    If (System.IO.File.GetAttributes(s_File) And System.IO.FileAttributes.ReadOnly) <> 0 Then
                        b_ReadOnly = True
                        .Rows(r).Cells(1).Style.BackColor = Color.Red
                    Else
                        b_ReadOnly = False
                    End If
                    For i_Col = 0 To i_Gr - 1
                        If b_ReadOnly Then
                            .Rows(r).Cells(2 + i_Col).Style.BackColor = Color.Red
                        End If
                        ' Only line ii_Str is shown; the full array stays in a_DD_ALL for export.
                        .Rows(r).Cells(2 + i_Col).Value = a_DD(ii_Str - 1, i_Col)
                    Next
                Else
                    ' For a missing file the array is zero-filled but the grid cells stay empty,
                    ' which Button_Exp treats as a region with no data.
                    For i_S = 0 To i_Str - 1
                        For i_G = 0 To i_Gr - 1
                            a_DD(i_S, i_G) = "0"
                        Next
                    Next
                End If

                ' Grows a_DD_ALL by one slot per region, keeping index r equal to grid row r.
                If IsNothing(a_DD_ALL) Then
                    ReDim a_DD_ALL(0)
                Else
                    ReDim Preserve a_DD_ALL(a_DD_ALL.Length)
                End If
                a_DD_ALL(a_DD_ALL.Length - 1) = a_DD
            Next

            .Focus()
        End With

        Return b_Err

    End Function

    Private Sub Data_Grid_CellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Data_Grid.CellClick

        Dim b_Check As Boolean = True
        Dim i_Col As Integer = e.ColumnIndex
        Dim i_Row As Integer = e.RowIndex

        ' The check column is toggled by hand so that a locked row always reads False.
        If i_Col = 0 And i_Row >= 0 Then
            If Data_Grid.Rows(i_Row).Cells(1).Style.BackColor <> Color.Red Then
                Data_Grid.Rows(i_Row).Cells(0).Value = Not Data_Grid.Rows(i_Row).Cells(0).Value
            Else
                Data_Grid.Rows(i_Row).Cells(0).Value = False
            End If
        ElseIf i_Col = 0 And i_Row = -1 Then
            ' A header click sets every unlocked row to the opposite of row 0's state: if row 0 is
            ' checked all are cleared, otherwise all are checked. At least one row must exist.
            If CBool(Data_Grid.Rows(0).Cells(0).Value) Then
                b_Check = False
            End If
            For i = 0 To Data_Grid.Rows.Count - 1
                If Data_Grid.Rows(i).Cells(1).Style.BackColor <> Color.Red Then
                    Data_Grid.Rows(i).Cells(0).Value = b_Check
                End If
            Next
        End If

    End Sub

    Private Sub Button_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Exit.Click
        Close()
    End Sub

    ''' <summary>
    ''' Zeroes value cells of checked, unlocked rows in the grid only; nothing reaches disk until
    ''' Save or Export.
    ''' </summary>
    Private Sub Button_Zero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Zero.Click

        Dim b_Flag As Boolean = False
        Dim i_Count, i_Row, i_Col As Integer

        With Data_Grid
            i_Count = 0
            For i_Row = 0 To .RowCount - 1
                If .Rows(i_Row).Cells(0).Value And .Rows(i_Row).Cells(1).Style.BackColor <> Color.Red Then
                    i_Count = i_Count + 1
                    b_Flag = True
                    For i_Col = 2 To .ColumnCount - 1
                        .Rows(i_Row).Cells(i_Col).Value = "0"
                    Next
                End If
            Next
        End With

        If b_Flag Then
            MsgBox("Данные обнулены !!!", MsgBoxStyle.Information, "Количество записей = " & i_Count)
        Else
            MsgBox("Не помечена ни одна запись !!!", MsgBoxStyle.Critical, "ОШИБКА !!!")
        End If

    End Sub

    ''' <summary>
    ''' Writes one region file: archives any existing copy, then writes two header lines and one
    ''' numbered line per array line, where line s_Str takes the text of s_Row instead of the array.
    ''' s_Row must start with a space, as Button_Save builds it. Returns True if folder creation,
    ''' the archive move or the write fails.
    ''' </summary>
    Public Function Write_DD(ByVal a_DD(,) As Object, _
                             ByVal s_Dir As String, _
                             ByVal s_FFF As String, _
                             ByVal s_Summ As String, _
                             ByVal i_RR As Integer, _
                             ByVal s_Row As String) _
                             As Boolean

        Dim a_Row() As String = Nothing
        Dim b_Err As Boolean
        Dim i_UB1, i_UB0, i_E As Integer
        Dim l_Summ As Long
        Dim i_G, i_H As Integer
        Dim s_File, s_Arch, s_MM, s_Head As String
        Dim s_Str As String = STAT_VV.Txt_Str.Text.Trim
        ' The header names the period of the folder written, STAT_VV's.
        s_MM = N_Char(CInt(STAT_VV.Txt_MM.Text.Trim))
        Dim s_YY As String = N_Char_(CInt(STAT_VV.Txt_YYYY.Text.Trim), 4)
        ' Keeps the last two digits of the year, matching the DAT_ folder names.
        s_YY = s_YY.Substring(2)
        i_UB0 = a_DD.GetUpperBound(0)
        i_UB1 = a_DD.GetUpperBound(1)
        Dim s_Txt, s_Line As String

        s_File = s_Dir & "\" & s_Summ & "." & N_Char(i_RR)
        If System.IO.File.Exists(s_File) Then
            If Not System.IO.Directory.Exists(s_Dir & "\ARCHIVE") Then
                Try
                    System.IO.Directory.CreateDirectory(s_Dir & "\ARCHIVE")
                Catch ex As Exception
                    MsgBox("Ошибка при создании директория !!!", MsgBoxStyle.Critical, s_Dir & "\ARCHIVE")
                    b_Err = True
                End Try
            End If
            If Not b_Err Then
                ' The archive name is prefixed with the current time as text, with colons replaced
                ' because Windows file names cannot contain them.
                s_Txt = CStr(Now)
                s_Txt = s_Txt.Replace(":", "-") & " - "
                s_Arch = s_Dir & "\ARCHIVE\" & s_Txt & s_Summ & "." & N_Char(i_RR)
                Try
                    ' File.Delete does not throw for an absent file, so this only clears a
                    ' same-named earlier archive; a failure here is reported but not fatal.
                    System.IO.File.Delete(s_Arch)
                Catch ex As Exception
                    MsgBox("Ошибка при удалении файла в архиве !!!", MsgBoxStyle.Critical, s_Arch)
                End Try
                Try
                    ' If the move fails nothing is written and the existing file stays as it was.
                    System.IO.File.Move(s_File, s_Arch)
                Catch ex As Exception
                    MsgBox("Ошибка при переносе файла в архив !!!", MsgBoxStyle.Critical, s_File)
                    b_Err = True
                End Try
            End If
        End If

        If Not b_Err Then
            s_Txt = ""
            l_Summ = 0
            ' The total starts with s_Row's values: " 5 0 7" splits into an empty token and 5, 0,
            ' 7, and Val of the empty token is 0, giving 12.
            a_Row = s_Row.Split(" "c)
            For i_E = 0 To a_Row.GetUpperBound(0)
                l_Summ = CLng(l_Summ + Val(a_Row(i_E)))
            Next
            For i_G = 0 To i_UB0
                s_Line = CStr(i_G + 1)
                ' Line numbers are compared as text with the trimmed line number from STAT_VV, so
                ' the grid values replace array line s_Str - 1.
                If s_Line = s_Str Then
                    s_Line = s_Line & s_Row
                Else
                    For i_H = 0 To i_UB1
                        s_Line = s_Line & " " & a_DD(i_G, i_H)
                        ' Other lines add their cells to the total; CLng needs each cell to hold
                        ' numeric text.
                        l_Summ = l_Summ + CLng(a_DD(i_G, i_H))
                    Next
                End If
                s_Txt = s_Txt & s_Line.Trim & vbCrLf
            Next
            ' The first header marks an all-zero file with PR_?0, otherwise PR_? and a space.
            If l_Summ = 0 Then
                s_Head = "PR_?0" & vbCrLf
            Else
                s_Head = "PR_? " & vbCrLf
            End If
            s_Head = s_Head & "! 0000 " & s_FFF & " " & N_Char(i_RR) & " " & s_YY & " " & s_MM & " " & s_Summ & vbCrLf
            s_Txt = s_Head & s_Txt
            Try
                ' No encoding is passed, so WriteAllText uses UTF-8 without a byte order mark,
                ' whereas the export passes Encoding.Default.
                System.IO.File.WriteAllText(s_File, s_Txt)
            Catch ex As Exception
                MsgBox(s_File, MsgBoxStyle.Critical, "Ошибка при записи файла !!!")
                b_Err = True
            End Try
        End If

        Return b_Err

    End Function

    ''' <summary>
    ''' Exports every grid row with at least one non-blank value cell, checked or not, as a header
    ''' line and all array lines, with line i_Str taken from the grid. The file name uses the
    ''' four-digit year, the headers the two-digit one.
    ''' </summary>
    Private Sub Button_Exp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Exp.Click

        Dim a_DD(,) As Object
        Dim b_Empty As Boolean
        Dim i_Cols As Integer
        Dim i_RR As Integer = CInt(STAT_VV.Txt_RR.Text)
        Dim i_Rows, i_Row As Integer
        Dim i_Str As Integer = CInt(STAT_VV.Txt_Str.Text)
        Dim i_I, i_J As Integer
        Dim s_Reg, s_Val, s_FFF, s_File, s_MM, s_Row, s_Out, s_YP, s_YY As String
        Dim s_Tmp As String = ""

        s_FFF = F_Str(STAT_VV.Combo_FFF.Text, "-", s_Tmp).ToString.Trim
        s_YY = STAT_VV.Txt_YYYY.Text
        s_YP = s_YY.Substring(2, 2)
        s_MM = N_Char(CInt(STAT_VV.Txt_MM.Text))
        s_File = F_Dir(STAT.g_A_CNF, "EXPORT") & "\" & s_FFF & "_" & s_YY & s_MM & ".TXT"
        s_Out = ""

        With Data_Grid
            If Not IsNothing(a_DD_ALL) Then
                ' The first region's bounds serve for all, since Load_DD_Str created every array
                ' with the same sizes.
                i_Rows = a_DD_ALL(0).GetUpperBound(0) + 1
                i_Cols = a_DD_ALL(0).GetUpperBound(1) + 1
                For i_Row = 0 To Data_Grid.RowCount - 1
                    s_Reg = CStr(.Rows(i_Row).HeaderCell.Value)
                    s_Row = ""
                    b_Empty = True
                    For i_C = 2 To .ColumnCount - 1
                        s_Val = "" & .Rows(i_Row).Cells(i_C).Value
                        s_Val = s_Val.Trim
                        ' Blank cells are written back as "0"; after one export they are no longer
                        ' blank, so a second export includes that row too.
                        If s_Val.Length = 0 Then
                            .Rows(i_Row).Cells(i_C).Value = "0"
                        Else
                            b_Empty = False
                        End If
                        s_Row = s_Row & " " & .Rows(i_Row).Cells(i_C).Value
                    Next
                    If Not b_Empty Then
                        a_DD = a_DD_ALL(i_Row)
                        s_Out = s_Out & "! 0000 " & s_FFF & " " & N_Char(i_RR) & " " & s_YP & " " & s_MM & " " & s_Reg & vbCrLf
                        For i_I = 0 To i_Rows - 1
                            s_Tmp = ""
                            s_Tmp = s_Tmp & CStr(i_I + 1)
                            If i_I = i_Str - 1 Then
                                s_Tmp = s_Tmp & s_Row
                            Else
                                For i_J = 0 To i_Cols - 1
                                    s_Tmp = s_Tmp & " " & CStr(a_DD(i_I, i_J))
                                Next
                            End If
                            s_Tmp = s_Tmp & vbCrLf
                            s_Out = s_Out & s_Tmp
                        Next
                    End If
                Next
                Try
                    ' Each run overwrites the whole export file.
                    System.IO.File.WriteAllText(s_File, s_Out, System.Text.Encoding.Default)
                    MsgBox(s_File, MsgBoxStyle.Critical, "Выгружено в файл !!!")
                Catch ex As Exception
                    MsgBox(s_File, MsgBoxStyle.Critical, "Ошибка при записи в файл !!!")
                End Try
            End If
        End With

    End Sub

    ''' <summary>
    ''' Rewrites the data file of each checked, unlocked row: the other lines are re-read from the
    ''' file now, not taken from a_DD_ALL, and the edited line comes from the grid. Stops at the
    ''' first error.
    ''' </summary>
    Private Sub Button_Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Save.Click

        Dim a_DD(,) As Object
        Dim b_Err As Boolean
        Dim b_Flag As Boolean = False
        Dim i_Count, i_Str, i_Row, i_Group, i_Col, i_G As Integer
        Dim s_Reg, s_Dir, s_File, s_Row As String
        Dim s_BasePer As String = ""
        Dim s_Found_BasePer As String = ""
        Dim a_Rrrr() As String = Nothing
        Dim a_VV() As Object = Nothing
        Dim i_StrN As Integer = CInt(STAT_VV.Txt_Str.Text)
        Dim i_RR As Integer = CInt(STAT_VV.Txt_RR.Text)
        Dim s_FFF As String = F_Str(STAT_VV.Combo_FFF.Text, "-", s_BasePer).ToString.Trim
        Dim s_GR_STR As String = s_BasePer.Trim
        Dim s_YY As String = STAT_VV.Txt_YYYY.Text
        Dim s_YP As String = s_YY.Substring(2, 2)
        Dim s_MM As String = N_Char(CInt(STAT_VV.Txt_MM.Text))

        Found_BasePer(STAT.g_A_Form, s_YY, s_MM, s_FFF, s_Found_BasePer)

        VV_A_RR(a_VV, STAT.g_A_Form, s_FFF, s_Found_BasePer)

        ' Same section lookup as the load handler; a_DD below is sized (i_Group, i_Str), matching
        ' the arrays Load_DD_Str builds.
        For i_Row = 0 To a_VV.GetUpperBound(0)
            If a_VV(i_Row)(0) = i_RR Then
                i_Group = CInt(a_VV(i_Row)(1))
                i_Str = CInt(a_VV(i_Row)(2))
                Exit For
            End If
        Next

        With Data_Grid
            i_Count = 0
            ' Two-digit year, so this is the folder Load_DD_Str reads.
            s_Dir = STAT.g_Dir_Dat & "\DAT_" & s_YP & s_MM & "." & s_FFF
            If Not System.IO.Directory.Exists(s_Dir) Then
                Try
                    System.IO.Directory.CreateDirectory(s_Dir)
                Catch ex As Exception
                    MsgBox(s_Dir, MsgBoxStyle.Critical, "Ошибка при создании директория !!!")
                    b_Err = True
                End Try
            End If
            If Not b_Err Then
                For i_Row = 0 To .RowCount - 1
                    If .Rows(i_Row).Cells(0).Value And .Rows(i_Row).Cells(1).Style.BackColor <> Color.Red Then
                        i_Count = i_Count + 1
                        b_Flag = True
                        s_Reg = CStr(.Rows(i_Row).HeaderCell.Value)
                        s_File = s_Dir & "\" & s_Reg & "." & N_Char(i_RR)
                        ReDim a_DD(i_Group - 1, i_Str - 1)
                        If System.IO.File.Exists(s_File) Then
                            b_Err = STAT_Summ.Add_DD(a_DD, s_File, s_Reg, i_Col + 1)
                        Else
                            For i_Col = 0 To i_Group - 1
                                For i_G = 0 To i_Str - 1
                                    a_DD(i_Col, i_G) = "0"
                                Next
                            Next
                        End If
                        If b_Err Then Exit For
                        s_Row = ""
                        For i_Col = 2 To .ColumnCount - 1
                            ' A never-edited cell holds Nothing, which VB compares equal to the
                            ' empty string, so it is saved as 0.
                            If .Rows(i_Row).Cells(i_Col).Value = "" Then
                                .Rows(i_Row).Cells(i_Col).Value = "0"
                            End If
                            s_Row = s_Row & " " & .Rows(i_Row).Cells(i_Col).Value
                        Next
                        b_Err = Write_DD(a_DD, s_Dir, s_FFF, s_Reg, i_RR, s_Row)
                        If b_Err Then Exit For
                        For i_Col = 2 To .ColumnCount - 1
                            If .Rows(i_Row).Cells(i_Col).Value = "" Then
                                .Rows(i_Row).Cells(i_Col).Value = "0"
                            End If
                            ' Green cells mark rows written since the form opened.
                            .Rows(i_Row).Cells(i_Col).Style.BackColor = Color.Green
                            .Rows(i_Row).Cells(i_Col).Style.ForeColor = Color.White
                            a_DD(i_StrN - 1, i_Col - 2) = .Rows(i_Row).Cells(i_Col).Value
                        Next
                    End If
                    If b_Err Then Exit For
                Next
            End If
        End With

        ' After an error no success count is shown; Write_DD has already shown its own message for
        ' its failures.
        If b_Flag Then
            If Not b_Err Then
                MsgBox("Данные записаны !!!", MsgBoxStyle.Information, "Количество записей = " & i_Count)
            End If
        Else
            MsgBox("Не помечена ни одна запись !!!", MsgBoxStyle.Critical, "ОШИБКА !!!")
        End If

    End Sub

End Class
