' Archives, restores and compares the data of one form for one month. The data directory is
' STAT.g_Dir_Dat\DAT_ followed by two year characters from Txt_YYYY, N_Char of Txt_MM, a dot and
' the form code taken from Combo_FFF before "-". Archiving first asks F_Dir_ARCH_I for a new
' numbered and timestamped archive folder, then copies each row's files into it. Restoring moves
' the current data into such a folder and moves the highest-numbered archive back in its place.
' Column 0 of Data_Grid holds the per-row check mark that the menu handlers and If_Vibrano read,
' and the row header holds the row's file name stem.
Imports System.IO
Partial Public Class STAT_VV
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds one HTML page from a heading cell with s_FFF_Text and one block per element of aa,
    ''' writes it to the TEMP directory as s_FFF_Text.HTM, and opens it through a late-bound COM
    ''' browser object. Returns True only when starting or driving the browser throws; otherwise it
    ''' keeps the default False.
    ''' </summary>
    Private Function View_Compare(ByVal aa() As String, ByVal a_Reg() As Object, ByVal s_FFF_Text As String) As Boolean

        ' просмотр сравнения  ддддддддддддддддддддддддддддддддддддддддддддддффффффффффффффффффффффффффф

        Dim i, j As Integer
        Dim wdApp As Object = Nothing
        Dim s_File As String
        Dim s_TEXT__, s_FFF As String
        s_FFF = s_FFF_Text
        s_TEXT__ = "<html><head><meta http-equiv='Content-Language' content='ru'>" _
                     & "<meta http-equiv='Content-Type' content='text/html; " _
                     & "charset=windows-1251'><meta name='GENERATOR' content='Microsoft " _
                     & "FrontPage 4.0'><meta name='ProgId' content='FrontPage.Editor.Document'>" _
                     & "<title>СРАВНЕНИЕ ДАННЫХ С АРХИВОМ.</title>" _
                     & "</head><body><div align='left'><table border='1' cellspacing='1'>" _
                     & "<tr><td>" & s_FFF & "</td></tr></table>"

        ' ADD_Compare receives s_TEXT__ ByRef and appends its block in place, so the page grows in
        ' the order of aa and the function's return value is not needed.
        For i = 0 To aa.GetUpperBound(0)
            Call ADD_Compare(aa(i), s_TEXT__)
        Next i

        s_TEXT__ = s_TEXT__ & "</table>" _
                     & "</div>" _
                     & "</body></html>"

        ' The file name comes from the heading text, so characters not allowed in file names make
        ' WriteAllText throw, which the Catch below reports.
        s_File = F_Dir(STAT.g_A_CNF, "TEMP") & "\" & s_FFF_Text & ".HTM"

        Try
            ' A failed write is only reported; navigation is still attempted on the path.
            File.WriteAllText(s_File, s_TEXT__, System.Text.Encoding.Default)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Ошибка записи в файл !!!")
        End Try

        Try

            ' The object is created late-bound, so its members are resolved only at run time, and
            ' any failure lands in the Catch below.
            wdApp = CreateObject("InternetExplorer.application")
            If Not wdApp.Visible Then
                wdApp.Visible = True
            End If

            wdApp.navigate(s_File)

        Catch ex As Exception
            View_Compare = True
            MsgBox("Ошибка при запуске InternetExplorer !!!", MsgBoxStyle.Critical, ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Turns one comparison block into HTML. The header of sss before ":" names a register entry,
    ''' optionally prefixed by a form number and a backslash, with a section after ".". If the entry
    ''' is found in STAT.g_A_Reg, the text is appended to s_TXT as a caption table followed by a
    ''' grid of the block's lines. Output is written both through the ByRef s_TXT and as the return
    ''' value.
    ''' </summary>
    Function ADD_Compare(ByVal sss As String, ByRef s_TXT As String) As String

        Dim aa(), a_Reg() As String
        Dim If_ As Boolean = False
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim c As Integer = 0
        Dim N_DD As String = F_Str(sss, ":", sss)
        Dim s_FFF As String = ""
        Dim s_FF As String = ""
        Dim a_() As String = Nothing
        Dim s_TT As String = "<table border='1' cellspacing='1'>"
        Dim b_() As String = Nothing

        ' сравнить реальность с архивом !

        If N_DD.Length > 0 Then
            N_DD = F_Str(N_DD, ".", s_FF)

            If N_DD.Length > 0 Then

                ' IndexOf > 0 means the backslash must come after at least one character. For
                ' example, "12\345" gives form "12" and number "345", while a leading backslash is
                ' left inside N_DD.
                If N_DD.IndexOf("\") > 0 Then ' если в таблице дается номер формы
                    s_FFF = N_DD.Substring(0, N_DD.IndexOf("\"))
                    N_DD = N_DD.Substring(N_DD.IndexOf("\") + 1)
                End If

                ' A negative index means the number is not in the register, and nothing is
                ' appended for this block.
                i = A_Scan1(STAT.g_A_Reg, N_DD) ' поиск по номеру

                If i >= 0 Then
                    s_TXT = s_TXT & "<table border='1' cellspacing='1'>"
                    If s_FFF.Length > 0 Then ' номер формы
                        s_TXT = s_TXT & "<tr><td> ФОРМА  " & s_FFF & "</td></tr>"
                    End If
                    s_TXT = s_TXT & "<tr><td>" & STAT.g_A_Reg(i)(1) & " - раздел " & s_FF & "</td></tr>"
                    s_TXT = s_TXT & "</table>"
                    ' сравнение txt
                    a_ = Nothing
                    ' Each CRLF-separated line becomes a table row, with its space-separated words
                    ' as cells.
                    Call Txt_Split(a_, sss, vbCrLf)

                    For j = 0 To a_.GetUpperBound(0)

                        b_ = Nothing

                        Call Txt_Split(b_, a_(j), " ")

                        ' The header row is sized from the first line only. If that line has 3
                        ' words, the header is №\№, 1, 2; later lines with more or fewer words
                        ' produce rows of a different width.
                        If j = 0 Then
                            s_TT = s_TT & "<tr>"
                            For c = 0 To b_.GetUpperBound(0)
                                If c = 0 Then
                                    s_TT = s_TT & "<td>№\№</td>"
                                Else
                                    s_TT = s_TT & "<td>" & c & "</td>"
                                End If
                            Next c
                            s_TT = s_TT & "</tr>"
                        End If

                        s_TT = s_TT & "<tr>"

                        For c = 0 To b_.GetUpperBound(0)
                            s_TT = s_TT & "<td>" & b_(c) & "</td>"
                        Next c

                        s_TT = s_TT & "</tr>"
                    Next j

                    s_TT = s_TT & "</table>"

                    s_TXT = s_TXT & s_TT

                    s_TXT = s_TXT & "<tr><td></td></tr>"

                End If

            End If
        End If

        Return s_TXT

    End Function

    ''' <summary>
    ''' Double-clicking column 0 toggles the row's check mark and opens &lt;data dir&gt;\&lt;row
    ''' header&gt;.DOC in a COM application when that file exists. Double-clicking any other column
    ''' opens the STAT_VVOD dialog modally, but only when the row header is not empty.
    ''' </summary>
    Private Sub Data_Grid_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Data_Grid.DoubleClick
        Dim wdApp As Object
        Dim s_FF As String = ""
        Dim s_FFF As String = ""
        Dim s_NNN As String
        Dim s_DIR, s_DIR_FFF As String
        s_NNN = Me.Data_Grid.CurrentRow.HeaderCell.Value
        ' Substring(2, 2) takes the third and fourth characters of the year text, so a year
        ' shorter than four characters throws here.
        s_DIR = STAT.g_Dir_Dat & "\DAT_" & Me.Txt_YYYY.Text.Substring(2, 2) & N_Char(CInt(Me.Txt_MM.Text)) & "." & F_Str(Me.Combo_FFF.Text, "-", s_FF).ToString.Trim
        ' если нажата галочка то запускаем документ , если просто в денные то сообщение на панели
        wdApp = Nothing
        If Me.Data_Grid.CurrentCell.ColumnIndex = 0 Then ' если колонка 1, то надо - ставить галочку
            If CBool(Me.Data_Grid.CurrentRow.Cells(0).Value) = True Then
                Me.Data_Grid.CurrentRow.Cells(0).Value = False
            Else
                Me.Data_Grid.CurrentRow.Cells(0).Value = True
            End If
            ' если существует документ, то его и открывать
            s_DIR_FFF = s_DIR & "\" & s_NNN & ".DOC"
            If File.Exists(s_DIR_FFF) = True Then
                wdApp = CreateObject("Word.Application")
                wdApp.visible = True
                wdApp.Documents.Open(s_DIR_FFF)
                wdApp = Nothing
            End If
        Else
            ' Concatenating with "" turns a Nothing header value into an empty string, so the
            ' Length test below cannot fail on Nothing.
            s_FF = "" & Me.Data_Grid.CurrentRow.HeaderCell.Value
            If s_FF.Length > 0 Then  ' если строка то надо ввести 
                STAT_VVOD.ShowDialog()
            End If
        End If

    End Sub

    Private Sub Menu_Log_Vib_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_Log_Vib.Click
        form_Log_Vib.ShowDialog()
    End Sub

    ''' <summary>
    ''' Returns True when the YYYY and MM values in STAT_WIN.INI under the ARM directory differ from
    ''' the arguments. Returns False when the NOW key is present in STAT.g_A_CNF, when the file is
    ''' missing, or when both values match.
    ''' </summary>
    Public Function F_PR_OldDD(ByVal s_YYYY As String, ByVal s_MM As String) As Boolean

        ' проверка совпадения SLOG и OLDDD
        ' это попытка переместить LOG-файл в архив

        Dim s_file_OLDDD, s_YYYY_OLDDD, s_MM_OLDDD As String

        F_PR_OldDD = False
        s_file_OLDDD = F_Dir(STAT.g_A_CNF, "ARM") & "\STAT_WIN.INI"

        If V_Found_(STAT.g_A_CNF, "NOW") = False Then
            If File.Exists(s_file_OLDDD) = True Then
                ' The text is upper-cased, so the keys are matched regardless of case in the file.
                Dim s_Txt As String = File.ReadAllText(s_file_OLDDD).ToUpper
                Dim s_Ost As String = ""
                s_Txt = F_Str(s_Txt, "YYYY", s_Ost)
                s_Txt = F_Str(s_Ost, "=", s_Ost)
                s_Txt = F_Str(s_Ost, Chr(13) & Chr(10), s_Ost)
                s_YYYY_OLDDD = s_Txt.Trim
                ' MM is searched after a line feed so that the key must begin a line; the search
                ' restarts from the full file text instead of continuing after YYYY.
                s_Txt = F_Str(File.ReadAllText(s_file_OLDDD).ToUpper, vbLf & "MM", s_Ost)
                s_Txt = F_Str(s_Ost, "=", s_Ost)
                s_Txt = F_Str(s_Ost, Chr(13) & Chr(10), s_Ost)
                s_MM_OLDDD = s_Txt.Trim

                ' The comparison is numeric. For example, s_MM "3" against MM=03 gives CInt 3 on
                ' both sides, so they count as equal. Non-numeric values make CInt throw.
                If CInt(s_YYYY) <> CInt(s_YYYY_OLDDD) Or CInt(s_MM) <> CInt(s_MM_OLDDD) Then
                    F_PR_OldDD = True
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Opens the log dialog only when the grid is shown and at least one row in column 0 is
    ''' checked.
    ''' </summary>
    Private Sub Menu_LOG_ALL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_LOG_ALL.Click
        Dim i As Integer = 0
        Dim If_ As Boolean = False

        If Me.Data_Grid.Visible Then
            For i = 0 To Me.Data_Grid.Rows.Count - 1
                If Me.Data_Grid.Rows(i).Cells(0).Value = True Then
                    If_ = True
                    Exit For
                End If
            Next i
            If If_ Then
                Form_LOG_ALL.ShowDialog()
            Else
                MsgBox("Не помечена ни одна запись !!!", MsgBoxStyle.Critical, "Внимание !!!")
            End If

        Else
            MsgBox("Не выбрана форма !!!", MsgBoxStyle.Critical)
        End If

    End Sub

    ''' <summary>
    ''' Returns True when any grid row is checked. When b_Diag is set, V_VV_DD is also called for
    ''' each checked row in order, and the loop stops at the first row for which it returns True.
    ''' The message about no selection appears only when no row is checked and no diagnostic stopped
    ''' the loop. The window caption is saved before the loop and put back after it.
    ''' </summary>
    Function If_Vibrano(ByVal s_File_SLOG As String, ByVal b_Diag As Boolean) As Boolean
        Dim If_ As Boolean = False

        If Me.Data_Grid.Visible Then
            Dim i As Integer
            Dim s_Text As String = Me.Text
            For i = 0 To Me.Data_Grid.Rows.Count - 1
                If Me.Data_Grid.Rows(i).Cells(0).Value Then
                    If_Vibrano = True
                    If b_Diag Then
                        If_ = V_VV_DD(i, s_File_SLOG)
                    End If
                End If
                If If_ Then Exit For
            Next i
            Me.Text = s_Text
            If If_ = False Then
                If If_Vibrano = False Then
                    MsgBox("Не выбрано ни одно подразделение !!!", MsgBoxStyle.Critical)
                End If
            End If
        Else
            MsgBox("Не выбрана форма !!!", MsgBoxStyle.Critical)
        End If
    End Function

    ''' <summary>
    ''' The log view is refreshed only after If_Vibrano confirms a selection and has run the
    ''' diagnostics against the SLOG file.
    ''' </summary>
    Private Sub Menu_Log_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_Log.Click
        Dim If_ As Boolean = True
        Dim S_l As String = F_File_SLOG()
        If If_Vibrano(S_l, If_) Then
            ReLoad_PR()
            View_File_SLOG(S_l)
        End If

    End Sub

    ''' <summary>
    ''' Loads one numeric log file into a grid of strings and appends the grid as a single element
    ''' of a_DD. Returns True on any failure: a missing file, empty content, a row number above the
    ''' limit, or a wrong value count. The grid size comes from the a_RR entry whose element 0
    ''' equals i_RR.
    ''' </summary>
    Private Function Load_DD_Log(ByRef a_DD() As Object, ByVal s_File As String, ByVal a_RR() As Object, ByVal i_RR As Integer) As Boolean

        ' загрузка реальности  для сравнения  ддддддддддддддддддддддддддддддддддддддддддддддддддддддддддддддддддддддддддд

        Dim aa_ As String() = Nothing
        Dim bb_ As String() = Nothing
        Dim c_dd() As Object = Nothing
        Dim a_dd_, a_ As String()
        Dim i_chr, i_dd, i_fff As Integer
        Dim i, j, k As Integer
        Dim b_ As Boolean = Nothing
        Dim s_txt__, ss, sss As String

        For i = 0 To a_RR.GetUpperBound(0)
            If a_RR(i)(0) = i_RR Then

                ' Elements 1 and 2 of the entry may be either counts or arrays; for an array, its
                ' length is used as the count.
                If IsArray(a_RR(i)(1)) Then
                    aa_ = a_RR(i)(1)
                    i_dd = aa_.Length
                Else
                    i_dd = a_RR(i)(1)
                End If

                If IsArray(a_RR(i)(2)) Then
                    aa_ = a_RR(i)(2)
                    i_fff = aa_.Length
                    Exit For
                Else
                    i_fff = a_RR(i)(2)
                End If
                Exit For
            End If
        Next i

        If File.Exists(s_File) Then
            s_txt__ = File.ReadAllText(s_File, System.Text.Encoding.Default)
            Call Del_All(s_txt__)
            ' Decimal points become commas before splitting, so "1.5" is stored as "1,5".
            s_txt__ = s_txt__.Replace(".", ",")
            Txt_Split(bb_, s_txt__, vbCrLf)

            If IsNothing(bb_) OrElse bb_.Length = 0 Then
                b_ = True
                MsgBox("Разрушены данные !!!" & vbNewLine & vbNewLine & s_File, MsgBoxStyle.Critical, "ОШИБКА !!!")
            Else

                ' заполняем массив
                For i = 0 To i_dd - 1
                    a_dd_ = Nothing
                    For k = 0 To i_fff - 1
                        A_AddS(a_dd_, "0")
                    Next k
                    A_AddOO(c_dd, a_dd_)
                Next i

                ' сканируем файл
                For i = 0 To bb_.GetUpperBound(0)

                    a_ = Nothing
                    s_txt__ = bb_(i).Trim

                    ' Only lines containing a space whose first word is numeric are used. For
                    ' example, with i_fff = 3, the line "2 1,5 0 4" fills row index 1 with "1,5",
                    ' "0", "4".
                    If s_txt__.IndexOf(" ") >= 0 Then
                        ss = ""
                        s_txt__ = F_Str(s_txt__, " ", ss)

                        If IsNumeric(s_txt__) Then
                            j = CInt(s_txt__)
                            If j > i_dd Then
                                b_ = True
                                MsgBox("Номер строки превышает допустимое значение !!!" & vbNewLine & vbNewLine & s_File, MsgBoxStyle.Critical, j & " ( максимум= " & i_dd & " )")
                                Exit For
                            End If

                            a_ = Nothing
                            ' Splitting on a single space keeps empty entries for repeated spaces,
                            ' and those entries count toward the i_fff check below.
                            a_ = ss.Split(" "c)

                            If a_.Length = i_fff Then
                                For k = 0 To i_fff - 1
                                    c_dd(j - 1)(k) = a_(k)
                                Next k
                            Else
                                b_ = True
                                MsgBox("Недопустимое значение номера графы !!!" & vbNewLine & vbNewLine & s_File, MsgBoxStyle.Critical, a_.Length & " ( должно быть = " & i_fff & " )")
                                Exit For
                            End If

                        End If
                    End If

                    If b_ Then Exit For

                Next i

                ' перенос в выходную таблицу
                If Not b_ Then
                    ' The grid is added only after the whole file parsed without error, so a
                    ' failed load leaves a_DD unchanged.
                    A_AddOO(a_DD, c_dd)
                End If

            End If

        Else
            b_ = True
        End If

        Return b_

    End Function

    ''' <summary>
    ''' Rolls the chosen form's month data back to its latest archive. Archive folders named
    ''' DAT_&lt;year&gt;&lt;month&gt;.&lt;code&gt; - &lt;number&gt;... are collected, their numbers
    ''' are passed through NN_ and sorted, and the last one is chosen. The current data is then
    ''' moved into a fresh archive folder, and the chosen archive is moved into the data directory.
    ''' The form code must be three numeric characters; otherwise nothing is collected and nothing
    ''' is moved.
    ''' </summary>
    Private Sub menu_Восстановление_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_Восстановление.Click

        Dim a_(), bb_() As String
        Dim i As Integer = 0
        Dim b_ As Boolean = Nothing
        Dim s_FFF As String = Me.Combo_FFF.Text.Trim
        Dim s_Number_DOC, s_dir, s_Arch, s_DAT, s_KOD, s_now, s_MM, s_YYYY As String
        Dim s_NN As String = ""
        s_now = Now
        s_KOD = ""
        ' Unlike other handlers, this keeps every year character after the second, not just two.
        s_YYYY = Me.Txt_YYYY.Text.Trim.Substring(2)
        s_MM = Me.Txt_MM.Text.Trim
        s_dir = STAT.g_Dir_Dat
        s_DAT = ""

        ' s_FFF - номер формы
        ' s_YYYY
        ' s_MM
        s_Arch = F_Dir_ARCHIVE(s_dir, b_)

        a_ = Nothing : bb_ = Nothing

        ' сканируем архив на _Наличие определенного номера и вновь вводимого номера
        '   если 0 то ничего
        '   если 1 то 1. определяем номер документа :=(b_.GetUpperBound(0))+1
        '             2. перемещаем А_(0) на место последней архивной записи
        '             3. перемещаем DAT_МММ на место DAT_ТЕКУЩИЙ

        s_MM = N_Char(CInt(s_MM))
        a_ = Directory.GetDirectories(s_Arch, "DAT_" & s_YYYY & s_MM & ".*")

        ' проверка на правильность введения номера формы

        If b_ = False Then

            If s_FFF.Length > 0 Then

                s_KOD = F_Str(s_FFF, "-", s_FFF).ToString.Trim

                If s_KOD.Length = 3 And IsNumeric(s_KOD) Then
                    If a_.Length = 0 Then
                        MsgBox("Нет архивных данных", MsgBoxStyle.Information)

                    Else

                        For i = 0 To a_.Length - 1
                            s_FFF = a_(i)
                            s_FFF = s_FFF.Substring(s_FFF.LastIndexOfAny("\/".ToCharArray) + 1)
                            ' Only folder names containing ".<code> - " add a number, so other
                            ' forms' archives in the same month are ignored.
                            s_FFF = F_Str(s_FFF, "." & s_KOD & " - ", s_NN)
                            If s_FFF.Length > 0 Then
                                s_FFF = NN_(s_NN)
                                A_AddS(bb_, s_FFF)
                            End If
                        Next i
                    End If
                End If
            End If
        End If

        If Not IsNothing(bb_) Then
            ' The numbers are sorted as strings, so the last element is the largest in string
            ' order.
            Array.Sort(bb_)
            s_FFF = bb_(bb_.Length - 1)
            a_ = Directory.GetDirectories(s_Arch, "DAT_" & s_YYYY & s_MM & "." & s_KOD & " - " & s_FFF & "*")

            s_DAT = "DAT_" & Me.Txt_YYYY.Text.Substring(2, 2) & N_Char(CInt(Me.Txt_MM.Text)) & "." & s_KOD

            s_dir = s_dir & "\" & s_DAT

            ' Colons are replaced because the timestamp becomes part of a directory name.
            s_now = s_now.Replace(":", "_")

            If Directory.Exists(s_dir) = True Then
                s_Arch = F_Dir_ARCH_I(s_Arch, s_DAT, s_now, b_)
                If b_ = False Then
                    ' перемещение
                    s_dir = STAT.g_Dir_Dat & "\DAT_" & s_YYYY & s_MM & "." & s_KOD
                    Try
                        ' The just-created empty folder is deleted so that Directory.Move can take
                        ' its path, because Move requires that the destination not exist.
                        Directory.Delete(s_Arch)
                        Directory.Move(s_dir, s_Arch)
                    Catch ex As Exception
                        b_ = True
                        MsgBox(ex.Message, MsgBoxStyle.Critical, "Ошибка при переносе в архив !!!")
                    End Try
                    If b_ = False Then
                        Try
                            ' This runs only after the current data has left s_dir, so the
                            ' archived folder can take that path.
                            Directory.Move(a_(0), s_dir)
                            MsgBox("Данные восстановлены до предшествующего состояния !!!", _
                                   MsgBoxStyle.Information, "OK !!!")
                        Catch ex As Exception
                            b_ = True
                            MsgBox(ex.Message, MsgBoxStyle.Critical, "Ошибка при переносе в архив !!!")
                        End Try
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies every existing per-column file of each grid row from the current data directory into
    ''' a new archive folder from F_Dir_ARCH_I. Each copied cell is colored blue as progress, and
    ''' the caption shows the row's column 1 value. Returns True on the first error. When the grid
    ''' is hidden, it disables Menu_A and returns False.
    ''' </summary>
    Private Function DD_Archive() As Boolean

        ' src - dst <-------- dat

        Dim b_ As Boolean = False

        With Data_Grid

            If .Visible Then

                Dim s_Arch, s_DAT, s_fDAT, s_fARCH, s_Now, s_KOD, s_FFF, sss As String
                Dim s_ As String = ""
                Dim i, j As Integer

                s_DAT = STAT.g_Dir_Dat

                s_fARCH = F_Dir_ARCHIVE(s_DAT, b_)

                If b_ = False Then


                    s_Now = Now
                    s_Now = s_Now.Replace(":", "_")

                    sss = ""
                    s_KOD = F_Str(Combo_FFF.Text, "-", sss).ToString.Trim

                    s_fDAT = "DAT_" & Txt_YYYY.Text.Substring(2, 2) & N_Char(CInt(Txt_MM.Text)) & "." & s_KOD

                    s_DAT = s_DAT & "\" & s_fDAT

                    If Directory.Exists(s_DAT) Then

                        s_fARCH = F_Dir_ARCH_I(s_fARCH, s_fDAT, s_Now, b_)

                        If b_ = False Then

                            s_ = Me.Text

                            For i = 0 To .RowCount - 1
                                Me.Text = CStr(.Rows(i).Cells(1).Value)
                                .Rows(i).Cells(1).Style.BackColor = Color.Blue
                                .Rows(i).Cells(1).Style.ForeColor = Color.White
                                s_Arch = CStr(.Rows(i).HeaderCell.Value)
                                ' Grid column j maps to the file suffix N_Char(j - 1), so the
                                ' first file column 2 uses N_Char(1).
                                For j = 2 To .ColumnCount - 1
                                    s_FFF = s_DAT & "\" & s_Arch & "." & N_Char(j - 1)
                                    If File.Exists(s_FFF) Then
                                        s_Now = s_fARCH & "\" & s_Arch & "." & N_Char(j - 1)
                                        Try
                                            ' Overwrite is allowed, so repeating a copy into the
                                            ' same folder replaces the earlier file.
                                            File.Copy(s_FFF, s_Now, True)
                                        Catch ex As Exception
                                            b_ = True
                                            MsgBox(ex.Message & vbNewLine & vbNewLine & s_FFF, MsgBoxStyle.Critical, "Ошибка при копировании файла !!!")
                                        End Try
                                        ' On a failed copy, the cell is left uncolored and both
                                        ' loops stop; cells colored earlier stay blue.
                                        If b_ Then Exit For
                                        .Rows(i).Cells(j).Style.BackColor = Color.Blue
                                        .Rows(i).Cells(j).Style.ForeColor = Color.White
                                    End If
                                Next j
                                If b_ Then Exit For
                            Next i
                            Me.Text = s_
                            If b_ = False Then MsgBox("Архивация завершена !!!", MsgBoxStyle.Information)
                        End If
                    Else
                        MsgBox("Директорий не существует !!!", MsgBoxStyle.Critical, s_DAT)
                    End If
                End If
            Else
                Menu_A.Enabled = False
            End If
        End With

        Return b_

    End Function

    ''' <summary>
    ''' Builds the path &lt;s_Dir_Arch&gt;\&lt;s_Dir&gt; - &lt;sequence&gt; (&lt;s_Now&gt;) and
    ''' creates that folder if it does not exist. When no folder matches s_Dir*, the sequence is
    ''' N_Char_(1, 3); otherwise it is F_SSS_Max over the matching names. b_Err is only ever set to
    ''' True here, so callers must pass it as False, and the path is returned even when creation
    ''' failed.
    ''' </summary>
    Function F_Dir_ARCH_I(ByVal s_Dir_Arch As String, ByVal s_Dir As String, ByVal s_Now As String, ByRef b_Err As Boolean) As String
        F_Dir_ARCH_I = ""

        Dim a_() As String
        Dim s_Dir_New As String = ""
        Dim s_DIR_Arch_ As String = ""

        a_ = Directory.GetDirectories(s_Dir_Arch, s_Dir & "*")

        If a_.Length = 0 Then
            s_Dir_New = s_Dir_Arch & "\" & s_Dir & " - " & N_Char_(1, 3) & " (" & s_Now & ")"
        Else
            s_DIR_Arch_ = F_SSS_Max(a_)
            s_Dir_New = s_Dir_Arch & "\" & s_Dir & " - " & s_DIR_Arch_ & " (" & s_Now & ")"
        End If

        If Not Directory.Exists(s_Dir_New) Then
            Try
                Directory.CreateDirectory(s_Dir_New)
            Catch ex As Exception
                b_Err = True
                MsgBox(ex.Message & vbNewLine & vbNewLine & s_Dir_New, MsgBoxStyle.Critical, "Ошибка при создании директория !!!")
            End Try
        End If

        Return s_Dir_New

    End Function


End Class
