' This partial form class runs the data-entry grid Data_DD for one section of a statistical form.
' Load_DD is the entry point: it finds the base period and section size, has Ini_Data_DD build
' zero-filled arrays and the grid layout, loads stored values and calculation rules, decides
' whether editing is allowed, and colours the grid through Set_Colors. The arrays g_a_DD, g_a_Dec,
' g_a_Calc and g_a_N_Str are shared across these methods and the cell-edit handler, which writes
' each edit back into g_a_DD and recalculates. V_DD_Format normalises every cell with Data_DD_,
' sums the values and serialises the grid. Print_Matrix exports the grid as an HTML table opened
' in Internet Explorer.
Option Explicit On
Partial Public Class STAT_VVOD
    Inherits System.Windows.Forms.Form

    'имена
#Region "_______ ПЕЧАТЬ ВЕДОМОСТИ ____________________________________________________________________"
    ''' <summary>
    ''' Builds an HTML table from the grid's column headers, row headers and cell values. It writes
    ''' the table to TEMP\1.HTM and opens that file in Internet Explorer through late-bound COM.
    ''' Returns True if Internet Explorer cannot be started or the file cannot be written or shown.
    ''' </summary>
    Private Function Print_Matrix() As Boolean
#Region "определение"
        Dim b_Err As Boolean
        Dim i_Row As Integer
        Dim i_Col As Integer
        Dim s_Cell As String
        Dim s_HT As String
        Dim oInet As Object
        Dim s_HT_TAB As String
        Dim s_Str As String = ""
        s_HT_TAB = ""
        Dim s_File As String
#End Region
        With Data_DD

            s_HT_TAB = s_HT_TAB & "<tr>"
            s_HT_TAB = s_HT_TAB & "</tr><td>№\№</td>"
#Region "В шапку HTML вносим имена столбцов DataGridView и расчетные"
            For i_Col = 0 To .ColumnCount - 1
                s_Str = .Columns(i_Col).HeaderCell.Value
                If s_Str.Length > 0 Then
                    ' Only headers that contain a dash are rewritten. Ini_Data_DD produces such
                    ' headers in the form "n - text", while "графа n" headers and headers that
                    ' start with a digit but have no dash are printed unchanged.
                    If s_Str.IndexOf("-") >= 0 Then
                        NN(s_Str, s_Str)
                        F_Str(s_Str, "-", s_Str)
                        s_Str = s_Str.Trim
                    End If
                End If
                s_HT_TAB = s_HT_TAB & "<td>" & s_Str & "</td>"
            Next
#End Region
#Region "Всех остальные ячейки строки"
            For i_Row = 0 To .RowCount - 1
                ' The row header is either the row number or the text that Ini_Data_DD took from
                ' F_s_Txt_OPS, so the printed first column matches the grid on screen.
                s_HT_TAB = s_HT_TAB & "<tr>" & "<td>" & .Rows(i_Row).HeaderCell.Value & "</td>"
                For i_Col = 0 To .ColumnCount - 1

                    s_Cell = .Rows(i_Row).Cells(i_Col).Value
                    ' A cell with no value is printed as a dash, so it shows a visible mark
                    ' instead of an empty box.
                    If IsNothing(s_Cell) Then s_Cell = "-"
                    s_HT_TAB = s_HT_TAB & "<td align='right'>" & s_Cell & "</td>"

                Next
                s_HT_TAB = s_HT_TAB & "</tr>"
            Next
#End Region
        End With
#Region "Таблица в файл"
        ' The meta tag declares windows-1251, while the file is written with the system's default
        ' ANSI code page. Cyrillic headers display correctly only when the two agree.
        s_HT = "<html>" & _
        "<head>" & _
        "<meta http-equiv='Content-Language' content='ru'>" & _
        "<meta http-equiv='Content-Type' content='text/html; charset=windows-1251'>" & _
        "<meta name='GENERATOR' content='Microsoft FrontPage 4.0'>" & _
        "<meta name='ProgId' content='FrontPage.Editor.Document'>" & _
        "<title>" & Me.Text & "</title>" & _
        "</head>" & _
        "<body>" & _
        "<div align='left'>" & _
        "<table><tr><td>" & Me.Text & "</td></tr></table>" & _
        "<table border='1' cellspacing='1'>" & s_HT_TAB & "</table>" & _
        "</div>" & _
        "</body>" & _
        "</html>"
#End Region
#Region "Internet"
        oInet = Nothing
        Try
            ' Internet Explorer is created by ProgID at run time. If creation fails, b_Err stays
            ' True and the file is never written.
            oInet = CreateObject("InternetExplorer.application")
        Catch ex1 As Exception
            b_Err = True
            MsgBox("Ошибка при запуске Internet Explorer !!!", MsgBoxStyle.Critical, ex1.Message)
        End Try
        If Not b_Err Then
#Region "Запись в файл"
            ' The file name is fixed, so each print overwrites the previous export in the TEMP
            ' directory taken from the configuration.
            s_File = F_Dir(STAT.g_A_CNF, "TEMP") & "\1.HTM"
            Try
                System.IO.File.WriteAllText(s_File, s_HT, System.Text.Encoding.Default)
                oInet.navigate(s_File)
                ' An Internet Explorer instance created through automation starts hidden, so it
                ' must be made visible after navigating.
                If Not oInet.Visible = True Then oInet.Visible = True
            Catch ex As Exception
                b_Err = True
                MsgBox("Ошибка при записи в файл !!!", MsgBoxStyle.Critical, s_File)
            End Try
#End Region
        End If
#End Region

        Return b_Err
    End Function
#End Region
#Region "_______ РАЗМЕРЫ ДД ВВОДА __________________________________"

    ''' <summary>
    ''' Reads a plain-text data file into the two-dimensional a_DD and returns the last line that
    ''' starts with "PR_" (any case), or an empty string. Any other line longer than three
    ''' characters is split on spaces, and its first token is treated as a 1-based row number. Rows
    ''' above i_Str are skipped, and the next i_Gr tokens fill that row's columns, with "0" for
    ''' missing ones. Example: "3 10 20" with i_Gr = 4 gives row index 2 the values "10", "20", "0",
    ''' "0".
    ''' </summary>
    Private Function F_A_DD(ByRef a_DD(,) As String, s_File As String, i_Str As Integer, i_Gr As Integer) As String
        Dim s_Name_PR As String
        Dim a_Strs() As String
        Dim a_Value() As String
        Dim i_Str_D As Integer
        Dim i_Gr_D As Integer
        Dim c_Gr As Integer
        Dim s_Str_A As String
        Dim s_Str_D As String

        F_A_DD = ""
        s_Name_PR = ""
        a_Strs = Nothing
        a_Value = Nothing
        s_Str_A = System.IO.File.ReadAllText(s_File, System.Text.Encoding.Default)
        ' The text passes through Del_All before splitting, so only what Del_All leaves is parsed.
        s_Str_A = Del_All(s_Str_A)

        Txt_Split(a_Strs, s_Str_A, vbCrLf)
        If IsNothing(a_Strs) Then
            s_Name_PR = ""
        Else
            For i_Str_D = 0 To a_Strs.GetUpperBound(0)
                s_Str_D = a_Strs(i_Str_D).Trim
                If s_Str_D.Length > 3 Then
                    If s_Str_D.ToUpper.Substring(0, 3) = "PR_" Then
                        s_Name_PR = s_Str_D
                    Else
                        a_Value = s_Str_D.Split(" ")
                        If IsNumeric(a_Value(0)) Then
                            i_Gr_D = a_Value(0)
                            If i_Gr_D <= i_Str Then
                                For c_Gr = 1 To i_Gr
                                    ' A_Value(0) is the row number, so column c_Gr - 1 reads token
                                    ' c_Gr. Once the tokens run out, the remaining columns are set
                                    ' to "0" rather than left unchanged.
                                    If c_Gr >= a_Value.Length Then
                                        a_DD(i_Gr_D - 1, c_Gr - 1) = "0"
                                    Else
                                        a_DD(i_Gr_D - 1, c_Gr - 1) = a_Value(c_Gr)
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
            Next
        End If
        F_A_DD = s_Name_PR

    End Function
#End Region
#Region "_______ ПРИЗНАКИ ФОРМАТОВ ДАННЫХ __________________________"
    ''' <summary>
    ''' Overlays per-cell format flags onto a_Dec from the section's .Dec file, in the form folder
    ''' "YYYY_MM.FFF" built from s_BasePer. Each line is one row, and each character in it is one
    ''' column's flag. Returns True when a character fails Is_Digit; in that case, and when the file
    ''' is missing, a_Dec is set to Nothing, which discards the zero-filled array built by
    ''' Ini_Data_DD.
    ''' </summary>
    Function F_A_Dec(ByRef a_Dec() As Object, i_RR As Integer, _
                     i_Rows As Integer, i_Cols As Integer, _
                     s_FFF As String, s_BasePer As String) As Boolean
        F_A_Dec = False
        Dim a_ALL_in() As String = Nothing
        Dim a_in() As String = Nothing
        Dim i_n_rows As Integer
        Dim i_n_cols As Integer
        Dim i_n_char As Integer
        Dim c_char As Char
        Dim s_file As String
        Dim s_ALL_in As String
        ' Characters 0-3 and 4-5 of s_BasePer name the period folder, characters 2-5 go into the
        ' file name, and N_Char(i_RR) identifies the section.
        s_file = STAT.g_Dir_Form & "\" & s_BasePer.Substring(0, 4) & "_" & s_BasePer.Substring(4, 2) & "." & s_FFF & _
         "\" & s_FFF & "_" & s_BasePer.Substring(2, 4) & "." & N_Char(i_RR) & ".Dec"
        If System.IO.File.Exists(s_file) Then
            s_ALL_in = System.IO.File.ReadAllText(s_file, System.Text.Encoding.Default)
            Txt_Split_(a_ALL_in, s_ALL_in, vbCrLf)
            If IsNothing(a_ALL_in) Then
                a_Dec = Nothing
            Else
                For i_n_rows = 0 To a_ALL_in.GetUpperBound(0)
                    ' Lines beyond i_Rows and characters beyond i_Cols are ignored, so a .Dec file
                    ' larger than the grid cannot index outside a_Dec.
                    If i_n_rows < i_Rows Then
                        s_ALL_in = a_ALL_in(i_n_rows)
                        If s_ALL_in.Length > 0 Then
                            a_in = Nothing
                            ' The line is broken into one-character strings, one per column.
                            For i_n_char = 0 To s_ALL_in.Length - 1
                                c_char = s_ALL_in.Substring(i_n_char, 1)
                                A_AddS(a_in, CStr(c_char))
                            Next
                            For i_n_cols = 0 To a_in.GetUpperBound(0)
                                If i_n_cols < i_Cols Then
                                    s_ALL_in = a_in(i_n_cols).Trim
                                    ' A space trims to empty and keeps the preset "0". Example:
                                    ' the line "2 0" with three columns gives "2", "0", "0".
                                    If s_ALL_in.Length > 0 Then
                                        If Is_Digit(s_ALL_in) Then
                                            a_Dec(i_n_rows)(i_n_cols) = s_ALL_in
                                        Else
                                            MsgBox(s_file, MsgBoxStyle.Critical, "Ошибка в файле определения целочисленности данных !!!")
                                            F_A_Dec = True
                                            ' Exit For leaves only the column loop, so the flag is
                                            ' checked again on the next line to leave the row loop
                                            ' as well.
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next
                            If F_A_Dec Then Exit For
                        End If
                    End If
                Next
            End If
        Else
            a_Dec = Nothing
        End If
        If F_A_Dec Then a_Dec = Nothing
    End Function
