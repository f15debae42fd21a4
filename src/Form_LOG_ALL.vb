' Runs a batch over every form listed in STAT_VV.Combo_FFF for the units ticked in STAT_VV's grid,
' checking each unit's row and writing its data and log output. The load handler copies the ticked
' units into a_REG. The log button then sets Combo_Box.Text to each form in turn, and the
' TextChanged handler calls Load_FFF, which rebuilds Data_Grid for that form and period, ticks
' every row and passes it to If_Vibrano_LOG_ALL. That checks each ticked row through V_DD_LOG_ALL,
' which sends rows that are neither protected nor empty on to Log_Reg_LOG_ALL for zero-filling and
' spreadsheet output. s_File_SLOG is set once per click, shared by every form in the batch, and
' shown at the end.
Imports System.IO

Public Class Form_LOG_ALL
    ''' <summary>
    ''' One {code, name} pair per unit ticked in STAT_VV's grid when this form loaded; Load_FFF
    ''' builds one grid row per pair.
    ''' </summary>
    Dim a_REG As Object() = Nothing
    ''' <summary>
    ''' When True, a change to Combo_Box text does not load a form; the load handler clears it.
    ''' </summary>
    Dim b_EXIT As Boolean = False
    ''' <summary>
    ''' Log file name taken from F_File_SLOG at the start of each batch and passed down to every
    ''' Log_Reg_LOG_ALL call.
    ''' </summary>
    Dim s_File_SLOG As String = ""
    Private Sub Button_EXIT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_EXIT.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' STAT_VV's grid is read only at load time, so ticks changed there later are not picked up
    ''' until this form is opened again.
    ''' </summary>
    Private Sub Form_LOG_ALL_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i_cou1 As Integer = 0
        Dim a_Row() As String
        a_Row = Nothing
        b_EXIT = False
        With STAT_VV.Data_Grid
            '<создание массива регионов и подразделений> + show ONLY
            If .Visible Then
                a_REG = Nothing
                For i_cou1 = 0 To .Rows.Count - 1 '(- подитог! 02 07 2010)
                    ' Cell 0 is the tick column; the row header gives the unit code and cell 1 its
                    ' name.
                    If (.Rows(i_cou1).Cells(0).Value = True) Then
                        ReDim a_Row(1)
                        a_Row(0) = CStr(.Rows(i_cou1).HeaderCell.Value)
                        a_Row(1) = CStr(.Rows(i_cou1).Cells(1).Value)
                        A_AddOS(a_REG, a_Row)
                        ' Every ticked row is taken, so a_REG holds one {code, name} pair per
                        ' ticked row. If the grid is hidden or nothing is ticked, a_REG stays
                        ' Nothing.
                    End If
                Next
            End If
            '</создание массива регионов и подразделений>
        End With
    End Sub

    ''' <summary>
    ''' The work is driven by the text assignment: each one that changes Combo_Box.Text raises
    ''' TextChanged, which runs Load_FFF for that form before the loop moves on, so the log file is
    ''' complete when View_File_SLOG shows it.
    ''' </summary>
    Private Sub Button_LOG_ALL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_LOG_ALL.Click
        Dim i_cou1 As Integer
        s_File_SLOG = F_File_SLOG()
        For i_cou1 = 0 To STAT_VV.Combo_FFF.Items.Count - 1
            Combo_Box.Text = CStr(STAT_VV.Combo_FFF.Items(i_cou1))

        Next
        View_File_SLOG(s_File_SLOG)
    End Sub
    Private Function Load_FFF(ByVal s_Combo As String, ByVal b_Absent As Boolean) As Boolean
        Dim b_Err As Boolean = True
        Dim b_RR As Boolean = False
        Dim b_Load As Boolean
        Dim B_FFF As Boolean = Nothing
        Dim f_Err As Boolean
        Dim a_File() As String
        Dim i_Row As Integer
        Dim ss_Dir As String = F_Dir(STAT.g_A_CNF, "FORM")
        Dim a_Sync_RR As Object() = Nothing
        Dim i_tag1 As Integer = 0
        Dim i_absent As Integer = 0
        Dim s_File As String
        Dim s_DAT As String
        Dim s As String
        Dim s_MM As String
        Dim name_FFF As String = ""
        Dim s_FFF As String
        Dim s_RRR As String = ""
        Dim s_YY As String
        Dim txt As String = ""
        Dim i_cou1 As Integer
        Dim txt_Column As DataGridViewTextBoxColumn
        Dim chk_Column As DataGridViewCheckBoxColumn
        name_FFF = ""
        a_Sync_RR = Nothing
        s_RRR = ""
        a_File = Nothing
        s_YY = ""
        Data_Grid.Visible = True
        'Загрузка строк из одноименной базы ГОДА (а){Первые две строки формы, +, услуги}.

        s_FFF = F_Str(s_Combo, "-", txt).ToString.Trim
        s_RRR = txt.Trim
        ' txt is reused for the year; s_YY keeps its last two characters, so "2010" gives "10",
        ' and a year text shorter than four characters makes Substring throw.
        txt = STAT_VV.Txt_YYYY.Text
        s_YY = txt.Substring(2, 2)
        s_MM = N_Char(CInt(STAT_VV.Txt_MM.Text))

        ' Found_BasePer fills name_FFF, which VV_A_RR then uses with the form code to fill
        ' a_Sync_RR; each element of a_Sync_RR gets one numbered column below.
        Found_BasePer(STAT.g_A_Form, txt, s_MM, s_FFF, name_FFF)
        'Загрузка подразделений из формы(и база услуг), RRR = Код подразделения, название - номер строки+"," + рег" после AA_R - код и номер(для сортировки).

        VV_A_RR(a_Sync_RR, STAT.g_A_Form, s_FFF, name_FFF)


        i_absent = 0

        With Data_Grid
            ' Hiding and clearing all columns and rows rebuilds the grid from nothing for each
            ' form, so no columns, rows or ticks carry over from the previous form.
            .Visible = False

            .ColumnCount = 0
            .RowCount = 0
            .Refresh()
            .Visible = True

            chk_Column = New DataGridViewCheckBoxColumn()
            chk_Column.HeaderText = "+"
            chk_Column.Width = 22
            .Columns.Add(chk_Column)

            txt_Column = New DataGridViewTextBoxColumn()
            txt_Column.HeaderText = "наименование"
            txt_Column.Width = 222
            .Columns.Add(txt_Column)

            ' Headers run 1, 2, 3 and so on, so column i_col carries number i_col - 1;
            ' Log_Reg_LOG_ALL relies on this to find a column's element.
            For i_cou1 = 0 To a_Sync_RR.GetUpperBound(0)
                txt_Column = New DataGridViewTextBoxColumn()
                txt_Column.HeaderText = CStr(i_cou1 + 1)
                txt_Column.Width = 25
                .Columns.Add(txt_Column)
            Next

            If a_REG IsNot Nothing Then
            For i_cou1 = 0 To a_REG.GetUpperBound(0) Step 1
                If b_Absent Then
                    b_Load = False
                    For i_Row = 0 To a_Sync_RR.GetUpperBound(0)
                        ' A unit counts as already loaded if any file DAT_<YY><MM>.<form>\<unit
                        ' code>.<line> exists under g_Dir_Dat for any of the form's line numbers.
                        s_DAT = (STAT.g_Dir_Dat + "\" + "DAT_" + s_YY + s_MM + "." + s_FFF + "\") & a_REG(i_cou1)(0) & "." & N_Char(i_Row + 1)
                        If (File.Exists(s_DAT)) Then
                            b_Load = True 'если есть данные то загружаем
                            Exit For
                        End If
                    Next
                    ' i_absent counts skipped units so i_cou1 - i_absent is the next grid row for
                    ' Add_Row: if unit 0 is skipped and unit 1 is not, unit 1 goes to row 0.
                    If (b_Load) Then i_absent += 1
                    If b_Load = False Then
                        STAT_VV.Add_Row(Data_Grid, _
                                a_Sync_RR, _
                                i_cou1 - i_absent, _
                                s_FFF, _
                                s_YY, _
                                s_MM, _
                                a_REG(i_cou1)(0), _
                                a_REG(i_cou1)(1), _
                                B_FFF, _
                                b_RR)
                    End If

                Else
                    ' With b_Absent False every unit is added, i_absent stays 0 and the row index
                    ' equals i_cou1; the TextChanged handler always passes False.
                    STAT_VV.Add_Row(Data_Grid, _
                                a_Sync_RR, _
                                i_cou1 - i_absent, _
                                s_FFF, _
                                s_YY, _
                                s_MM, _
                                a_REG(i_cou1)(0), _
                                a_REG(i_cou1)(1), _
                                B_FFF, _
                                b_RR)
                End If
            Next
            End If
            i_tag1 = .Rows.Count
            ' Every row is ticked automatically so If_Vibrano_LOG_ALL checks the units chosen in
            ' STAT_VV without user input. With no rows nothing is ticked and the "no department
            ' chosen" message appears.
            If i_tag1 > 1 Then
                ' The row count is shown in the corner cell only when there is more than one row.
                .TopLeftHeaderCell.Value = CStr(i_tag1)
            End If
            For i_Row = 0 To .Rows.Count - 1
                .Rows(i_Row).Cells(0).Value = True
            Next
            .Focus()

            ' b_Err is still True here and goes in as b_Diag, so every ticked row is checked and
            ' logged; f_Err comes back as the error flag. The grid must still be visible, because
            ' If_Vibrano_LOG_ALL rejects a hidden grid.
            If If_Vibrano_LOG_ALL(s_File_SLOG, b_Err, f_Err) Then
                '<VIBR ROW> RELOAD PR
                If Not f_Err Then STAT_VV.ReLoad_PR()
                '</VIBR ROW>
            End If
            .Visible = False
        End With
        ' Returns the error flag from the checks, not whether any row was chosen.
        Return f_Err
    End Function
    ''' <summary>
    ''' Returns True when at least one row is ticked, even if a check fails; the failure is reported
    ''' through b_Err. Rows are handled in order and the loop stops at the first failing row, so
    ''' later rows are not logged.
    ''' </summary>
    Public Function If_Vibrano_LOG_ALL(ByVal s_File_SLOG As String, ByVal b_Diag As Boolean, ByRef b_Err As Boolean) As Boolean
        Dim i_row As Integer
        Dim b_Vibor As Boolean
        If Data_Grid.Visible Then
            ' The caption is saved because V_DD_LOG_ALL sets it to each unit's name while working;
            ' it is restored after the loop.
            Dim s_Stop As String = Me.Text
            For i_row = 0 To Data_Grid.Rows.Count - 1 Step 1
                If CBool(Data_Grid.Rows(i_row).Cells(0).Value) Then
                    b_Vibor = True
                    If b_Diag Then b_Err = V_DD_LOG_ALL(i_row, s_File_SLOG)
                End If
                If b_Err Then Exit For 'Выход ---------------------------->>
            Next
            Me.Text = s_Stop
            ' The "no unit chosen" message appears only when no check failed.
            If Not b_Err Then

                If Not b_Vibor Then
                    MsgBox("Не выбрано ни одно подразделение !!!", MsgBoxStyle.Critical)

                End If
            End If

        Else

            MsgBox("Не выбрана форма !!!", MsgBoxStyle.Critical)

        End If
        Return b_Vibor
    End Function

    ''' <summary>
    ''' Returns True on error. A red cell in any data column blocks the whole row before anything is
    ''' written, and a row whose data cells are all blank is rejected, so Log_Reg_LOG_ALL only sees
    ''' rows with at least one value.
    ''' </summary>
    Private Function V_DD_LOG_ALL(ByVal ii As Integer, ByVal s_File_SLOG As String) As Boolean
        Dim b_Err As Boolean = False
        Dim s_Data As String = ""
        Dim i_col As Integer
        Dim s_VV_DD As String = ""

        i_col = 0
        For i_col = 2 To Data_Grid.Columns.Count - 1
            If Data_Grid.Rows(ii).Cells(i_col).Style.BackColor = Color.Red Then
                MsgBox("Данные защищены !!!", MsgBoxStyle.Critical, "ВЫХОД !!!")
                b_Err = True
                Exit For ' < ---------------------------------------------- >
            End If
        Next
        If Not b_Err Then
            For i_col = 2 To Data_Grid.Columns.Count - 1
                s_VV_DD = CStr(Data_Grid.Rows(ii).Cells(i_col).Value)

                ' An empty cell can give Nothing; it is counted as blank.
                If IsNothing(s_VV_DD) Then
                    s_VV_DD = ""
                End If
                s_Data = s_Data + s_VV_DD
            Next
            If s_Data.Length = 0 Then
                MsgBox("Не введены данные!!!", MsgBoxStyle.Critical, Data_Grid.Rows(ii).Cells(1).Value)
                b_Err = True
            Else
                Me.Text = CStr(Data_Grid.Rows(ii).Cells(1).Value)
                b_Err = Log_Reg_LOG_ALL(ii, s_File_SLOG)

            End If
        End If
        Return b_Err
    End Function

    Private Function Log_Reg_LOG_ALL(ByVal i_Row As Integer, ByVal s_File_SLOG As String) As Boolean
        Dim b_Err As Boolean
        Dim A_VV() As Object = Nothing
        Dim A_Sort() As Object = Nothing
        Dim a_File() As Object = Nothing
        Dim b_Load() As Boolean = Nothing
        Dim i_Code_pvv As Integer
        Dim i_Code_rr As Integer
        Dim i_col As Integer
        Dim j As Integer
        Dim v_Load As Object = Nothing

        Dim s_RRR As String = ""
        Dim s_FFF As String = ""
        Dim s_key As String = ""
        Dim s_MM As String
        Dim s_tip As String = ""
        Dim s As String
        Dim s_YY As String
        Dim s_YYMM As String
        Dim s_VV As String

        ' During the batch Combo_Box.Text still holds the form being processed, so form and region
        ' match the grid that Load_FFF built.
        s_FFF = F_Str(Combo_Box.Text.Trim, "-", s_RRR).ToString.Trim 'Код формы - (код рег-ия)
        s_RRR = s_RRR.Trim 'Код региона

        ' The period of STAT_VV, from which Load_FFF built the grid.
        s = STAT_VV.Txt_YYYY.Text
        s_YY = s.Substring(2, 2)
        s_MM = N_Char(CInt(STAT_VV.Txt_MM.Text))
        s_YYMM = s_YY + s_MM


        ' The row header identifies the unit for every write below.
        s_tip = CStr(Data_Grid.Rows(i_Row).HeaderCell.Value)
        ' The same Found_BasePer and VV_A_RR calls as in Load_FFF, so A_Sort holds the same
        ' elements as the grid's numbered columns.
        Found_BasePer(STAT.g_A_Form, s, s_MM, s_FFF, s_key)

        VV_A_RR(A_Sort, STAT.g_A_Form, s_FFF, s_key)
        'массив подразделений формы  [номер]  - код

        ' b_Diag - VV         (+) REG ONLY  Vibrano_REG

        'ДОШЛО ДО СОПОСТАВЛЕНИЯ (<Сопоставление>)
        '<Сопоставление>
        For i_col = 2 To Data_Grid.Columns.Count - 1 'i_Row
            s_VV = CStr(Data_Grid.Rows(i_Row).Cells(i_col).Value)

            ' Only blank cells are written, as zeros through Write_0; cells holding values are
            ' left as they are.
            If Len(s_VV) = 0 Then 'Диагностики достаточно (отключаем ошибки для сравнения).
                For j = 0 To A_Sort.GetUpperBound(0)

                    ' Element 0 is matched against the column number: column 2 has header "1", so
                    ' it looks for 1.
                    If A_Sort(j)(0) = (i_col - 1) Then
                        i_Code_pvv = CInt(A_Sort(j)(1))
                        i_Code_rr = CInt(A_Sort(j)(2))
                        Exit For
                    End If
                Next

                ' When nothing matches, the For loop leaves j at the upper bound plus one and the
                ' cell is skipped.
                If j <= A_Sort.GetUpperBound(0) Then

                    ' The line passed is N_Char(j + 1), the matched element's position in A_Sort,
                    ' with its two codes from elements 1 and 2.
                    b_Err = STAT_VV.Write_0(s_FFF, _
                                                N_Char(j + 1), _
                                                s_YY, _
                                                s_MM, _
                                                s_tip, _
                                                i_Code_rr, _
                                                i_Code_pvv, _
                                                i_Row)
                    If b_Err Then Exit For
                End If
            End If
        Next

        'VVOD/=Если сопоставление прошло (не было ошибки сопоставления и вставки кода).  '

        If Not b_Err Then
            'Внесение реального количества строк - (единственное нужно для подгрузки строк) 
            'Запись одномерного файла (файл с источниками - дат)
            b_Err = STAT_VV.F_A_DD(A_Sort, a_File, s_FFF, A_Sort.GetUpperBound(0) + 1, s_YYMM, s_tip)
            ' a_File, passed to F_A_DD, is then handed to both spreadsheet calls; each step runs
            ' only if the one before returned no error, and the first True stops the chain and is
            ' returned.
            If Not b_Err Then
                Dim b_Sverenie As Boolean = True

                ' One flag per A_Sort element, shared by XLS_V_Log and XLS_Write_DD.
                ReDim b_Load(A_Sort.GetUpperBound(0))
                b_Err = F_A_Form_Log(A_VV, STAT.g_A_CNF)
                If Not b_Err Then
                    'PRINT_EXCEL


                    b_Err = Stat_LoadDD.XLS_V_Log(CStr(v_Load), STAT.g_A_CNF, A_VV, a_File, s_FFF, s_key, s_tip, s_YYMM, s_File_SLOG, b_Load, "")
                    'PRINT_EXCEL/


                    If Not b_Err Then b_Err = Stat_LoadDD.XLS_Write_DD(STAT.g_A_CNF, a_File, s_tip, s_FFF, s_YYMM.Substring(0, 2), s_YYMM.Substring(2, 2), b_Load)


                End If


            End If


        End If
        Return b_Err
    End Function

    ''' <summary>
    ''' Text that starts a list item followed by " -" loads with the full text, a bare code that
    ''' matches an item exactly loads with the trimmed code, and text not in the list loads nothing.
    ''' </summary>
    Private Sub Combo_Box_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Combo_Box.TextChanged
        Dim b_Err As Boolean = False
        Dim b_Absent As Boolean = False
        Dim s_FFF As String = ""

        Dim i_combo As Integer

        '< LOAD_FFF >
        If Not b_EXIT Then

            With STAT_VV.Combo_FFF
                s_FFF = Combo_Box.Text.Trim
                ' FindString matches the start of an item, so the code "12" finds an item
                ' beginning "12 -".
                i_combo = .FindString(s_FFF + " -")
                If i_combo = -1 Then
                    i_combo = .FindStringExact(s_FFF)
                    If i_combo >= 0 Then b_Err = Load_FFF(s_FFF, b_Absent)
                Else
                    b_Err = Load_FFF(Combo_Box.Text, b_Absent)
                End If
            End With

        End If

        '</ LOAD_FFF >

    End Sub
End Class
