' Fills the Data_Grid of the STAT_VV form with one row per registry code for the form key chosen
' in Combo_FFF, and keeps cells and menus in step with data files under g_Dir_Dat.
' Combo_FFF_TextChanged resolves the typed text to a list item and calls Load_FFF_, which runs
' Load_FFF only while the grid is hidden. Load_FFF validates the summation groups, builds the
' columns and calls Add_Row for each kept code. The field aa_Summ holds the groups that Load_FFF
' chose and is read again by Menu_Summ_Click. Cell colours set by Add_Row carry state: a red cell
' in a grouped row blocks summation. F_PR supplies each numbered cell's value, which is recomputed
' after summing and when the selection moves.
Imports System.IO
Partial Public Class STAT_VV
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the number after the largest numeric suffix. An item counts only when s comes back
    ''' non-empty from F_Str with "(", and then the text after the last "-" of F_Str's result must
    ''' be numeric. For example, suffixes "7" and "12" give 12, and 13 is passed to N_Char_ with
    ''' width 3. With no such item the result is "001".
    ''' </summary>
    Private Function F_SSS_Max(ByVal aa() As String) As String
        Dim i As Integer, a_Shif() As String = Nothing, ff As Boolean = 0
        Dim s_Shif As String, s As String, s_Max As String
        For i = 0 To aa.Length - 1
            s_Shif = aa(i) : s = ""
            s_Shif = F_Str(s_Shif, "(", s)
            If s.Length > 0 Then
                s = s_Shif.Substring(s_Shif.LastIndexOf("-") + 1) : s = s.Trim : If s.Length > 0 AndAlso IsNumeric(s) Then A_AddS(a_Shif, s)
            End If
        Next : If IsNothing(a_Shif) Then s_Max = "001" : Return s_Max
        ' The sort compares the values as numbers, not as text.
        If a_Shif.Length > 1 Then Array.Sort(a_Shif, Function(x As String, y As String) CDbl(x).CompareTo(CDbl(y)))
        s_Max = a_Shif(a_Shif.Length - 1)
        s_Max = N_Char_(CInt(s_Max) + 1, 3)
        Return s_Max
    End Function
    ''' <summary>
    ''' Tells whether s_Cod may take part in summation. It is True when there are no groups at all,
    ''' or when s_Cod is an entry's head code (element 0) or appears in that entry's code array
    ''' (element 1) in any group. The flag is inverted on return, so ff = 0 means found.
    ''' </summary>
    Private Function In_A_Summ(ByVal a_Summ() As Object, ByVal s_Cod As String) As Boolean
        Dim ff As Boolean = 1, a1_summ() As Object, i As Integer = 0, j As Integer = 0, a2_summ() As String = Nothing
        a1_summ = Nothing
        If IsNothing(a_Summ) Then ff = 0 : Return Not ff
        For i = 0 To a_Summ.GetUpperBound(0)
            a1_summ = a_Summ(i) : For j = 0 To a1_summ.GetUpperBound(0)
                ' The head code is checked before the member list, and the first hit ends both
                ' loops.
                If a1_summ(j)(0) = s_Cod Then ff = 0 : Exit For
                a2_summ = a1_summ(j)(1)
                If A_ScanS(a2_summ, s_Cod) >= 0 Then ff = 0 : Exit For
            Next : If ff = 0 Then Exit For
        Next
        Return Not ff
    End Function
    ''' <summary>
    ''' Appends one row for s_Cod and colours it. ii must equal the grid's row count before the
    ''' call, because every cell is reached through .Rows(ii) and not through the added row. Cell
    ''' i+2 maps to a_RR element i as form index i+1, both for F_PR and for the file extension
    ''' N_Char(i+1). Always returns False.
    ''' </summary>
    Public Function Add_Row(ByRef Data_Grid As DataGridView, ByVal a_RR() As Object, ByVal ii As Integer, ByVal s_FFF As String, ByVal s_YY As String, ByVal s_MM As String, ByVal s_Cod As String, ByVal s_Reg As String, ByVal b_Old_DD As Boolean, ByVal b_In_A_Summ As Boolean) As Boolean
        Dim ff As Boolean = 0, ff_Summ As Boolean = 0, i As Integer, s_File As String = "", ff_Absent As Boolean = 0, a1_summ() As Object = Nothing, Row_New As DataGridViewRow
        With Data_Grid
            Row_New = New DataGridViewRow : Row_New.HeaderCell.Value = s_Cod : .Rows.Add(Row_New)
            .Rows(ii).Cells(1).Value = s_Reg : .Rows(ii).Cells(1).Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            ' A .DOC file for the code in the period folder DAT_<YY><MM>.<FFF> marks the check
            ' cell red.
            s_File = My.Forms.STAT.g_Dir_Dat + "\DAT_" + s_YY + s_MM + "." + s_FFF + "\" + s_Cod + ".DOC"
            If IO.File.Exists(s_File) Then .Rows(ii).Cells(0).Style.BackColor = Color.Red Else .Rows(ii).Cells(0).Style.BackColor = Color.White
            Dim s_Fl As String = ""
            For i = 0 To a_RR.GetUpperBound(0)
                .Rows(ii).Cells(i + 2).Value = F_PR(s_FFF, i + 1, s_YY, s_MM, s_Cod)
                s_Fl = My.Forms.STAT.g_Dir_Dat + "\DAT_" + s_YY + s_MM + "." + s_FFF + "\" + s_Cod + "." + N_Char(i + 1)
                ' A cell turns red only when its file exists and has the ReadOnly attribute; a
                ' missing file leaves the default colour.
                If IO.File.Exists(s_Fl) Then If (IO.File.GetAttributes(s_Fl) And IO.FileAttributes.ReadOnly) <> 0 Then .Rows(ii).Cells(i + 2).Style.BackColor = Color.Red
            Next
            ' ff_Absent stays 1 only if every numbered cell is red, and also when a_RR is empty so
            ' the loop never runs.
            ff_Absent = 1
            For i = 0 To a_RR.GetUpperBound(0)
                If .Rows(ii).Cells(i + 2).Style.BackColor <> Color.Red Then ff_Absent = 0 : Exit For
            Next
            If Not IsNothing(My.Forms.STAT.g_a_Summ) Then
                Dim j As Integer
                For j = 0 To My.Forms.STAT.g_a_Summ.GetUpperBound(0)
                    a1_summ = My.Forms.STAT.g_a_Summ(j)
                    ' ff_Summ comes from the global g_a_Summ through A_Scan, not from the form's
                    ' aa_Summ.
                    If A_Scan(a1_summ, s_Cod) >= 0 Then ff_Summ = 1 : Exit For
                Next
            End If : If ff_Absent Then
                ' The first matching case wins. If all numbered cells are read-only, only the name
                ' turns red. Otherwise an old period gives black, membership in a global group
                ' gives blue, and b_In_A_Summ gives a gray name with black cells.
                .Rows(ii).Cells(1).Style.BackColor = Color.Red
            ElseIf b_Old_DD Then
                .Rows(ii).Cells(1).Style.BackColor = Color.Black : .Rows(ii).Cells(1).Style.ForeColor = Color.White
                For i = 0 To a_RR.GetUpperBound(0) : .Rows(ii).Cells(i + 2).Style.BackColor = Color.Black : .Rows(ii).Cells(i + 2).Style.ForeColor = Color.White
                Next
            ElseIf ff_Summ Then : .Rows(ii).Cells(1).Style.BackColor = Color.Blue : .Rows(ii).Cells(1).Style.ForeColor = Color.White
                For i = 0 To a_RR.GetUpperBound(0) : .Rows(ii).Cells(i + 2).Style.BackColor = Color.Blue : .Rows(ii).Cells(i + 2).Style.ForeColor = Color.White
                Next
            ElseIf b_In_A_Summ Then : .Rows(ii).Cells(1).Style.BackColor = Color.LightGray : .Rows(ii).Cells(1).Style.ForeColor = Color.Black
                For i = 0 To a_RR.GetUpperBound(0) : .Rows(ii).Cells(i + 2).Style.BackColor = Color.Black : .Rows(ii).Cells(i + 2).Style.ForeColor = Color.White
                Next
            End If
        End With : Return ff
    End Function
    Private Sub Combo_FFF_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Combo_FFF.TextChanged
        ' ff_Reg_Dupl stays 0 and is passed as b_Absent, so loads started here keep every code.
        ' Edits are ignored while Button_Str is shown.
        Dim ff_Reg_Dupl As Boolean = 0 : If Button_Str.Visible Then Menu_Print.Enabled = 0 : Exit Sub
        Data_Grid.Visible = 0 : Menu_Print.Enabled = 0
        Dim s_Text As String = Combo_FFF.Text.Trim
        Dim ii As Integer = 0
        ' FindString is a prefix match, so a bare key selects the first item that begins with the
        ' key followed by " -". Assigning that item's text raises TextChanged again. If the nested
        ' call has loaded the grid, it is visible, and the Load_FFF_ call that follows here does
        ' nothing.
        ii = Combo_FFF.FindString(s_Text + " -")
        If ii = -1 Then
            ii = Combo_FFF.FindStringExact(s_Text)
            If ii >= 0 Then : Load_FFF_(Data_Grid, s_Text, ff_Reg_Dupl) : Menu_Print.Enabled = 1 : End If
        Else : Combo_FFF.Text = Combo_FFF.Items(ii).ToString : Load_FFF_(Data_Grid, Combo_FFF.Text, ff_Reg_Dupl) : Menu_Print.Enabled = 1 : End If
    End Sub
    ''' <summary>
    ''' Loads only when the grid exists and is hidden, so a second request for a grid already shown
    ''' is ignored. Load_FFF's result is discarded and this always returns False.
    ''' </summary>
    Private Function Load_FFF_(ByVal DataGrid_ As DataGridView, ByVal s_Combo As String, ByVal b_Absent As Boolean) As Boolean
        Dim ff As Boolean = 0 : If Not IsNothing(DataGrid_) Then If Not DataGrid_.Visible Then Load_FFF(s_Combo, b_Absent)
        Return ff
    End Function
    ''' <summary>
    ''' When a_Reg has more than two entries and the file named by s_File_Shif exists, drops the
    ''' caller's registry and reloads it from that file through F_A_Reg. It always returns False.
    ''' </summary>
    Private Function V_Unique_Shif(ByRef a_Reg As Object(), ByVal s_File_Shif As String) As Boolean
        Dim ff As Boolean = 0 : If a_Reg.GetUpperBound(0) > 1 AndAlso IO.File.Exists(s_File_Shif) Then
            a_Reg = Nothing : F_A_Reg(a_Reg, s_File_Shif)
        End If : Return ff
    End Function
    ''' <summary>
    ''' Checks each group code against the registry with A_Scan1, where -1 means absent. A missing
    ''' head code is collected alone, and its member list is scanned only when the head is known.
    ''' Collected codes are listed one per line in a critical message box. The result is then True,
    ''' which makes Load_FFF return before building the grid.
    ''' </summary>
    Private Function V_Summ_Unique(ByRef a_ALL() As Object, ByVal a_Reg() As Object) As Boolean
        Dim i As Integer = 0, ii As Integer = 0, j As Integer = 0, ja_summ() As String = Nothing
        Dim aa_Summ() As Object = Nothing, aa_Cod_Summ() As Object = Nothing
        Dim aa_Data() As Object = Nothing, aa_Cod_Data() As Object = Nothing, ff As Boolean
        ja_summ = Nothing : aa_Cod_Summ = Nothing : aa_Summ = Nothing : aa_Data = Nothing
        ja_summ = Nothing : aa_Cod_Data = Nothing : aa_Data = Nothing : aa_Summ = Nothing
        Dim s_Cod_Reg As String
        Dim s_Message As String = "" : Dim s_Dir_Shif As String = My.Forms.STAT.g_Dir_Shif
        For i = 0 To a_ALL.GetUpperBound(0)
            aa_Cod_Summ = a_ALL(i)
            For ii = 0 To aa_Cod_Summ.GetUpperBound(0)
                aa_Cod_Data = aa_Cod_Summ(ii) : s_Cod_Reg = aa_Cod_Data(0)
                If A_Scan1(a_Reg, s_Cod_Reg) = -1 Then
                    A_AddS(aa_Summ, s_Cod_Reg)
                Else : ja_summ = aa_Cod_Data(1)
                    For j = 0 To ja_summ.Length - 1 : s_Cod_Reg = ja_summ(j)
                        If A_Scan1(a_Reg, s_Cod_Reg) = -1 Then A_AddS(aa_Summ, s_Cod_Reg)
                    Next
                End If
            Next
        Next
        s_Cod_Reg = "" : If Not IsNothing(aa_Summ) Then
            For i = 0 To aa_Summ.GetUpperBound(0) : s_Cod_Reg = s_Cod_Reg & aa_Summ(i) & vbNewLine : Next
            MsgBox("Недействительное значение кода подразделения !!!" + vbNewLine + s_Cod_Reg, MsgBoxStyle.Critical, "ОШИБКА !!!") : ff = 1
        End If : Return ff
    End Function
    ''' <summary>
    ''' Sums the data of grouped codes for the shown form. The groups come from aa_Summ, with a
    ''' fallback to g_a_Summ when aa_Summ is Nothing or V_Unique_Summ returns False for it.
    ''' </summary>
    Private Sub Menu_Summ_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Menu_Summ.Click
        Dim aa() As Object, s_Date_YYYY As String, s_Date_MM As String, ff As Boolean = 0, s As String
        Dim Da_Strok, indx, ji, col As Integer
        Dim s_FFF As String : s = ""
        s_FFF = F_Str(Combo_FFF.Text.Trim, "-", s).ToString.Trim : If IsNothing(aa_Summ) Then
            aa_Summ = My.Forms.STAT.g_a_Summ
        Else : Dim s_Dupl As String = ""
            If Not My.Forms.STAT_Summ.V_Unique_Summ(aa_Summ, s_FFF, s_Dupl) Then aa_Summ = My.Forms.STAT.g_a_Summ
        End If : s_Date_YYYY = Txt_YYYY.Text.Trim : s_Date_MM = N_Char(Txt_MM.Text)
        ' Summ_VV is not called when a row whose header code is in any group has any red cell: the
        ' .DOC mark, a read-only data file or an all-read-only name. A message names that code
        ' instead.
        With Data_Grid : For Da_Strok = 0 To .Rows.Count - 1
                For ji = 0 To .Rows(Da_Strok).Cells.Count - 1 : s = "" & .Rows(Da_Strok).HeaderCell.Value
                    If s.Length > 0 Then
                        For indx = 0 To aa_Summ.GetUpperBound(0) : aa = aa_Summ(indx)
                            If A_Scan1(aa, s) >= 0 AndAlso .Rows(Da_Strok).Cells(ji).Style.BackColor = Color.Red Then
                                ff = 1 : MsgBox("Суммирование запрещено !!!", MsgBoxStyle.Critical, "ЗАЩИТА ДАННЫХ !!! Код = " + s) : Exit For
                            End If
                        Next : If ff Then Exit For
                    End If
                Next : If ff Then Exit For
            Next : If ff = 0 Then ff = Summ_VV(aa_Summ, s_Date_YYYY, s_Date_MM, s_FFF)
            ' Only when Summ_VV returns False are grouped rows recomputed. Column col holds form
            ' index col-1, matching Add_Row.
            If Not ff Then
                For Da_Strok = 0 To .Rows.Count - 1 : s = "" & .Rows(Da_Strok).HeaderCell.Value
                    If s.Length > 0 Then : Dim a_Summ0() As Object
                        a_Summ0 = aa_Summ : For indx = 0 To a_Summ0.GetUpperBound(0) : aa = a_Summ0(indx)
                            If A_Scan1(aa, s) >= 0 Then
                                For col = 2 To .ColumnCount - 1
                                    .Rows(Da_Strok).Cells(col).Value = F_PR(s_FFF, col - 1, s_Date_YYYY.Substring(2, 2), s_Date_MM, s)
                                Next
                            End If
                        Next
                    End If
                Next
            End If : End With
    End Sub
    ''' <summary>
    ''' Rebuilds the grid for the form key in s_Combo. Returns True only when group validation
    ''' fails, and in that case the grid is not rebuilt.
    ''' </summary>
    Private Function Load_FFF(ByVal s_Combo As String, ByVal b_Absent As Boolean) As Boolean
        Dim a_Reg() As Object, a_Terr() As Object = Nothing
        Dim ff_Err_Shif As Boolean, ff_Old_DD As Boolean, ff_In_A_Summ As Boolean, ff_Reg_Dupl As Boolean = 0
        Dim ff_Absent As Boolean, j, ii As Integer, Column_Capt As DataGridViewTextBoxColumn, Column_Capt_CHK As DataGridViewCheckBoxColumn, s_Print_Dir As String, s_Cod As String = "", s_FFF As String
        Dim s_File As String, s_Message As String = "", s_Dir_Shif As String = "", s_Name_APP As String = ""
        s_Print_Dir = F_Dir(My.Forms.STAT.g_A_CNF, "FORM")
        Dim i_Reg As Integer = 0, s_Base_Data As String = "", s_YYYY As String, s_YY As String, s_MM As String, s_DD As String
        a_Reg = Nothing : VV_A_Reg(a_Reg, s_Cod, s_Dir_Shif) : s_FFF = F_Str(s_Combo, "-", s_Name_APP).ToString.Trim
        ' When V_Unique_Summ returns True, the form's own groups are used. s_Message then names
        ' the registry file for V_Unique_Shif, and every grouped code must exist in the registry.
        ' Otherwise g_a_Summ is used without these checks.
        aa_Summ = Nothing : ff_Reg_Dupl = My.Forms.STAT_Summ.V_Unique_Summ(aa_Summ, s_FFF, s_Message) : If ff_Reg_Dupl Then
            ff_Err_Shif = V_Unique_Shif(a_Reg, s_Message) : If ff_Err_Shif Then Return ff_Err_Shif
            ff_Err_Shif = V_Summ_Unique(aa_Summ, a_Reg)
        Else : aa_Summ = My.Forms.STAT.g_a_Summ : End If : If ff_Err_Shif Then Return ff_Err_Shif
        ' s_YY is characters 2-3 of the year text, so "2024" gives "24". The year box therefore
        ' needs at least four characters.
        s_DD = s_Name_APP.Trim : s_YYYY = Txt_YYYY.Text : s_YY = s_YYYY.Substring(2, 2) : s_MM = N_Char(Txt_MM.Text)
        Call Found_BasePer(My.Forms.STAT.g_A_Form, s_YYYY, s_MM, s_FFF, s_Base_Data)
        Call F_Menu_Otchet(s_FFF, s_Base_Data)
        ' a_Terr gives one numbered column per element. ff_Old_DD selects the black rows in
        ' Add_Row.
        VV_A_RR(a_Terr, My.Forms.STAT.g_A_Form, s_FFF, s_Base_Data) : ff_Old_DD = F_PR_OldDD(s_YYYY, s_MM)
        i_Reg = 0
        With Data_Grid
            ' Column 0 is the check column, column 1 the name, and columns 2 onward are headed
            ' 1..n. This matches the indexes that Add_Row and F_PR use.
            .ColumnCount = 0 : .RowCount = 0 : .Refresh() : .Visible = 1
            Column_Capt_CHK = New DataGridViewCheckBoxColumn : Column_Capt_CHK.HeaderText = "+" : Column_Capt_CHK.Width = 25 : .Columns.Add(Column_Capt_CHK)
            Column_Capt = New DataGridViewTextBoxColumn
            Column_Capt.HeaderText = "наименование" : Column_Capt.Width = 222 : .Columns.Add(Column_Capt)
            For ii = 0 To a_Terr.GetUpperBound(0)
                Column_Capt = New DataGridViewTextBoxColumn : Column_Capt.HeaderText = CStr(ii + 1) : Column_Capt.Width = 25 : .Columns.Add(Column_Capt)
            Next : If a_Reg.GetUpperBound(0) > 1 Then : Progress_Bar.Visible = True : Progress_Bar.Minimum = 0 : Progress_Bar.Maximum = a_Reg.GetUpperBound(0) : End If
            ' The progress bar is used only for more than two entries. Its Maximum is the upper
            ' bound, so Value = ii stays in range.
            For ii = 0 To a_Reg.GetUpperBound(0) : If a_Reg.GetUpperBound(0) > 1 Then Progress_Bar.Value = ii
                s_Cod = a_Reg(ii)(0)
                ' Codes outside every group are always added, with ff_In_A_Summ = 1. For grouped
                ' codes, b_Absent keeps only those with no data file in any column. Each skipped
                ' code increments i_Reg, so ii - i_Reg stays equal to the row index Add_Row needs.
                ' For example, when entry 1 is skipped, entry 2 goes to row 1.
                If In_A_Summ(aa_Summ, s_Cod) Then
                    ff_In_A_Summ = 0
                    If b_Absent Then
                        ff_Absent = 0
                        For j = 0 To a_Terr.GetUpperBound(0) : s_File = My.Forms.STAT.g_Dir_Dat + "\DAT_" + s_YY + s_MM + "." + s_FFF + "\" & a_Reg(ii)(0) & "." & N_Char(j + 1)
                            If IO.File.Exists(s_File) Then ff_Absent = 1 : Exit For
                        Next
                        If ff_Absent Then i_Reg = i_Reg + 1 Else Add_Row(Data_Grid, a_Terr, ii - i_Reg, s_FFF, s_YY, s_MM, a_Reg(ii)(0), a_Reg(ii)(1), ff_Old_DD, ff_In_A_Summ)
                    Else : Add_Row(Data_Grid, a_Terr, ii - i_Reg, s_FFF, s_YY, s_MM, s_Cod, a_Reg(ii)(1), ff_Old_DD, ff_In_A_Summ) : End If
                Else : ff_In_A_Summ = 1 : Add_Row(Data_Grid, a_Terr, ii - i_Reg, s_FFF, s_YY, s_MM, s_Cod, a_Reg(ii)(1), ff_Old_DD, ff_In_A_Summ) : End If
            Next : Progress_Bar.Visible = 0
            ' With two or more rows, the top-left header shows the count; with exactly one row,
            ' that row is ticked. In both branches Menu_RW is enabled only when the configuration
            ' holds "ЗАЩИТА" or "PROTECT".
            ii = .Rows.Count : If ii > 1 Then
                .TopLeftHeaderCell.Value = CStr(ii) : If IsNothing(My.Forms.STAT.g_a_Summ) Then Menu_S.Enabled = 0 Else Menu_S.Enabled = 1
                Menu_Log.Enabled = 1 : Menu_TYPE.Enabled = 1 : If Not V_Found_(My.Forms.STAT.g_A_CNF, "ЗАЩИТА") And Not V_Found_(My.Forms.STAT.g_A_CNF, "PROTECT") Then Menu_RW.Enabled = 0 Else Menu_RW.Enabled = 1
                Menu_Del.Enabled = 1
            Else
                If .Rows.Count = 1 Then .Rows(0).Cells(0).Value = True
                Menu_S.Enabled = 0 : Menu_TYPE.Enabled = 0 : Menu_RW.Enabled = 0
                If V_Found_(My.Forms.STAT.g_A_CNF, "ЗАЩИТА") Or V_Found_(My.Forms.STAT.g_A_CNF, "PROTECT") Then Menu_RW.Enabled = 1
                Menu_Log.Enabled = 1 : Menu_Del.Enabled = 1
            End If : Menu_A.Enabled = 1 : V_A_Summ(My.Forms.STAT.g_A_CNF) : Menu_Exp.Enabled = 1 : If File.Exists(s_Print_Dir + "\" + s_FFF + "_" + s_Base_Data.Substring(2) + ".XLS") Then menu_EXCEL.Enabled = 1 Else menu_EXCEL.Enabled = 0
            ' The Excel and Word menus depend on templates named <FFF>_<s_Base_Data without its
            ' first two characters> in the FORM print folder.
            If File.Exists(s_Print_Dir + "\" + s_FFF + "_" + s_Base_Data.Substring(2) + ".DOC") Then Menu_WORD.Enabled = 1 Else Menu_WORD.Enabled = 0
            ' Column 2 is the first numbered column.
            If .Rows.Count > 0 Then .CurrentCell = .Rows(0).Cells(2)
            .Focus()
        End With : Return ff_Err_Shif
    End Function
    ''' <summary>
    ''' Recomputes the numbered cells of the current row through F_PR whenever the selection moves.
    ''' It uses the same key, period and column-to-index mapping as Add_Row.
    ''' </summary>
    Private Sub Data_Grid_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Data_Grid.SelectionChanged
        Dim row_index As Integer, s_MM As String, s_YY As String, s_Cod As String
        s_YY = Txt_YYYY.Text.Trim : s_MM = N_Char(Txt_MM.Text)
        Dim s_FFF As String, s As String = "" : s_FFF = F_Str(Combo_FFF.Text.Trim, "-", s).ToString.Trim
        Dim i As Integer
        With Data_Grid
            ' If there is no current cell, the late-bound call throws. The error is swallowed, and
            ' no row is refreshed.
            Try : row_index = sender.currentcell.rowindex : Catch ex As Exception : Exit Sub : End Try
            ' The code is read back from the header cell, where Add_Row stored it.
            s_Cod = .Rows(row_index).HeaderCell.Value
            For i = 2 To .ColumnCount - 1
                .Rows(row_index).Cells(i).Value = F_PR(s_FFF, i - 1, s_YY.Substring(2, 2), s_MM, s_Cod)
            Next
        End With
    End Sub
    ''' <summary>
    ''' Always returns False and changes no state.
    ''' </summary>
    Private Function F_() As Boolean
        Dim ff As Boolean = 0
        Return ff
    End Function
End Class