#End Region
#Region "_______ НОРМАЛИЗАЦИЯ СТРОКИ ЗНАЧЕНИЯ НА ВВОДЕ В ЯЧЕЙКЕ ______"
    ''' <summary>
    ''' Normalises typed cell text. It trims the text, turns empty or all-zero input into "0",
    ''' strips leading zeros, and adds a "0" when stripping leaves a leading comma or dot. Examples:
    ''' "007" becomes "7", "000" becomes "0", and "00,5" becomes "0,5". Text that begins with a
    ''' separator without a leading zero, such as ",5", is returned unchanged because no zeros are
    ''' stripped.
    ''' </summary>
    Private Function Data_DD_(ss As String) As String
        Dim Copy_DD As Boolean = False
        Dim n As Int32 = 0
        Data_DD_ = ""
        Dim cn As Char = ""
        ss = ss.Trim
        If ss.Length = 0 Then
            Data_DD_ = "0"
        ElseIf ss.Length > 0 Then
            For n = 0 To ss.Length - 1
                cn = ss.Substring(n, 1)
                If cn <> "0" Then Exit For
            Next
            ' When every character is "0", the loop ends with n equal to the length, so
            ' Substring(n) is empty and the result becomes "0".
            If n > 0 Then
                Data_DD_ = ss.Substring(n)
                If Data_DD_.Length = 0 Then
                    Data_DD_ = "0"
                Else
                    cn = Data_DD_.Substring(0, 1)
                    If cn = "," Or cn = "." Then Data_DD_ = "0" & Data_DD_
                End If
            Else
                Data_DD_ = ss
            End If
        End If
    End Function
#End Region
#Region "_______ КОНТРОЛЬ ФОРМАТА ДАННЫХ И ПОДСЧЕТ СТОЛБЦА __________"
    ''' <summary>
    ''' Walks every grid cell, normalises it with Data_DD_, adds its numeric value to dd and appends
    ''' the row to s_DD. Each row is written as its 1-based number followed by space-separated
    ''' values and a line break. Example: cells "007" and "" give "1 7 0" and add 7 to dd. dd and
    ''' s_DD are added to, not reset, so the caller supplies their starting values. Returns True at
    ''' the first non-numeric cell, after reporting its row and column.
    ''' </summary>
    Private Function V_DD_Format(ByRef dd As Double, ByRef s_DD As String) As Boolean
        V_DD_Format = False
        Dim c_Str As Integer
        Dim c_Gr As Integer
        Dim s_Cell As String
        Dim s_Str As String = ""
        Dim s_Row As String
        Dim r_Str As DataGridViewRow

        For c_Str = 0 To Data_DD.Rows.Count - 1
            s_DD = s_DD & c_Str + 1
            r_Str = Data_DD.Rows(c_Str)
            s_Row = ""
            For c_Gr = 0 To r_Str.Cells.Count - 1
                s_Cell = "" & r_Str.Cells(c_Gr).Value
                ' EditedFormattedValue is preferred when it differs from the stored Value, so a
                ' cell still being edited is checked with what the user typed.
                s_Str = Data_DD.Rows(c_Str).Cells(c_Gr).EditedFormattedValue
                If s_Str <> s_Cell Then
                    s_Cell = Data_DD_(s_Str)
                Else
                    s_Cell = Data_DD_(s_Cell)
                End If
                If s_Cell.Length = 0 Then
                    s_Cell = "0"
                Else
                    s_Cell = s_Cell.ToLower.Trim
                End If
                Try
                    ' CDbl parses using the current culture, so which decimal separator is
                    ' accepted depends on the system settings.
                    dd = dd + CDbl(s_Cell)
                Catch ex As Exception
                    MsgBox("Нечисловое данное !!!" & vbCrLf & vbCrLf & s_Cell, MsgBoxStyle.Critical, "строка = " & c_Str + 1 & ", графа = " & c_Gr + 1)
                    V_DD_Format = True
                    ' On failure the row number has already been appended to s_DD, but the row's
                    ' values and line break have not.
                    Exit For
                End Try
                s_Row = s_Row & " " & s_Cell
            Next
            If V_DD_Format Then Exit For
            s_DD = s_DD & s_Row & vbCrLf
        Next
    End Function
