' Registers a new reporting form from a three-digit form code, a four-digit start year, a month, a
' periodicity and per-section row and column counts entered in a grid. Leaving the periodicity box
' re-checks the header fields and refuses a code and period already present in STAT.g_A_Form.
' Otherwise it builds the 99-row section grid and enables Button1. Button1 repeats the duplicate
' check, creates a folder under the configured FORM directory, and writes one .STR template per
' filled section plus a .TXT description file. The field Validating handlers only show messages
' and leave e.Cancel unset, so later steps repeat their checks.
Option Explicit On
Option Infer Off

Imports System.IO

Public Class STAT_FormAdd

    'проверяет наличие отчетной формы в заданной папке
    Private Function Form_Found(ByRef a_Form() As Object, ByVal s_FFF As String, ByVal s_YYYY As String, ByVal s_MM As String) As Boolean
        ' Linear scan over the form table, comparing each entry's code column and base-period
        ' column. An empty array has upper bound -1, so the loop is skipped and the result is
        ' False.
        Dim n_idx As Integer
        Dim s_PER As String
        Dim s_COD As String
        'проверяется только ПЕРИОД и КОД ОТЧЕТНОЙ ФОРМЫ
        Dim s_MASK As String = (s_YYYY & N_Char(CInt(s_MM)))
        Dim l_Found As Boolean = False
        ' Stops at the first entry matching both code and period. A code alone or a period alone
        ' is not a match.
        For n_idx = 0 To a_Form.GetUpperBound(0)
            s_PER = CStr(a_Form(n_idx)(STAT.i_FORM_BASE_PER))
            s_COD = CStr(a_Form(n_idx)(STAT.i_FORM_COD))
            If s_FFF = s_COD And s_MASK = s_PER Then
                l_Found = True
                Exit For
            End If
        Next
        Form_Found = l_Found
    End Function

    ''' <summary>
    ''' Warns about a non-numeric code or one whose trimmed length is not 3, then puts focus back on
    ''' the box. The event is not cancelled.
    ''' </summary>
    Private Sub TextBox2_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TextBox2.Validating
        If Not IsNumeric(TextBox2.Text) Then
            MsgBox("Нечисловое значение кода формы !!!", MsgBoxStyle.Critical, "ОШИБКА !!!")
            TextBox2.Focus()
        Else
            If TextBox2.Text.Trim.Length <> 3 Then
                MsgBox("Длина кода должна быть равна 3 !!!", MsgBoxStyle.Critical, "ОШИБКА !!!")
                TextBox2.Focus()
            End If
        End If
    End Sub

    Private Sub TextBox3_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TextBox3.Validating
        If Not IsNumeric(TextBox3.Text) Then
            MsgBox("Нечисловое значение года !!!", MsgBoxStyle.Critical, "ОШИБКА !!!")
            TextBox3.Focus()
        Else
            If TextBox3.Text.Trim.Length <> 4 Then
                MsgBox("Длина года должна быть равна 4 !!!", MsgBoxStyle.Critical, "ОШИБКА !!!")
                TextBox3.Focus()
            End If
        End If
    End Sub

    Private Sub TextBox4_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TextBox4.Validating
        If Not IsNumeric(TextBox4.Text) Then
            MsgBox("Нечисловое значение месяца !!!", MsgBoxStyle.Critical, "ОШИБКА !!!")
            TextBox4.Focus()
        Else
            If TextBox4.Text.Trim.Length > 2 Then
                MsgBox("Длина месяца должна быть <= 2 !!!", MsgBoxStyle.Critical, "ОШИБКА !!!")
                TextBox4.Focus()
            End If
        End If
    End Sub

    Private Sub TextBox5_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TextBox5.Validating
        ' Only these five periodicity values are accepted. Numeric text outside the list shows
        ' their meanings. Non-numeric text passes here without a message.
        Dim a_CONST() As Integer = New Integer() {1, 2, 4, 12, 365}
        Dim n_CN As Integer
        Dim s_MSG As String
        If Not IsNothing(TextBox5.Text) Then
            If IsNumeric(TextBox5.Text) Then
                n_CN = CInt(TextBox5.Text.Trim)
                If Array.IndexOf(a_CONST, n_CN) < 0 Then
                    s_MSG = "1  - годовая форма отчетности" & vbNewLine & _
                            "2   - полугодовая" & vbNewLine & _
                            "4   - квартальная" & vbNewLine & _
                            "12  - ежемесячная" & vbNewLine & _
                            "365  - ежедневная"
                    MsgBox(s_MSG, MsgBoxStyle.Critical, "Допустимые значения периодичности:")
                    TextBox5.Focus()
                End If
            End If
        End If
    End Sub

    Private Sub TextBox5_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles TextBox5.LostFocus
        Dim l_ERR As Boolean = False
        ' The Validating handlers only warn, so code, year and month are checked again here before
        ' anything is built.
        Dim s_BUF As String = TextBox2.Text.Trim
        Dim s_YYYY As String
        Dim s_MM As String

        s_YYYY = ""
        s_MM = ""

        ' Month text may have one or two characters, so "3" and "03" both pass.
        If IsNumeric(s_BUF) And s_BUF.Length = 3 Then
            s_YYYY = TextBox3.Text.Trim
            If IsNumeric(s_YYYY) And s_YYYY.Length = 4 Then
                s_MM = TextBox4.Text.Trim
                If IsNumeric(s_MM) And s_MM.Length < 3 Then
                    'OK
                Else
                    l_ERR = True
                End If
            Else
                l_ERR = True
            End If
        Else
            l_ERR = True
        End If

        If l_ERR Then
            MsgBox("Недопустимые значения кода формы или даты начала эксплуатации", MsgBoxStyle.Critical, "ОШИБКА !!!")
            Exit Sub
        End If

        ' A code and period that already exist stop the process before the grid is built, so
        ' Button1 stays in whatever state it had.
        If Form_Found(STAT.g_A_Form, s_BUF, s_YYYY, s_MM) Then
            MsgBox("Форма с заданной датой начала эксплуатации уже существует !!!", _
                   MsgBoxStyle.Critical, "Редактирование параметров запрещено !!!")
            Exit Sub
        Else
            DataGrid_Load()
        End If
    End Sub

    'заполнение таблицы
    Private Function DataGrid_Load() As Boolean
        Dim l_ERR As Boolean = False

        Dim So As System.Windows.Forms.DataGridViewTextBoxColumn
        Dim Ro As System.Windows.Forms.DataGridViewRow

        With DataGrid_View

            ' Columns and rows are cleared first, so leaving the periodicity box again rebuilds
            ' the grid instead of appending another 99 rows.
            .ColumnCount = 0
            If .RowCount > 0 Then
                .RowCount = 0
            End If
            .Refresh()
            So = New DataGridViewTextBoxColumn
            So.SortMode = DataGridViewColumnSortMode.NotSortable
            So.Width = 55
            So.HeaderText = "строк"
            .Columns.Add(So)
            So = New DataGridViewTextBoxColumn
            So.SortMode = DataGridViewColumnSortMode.NotSortable
            So.Width = 55
            So.HeaderText = "граф"
            .Columns.Add(So)

            ' There is one grid row per possible section, 1 to 99. Column 0 holds the row count
            ' and column 1 the column count.
            For nr As Integer = 1 To 99
                Ro = New DataGridViewRow
                With Ro
                    ' Single-digit numbers get an extra space so their labels line up with
                    ' two-digit ones: "раздел  5" next to "раздел 12".
                    If nr > 9 Then
                        .HeaderCell.Value = "раздел " & CStr(nr)
                    Else
                        .HeaderCell.Value = "раздел  " & CStr(nr)
                    End If
                End With
                .Rows.Add(Ro)
            Next

            Button1.Enabled = True
            .Visible = True
            .Focus()

        End With

        ' l_ERR is never changed after it is set to False, so the function returns False.
        DataGrid_Load = l_ERR

    End Function

    'проверка введенных данных в таблице
    Private Sub DataGrid_View_CellValidating(sender As Object, e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles DataGrid_View.CellValidating
        ' Empty or missing cells are allowed, which leaves sections undefined. Non-empty
        ' non-numeric text is rejected and the cell keeps focus.
        If Not IsNumeric(e.FormattedValue) And Not IsNothing(e.FormattedValue) Then
            If e.FormattedValue.ToString.Length > 0 Then
                MsgBox("Нечисловое данное !!!", MsgBoxStyle.Critical, "ОШИБКА !!!")
                e.Cancel = True
            End If
        Else
            If IsNumeric(e.FormattedValue) Then
                ' Only text exactly equal to "0" is rejected here.
                If e.FormattedValue.ToString = "0" Then
                    MsgBox("Число должно быть больше 0  !!!", MsgBoxStyle.Critical, "ОШИБКА !!!")
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As System.EventArgs) Handles Button1.Click
        Dim l_ERR As Boolean = False

        Dim rr, cc, r As Integer 'r- row
        Dim Ro As DataGridViewRow
        Dim s_NN, s_CC, s_SS As String
        Dim s_DIR As String
        Dim s_FILE As String
        Dim s_FORM_CNF As String
        Dim s_YYYY, s_MM As String
        Dim s_BUF As String

        With DataGrid_View

            s_FORM_CNF = F_Dir(STAT.g_A_CNF, "FORM")
            s_NN = TextBox2.Text.Trim 'код
            s_YYYY = TextBox3.Text.Trim 'год
            ' The month used for paths goes through N_Char, while Form_Found below receives the
            ' raw trimmed text and converts it itself.
            s_MM = N_Char(CInt(TextBox4.Text.Trim)) 'месяц
            ' The duplicate check is repeated because the header boxes can be edited after the
            ' grid is built.
            If Form_Found(STAT.g_A_Form, s_NN, s_YYYY, TextBox4.Text.Trim) Then
                MsgBox("Форма с заданной датой начала эксплуатации уже существует !!!", _
                       MsgBoxStyle.Critical, "Редактирование параметров запрещено !!!")
                Exit Sub
            End If
            ' The folder name is year, underscore, converted month, dot and code, placed under the
            ' FORM entry of STAT.g_A_CNF.
            s_DIR = s_FORM_CNF & "\" & s_YYYY & "_" & s_MM & "." & s_NN
            Try
                Directory.CreateDirectory(s_DIR)
            Catch ex As Exception
                l_ERR = True
                MsgBox("Ошибка при регистрации формы !!!", MsgBoxStyle.Critical)
            End Try

            If Not l_ERR Then

                Ro = .Rows(0)
                s_SS = CStr(Ro.Cells.Item(0).Value)
                s_CC = CStr(Ro.Cells.Item(1).Value)
                ' Section 1 must have both counts above zero. Otherwise nothing is written,
                ' although the folder already exists.
                If Val(s_SS) > 0 And Val(s_CC) > 0 Then
                    For r = 0 To 98
                        Ro = .Rows(r)
                        s_SS = CStr(Ro.Cells.Item(0).Value)
                        s_CC = CStr(Ro.Cells.Item(1).Value)
                        rr = Val(s_SS)
                        cc = Val(s_CC)
                        ' Sections are taken from the top down, and the first row without positive
                        ' counts ends the loop. A section filled below a gap is never written.
                        If rr > 0 And cc > 0 Then
                            ' Build SECTION TEMPLATE is
                            s_FILE = s_DIR & "\" & s_NN & "_" & s_YYYY.Substring(2) & s_MM & "." & N_Char(r + 1) & ".STR"
                            ' For 3 rows and 2 columns the file holds " ;1;2;" as the header line,
                            ' then lines "1", "2" and "3". The file name is the code, the year's
                            ' last two digits, the month, and N_Char of the section number with an
                            ' .STR extension.
                            s_BUF = " ;"
                            For c As Integer = 1 To cc
                                s_BUF &= CStr(c) & ";"
                            Next c
                            s_BUF &= vbNewLine
                            For s As Integer = 1 To rr
                                s_BUF &= CStr(s) & vbNewLine
                            Next s
                            Try
                                File.WriteAllText(s_FILE, s_BUF, System.Text.Encoding.Default)
                            Catch ex As Exception
                                l_ERR = True
                                MsgBox("Ошибка при регистрации формы !!!", MsgBoxStyle.Critical)
                                ' A write failure stops further sections, and files written
                                ' earlier stay in the folder.
                                Exit For
                            End Try
                        Else
                            'размерность раздела не определена !
                            Exit For
                        End If
                    Next r
                Else
                    MsgBox("Не определена размерность раздела !!!", MsgBoxStyle.Critical, "ОШИБКА !!!")
                    l_ERR = True
                End If
            End If

        End With

        ' The description file is written only when the folder and every section were written
        ' without error.
        If Not l_ERR Then
            ' Build TEXT TEMPLATE is
            s_FILE = s_DIR & "\" & s_NN & "_" & s_YYYY.Substring(2) & s_MM & ".TXT"
            ' An empty description becomes "ФОРМА" plus the code. A second line "N_PERIOD" carries
            ' the periodicity text as entered.
            s_BUF = TextBox1.Text.Trim
            If s_BUF.Length = 0 Then
                s_BUF = "ФОРМА " & s_NN
            End If
            s_BUF &= vbNewLine & "N_PERIOD " & TextBox5.Text.Trim & vbNewLine
            Try
                ' The success message is shown only if this last write succeeds. A failure here
                ' leaves the folder and its section files in place.
                File.WriteAllText(s_FILE, s_BUF, System.Text.Encoding.Default)
                MsgBox("Форма зарегистрирована !!!", MsgBoxStyle.Information)
            Catch ex As Exception
                MsgBox("Ошибка при регистрации формы !!!", MsgBoxStyle.Critical)
            End Try
        End If

    End Sub
End Class
