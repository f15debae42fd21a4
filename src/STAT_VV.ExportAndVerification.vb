' Checks and exports the report data that is kept per period and form in folders under
' STAT.g_Dir_Dat. Each folder is named "DAT_" plus the two-digit year, the month from N_Char, a
' dot and the code F_Str takes from the Combo_FFF text. The menu handlers check grid rows, then
' write one row or all forms to text. VV_Summ and V_Summ check sums and show the result as HTML in
' Internet Explorer. F_Compare and DD_V_Archive compare each data file with its archive copy and
' colour the grid cells. ReLoad_PR rebuilds the grid cells from F_PR. Every method shares
' Data_Grid, Combo_FFF, Txt_YYYY, Txt_MM and the window title, which the long loops borrow as a
' progress line and then restore.
Imports System.IO
Imports System.Text
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices


Partial Public Class STAT_VV
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Appends the files of one form for period s_YYMM to s_TXT, which is passed by reference, and
    ''' returns True to tell the caller to stop. It stops, clears s_TXT and shows a message in three
    ''' cases: the folder cannot be listed, a file has no "PR_" marker, or a file is unchecked.
    ''' Because the GetFiles exception is swallowed, a missing folder looks the same as unentered
    ''' data. An existing folder with no matching files returns False and adds nothing.
    ''' </summary>
    Private Function ADD_S_TXT(ByRef s_TXT As String, ByVal s_FFF As String, ByVal s_Name As String, ByVal s_YYMM As String) As Boolean
        Const PR_ As String = "PR_"
        Dim b As Boolean = False
        ' Only the first entry of g_vv_a_REG serves as the file-name prefix, so every form is read
        ' for that one prefix.
        Dim S_wild As String = g_vv_a_REG(0)(0)

        Dim s_Dir As String, s_file As String = ""
        Dim s_NumRow As String = ""

        s_Dir = STAT.g_Dir_Dat + "\" + "DAT_" + s_YYMM + "." + s_FFF
        Dim a_Files() As String = Nothing
        Try
            ' The "??" wildcard limits the match to short extensions of at most two characters
            ' after the dot.
            a_Files = Directory.GetFiles(s_Dir, S_wild + ".??")
        Catch ex As Exception
        End Try

        If IsNothing(a_Files) Then
            s_TXT = ""
            Dim s_msg As String = "Не введены данные по форме " + s_FFF + " (" + s_Name + ")"
            MsgBox(s_msg, vbCritical, "ВНИМАНИЕ !!!")
            ADD_S_TXT = True
            Exit Function
        End If

        ' Sorting makes the concatenated text follow file-name order, not the order the file
        ' system returns.
        Array.Sort(a_Files)

        For i As Integer = 0 To a_Files.Length - 1
            ' The appended CRLF makes sure a line break follows the PR_ value even when it is the
            ' last thing in the file, so the split on vbCrLf below finds it.
            s_file = File.ReadAllText(a_Files(i), System.Text.Encoding.Default).Trim().ToUpper() + vbCrLf
            If s_file.IndexOf(PR_) = -1 Then
                Dim s_msg As String = "Разрушены данные по форме " + s_FFF + " (" + s_Name + ")"
                MsgBox(s_msg, vbCritical, "ВНИМАНИЕ !!!")
                s_TXT = ""
                ADD_S_TXT = True
                Exit For
            End If
            F_Str(s_file, PR_, s_file)
            s_NumRow = F_Str(s_file, vbCrLf, s_file)
            s_NumRow = s_NumRow.Trim()
            ' "?" or "0" after the PR_ marker means the part was never checked. That aborts the
            ' export, and returning True is how the caller learns of it.
            If s_NumRow = "?" Or s_NumRow = "0" Then
                Dim s_msg As String = "Не проверены данные по форме " + s_FFF + " (" + s_Name + ")"
                MsgBox(s_msg, vbCritical, "ВНИМАНИЕ !!!")
                s_TXT = ""
                ADD_S_TXT = True
                Exit For
            End If
            ' Appends s_file as the two F_Str calls left it, plus an extra line break between
            ' files.
            s_TXT = s_TXT + s_file + vbCrLf
        Next
    End Function


    ''' <summary>
    ''' Returns True when row ii must not be processed. That happens when any data cell from column
    ''' 2 on is painted red (protected) or when all its data cells are empty. Otherwise it puts the
    ''' row name from column 1 in the title and hands the row to Log_Reg, whose result it returns.
    ''' </summary>
    Private Function V_VV_DD(ByVal ii As Integer, ByVal s_File_SLOG As String) As Boolean
        Dim i As Integer
        Dim s_CNT As String = ""
        V_VV_DD = False
        For i = 2 To Data_Grid.Columns.Count - 1
            If Data_Grid.Rows(ii).Cells(i).Style.BackColor = Color.Red Then
                MsgBox("Данные защищены !!!", vbCritical, "ВЫХОД !!!")
                V_VV_DD = True
                Exit For
            End If
        Next
        If V_VV_DD Then Exit Function
        Dim s_Str_Cell As String = ""
        For i = 2 To Data_Grid.Columns.Count - 1
            ' Cell values are converted to String, so an empty cell arrives as Nothing and is
            ' treated as "".
            s_Str_Cell = Data_Grid.Rows(ii).Cells(i).Value
            If IsNothing(s_Str_Cell) Then
                s_Str_Cell = ""
            End If
            s_CNT = s_CNT + s_Str_Cell
        Next

        If s_CNT.Length = 0 Then
            MsgBox("Не введены данные!!!", vbCritical, Data_Grid.Rows(ii).Cells(1).Value)
            V_VV_DD = True
            Exit Function
        Else
            Me.Text = Data_Grid.Rows(ii).Cells(1).Value
            V_VV_DD = Log_Reg(ii, s_File_SLOG)
        End If
    End Function

    ''' <summary>
    ''' Exports the selected row only if it has some data and every data cell, once trimmed, is
    ''' longer than one character. A cell holding a single mark such as "?" counts as unchecked and
    ''' sends the user to run the logical check first.
    ''' </summary>
    Private Sub Menu_Exp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_Exp.Click
        Dim Dg As DataGridView
        Dg = Data_Grid
        If IsNothing(Dg.CurrentRow) Then MsgBox("Не выделена строка !!!", vbCritical, "ВНИМАНИЕ !!!") : Exit Sub
        Dim s_CNT As String = ""
        For i = 2 To Dg.ColumnCount - 1
            Dim s_Cell As String = Dg.CurrentRow.Cells(i).Value
            If IsNothing(s_Cell) Then
                s_Cell = ""
            Else
                s_Cell = s_Cell.Trim()
            End If
            s_CNT = s_CNT + s_Cell
        Next

        If s_CNT.Length = 0 Then MsgBox("Не введены данные !!!", vbCritical, "ВНИМАНИЕ !!!") : GoTo LABEL_EXP_088

        Dim s_Str As String
        Dim b_Err As Boolean = True
        For i As Integer = 2 To Dg.ColumnCount - 1
            s_Str = Dg.CurrentRow.Cells(i).Value
            If IsNothing(s_Str) Then b_Err = False : Exit For
            s_Str = s_Str.Trim()
            If s_Str.Length <= 1 Then b_Err = False : Exit For
        Next
        If b_Err = False Then MsgBox("Данные не проверены !!!", vbCritical, "ЗАПУСТИТЕ ЛОГИЧЕСКИЙ КОНТРОЛЬ !!!") : GoTo LABEL_EXP_088

        Dim i_Symb As Integer
        ' The question is asked only when In_A_Cnf finds ";" under "STAT_WIN". MsgBox then gives 1
        ' for OK and 2 for Cancel. Otherwise i_Symb stays 0, so padding and the semicolon choice
        ' both depend on that answer.
        If Stat_Cod.In_A_Cnf(STAT.g_A_CNF, ";", "STAT_WIN") Then i_Symb = MsgBox("Записать в конце строки точку-запятую?", vbOKCancel, "Уточните формат записи !!!")

        With Dg
            Dim Flag_Cell As Boolean = True
            Dim s_NumRR As String = .CurrentRow.HeaderCell.Value.ToString.Trim
            ' When the user chose OK, a row number shorter than four characters is widened by
            ' N_Char_ before it is used as the folder and file name.
            If i_Symb = 1 And s_NumRR.Length < 4 Then s_NumRR = N_Char_(s_NumRR, 4)

            Dim s_MM As String = N_Char(Txt_MM.Text)
            ' Takes the third and fourth characters of the year text, so Txt_YYYY must hold at
            ' least four characters or Substring throws.
            Dim s_YY As String = Txt_YYYY.Text.Substring(2, 2)
            Dim s_FFF As String = F_Str(Combo_FFF.Text, "-", s_CNT).ToString.Trim()

            Dim s_Dir As String = STAT.g_Dir_Dat + "\" + "DAT_" + s_YY + s_MM + "." + s_FFF
            ' The export folder is one level below the period/form folder, named after the row
            ' number.
            s_Dir = s_Dir + "\" + s_NumRR
            Dim aMailOut As String = Stat_Export.Export_Reg_(s_Dir, s_FFF, s_YY, s_MM, s_NumRR, Flag_Cell, i_Symb)
            ' Mail_OUT runs only when Export_Reg_ returned non-empty text.
            If aMailOut.Length > 0 Then Mail_OUT(aMailOut, .CurrentRow.Cells(1).Value, s_FFF, s_YY, s_MM, s_NumRR)
        End With
' Both validation failures jump here and skip the export.
LABEL_EXP_088:
        Dg = Nothing
    End Sub

    Private Sub Menu_ExpPodrALL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_ExpPodrALL.Click
        Dim s_File_EXP As String
        ' The file is named after the unit exported, as ADD_S_TXT reads it.
        Dim S_wild As String = g_vv_a_REG(0)(0)
        Dim s_Dir As String
        Dim i As Integer = 0
        Dim s_TXT As String = ""
        Dim s_FFF As String = ""
        Dim S_NumRow As String = ""
        Dim s_YYMM As String

        Dim s_YY As String = Txt_YYYY.Text
        Dim s_MM As String = Txt_MM.Text
        ' s_YYMM matches the folder naming used in ADD_S_TXT: year text from its third character,
        ' then the month through N_Char.
        s_YYMM = s_YY.Substring(2) + Stat_Cod.N_Char(s_MM)
        s_Dir = STAT.g_Dir_Dat
        s_File_EXP = ""
        For i = 0 To Combo_FFF.Items.Count - 1
            s_FFF = Combo_FFF.Items(i)
            ' S_NumRow gets the text F_Str leaves and is passed to ADD_S_TXT only as the name
            ' shown in its messages.
            s_FFF = F_Str(s_FFF, "-", S_NumRow)
            s_FFF = s_FFF.Trim
            ' The first form that fails aborts the whole export, so no partial file is written.
            If ADD_S_TXT(s_TXT, s_FFF, S_NumRow, s_YYMM) Then Exit Sub
        Next
        ' If no form had any files, nothing is written and no message is shown.
        If s_TXT.Length > 0 Then
            ' Unlike the data folders, the export name uses the full year text. It is written to
            ' the EXPORT folder from the configuration and overwrites any earlier file of that
            ' name.
            s_File_EXP = F_Dir(STAT.g_A_CNF, "EXPORT") + "\" + S_wild + "_" + s_YY + N_Char(s_MM) + ".TXT"
            Try
                System.IO.File.WriteAllText(s_File_EXP, s_TXT, Encoding.Default)
                MsgBox(s_File_EXP, vbInformation, "Данные экспортированы в файл !!!")
            Catch ex As Exception
                MsgBox(ex.Message, vbInformation, "Ошибка при экспорте данных !!!")
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Finds the base period s_NumRR for this form and period and loads its summing rules into
    ''' a_RR. It then runs V_Summ in report mode (b_SummAll False). It returns True when the form is
    ''' not catalogued for the period or when V_Summ fails. s_MM goes into the folder name
    ''' unchanged, so the caller must pass it already padded.
    ''' </summary>
    Private Function VV_Summ(ByVal aa_Summ() As Object, ByVal s_YY As String, ByVal s_MM As String, ByVal s_FFF As String) As Boolean
        Dim s_NumRR As String = ""
        Dim a_RR()
        Dim s_Dir As String
        Dim b_SummAll As Boolean

        Found_BasePer(STAT.g_A_Form, s_YY, s_MM, s_FFF, s_NumRR)
        If s_NumRR.Length = 0 Then MsgBox("Форма некаталогизирована для данного отчетного периода !!!", vbCritical) : VV_Summ = True : Exit Function

        a_RR = Nothing
        F_A_RR_Summ(STAT.g_A_Form, a_RR, s_FFF, s_NumRR)

        s_YY = s_YY.Substring(2)
        s_Dir = STAT.g_Dir_Dat + "\" + "DAT_" + s_YY + s_MM + "." + s_FFF
        b_SummAll = False
        VV_Summ = V_Summ(aa_Summ, a_RR, s_Dir, s_FFF, b_SummAll)
    End Function

    ''' <summary>
    ''' a_Summ is a list of groups, and each entry in a group is a pair of a row code and its
    ''' component string array. Each pair gets a fresh block from a_RR through Ini_A_DD, is summed
    ''' by Summ_VV_I, and is written by Write_V_Summ when sums exist. Each adds a table row to the
    ''' HTML, and any True result stops both loops. A missing folder returns False with no message.
    ''' </summary>
    Private Function V_Summ(ByVal a_Summ() As Object, ByVal a_RR() As Object, ByVal s_Dir As String, ByVal s_FFF As String, ByVal b_SummAll As Boolean) As Boolean
        V_Summ = False
        Dim b_ExistsSumm As Boolean = False
        Dim s_TXT_HTML As String = ""
        Dim i, k As Integer
        Dim s_File_HTML As String
        Dim app_vv_summ As Object = Nothing
        Dim s_NumRow As String
        Dim a_Str_comp() As String, a_Files() As String
        Dim s_Text_Save As String
        Dim i_Num As Integer

        ' In batch mode (b_SummAll) the title is not saved and is cleared at the end.
        If b_SummAll Then
            s_Text_Save = ""
        Else
            s_Text_Save = Me.Text
        End If

        If Not Directory.Exists(s_Dir) Then GoTo LABEL_VV_SUM_111
        a_Files = Directory.GetFiles(s_Dir, "*.??")

        ' When the folder has no files this still reaches the report step, so an empty HTML page
        ' is shown outside batch mode.
        If a_Files.Length = 0 Then MsgBox("НЕТ ДАННЫХ !!!", vbCritical, s_Dir) : GoTo LABEL_VV_SUM_110
        If IsNothing(a_Summ) Then V_Summ = True : MsgBox("ДАННЫЕ НЕ ПРОСУММИРОВАНЫ !!!", vbCritical) : GoTo LABEL_VV_SUM_111

        Array.Sort(a_Files)

        ' i_Num keeps counting across all groups and advances only after a successful Summ_VV_I
        ' call.
        i_Num = 1
        For i = 0 To a_Summ.GetUpperBound(0)
            Dim aOne() As Object = a_Summ(i)

            For k = 0 To aOne.GetUpperBound(0)
                b_ExistsSumm = False
                Dim a_RR_block() As Object = Nothing
                Dim iLen_A_RR As Integer = a_RR.GetUpperBound(0) + 1
                ' The block is rebuilt for every row code so sums from one row never carry into
                ' the next.
                Call STAT_Summ.Ini_A_DD(a_RR_block, a_RR, iLen_A_RR)
                s_NumRow = aOne(k)(0)
                a_Str_comp = aOne(k)(1)
                V_Summ = Summ_VV_I(i_Num, s_NumRow, s_Dir, a_Str_comp, a_RR_block, b_ExistsSumm)
                If V_Summ Then Exit For
                i_Num = i_Num + 1

                Dim Ind_Row_Reg As Integer, Name_RR As String = ""
                Ind_Row_Reg = A_Scan1(STAT.g_A_Reg, s_NumRow)
                ' When the code is not in STAT.g_A_Reg, the bare code is used as the display name.
                If Ind_Row_Reg = -1 Then
                    Name_RR = s_NumRow
                Else
                    Name_RR = STAT.g_A_Reg(Ind_Row_Reg)(1) & " ( " & s_NumRow & " )"
                End If

                s_TXT_HTML = s_TXT_HTML + "<tr><td>" + "ПРОВЕРКА СУММ - " + Name_RR
                If b_ExistsSumm Then
                    s_TXT_HTML = s_TXT_HTML + "</td></tr>"
                    V_Summ = Write_V_Summ(a_RR_block, s_TXT_HTML, s_Dir, s_FFF, s_NumRow, iLen_A_RR)
                    If Not V_Summ Then
                        ' Skipping to the next entry avoids adding the "no data to sum" suffix for
                        ' rows that had sums.
                        Continue For
                    Else
                        Exit For
                    End If
                End If
                s_TXT_HTML = s_TXT_HTML + " - НЕТ ДАННЫХ ДЛЯ СУММИРОВАНИЯ !!!</td></tr>"
            Next
            If V_Summ Then Exit For
        Next

LABEL_VV_SUM_110:
        ' In batch mode the HTML built so far is dropped, not written.
        If b_SummAll Then GoTo LABEL_VV_SUM_111
        If V_Summ Then GoTo LABEL_VV_SUM_111

        HTM_V_Summ(s_TXT_HTML)
        s_File_HTML = F_Dir(STAT.g_A_CNF, "TEMP") + "\" + "1.HTM"
        File.WriteAllText(s_File_HTML, s_TXT_HTML, Encoding.Default)
        ' With an empty path GetObject starts a new Internet Explorer instance through late-bound
        ' COM, which then opens the temporary 1.HTM.
        app_vv_summ = GetObject("", "InternetExplorer.application")
        app_vv_summ.navigate(s_File_HTML)
        If Not app_vv_summ.Visible = True Then
            app_vv_summ.Visible = True
        End If
        MsgBox("Проверка сумм завершена !!!", vbInformation)

LABEL_VV_SUM_111:
        Me.Text = s_Text_Save
    End Function


    ''' <summary>
    ''' Compares a data file with its archive copy line by line and token by token. Tokens are split
    ''' on single spaces, so spacing must match exactly. It returns True only for structural faults:
    ''' a different line count, a different token count in the first line, or a different first
    ''' token on any line. Value differences do not change the result and are added to aa instead.
    ''' An empty archive returns False and adds nothing.
    ''' </summary>
    Function F_Compare(ByRef aa() As String, ByVal s_File_Arch As String, ByVal s_File As String, ByVal s_Cod_RR As String, ByVal s_FFF As String) As Boolean

        Dim DD As Boolean = False
        Dim b_Same As Boolean

        b_Same = True

        Dim a1() As String = Nothing
        Dim a2() As String = Nothing
        Dim sa1() As String = Nothing
        Dim sa2() As String = Nothing

        Dim i, j As Integer
        Dim s_Err As String
        Dim s_File_T As String

        s_Err = ""

        s_File_T = Read_Matrix(s_File)
        Txt_Split(a1, s_File_T, vbCrLf)

        s_File_T = Read_Matrix(s_File_Arch)
        If s_File_T.Length = 0 Then GoTo ТЕСТОВЫЙ_ВХОД

        Txt_Split(a2, s_File_T, vbCrLf)

        If a2.GetUpperBound(0) <> a1.GetUpperBound(0) Then
            DD = True
            MsgBox("Количество строк в исходном и архивном файле не совпадает !!!" + vbCrLf + vbCrLf + s_File, vbCritical, s_File_Arch)
            GoTo ДАЛЕЕ_СТОП
        End If

        a2(0) = a2(0).Trim
        sa2 = a2(0).Split(" ")

        a1(0) = a1(0).Trim
        sa1 = a1(0).Split(" ")

        If sa2.GetUpperBound(0) <> sa1.GetUpperBound(0) Then
            DD = True
            MsgBox("Количество граф в исходном и архивном файле не совпадает !!!" + vbCrLf + vbCrLf + s_File, vbCritical, s_File_Arch)
            GoTo ДАЛЕЕ_СТОП
        End If

        For i = 0 To a1.GetUpperBound(0)
            ' Each line's entry starts with its 1-based number. For "010 5 7" against an archive
            ' "010 5 8" it becomes "1 + 7/8", with "+" for equal tokens and "new/archive" for
            ' changed ones.
            s_Err = s_Err + (i + 1).ToString()
            a1(i) = a1(i).Trim
            sa1 = a1(i).Split(" ")
            a2(i) = a2(i).Trim
            sa2 = a2(i).Split(" ")

            For j = 0 To sa1.GetUpperBound(0)
                ' When the archive line is shorter, missing tokens compare as "". Extra archive
                ' tokens past the source line are ignored.
                Dim s_Tok2 As String = If(j <= sa2.GetUpperBound(0), sa2(j), "")
                If s_Tok2 <> sa1(j) Then
                    If j = 0 Then
                        DD = True
                        MsgBox("Нарушено чередование строк в архивном файле !!!", vbCritical, s_File)
                        GoTo ДАЛЕЕ_СТОП
                    Else
                        b_Same = False
                        s_Err = s_Err + " " + sa1(j) + "/" + s_Tok2
                    End If
                Else
                    If j > 0 Then s_Err = s_Err + " +"
                End If
            Next
            s_Err = s_Err + vbCrLf
        Next

