' Prepares and runs a statistics calculation. It picks the code table that fits the reporting
' period from the year and month boxes and loads the unit registry from it. It turns link lines of
' the form "number: form section ..." into link records tied to a resolved year and month. It then
' runs the calculation for one unit, or for a batch of units, and writes the results. Every
' function returns an error flag where True means failure, and callers run each next step only
' while that flag stays False.
Imports System.IO

Partial Module STAT_Calc

    ''' <summary>
    ''' Finds the code table file for the current period, loads the registry from it into a_Reg, and
    ''' fills a_OLD_COD when an older period folder exists; s_FileShif is ByRef, so when the combo
    ''' box is hidden and g_Shif is empty, the caller's incoming path is used unchanged.
    ''' </summary>
    Private Function F__A_Reg(ByRef a_Cnf() As Object, ByRef a_Reg() As Object _
                              , ByRef s_FileShif As String, ByRef a_OLD_COD() As String) As Boolean

        Dim a_Dir() As String
        Dim b_Err As Boolean = False
        Dim ii As Integer = 0
        Dim s_DirShif, s_Shif_REG, s_DirPER As String
        Dim s_YYYY, s_NameShif As String
        s_Shif_REG = ""
        s_NameShif = ""

        s_YYYY = STAT.Text_YYYY.Text.Trim()
        ' The period key has the form YYYY_MM and is compared as text with folder names matched by
        ' the "????_??" pattern; text order matches date order only while both keep that fixed
        ' width.
        s_DirPER = s_YYYY + "_" + N_Char(CInt(STAT.Text_MM.Text.Trim()))
        'Текущий каталог SHIFRS
        s_DirShif = F_Dir(a_Cnf, "SHIF")

        a_Dir = Directory.GetDirectories(s_DirShif, "????_??")

        If STAT_Z.Combo_Shif.Visible Then
            'выделяем cтраницу из Combo_Shif
            s_NameShif = ""
            ' When the combo box is shown, the table name comes from the text inside its
            ' parentheses rather than from the dated folders.
            s_Shif_REG = F_Str(STAT_Z.Combo_Shif.Text, "(", s_NameShif)
            s_NameShif = F_Str(s_NameShif, ")", s_Shif_REG)
            s_FileShif = s_DirShif + "\" + s_NameShif
        ElseIf STAT.g_Shif.Length > 0 Then
            'выделяем cтраницу из Shifr
            If a_Dir.Length > 0 Then
                'в папке SHIFRS есть подкаталоги типа ????_??
                Array.Sort(a_Dir)
                '(Сортируем в алфавитном порядке)
                For ii = a_Dir.Length - 1 To 0 Step -1
                    ' Walks the sorted folders from newest to oldest and stops at the first one
                    ' older than the period; the reset below runs only when the loop does not
                    ' exit, so if no folder is older, s_Shif_REG ends empty and no old codes are
                    ' read.
                    s_Shif_REG = a_Dir(ii)
                    s_Shif_REG = s_Shif_REG.Substring(s_Shif_REG.LastIndexOfAny("\/".ToCharArray) + 1)
                    If s_Shif_REG < s_DirPER Then Exit For

                    s_Shif_REG = ""
                Next
                ' Example: with period 2015_03 and folders 2014_12 and 2015_06, the loop stops at
                ' 2014_12, and its SHIF.COD supplies the old codes.
                If s_Shif_REG.Length > 0 Then F_a_OLD_COD(a_OLD_COD, s_DirShif + "\" + s_Shif_REG + "\SHIF.COD")

                ' Takes the newest folder. If even that one precedes the period, the root table
                ' named by g_Shif is used; otherwise the first folder at or after the period
                ' supplies SHIF.TXT. Example: period 2015_03 with folders 2014_12 and 2015_06
                ' reads old codes from 2014_12\SHIF.COD and the table from 2015_06\SHIF.TXT.
                s_Shif_REG = a_Dir(a_Dir.Length - 1)
                s_Shif_REG = s_Shif_REG.Substring(s_Shif_REG.LastIndexOfAny("\/".ToCharArray) + 1)
                If s_Shif_REG < s_DirPER Then
                    s_FileShif = s_DirShif + "\" + STAT.g_Shif
                Else
                    For ii = 0 To a_Dir.Length - 1
                        s_Shif_REG = a_Dir(ii)
                        s_Shif_REG = s_Shif_REG.Substring(s_Shif_REG.LastIndexOfAny("\/".ToCharArray) + 1)
                        If s_Shif_REG >= s_DirPER Then
                            s_FileShif = a_Dir(ii) + "\SHIF.TXT"
                            Exit For
                        End If
                    Next

                End If
            Else
                s_FileShif = s_DirShif + "\" + STAT.g_Shif
            End If
        End If
        ' The registry is loaded from whichever path was chosen above; the result of that load is
        ' the result of this function.
        b_Err = F_A_Reg(a_Reg, s_FileShif)


        Return b_Err
    End Function

    ''' <summary>
    ''' Reads a CRLF-separated list from s_File into a_OLD_COD and returns the trimmed text; when
    ''' the file is missing or blank it returns an empty string and leaves a_OLD_COD as it was.
    ''' </summary>
    Public Function F_a_OLD_COD(ByRef a_OLD_COD() As String, ByVal s_File As String) As String

        Dim b_Err As Boolean = False
        Dim s_Dir, s_OLD_COD As String
        s_OLD_COD = ""
        s_Dir = F_Dir(STAT.g_A_CNF, "SHIF")
        If File.Exists(s_File) Then
            s_OLD_COD = File.ReadAllText(s_File).Trim
            If s_OLD_COD.Length > 0 Then
                ' The text is first passed to Del_All and then split on CRLF, so a_OLD_COD
                ' receives one entry per line.
                Del_All(s_OLD_COD)
                Txt_Split(a_OLD_COD, s_OLD_COD, vbCrLf)
            End If
        End If
        Return s_OLD_COD
    End Function
    ''' <summary>
    ''' Runs the calculation chain: build the rows and links, check the unit code, set the sums and
    ''' formulas, compute, then write. Each step runs only while b_Err is False. When V_Cod_Reg
    ''' returns a batch list in a_Reg_Paket, every unit in that list is calculated and exported in
    ''' turn; otherwise a single unit is calculated and written.
    ''' </summary>
    Private Function Calc_2_(ByVal b_LINK_Xls As Boolean _
                             , ByVal a_Reg() As Object, ByVal a_Form() As Object _
                             , ByVal a_Cnf() As Object, ByRef a_Str() As Object, ByRef a_Link() As Object _
                             , ByVal s_File_Pasp As String) As Boolean

        Dim b_Err As Boolean
        Dim ii, i_Pod, i_Reg_First As Integer
        Dim s_Dir_Dat, s_Dir_Export_PASP As String
        Dim b_XLSLink, b_GetLastBase As Boolean
        Dim o_ExcelTitle As Object = Nothing
        Dim o_Excel As Object = Nothing

        Dim a_Reg_Paket() As String
        Dim a_HTML() As Object
        Dim a_Pokaz_SS() As Object
        Dim a_Pokaz_SS_ST() As Object
        Dim a_D_Pokaz_ALL() As Object
        Dim a_SS_ALL() As Object
        Dim a_BASE_OTHER() As Object
        Dim a_Pokaz_SS_OTHER() As Integer
        Dim a_Pokaz_SS_ST_OTHER() As Object
        Dim a_D_Pokaz_ALL_OTHER() As Integer
        Dim a_Reg_RF() As String
        Dim a_LinkIndicatorPoz() As Integer
        Dim a_FORMS_REG() As String
        Dim a_FORMS_DOP() As String
        Dim a_Pokaz_NAME() As Object
        Dim a_Pokaz_Multi() As Integer
        Dim a_INDICATORS() As String
        Dim a_INDICATORS_SS() As String
        Dim s_Title, s_Excel_Name_Reg As String

        ' This call builds a_Str, a_D_Pokaz_ALL, a_Link, a_INDICATORS and a_FORMS_DOP, and every
        ' later step reads these arrays.
        b_Err = F__A_Str_All(a_Form, a_Str, a_D_Pokaz_ALL, a_Link, a_INDICATORS, a_FORMS_DOP)

        ' V_Cod_Reg must succeed to continue; it sets the first unit code and, for batch runs, the
        ' list of unit codes.
        If (Not b_Err) And V_Cod_Reg(a_Str, a_Reg, i_Reg_First, a_Reg_Paket) Then
            ' A positive global unit code overrides the code that V_Cod_Reg chose.
            If STAT.g_Cod_Reg > 0 Then i_Reg_First = STAT.g_Cod_Reg

            b_Err = F_Cod_S(STAT.g_a_Summ, a_D_Pokaz_ALL, i_Reg_First)
            If Not b_Err Then
                b_Err = F__A_Formul(a_Form, a_D_Pokaz_ALL, a_Pokaz_NAME, i_Pod, a_BASE_OTHER, a_Pokaz_SS, a_Pokaz_SS_ST_OTHER, a_LinkIndicatorPoz, a_Pokaz_SS_OTHER, a_D_Pokaz_ALL_OTHER, a_Link, a_FORMS_DOP, a_Pokaz_Multi, i_Reg_First, a_Reg, a_INDICATORS_SS)

                If Not b_Err Then
                    b_Err = F__A_Calc(a_Form, a_Pokaz_NAME, a_Link, a_Reg)
                    If Not b_Err Then
                        s_Dir_Dat = F_Dir(a_Cnf, "DAT")
                        ' With no batch list, the single-unit branch calls Write_Html2 with
                        ' b_GetLastBase False; the batch branch passes True.
                        If IsNothing(a_Reg_Paket) Then
                            b_GetLastBase = False
                            b_Err = Calc_2__NEW(s_Dir_Dat, a_Form, i_Reg_First, i_Pod, a_HTML, a_D_Pokaz_ALL _
                                                , a_Pokaz_SS_ST, a_Pokaz_NAME, a_BASE_OTHER, a_Pokaz_SS, a_Pokaz_SS_ST_OTHER _
                                                , a_LinkIndicatorPoz, a_Pokaz_SS_OTHER, a_SS_ALL, a_D_Pokaz_ALL_OTHER, a_Link _
                                                , a_Pokaz_Multi, a_FORMS_DOP, a_Reg, a_INDICATORS_SS)
                            If Not b_Err Then
                                b_Err = Write_Html2(b_LINK_Xls, s_File_Pasp, a_HTML, a_Reg, i_Reg_First, b_GetLastBase, o_ExcelTitle)
                            End If
                        Else
                            b_GetLastBase = True
                            s_Dir_Export_PASP = F_Dir(a_Cnf, "EXPORT")

                            ' b_XLSLink tells whether the passport is an Excel template; it
                            ' decides below whether results are written with Write_Paket or copied
                            ' as workbooks.
                            b_XLSLink = V_Paket_XLS(s_File_Pasp)

                            ' Clears the EXPORT folder for this passport before the batch starts;
                            ' a failure here stops the whole batch.
                            b_Err = Del_File_All(s_Dir_Export_PASP, s_File_Pasp, b_XLSLink)

                            If Not b_Err Then
                                s_Excel_Name_Reg = Name_Reg(a_Reg, i_Reg_First)
                                If Not b_Err Then

                                    s_Title = STAT.Text
                                    ' Запуск расчетной части в пакетном режиме
                                    For ii = 0 To a_Reg_Paket.GetUpperBound(0)
                                        STAT.Text = a_Reg_Paket(ii)
                                        i_Reg_First = CInt(a_Reg_Paket(ii))
                                        ' a_HTML is cleared so that each unit's output starts
                                        ' empty.
                                        a_HTML = Nothing
                                        'Обработака данных- расчетный блок
                                        b_Err = Calc_2_All(s_Dir_Dat, a_Form, i_Reg_First, i_Pod, a_HTML, a_D_Pokaz_ALL _
                                                           , a_Pokaz_SS_ST, a_Pokaz_NAME, a_BASE_OTHER, a_Pokaz_SS, a_Pokaz_SS_ST_OTHER _
                                                           , a_LinkIndicatorPoz, a_Pokaz_SS_OTHER, a_SS_ALL, a_D_Pokaz_ALL_OTHER, a_Link _
                                                           , a_Pokaz_Multi, a_FORMS_DOP, a_Reg, a_INDICATORS_SS)
                                        If b_Err Then Exit For
                                        ' With an Excel template each unit's filled workbook is kept
                                        ' in EXPORT as "<template> - <unit name>.XLS".
                                        If Not b_XLSLink Then
                                            b_Err = Write_Paket(s_Dir_Export_PASP, a_Reg_Paket(ii), s_File_Pasp, a_HTML, a_Reg)
                                            If b_Err Then Exit For
                                            'Запись файлов в папку Export
                                            b_Err = Write_Paket_All(s_Dir_Export_PASP, a_Reg_Paket(ii), s_File_Pasp, a_HTML, a_Reg)
                                        Else
                                            b_Err = Write_Html2(b_LINK_Xls, s_File_Pasp, a_HTML, a_Reg, i_Reg_First, True, o_ExcelTitle)
                                            ' Builds the export path without the extension.
                                            ' Example: for "C:\P\Form.xls", the last backslash is
                                            ' at 4 and the length is 13, so the substring is
                                            ' 13-4-4=5 characters, "\Form", which is then joined
                                            ' to the EXPORT folder. A three-letter extension is
                                            ' assumed.
                                            Dim s_Xls As String = s_Dir_Export_PASP & s_File_Pasp.Substring(s_File_Pasp.LastIndexOf("\"), s_File_Pasp.Length - s_File_Pasp.LastIndexOf("\") - 4)
                                            If Not b_Err Then File.Copy(s_Xls & ".XLS", s_Xls & " - " & Name_Reg(a_Reg, i_Reg_First) & ".XLS", True)
                                        End If
                                    Next

                                    ' The caption and progress bar are reset even when the batch
                                    ' stopped on an error; only the completion message depends on
                                    ' success.
                                    STAT.Text = s_Title
                                    If Not b_Err Then
                                        MsgBox("Пакетная запись завершена !!!", MsgBoxStyle.Information)
                                    End If

                                    STAT.Progress_Bar.Value = 0
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return b_Err
    End Function

    ''' <summary>
    ''' Opens a result file in Excel when the configuration has an EXCEL entry, otherwise in
    ''' Internet Explorer; only a failure to open the Excel workbook sets the returned flag.
    ''' </summary>
    Public Function IE_Navigate(ByVal s_File As String) As Boolean
        Dim b_Err As Boolean = False
        Dim b_EXCEL As Boolean = V_Found_(STAT.g_A_CNF, "EXCEL")
        Dim oExcelApp As Object = Nothing
        If b_EXCEL Then
            ' The Excel instance is made visible before the workbook opens, so it stays on screen
            ' for the user.
            oExcelApp = CreateObject("Excel.Application")
            oExcelApp.Visible = True
            Try
                oExcelApp.Workbooks.Open(s_File)
            Catch ex As Exception
                MsgBox("Ошибка при открытии рабочей книги MS EXCEL !!!", MsgBoxStyle.Critical, s_File)
                b_Err = True
            End Try
        Else
            Dim ie As Object
            ' GetObject with an empty path and a class name creates a new instance of that
            ' automation class.
            ie = GetObject("", "InternetExplorer.application")
            ie.navigate(s_File)
            If Not ie.Visible Then ie.Visible = True
        End If


        Return b_Err
    End Function

    ''' <summary>
    ''' Parses link lines from aa into a_Link and stops at the first bad line. A line with no colon,
    ''' a colon at position 0, or a non-numeric part before the colon is skipped without any error.
    ''' The link number before the colon must be unique across a_Link.
    ''' </summary>
    Function F_A_Link(ByVal s_Multy As String, ByVal aa() As String _
                      , ByRef a_Link() As Object, ByRef a_Form() As Object _
                      , ByVal s_YYYY As String, ByVal s_MM As String) As Boolean
        '========================================================================================================================
        'Берем информацию из записи (строки) 1:D0150RR02P02<14> 
        '========================================================================================================================
        Dim b_Err, b_FIX As Boolean
        Dim i_Poz, ii As Integer
        Dim s As String

        For ii = 0 To aa.GetUpperBound(0)
            'Ищем разделитель
            i_Poz = aa(ii).IndexOf(":")
            If i_Poz > 0 Then
                Dim s_Link As String = aa(ii)
                Dim s_Link_Poz As String = s_Link.Substring(0, i_Poz)
                If IsNumeric(s_Link_Poz) Then
                    b_FIX = False
                    ' A FIX marker is cut out of the line and the two sides are rejoined, so
                    ' Link_FFFRR gets the line without it. LAST and YEAR stay in the text, but
                    ' they also mark the link as fixed.
                    If s_Link.IndexOf("FIX") >= 0 Then
                        s = ""
                        b_FIX = True
                        Dim s_R As String = F_Str(s_Link, "FIX", s)
                        s_Link = s_R.TrimEnd + s
                    ElseIf s_Link.IndexOf("LAST") >= 0 Or s_Link.IndexOf("YEAR") >= 0 Then
                        b_FIX = True
                    End If
                    ' The link number is taken from the original colon position, before any FIX
                    ' removal.
                    s = Left(s_Link, i_Poz).Trim

                    If s.Length = 0 Then
                        MsgBox("Не задана ссылка -> " + aa(ii), MsgBoxStyle.Critical, "ОШИБКА !!!")
                        b_Err = True
                        Exit For
                    ElseIf A_LinkPoz(a_Link, s) >= 0 Then
                        MsgBox("Повторное использование ссылки -> " + aa(ii), MsgBoxStyle.Critical, "ОШИБКА !!!")
                        b_Err = True
                        Exit For
                    End If
                    ' The number has already passed IsNumeric, but it must also pass Is_Digit
                    ' before it is turned into a link record.
                    If Is_Digit(s) Then
                        'делаем корректную ссылку
                        b_Err = Link_FFFRR(s_Multy, s, a_Form, a_Link, s_Link, i_Poz, s_YYYY, s_MM, b_FIX)
                        If Not b_Err Then
                            ' OK(нет ошибок обработки)
                        Else
                            Exit For
                        End If
                    Else
                        MsgBox("Неверная ссылка -> " + aa(ii), MsgBoxStyle.Critical, "ОШИБКА !!!")
                        b_Err = True
                        Exit For
                    End If
                End If
            End If
            If b_Err Then Exit For
        Next
        Return b_Err
    End Function

    ''' <summary>
    ''' Builds one link record from the text after the colon: form code, section, and the year and
    ''' month the link refers to, then appends it to a_Link. Fixed links give an explicit year and
    ''' month. Other links may move the period by "+N/-N" years and then "+M/-M" months. The form
    ''' and section are checked against the configuration for the resolved period.
    ''' </summary>
    Private Function Link_FFFRR(ByVal s_Multy As String, ByVal s_Link As String _
                                , ByRef a_Form() As Object, ByRef a_Link() As Object _
                                , ByVal ss As String, ByVal i_Poz As Integer, ByVal s_YYYY As String _
                                , ByVal s_MM As String, ByVal b_FIX As Boolean) As Boolean

        Dim b_Err As Boolean = False
        Dim b_BASE_YN As Boolean = False
        Dim s_FIXED As String = ""
        Dim a_LinkFFFRR() As String = Nothing
        Dim a_Link_FFFRR() As String = New String(i_LINK_FIX) {}
        Dim i_ValNN As Integer
        Dim s_Err As String
        Dim s_NN As String = ""

        Dim s, s_Link_FFF, s_Link_RR, s_Link_YEAR, s_Link_YEAR_TEST, s_Link_MONTH, s_ValNN As String
        Dim s_LinkMONTH_TEST As String = ""

        s_Link_YEAR_TEST = ""
        s_Link_FFF = ""
        s_Link_YEAR = ""
        s_Link_MONTH = ""
        'берем часть Link FFF
        s = Mid(ss, i_Poz + 2).Trim()
        i_Poz = s.IndexOf(" ")
        If i_Poz = -1 Then
            MsgBox("Не задан код формы -> " + ss, MsgBoxStyle.Critical, "ОШИБКА !!!")
            b_Err = True
        Else
            ' The form code is the first token after the colon; without a following space there is
            ' no section, so it is an error.
            s_Link_FFF = Left(s, i_Poz)
            If b_FIX Then
                Dim s_Array = ss.Substring(ss.IndexOf(":") + 1).Trim
                ' The tokens are split on single spaces, so a double space adds an empty token and
                ' changes the count checked below.
                a_LinkFFFRR = s_Array.Split(" ")

                ' A fixed link needs exactly four tokens: form, section, year, month. LAST means
                ' the previous year, YEAR means the current year, and anything else is taken as
                ' the year itself.
                If a_LinkFFFRR.Length = 4 Then
                    If (a_LinkFFFRR(2) = "LAST") Then
                        s_YYYY = CInt(s_YYYY) - 1
                    ElseIf (a_LinkFFFRR(2) = "YEAR") Then
                        s_YYYY = s_YYYY
                    Else
                        s_YYYY = a_LinkFFFRR(2)
                    End If
                    s_MM = a_LinkFFFRR(3)
                Else
                    MsgBox("Неверное количество элементов при описании фиксированной ссылки !!!", _
                           MsgBoxStyle.Critical, ss)
                    b_Err = True
                End If
            Else
                Dim s_Array = ss.Substring(ss.IndexOf(":") + 1).Trim
                a_LinkFFFRR = s_Array.Split(" ")
                If a_LinkFFFRR.Length = 3 Then
                    b_BASE_YN = True
                    ' A three-token link has a year offset as its third token. The year is lowered
                    ' by that offset only for the checks below and added back before the record is
                    ' built.
                    s_Link_YEAR_TEST = NN_Back_(a_LinkFFFRR(2))
                    s_YYYY = CInt(s_YYYY) - CInt(s_Link_YEAR_TEST)
                End If

            End If

            If Not b_Err Then
                s_Err = ""
                ' The form must exist in the configuration for the checked year and month; V_FFF_
                ' reports its own errors, so this path only sets the flag.
                If V_FFF_(a_Form, s_Link_FFF, s_YYYY, s_MM, s_Err) Then
                    s = Mid(s, i_Poz + 1).Trim()
                    i_Poz = s.IndexOf(" ")
                    s_ValNN = ""
                    If i_Poz = -1 Then
                        s_Link_RR = s.Trim()
                    Else
                        ' The section is the next token; what follows it, if anything, is kept in
                        ' s_ValNN as the period shift.
                        s_Link_RR = F_Str(s, " ", s_ValNN)
                    End If

                    If s_Link_RR.Length = 0 Then
                        MsgBox("Не выделен раздел -> " + ss, MsgBoxStyle.Critical, "ОШИБКА !!!")
                        b_Err = True
                    Else
                        i_ValNN = -1
                        ' V_RR_Calc also sets i_ValNN, which is stored as the record's base-period
                        ' position.
                        If V_RR_Calc(a_Form, s_Link_FFF, s_Link_RR, s_YYYY, s_MM, s_Err, i_ValNN) Then

                            If b_FIX Then

                                If s.Length > 4 Then
                                    ' Drops the section token, so s then holds only the period
                                    ' part of a fixed link.
                                    Dim s_FIX_Val As String = F_Str(s, " ", s)
                                    ' After LAST, the year is the one already lowered above, and
                                    ' the month is the number after the keyword, padded by N_Char.
                                    If Left(s, 4) = "LAST" Then
                                        s_Link_YEAR = s_YYYY
                                        s_Link_MONTH = Mid(s, 5).Trim
                                        s_Link_MONTH = N_Char(CInt(s_Link_MONTH))
                                    Else
                                        Dim s_FIX As String = F_Str(s, " ", s)
                                        ' A numeric token sets the year, and the rest of the text
                                        ' sets the month; otherwise the current period is kept.
                                        If IsNumeric(s_FIX) Then
                                            s_Link_YEAR = s_FIX
                                            s_Link_MONTH = s
                                        Else
                                            s_Link_YEAR = s_YYYY
                                            s_Link_MONTH = s_MM
                                        End If
                                    End If
                                Else
                                    MsgBox(ss, MsgBoxStyle.Critical, "Ошибка в описании фиксированной ссылки !!!")
                                    b_Err = True
                                End If

                            Else
                                If s_Multy.Length > 0 Then
                                    'для ПГ_Цел , Бюджета, уЭ и тп.
                                End If
                                If b_BASE_YN Then
                                    s_YYYY = CInt(s_YYYY) + CInt(s_Link_YEAR_TEST)
                                End If
                                If s_ValNN.Length > 0 Then
                                    s_FIXED = Left(s_ValNN, 1)
                                    If s_FIXED = "+" Or s_FIXED = "-" Then
                                        s_ValNN = Mid(s_ValNN, 2)
                                        ' NN takes the leading number of the shift and leaves the
                                        ' rest in s_ValNN for the optional month shift.
                                        s_NN = NN(s_ValNN, s_ValNN)
                                        s_ValNN = s_ValNN.Trim

                                        If s_FIXED = "+" Then
                                            s_YYYY = N_Char_(CInt(s_YYYY) + CInt(s_NN), 4)
                                        Else
                                            s_YYYY = N_Char_(CInt(s_YYYY) - CInt(s_NN), 4)
                                        End If

                                        If s_ValNN.Length > 0 Then
                                            s_FIXED = Left(s_ValNN, 1)
                                            If s_FIXED = "+" Or s_FIXED = "-" Then
                                                s_ValNN = Mid(s_ValNN, 2)
                                                s_NN = NN(s_ValNN, s_ValNN)

                                                If s_FIXED = "+" Then
                                                    ' A month past December or before January
                                                    ' carries into the year.
                                                    s_MM = CInt(s_MM) + CInt(s_NN)
                                                Else
                                                    s_MM = CInt(s_MM) - CInt(s_NN)
                                                End If
                                                ' Only one 12-month carry is applied, so a valid
                                                ' month comes out for shifts of up to 11 months.
                                                ' Example: period 2015 02 with "-1 -3" gives year
                                                ' 2014, then month -1, which becomes 2013 and 11.
                                                If CInt(s_MM) > 12 Then s_YYYY = N_Char_(CInt(s_YYYY) + 1, 4) : s_MM = CInt(s_MM) - 12
                                                If CInt(s_MM) < 1 Then s_YYYY = N_Char_(CInt(s_YYYY) - 1, 4) : s_MM = CInt(s_MM) + 12
                                                s_MM = N_Char(CInt(s_MM))
                                                s_Link_MONTH = s_MM
                                            End If
                                        Else
                                            s_Link_MONTH = s_MM
                                        End If
                                        ' The shifted period is checked again, because the form or
                                        ' section may not exist in that other year or month.
                                        If (Not V_FFF_(a_Form, s_Link_FFF, s_YYYY, s_MM, s_Err)) Then b_Err = True
                                        If (Not b_Err) Then
                                            If (Not V_RR_Calc(a_Form, s_Link_FFF, s_Link_RR, s_YYYY, s_MM, s_Err, i_ValNN)) Then b_Err = True
                                        End If
                                        s_Link_YEAR = s_YYYY
                                    End If
                                End If
                            End If

                            If Not b_Err Then
                                ' The record array has upper bound i_LINK_FIX. A new one is made
                                ' on each call, so each appended record is separate.
                                a_Link_FFFRR(i_LINK) = s_Link
                                a_Link_FFFRR(i_LINK_FFF) = s_Link_FFF
                                a_Link_FFFRR(i_LINK_RR) = s_Link_RR
                                ' An empty year or month falls back to the resolved s_YYYY or
                                ' s_MM.
                                a_Link_FFFRR(i_LINK_YEAR) = IIf(s_Link_YEAR = "", s_YYYY, s_Link_YEAR)
                                a_Link_FFFRR(i_LINK_MONTH) = IIf(s_Link_MONTH = "", s_MM, s_Link_MONTH)
                                a_Link_FFFRR(i_LINK_POZBASEPER) = i_ValNN
                                If b_FIX Then
                                    a_Link_FFFRR(i_LINK_FIX) = "FIX"
                                Else
                                    a_Link_FFFRR(i_LINK_FIX) = ""
                                End If
                                AAdd_OS(a_Link, a_Link_FFFRR)
                            End If
                        Else
                            b_Err = True
                        End If
                    End If
                Else
                    'Код формы не найден в конфигфайле
                    b_Err = True
                End If
            End If
        End If
        Return b_Err
    End Function

    ''' <summary>
    ''' Copies column B of row i_Str+1 from the code table sheet into cell (jj, ii) of o_Sheet; the
    ''' ss argument is overwritten by the address built here, and the function always returns False.
    ''' </summary>
    Private Function Format_DD(ByRef o_Sheet As Object, ByVal o_Shif As Object, ByVal ss As String _
                               , ByVal i_Str As Integer, ByVal ii As Integer, ByVal jj As Integer) As Boolean
        Dim b_Err As Boolean = False
        Dim o_Row, o_Rng_DD As Object
        o_Row = Nothing
        o_Rng_DD = Nothing

        ' Turns a column number into letters: 1..26 give A..Z, and 27 gives "A"+Chr(65)="AA" up to
        ' 52, which gives "AZ"; numbers above 52 give no valid column letters.
        If jj > 26 Then
            ss = "A" + Chr(38 + jj) + CStr(ii)
        ElseIf jj <= 26 Then
            ss = Chr(64 + jj) + CStr(ii)
        End If

        o_Rng_DD = o_Sheet.Range(ss)

        o_Row = o_Shif.Range("B" + CStr(i_Str + 1))
        ' Range.Copy with a target copies the cell's value and its formatting to the target cell.
        o_Row.Copy(o_Rng_DD)


        Return b_Err
    End Function

    ''' <summary>
    ''' Reads a RANG or IND token at a_Str(ii) and passes its two-digit count to Add_A_DEC for
    ''' a_Rang or a_IND. An empty or zero suffix counts as 1, so "RANG", "RANG00" and "RANG01" all
    ''' give 1, and "RANG03" gives 3. A non-digit suffix is an error.
    ''' </summary>
    Private Function Add_A_Rng(ByRef a_Str() As String, ByRef ii As Integer _
                               , ByVal i_Len As Integer, ByRef a_Rang() As Object _
                               , ByRef a_IND() As Object) As Boolean
        '======================================================================
        'Расчитываем  коды форм RANG 2 –двузначная цифра(01) или (00)
        '                       IND1 –двузначная цифра(01) или (00) 
        '=============================================================================

        Dim b_Err As Boolean = False
        Dim i_Val As Integer = 0
        Dim s_Val As String = ""

        If Left(a_Str(ii), 4) = "RANG" Then
            s_Val = Mid(a_Str(ii), 5)
            If s_Val.Length = 0 Or Is_Digit(s_Val) Then
                i_Val = Val(s_Val)
                i_Val = IIf(i_Val = 0, 1, i_Val)
                b_Err = Add_A_DEC(a_Str, ii, i_Len, a_Rang, i_Val)
            ElseIf s_Val.Length > 0 And Not Is_Digit(s_Val) Then
                MsgBox("Нечисловое значение типа RANG (IND) !!!", MsgBoxStyle.Critical, a_Str(ii))
                b_Err = True
            End If

            ' ii is passed ByRef to Add_A_DEC, so this second test reads whatever entry ii points
            ' to after that call; this lets a RANG token followed by an IND token be handled in
            ' one call.
            If Not b_Err Then
                If Left(a_Str(ii), 3) = "IND" Then
                    s_Val = Mid(a_Str(ii), 4)
                    If s_Val.Length = 0 Or Is_Digit(s_Val) Then
                        i_Val = Val(s_Val)
                        i_Val = IIf(i_Val = 0, 1, i_Val)
                        b_Err = Add_A_DEC(a_Str, ii, i_Len, a_IND, i_Val)
                    ElseIf s_Val.Length > 0 And Not Is_Digit(s_Val) Then
                        MsgBox("Нечисловое значение типа RANG (IND) !!!", MsgBoxStyle.Critical, a_Str(ii))
                        b_Err = True
                    End If
                End If
            End If
        ElseIf Left(a_Str(ii), 3) = "IND" Then
            s_Val = Mid(a_Str(ii), 4)
            If s_Val.Length = 0 Or Is_Digit(s_Val) Then
                i_Val = Val(s_Val)
                i_Val = IIf(i_Val = 0, 1, i_Val)
                b_Err = Add_A_DEC(a_Str, ii, i_Len, a_IND, i_Val)
            ElseIf s_Val.Length > 0 And Not Is_Digit(s_Val) Then
                MsgBox("Нечисловое значение типа RANG (IND) !!!", MsgBoxStyle.Critical, a_Str(ii))
                b_Err = True
            End If

            If Not b_Err Then
                If Left(a_Str(ii), 4) = "RANG" Then
                    s_Val = Mid(a_Str(ii), 5)
                    If s_Val.Length = 0 Or Is_Digit(s_Val) Then
                        i_Val = Val(s_Val)
                        i_Val = IIf(i_Val = 0, 1, i_Val)
                        b_Err = Add_A_DEC(a_Str, ii, i_Len, a_Rang, i_Val)
                    ElseIf s_Val.Length > 0 And Not Is_Digit(s_Val) Then
                        MsgBox("Нечисловое значение типа RANG (IND) !!!", MsgBoxStyle.Critical, a_Str(ii))
                        b_Err = True
                    End If
                End If
            End If
        End If

        Return b_Err
    End Function

End Module
