' Handles the summation menus, data loading, per-unit export, printing and mailing of the STAT_VV
' form, all driven by the shared STAT settings (g_A_CNF, g_a_Summ, g_A_Reg, g_Mail) and by period
' folders named DAT_<yy><mm>.<form>. V_A_Summ switches menus from the summation list and config
' flags, and Menu_SummV_Click picks a summation list and hands it on together with the period and
' form. Summ_VV resolves the base period and data folder, and Summ_VV_I loads section files per
' unit code into per-section tables. Export____Reg_ writes a unit's sections into
' <code>_<form>_<yy><mm>.TXT, which Mail_OUT later sends to the addresses F_A_Mail collects.
' F_SPR_I rates each unit's sections, and Menu_Print_Click turns the grid into SPR.htm.
Imports System.IO.Directory

Partial Public Class STAT_VV
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works only through menu state. With no summation list, the summation and string-input menus
    ''' are disabled. With a single list of one entry, the folder list a(0)(1) decides: one folder
    ''' disables summation, more enables the archive menu. With several lists, config flags decide.
    ''' Only Menu_Arch is ever switched on here, so any menu not touched keeps its earlier state.
    ''' </summary>
    Private Function V_A_Summ(ByVal a_CNF() As Object) As Boolean

        Dim a() As Object
        Dim s_Dir() As String

        If IsNothing(STAT.g_a_Summ) Then

            Menu_S.Enabled = False
            Menu_Summ.Enabled = False
            Menu_VVOD_Str.Enabled = False

        ElseIf STAT.g_a_Summ.Length = 1 Then
            a = STAT.g_a_Summ(0)

            If a.Length = 1 Then
                'Если не указан раздел - сворачиваем разворачивание
                s_Dir = a(0)(1)
                If s_Dir.Length = 1 Then
                    'Только НАЧАЛЬНЫЕ ДАННЫЕ 
                    Menu_S.Enabled = False
                    Menu_Summ.Enabled = False

                Else
                    'Только АРХИВ 
                    Menu_Arch.Enabled = True

                End If

            End If

        Else

            If V_Not_Arch(a_CNF) Then
                Menu_Arch.Enabled = False
            Else
                Menu_Arch.Enabled = True
            End If

            If V_Not_Summ(a_CNF) Then
                Menu_Summ.Enabled = False
                Menu_S.Enabled = False
            End If

        End If

    End Function
    ''' <summary>
    ''' True when the config holds either NOT_ARCH or NO_ARCH; otherwise the unassigned result stays
    ''' False.
    ''' </summary>
    Private Function V_Not_Arch(ByVal a_CNF() As Object) As Boolean

        If V_Found_(a_CNF, "NOT_ARCH") Then
            V_Not_Arch = True

        ElseIf V_Found_(a_CNF, "NO_ARCH") Then
            V_Not_Arch = True
        End If

    End Function
    ''' <summary>
    ''' Returns True, after telling the user, when the form has no catalogued base period for this
    ''' year, month and form; otherwise it returns whatever Summ_VV_ returns for the period folder.
    ''' </summary>
    Private Function Summ_VV(ByVal aa_Summ() As Object, ByVal s_YY As String,
                ByVal s_MM As String, ByVal s_FFF As String) As Boolean

        Dim b_F_A_RR_Summ As Boolean
        Dim s As String : s = ""
        Dim a_RR() As Object
        Dim s_DD As String


        ' s must start empty, because an empty s after the lookup is what marks a missing base
        ' period.
        Found_BasePer(STAT.g_A_Form, s_YY, s_MM, s_FFF, s)
        '-- перекодируем базовый период
        If s.Length = 0 Then
            MsgBox("Форма некаталогизирована для данного отчетного периода !!!",
                    MsgBoxStyle.Critical, "ОШИБКА !!!")

            Summ_VV = True
            Exit Function
        End If

        a_RR = Nothing

        ' a_RR starts as Nothing so that only what F_A_RR_Summ fills for this base period is used.
        F_A_RR_Summ(STAT.g_A_Form, a_RR, s_FFF, s)

        ' Keeps the last two year digits: "2013" with month "05" gives the folder DAT_1305.<form>.
        s_YY = s_YY.Substring(2)
        s_DD = STAT.g_Dir_Dat & "\DAT_" & s_YY & s_MM & "." & s_FFF

        b_F_A_RR_Summ = False

        Summ_VV = Summ_VV_(aa_Summ, a_RR, s_DD, s_FFF, b_F_A_RR_Summ)
    End Function
    ''' <summary>
    ''' Gathers the section files &lt;ss&gt;.&lt;N&gt; for N from 1 to 99 into one text, putting a
    ''' header line before each section that yields a line starting with a digit. Returns that text,
    ''' or "" when no section qualified or the write failed. With b_Inf it also writes
    ''' &lt;code&gt;_&lt;form&gt;_&lt;yy&gt;&lt;mm&gt;.TXT, the file Mail_OUT attaches.
    ''' </summary>
    Private Function Export____Reg_(ByVal ss As String, ByVal s_FFF As String,
                    ByVal s_YY As String, ByVal s_MM As String,
                    ByVal s_Cod As String, ByVal b_Inf As Boolean) As String

        Dim b_Insert As Boolean
        Dim I_Str As Integer
        Dim s_Str As String
        Dim s_Str_DD As String
        Dim s_Dir_Exp As String
        Dim s_Err As String
        Dim s_N As String
        Dim s_N_ALL As String

        s_N_ALL = ""

        For I_Str = 1 To 99
            s_N = N_Char(I_Str)

            s_Str_DD = ss & "." & s_N

            If System.IO.File.Exists(s_Str_DD) Then

                s_Str = System.IO.File.ReadAllText(s_Str_DD).Trim

                If s_Str.Length > 0 Then
                    ' The trailing CRLF gives the last line the separator F_Str is asked to split
                    ' on.
                    s_Str = s_Str & vbCrLf

                    b_Insert = False

                    ' Pieces are taken through F_Str until one starts with a digit; the loop ends
                    ' without inserting when F_Str yields a blank piece.
                    Do
                        s_Err = F_Str(s_Str, vbCrLf, s_Str)

                        s_Err = s_Err.Trim

                        If s_Err.Length = 0 Then Exit Do

                        If IsNumeric(s_Err.Substring(0, 1)) Then
                            ' For form "101", year "13", month "05" and code "45" the header reads
                            ' "! 0000 101 <N> 13 05 45", followed by the digit line and what
                            ' remains in s_Str.
                            s_Str = "! 0000 " & s_FFF & " " & s_N & " " & s_YY & " " & s_MM & " " & s_Cod & vbCrLf &
                                    s_Err & vbCrLf & s_Str

                            b_Insert = True

                            Exit Do
                        End If
                    Loop

                    If b_Insert Then
                        s_N_ALL = s_N_ALL & s_Str & vbCrLf
                    End If
                End If

            End If
        Next I_Str

        ' Each inserted section carries the "! 0000" marker, so its absence means nothing usable
        ' was found and the result is "".
        If s_N_ALL.IndexOf("! 0000") >= 0 Then
            '---------------------------------------

            If b_Inf Then
                s_Str_DD = s_Cod & "_" & s_FFF & "_" & s_YY & s_MM & ".TXT"

                ' With no EXPORT folder configured, the file name stays relative to the current
                ' directory.
                s_Dir_Exp = F_Dir(STAT.g_A_CNF, "EXPORT")

                If s_Dir_Exp.Length > 0 Then
                    s_Str_DD = s_Dir_Exp & "\" & s_Str_DD
                End If

                Try
                    System.IO.File.WriteAllText(s_Str_DD, s_N_ALL)

                    If b_Inf Then
                        MsgBox(s_Str_DD, MsgBoxStyle.Information, "Экспорт данных завершен !!!")
                    End If

                Catch ex As Exception
                    ' A failed write returns "", the same result as having nothing to export.
                    MsgBox(s_Str_DD, MsgBoxStyle.Critical, "Ошибка при экспорте данных !!!")

                    s_N_ALL = ""
                End Try

            End If

        Else

            s_N_ALL = ""

        End If

        Export____Reg_ = s_N_ALL

    End Function

    ''' <summary>
    ''' The form code is what F_Str takes from the combo text with "-" as separator, and the month
    ''' goes through N_Char before use.
    ''' </summary>
    Private Sub Menu_SummV_Click(sender As Object, e As EventArgs) Handles Menu_SummV.Click
        Dim s, s_FFF, s_MM, s_YY As String
        Dim b_F1, b_F2 As Boolean

        s = ""

        b_F1 = False : b_F2 = False

        s_FFF = F_Str(Combo_FFF.Text.Trim(), "-", s).ToString.Trim()

        s_YY = Txt_YYYY.Text.Trim()
        s_MM = N_Char(Txt_MM.Text)

        ' aa_Summ belongs to the form, so it is chosen only while still Nothing and reused on
        ' later clicks. When V_Unique_Summ returns False, the global list STAT.g_a_Summ is used
        ' instead.
        If IsNothing(aa_Summ) Then
            s = ""
            b_F2 = STAT_Summ.V_Unique_Summ(aa_Summ, s_FFF, s)

            If Not b_F2 Then
                aa_Summ = STAT.g_a_Summ
            End If
        End If

        b_F1 = VV_Summ(aa_Summ, s_YY, s_MM, s_FFF)

    End Sub
    ''' <summary>
    ''' Scans s_Dir for files named &lt;unit code&gt;.&lt;section&gt; whose two parts both pass
    ''' Is_Digit. Each file whose code is listed in a_Cod and found in STAT.g_A_Reg goes to
    ''' STAT_Summ.Add_DD with the table for its section. At the first file Add_DD reports as a
    ''' format error, it shows a message, stops and returns True. b_Found is set once a file has
    ''' been added.
    ''' </summary>
    Private Function Summ_VV_I(ByRef i_Step As Integer, ByVal s_Summ As String,
            ByVal s_Dir As String,
            ByVal a_Cod() As String, ByRef a_DD() As Object,
            ByRef b_Found As Boolean) As Boolean
        '{ -   F2_Summ   - }
        Dim a(), s As String
        Dim l, n, k As Integer

        Dim aa(,) As Object

        Dim s_R, s_D As String

        Summ_VV_I = False

        a = System.IO.Directory.GetFiles(s_Dir, "*.??")

        For k = 0 To a.GetUpperBound(0)

            s = a(k)
            ' Keeps only the file name, accepting either slash as the separator.
            l = s.LastIndexOfAny("\/".ToCharArray)
            s = s.Substring(l + 1)

            ' The split is at the first dot, so "045.03" gives code "045" and section "03"; a name
            ' starting with a dot is skipped.
            l = s.IndexOf(".")

            If l > 0 Then
                s_R = s.Substring(0, l)
                s_D = s.Substring(l + 1)

                If Is_Digit(s_R) And Is_Digit(s_D) Then
                    l = A_ScanS(a_Cod, s_R)

                    If l >= 0 Then
                        l = A_Scan1(STAT.g_A_Reg, s_R)

                        If l >= 0 Then
                            ' The caption shows the step and the unit name from g_A_Reg as
                            ' progress.
                            Text = (i_Step & " - " &
                                    STAT.g_A_Reg(l)(1) & " ( раздел " & s_D & " )")

                            ' The section text converts implicitly to a number, e.g. "03" becomes
                            ' 3.
                            n = s_D

                            ' Section n fills a_DD(n - 1), with n at most a_DD.GetUpperBound(0).
                            ' With five tables (upper bound 4), sections 1 to 4 fill a_DD(0) to
                            ' a_DD(3), and other sections are ignored.
                            If n >= 1 AndAlso n <= a_DD.GetUpperBound(0) Then

                                aa = a_DD(n - 1)

                                'Поиск
                                Summ_VV_I = STAT_Summ.Add_DD(aa, a(k), s_R, n)
                                '----------------------------------------------------------

                                If Summ_VV_I Then
                                    MsgBox("ФОРМАТНАЯ ОШИБКА !!!", MsgBoxStyle.Critical, s_R & " - раздел " & n)
                                    Summ_VV_I = True
                                    Exit For
                                End If

                                b_Found = True
                            End If

                        End If

                    End If

                End If
            End If

            If Summ_VV_I Then
                Exit For
            End If
        Next k

    End Function
    ''' <summary>
    ''' Appends to a_Mail, through A_AddS, every trimmed value in each config entry's list
    ''' a_CNF(i)(1) that contains "@" after its first character. When no value qualifies, a_Mail is
    ''' left as passed, which Mail_OUT checks for Nothing.
    ''' </summary>
    Private Function F_A_Mail(ByVal a_CNF() As Object, ByRef a_Mail() As String) As Boolean

        Dim I_Str, J_Str As Integer
        Dim a() As String
        Dim s As String
        s = ""

        For I_Str = 0 To a_CNF.Length - 1
            a = a_CNF(I_Str)(1)

            For J_Str = 0 To a.Length - 1

                s = a(J_Str).Trim

                If s.Length > 0 Then
                    If s.IndexOf("@") > 0 Then
                        A_AddS(a_Mail, s)
                    End If
                End If
            Next J_Str

        Next I_Str

    End Function
    ''' <summary>
    ''' Runs only while Button_Str is hidden, otherwise it shows a bare error. It builds a
    ''' spreadsheet-styled HTML page from Data_Grid: a title row with month, year, form and current
    ''' time, a header row, then one row per grid row. The page is written as SPR.htm in the EXPORT
    ''' folder and then opened.
    ''' </summary>
    Private Sub Menu_Print_Click(sender As Object, e As EventArgs) Handles Menu_Print.Click

        Dim s, s_Cod As String
        Dim I_Col, I_Row, Last_Col As Integer
        Dim s_Row, s_T4, s_Col, s_T1, s_T2, s_T3 As String
        Dim s_Dir As String

        Dim b_F1 As Boolean
        b_F1 = False

        If Button_Str.Visible = False Then
            ' Section values sit in cells 2 onward, so 7 grid columns give 5 sections, read from
            ' cells 2 to 6.
            Last_Col = Data_Grid.ColumnCount - 2


            s_T1 = "<html xmlns:o='urn:schemas-microsoft-com:office:office'