ДАЛЕЕ_СТОП:

        If DD Then GoTo ТЕСТОВЫЙ_ВХОД

        If b_Same Then GoTo ТЕСТОВЫЙ_ВХОД

        ' The entry is keyed by file name, with the form code in front when one is given.
        If s_FFF.Length = 0 Then
            A_AddS(aa, s_Cod_RR + ":" + s_Err)
        Else
            A_AddS(aa, s_FFF + "\" + s_Cod_RR + ":" + s_Err)
        End If

ТЕСТОВЫЙ_ВХОД:
        F_Compare = DD
    End Function

    ''' <summary>
    ''' For each row ticked in column 0, every data cell is refilled from F_PR and coloured. A "+"
    ''' prefix paints it green, other text black, and an empty result leaves the colour unchanged.
    ''' The row name turns green when all cells start with "+". It turns black on red when a "+"
    ''' appears before any empty cell, and black on white when no cell is empty or "+". A row with
    ''' an empty cell before any "+" keeps its colour. The function always returns False.
    ''' </summary>
    Function ReLoad_PR() As Boolean
        ReLoad_PR = False
        Dim FlagValid As Boolean
        Dim s_FFF As String, s_YY As String, s_MM As String, s_Ch As String
        Dim s_FFF_CNT As String = ""
        s_FFF = F_Str(Combo_FFF.Text, "-", s_FFF_CNT).ToString.Trim

        s_YY = Txt_YYYY.Text.Substring(2, 2)
        s_MM = N_Char(Txt_MM.Text)

        For i = 0 To Data_Grid.Rows.Count - 1

            If CBool(Data_Grid.Rows(i).Cells(0).Value) = False Then GoTo LABEL_61

            FlagValid = True

            ' Counting to Columns.Count - 3 maps j onto grid columns 2 to the last, with F_PR
            ' given the 1-based data column j + 1.
            For j = 0 To Data_Grid.Columns.Count - 3
                s_Ch = F_PR(s_FFF, j + 1, s_YY, s_MM, Data_Grid.Rows(i).HeaderCell.Value)
                Data_Grid.Rows(i).Cells(2 + j).Value = s_Ch

                If s_Ch.Length = 0 Then
                    FlagValid = False
                ElseIf s_Ch.Substring(0, 1) = "+" Then
                    Data_Grid.Rows(i).Cells(2 + j).Style.BackColor = Color.Green
                    Data_Grid.Rows(i).Cells(2 + j).Style.ForeColor = Color.White
                Else
                    Data_Grid.Rows(i).Cells(2 + j).Style.BackColor = Color.Black
                    Data_Grid.Rows(i).Cells(2 + j).Style.ForeColor = Color.White
                    FlagValid = False
                End If
            Next
            If FlagValid Then
                Data_Grid.Rows(i).Cells(1).Style.BackColor = Color.Green
                Data_Grid.Rows(i).Cells(1).Style.ForeColor = Color.White
                GoTo LABEL_61
            End If

            Dim FlagNotFound As Boolean = False

            ' This pass stops at the first empty or "+" cell, and that first hit decides the
            ' row-name colour below.
            For j = 0 To Data_Grid.Columns.Count - 3
                s_Ch = Data_Grid.Rows(i).Cells(2 + j).Value

                If s_Ch.Length = 0 Then
                    FlagNotFound = True
                    Exit For
                End If
                If s_Ch.Substring(0, 1) = "+" Then FlagValid = True : Exit For
            Next
            If FlagValid Then
                Data_Grid.Rows(i).Cells(1).Style.BackColor = Color.Black
                Data_Grid.Rows(i).Cells(1).Style.ForeColor = Color.Red
                GoTo LABEL_61
            End If
            If FlagNotFound Then GoTo LABEL_61
            Data_Grid.Rows(i).Cells(1).Style.BackColor = Color.Black
            Data_Grid.Rows(i).Cells(1).Style.ForeColor = Color.White
LABEL_61:
        Next

    End Function

    ''' <summary>
    ''' Compares every row's data files with the archive for the selected form and period and
    ''' returns True on a structural fault. The hidden grid, a missing folder or archive, or a fault
    ''' from F_Compare ends the run early. A cell is painted only when both the file and its archive
    ''' copy exist. Green means F_Compare added no entry to a_E, red means it added one. At the end
    ''' it either reports no differences or passes a_E to View_Compare.
    ''' </summary>
    Private Function DD_V_Archive() As Boolean
        Dim DD As Boolean = False, i As Integer
        Dim a_E() As String = Nothing, iLen_E As Integer
        Dim s1, s_Dir As String, s_FFF As String
        Dim s_NameDir As String
        Dim s_NumRR_EXPL As String = ""
        Dim s_File_Arch As String
        Dim s_File As String
        Dim s_NumRow, s_File_Save As String

        With Data_Grid
            If Not .Visible Then Menu_A.Enabled = False : GoTo LABEL_CHECK_AR_091

            s_Dir = STAT.g_Dir_Dat
            s1 = F_Dir_ARCHIVE(s_Dir, DD)
            If DD Then GoTo LABEL_CHECK_AR_091

            s_FFF = F_Str(Combo_FFF.Text, "-", s_NumRR_EXPL).ToString.Trim
            s_NameDir = "DAT_" + Txt_YYYY.Text.Substring(2, 2) + N_Char(Txt_MM.Text) + "." + s_FFF
            s_Dir = s_Dir + "\" + s_NameDir

            If Not Directory.Exists(s_Dir) Then MsgBox("Директорий не существует !!!", vbCritical, s_Dir) : GoTo LABEL_CHECK_AR_091

            s1 = F_Dir_Arch(s1, s_NameDir, s_FFF)
            If s1.Length = 0 Then GoTo LABEL_CHECK_AR_091

            s_File_Save = Me.Text
            Dim iCol As Integer
            For i = 0 To .RowCount - 1
                Me.Text = .Rows(i).Cells(1).Value
                .Rows(i).Cells(1).Style.BackColor = Color.Blue
                .Rows(i).Cells(1).Style.ForeColor = Color.White
                s_NumRow = .Rows(i).HeaderCell.Value
                For iCol = 2 To .ColumnCount - 1
                    ' File names are the row header plus a dot plus the N_Char form of the 1-based
                    ' data column.
                    s_NumRR_EXPL = s_NumRow + "." + N_Char(iCol - 1)
                    s_File = s_Dir + "\" + s_NumRR_EXPL
                    s_File_Arch = s1 + "\" + s_NumRR_EXPL
                    If Not File.Exists(s_File) Then Continue For
                    If Not File.Exists(s_File_Arch) Then Continue For
                    s_File_Arch = s1 + "\" + s_NumRR_EXPL

                    ' Recording a_E's length before the call is how a new difference for this cell
                    ' is detected afterwards.
                    If IsNothing(a_E) Then
                        iLen_E = 0
                    Else
                        iLen_E = a_E.GetUpperBound(0) + 1
                    End If
                    DD = F_Compare(a_E, s_File_Arch, s_File, s_NumRR_EXPL, "")

                    If DD Then Exit For

                    If IsNothing(a_E) Then
                        .Rows(i).Cells(iCol).Style.BackColor = Color.Green
                        .Rows(i).Cells(iCol).Style.ForeColor = Color.White
                    ElseIf a_E.GetUpperBound(0) + 1 = iLen_E Then
                        .Rows(i).Cells(iCol).Style.BackColor = Color.Green
                        .Rows(i).Cells(iCol).Style.ForeColor = Color.White
                    Else
                        .Rows(i).Cells(iCol).Style.BackColor = Color.Red
                        .Rows(i).Cells(iCol).Style.ForeColor = Color.Black
                    End If
                Next
                If DD Then Exit For
            Next
            ' The title used for progress is restored even after a fault, but the summary and
            ' View_Compare run only when there was no fault.
            Me.Text = s_File_Save
            If Not DD Then
                If IsNothing(a_E) Then
                    MsgBox("Сравнение с архивом завершено !!!", vbInformation, "Расхождений не найдено !!!")
                Else
                    View_Compare(a_E, STAT.g_A_Reg, Combo_FFF.Text)
                End If
            End If
        End With
LABEL_CHECK_AR_091:
        DD_V_Archive = DD
    End Function

End Class
