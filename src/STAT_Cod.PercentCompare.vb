' Supports a statistics data-entry program with helpers for locating a form's HTML files,
' creating, showing and extending an HTML error log, writing a starter STAT_WIN.INI with sample
' folders, and comparing one region's figures with summed totals. For the comparison,
' F_Percent_Scan1 checks the ticked rows of STAT_VV.Data_Grid and F_Cod_Summ finds the summing
' code. V_DD_Summ confirms the summed files exist. Percent_Compare then reads each section's
' region and total files, turns cells above a percent threshold into shares, and passes the rows
' to View_Percent. View_Percent appends a table built by F_s_Table to the log. Shared state comes
' from STAT (g_Dir_Form, g_A_CNF, Tree_View) and the STAT_VV form.
Imports System.IO
Partial Module STAT_Cod

    ' Форма файлов
    Public Function F_A_HTM(ByRef a_HTM() As String, ByVal s_FFF As String, ByVal s_BasePer As String) As Boolean
        ' b_Err is never set to True in this function, so it returns False; a missing HTML file
        ' shows up only as a_HTM being Nothing.
        Dim b_Err As Boolean = False
        Dim a_Txt() As String = Nothing : Dim i As Integer
        Dim s_Dir_FFF, s_File_FFF, s_StrFFF As String
        ' With s_FFF "001" and s_BasePer "200012", the folder is g_Dir_Form\2000_12.001, which is
        ' the folder layout Create_INI makes; s_BasePer needs at least six characters.
        s_Dir_FFF = STAT.g_Dir_Form + "\" + s_BasePer.Substring(0, 4) + "_" + s_BasePer.Substring(4, 2) + "." + s_FFF

        ' Substring(2,4) of "200012" is "0012", so the list file here is 001_0012.TXT.
        s_File_FFF = s_Dir_FFF + "\" + s_FFF + "_" + s_BasePer.Substring(2, 4) + ".TXT"
        If File.Exists(s_File_FFF) Then
            ' A trailing line break is appended so the last line is terminated before the text is
            ' split on vbCrLf.
            s_StrFFF = File.ReadAllText(s_File_FFF, System.Text.Encoding.Default) + vbCrLf
            Txt_Split(a_Txt, s_StrFFF, vbCrLf)
            For i = 0 To a_Txt.GetUpperBound(0)
                ' Lines are upper-cased, so ".htm" and ".HTM" both match, as does any name
                ' containing ".HTML".
                s_StrFFF = a_Txt(i).Trim.ToUpper
                ' The test needs a result greater than zero, so a line that starts with ".HTM" has
                ' no name before the extension and is ignored.
                If s_StrFFF.IndexOf(".HTM") > 0 Then
                    s_File_FFF = s_Dir_FFF + "\" + s_StrFFF
                    If File.Exists(s_File_FFF) Then
                        ' Only files confirmed to exist in the form folder are added, each with
                        ' its full path.
                        A_AddS(a_HTM, s_File_FFF)
                    Else
                        MsgBox(s_File_FFF, MsgBoxStyle.Critical, "Файл не найден !!!")
                        ' A single missing file discards the whole list and stops the scan, so
                        ' callers must check a_HTM for Nothing, not the return value.
                        a_HTM = Nothing : Exit For
                    End If
                End If
            Next
        End If
        Return b_Err
    End Function

    ' ПОДГОТОВКА СПИСКА ИМЕН ФАЙЛА - ПРОТОКОЛА
    Function F_File_SLOG() As String
        ' Returns the log path, or an empty string when SUPER_LOG is not set in the STAT_WIN
        ' section of g_A_CNF.
        Dim b_Err As Boolean = False : Dim s_Dir As String
        Dim s_File As String = ""

        ' Uses the TEMP directory from the configuration.
        s_Dir = F_Dir(STAT.g_A_CNF, "TEMP")

        ' Формирование имени файла и запись в ПРОТОКОЛЕ
        If In_A_Cnf(STAT.g_A_CNF, "SUPER_LOG", "STAT_WIN") Then
            ' Falls back to the current directory when no TEMP directory is configured.
            If s_Dir.Length = 0 Then s_Dir = Directory.GetCurrentDirectory
            s_File = s_Dir + "\SUPER_LOG-" + F_Name_Now(".HTM")
            Try
                ' Writing an empty file creates the log or clears it, so View_File_SLOG can read
                ' an empty log as "no errors".
                File.WriteAllText(s_File, "")
            Catch ex As Exception
                MsgBox("Ошибка записи протокола логического контроля !!!", MsgBoxStyle.Critical, s_File)
            End Try
        End If

        ' The path is returned even if the write failed.
        Return s_File
    End Function

    ' ПОКАЗАТЬ СУПЕР-ПРОТОКОЛ В EXPLORER
    Function View_File_SLOG(ByVal s_File_SLOG As String) As Boolean
        Dim b_Err As Boolean = False
        ' oShell is untyped, so Visible and navigate are resolved late, at run time.
        Dim s_Str As String : Dim oShell
        s_Str = ""
        ' An empty path, as F_File_SLOG returns when SUPER_LOG is off, skips everything and
        ' returns False.
        If s_File_SLOG.Length > 0 Then
            ' ReadAllText is outside the Try block, so a log deleted after F_File_SLOG throws to
            ' the caller.
            s_Str = File.ReadAllText(s_File_SLOG, System.Text.Encoding.Default)
            If s_Str.Length = 0 Then
                ' Zero-length content means nothing was appended since F_File_SLOG cleared the
                ' file.
                MsgBox("НЕТ ОШИБОК !!!", MsgBoxStyle.Information, "OK !!!")
            Else
                Try
                    ' GetObject with an empty path and a class name starts a new Internet Explorer
                    ' automation instance.
                    oShell = GetObject("", "InternetExplorer.application")
                    If Not oShell.Visible Then oShell.Visible = True
                    oShell.navigate(s_File_SLOG)
                Catch ex As Exception
                    MsgBox("Ошибка при запуске Internet Explorer !!!", MsgBoxStyle.Critical)
                    ' Only a failure to start or drive the browser sets the error flag.
                    b_Err = True
                End Try
            End If
        End If
        Return b_Err
    End Function

    ' СОЗДАНИЕ ШАБЛОНА ФАЙЛА STAT_WIN.INI
    Private Function Create_INI(ByVal s_File As String) As Boolean
        ' b_Err gates each later stage, so folders and sample files are created only while every
        ' earlier step succeeded.
        Dim b_Err As Boolean = False

        ' Имя КАТАЛОГА из имени файла
        Dim s_Dir As String = s_File.Substring(0, s_File.LastIndexOf("\"))

        Dim s_Dir_shif, s_File_shif As String

        ' Создание файла STAT_WIN.INI
        Dim s_Text As String

        ' The INI text lists the options first, with the year taken from the current date and the
        ' month fixed at 12, then one section per working folder, each under the INI's own folder
        ' (s_Dir).
        s_Text = "параметры ввода :" + vbCrLf + " summ.txt" + _
            vbCrLf + vbCrLf + "[stat_win]" + vbCrLf + _
            " yyyy= " + Year(Now).ToString + vbCrLf + " mm= 12" + vbCrLf + _
            " archive (или архив) : перенос загруженных файлов в архив" + vbCrLf + " protect (или защита) : разрешить установку защиты данных" + vbCrLf + _
            " ;" + vbCrLf + _
            " v_absent : контроль наличия данных при загрузке" + vbCrLf + _
            " v_dec : контроль десятичных" + vbCrLf + _
            " v_digit : контроль нечисловых значений" + vbCrLf + _
            " NOT_v_digit : блокировка контроля нечисловых значений" + vbCrLf + _
            " not_summ : запрет суммирования" + vbCrLf + _
            " SUPER_LOG : протокол ошибок выводить в общий для всех загружаемых данных файл" + vbCrLf + _
            " OPS или ОПС : использование описателей в интерактивном режиме" + vbCrLf + _
            " XLS_VALUE : чтение неформатированных данных EXCEL" + vbCrLf + _
            " XLS_ZERO : запись нулей при выгрузке данных в EXCEL" + vbCrLf + _
            " NET_LOCK : блокировка одновременного ввода данных несколькими пользователями в сетевом режиме" + vbCrLf + _
            " MAIL_IN : выгрузка данных из почты" + vbCrLf + _
            " MAIL_LOAD : загрузка данных из почты с проверкой логики" + vbCrLf + _
            " MAIL_OUT : отправка протокола ошибок" + vbCrLf + _
            " ADD_DATE (APP_DATE): запись даты и времени выполнения запроса" + vbCrLf + _
             vbCrLf + _
            " NOT_RENAME_LIST" + vbCrLf + _
            vbCrLf + _
            " - DEL_0PODR" + vbCrLf + _
            " - DEL_PODR" + vbCrLf + _
            vbCrLf + _
            " - XLS_PROTECT" + vbCrLf + _
            " - FORMAT_SPACE - выделять триады для чисел больше 999" + vbCrLf + _
            " NOW - устанавливать номер месяца на 1 меньше текущего" + vbCrLf + _
            "[dir_arm]" + vbCrLf + s_Dir + vbCrLf + _
            "[dir_shif]" + vbCrLf + s_Dir + "\Классификатор_подразделений" + vbCrLf + _
            "[dir_form]" + vbCrLf + s_Dir + "\Формы" + vbCrLf + _
            "[dir_dat]" + vbCrLf + s_Dir + "\Данные" + vbCrLf + _
            "[dir_pasp]" + vbCrLf + s_Dir + "\Запросы" + vbCrLf + _
            "[dir_IMPORT]" + vbCrLf + s_Dir + "\_IMPORT" + vbCrLf + _
            "[dir_EXPORT]" + vbCrLf + s_Dir + "\_EXPORT" + vbCrLf + _
            "[dir_]" + vbCrLf + s_Dir + "\" + vbCrLf
        ' If the INI cannot be written, its full text is shown so it can be saved by hand.
        Try
            File.WriteAllText(s_File, s_Text, System.Text.Encoding.Default)
        Catch ex As Exception
            MsgBox(s_Text, MsgBoxStyle.Critical, "Ошибка при записи в файл STAT_WIN.INI !!!")
            b_Err = True
        End Try

        ' The lower-case name and the capitalised [dir_shif] entry point to the same folder,
        ' because Windows paths ignore case.
        s_Dir_shif = s_Dir + "\классификатор_подразделений"
        Try
            Directory.CreateDirectory(s_Dir_shif)
        Catch ex As Exception
            MsgBox(s_Dir_shif, MsgBoxStyle.Critical, "Ошибка при создании папки !!!")
            b_Err = True
        End Try

        If Not b_Err Then

            ' Создание файла shif.TXT
            s_Text = "1  region1" + vbCrLf + "2  region2" + vbCrLf + "3  region3" + vbCrLf + "4  region4" + vbCrLf + "99 всего" + vbCrLf
            ' The sample division list has codes 1 to 4, plus 99 as the total.
            s_File_shif = s_Dir_shif + "\shif.txt"
            Try
                File.WriteAllText(s_File_shif, s_Text, System.Text.Encoding.Default)
            Catch ex As Exception
                MsgBox(s_File_shif, MsgBoxStyle.Critical, "Ошибка при записи в файл !!!")
                b_Err = True
            End Try

            If Not b_Err Then

                ' Создание файла summ.TXT
                s_Text = "99:" + vbCrLf + " 1" + vbCrLf + " 2" + vbCrLf + " 3" + vbCrLf + " 4" + vbCrLf
                ' summ.txt declares that code 99 is the sum of codes 1 to 4; F_Cod_Summ later maps
                ' a member code such as 3 to 99 through a structure of this kind.
                s_File_shif = s_Dir_shif + "\summ.txt"
                Try
                    File.WriteAllText(s_File_shif, s_Text, System.Text.Encoding.Default)
                Catch ex As Exception
                    MsgBox(s_File_shif, MsgBoxStyle.Critical, "Ошибка при записи в файл !!!")
                    b_Err = True
                End Try

            End If

        End If

        If Not b_Err Then

            ' Создание папки "Формы"
            s_Dir_shif = s_Dir + "\формы"
            ' s_Dir_shif is reused from here on for form folders, not the division folder.
            Try
                Directory.CreateDirectory(s_Dir_shif)
            Catch ex As Exception
                MsgBox(s_Dir_shif, MsgBoxStyle.Critical, "Ошибка при создании папки !!!")
                b_Err = True
            End Try

            If Not b_Err Then

                ' Создание папок "1988_12.001" и "2000_12.001"
                Dim Dir_AGG As String
                ' Both sample folders follow the YYYY_MM.form pattern that F_A_HTM builds from a
                ' base period.
                s_Dir_shif = s_Dir + "\формы\1988_12.001"
                Dir_AGG = s_Dir + "\формы\2000_12.001"
                Try
                    Directory.CreateDirectory(s_Dir_shif)
                Catch ex As Exception
                    MsgBox(s_Dir_shif, MsgBoxStyle.Critical, "Ошибка при создании папки !!!")
                    b_Err = True
                End Try
                Try
                    Directory.CreateDirectory(Dir_AGG)
                Catch ex As Exception
                    MsgBox(Dir_AGG, MsgBoxStyle.Critical, "Ошибка при создании папки !!!")
                    b_Err = True
                End Try

                If Not b_Err Then

                    ' Создание файла 001.txt
                    s_Text = "население" + vbCrLf + "n_period 1" + vbCrLf
                    ' The file name uses the two-digit year and the month: 1988 and 12 give 8812,
                    ' and 2000 and 12 give 0012.
                    s_File_shif = s_Dir_shif + "\001_8812.txt"
                    Try
                        File.WriteAllText(s_File_shif, s_Text, System.Text.Encoding.Default)
                    Catch ex As Exception
                        MsgBox(s_File_shif, MsgBoxStyle.Critical, "Ошибка при записи в файл !!!")
                        b_Err = True
                    End Try
                    Dim s_File_001_12 As String = Dir_AGG + "\001_0012.txt"
                    Try
                        File.WriteAllText(s_File_001_12, s_Text, System.Text.Encoding.Default)
                    Catch ex As Exception
                        MsgBox(s_File_001_12, MsgBoxStyle.Critical, "Ошибка при записи в файл !!!")
                        b_Err = True
                    End Try

                    If Not b_Err Then

                        ' Создание файла 001.01.str
                        s_File_shif = s_Dir_shif + "\001_8812.01.str"
                        ' The 1988 sample defines four columns for section 01, and the 2000 sample
                        ' defines ten.
                        s_Text = " ; 1 ; 2 ; 3 ; 4 ;" + vbCrLf + "1" + vbCrLf
                        Try
                            File.WriteAllText(s_File_shif, s_Text, System.Text.Encoding.Default)
                        Catch ex As Exception
                            MsgBox(s_File_shif, MsgBoxStyle.Critical, "Ошибка при записи в файл !!!")
                            b_Err = True
                        End Try
                        s_File_001_12 = Dir_AGG + "\001_0012.01.str"
                        s_Text = " ; 1 ; 2 ; 3 ; 4 ; 5 ; 6 ; 7 ; 8 ; 9 ; 10 ;" + vbCrLf + "1" + vbCrLf
                        Try
                            File.WriteAllText(s_File_001_12, s_Text, System.Text.Encoding.Default)
                        Catch ex As Exception
                            MsgBox(s_File_001_12, MsgBoxStyle.Critical, "Ошибка при записи в файл !!!")
                            b_Err = True
                        End Try

                    End If

                End If

            End If

        End If

        ' Any failed step ends with a message naming the current directory as the place where
        ' STAT_WIN.INI is missing.
        If b_Err Then MsgBox("В папке :" + vbCrLf + Directory.GetCurrentDirectory, MsgBoxStyle.Critical, "Отсутствует файл STAT_WIN.INI !!!")

        Return b_Err
    End Function

    ''' <summary>
    ''' Builds HTML for one section: a caption table with region and section, a table of numbered
    ''' rows, and a "***" separator. Each aa element must be a String array.
    ''' </summary>
    Private Function F_s_Table(ByVal s_Reg As String, ByVal s_RR As String, ByVal aa() As Object) As String
        Dim b_Err As Boolean = False : Dim a() As String = Nothing : Dim i, N, j As Integer
        ' The caption is put in a table of its own so the data table can have a different column
        ' count.
        Dim s As String = "<table border='1' cellspacing='1'>"
        N = 0 : Dim s1 As String = ""
        s += "<tr>" : s += "<td>" + s_Reg + " - раздел " + s_RR + "</td>" : s += "</tr>"
        s += "</table>"
        s += "<table border='1' cellspacing='1'>"
        ' Rows before the first data row are skipped; once N is above zero, every later row is
        ' emitted and numbered, including non-data lines.
        For i = 0 To aa.GetUpperBound(0)
            a = aa(i) : s1 = a(0)
            ' A data row begins with a number or "-", which is the form Percent_Compare gives
            ' rewritten value lines.
            If Is_Digit(s1) Or s1 = "-" Then
                N += 1
                If N = 1 Then
                    s += "<tr>" : s += "<td>" + "№\№" + "</td>"
                    ' Rows from Percent_Compare end with an empty item from the trailing space.
                    ' For example, "50 - " splits into 50, -, "", so the header numbers only
                    ' columns 1 and 2, while the row shows N, 50, -, and an empty cell.
                    For j = 0 To a.GetUpperBound(0) - 1
                        s += "<td>" + (j + 1).ToString + "</td>"
                    Next
                    s += "</tr>"
                End If
            End If
            If N > 0 Then
                s += "<tr>"
                s += "<td>" + N.ToString + "</td>"
                For j = 0 To a.GetUpperBound(0)
                    s += "<td>" + a(j) + "</td>"
                Next
                s += "</tr>"
            End If
        Next
        s += "</table>"
        s += "<table>" : s += "<tr><td>***</td></tr>" : s += "</table>"
        Return s
    End Function

    ''' <summary>
    ''' Validates every ticked grid row (Cells(0)); columns from index 2 are sections, so column 2
    ''' is reported as section 1. b_Found is only ever set to True, so the caller must reset it.
    ''' </summary>
    Private Function F_Percent_Scan1(ByRef b_Found As Boolean, ByVal s_Inf As String) As Boolean
        Dim b_Err As Boolean = False : Dim i, ii As Integer
        Dim s_Cod, s_Grid As String : s_Cod = "" : s_Grid = ""
        For i = 0 To STAT_VV.Data_Grid.Rows.Count - 1
            If STAT_VV.Data_Grid.Rows(i).Cells(0).Value Then
                b_Found = True : s_Cod = ""
                For ii = 2 To STAT_VV.Data_Grid.Columns.Count - 1

                    ' Concatenating with "" makes an unset cell read as empty text, not Nothing.
                    s_Grid = "" & STAT_VV.Data_Grid.Rows(i).Cells(ii).Value
                    s_Grid = s_Grid.Trim
                    If s_Grid.Length = 0 Then
                        ' An empty section cell stops validation of all rows, not just this one.
                        MsgBox("Данные введены не полностью !!!", MsgBoxStyle.Critical, "Раздел " + (ii - 1).ToString) : b_Err = True : Exit For
                    Else
                        s_Cod += s_Grid
                    End If
                Next
                If b_Err Then Exit For
                ' s_Cod joins the non-empty cells, so it is empty only when the grid has no
                ' section columns.
                If s_Cod.Length = 0 Then
                    MsgBox("Не введены данные!!!", MsgBoxStyle.Critical, STAT_VV.Data_Grid.Rows(i).Cells(1).Value) : b_Err = True : Exit For
                Else
                    ' The form caption briefly shows the row's name (Cells(1)) and is restored to
                    ' s_Inf after the loop.
                    STAT_VV.Text = STAT_VV.Data_Grid.Rows(i).Cells(1).Value
                End If
            End If
            If b_Err Then Exit For
        Next
        STAT_VV.Text = s_Inf
        Return b_Err
    End Function

    ' ВЫЧИСЛЕНИЕ КОДА СУММИРОВАНИЯ
    Private Function F_Cod_Summ(ByVal s_Dir As String, ByVal a_RR() As Object _
                            , ByVal a_Summ() As Object, ByVal s_Cod As String _
                            , ByRef s_Cod_Summ As String) As Boolean
        ' Looks up the summing group that lists s_Cod; the answer comes back through s_Cod_Summ,
        ' and the return value is always False.
        Dim b_Err As Boolean = False : Dim i, ii As Integer
        Dim s_Cod_Str As String = "" : Dim a_1() As String = Nothing
        Dim a_2() As Object = Nothing : s_Cod_Summ = ""
        For i = 0 To a_Summ.GetUpperBound(0)
            a_2 = a_Summ(i)
            For ii = 0 To a_2.GetUpperBound(0)
                ' Each a_Summ entry is an array of pairs, where element 0 is the summing code and
                ' element 1 is its member-code array; for the sample summ.txt, code "3" gives
                ' "99".
                s_Cod_Str = a_2(ii)(0) : a_1 = a_2(ii)(1)
                If Array.IndexOf(a_1, s_Cod) >= 0 Then
                    ' The first group that contains the code wins, and both loops stop.
                    s_Cod_Summ = s_Cod_Str : Exit For
                End If
            Next
            If s_Cod_Summ.Length > 0 Then Exit For
        Next
        Return b_Err
    End Function

    ' ПРОВЕРКА НАЛИЧИЯ ПРОСУММИРОВАННЫХ ДАННЫХ
    Private Function V_DD_Summ(ByVal s_Dir As String, ByVal a_RR() As Object _
                               , ByVal s_Cod_Summ As String) As Boolean
        ' Confirms that a summed file exists for every section in a_RR before Percent_Compare
        ' opens them without checks.
        Dim b_Err As Boolean = False : Dim i As Integer
        For i = 0 To a_RR.GetUpperBound(0)
            ' Section files are named code.N_Char(section number), with sections counted from 1.
            Dim s_File_Summ As String = s_Dir + "\" + s_Cod_Summ + "." + N_Char(i + 1)
            If Not File.Exists(s_File_Summ) Then
                MsgBox("Данные не просуммированы !!!", MsgBoxStyle.Critical, s_Cod_Summ)
                ' Stops at the first missing section.
                b_Err = True : Exit For
            End If
        Next
        Return b_Err
    End Function

    ' ПРОВЕРКА ОТНОШЕНИЯ СУММ И ЗНАЧЕНИЯ
    Private Function Percent_Compare(ByRef bb_Not_Percent As Boolean _
                                     , ByVal i_Percent As Integer, ByVal s_Dir As String, ByVal a_RR() As Object _
                            , ByVal s_Cod_Summ As String, ByVal s_Cod As String _
                            , ByVal s_File_LOG As String _
                            , ByVal s_Reg As String) As Boolean
        ' bb_Not_Percent is only ever set to True, so the caller must start it at False; the
        ' return value reports format or summing errors.
        Dim bb_Err As Boolean = False : Dim bb_Found As Boolean = False : Dim bb_Const As Boolean = False
        Dim d_Stat, d_Summ, d_Percent As Double : d_Stat = 0 : d_Summ = 0 : d_Percent = 0
        Dim a_Txt_2() As String = Nothing : Dim a_Txt_1() As String = Nothing : d_Percent = 0
        Dim a_String_1() As String = Nothing : Dim a_String_2() As String = Nothing
        Dim a3_Str() As Object = Nothing
        Dim i_RR, i, ii, iii As Integer : Dim s_File_Summ, s_File_Stat As String
        Dim s_Strok_1 As String
        Dim s1, sx, s_Strok_3, ss_Data As String
        For i_RR = 0 To a_RR.GetUpperBound(0)
            s_File_Summ = s_Dir + "\" + s_Cod_Summ + "." + N_Char(i_RR + 1)
            s_File_Stat = s_Dir + "\" + s_Cod + "." + N_Char(i_RR + 1)
            ' Each section's region file and summed file are read in full and trimmed, and one
            ' line break is added so the last line splits like the others.
            s_Strok_3 = File.ReadAllText(s_File_Stat, System.Text.Encoding.Default).Trim + vbCrLf
            s_Strok_1 = File.ReadAllText(s_File_Summ, System.Text.Encoding.Default).Trim + vbCrLf
            a_Txt_2 = Nothing : a_Txt_1 = Nothing
            Txt_Split(a_Txt_1, s_Strok_3, vbCrLf) : Txt_Split(a_Txt_2, s_Strok_1, vbCrLf)
            ' bb_Const is reset for each section, so a section is written to the log only if one
            ' of its own cells passed the threshold.
            bb_Const = False
            For i = 0 To a_Txt_1.Length - 1
                s_Strok_3 = a_Txt_1(i).Trim
                ' Only lines with a code followed by a space are compared; other lines, such as
                ' headings, stay unchanged and F_s_Table later skips them.
                If s_Strok_3.IndexOf(" ") > 0 Then
                    ss_Data = ""
                    ' s1 is the leading row code and ss_Data the remaining values.
                    s1 = F_Str(s_Strok_3, " ", ss_Data)
                    If Is_Digit(s1) Then
                        s_Strok_3 = ss_Data.Trim : a_String_1 = Nothing
                        ' Values must be separated by single spaces, because a double space yields
                        ' an empty item that CDbl cannot convert.
                        a_String_1 = s_Strok_3.Split(" "c)
                        bb_Found = False
                        For ii = 0 To a_Txt_2.Length - 1
                            s_Strok_1 = a_Txt_2(ii).Trim
                            If s_Strok_1.IndexOf(" ") > 0 Then
                                ss_Data = ""
                                sx = F_Str(s_Strok_1, " ", ss_Data)
                                ' Rows are matched by their code text, not by position in the
                                ' file.
                                If sx = s1 Then
                                    bb_Found = True
                                    s_Strok_1 = ss_Data.Trim
                                    a_String_2 = s_Strok_1.Split(" "c)
                                    If a_String_2.Length = a_String_1.Length Then
                                        For iii = 0 To a_String_1.Length - 1
                                            d_Summ = CDbl(a_String_2(iii))
                                            d_Stat = CDbl(a_String_1(iii))
                                            ' A region value above the total means the totals are
                                            ' out of date, so processing stops for every section.
                                            If d_Stat > d_Summ Then
                                                MsgBox("Данные не просуммированы !!!", MsgBoxStyle.Critical, s_Cod_Summ)
                                                bb_Err = True : Exit For
                                            Else
                                                If d_Summ > 0 Then
                                                    ' For example, with stat 30, total 120 and i_Percent
                                                    ' 20, the share is 25, which exceeds 20, so the cell
                                                    ' becomes the rounded share; stat 10 gives 8.33 and
                                                    ' becomes "-".
                                                    d_Percent = 100 * d_Stat / d_Summ
                                                    If d_Percent > i_Percent Then
                                                        a_String_1(iii) = STAT_Calc.Round_(100 * d_Stat / d_Summ, 1)
                                                        bb_Const = True : bb_Not_Percent = True
                                                    Else
                                                        a_String_1(iii) = "-"
                                                    End If
                                                Else
                                                    ' A zero total leaves nothing to compare, so the
                                                    ' cell is shown as "-".
                                                    a_String_1(iii) = "-"
                                                End If
                                            End If
                                        Next
                                    Else
                                        ' Matching rows must have the same number of values; the
                                        ' message shows both counts.
                                        MsgBox("Ошибка форматного контроля !!!", MsgBoxStyle.Critical, a_String_2.Length.ToString + " <> " + a_String_1.Length.ToString)
                                        bb_Err = True : Exit For
                                    End If
                                End If
                            End If
                        Next
                        ' A region row code missing from the summed file counts as a row-count
                        ' mismatch.
                        If Not bb_Found Then
                            MsgBox("Ошибка форматного контроля !!!", MsgBoxStyle.Critical, "Не совпадает количество строк !!!")
                            bb_Err = True : Exit For
                        Else
                            ' The rebuilt line keeps only the values, without the row code, and
                            ' has a trailing space; F_s_Table depends on this.
                            s_Strok_3 = ""
                            For iii = 0 To a_String_1.Length - 1
                                s_Strok_3 += a_String_1(iii) + " "
                            Next
                            a_Txt_1(i) = s_Strok_3
                        End If
                    End If
                End If
                If bb_Err Then Exit For
            Next
            If bb_Err Then Exit For
            If bb_Const Then
                a3_Str = Nothing
                For i = 0 To a_Txt_1.Length - 1
                    ss_Data = a_Txt_1(i)
                    a_String_1 = ss_Data.Split(" "c)
                    ' Assigning the String array to an Object array variable relies on array
                    ' covariance, so A_AddOO stores the same array as a row.
                    Dim a_Add_0() As Object = a_String_1
                    A_AddOO(a3_Str, a_Add_0)
                    a_String_1 = a_Add_0
                Next
                ' The section is reported with its 1-based number next to the form name from
                ' Combo_FFF.
                View_Percent(a3_Str, STAT_VV.Combo_FFF.Text, s_File_LOG, s_Reg, (i_RR + 1).ToString)
            End If
        Next
        Return bb_Err
    End Function

    ' VIEW ВОЗМОЖНЫХ ОШИБОК
    Private Function View_Percent(ByVal aa() As Object, ByVal s_FFF_Text As String, ByVal s_File_LOG As String, ByVal s_Reg As String, ByVal s_RR As String) As Boolean
        ' b_Err is never assigned, so the function returns False.
        Dim b_Err As Boolean
        Dim s_Str, s_Table, s_1 As String : s_1 = ""
        ' An existing log is cut before its closing tags, gets the new table, and is closed again,
        ' so every call adds one more section to the same page.
        If File.Exists(s_File_LOG) Then
            s_Str = File.ReadAllText(s_File_LOG, System.Text.Encoding.Default)
            s_Str = F_Str(s_Str, "</div></body></html>", s_1)
            s_Table = F_s_Table(s_Reg, s_RR, aa)
            s_Str += s_Table
            s_Str += "</div></body></html>"
        Else
            ' A new log starts with a page header declaring windows-1251 and a caption holding the
            ' form name.
            s_Str = "<html>" + _
                "<head>" + _
                "<meta http-equiv='Content-Language' content='ru'>" + _
                "<meta http-equiv='Content-Type' content='text/html; charset=windows-1251'>" + _
                "<meta name='GENERATOR' content='Microsoft FrontPage 4.0'>" + _
                "<meta name='ProgId' content='FrontPage.Editor.Document'>" + _
                "<title>View_Percent</title>" + _
                "</head>" + _
                "<body>" + _
                "<div align='left'>" + _
                "<table border='1' cellspacing='1'>" + _
                "<tr>" + _
                "<td>" + s_FFF_Text + "</td>" + _
                "</tr>" + _
                "</table>"
            s_Table = F_s_Table(s_Reg, s_RR, aa)
            s_Str += s_Table
            s_Str += "</div></body></html>"
        End If
        ' Encoding.Default matches the declared windows-1251 charset only on systems whose ANSI
        ' code page is 1251.
        File.WriteAllText(s_File_LOG, s_Str, System.Text.Encoding.Default)
        Return b_Err
    End Function

    ' ВЫВОД СТРУКТУРЫ ДИРЕКТОРИЕВ
    Private Function F_Tree(ByRef a_Cnf() As Object) As Boolean
        ' c_Err starts False and becomes True only when a listed directory does not exist.
        Dim a_Dir() As String = Nothing : Dim c_Err As Boolean
        ' Poz_Section gives the index of the DIR_PASP section; the tree is filled only when that
        ' index is 0 or more.
        Dim i As Integer : Dim s As Integer = Poz_Section(a_Cnf, "DIR_PASP")
        If s >= 0 Then
            a_Dir = a_Cnf(s)(1)
            For i = 0 To a_Dir.GetUpperBound(0)
                ' Every directory is checked before any node is added, so one bad path leaves the
                ' tree unchanged.
                If Not Directory.Exists(a_Dir(i)) Then
                    c_Err = True
                    MsgBox(a_Dir(i), MsgBoxStyle.Critical, "В файле STAT_WIN.INI указан несуществующий директорий !!!") : Exit For
                End If
            Next
            If Not c_Err Then
                Dim node As TreeNode
                For i = 0 To a_Dir.GetUpperBound(0)
                    ' Each directory becomes a top-level node keyed by its path, with the path
                    ' also kept in Tag for later use.
                    node = STAT.Tree_View.Nodes.Add(a_Dir(i), " >> " + a_Dir(i))
                    node.Tag = a_Dir(i)
                    Scan_Folder1(a_Dir(i), node)
                    node.Expand()
                Next
                ' Each listed directory adds a node, so the count is zero only when the section is
                ' empty and the tree started empty.
                If STAT.Tree_View.Nodes.Count = 0 Then
                    Dim s_Dir As String = F_Dir(a_Cnf, "PASP")
                    If s_Dir.Length > 0 Then
                        Dim s_textNode As String = "!!! Нет запросов в директории " + s_Dir
                        node = STAT.Tree_View.Nodes.Add(s_textNode, s_textNode)
                        ' The warning node gets an empty Tag, which separates it from directory
                        ' nodes, and red text.
                        node.Tag = "" : node.ForeColor = Color.Red
                    End If
                Else
                    ' Every top-level text begins with " >> ", so sorting orders the nodes by
                    ' path.
                    STAT.Tree_View.Sort()
                End If
            End If
        End If

        Return c_Err
    End Function
End Module