xmlns:x='urn:schemas-microsoft-com:office:excel'
xmlns='http://www.w3.org/TR/REC-html40'>
<head>
<meta http-equiv=Content-Type content='text/html; charset=windows-1251'>
<meta name=ProgId content=Excel.Sheet>
<meta name=Generator content='Microsoft Excel 12'>
<link rel=File-List href='Лист%20Microsoft%20Office%20Excel.files/filelist.xml'>
<style id='Лист Microsoft Office Excel_9907_Styles'>
<!--table
{mso-displayed-decimal-separator:'\,';
mso-displayed-thousand-separator:' ';}
.xl159907
{padding-top:1px;
padding-right:1px;
padding-left:1px;
mso-ignore:padding;
color:black;
font-size:11.0pt;
font-weight:400;
font-style:normal;
text-decoration:none;
font-family:Calibri, sans-serif;
mso-font-charset:204;
mso-number-format:General;
text-align:general;
vertical-align:bottom;
mso-background-source:auto;
mso-pattern:auto;
white-space:nowrap;}
.xl639907
{padding-top:1px;
padding-right:1px;
padding-left:1px;
mso-ignore:padding;
color:black;
font-size:11.0pt;
font-weight:700;
font-style:normal;
text-decoration:none;
font-family:Calibri, sans-serif;
mso-font-charset:204;
mso-number-format:General;
text-align:general;
vertical-align:bottom;
mso-background-source:auto;
mso-pattern:auto;
white-space:nowrap;}
.xl649907
{padding-top:1px;
padding-right:1px;
padding-left:1px;
mso-ignore:padding;
color:black;
font-size:11.0pt;
font-weight:400;
font-style:normal;
text-decoration:none;
font-family:Calibri, sans-serif;
mso-font-charset:204;
mso-number-format:General;
text-align:center;
vertical-align:bottom;
border-top:none;
border-right:.5pt solid windowtext;
border-bottom:.5pt solid windowtext;
border-left:.5pt solid windowtext;
mso-background-source:auto;
mso-pattern:auto;
white-space:nowrap;}
.xl659907
{padding-top:1px;
padding-right:1px;
padding-left:1px;
mso-ignore:padding;
color:black;
font-size:11.0pt;
font-weight:400;
font-style:normal;
text-decoration:none;
font-family:Calibri, sans-serif;
mso-font-charset:204;
mso-number-format:General;
text-align:left;
vertical-align:bottom;
border-top:none;
border-right:.5pt solid windowtext;
border-bottom:.5pt solid windowtext;
border-left:.5pt solid windowtext;
mso-background-source:auto;
mso-pattern:auto;
white-space:nowrap;}
.xl669907
{padding-top:1px;
padding-right:1px;
padding-left:1px;
mso-ignore:padding;
color:black;
font-size:11.0pt;
font-weight:700;
font-style:normal;
text-decoration:none;
font-family:Calibri, sans-serif;
mso-font-charset:204;
mso-number-format:General;
text-align:general;
vertical-align:bottom;
border:.5pt solid windowtext;
mso-background-source:auto;
mso-pattern:auto;
white-space:nowrap;}
.xl679907
{padding-top:1px;
padding-right:1px;
padding-left:1px;
mso-ignore:padding;
color:black;
font-size:11.0pt;
font-weight:700;
font-style:normal;
text-decoration:none;
font-family:Calibri, sans-serif;
mso-font-charset:204;
mso-number-format:General;
text-align:center;
vertical-align:bottom;
border:.5pt solid windowtext;
mso-background-source:auto;
mso-pattern:auto;
white-space:nowrap;}
-->
</style>
</head>
<body>
<div id='Лист Microsoft Office Excel_9907' align=center x:publishsource='Excel'>
<table border=0 cellpadding=0 cellspacing=0 style='border-collapse:
collapse;table-layout:fixed;width:261pt'>
<col width=64 style='width:48pt'>
<col width=220 style='mso-width-source:userset;mso-width-alt:8045;width:165pt'>
"

            ' Adds one 48pt column per section after the two fixed columns.
            For I_Col = 1 To Last_Col

                s_T1 = s_T1 &
            "<col width=64 style='width:48pt'>" &
            vbCrLf
            Next I_Col

            s_T1 = s_T1 &
        "<tr height=20 style='height:15.0pt'>