#End Region
    ''' <summary>
    ''' Builds a_DD and a_Dec as jagged arrays of "0" strings sized for section i_RR, then overlays
    ''' format flags with F_A_Dec. It then rebuilds the grid's columns and rows. Header text comes
    ''' from the optional .TXT file when present. The a_RR entry whose element 0 equals i_RR
    ''' supplies the row count (element 1) and column count (element 2); with no match both stay 0
    ''' and nothing is built.
    ''' </summary>
    Private Function Ini_Data_DD(ByRef a_DD() As Object, ByRef a_Dec() As Object, _
                                 a_RR As Object(), i_RR As Integer, s_FFF As String, s_BasePer As String) As Boolean

        Ini_Data_DD = False
        Dim a_Gr() As String = Nothing
        Dim v_Gr() As String = Nothing
        Dim c_Str As Integer
        Dim c_Gr As Integer
        Dim n_Gr As Integer
        Dim i_rows As Integer
        Dim cc As Char
        Dim newColumn As System.Windows.Forms.DataGridViewTextBoxColumn
        Dim newRow As System.Windows.Forms.DataGridViewRow
        Dim str As String
        Dim s_FileTXT As String
        Dim Sss As String

        For c_Str = 0 To a_RR.GetUpperBound(0)
            If i_RR = a_RR(c_Str)(0) Then
                i_rows = CInt(a_RR(c_Str)(1))
                n_Gr = CInt(a_RR(c_Str)(2))
                Exit For
            End If
        Next

        For c_Str = 0 To i_rows - 1
            a_Gr = New String(n_Gr - 1) {}
            For c_Gr = 0 To n_Gr - 1
                a_Gr.SetValue("0", c_Gr)
            Next
            ' A_AddOO appends, so the caller must pass empty arrays. Load_DD resets g_a_DD and
            ' g_a_Dec to Nothing before calling.
            A_AddOO(a_DD, a_Gr)
            a_Gr = New String(n_Gr - 1) {}
            For c_Gr = 0 To n_Gr - 1
                a_Gr.SetValue("0", c_Gr)
            Next
            A_AddOO(a_Dec, a_Gr)
        Next

        F_A_Dec(a_Dec, i_RR, i_rows, n_Gr, s_FFF, s_BasePer)

        s_FileTXT = STAT.g_Dir_Form & "\" & s_BasePer.Substring(0, 4) & "_" & s_BasePer.Substring(4, 2) & "." & s_FFF & _
                   "\" & s_FFF & "_" & s_BasePer.Substring(2, 4) & "." & N_Char(i_RR) & ".TXT"
        If System.IO.File.Exists(s_FileTXT) Then
            Sss = System.IO.File.ReadAllText(s_FileTXT, System.Text.Encoding.Default)
            ' Tabs are removed before splitting, so the first n_Gr lines serve as column titles.
            ' All lines are passed to F_s_Txt_OPS for the row headers.
            Sss = Sss.Replace(vbTab, "")
            Txt_Split(v_Gr, Sss, vbCrLf)
        End If
        With Data_DD
            ' The grid is hidden while it is rebuilt. Setting RowCount to 1 and ColumnCount to 0
            ' discards the previous section's layout.
            .Visible = False
            .RowCount = 1
            .ColumnCount = 0
            .Refresh()
            For c_Gr = 0 To n_Gr - 1
                newColumn = New DataGridViewTextBoxColumn()
                newColumn.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                newColumn.SortMode = DataGridViewColumnSortMode.NotSortable
                If IsNothing(v_Gr) Then
                    newColumn.Width = 77
                    newColumn.HeaderText = "графа " & c_Gr + 1
                Else
                    newColumn.Width = 99
                    If c_Gr <= v_Gr.GetUpperBound(0) Then
                        str = v_Gr(c_Gr).Trim
                        If str.Length = 0 Then
                            newColumn.HeaderText = c_Gr + 1
                        Else
                            cc = str.Substring(0, 1)
                            ' A title that starts with a digit is used as it is. Any other title
                            ' gets its column number in front: "Total" on the third line becomes
                            ' "3 - Total", and a blank line becomes just "3".
                            If IsNumeric(cc) Then
                                newColumn.HeaderText = str
                            Else
                                newColumn.HeaderText = c_Gr + 1 & " - " & str
                            End If
                        End If
                    Else
                        newColumn.HeaderText = "графа " & c_Gr + 1
                    End If
                End If
                .Columns.Add(newColumn)
            Next

            .Visible = True
            .Focus()
            ' Rows are added only after the columns exist, because a DataGridView cannot accept
            ' rows while it has no columns.
            For c_Str = 0 To i_rows - 1
                newRow = New DataGridViewRow()
                If IsNothing(v_Gr) Then
                    newRow.HeaderCell.Value = CStr(c_Str + 1)
                Else
                    str = F_s_Txt_OPS(v_Gr, c_Str, v_Gr.GetUpperBound(0) - n_Gr, n_Gr)
                    newRow.HeaderCell.Value = str
                End If
                .Rows.Add(newRow)
            Next
        End With
    End Function
#Region "LOAD"
    ''' <summary>
    ''' Opens section i_RR of form s_Text for respondent s_Cod and period s_YYYY/s_MM. It resets the
    ''' shared arrays, sizes the grid, loads stored values and calculation rules, decides whether
    ''' editing is allowed and colours the grid. The result comes from the last F_A_Calc, Re_Calc or
    ''' Load_DD_ call. A True from F_A_Calc is treated as a failure and blocks the follow-up
    ''' recalculation.
    ''' </summary>
    Private Function Load_DD(ByVal a_Form() As Object, ByVal s_Text As String, ByVal i_RR As Integer, ByVal _
                                  s_YYYY As String, ByVal s_MM As String, ByVal s_Cod As String) As Boolean

        Load_DD = False
        Dim b_ReadOnly As Boolean = False
        Dim s_BasePer As String = ""
        Dim s_FFF As String
        '______ str_i ДЛЯ ВЫЯВЛЕНИЯ ПРИЗНАКА ИЗМЕНЕНИЙ В ТАБЛИЦЕ РАСЧЕТА
        Dim str_i As Integer
        Dim a_RR() As Object = Nothing
        Dim s_Dir_Base As String
        Dim s_File_Dd_Calc As String
        Dim s_File_DD As String
        Dim s_FileL As String
        Dim s_FileLock As String
        Dim Dir_Arh As String
        Dim a_strs() As String = Nothing
        Dim b_Save_Old_DD As Boolean
        Dim v_DD_Calc_1() As Object = Nothing
        Dim v_N_Str() As String = Nothing
        Dim v_N_Str_Arc() As String = Nothing
        Dim s_Temp As String
        Dim Sss As String
        Sss = ""
        s_FFF = ""
        a_RR = Nothing
        ' Clearing the shared arrays here is required because Ini_Data_DD appends rows to them.
        g_a_DD = Nothing
        g_a_Dec = Nothing
        g_a_Calc = Nothing
        s_FFF = F_Str(s_Text, "-", Sss).ToString.Trim
        Found_BasePer(STAT.g_A_Form, s_YYYY, s_MM, s_FFF, s_BasePer)
        VV_A_RR(a_RR, a_Form, s_FFF, s_BasePer)
        Ini_Data_DD(g_a_DD, g_a_Dec, a_RR, i_RR, s_FFF, s_BasePer)

        s_Dir_Base = STAT.g_Dir_Dat & "\DAT_" & s_YYYY.Substring(2, 2) & s_MM & "." & s_FFF
        Dir_Arh = s_Dir_Base & "\ARCHIVE"
        STAT_VArch.Label1.Text = Dir_Arh & "\" & s_Cod & "." & N_Char(i_RR)
        ' The archive menu is enabled only when the ARCHIVE folder holds files whose names start
        ' with the respondent code and section suffix.
        If System.IO.Directory.Exists(Dir_Arh) Then
            a_strs = System.IO.Directory.GetFiles(Dir_Arh, s_Cod & "." & N_Char(i_RR) & "*")
            If a_strs.Length > 0 Then
                Menu_VArch.Enabled = True
            Else
                Menu_VArch.Enabled = False
            End If
        Else
            Menu_VArch.Enabled = False
        End If
        s_File_DD = s_Dir_Base & "\" & s_Cod & "." & N_Char(i_RR)
        Load1_DD(g_a_DD, s_File_DD, a_RR, i_RR)

        s_File_Dd_Calc = STAT.g_Dir_Form & "\" & s_BasePer.Substring(0, 4) & "_" & s_BasePer.Substring(4, 2) & "." & s_FFF & _
        "\" & s_FFF & "_" & s_BasePer.Substring(2, 2) & s_BasePer.Substring(4, 2) & "." & N_Char(i_RR) & ".CALC"
        ' The ".CALC+" rules are looked for first in the period folder and then in the g_Dir_Form
        ' root. If neither exists, s_Temp keeps the period-folder path, and the later Exists
        ' checks fail.
        s_Temp = s_File_Dd_Calc & "+"
        If Not System.IO.File.Exists(s_Temp) Then
            s_File_Dd_Calc = STAT.g_Dir_Form & "\" & s_FFF & "_" & s_BasePer.Substring(2, 2) & s_BasePer.Substring(4, 2) & "." & N_Char(i_RR) & ".CALC+"
            If System.IO.File.Exists(s_File_Dd_Calc) Then
                s_Temp = s_File_Dd_Calc
            End If
        End If
        If System.IO.File.Exists(s_Temp) Then
            Load_DD = F_A_Calc(g_a_DD, g_a_Calc, System.IO.File.ReadAllText(s_Temp, System.Text.Encoding.Default).ToUpper, s_YYYY, s_MM, _
                               s_FFF, N_Char(i_RR), str_i, STAT.g_A_Form)
            v_N_Str = g_a_N_Str
        End If
        ' From here, s_File_Dd_Calc and s_FileL hold the same path as s_File_DD, which is why the
        ' lock file is named after the data file.
        s_File_Dd_Calc = s_Dir_Base & "\" & s_Cod & "." & N_Char(i_RR)
        s_FileL = s_File_Dd_Calc
        ' With no stored data file, the ".CALC+" rules are parsed again into v_DD_Calc_1. The row
        ' names from that pass are kept in v_N_Str_Arc, and g_a_N_Str is restored to the earlier
        ' result.
        If Not System.IO.File.Exists(s_FileL) Then
            If System.IO.File.Exists(s_Temp) Then
                Load_DD = F_A_Calc(g_a_DD, v_DD_Calc_1, System.IO.File.ReadAllText(s_Temp, System.Text.Encoding.Default).ToUpper, s_YYYY, s_MM, _
                                   s_FFF, N_Char(i_RR), str_i, STAT.g_A_Form)
                v_N_Str_Arc = g_a_N_Str
                g_a_N_Str = v_N_Str
            End If
        End If
        s_FileLock = s_File_Dd_Calc & ".LOCK"
        ' b_Save_Old_DD drives read-only mode in Set_Colors. It is set when the current row of
        ' STAT_VV's grid is light grey in column 1, or when F_PR_OldDD says so. This requires that
        ' grid to have a current row.
        If STAT_VV.Data_Grid.CurrentRow.Cells(1).Style.BackColor = Color.LightGray Then
            b_Save_Old_DD = True
        Else
            b_Save_Old_DD = STAT_VV.F_PR_OldDD(s_YYYY, s_MM)
        End If
        ' With NET_LOCK configured, b_ReadOnly signals lock mode rather than read-only display. An
        ' existing .LOCK file forces view-only mode and warns the user.
        If In_A_Cnf(STAT.g_A_CNF, "NET_LOCK", "STAT_WIN") Then
            b_ReadOnly = True
            If System.IO.File.Exists(s_FileLock) Then
                b_Save_Old_DD = True
                MsgBox("Данные редактируются другим пользователем !!!", MsgBoxStyle.Critical, "КОРРЕКЦИЯ ЗАПРЕЩЕНА !!!")
            End If
        End If
        If System.IO.File.Exists(s_FileL) Then 'завершено
            ' A read-only file attribute on the data file forces view-only mode. Otherwise, with
            ' network locking on, an editing session creates a .LOCK file so other users detect it.
            If (System.IO.File.GetAttributes(s_File_DD) And System.IO.FileAttributes.ReadOnly) <> 0 Then
                b_Save_Old_DD = True
            Else
                If b_ReadOnly AndAlso Not b_Save_Old_DD Then File_Create(s_FileLock)
            End If
            Set_Colors(b_Save_Old_DD, s_FFF, s_BasePer, i_RR)
            ' Clearing g_a_Calc keeps the ".CALC+" rules loaded above from reaching Load_DD_ when
            ' no ".CALC" file exists.
            g_a_Calc = Nothing
            s_File_Dd_Calc = STAT.g_Dir_Form & "\" & s_BasePer.Substring(0, 4) & "_" & s_BasePer.Substring(4, 2) & "." & s_FFF & _
            "\" & s_FFF & "_" & s_BasePer.Substring(2, 2) & s_BasePer.Substring(4, 2) & "." & N_Char(i_RR) & ".CALC"
            If System.IO.File.Exists(s_File_Dd_Calc) Then
                Load_DD = F_A_Calc(g_a_DD, g_a_Calc, System.IO.File.ReadAllText(s_File_Dd_Calc, System.Text.Encoding.Default).ToUpper, s_YYYY, s_MM, _
                               s_FFF, N_Char(i_RR), str_i, STAT.g_A_Form)
                v_N_Str = g_a_N_Str
            End If
            '_____ Load_DD адреса данных таблицы БД и признаков десятичности!!!
            Load_DD = Load_DD_(g_a_DD, g_a_Dec, s_FileL, a_RR, i_RR, b_Save_Old_DD, g_a_Calc, g_a_N_Str)
        Else
            ' New data: the ".CALC+" rules are applied first with Re_Calc_PLUS, then the ".CALC"
            ' rules with Re_Calc. Each step runs only if the preceding F_A_Calc did not return
            ' True.
            Set_Colors(b_Save_Old_DD, s_FFF, s_BasePer, i_RR)
            If Not IsNothing(v_DD_Calc_1) AndAlso Not Load_DD Then
                Load_DD = Re_Calc_PLUS(g_a_DD, v_DD_Calc_1, v_N_Str_Arc)
            End If
            s_File_Dd_Calc = STAT.g_Dir_Form & "\" & s_BasePer.Substring(0, 4) & "_" & s_BasePer.Substring(4, 2) & "." & s_FFF & _
            "\" & s_FFF & "_" & s_BasePer.Substring(2, 2) & s_BasePer.Substring(4, 2) & "." & N_Char(i_RR) & ".CALC"
            If System.IO.File.Exists(s_File_Dd_Calc) Then
                g_a_Calc = Nothing
                Load_DD = F_A_Calc(g_a_DD, g_a_Calc, System.IO.File.ReadAllText(s_File_Dd_Calc, System.Text.Encoding.Default).ToUpper, s_YYYY, s_MM, _
                               s_FFF, N_Char(i_RR), str_i, STAT.g_A_Form)
                v_N_Str = g_a_N_Str
            End If
            If Not IsNothing(g_a_Calc) AndAlso Not Load_DD Then
                Load_DD = Re_Calc(g_a_DD, g_a_Calc, g_a_N_Str)
            End If
        End If
    End Function
