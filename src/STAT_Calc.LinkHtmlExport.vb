' Builds one combined HTML export from a list of request files by processing each entry and adding
' its rendered page body to a shared body string passed ByRef. Each request is read and sorted by
' its content into a per-section request (a line starting with STR) or an ordinary formula (a line
' starting with DAT). It then goes through parsing, validation, calculation and page writing.
' Every stage returns True on failure, and the next stage runs only while the previous one
' returned False. When no entry fails, the collected bodies are wrapped in the head of
' EXPORT\1.HTM and written to the requested output file. Helpers check formulas, section and
' column numbers, read data files and build timestamped names.
Option Explicit On

Partial Module STAT_Calc

#Region "Обработка формы"
    ''' <summary>
    ''' Entry point of the batch export. a_Strings holds request file names relative to s_Dir. An
    ''' entry is processed only when an .HTM file with the same base name sits beside it. The first
    ''' True result stops the batch, and in that case no output file is written. STAT.Text shows the
    ''' entry being processed and is restored afterwards.
    ''' </summary>
    Private Function Calc_LINK_HTM(ByVal a_Form() As Object, _
                                     ByVal a_CNF() As Object, ByVal a_Reg() As Object, ByVal s_Dir As String, _
                                     ByVal a_Strings() As String, ByVal s_File_HTM As String) As Boolean
        Dim s_Text_Form As String = STAT.Text
        Dim s_Body As String = ""
        Dim i As Integer

        Dim s_file As String
        Dim s_link_File As String
        Dim s_File_Str As String

        Dim s_Link_End As String = ""
        For i = 0 To a_Strings.GetUpperBound(0)
            s_file = a_Strings(i).Trim
            ' Blank or very short entries, and entries that still hold a line break, are skipped
            ' without any message.
            If s_file.Length > 4 AndAlso s_file.IndexOf(vbCrLf) = -1 Then
                ' The last four characters are taken as the extension, so "FORM12.TXT" becomes
                ' "FORM12.HTM".
                s_file = s_file.Substring(0, s_file.Length - 4) & ".HTM"
                s_link_File = s_Dir & "\" & s_file

                If System.IO.File.Exists(s_link_File) Then
                    STAT.Text = s_file
                    ' The request file itself, not the .HTM template, is passed on. Its page
                    ' content is appended to s_Body.
                    Calc_LINK_HTM = Calc_HTM(s_Dir & "\" & a_Strings(i).Trim, a_CNF, a_Form, a_Reg, s_Body)
                    If Calc_LINK_HTM Then Exit For
                End If
            End If
        Next i
        STAT.Text = s_Text_Form

        ' The function result stays False when no entry qualified. The output file is then still
        ' written, with an empty body.
        If Calc_LINK_HTM = False Then
            'Формируем файл выдачи
            s_link_File = STAT_Cod.F_Dir(a_CNF, "EXPORT") & "\1.HTM"
            Try
                ' EXPORT\1.HTM is the file the per-entry steps leave behind, so its head and body
                ' tag are reused as the frame of the combined page.
                s_Link_End = System.IO.File.ReadAllText(s_link_File, System.Text.Encoding.Default)
                s_file = ""
                ' The text before "<body" is kept as the page head. The opening body tag is then
                ' rebuilt up to its first ">", so its attributes survive.
                s_Link_End = STAT_Cod.F_Str(s_Link_End, "<body", s_file)
                s_File_Str = "<body" & STAT_Cod.F_Str(s_file, ">", s_file) & ">"

                s_Link_End = s_Link_End & s_File_Str & s_Body & "</body></html>"

                'пишем в каталог выдачи
                s_link_File = STAT_Cod.F_Dir(a_CNF, "EXPORT") & "\" & s_File_HTM
                ' Encoding.Default is used for both reading and writing, so the output keeps the
                ' same code page as the templates.
                System.IO.File.WriteAllText(s_link_File, s_Link_End, System.Text.Encoding.Default)
                MsgBox(s_link_File, MsgBoxStyle.Information, "Пакетная выдача завершена !!!")
            Catch ex As Exception
                MsgBox(s_link_File, MsgBoxStyle.Critical, "Ошибка при записи файла пакетной выдачи !!!")
            End Try

        End If
    End Function
    ''' <summary>
    ''' Reads the request in upper case and normalises it. It then routes the request by content:
    ''' STR goes first, so a file holding both STR and DAT lines is handled as a per-section
    ''' request. A file with neither kind shows a message and returns False, so the batch carries
    ''' on.
    ''' </summary>
    Private Function Calc_HTM(ByVal s_File As String, ByVal a_CNF() As Object, ByVal a_Form() As Object, _
                                 ByVal a_Reg() As Object, ByRef s_Body As String) As Boolean
        Dim a_Link() As Object
        Dim a_Str() As String
        Dim s_Link As String = ""
        Dim s_Str As String

        s_Str = System.IO.File.ReadAllText(s_File, System.Text.Encoding.Default).ToUpper
        ' A trailing line break ends the last line as well, so a final STR or DAT line is found
        ' and split like the others.
        s_Str = STAT_Cod.Del_All(s_Str) & vbCrLf
        SS_Replace(s_Str)
        If s_Str.IndexOf(vbCrLf & "STR") > 0 Then
            Calc_HTM = Calc2_HTM(s_File, s_Str, a_CNF, a_Form, a_Reg, s_Body)
        ElseIf s_Str.IndexOf(vbCrLf & "DAT") > 0 Then
            'Чтение обычной формулы
            a_Str = Nothing
            STAT_Cod.Txt_Split(a_Str, s_Str, vbCrLf)

            a_Link = Nothing
            ' The year is padded to four characters. CInt throws if the year or month boxes do not
            ' hold numbers.
            Calc_HTM = F_A_Link(s_Link, a_Str, a_Link, a_Form, _
                                STAT_Cod.N_Char_(CInt(STAT.Text_YYYY.Text), 4), _
                                STAT_Cod.N_Char(CInt(STAT.Text_MM.Text)))

            ' When F_A_Link leaves a_Link as Nothing, its result is returned and no body is added.
            If IsNothing(a_Link) = False Then
                Calc_HTM = Calc1_HTM(a_Form, a_CNF, a_Str, a_Link, s_File, s_Body)
            End If
        Else
            MsgBox("Не определен вид запроса !!!", MsgBoxStyle.Critical, "ВНИМАНИЕ !!!")
        End If
    End Function
    ''' <summary>
    ''' Runs the ordinary-formula stages in order: parse the formulas, read SHIF\SHIF.TXT, check the
    ''' formulas, then load, pack and calculate the data, and finally render the page. Each stage
    ''' runs only while every earlier one returned False.
    ''' </summary>
    Private Function Calc1_HTM(ByRef a_Form() As Object, ByRef a_Cnf() As Object, _
                               ByRef a_Str() As Object, ByRef a_Link() As Object, _
                               ByVal s_File_Pasp As String, ByRef s_Body As String) As Boolean

        Dim a_DD() As Object = Nothing
        Dim a_mes() As Object = Nothing
        Dim a_ee() As String = Nothing
        Dim i_Graf_DD As Integer
        Dim a_rang() As Object = Nothing
        Dim a_Ind() As Object = Nothing
        Dim a_Dec() As Object = Nothing
        Dim a_Shif() As Object = Nothing
        Dim a_reg() As Object = Nothing
        Dim a_Main() As Object = Nothing
        Dim a_Summ() As Integer = Nothing
        Dim a_Mid() As Integer = Nothing
        Dim a_Sort() As Integer = Nothing
        Dim i_Graf() As Integer = Nothing
        Dim a_Sys() As String = Nothing
        Dim a_ShifReg() As String = Nothing

        Calc1_HTM = F_A_Formul(a_Form, a_Str, a_Link, _
         a_mes, i_Graf_DD, _
         a_rang, a_Ind, a_Dec, _
         a_Summ, a_Mid, a_Sort, _
         a_ee, i_Graf, a_Sys)

        If Calc1_HTM = False Then
            Dim s_Shif As String = STAT_Cod.F_Dir(a_Cnf, "SHIF")
            s_Shif = s_Shif & "\SHIF.TXT"
            Calc1_HTM = F__A_Reg(a_Cnf, a_reg, s_Shif, a_ShifReg)
            If Calc1_HTM = False Then
                Calc1_HTM = F_A_Calc(a_Form, a_mes, a_Link, a_reg)
            End If
            ' If F__A_Reg failed, this test is also True, so every later stage is skipped.
            If Calc1_HTM = False Then
                Calc1_HTM = F_A_Shif(a_Cnf, a_Str, a_Shif, a_reg, s_Shif)

                If Calc1_HTM = False Then
                    Calc1_HTM = Ini_A_Main(a_Main, a_mes, a_Dec, _
                                            a_rang, a_Ind, _
                                            a_Summ, a_Mid, a_Shif, a_Sort)
                    If Calc1_HTM = False Then
                        Calc1_HTM = Calc_1_(STAT_Cod.F_Dir(a_Cnf, "DAT"), a_Main, a_DD, _
                                            i_Graf_DD, s_File_Pasp, a_ShifReg)

                        If Calc1_HTM = False Then
                            Calc1_HTM = Write1_Link_HTM(a_Form, a_DD, i_Graf_DD, s_File_Pasp, s_Body)
                        End If
                    End If
                End If
            End If
        End If

    End Function
    ''' <summary>
    ''' Fills the .HTM template that sits beside the request with the calculated data and appends
    ''' its body to s_Body. An empty request path, or a template without the marker, returns False
    ''' and appends nothing.
    ''' </summary>
    Private Function Write1_Link_HTM(ByRef a_Form() As Object, ByRef a_DD() As Object, ByVal i_Graf_DD As Integer, _
                                     ByVal s_File_Pasp As String, ByRef s_Body As String) As Boolean
        Dim a_res() As Object = Nothing
        Dim a_Left() As Object
        Dim s_Str As String
        Dim i As Integer
        Dim s_Link As String
        Dim s_Left As String
        Dim s_Rest As String

        If s_File_Pasp.Length > 0 Then
            s_File_Pasp = Left(s_File_Pasp, s_File_Pasp.Length - 4) & ".HTM"
            s_Str = System.IO.File.ReadAllText(s_File_Pasp, System.Text.Encoding.Default)
            ' The placeholder "отчетный_период" is replaced by the month name and the year taken
            ' from the form.
            s_Str = Replace(s_Str, "отчетный_период", _
                                    STAT_Cod.Name_Mes(CInt(STAT.Text_MM.Text)) & " " & _
                                    STAT.Text_YYYY.Text)
            s_Str = Mod_TR(s_Str)

            s_Link = "1\1\0"
            ' The first data cell is marked by the text 1\1\0 between tags. In "<td>1\1\0</td>",
            ' s_Left ends with ">" and s_Rest starts at "</td>", because the cut skips the
            ' marker's five characters plus the ">" itself.
            i = InStr(s_Str, ">" & s_Link & "<")
            If i > 0 Then
                s_Left = Left(s_Str, i)
                s_Rest = Mid(s_Str, i + s_Link.Length + 1)

                a_Left = Nothing
                a_res = F__A_Txt(a_Left, s_Str, s_Left, s_Rest, s_Link)
                Write1_Link_HTM = Write1_To_HTML1(a_Left, a_res, a_DD, s_Link, i_Graf_DD)

                ' The filled page is written to EXPORT\1.HTM. An empty result means the write
                ' failed and has already been reported.
                s_Link = Write1__To_HTML1(a_Left, s_Left, s_Rest)
                If s_Link.Length = 0 Then
                    Write1_Link_HTM = True
                Else
                    s_Str = System.IO.File.ReadAllText(s_Link, System.Text.Encoding.Default)
                    ' The text between the opening body tag and "</body>" is kept. "<p></p>"
                    ' separates the pages in the combined output.
                    Dim ss As String = STAT_Cod.F_Str(s_Str, "<body", s_Str)
                    ss = STAT_Cod.F_Str(s_Str, ">", s_Str)
                    s_Str = STAT_Cod.F_Str(s_Str, "</body>", ss)
                    s_Body = s_Body & s_Str & "<p></p>"
                End If
            End If
        End If
    End Function

#End Region

#Region "Обработка формы по разделам и датам"
    ''' <summary>
    ''' Handles per-section requests. At least one ":" reference is required; otherwise a message is
    ''' shown and False is returned, so the batch continues. The month and year are trimmed before
    ''' conversion, unlike the ordinary-formula path.
    ''' </summary>
    Function Calc2_HTM(ByVal s_File As String, ByVal s_Txt As String, ByVal a_CNF() As Object, _
        ByVal a_Form() As Object, ByVal a_Reg() As Object, ByRef s_Body As String) As Boolean
        Dim a_Link() As Object
        Dim a_Str() As String
        Dim s_Link As String = ""


        If s_Txt.IndexOf(":") = -1 Then
            MsgBox("Не определена ни одна ссылка на формо-раздел-дату !!!", _
                MsgBoxStyle.Critical, "ОШИБКА !!!")
            Exit Function
        End If

        a_Str = Nothing
        STAT_Cod.Txt_Split(a_Str, s_Txt, vbCrLf)

        'Ошибки при сборке формы не увидили на этом уровне.
        'Теперь у нас есть список разделов (формо-раздел-дата), проверяем на возможность

        a_Link = Nothing
        Calc2_HTM = F_A_Link(s_Link, a_Str, a_Link, a_Form, _
                        STAT_Cod.N_Char_(CInt(STAT.Text_YYYY.Text.Trim), 4), _
                        STAT_Cod.N_Char(CInt(STAT.Text_MM.Text.Trim)))

        If IsNothing(a_Link) = False Then
            Calc2_HTM = Calc2__HTM(a_Reg, a_Form, a_CNF, a_Str, a_Link, s_File, s_Body)
        End If
    End Function

    ''' <summary>
    ''' Runs the per-section stages in order, each gated on the previous one returning False, and
    ''' appends the resulting page body to s_Body.
    ''' </summary>
    Private Function Calc2__HTM(ByVal a_Reg() As Object, ByVal a_Form() As Object, _
        ByVal a_Cnf() As Object, ByRef a_Str() As Object, ByRef a_Link() As Object, _
            ByVal s_File_Pasp As String, ByRef s_Body As String) As Boolean
        Dim a_str_all() As Object = Nothing
        Dim a_mes() As Object = Nothing
        Dim a_ee() As String = Nothing
        Dim a_Str_Info() As String = Nothing
        Dim i_Graf() As Integer = Nothing
        Dim a_rang() As Object = Nothing
        Dim a_Ind() As Object = Nothing
        Dim a_Dec() As Object = Nothing
        Dim a_Summ() As Integer = Nothing
        Dim a_Mid() As Integer = Nothing
        Dim a_Sort() As Integer = Nothing
        Dim a_t() As Object = Nothing
        Dim a_DD() As Object = Nothing
        Dim a_Shif() As Object = Nothing
        Dim a_Sys() As String = Nothing
        Dim b_Cod_ As Boolean
        Dim i_RR As Integer
        Dim i_FFF As Integer
        Dim s_Dir_BDS As String
        Dim s_File_HTM As String
        Dim s_HTM_Left As String
        Dim s_HTM_Rest As String
        Dim a_Reg_RR() As String = Nothing

        Calc2__HTM = F__A_Str_All(a_Form, a_Str, a_str_all, a_Link, a_Str_Info, a_ee)
        ' b_Cod_ is True when F__A_Str_All succeeded.
        b_Cod_ = Calc2__HTM = False
        ' And does not short-circuit, so V_Cod_Reg always runs and fills i_RR and a_Reg_RR. The
        ' block is entered only when F__A_Str_All succeeded and V_Cod_Reg returned True.
        If b_Cod_ And V_Cod_Reg(a_Str, a_Reg, i_RR, a_Reg_RR) AndAlso Calc2__HTM = False Then

            Calc2__HTM = F__A_Formul(a_Form, a_str_all, a_mes, i_FFF, a_rang, a_Ind, a_Dec, _
                                       a_Summ, a_Mid, a_Sort, a_Link, a_ee, i_Graf, i_RR, _
                                       a_Reg, a_Sys)

            If Calc2__HTM = False Then
                'Проверка на недопустимые формулы
                Calc2__HTM = F__A_Calc(a_Form, a_mes, a_Link, a_Reg)
            End If

            If Calc2__HTM = False Then
                'Создаем пакет заданий для каждого сочетания раздел-дата
                'И память для блока
                s_Dir_BDS = STAT_Cod.F_Dir(a_Cnf, "DAT")
                ' A page is built only when V_Cod_Reg left a_Reg_RR as Nothing. Otherwise the
                ' function returns False with nothing appended.
                If IsNothing(a_Reg_RR) Then
                    'Цикл по всем разделам
                    Calc2__HTM = Calc_2_All(s_Dir_BDS, a_Form, i_RR, i_FFF, a_t, a_str_all, _
                            a_DD, a_mes, a_rang, a_Ind, a_Dec, a_Summ, a_Mid, a_Shif, _
                                            a_Sort, a_Link, i_Graf, a_ee, a_Reg, a_Sys)

                    If Calc2__HTM = False Then
                        'Формируем страничку
                        Dim i_Ind_ As Integer = STAT_Cod.A_Scan(a_Reg, CStr(i_RR))
                        s_Dir_BDS = CStr(a_Reg(i_Ind_)(1))
                        s_File_HTM = s_File_Pasp.Substring(0, s_File_Pasp.Length - 4) & ".HTM"
                        ' A second lookup by group code supplies an extra value. An empty string
                        ' is passed when no group row exists.
                        i_Ind_ = STAT_Cod.A_Scan(a_Reg, F_Cod_Group(STAT.g_a_Summ, i_RR))
                        Calc2__HTM = Write_Html2__(s_File_HTM, a_t, s_Dir_BDS, If(i_Ind_ >= 0, a_Reg(i_Ind_)(1), ""))
                        If Calc2__HTM = False Then
                            ' The page is read back from EXPORT\1.HTM and only its body content is
                            ' appended.
                            s_HTM_Left = System.IO.File.ReadAllText(STAT_Cod.F_Dir(STAT.g_A_CNF, "EXPORT") & "\1.HTM", System.Text.Encoding.Default)
                            s_HTM_Rest = STAT_Cod.F_Str(s_HTM_Left, "<body", s_HTM_Left)
                            s_HTM_Rest = STAT_Cod.F_Str(s_HTM_Left, ">", s_HTM_Left)
                            s_HTM_Left = STAT_Cod.F_Str(s_HTM_Left, "</body>", s_HTM_Rest)

                            s_Body = s_Body & s_HTM_Left & "<p></p>"
                        End If
                    End If
                End If
            End If
        End If

    End Function
#End Region

    ''' <summary>
    ''' Returns True when s_RR is a number listed among the sections of the form row that matches
    ''' s_FFF and s_BasePer, and stores that row's index in i_BasePer. Inside the function, True
    ''' means error until the final inversion. For example, s_RR "3" with a section whose first item
    ''' is 3 returns True. A matching form row must exist, because a_RN is set only on a match.
    ''' </summary>
    Function V_RR_Calc(ByRef a_Form() As Object, ByVal s_FFF As String, ByVal s_RR As String, ByVal s_YYYY As String, ByVal s_MM As String, _
         ByRef s_BasePer As String, ByRef i_BasePer As Integer) As Boolean
        Dim i As Integer
        Dim a_RN() As Object = Nothing 'Массив незаполненных разделов в блоке базового периода

        If STAT_Cod.Is_Digit(s_RR) Then
            'Проверяем базовый период ...
            For i = 0 To a_Form.GetUpperBound(0)
                If s_FFF = a_Form(i)(STAT_Cod.i_FORM_COD) And _
                    s_BasePer = a_Form(i)(STAT_Cod.i_FORM_BASE_PER) Then

                    a_RN = DirectCast(a_Form(i)(STAT_Cod.i_FORM_RR), Object())
                    i_BasePer = i
                    Exit For
                End If
            Next i

            Dim i_RR As Integer = CInt(s_RR)
            V_RR_Calc = True
            For i = 0 To a_RN.GetUpperBound(0)
                If i_RR = a_RN(i)(0) Then
                    V_RR_Calc = False
                    Exit For
                End If
            Next i
            If V_RR_Calc Then MsgBox("Недопустимое значение номера раздела !!!", MsgBoxStyle.Critical, s_FFF & " " & s_RR)
        Else
            MsgBox("Нечисловое значение номера раздела !!!", MsgBoxStyle.Critical, s_FFF & " " & s_RR)
            V_RR_Calc = True
        End If
        V_RR_Calc = Not V_RR_Calc
    End Function
    ''' <summary>
    ''' Builds a file name from the current time by turning every non-digit character into "_". The
    ''' digit order follows the current culture's date format. s_Ext is appended unchanged.
    ''' </summary>
    Function F_Name_Now(ByVal s_Ext As String) As String
        Dim s As String = CStr(Now)
        Dim ss As String = ""
        Dim s_char As String
        For i As Integer = 1 To Len(s)
            s_char = Mid(s, i, 1)
            If IsNumeric(s_char) = False Then s_char = "_"
            ss = ss & s_char
        Next i
        Return ss & s_Ext
    End Function

#Region "Точка ошибок"
    ''' <summary>
    ''' Packs the parsed tables into one array indexed by the STAT_Cod.i_A_* constants, sized up to
    ''' i_A_SORT. The return value is never assigned, so it is always False.
    ''' </summary>
    Private Function Ini_A_Main(ByRef a_main() As Object, a_Formul As Object, _
                                ByRef a_dec() As Object, _
                                ByRef a_rang() As Object, ByRef a_ind() As Object, _
                                ByRef a_Summ() As Integer, ByRef a_mid() As Integer, ByRef a_shif() As Object, _
                                ByRef a_sort() As Integer) As Boolean
        ReDim a_main(STAT_Cod.i_A_SORT)
        a_main(STAT_Cod.i_A_CALC) = a_Formul
        a_main(STAT_Cod.i_A_DEC) = a_dec
        a_main(STAT_Cod.i_A_RANG) = a_rang
        a_main(STAT_Cod.i_A_IND) = a_ind
        a_main(STAT_Cod.i_A_SUMM) = a_Summ
        a_main(STAT_Cod.i_A_MID) = a_mid
        a_main(STAT_Cod.i_A_SHIF) = a_shif
        a_main(STAT_Cod.i_A_SORT) = a_sort
    End Function
    ''' <summary>
    ''' Returns the precision set for column i_Gr in a_Dec, or 0 when there is no table or no entry
    ''' for that column.
    ''' </summary>
    Private Function F_I_Dec(ByVal a_Dec() As Object, ByVal i_Gr As Integer) As Integer
        Dim i_Dec As Integer

        F_I_Dec = 0
        If IsNothing(a_Dec) = False Then
            i_Dec = STAT_Cod.A_Scan(a_Dec, CStr(i_Gr))
            If i_Dec >= 0 Then F_I_Dec = CInt(a_Dec(i_Dec)(1))
        End If
    End Function
    ''' <summary>
    ''' Only the literal divisors /0 and /(0) are detected (not /0,5).
    ''' </summary>
    Private Function Is_Del_Null(ByVal s_Formul As String) As Boolean
        Is_Del_Null = False
        STAT_Cod.Del_Space(s_Formul)
        ' For example, "A/0+B" and "A/0" match, while "A/05", "A/0,5" and "A/0.5" do not.
        If System.Text.RegularExpressions.Regex.IsMatch(s_Formul, "/0(?![0-9,.])") Then
            Is_Del_Null = True
        ElseIf s_Formul.IndexOf("/(0)") >= 0 Then
            Is_Del_Null = True
        End If
    End Function
    ''' <summary>
    ''' Returns the file text with trailing non-digit characters removed and a line break appended.
    ''' A missing file, or text without any digit, yields just the line break.
    ''' </summary>
    Function Read_DD(ByVal s_File As String) As String
        Dim s_DD As String = ""
        Dim i_Len As Integer
        Dim s_Char As Char

        If System.IO.File.Exists(s_File) Then
            ' No encoding is given here, unlike the other reads in this module, which use
            ' Encoding.Default.
            s_DD = System.IO.File.ReadAllText(s_File).Trim
            s_DD = STAT_Cod.Del_All(s_DD)
            i_Len = Len(s_DD)
            If i_Len > 0 Then
                'Отрезаем все нечисовое с конца
                For i_Len = Len(s_DD) To 1 Step -1
                    s_Char = CChar(Mid(s_DD, i_Len, 1))
                    If IsNumeric(s_Char) Then Exit For
                Next i_Len
                s_DD = Left(s_DD, i_Len)
            End If
        End If
        s_DD = s_DD & vbCrLf
        Read_DD = s_DD
    End Function
    ''' <summary>
    ''' Writes s_Left, then each element of aa on its own line, then s_Rest, to EXPORT\1.HTM. The
    ''' current directory is used when no EXPORT folder is configured. Returns the path written, or
    ''' "" after showing an error.
    ''' </summary>
    Private Function Write1__To_HTML1(ByRef aa() As Object, ByVal s_Left As String, ByVal s_Rest As String) As String
        Dim i As Integer

        Dim s_Export As String = STAT_Cod.F_Dir(STAT.g_A_CNF, "EXPORT")
        If s_Export.Length = 0 Then
            s_Export = IO.Directory.GetCurrentDirectory()
        End If
        Dim s_file As String = s_Export & "\1.HTM"
        Dim s_cod As String
        Dim s_Str As String = s_Left & vbCrLf
        For i = 0 To UBound(aa)
            s_cod = CStr(aa(i))
            s_Str = s_Str & s_cod & vbCrLf
        Next i
        s_Str = s_Str & s_Rest & vbCrLf
        Try
            System.IO.File.WriteAllText(s_file, s_Str, System.Text.Encoding.Default)
        Catch ex As Exception
            MsgBox(s_file, MsgBoxStyle.Critical, "Ошибка записи в файл !!!")
            s_file = ""
        End Try
        Write1__To_HTML1 = s_file
    End Function

    ''' <summary>
    ''' Checks each formula group with F_A_Calc and stops at the first failure. Each group is stored
    ''' back after it passes, so any array that F_A_Calc replaced through ByRef is kept.
    ''' </summary>
    Private Function F__A_Calc(ByRef a_Form() As Object, ByRef aa() As Object, _
        ByRef a_Link() As Object, ByRef a_Reg() As Object) As Boolean
        Dim i As Integer
        Dim a_i() As Object

        For i = 0 To UBound(aa)
            a_i = CType(aa(i), Object())
            F__A_Calc = F_A_Calc(a_Form, a_i, a_Link, a_Reg)
            If F__A_Calc Then Exit For
            aa(i) = a_i
        Next i
    End Function
    ''' <summary>
    ''' Checks every formula in every non-Nothing group with F_A_Calc_I and stops at the first one
    ''' that returns True. Returns False when all pass.
    ''' </summary>
    Private Function F_A_Calc(ByRef a_Form() As Object, ByRef aa() As Object, _
        ByRef a_Link() As Object, ByRef a_Reg() As Object) As Boolean
        Dim i, j As Integer
        Dim a_i() As Object

        For i = 0 To aa.GetUpperBound(0)
            a_i = DirectCast(aa(i), Object())
            If IsNothing(a_i) = False Then
                For j = 0 To a_i.GetUpperBound(0)
                    F_A_Calc = F_A_Calc_I(a_Form, a_i(j), a_Reg, a_Link)
                    If F_A_Calc = True Then Exit For
                Next j
                If F_A_Calc = True Then Exit For
            End If
        Next i
    End Function

    ''' <summary>
    ''' Fills a pre-sized data-element row from link row i_Link and the given codes. The element
    ''' number is read from the digits after a backslash that follows position ii in ss. The return
    ''' value is never assigned, so it is False.
    ''' </summary>
    Private Function Add_A_I(ByRef a_I() As Object, ByRef a_Link() As Object, ByVal i_Link As Integer, _
        ByVal ii As Integer, ByVal ss As String, ByVal s_Left As String, _
        ByVal s_Cod As String, ByVal s_Str As String, ByVal s_Gr As String) As Boolean
        Dim s_Str_Num As String

        'Дописываем номер элемента данных
        s_Str_Num = F_I_Sub(Mid(ss, ii + 1), ss, ii)
        a_I(STAT_Cod.i_DD_LEFT) = s_Left
        a_I(STAT_Cod.i_DD_FFF) = a_Link(i_Link)(STAT_Cod.i_LINK_FFF)
        a_I(STAT_Cod.i_DD_RR) = a_Link(i_Link)(STAT_Cod.i_LINK_RR)
        a_I(STAT_Cod.i_DD_YEAR) = a_Link(i_Link)(STAT_Cod.i_LINK_YEAR)
        a_I(STAT_Cod.i_DD_MOUNTH) = a_Link(i_Link)(STAT_Cod.i_LINK_MONTH)
        a_I(STAT_Cod.i_DD_COD) = s_Cod
        a_I(STAT_Cod.i_DD_STR) = s_Str
        a_I(STAT_Cod.i_DD_GR) = s_Gr
        a_I(STAT_Cod.i_DD_ELEMENT) = s_Str_Num
    End Function
    ''' <summary>
    ''' Collects the run of digits just before position ii. For "AB123+" with ii 6 it returns "123"
    ''' and leaves iii at 2. The ii assignment has no effect for the caller, because ii is ByVal.
    ''' </summary>
    Private Function F_S_Link(ByVal ii As Integer, ByVal ss As String, ByRef iii As Integer) As String
        Dim s_Char As Char

        F_S_Link = ""
        For iii = ii - 1 To 1 Step -1
            s_Char = CChar(Mid(ss, iii, 1))
            If IsNumeric(s_Char) Then
                F_S_Link = s_Char & F_S_Link
            Else
                ii = iii
                Exit For
            End If
        Next iii
    End Function
    ''' <summary>
    ''' When ss starts with "\", returns the digits of s_Info from position ii+2 onward and moves ii
    ''' to the last digit. For "5\12+" with ii 1 it returns "12" and sets ii to 4. If the digits run
    ''' to the end of s_Info, ii is not changed.
    ''' </summary>
    Private Function F_I_Sub(ByVal ss As String, ByVal s_Info As String, ByRef ii As Integer) As String
        Dim s_Char As Char
        Dim jjj As Integer
        Dim i_Len As Integer

        F_I_Sub = ""
        s_Char = CChar(Left(ss, 1))
        If CStr(s_Char) = "\" Then
            i_Len = Len(s_Info)
            For jjj = ii + 2 To i_Len
                s_Char = CChar(Mid(s_Info, jjj, 1))
                If IsNumeric(s_Char) Then
                    F_I_Sub = F_I_Sub & s_Char
                Else
                    ii = jjj - 1
                    Exit For
                End If
            Next jjj
        End If
    End Function
    ''' <summary>
    ''' Trims ss and removes its trailing digits in place, and also returns the result. For example,
    ''' "R12" becomes "R" and "123" becomes "".
    ''' </summary>
    Function Mod_S_Left(ByRef ss As String) As String
        ss = Trim(ss)
        Dim s_Char As Char
        Dim i, i_Len As Integer

        i_Len = Len(ss)
        For i = i_Len To 1 Step -1
            s_Char = CChar(Mid(ss, i, 1))
            If IsNumeric(s_Char) Then
                ss = Mid(ss, 1, i - 1)
            Else
                Exit For
            End If
        Next i
        Return ss
    End Function
    ''' <summary>
    ''' Returns True and shows a message when a column number in aa exceeds i_Graf. An empty s_Info
    ''' checks only the first item of each row, against the precision block. RANG and IND check the
    ''' first two items. Other s_Info values flag an error without a message. Nothing returns False.
    ''' </summary>
    Private Function V_A_Dec(ByRef aa() As Object, ByVal i_Graf As Integer, ByVal s_Info As String) As Boolean
        Dim i As Integer

        If IsNothing(aa) = True Then Exit Function

        For i = 0 To aa.GetUpperBound(0)
            If s_Info = "" Then
                If aa(i)(0) > i_Graf Then
                    MsgBox("Недопустимое значение номера графы (" & _
                            CStr(aa(i)(0)) & ") в блоке определения точности вычислений !!!", MsgBoxStyle.Critical)
                    V_A_Dec = True
                    Exit For
                End If
            ElseIf aa(i)(0) > i_Graf Or aa(i)(1) > i_Graf Then
                If s_Info = "RANG" Then
                    MsgBox("Недопустимое значение номера графы в блоке определения граф ранжирования !!!", MsgBoxStyle.Critical)
                End If
                If s_Info = "IND" Then
                    MsgBox("Недопустимое значение номера графы в блоке определения граф индексирования !!!", MsgBoxStyle.Critical)
                End If
                V_A_Dec = True
                Exit For
            End If
        Next i
    End Function

#End Region

End Module