<td height=20 class=xl639907 width=64 style='height:15.0pt;width:48pt'>" &
                Txt_MM.Text & " " & Txt_YYYY.Text &
        "</td>
<td class=xl159907 width=220 style='width:165pt'>" &
                Combo_FFF.Text & " (" &
            Now.ToString &
        ")</td>
"
            ' Empty cells pad the title row to the full table width.
            For I_Col = 1 To Last_Col
                s_T1 = s_T1 &
            "<td class=xl159907 width=64 style='width:48pt'></td>
"
            Next I_Col

            s_T1 = s_T1 &
        "</tr>
"
            'заголовок - начало  (общая часть)
            'по разделу
            s_T4 = "<tr height=20 style='height:15.0pt'>
<td height=20 class=xl669907 style='height:15.0pt'>код</td>
<td class=xl669907 style='border-left:none'>наименование подразделения</td>
"

            s_Col = s_T4

            s_T1 = s_T1 & s_Col & vbCrLf

            s_T2 = "<td class=xl679907 style='border-left:none'>раздел</td>"

            ' The header cells read "раздел 1" to "раздел <Last_Col>", one per section column.
            For I_Col = 1 To Last_Col
                s_T4 = s_T2.Replace("раздел", "раздел " & I_Col)

                s_T1 = s_T1 & s_T4 & vbCrLf
            Next I_Col

            s_T1 = s_T1 & "</tr>" & vbCrLf
            'заголовок - начало
            '-------------------------------------------------------

            'СТРОКИ (HEAD)
            'по регистру
            s_T2 = "<td height=20 class=xl659907 style='height:15.0pt'>1</td>