#End Region
#Region "_______ ПАРАМЕТРЫ ЦВЕТОВОГО ОФОРМЛЕНИЯ __________________________"
    ''' <summary>
    ''' Switches the grid between read-only mode, with white text on black and the save menu
    ''' disabled, and editable mode, with black text on white and the save menu enabled. Color_Zero
    ''' runs after the editable colours are applied so its colouring is not overwritten by them.
    ''' </summary>
    Private Function Set_Colors(b_ReadOnly As Boolean, s_FFF As String, s_BasePer As String, i_RR As Integer) As Boolean

        Set_Colors = False
        Dim c_Str As Integer
        Dim c_Col As Integer
        With Data_DD
            .ReadOnly = b_ReadOnly
            If b_ReadOnly Then
                Menu_ExitWrite.Enabled = False
                For c_Str = 0 To .Rows.Count - 1
                    For c_Col = 0 To .ColumnCount - 1
                        .Rows(c_Str).Cells(c_Col).Style.BackColor = Color.Black
                        .Rows(c_Str).Cells(c_Col).Style.ForeColor = Color.White
                    Next
                Next
            Else
                Menu_ExitWrite.Enabled = True
                For c_Str = 0 To .Rows.Count - 1
                    For c_Col = 0 To .ColumnCount - 1
                        .Rows(c_Str).Cells(c_Col).Style.BackColor = Color.White
                        .Rows(c_Str).Cells(c_Col).Style.ForeColor = Color.Black
                    Next
                Next
                Color_Zero(s_FFF, s_BasePer, i_RR)
            End If
        End With
    End Function
#End Region

    ''' <summary>
    ''' Copies the trimmed cell text into g_a_DD at the same row and column. This works because
    ''' Ini_Data_DD built the array and the grid with identical dimensions. The handler then reruns
    ''' the loaded rules and marks the data as edited. g_CurrentCell stores the row index, not a
    ''' cell.
    ''' </summary>
    Private Sub Data_DD_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Data_DD.CellEndEdit
        g_CurrentCell = Data_DD.CurrentRow.Index
        ' Concatenating with an empty string turns a Nothing value into "", so Trim cannot fail on
        ' an emptied cell.
        Dim s_Cell As String = "" & Data_DD.CurrentCell.Value
        s_Cell = s_Cell.Trim
        g_a_DD(e.RowIndex)(e.ColumnIndex) = s_Cell
        If Not IsNothing(g_a_Calc) Then
            Re_Calc(g_a_DD, g_a_Calc, g_a_N_Str)
        End If
        g_Edit = True
    End Sub
    Private Function F_() As Boolean
        F_ = False


    End Function

End Class
