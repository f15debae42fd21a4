' Handles menu commands of the data-entry form for the year, month and form chosen on it. The
' commands work on table files under STAT.g_Dir_Dat, in folders named DAT_ plus the two-digit
' year, the month text and the form part taken from Combo_FFF, with one file per grid row and
' column. Deletion removes the tables of checked rows and recolours the grid, and a separate
' command clears folders nested in the data folder. The Menu_WORD command checks the current row
' and passes its path prefix to STAT_Otchet.F_Otchet; the summary command builds one value column
' per combo entry and renders it through F_TXT_HTM_ as an Excel-styled HTML page. F_ComboFFF fills
' Combo_FFF, which every other command reads, so it must run for the chosen period first.
Option Explicit On
Imports System.IO
Partial Public Class STAT_VV
    Inherits System.Windows.Forms.Form

    '============================= ВВОДНАЯ ФОРМА =============================================================
#Region "МЕНЮ"
    ''' <summary>
    ''' Deletes the table files of every checked grid row, then checks each such row again to decide
    ''' whether the whole report is gone. A report counts as deleted only when none of its table
    ''' files is left afterwards.
    ''' </summary>
    Private Sub menu_Удалить_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_Удалить.Click
        Dim b_ERR As Boolean = False
        Dim s_NAME As String = ""
        Dim s_SRCTBL As String = ""
        Dim i_NUM_OTCHET As Integer = 0
        Dim i_NUM_TAB As Integer = 0
        Dim s_FFF As String = Me.Combo_FFF.Text
        ' The trimmed result of F_Str on the combo text names the folder suffix used in every path
        ' below.
        Dim s_DOG_FILE As String = F_Str(s_FFF, "-", s_NAME).ToString.Trim
        Dim s_REG_FILE As String = s_NAME.Trim
        '
        Dim s As String = Me.Txt_YYYY.Text
        ' Keeps characters 2 and 3 of the year text, so "2023" gives "23"; a year text shorter
        ' than four characters makes Substring throw.
        Dim s_YY As String = s.Substring(2, 2)
        Dim s_MM As String = N_Char(CInt(Me.Txt_MM.Text))

        Dim s_BasPer As String = ""
        Found_BasePer(STAT.g_A_Form, s, s_MM, s_DOG_FILE, s_BasPer)

        ' Row header cells hold the row's file name; columns from 2 on map to file extensions
        ' through N_Char(i_COL - 1), so column 2 uses N_Char(1).
        For i_ROW As Integer = 0 To Me.Data_Grid.RowCount - 1
            Dim v_CODE As Object = Me.Data_Grid.Rows(i_ROW).Cells(0).Value
            ' Cell 0 is the row's check mark; only checked rows are processed.
            If CBool(v_CODE) = True Then
                '
                For i_COL As Integer = 2 To Me.Data_Grid.ColumnCount - 1
                    '
                    s_SRCTBL = STAT.g_Dir_Dat & "\DAT_" & s_YY & s_MM & "." & s_DOG_FILE & "\" & Me.Data_Grid.Rows(i_ROW).HeaderCell.Value & "." & N_Char(i_COL - 1)
                    ' A missing file is passed over without error, so an already empty column does
                    ' not stop the pass.
                    If File.Exists(s_SRCTBL) = True Then
                        Dim v As FileAttributes = File.GetAttributes(s_SRCTBL)
                        ' Read-only files are left in place, so the verification pass below finds
                        ' them and marks the row red.
                        If (v And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then : Continue For : End If ' только на чтение
                        '
                        Try
                            ' If Delete throws, the counter is not incremented and the Catch ends
                            ' the whole pass. Tables deleted before that stay deleted, and the
                            ' error is shown with the counts reached so far.
                            File.Delete(s_SRCTBL) : i_NUM_TAB = i_NUM_TAB + 1
                            ' A cleared, grey cell shows that its table was removed; cell 1 goes
                            ' back to white on black unless the check below turns it red.
                            Me.Data_Grid.Rows(i_ROW).Cells(i_COL).Value = "" : Me.Data_Grid.Rows(i_ROW).Cells(i_COL).Style.BackColor = Color.Gray
                            '
                            Me.Data_Grid.Rows(i_ROW).Cells(1).Style.BackColor = Color.White : Me.Data_Grid.Rows(i_ROW).Cells(1).Style.ForeColor = Color.Black
                        Catch ex As Exception : b_ERR = True
                            ' The message reports the counts reached before the failure, and b_ERR
                            ' also suppresses the summary message at the end.
                            MsgBox(s_SRCTBL & vbNewLine & ex.Message & vbNewLine & "Удалено отчетов = " & CStr(i_NUM_OTCHET) & ", таблиц = " & CStr(i_NUM_TAB), MsgBoxStyle.Critical, "ВНИМАНИЕ !!!")
                            Exit For
                        End Try
                    End If
                    ' Exit For in the Catch already leaves the column loop; this test repeats that
                    ' exit for the flag.
                    If b_ERR = True Then : Exit For : End If
                Next
                ' An error stops the row loop as well, so rows after the failing one are not
                ' touched.
                If b_ERR = True Then : Exit For
                '
                Else
                    ' Second pass over the same paths; finding any file left means the report is
                    ' incomplete.
                    Dim b_DEL_ALL As Boolean = True
                    '
                    For i_COL As Integer = 2 To Me.Data_Grid.ColumnCount - 1
                        '
                        s_SRCTBL = STAT.g_Dir_Dat & "\DAT_" & s_YY & s_MM & "." & s_DOG_FILE & "\" & Me.Data_Grid.Rows(i_ROW).HeaderCell.Value & "." & N_Char(i_COL - 1)
                        ' The first remaining file is enough: cell 1 turns red on white and the
                        ' search stops for this row.
                        If File.Exists(s_SRCTBL) = True Then : b_DEL_ALL = False
                            '
                            Me.Data_Grid.Rows(i_ROW).Cells(1).Style.BackColor = Color.Red : Me.Data_Grid.Rows(i_ROW).Cells(1).Style.ForeColor = Color.White
                            Exit For
                        End If
                        If b_ERR = True Then : Exit For : End If
                    Next
                    '
                    If b_DEL_ALL = True Then : i_NUM_OTCHET = i_NUM_OTCHET + 1 : End If
                End If
                '
            End If
        Next
        '
        If b_ERR = False Then
            ' Counts tables, not checked rows, so checked rows whose files were already absent
            ' also lead to this message, even though their reports are counted.
            If i_NUM_TAB = 0 Then : MsgBox("Не помечена ни одна запись !!!", MsgBoxStyle.Critical)
            Else : MsgBox("Удалено отчетов = " & CStr(i_NUM_OTCHET), MsgBoxStyle.Information, "Количество таблиц = " & CStr(i_NUM_TAB))
            End If
        End If
    End Sub
    '
    Private Sub menu_ПроцентВГруппе_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_ПроцентВГруппе.Click
        F_Percent()
    End Sub
    '
    Private Sub menu_УдалениеАрх_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_УдалениеАрх.Click
        ' Recursively deletes every folder two levels below STAT.g_Dir_Dat, keeping the
        ' first-level folders and any files in them.
        Dim b_DEL As Boolean = False
        Dim s_FAIL As String = ""
        Dim s_PATH As String = STAT.g_Dir_Dat : Dim s As String = Me.Text
        '===============================
        Dim s_AP1() As String = Directory.GetDirectories(s_PATH)
        Dim s_AP2() As String = Nothing
        If s_AP1.Length > 0 Then
            ' The form caption shows the folder being scanned and is restored from s at the end.
            For i_ROW As Integer = 0 To s_AP1.Length - 1
                s_PATH = s_AP1(i_ROW)
                Me.Text = s_PATH
                s_AP2 = Directory.GetDirectories(s_PATH)
                If s_AP2.Length > 0 Then
                    For i As Integer = 0 To s_AP2.Length - 1
                        ' A folder that cannot be deleted is listed and reported after the scan.
                        ' b_DEL becomes True once any deletion succeeds.
                        Try : Directory.Delete(s_AP2(i), True) : b_DEL = True : Catch ex As Exception : s_FAIL = s_FAIL & s_AP2(i) & ": " & ex.Message & vbNewLine : End Try
                    Next
                End If
            Next
        Else : MsgBox(s_PATH, MsgBoxStyle.Information, "Нет данных !!!")
        End If
        '===============================
        If s_FAIL.Length > 0 Then : MsgBox(s_FAIL, MsgBoxStyle.Critical, "ВНИМАНИЕ !!!") : End If
        ' Success is reported if at least one folder went, even when others failed and were listed
        ' above.
        If b_DEL = True Then
            MsgBox("Архивные папки удалены !!!", MsgBoxStyle.Information)
        ElseIf s_FAIL.Length = 0 Then
            ' Also shown after "Нет данных" when the data folder has no subfolders, since nothing
            ' was deleted and nothing failed.
            MsgBox("Архивных папкок не обнаружено !!!", MsgBoxStyle.Information)
        End If
        ' Restores the caption saved before the scan.
        Me.Text = s
    End Sub
    '
    Private Function F_OTCHET_VV() As Boolean
        ' The result stays False on every path; the caller ignores it and the work is done through
        ' messages and STAT_Otchet.F_Otchet.
        F_OTCHET_VV = False
        With Me.Data_Grid
            ' Without a current row there is nothing to report on.
            If IsNothing(.CurrentRow) = True Then : MsgBox("Не выделена строка !!!", MsgBoxStyle.Critical, "ВНИМАНИЕ !!!") : Exit Function : End If
            '
            Dim s As String = ""
            ' Joins the trimmed cells from column 2 on; an empty join means no data at all was
            ' entered in the row.
            For i_COL As Integer = 2 To .ColumnCount - 1
                Dim v_VALUE As String = .CurrentRow.Cells(i_COL).Value
                If IsNothing(v_VALUE) = True Then : v_VALUE = ""
                Else : v_VALUE = v_VALUE.Trim
                End If
                s = s & v_VALUE
                '
            Next
            If s.Length = 0 Then : MsgBox("Не введены данные !!!", MsgBoxStyle.Critical, "ВНИМАНИЕ !!!") : Exit Function : End If
            '
            Dim g As Boolean = True
            ' Every data cell must hold at least two characters after trimming, so "5" fails while
            ' "12" passes; any empty or one-character cell sends the user to run the logical check
            ' first.
            For i_COL As Integer = 2 To .ColumnCount - 1
                Dim v_VALUE As String = .CurrentRow.Cells(i_COL).Value
                If IsNothing(v_VALUE) = True Then : g = False : Exit For
                Else : v_VALUE = v_VALUE.Trim : If v_VALUE.Length <= 1 Then : g = False : Exit For : End If
                End If
            Next
            If g = True Then
                '==============================
                Dim f As Boolean = True
                ' The row header names the report's files, and it becomes the last part of the
                ' path.
                Dim s_DOG As String = .CurrentRow.HeaderCell.Value.ToString.Trim
                Dim s_MM As String = N_Char(CInt(Me.Txt_MM.Text))
                Dim s_YY As String = Me.Txt_YYYY.Text.Substring(2, 2)
                Dim s_FFF As String = Me.Combo_FFF.Text
                Dim s_DOG_FILE As String = F_Str(s_FFF, "-", s).ToString.Trim
                ' The path has no extension; F_Otchet receives the common prefix of the row's
                ' table files.
                s = STAT.g_Dir_Dat & "\" & "DAT_" & s_YY & s_MM & "." & s_DOG_FILE & "\" & s_DOG
                STAT_Otchet.F_Otchet(s)
            Else
                MsgBox("Данные не проверены !!!", MsgBoxStyle.Critical, "ЗАПУСТИТЕ ЛОГИЧЕСКИЙ КОНТРОЛЬ !!!")
            End If
        End With
    End Function
    '
    Private Sub Menu_WORD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_WORD.Click
        F_OTCHET_VV()
    End Sub
    '
    Private Function F_TXT_HTM_(ByVal a_SPR(,) As Object, _
                               ByVal a_Reg() As Object, _
                               ByVal s_YYYY As String, ByVal s_MM As String) As String
        ' Builds the whole Excel-styled HTML page as one string: a title row, a header row, then
        ' one row per unit from a_SPR. Row 0 of a_SPR holds headers, rows 1 to a_Reg.Length hold
        ' units, column 0 the code, column 1 the name and columns 2 on one value per form.
        Dim b As Boolean = False
        Dim i_COL_MAX_SPR As Integer = a_Reg.Length
        ' Last column index of a_SPR; with three combo entries it is 4, so columns 2, 3 and 4 hold
        ' form values.
        Dim i_COL_MAX As Integer = Me.Combo_FFF.Items.Count + 1
        '
        Dim s As String : Dim s_FOOTER As String
        '
        s = "<html xmlns:o='urn:schemas-microsoft-com:office:office'" & vbNewLine & _
"xmlns:x='urn:schemas-microsoft-com:office:excel'" & vbNewLine & _
"xmlns='http://www.w3.org/TR/REC-html40'>" & vbNewLine & _
"<head>" & vbNewLine & _
"<meta http-equiv=Content-Type content='text/html; charset=windows-1251'>" & vbNewLine & _
"<meta name=ProgId content=Excel.Sheet>" & vbNewLine & _
"<meta name=Generator content='Microsoft Excel 12'>" & vbNewLine & _
"<link rel=File-List href='Лист%20Microsoft%20Office%20Excel.files/filelist.xml'>" & vbNewLine & _
"<style id='Лист Microsoft Office Excel_9907_Styles'>" & vbNewLine & _
"<!--table" & vbNewLine & _
"{mso-displayed-decimal-separator:'\,';" & vbNewLine & _
"mso-displayed-thousand-separator:' ';}" & vbNewLine & _
".xl159907" & vbNewLine & _
"{padding-top:1px;" & vbNewLine & _
"padding-right:1px;" & vbNewLine & _
"padding-left:1px;" & vbNewLine & _
"mso-ignore:padding;" & vbNewLine & _
"color:black;" & vbNewLine & _
"font-size:11.0pt;" & vbNewLine & _
"font-weight:400;" & vbNewLine & _
"font-style:normal;" & vbNewLine & _
"text-decoration:none;" & vbNewLine & _
"font-family:Calibri, sans-serif;" & vbNewLine & _
"mso-font-charset:204;" & vbNewLine & _
"mso-number-format:General;" & vbNewLine & _
"text-align:general;" & vbNewLine & _
"vertical-align:bottom;" & vbNewLine & _
"mso-background-source:auto;" & vbNewLine & _
"mso-pattern:auto;" & vbNewLine & _
"white-space:nowrap;}" & vbNewLine & _
".xl639907" & vbNewLine & _
"{padding-top:1px;" & vbNewLine & _
"padding-right:1px;" & vbNewLine & _
"padding-left:1px;" & vbNewLine & _
"mso-ignore:padding;" & vbNewLine & _
"color:black;" & vbNewLine & _
"font-size:11.0pt;" & vbNewLine & _
"font-weight:700;" & vbNewLine & _
"font-style:normal;" & vbNewLine & _
"text-decoration:none;" & vbNewLine & _
"font-family:Calibri, sans-serif;" & vbNewLine & _
"mso-font-charset:204;" & vbNewLine & _
"mso-number-format:General;" & vbNewLine & _
"text-align:general;" & vbNewLine & _
"vertical-align:bottom;" & vbNewLine & _
"mso-background-source:auto;" & vbNewLine & _
"mso-pattern:auto;" & vbNewLine & _
"white-space:nowrap;}" & vbNewLine & _
".xl649907" & vbNewLine & _
"{padding-top:1px;" & vbNewLine & _
"padding-right:1px;" & vbNewLine & _
"padding-left:1px;" & vbNewLine & _
"mso-ignore:padding;" & vbNewLine & _
"color:black;" & vbNewLine & _
"font-size:11.0pt;" & vbNewLine & _
"font-weight:400;" & vbNewLine & _
"font-style:normal;" & vbNewLine & _
"text-decoration:none;" & vbNewLine & _
"font-family:Calibri, sans-serif;" & vbNewLine & _
"mso-font-charset:204;" & vbNewLine & _
"mso-number-format:General;" & vbNewLine & _
"text-align:center;" & vbNewLine & _
"vertical-align:bottom;" & vbNewLine & _
"border-top:none;" & vbNewLine & _
"border-right:.5pt solid windowtext;" & vbNewLine & _
"border-bottom:.5pt solid windowtext;" & vbNewLine & _
"border-left:.5pt solid windowtext;" & vbNewLine & _
"mso-background-source:auto;" & vbNewLine & _
"mso-pattern:auto;" & vbNewLine & _
"white-space:nowrap;}" & vbNewLine & _
".xl659907" & vbNewLine & _
"{padding-top:1px;" & vbNewLine & _
"padding-right:1px;" & vbNewLine & _
"padding-left:1px;" & vbNewLine & _
"mso-ignore:padding;" & vbNewLine & _
"color:black;" & vbNewLine & _
"font-size:11.0pt;" & vbNewLine & _
"font-weight:400;" & vbNewLine & _
"font-style:normal;" & vbNewLine & _
"text-decoration:none;" & vbNewLine & _
"font-family:Calibri, sans-serif;" & vbNewLine & _
"mso-font-charset:204;" & vbNewLine & _
"mso-number-format:General;" & vbNewLine & _
"text-align:left;" & vbNewLine & _
"vertical-align:bottom;" & vbNewLine & _
"border-top:none;" & vbNewLine & _
"border-right:.5pt solid windowtext;" & vbNewLine & _
"border-bottom:.5pt solid windowtext;" & vbNewLine & _
"border-left:.5pt solid windowtext;" & vbNewLine & _
"mso-background-source:auto;" & vbNewLine & _
"mso-pattern:auto;" & vbNewLine & _
"white-space:nowrap;}" & vbNewLine & _
".xl669907" & vbNewLine & _
"{padding-top:1px;" & vbNewLine & _
"padding-right:1px;" & vbNewLine & _
"padding-left:1px;" & vbNewLine & _
"mso-ignore:padding;" & vbNewLine & _
"color:black;" & vbNewLine & _
"font-size:11.0pt;" & vbNewLine & _
"font-weight:700;" & vbNewLine & _
"font-style:normal;" & vbNewLine & _
"text-decoration:none;" & vbNewLine & _
"font-family:Calibri, sans-serif;" & vbNewLine & _
"mso-font-charset:204;" & vbNewLine & _
"mso-number-format:General;" & vbNewLine & _
"text-align:general;" & vbNewLine & _
"vertical-align:bottom;" & vbNewLine & _
"border:.5pt solid windowtext;" & vbNewLine & _
"mso-background-source:auto;" & vbNewLine & _
"mso-pattern:auto;" & vbNewLine & _
"white-space:nowrap;}" & vbNewLine & _
".xl679907" & vbNewLine & _
"{padding-top:1px;" & vbNewLine & _
"padding-right:1px;" & vbNewLine & _
"padding-left:1px;" & vbNewLine & _
"mso-ignore:padding;" & vbNewLine & _
"color:black;" & vbNewLine & _
"font-size:11.0pt;" & vbNewLine & _
"font-weight:700;" & vbNewLine & _
"font-style:normal;" & vbNewLine & _
"text-decoration:none;" & vbNewLine & _
"font-family:Calibri, sans-serif;" & vbNewLine & _
"mso-font-charset:204;" & vbNewLine & _
"mso-number-format:General;" & vbNewLine & _
"text-align:center;" & vbNewLine & _
"vertical-align:bottom;" & vbNewLine & _
"border:.5pt solid windowtext;" & vbNewLine & _
"mso-background-source:auto;" & vbNewLine & _
"mso-pattern:auto;" & vbNewLine & _
"white-space:nowrap;}" & vbNewLine & _
"-->" & vbNewLine & _
"</style>" & vbNewLine & _
"</head>" & vbNewLine & _
"<body>" & vbNewLine & _
"<div id='Лист Microsoft Office Excel_9907' align=center x:publishsource='Excel'>" & vbNewLine & _
"<table border=0 cellpadding=0 cellspacing=0 style='border-collapse:" & vbNewLine & _
"collapse;table-layout:fixed;width:261pt'>" & vbNewLine & _
"<col width=64 style='width:48pt'>" & vbNewLine & _
"<col width=220 style='mso-width-source:userset;mso-width-alt:8045;width:165pt'>" & vbNewLine
        '
        For i As Integer = 1 To i_COL_MAX
            ' Adds i_COL_MAX narrow columns after the two fixed ones; with three forms that is 4
            ' extra column definitions for 3 value columns.
            s = s & "<col width=64 style='width:48pt'>" & vbNewLine
        Next
        ' The title cell shows the year field text and the month text, and the next cell stamps
        ' the build time.
        s = s & "<tr height=20 style='height:15.0pt'>" & vbNewLine & _
                "<td height=20 class=xl639907 width=64 style='height:15.0pt;width:48pt'>" & Me.Txt_YYYY.Text & " " & s_MM & "</td>" & vbNewLine & _
                "<td class=xl159907 width=220 style='width:165pt'>СПРАВКА (" & Now.ToString & ")</td>" & vbNewLine
        For i As Integer = 1 To i_COL_MAX
            s = s & "<td class=xl159907 width=64 style='width:48pt'></td>" & vbNewLine
        Next
        s = s & "</tr>" & vbNewLine
        ' s_HEADER is left open; the loop below appends one bold centred cell per form before the
        ' row is closed.
        Dim s_HEADER As String = "<tr height=20 style='height:15.0pt'>" & vbNewLine & _
                            "<td height=20 class=xl669907 style='height:15.0pt'>код</td>" & vbNewLine & _
                            "<td class=xl669907 style='border-left:none'>наименование подразделения</td>" & vbNewLine
        s = s & s_HEADER & vbNewLine
        '
        Dim s_TABL As String : Dim s_FFF As String = "<td class=xl679907 style='border-left:none'>раздел</td>"
        ' Header text for each form comes from row 0 of a_SPR, filled by the caller as "Ф." plus
        ' the form part.
        For i As Integer = 2 To i_COL_MAX
            Dim s_DOGOVOR As String = a_SPR(0, i)
            '
            s_TABL = s_FFF.Replace("раздел", s_DOGOVOR) : s = s & s_TABL & vbNewLine
        Next
        s = s & "</tr>" & vbNewLine
        '
        Dim s_BODY As String = "<td height=20 class=xl659907 style='height:15.0pt'>КОД</td>" & vbNewLine & _
                                "<td class=xl659907 style='border-left:none'>НАИМ</td>" & vbNewLine
        ' One table row per unit; the loop count comes from a_Reg while the cells are read from
        ' a_SPR, so a_SPR must have at least a_Reg.Length data rows.
        For i As Integer = 1 To i_COL_MAX_SPR
            Dim s_CODE As String : Dim s_NAIM As String
            s_CODE = "" & a_SPR(i, 0) : s_NAIM = "" & a_SPR(i, 1)
            ' Placeholders are swapped by text replacement; the code is inserted first, then the
            ' name.
            s_TABL = s_BODY.Replace(">КОД<", ">" & s_CODE & "<") : s_TABL = s_TABL.Replace(">НАИМ<", ">" & s_NAIM & "<")
            s_TABL = "<tr height=20 style='height:15.0pt'>" & s_TABL
            '
            For j As Integer = 2 To i_COL_MAX
                ' Values are concatenated as they are, so a Nothing cell gives an empty cell.
                s_TABL = s_TABL & "<td class=xl649907 style='border-left:none'>" & a_SPR(i, j) & "</td>" & vbNewLine
            Next
            '
            s_TABL = s_TABL & "</tr>"
            s = s & s_TABL
        Next
        '
        s_FOOTER = "</table>" & vbNewLine & _
                    "</div>" & vbNewLine & _
                    "</body>" & vbNewLine & _
                    "</html>"
        s = s & s_FOOTER
        ' The caller writes this string to a file and opens it.
        Return s
    End Function
    '
    Private Sub Menu_Spr_YYYYMM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_Spr_YYYYMM.Click
        ' Builds a summary table with one row per unit and one column per form in Combo_FFF, then
        ' writes it as an HTML file in the EXPORT folder and opens it in Internet Explorer.
        Dim a_FORM() As Object = Nothing : Dim a_FF_SPR() As Object = Nothing
        Dim a_SPR(,) As Object = Nothing : Dim a_SPR_I(,) As Object = Nothing
        Dim a_HTM() As String = Nothing
        '
        Dim b_ERR As Boolean = False : Dim b_VV As Boolean = False
        Dim i, j, k As Integer
        Dim v As Object = Nothing
        Dim s_FFF_VV, s_FFF, s_DOG, s_DOG_FILE, s_FILE_OTCHET, s_VV As String
        Dim s_TEXT As String = Me.Text
        '
        Dim s_REG As String = ""
        Dim s_ANALIS As String = ""
        Dim s_NAME As String : Dim s_BasPer As String
        '
        Dim s_YY As String : Dim s_MM As String
        Dim s_POL_YYYY As String = ""
        Dim s As String = Me.Txt_YYYY.Text
        s_YY = s.Substring(2, 2)
        s_MM = N_Char(CInt(Me.Txt_MM.Text))
        '======================================================================================
        a_FF_SPR = Nothing : a_FORM = Nothing
        ' a_FORM receives the unit list; each entry supplies a code at index 0 and a name at index
        ' 1.
        VV_A_Reg(a_FORM, s_REG, s_POL_YYYY)
        ' Row 0 holds headers and rows 1 to a_FORM.Length hold units; columns 0 and 1 are code and
        ' name and columns 2 to Count + 1 the forms, so combo entry i lands in column i + 2.
        ReDim a_SPR(a_FORM.Length, Me.Combo_FFF.Items.Count + 1)
        a_SPR(0, 0) = "код" : a_SPR(0, 1) = "наименование"
        '
        Me.Progress_Bar.Minimum = 0 : Me.Progress_Bar.Maximum = a_FORM.Length
        '
        For i = 0 To Me.Combo_FFF.Items.Count - 1
            '
            s_FFF = Me.Combo_FFF.Items(i) : s_DOG_FILE = F_Str(s_FFF, "-", s_ANALIS).ToString.Trim : a_SPR(0, i + 2) = "Ф." & s_DOG_FILE
            ' The other part returned by F_Str goes to the caption while that form is processed.
            s_VV = s_ANALIS.Trim
            '
            s_BasPer = "" : Found_BasePer(STAT.g_A_Form, s, s_MM, s_DOG_FILE, s_BasPer)
            ' a_FF_SPR is rebuilt for each form from its base period, found just before, before
            ' F_SPR_I reads it.
            VV_A_RR(a_FF_SPR, STAT.g_A_Form, s_DOG_FILE, s_BasPer)
            b_VV = F_PR_OldDD(s, s_MM)
            '
            Me.Text = s_VV : a_SPR_I = Nothing
            ' a_SPR_I is cleared first so F_SPR_I fills it for this form only; its rows follow
            ' a_FORM order with the value in column 1.
            F_SPR_I(a_FORM, a_SPR_I, s_DOG_FILE, a_FF_SPR)
            '
            For k = 1 To a_FORM.Length
                ' Code and name are rewritten for every form, giving the same values each time
                ' because a_FORM does not change in the loop.
                a_SPR(k, 0) = a_FORM(k - 1)(0) : a_SPR(k, 1) = a_FORM(k - 1)(1)
                ' Unit k - 1 of a_SPR_I goes to data row k, since row 0 of a_SPR holds headers.
                a_SPR(k, i + 2) = a_SPR_I(k - 1, 1)
            Next
        Next
        '
        s_DOG = F_TXT_HTM_(a_SPR, a_FORM, s, s_MM)
        '
        s_FILE_OTCHET = F_Dir(STAT.g_A_CNF, "EXPORT") & "\" & "SPR_" & s & s_MM & ".HTM"
        ' Any failure in writing or opening the page is shown in a message. The caption is
        ' still restored below.
        Try
            ' The file is written with Encoding.Default while the page's meta tag names
            ' windows-1251; Cyrillic text displays correctly when the two agree.
            File.WriteAllText(s_FILE_OTCHET, s_DOG, System.Text.Encoding.Default)
            '
            v = GetObject("", "InternetExplorer.application")
            v.navigate(s_FILE_OTCHET)
            If Not v.Visible = True Then : v.Visible = True : End If
        Catch ex As Exception
            MsgBox(s_FILE_OTCHET & vbNewLine & ex.Message, MsgBoxStyle.Critical, "ВНИМАНИЕ !!!")
        End Try
        ' Restores the caption changed inside the form loop.
        Me.Text = s_TEXT
    End Sub
    '
#End Region
    '
    Public Function F_ComboFFF(ByVal a_Form() As Object, ByVal s_YYYY As String, ByVal s_MM As String) As Boolean
        '
        Dim i As Integer
        ' Fills Combo_FFF with the entries that In_Period_VV adds for the given year and month,
        ' sorted. Returns True only when nothing was added and the combo is left empty; otherwise
        ' it ends without Return and gives False.
        Dim s_ANALIS As String = ""
        '
        Dim s_COD As String = ""
        Dim s_POSLED As String = ""
        Dim s_PER_YYYYMM As String : Dim s_PER_YYYY As String
        '
        Dim a_COD() As String = Nothing : Dim a_PER() As String = Nothing
        Dim a_FFF() As String
        Dim a_FFF_LOAD() As String = Nothing
        '
        Dim k_MM As Integer = CInt(s_MM)
        '
        For i = 0 To a_Form.GetUpperBound(0)
            ' Entries are taken only for a four-character year and a base period not after the
            ' year and month text; when the stored period is text this is a string comparison,
            ' correct for equal-width values such as "202305" <= "202311".
            If s_YYYY.Length = 4 And a_Form(i)(STAT.i_FORM_BASE_PER) <= s_YYYY & s_MM Then
                s_COD = a_Form(i)(STAT.i_FORM_COD)
                If Is_Not_Stop(s_COD, a_Form(i)(STAT.i_FORM_BASE_PER)) = True AndAlso _
                    A_ScanS(a_COD, s_COD) = -1 Then
                    a_PER = Nothing : Dim k As Integer
                    For k = 0 To a_Form.GetUpperBound(0)
                        ' Collects every base period of this code that is not after the target
                        ' month.
                        If a_Form(k)(STAT.i_FORM_COD) = s_COD And _
                            a_Form(k)(STAT.i_FORM_BASE_PER) <= s_YYYY & s_MM Then : A_AddS(a_PER, a_Form(k)(STAT.i_FORM_BASE_PER))
                        End If
                    Next
                    '
                    If IsNothing(a_PER) = False Then : Array.Sort(a_PER)
                        ' After sorting, the last element is the latest applicable base period for
                        ' the code.
                        s_POSLED = a_PER(a_PER.Length - 1)
                        ' In_Period_VV decides, from the code, that period, the month number and
                        ' the entry's name, what, if anything, is added to a_FFF_LOAD.
                        In_Period_VV(a_FFF_LOAD, s_COD, s_POSLED, k_MM, a_Form(i)(STAT.i_FORM_NAME))
                    End If
                End If
            End If
        Next
        '
        With Me.Combo_FFF : .Items.Clear()
            '
            If IsNothing(a_FFF_LOAD) = True Then
                ' The combo has just been cleared, so it stays empty in this case.
                Return True
            Else
                ' The list is sorted as text before display, so combo order is alphabetical, not
                ' the order of a_Form.
                Array.Sort(a_FFF_LOAD)
                For i = 0 To a_FFF_LOAD.GetUpperBound(0)
                    .Items.Add(a_FFF_LOAD(i))
                Next
            End If
        End With
    End Function
    '
End Class