<td class=xl659907 style='border-left:none'>2</td>
"

            ' Prefixing "" turns an empty header or cell value into "".
            For I_Row = 0 To Data_Grid.RowCount - 1

                s = "" & Data_Grid.Rows(I_Row).HeaderCell.Value
                s_Cod = "" & Data_Grid.Rows(I_Row).Cells(1).Value

                ' The ">1<" and ">2<" placeholders take the row header value and cell 1; ">2<" goes
                ' first, so that a unit coded 2 keeps its code.
                s_Row = s_T2.Replace(">2<", ">" & s_Cod & "<")
                s_Row = s_Row.Replace(">1<", ">" & s & "<")

                s_Row = "<tr height=20 style='height:15.0pt'>" & s_Row

                For I_Col = 1 To Last_Col
                    ' Each section column I_Col takes cell 1 + I_Col, matching the header
                    ' numbering.
                    s_Row = s_Row & "<td class=xl649907 style='border-left:none'>" & Data_Grid.Rows(I_Row).Cells(1 + I_Col).Value & "</td>" & vbCrLf
                Next I_Col

                s_Row = s_Row & "</tr>"

                s_T1 = s_T1 & s_Row

            Next I_Row


            s_T3 = "</table>
</div>
</body>
</html>"

            s_T1 = s_T1 & s_T3

            ' With an empty EXPORT setting, the path begins with "\", which points at the root of
            ' the current drive.
            s_Dir = F_Dir(STAT.g_A_CNF, "EXPORT")

            Try
                ' The meta tag declares windows-1251 while Encoding.Default writes the system ANSI
                ' code page, so the text reads correctly only where that page is 1251. Write
                ' errors are reported, and the page is opened only after a successful write.
                System.IO.File.WriteAllText(s_Dir & "\SPR.htm", s_T1, System.Text.Encoding.Default)
            Catch ex As Exception
                MsgBox(s_Dir & "\SPR.htm" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Ошибка при экспорте данных !!!")
                Exit Sub
            End Try

            IE_Navigate(s_Dir & "\SPR.htm")

        Else
            MsgBox("ОШИБКА !!!")
        End If

    End Sub
    ''' <summary>
    ''' Finds the archive folder numbered one below the value F_SSS_Max gives for the folders under
    ''' s_Dir_Arch whose names start with s_Dir. It looks for names of the form "&lt;s_Dir&gt; -
    ''' &lt;number&gt;". Returns that folder's full path, or "" after a message when either search
    ''' finds nothing.
    ''' </summary>
    Private Function F_Dir_Arch(ByVal s_Dir_Arch As String, ByVal s_Dir As String, ByVal s_FFF As String) As String

        Dim a() As String
        Dim s_K As String
        Dim s_Max As String

        F_Dir_Arch = "" 'Не найдено имя каталога: s_Dir

        a = System.IO.Directory.GetDirectories(s_Dir_Arch, s_Dir & "*")

        If a.Length = 0 Then
            MsgBox("Данные не были заархивированы прежде !!!", MsgBoxStyle.Critical)
            Exit Function
        End If

        'если есть АРХИВ, то --> ищем максимальный  
        s_Max = F_SSS_Max(a)

        ' CInt throws if F_SSS_Max returns non-numeric text; a maximum of "007" passes 6 to
        ' N_Char_ with width argument 3.
        s_K = N_Char_(CInt(s_Max) - 1, 3)

        a = System.IO.Directory.GetDirectories(s_Dir_Arch, s_Dir & " - " & s_K & "*")

        If a.Length = 0 Then
            'Результат: ошибка
            MsgBox("Данные не были заархивированы прежде !!!", MsgBoxStyle.Critical)

            Return "" 'Не созданы
        End If

        ' When several folders match, the first in GetDirectories order is returned.
        F_Dir_Arch = a(0)


    End Function
    ''' <summary>
    ''' Sends the file Export____Reg_ wrote for this code, form and period to all configured
    ''' addresses through the late-bound mail object STAT.g_Mail. Returns True only when opening the
    ''' session or sending failed. It returns False without sending when there is no mail object, no
    ''' EXPORT folder, no export file or no address.
    ''' </summary>
    Private Function Mail_OUT(ByVal s_Txt As String, ByVal s_Reg As String,
        ByVal s_FFF As String, ByVal s_YY As String, ByVal s_MM As String,
        ByVal s_Cod As String) As Boolean


        Dim b_Err As Boolean

        Dim a_Mail() As String
        Dim s_Subj As String
        Dim s_Dir As String

        Dim I_Mail As Integer
        Dim Mail As Object = Nothing
        Dim ItmMail As Object = Nothing


        b_Err = False

        a_Mail = Nothing

        If IsNothing(STAT.g_Mail) Then

            Exit Function
        End If

        'с 15.01.2012  
        s_Dir = F_Dir(STAT.g_A_CNF, "EXPORT")

        If s_Dir.Length > 0 Then

            s_Dir = s_Dir & "\" & s_Cod & "_" & s_FFF & "_" & s_YY & s_MM & ".TXT"

            If Not System.IO.File.Exists(s_Dir) Then
                Exit Function
            End If

            F_A_Mail(STAT.g_A_CNF, a_Mail)

            If IsNothing(a_Mail) Then
                Exit Function
            End If

            Try
                ' A failure to get the MAPI namespace skips sending and is returned as True.
                Mail = STAT.g_Mail.GetNamespace("MAPI")
            Catch ex As Exception
                b_Err = True
            End Try

            If Not b_Err Then
                Try
                    ItmMail = STAT.g_Mail.CreateItem(0)

                    ItmMail.Subject =
                s_Reg & " - данные по форме " & s_FFF & " за отчетный период " & s_YY & s_MM

                    ' Recipients are joined with "; ", so two addresses give "first; second".
                    s_Subj = a_Mail(0)

                    If a_Mail.Length > 1 Then
                        For I_Mail = 1 To a_Mail.Length - 1
                            s_Subj = s_Subj & "; " & a_Mail(I_Mail)
                        Next I_Mail
                    End If

                    ItmMail.To = s_Subj

                    ItmMail.Attachments.Add(s_Dir)

                    ItmMail.Send()

                Catch ex As Exception
                    ' Any failure while building, addressing or sending is shown and returned as
                    ' True.
                    MsgBox(ex.Message, MsgBoxStyle.Critical, "Ошибка при отправке сообщения !!!")
                    b_Err = True
                End Try
                '----------------------------------------------------

                Mail = Nothing
            End If

        End If

        Mail_OUT = b_Err

    End Function
    ''' <summary>
    ''' Fills a_SPR_I with one row per register: column 0 holds the unit code, and column 1 a
    ''' status. The status sums up the files &lt;code&gt;.&lt;N&gt; in
    ''' DAT_&lt;yy&gt;&lt;mm&gt;.&lt;form&gt; under the DAT folder, for N from 1 to a_RR.Length.
    ''' When that folder is missing, every status is "".
    ''' </summary>
    Private Function F_SPR_I(ByVal a_Reg() As Object, ByRef a_SPR_I(,) As Object, ByVal s_FFF As String, ByVal a_RR() As Object) As Boolean

        Dim s_MM As String
        Dim I_Reg, I_RStr, N_RRow, N_Docs As Integer
        Dim s_Reg, s_TmpDir, s_TmpF, s_TmpR, s_Res, s_YY, s_N As String

        Dim b_0, b_Poss, b_Last As Boolean

        F_SPR_I = False

        b_0 = False : b_Poss = False : b_Last = False

        ' Substring(2, 2) needs at least four characters in Txt_YYYY: "2013" gives "13".
        s_YY = Txt_YYYY.Text
        s_YY = s_YY.Substring(2, 2)
        s_MM = N_Char(Txt_MM.Text)

        ' The array is rebuilt on each call, so any earlier content is dropped.
        ReDim a_SPR_I(a_Reg.Length - 1, 1)

        Progress_Bar.Value = 0

        s_TmpDir = F_Dir(STAT.g_A_CNF, "DAT")
        s_TmpDir = s_TmpDir & "\DAT_" & s_YY & s_MM & "." & s_FFF
        '09.07.2013 - проверка существования ВервренДАТ
        If (System.IO.Directory.Exists(s_TmpDir)) Then
            '-------------------------------------------------------------------------------

            For I_Reg = 0 To a_Reg.Length - 1

                ' Progress_Bar.Maximum must be at least a_Reg.Length, or setting Value throws.
                Progress_Bar.Value = I_Reg + 1

                s_Reg = a_Reg(I_Reg)(0)

                s_TmpF = s_TmpDir & "\" & s_Reg & "."
                a_SPR_I(I_Reg, 0) = s_Reg

                s_Res = ""
                ' Per-register state: b_0 stays True while no section file exists, N_Docs counts
                ' found files, b_Poss marks a "??" section and b_Last a missing one.
                b_0 = True : N_Docs = 0 : N_RRow = a_RR.Length : b_Poss = False : b_Last = False

                For I_RStr = 0 To N_RRow - 1

                    s_N = N_Char(I_RStr + 1)

                    s_TmpR = s_TmpF & s_N

                    If System.IO.File.Exists(s_TmpR) Then
                        '----------------------------------
                        '
                        N_Docs = N_Docs + 1

                        b_0 = False

                        s_Res = F_PR(s_FFF, I_RStr + 1, s_YY, s_MM, s_Reg)

                        ' F_PR's text maps to a section status. "" gives "-". "?" or "0" gives "?"
                        ' and stops. "??" or "?0" gives "??". "++" or "+0" gives "+++". Text
                        ' starting with "!" gives "!!!" and stops. Anything else gives "-".
                        If s_Res.Length = 0 Then
                            s_Res = "-"
                        Else
                            If s_Res.Length = 1 And (s_Res = "?" Or s_Res = "0") Then
                                s_Res = "?"
                                Exit For

                            ElseIf s_Res = "??" Or s_Res = "?0" Then
                                s_Res = "??"
                                b_Poss = True

                            ElseIf s_Res = "++" Or s_Res = "+0" Then
                                s_Res = "+++"

                            Else
                                If s_Res.Substring(0, 1) = "!" Then
                                    s_Res = "!!!"
                                    Exit For

                                Else
                                    s_Res = "-"
                                End If
                            End If
                        End If

                        '------------------------------------------------------
                    Else

                        ' A missing file does not stop the scan, so later sections are still
                        ' rated.
                        b_Last = True

                    End If
                    '------------------------------------------------------

                Next I_RStr


                ' Final status: "" when no file existed, else "?" when a file was missing before
                ' any stop, else "?" when a section stopped with "?", else "??" when any section
                ' was "??", otherwise the last section's status. An earlier "??" therefore turns a
                ' later "!!!" into "??". Sections giving "++", "?0", "++" end as "??".
                If b_0 Then
                    s_Res = ""
                Else
                    If b_Last Then
                        s_Res = "?"

                    ElseIf s_Res = "?" Then
                    Else
                        If b_Poss Then
                            s_Res = "??"
                        End If
                    End If

                    If N_RRow <> N_Docs Then
                        'Результат: в регистре не полная форма - Это нормально
                    End If

                End If

                a_SPR_I(I_Reg, 1) = s_Res

            Next I_Reg
            '09.07.2013 - проверка существования ВервренДАТ
        Else
            ' Without the period folder, each unit is listed with an empty status.
            For I_Reg = 0 To a_Reg.Length - 1
                a_SPR_I(I_Reg, 0) = a_Reg(I_Reg)(0)
                a_SPR_I(I_Reg, 1) = ""
            Next I_Reg
        End If
        '------------------------------------------------------------------------------------
        Progress_Bar.Value = 0
    End Function
End Class
