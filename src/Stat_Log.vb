''' <summary>
''' Builds a catalogue of statistical forms from folders named like "2015_03.047", then turns the
''' logic-check text blocks of one form section into a selection list of data sources. F_A_Form_Log
''' must run first: it fills a_Form with code, base period, name, periodicity and per-section row
''' and column lists, and V_FFF, V_RR_Id, A_Sel_Add1 and A_Sel_Add_ all search that array by code
''' and base period. F_A_Sel then walks a_Txt. Blocks opening with "//" are narrowed by their PERIOD
''' or COD lines, while in other blocks each line with ":" is resolved as a reference. Each resolved
''' reference appends a six-slot entry to a_Sel, loading its matrix through F_A_DD. Failures show a
''' message box and return True.
''' </summary>
Module Stat_Log

    ''' <summary>
    ''' Returns True when the catalogue could not be built. Only subfolders whose last path segment
    ''' is exactly 11 characters in the shape YYYY_MM.CCC, with all three parts numeric, are read;
    ''' for "2015_03.047" the year is "2015", the month "03" and the code "047". b_Error holds the
    ''' result of the last folder processed, and it is forced to True when a_Form is still Nothing
    ''' after the scan.
    ''' </summary>
    Function F_A_Form_Log(ByRef a_Form() As Object, ByRef a_Cnf() As Object) As Boolean
        Dim a_Form_Cod() As String = Nothing, i As Integer
        Dim ss_Form As String, ss_Form1 As String
        Dim ss_Form_YYMM As String, ss_Form_MM As String, ss_Form_Cod As String

        Dim b_Error As Boolean
        Dim a_Dir() As String = Nothing, ss_Dir As String
        Dim i_Start As Integer

        ' a_Form_Cod stays Nothing when the configuration sets no code restriction. In that case
        ' every well-formed folder is loaded; otherwise only folders whose code A_ScanS finds in
        ' the list are loaded.
        Call Parameter_A_Cnf(a_Cnf, a_Form_Cod, "FORM")

        ss_Dir = F_Dir(a_Cnf, "FORM")

        If IO.Directory.Exists(ss_Dir) Then
            For Each ss_Form In IO.Directory.GetDirectories(ss_Dir)
                ' Mid is 1-based, so starting at the separator index plus 2 takes the text just
                ' after the last slash or backslash: for "C:\F\2015_03.047" the separator is at
                ' index 4 and Mid starts at position 6, giving "2015_03.047".
                i_Start = ss_Form.LastIndexOfAny("\/".ToCharArray)
                ss_Form1 = Mid(ss_Form, i_Start + 2)
                If ss_Form1.Length = 11 Then
                    ss_Form_YYMM = Left(ss_Form1, 4)
                    ss_Form_MM = Mid(ss_Form1, 6, 2)
                    ss_Form_Cod = Right(ss_Form1, 3)
                    ' The literal "_" at position 5 and "." at position 8 pin the layout, so a
                    ' name of the same length such as "2015-03.047" is skipped.
                    If IsNumeric(ss_Form_Cod) And IsNumeric(ss_Form_YYMM) And IsNumeric(ss_Form_MM) And
                        Mid(ss_Form1, 5, 1) = "_" And Mid(ss_Form1, 8, 1) = "." Then
                        If IsNothing(a_Form_Cod) Then
                            b_Error = F_A_Form_Log_(a_Form, ss_Form1, ss_Form)
                        Else
                            If A_ScanS(a_Form_Cod, ss_Form_Cod) >= 0 Then
                                b_Error = F_A_Form_Log_(a_Form, ss_Form1, ss_Form)
                            End If
                        End If
                    End If
                End If
            Next
            ' An empty result is an error either way. With a restriction in force, the message
            ' lists every allowed code, one per line, so the user can see why nothing matched.
            If IsNothing(a_Form) Then
                If IsNothing(a_Form_Cod) Then
                    MsgBox("ОШИБКА !!!", MsgBoxStyle.Critical, "Классификатор форм не сформирован !!!")
                Else
                    ss_Form = "В системе задано ограничение по формам :" & vbCrLf & vbCrLf
                    For i = 0 To a_Form_Cod.GetUpperBound(0)
                        ss_Form = ss_Form & a_Form_Cod(i) & vbCrLf
                    Next
                    MsgBox(ss_Form, MsgBoxStyle.Critical, "Классификатор форм не сформирован !!!")
                End If

                b_Error = True
            End If
        Else
            ' A missing directory only shows a message; b_Error is not set on this path.
            MsgBox("Не найден директорий !!!", MsgBoxStyle.Critical, ss_Dir)
        End If

        Return b_Error
    End Function

    '------------------------------------------------------------------------
    '   Заполнение по форме классификатора форм
    '------------------------------------------------------------------------
    Private Function F_A_Form_Log_(ByRef a_Form() As Object, ByVal s_Txt As String, ByVal s_Dir As String) As Boolean
        Dim ss_Name As String = ""
        Dim i_Period As Integer, a_Item() As Object, b_Error As Boolean
        Dim ss_YY As String, ss_MM As String, ss_Cod As String, ss_File As String, ss_Txt As String, ss_YYMM As String

        Dim a_RR() As Object = Nothing

        ' s_Txt is the folder name the caller has already checked, so fixed positions line up:
        ' "2015_03.047" gives "2015", "03" and "047".
        ss_YY = Left(s_Txt, 4)
        ss_MM = Mid(s_Txt, 6, 2)
        ss_Cod = Right(s_Txt, 3)

        ' The description file is named as code, underscore, two-digit year and month. For
        ' "2015_03.047" it is "047_1503.TXT", inside that same folder.
        ss_Txt = ss_Cod & "_" & Mid(ss_YY, 3, 2) & ss_MM & ".TXT"
        ss_File = s_Dir & "\" & ss_Txt
        If IO.File.Exists(ss_File) Then
            ' The text is trimmed, so a file holding only blank lines counts as empty and is
            ' reported.
            ss_Name = IO.File.ReadAllText(ss_File, System.Text.Encoding.Default).Trim
            If ss_Name.Length = 0 Then
                b_Error = True
                MsgBox("Ошибка !!! " & vbCrLf & "файл " & ss_Txt & vbCrLf & "не содержит информации о наименовании и периодичности формы !!!", MsgBoxStyle.Critical, ss_File)
            Else
                ' ss_Name goes in by value and comes back by reference as the trimmed first line,
                ' while the N_PERIOD value lands in i_Period. The ByVal parameter still holds the
                ' full text for parsing, because overwriting s_Name does not change it.
                b_Error = F_A_Form_Log1(ss_Name, ss_Name, i_Period)
                If Not b_Error Then
                    If ss_Name.Length = 0 Then
                        ss_Name = "FORMA " & ss_Cod
                    End If

                    ' Section files in the same folder are read next. A failure there drops the
                    ' whole form, because the item below is only built and appended when both
                    ' steps succeed.
                    b_Error = F_A_RR_Log(a_RR, s_Txt, s_Dir)
                    If Not b_Error Then
                        ' Item slots are addressed through the STAT index constants, and the array
                        ' is sized up to STAT.i_FORM_RR.
                        ReDim a_Item(STAT.i_FORM_RR)
                        a_Item(STAT.i_FORM_COD) = ss_Cod
                        ' The base period is stored as six-character YYYYMM text, "201503" for the
                        ' example folder. V_FFF sorts and compares these as strings, which orders
                        ' them by date because every value has the same width.
                        ss_YYMM = ss_YY & ss_MM
                        a_Item(STAT.i_FORM_BASE_PER) = ss_YYMM
                        a_Item(STAT.i_FORM_NAME) = ss_Name
                        a_Item(STAT.i_FORM_PERIOD) = i_Period

                        a_Item(STAT.i_FORM_RR) = a_RR


                        Call A_AddOO(a_Form, a_Item)
                    End If

                End If

            End If
        Else
            ' A folder without its description file is an error, reported with the expected file
            ' name.
            b_Error = True
            MsgBox("Ошибка !!! " & vbCrLf & "Отсутствует файл : " & ss_Txt, MsgBoxStyle.Critical, ss_File)
        End If

        Return b_Error
    End Function

    ''' <summary>
    ''' Always returns False; it only extracts the name and periodicity. i_Period is 12 whenever no
    ''' usable N_PERIOD value is found.
    ''' </summary>
    Private Function F_A_Form_Log1(ByVal ss As String, ByRef s_Name As String, ByRef i_Period As Integer) As Boolean
        Dim a_Txt() As String, b_Error As Boolean, i As Integer
        Dim ss_Period As String = "", ss_Kod As String
        ' The line break is appended before splitting on vbCr, so a_Txt(0) is the first line.
        ' Later parts begin with the leftover vbLf, which Trim removes.
        ss &= vbCrLf
        a_Txt = ss.Split(vbCr)
        s_Name = a_Txt(0).Trim

        If a_Txt.GetUpperBound(0) = 0 Then
            i_Period = 12
        Else
            ss_Kod = ss.ToUpper
            ' Only a hit at the very start of the text, where no name line comes before the
            ' keyword, gives 12 here. Any other result, including not found, goes on to the
            ' upper-cased search.
            i = ss.IndexOf("N_PERIOD")
            If i = 0 Then
                i_Period = 12
            Else
                ss = ss.ToUpper
                ' The text is upper-cased before F_Str looks for the keyword, so the entry may be
                ' written in any case. Each later step that yields an empty or non-numeric value
                ' falls back to 12.
                ss_Kod = F_Str(ss, "N_PERIOD", ss_Period)
                If ss_Kod.Length = 0 Then
                    i_Period = 12
                Else
                    ss_Kod = F_Str(ss_Period, vbCrLf, ss)
                    If ss_Kod.Length = 0 Then
                        i_Period = 12
                    Else
                        If IsNumeric(ss_Kod) Then
                            i_Period = Val(ss_Kod)
                        Else
                            i_Period = 12
                        End If
                    End If
                End If

            End If

        End If

        Return b_Error
    End Function

    ' Чтение строк раздела
    Private Function F_A_RR_Log(ByRef a_RR() As Object, ByVal s_Txt As String, ByVal s_Dir As String) As Boolean
        Dim a_Item() As Object = New Object(2) {}, b_Error As Boolean
        Dim ss_YY As String, ss_MM As String, ss_File As String, ss1 As String, ss_RR As String
        Dim a_Str() As String, a_Gr() As String

        ss_YY = Left(s_Txt, 4)
        ss_MM = Mid(s_Txt, 6, 2)
        ss_File = Right(s_Txt, 3)

        For Each ss1 In IO.Directory.GetFiles(s_Dir)
            ss1 = ss1.ToUpper
            ss_YY = Right(ss1, 4)
            ss_RR = F_Old_Str(ss_YY)
            ' A file counts as a section when it ends in ".STR" or when F_Old_Str gives a
            ' non-empty id for its last four characters. For a ".STR" file, the id is the two
            ' characters before the extension passed through Val: "...\05.STR" gives "05.STR",
            ' then Val("05") = 5, stored as the string "5".
            If ss_YY = ".STR" Or ss_RR.Length > 0 Then
                If ss_RR.Length = 0 Then
                    ss_YY = Right(ss1, 6)
                    ss_RR = Val(Left(ss_YY, 2))
                End If
                a_Str = Nothing : a_Gr = Nothing
                b_Error = F_A_StrGr(ss1, a_Str, a_Gr)
                If b_Error Then
                    Exit For
                Else
                    a_Item = New Object(2) {}
                    a_Item(0) = ss_RR
                    a_Item(1) = a_Str
                    a_Item(2) = a_Gr

                    Call A_AddOO(a_RR, a_Item)
                End If
            End If
        Next

        Return b_Error

    End Function

    ''' <summary>
    ''' Reads one section file into row ids (a_Str) and column ids (a_Gr); both must end up
    ''' non-empty, or True is returned. Lines before the first line containing ";" are ignored. Each
    ''' ";" line adds its non-empty fields after the first as column ids, so "X;1;2;3" gives "1",
    ''' "2" and "3". After such a line, each other non-blank line is a row id, and the first blank
    ''' line ends the reading.
    ''' </summary>
    Private Function F_A_StrGr(ByVal s_File As String, ByRef a_Str() As String, ByRef a_Gr() As String) As Boolean
        Dim a_Str_() As String = Nothing, a_Gr_() As String = Nothing
        Dim b_Error As Boolean, b_Gr As Boolean
        Dim ss As String, i As Integer, j As Integer
        Dim k As Integer

        ss = IO.File.ReadAllText(s_File, System.Text.Encoding.Default).Trim
        ' Tabs are removed everywhere, so tab-indented ids come out the same as ids written
        ' without tabs.
        ss = ss.Replace(vbTab, "")

        ' An empty file shows this message and then also fails the size check below, so the user
        ' sees two messages.
        If ss.Length = 0 Then
            b_Error = True
            MsgBox("Ошибка !!! Файл пустой :" & vbCrLf & s_File)
        Else
            ss = ss & vbCrLf
            Call Txt_Split(a_Str_, ss, vbCrLf)
            For k = 0 To a_Str_.GetUpperBound(0)
                ss = a_Str_(k).Trim
                i = ss.IndexOf(";")
                If i >= 0 Then
                    a_Gr_ = ss.Split(";")
                    For j = 0 To a_Gr_.GetUpperBound(0)
                        ss = a_Gr_(j)
                        ss = ss.Trim
                        If j > 0 And ss.Length > 0 Then

                            Call A_AddS(a_Gr, ss)
                        End If
                    Next
                    b_Gr = True
                ElseIf b_Gr Then
                    ' The whole text was trimmed, so a blank line can only occur inside the file.
                    ' Rows stop at the first gap, and anything after it is not read.
                    If ss.Length = 0 Then
                        Exit For
                    Else

                        Call A_AddS(a_Str, ss)
                    End If
                End If
            Next
        End If

        If IsNothing(a_Str) Or IsNothing(a_Gr) Then
            b_Error = True
            MsgBox("Ошибка неверно определена размерность матрицы раздела в файле :" & vbCrLf & s_File, MsgBoxStyle.Critical)
        End If

        Return b_Error
    End Function

    ''' <summary>
    ''' Used when the block's period is not local; aa holds the block's lines, with aa(0) as its
    ''' header. Lines starting with PERIOD and longer than seven characters are counted. With one
    ''' such line, every line after it is taken. With several, the lines up to the second PERIOD
    ''' line are dropped and later PERIOD lines are skipped, so [hdr, PERIOD a, x, PERIOD b, y, z]
    ''' collects only y and z.
    ''' </summary>
    Private Function A_Sel_Add_Period(ByVal aa() As String, ByRef a_Txt() As String, ByVal i_Log As Integer,
                                   ByVal s_Cod As String, ByVal s_Sel As String, ByRef a_Sel() As Object,
                                   ByRef a_DD() As Object, ByRef a_Cnf() As Object, ByRef a_Form() As Object,
                                             ByVal s_FFF As String, ByVal i_RR As Integer, ByVal s_YYMM As String) As Boolean

        Dim i As Integer, ss As String, i_Period As Integer, i_Period_Start As Integer
        Dim ss_Txt As String, b_Start As Boolean, b_Error As Boolean
        Dim a() As String = Nothing

        ss = ""
        For i = 1 To aa.GetUpperBound(0)
            ss = aa(i).Trim
            If ss.Length > 7 And Left(ss, 6) = "PERIOD" Then
                b_Start = True
                i_Period = i_Period + 1
                If i_Period = 1 Then
                    i_Period_Start = i + 1
                End If
            End If
        Next
        If b_Start Then
            If i_Period > 1 Then
                b_Start = False
                For i = i_Period_Start To aa.GetUpperBound(0)
                    ss = aa(i).Trim
                    If b_Start Then
                        If ss.Length > 7 And Left(ss, 6) = "PERIOD" Then
                            ' Changing the loop variable skips the PERIOD line itself and takes
                            ' the next one instead. A PERIOD line at the very end leaves nothing
                            ' to take and is reported as an error.
                            i = i + 1
                            If i > aa.GetUpperBound(0) Then
                                MsgBox("Ошибка в блоке контроля логики !!!" & vbCrLf & a_Txt(i_Log))
                                b_Error = True
                                Exit For
                            End If
                        End If
                        ss = aa(i)
                        Call A_AddS(a, ss)
                    Else
                        If ss.Length > 7 And Left(ss, 6) = "PERIOD" Then
                            b_Start = True
                        End If
                    End If
                Next
            Else
                For i = i_Period_Start To aa.GetUpperBound(0)
                    ss = aa(i).Trim
                    Call A_AddS(a, ss)
                Next

            End If

            ss_Txt = aa(0) & vbCrLf
            If Not b_Error Then
                ' The collected lines are resolved as references first. The block text is then
                ' rebuilt below from the header and those collected lines that contain no ":",
                ' replacing whatever A_Sel_Add_Local stored in a_Txt(i_Log).
                b_Error = A_Sel_Add_Local(aa(0) & vbCrLf, a, a_Txt, i_Log, s_Cod, ss, a_Sel, a_DD, a_Cnf, a_Form, s_FFF, i_RR, s_YYMM)

                aa = Nothing
                For i = 0 To a.GetUpperBound(0)
                    ss = a(i).Trim
                    If ss.IndexOf(":") = -1 Then
                        ss_Txt = ss_Txt & a(i) & vbCrLf
                    End If
                Next
                a_Txt(i_Log) = ss_Txt
            End If
        End If

        Return b_Error


    End Function

    ''' <summary>
    ''' Fallback used by F_A_Sel when no reference produced a selection; it adds the section's own
    ''' data as entry "1". The catalogued form is found by code and base period, and its section by
    ''' id, compared both with N_Char(i_RR) and with plain CStr(i_RR).
    ''' </summary>
    Private Function A_Sel_Add1(ByVal s_Cod As String, ByRef a_Sel() As Object, ByRef a_DD() As Object,
                                   ByRef a_Cnf() As Object, ByRef a_Form() As Object,
                               ByVal s_FFF As String, ByVal i_RR As Integer, ByVal s_YYMM As String, ByVal s_BasePer As String) As Boolean
        Dim a_F() As Object = Nothing, a_Str() As String = Nothing, a_Gr() As String = Nothing
        Dim i As Integer, j As Integer
        Dim b_Error As Boolean
        Dim a As Object
        Dim s_FFF_RR_YYMM As String
        Dim s_YYYY As String, s_File As String

        For i = 0 To a_Form.GetUpperBound(0)
            If a_Form(i)(STAT.i_FORM_COD) = s_FFF And a_Form(i)(STAT.i_FORM_BASE_PER) = s_BasePer Then
                a_F = a_Form(i)(STAT.i_FORM_RR)
                Exit For
            End If
        Next

        a_Str = Nothing
        a_Gr = Nothing
        For j = 0 To a_F.GetUpperBound(0)
            If a_F(j)(0) = N_Char(i_RR) Or a_F(j)(0) = CStr(i_RR) Then
                a_Str = a_F(j)(1)
                a_Gr = a_F(j)(2)
                Exit For
            End If
        Next

        a_F = Nothing

        ' Slot 1 of a selection is a two-element array of row ids then column ids, the same shape
        ' F_A_DD expects as a_SG.
        Call A_AddOS(a_F, a_Str)
        Call A_AddOS(a_F, a_Gr)

        If Left(s_YYMM, 2) > "50" Then
            s_YYYY = "19" & Left(s_YYMM, 2)
        Else
            s_YYYY = "19" & Left(s_YYMM, 2)
        End If


        a = Nothing

        ' The data file name uses the two-digit year and month. For s_YYMM "1503" and form "047"
        ' it is "DAT_1503.047" under the DAT directory.
        s_File = F_Dir(a_Cnf, "DAT") & "\DAT_" & Left(s_YYMM, 2) & Right(s_YYMM, 2) & "." & s_FFF
        s_FFF_RR_YYMM = s_FFF & N_Char(i_RR) & Left(s_YYMM, 2) & Right(s_YYMM, 2)

        ' i_RR is a 1-based section number, so section 3 takes a_DD(2).
        a = a_DD(i_RR - 1)

        Dim b As Object() = New Object(5) {}

        ' The entry layout is shared with A_Sel_Add_: reference id, row and column ids, data file
        ' or folder path, data matrix, comment, and a key made of form, section and period.
        b(0) = "1"
        b(1) = a_F
        b(2) = s_File
        b(3) = a

        b(4) = ""
        b(5) = s_FFF_RR_YYMM

        Call A_AddOO(a_Sel, b)

        Return b_Error

    End Function

    ''' <summary>
    ''' Handles a block that has a COD line but no period match. The range text after "COD" is
    ''' checked against s_Cod. When the code is in range, the block's lines other than the header
    ''' and those starting "COD" go to A_Sel_Add_Local. When it is not, the block is replaced by "//
    ''' 1=1" and the constant expression "1=1".
    ''' </summary>
    Private Function A_Sel_Add_Cod(ByVal s_Diap_Cod As String, ByRef a_Txt() As String, ByVal i_Log As Integer,
                                   ByVal s_Cod As String, ByRef a_Sel() As Object,
                                   ByRef a_DD() As Object, ByRef a_Cnf() As Object, ByRef a_Form() As Object,
                                   ByVal s_FFF As String, ByVal i_RR As Integer, ByVal s_YYMM As String) As Boolean

        Dim a() As String, b() As String, ss As String, ss1 As String, i As Integer, b_Error As Boolean

        ss = s_Diap_Cod
        ' F_Str receives s_Diap_Cod by reference as its third argument, so it is overwritten here.
        ' ss keeps the original line for the message title in In_Diap_Cod.
        ss1 = F_Str(s_Diap_Cod, "COD", s_Diap_Cod)
        If In_Diap_Cod(s_Cod, s_Diap_Cod.Trim, Left(s_YYMM, 2), Right(s_YYMM, 2), ss) Then
            a = Nothing
            ss = a_Txt(i_Log).Trim & vbCrLf
            Txt_Split(a, ss, vbCrLf)
            b = Nothing
            For i = 1 To a.GetUpperBound(0)
                ss1 = a(i)
                If Left(ss1, 3) <> "COD" Then
                    Call A_AddS(b, ss1)
                End If
            Next

            ' A block whose only lines are the header and COD lines has nothing to check, and this
            ' is reported as an error.
            If IsNothing(b) Then
                MsgBox("Ошибка в блоке логического контроля !!!" & vbCrLf & a_Txt(i_Log), MsgBoxStyle.Critical)
                b_Error = True
            Else

                b_Error = A_Sel_Add_Local(a(0) & vbCrLf, b, a_Txt, i_Log, s_Cod, ss1, a_Sel, a_DD, a_Cnf, a_Form, s_FFF, i_RR, s_YYMM)

            End If
        Else
            ss1 = "// 1=1" & vbCrLf & "1=1"
            a_Txt(i_Log) = ss1

        End If

        Return b_Error

    End Function

    ''' <summary>
    ''' Returns True when s_Cod lies in the range list ss, despite the local name b_Error; an empty
    ''' list shows a message and returns False. The list is split by F_A_Diap and passed through
    ''' V_A_Diap before In_Diap_Cod_ matches it.
    ''' </summary>
    Private Function In_Diap_Cod(ByVal s_Cod As String, ByVal ss As String, ByVal s_YY As String, ByVal s_MM As String, ByVal s_Inf As String) As Boolean
        Dim a() As String, b_Error As Boolean

        If ss.Length = 0 Then
            MsgBox("Не выделен диапазон кодов !!!", MsgBoxStyle.Critical, s_Inf)
        Else
            a = Nothing
            Call F_A_Diap(ss, a)
            Call V_A_Diap(a)
            If In_Diap_Cod_(s_Cod, a) Then
                b_Error = True
            End If

        End If

        Return b_Error

    End Function

    ''' <summary>
    ''' Entries without "-" must equal the code as text, so "047" does not match an entry "47".
    ''' Entries with "-" are compared as integers, so "047" lies in "40-50" because 40 &lt;= 47
    ''' &lt;= 50. Returns False when nothing matches.
    ''' </summary>
    Function In_Diap_Cod_(ByVal s_Cod As String, ByVal aa() As String) As Boolean
        Dim i As Integer, ss1 As String, ss2 As String

        For i = 0 To aa.GetUpperBound(0)
            ss1 = aa(i)
            ss2 = ""
            If ss1.IndexOf("-") = -1 Then
                If s_Cod = ss1 Then
                    In_Diap_Cod_ = True
                    Exit Function
                End If
            Else
                ss1 = F_Str(ss1, "-", ss2)
                If CInt(s_Cod) >= CInt(ss1) And CInt(s_Cod) <= CInt(ss2) Then
                    In_Diap_Cod_ = True
                    Exit Function
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Matches the current two-digit year and month against a PERIOD range list. When Is_Diap_Local
    ''' accepts the list, entries are full YYYYMM values compared as text: year "15" becomes "2015"
    ''' (years above "50" get "19"), so "201503" lies in "201501-201506". Otherwise entries are
    ''' month numbers, so month "03" lies in "1-6". Returns False when the list is empty or V_A_Diap
    ''' reports an error.
    ''' </summary>
    Private Function In_Diap_PERIOD(ByVal ss As String, ByVal s_YY As String, ByVal s_MM As String, ByVal s_Inf As String,
                                    ByRef b_Period_Local As Boolean) As Boolean
        Dim a() As String, b_Error As Boolean, i_Start As Integer, i_End As Integer, i_MM As Integer, i As Integer
        Dim ss1 As String, ss2 As String, ss_YYMM As String
        If ss.Length = 0 Then
            MsgBox("Не выделен диапазон периодов !!!", MsgBoxStyle.Critical, s_Inf)
        Else
            a = Nothing
            Call F_A_Diap(ss, a)
            b_Error = V_A_Diap(a)
            If Not b_Error Then

                If Is_Diap_Local(a) Then
                    ' b_Period_Local stays True only if a local entry matched; it is reset below,
                    ' and the month-only branch never touches it.
                    b_Period_Local = True
                    If s_YY > "50" Then
                        s_YY = "19" & s_YY
                    Else
                        s_YY = "20" & s_YY
                    End If
                    ss_YYMM = s_YY & s_MM
                    For i = 0 To a.GetUpperBound(0)
                        ss2 = a(i)
                        ' IndexOf > 0 requires text before the hyphen, so an entry starting with
                        ' "-" is compared as a single value.
                        If ss2.IndexOf("-") > 0 Then
                            ss1 = ""
                            ss2 = F_Str(ss2, "-", ss1)
                            If ss_YYMM >= ss2 And ss_YYMM <= ss1 Then
                                In_Diap_PERIOD = True
                                Exit For
                            End If
                        Else
                            If ss_YYMM = ss2 Then
                                In_Diap_PERIOD = True
                                Exit For
                            End If
                        End If
                    Next


                    If Not In_Diap_PERIOD Then b_Period_Local = False
                Else

                    i_MM = CInt(s_MM)
                    For i = 0 To a.GetUpperBound(0)
                        ss2 = a(i)
                        If ss2.IndexOf("-") > 0 Then
                            ss1 = ""
                            ss2 = F_Str(ss2, "-", ss1)
                            i_Start = CInt(ss2)
                            i_End = CInt(ss1)
                            If i_MM >= i_Start And i_MM <= i_End Then
                                In_Diap_PERIOD = True
                                Exit For
                            End If
                        Else
                            If i_MM = CInt(ss2) Then
                                In_Diap_PERIOD = True
                                Exit For
                            End If
                        End If
                    Next

                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Handles a relative period written as "-N" or "-N-M": N years back and, optionally, M months
    ''' back from s_YYMM. The shifted period must have a catalogued form (V_FFF), and the section
    ''' must exist in it (V_RR_Id); only then is s_YYMM replaced. Text after the offsets, with "//"
    ''' removed, becomes s_Comment. With both offsets zero, nothing is checked and False is
    ''' returned.
    ''' </summary>
    Private Function V_RR_Last(ByVal ss As String, ByRef s_YYMM As String, ByRef a_Form() As Object,
                       ByVal s_RR As String, ByVal s_FFF As String, ByVal s_Sel As String,
                               ByRef s_Comment As String, ByRef s_BasePer As String) As Boolean
        Dim i_Last As Integer, i_Year As Integer, i As Integer
        Dim ss_YY As String, ss_MM As String, ss_Rest As String = ""
        Dim ss_Last As String
        ss = Mid(ss, 2).Trim
        ss_Last = NN(ss, ss_Rest)
        i_Last = CInt(ss_Last)
        ss = ss_Rest.Trim
        If Left(ss, 1) = "-" Then
            ss = Mid(ss, 2).Trim
            ss_Last = NN(ss, ss_Rest)
            i_Year = CInt(ss_Last)
            ss = ss_Rest.Trim
        End If

        If ss.Length >= 2 Then
            s_Comment = ss.Replace("//", "").Trim
        Else
            s_Comment = ""
        End If

        If i_Last + i_Year > 0 Then
            s_BasePer = ""
            ss_YY = Left(s_YYMM, 2)
            ss_MM = Right(s_YYMM, 2)


            If i_Year > 0 Then
                i = CInt(ss_MM) - i_Year
                If i <= 0 Then
                    ' A month before January borrows a year. With s_YYMM "1503" and "-1-5": 3-5 =
                    ' -2 gives month 12-2 = 10, and the lookup goes two years back, so the
                    ' period is "1310".
                    i = 12 + i
                    i_Last += 1
                End If
                ss_MM = N_Char(i)
            End If

            If i_Last > 0 Then
                ' Adding 100 before subtracting wraps across the century: year "02" minus 3 gives
                ' 99, while "15" minus 1 gives 114, which is reduced to 14.
                i = 100 + CInt(ss_YY) - i_Last
                If i >= 100 Then
                    i = i - 100
                End If
                ss_YY = N_Char(i)
            End If

            V_RR_Last = V_FFF(a_Form, s_FFF, ss_YY & ss_MM, s_BasePer)

            If Not V_RR_Last Then
                V_RR_Last = V_RR_Id(a_Form, s_RR, s_FFF, s_Sel, s_Comment, s_BasePer)

                s_YYMM = ss_YY & ss_MM
            End If

        End If


    End Function

    ''' <summary>
    ''' Finds the base period of form s_FFF that applies at s_YYMM. All catalogued base periods for
    ''' that code are sorted and scanned from the latest down, and the first one not after the
    ''' target wins. With versions "201001" and "201401" and target "1503", "201401" is chosen.
    ''' Returns True, with a message, when the code is unknown or every version starts later.
    ''' </summary>
    Private Function V_FFF(ByRef a_Form() As Object, ByVal s_FFF As String, ByVal s_YYMM As String, ByRef s_Base_Per As String) As Boolean
        Dim s_YYYY As String, s_MM As String, b_Find As Boolean, a_FFF() As String = Nothing
        Dim i As Integer, ss_Form_Per As String
        ' The whole four-character value is compared with "50", so "1503" maps to 2015, "9912" to
        ' 1999, and "5001" to 1950.
        s_YYYY = IIf(s_YYMM > "50", "19" & Left(s_YYMM, 2), "20" & Left(s_YYMM, 2))
        s_MM = Right(s_YYMM, 2)

        b_Find = False
        For i = 0 To a_Form.GetUpperBound(0)
            If a_Form(i)(STAT.i_FORM_COD) = s_FFF Then
                Call A_AddS(a_FFF, a_Form(i)(STAT.i_FORM_BASE_PER))
            End If
        Next
        If IsNothing(a_FFF) Then
            MsgBox("ОШИБКА !!! Недопустимое значение кода формы.", MsgBoxStyle.Critical, s_FFF)
            V_FFF = True
        Else
            System.Array.Sort(a_FFF)
            For i = a_FFF.GetUpperBound(0) To 0 Step -1
                ss_Form_Per = a_FFF(i)
                If ss_Form_Per <= s_YYYY & s_MM Then
                    b_Find = True
                    s_Base_Per = ss_Form_Per
                    Exit For
                End If
            Next
            If Not b_Find Then
                MsgBox("ОШИБКА !!! Форма некаталогизирована для данного отчетного периода.", MsgBoxStyle.Critical, s_FFF & " " & s_YYYY & " " & s_MM)
                V_FFF = True
            End If
        End If

    End Function

    ''' <summary>
    ''' Handles an absolute period. "LAST m" means month m of the year before s_YYMM, and "YEAR m"
    ''' means month m of the same year; anything else is read as six-digit YYYYMM text with spaces
    ''' removed. For s_YYMM "1503", both "LAST 06" and "201406" give "1406". On success s_YYMM is
    ''' replaced and the trailing text becomes s_Comment. Text of four characters or fewer, or a
    ''' value that is not six characters, returns False with nothing changed.
    ''' </summary>
    Private Function V_RR_FIX(ByVal ss As String, ByRef s_YYMM As String, ByRef a_Form() As Object,
                              ByVal s_RR As String, ByVal s_FFF As String, ByVal s_Sel As String,
                               ByRef s_Comment As String, ByRef s_BasePer As String) As Boolean
        Dim ss_Rest As String
        Dim ss_YY As String, ss_MM As String, i_Last_Year As Boolean
        Dim ss_Year As String

        ss_Rest = ""
        If ss.Length > 4 Then
            If ss.Substring(0, 4) = "LAST" Or ss.Substring(0, 4) = "YEAR" Then
                If ss.Substring(0, 4) = "LAST" Then
                    i_Last_Year = True
                End If
                ss_Rest = ""
                ' Substring(5) skips the keyword and the one character after it.
                ss = ss.Substring(5)
                ss_MM = NN(ss, ss_Rest)
                If ss_MM.Length = 0 Then
                    MsgBox("Не выделен номер месяца !!!", MsgBoxStyle.Critical, s_Sel)
                    V_RR_FIX = True
                Else
                    ss_MM = N_Char(CInt(ss_MM))
                    ss_YY = Left(s_YYMM, 2)
                    ss_Year = ""
                    If ss_YY > "50" Then
                        ss_Year = "19" & ss_YY
                    Else
                        ss_Year = "20" & ss_YY
                    End If

                    ' The year is worked out in four digits first, so "LAST" in 2000 gives 1999,
                    ' and only its last two digits, "99", go into the period.
                    If i_Last_Year Then ss_Year = CInt(ss_Year) - 1

                    If Not V_RR_FIX Then


                        ss_YY = Right(ss_Year, 2)
                        V_RR_FIX = V_FFF(a_Form, s_FFF, ss_YY & ss_MM, s_BasePer)

                        If Not V_RR_FIX Then
                            V_RR_FIX = V_RR_Id(a_Form, s_RR, s_FFF, s_Sel, s_Comment, s_BasePer)

                            ss = ss_Rest.Trim
                            If ss.Length >= 2 Then
                                s_Comment = ss.Replace("//", "").Trim
                            Else
                                s_Comment = ""
                            End If

                            s_YYMM = ss_YY & ss_MM
                        End If
                    End If

                End If

            Else
                ss_Rest = ""
                ss = ss.Replace(" ", "")
                ss = NN(ss, ss_Rest)
                If ss.Length = 6 Then
                    ss_YY = ss.Substring(2, 2)
                    ss_MM = ss.Substring(4, 2)

                    V_RR_FIX = V_FFF(a_Form, s_FFF, ss_YY & ss_MM, s_BasePer)

                    If Not V_RR_FIX Then
                        V_RR_FIX = V_RR_Id(a_Form, s_RR, s_FFF, s_Sel, s_Comment, s_BasePer)

                        ss = ss_Rest.Trim
                        If ss.Length >= 2 Then
                            s_Comment = ss.Replace("//", "").Trim
                        Else
                            s_Comment = ""
                        End If

                        s_YYMM = ss_YY & ss_MM

                    End If

                End If

            End If

        End If

    End Function

    ''' <summary>
    ''' Loads a data matrix from s_File using the row and column ids in a_SG (rows in slot 0,
    ''' columns in slot 1). a_DD first gets one row of "0" strings per row id, each as wide as the
    ''' column list. Each data line starting with a digit then fills the row whose id matches its
    ''' first field. Returns True and sets a_DD to Nothing on a row number above the row count or a
    ''' wrong field count; an empty file returns False without filling a_DD.
    ''' </summary>
    Function F_A_DD(ByVal s_File As String, ByVal a_SG() As Object, ByRef a_DD() As Object) As Boolean

        Dim ss As String, b_Error As Boolean
        Dim a_Str() As String, a_Gr() As String, a() As String, aa() As String, i As Integer, j As Integer, i_Str As Integer

        ' Read without an explicit encoding, unlike the catalogue files, which use
        ' Encoding.Default.
        ss = IO.File.ReadAllText(s_File).Trim
        If ss.Length = 0 Then
            MsgBox("Разрушен файл данных !!!", MsgBoxStyle.Critical, s_File)
            Exit Function
        Else
            a_Str = a_SG(0)
            a_Gr = a_SG(1)
            For i = 0 To a_Str.GetUpperBound(0)
                ReDim aa(a_Gr.GetUpperBound(0))
                For j = 0 To aa.GetUpperBound(0)
                    aa(j) = "0"
                Next j
                Call A_AddOS(a_DD, aa)
            Next
            ss = Del_All(ss) : ss = ss & vbCrLf
            'само чтение
            a = Nothing
            Txt_Split(a, ss, vbCrLf)
            For i = 0 To a.GetUpperBound(0)
                ss = a(i).Trim
                If IsNumeric(ss.Substring(0, 1)) Then
                    ' Fields are split on single spaces. With two columns, "2 10 20" has upper
                    ' bound 2 = 1 + 1 and writes "10" and "20" into the row whose id is "2".
                    aa = ss.Split(" ")
                    ' The first field is compared numerically with the number of row ids before
                    ' the row is looked up.
                    If CInt(aa(0)) > a_Str.GetUpperBound(0) + 1 Then
                        MsgBox("Количество строк в матрице данных больше каталогизированного значения !!!" & vbCrLf & vbCrLf & aa(0) & " > " & a_Str.GetUpperBound(0) + 1, MsgBoxStyle.Critical)
                        b_Error = True
                        Exit For
                    Else
                        If aa.GetUpperBound(0) = a_Gr.GetUpperBound(0) + 1 Then
                            ss = aa(0)
                            i_Str = A_ScanS(a_Str, ss)
                            ' An unknown row id only shows a message; the line is skipped and
                            ' b_Error stays False.
                            If i_Str = -1 Then
                                MsgBox("При чтении матрицы данных не найден идентификатор строки !!!", MsgBoxStyle.Critical, s_File)
                            Else
                                For j = 1 To aa.GetUpperBound(0)
                                    a_DD(i_Str)(j - 1) = aa(j)
                                Next j
                            End If
                        Else
                            MsgBox("Количество граф в матрице данных не совпадает с каталогизированным значением !!!" & vbCrLf & vbCrLf & s_File, MsgBoxStyle.Critical, aa.GetUpperBound(0) & " <> " & a_Gr.GetUpperBound(0) + 1)
                            b_Error = True
                            Exit For
                        End If

                    End If
                End If
            Next i

        End If

        If b_Error Then
            a_DD = Nothing
        End If

        Return b_Error
    End Function

    ''' <summary>
    ''' Splits a block's lines into references and conditions. A line with ":" after its first
    ''' character is passed to A_Sel_Add, and the first failure stops the loop; every other line is
    ''' kept. At least one kept line is required. a_Txt(i_Log) then becomes s_Txt followed by the
    ''' kept lines, one per line, so the stored block no longer holds the references.
    ''' </summary>
    Private Function A_Sel_Add_Local(ByVal s_Txt As String, ByVal aaa() As String, ByRef a_Txt() As String, ByVal i_Log As Integer, ByVal s_Cod As String, ByVal s_Sel As String,
                    ByRef a_Sel() As Object, ByRef a_DD() As Object,
                    ByRef a_Cnf() As Object, ByRef a_Form() As Object,
                                    ByVal s_FFF As String, ByVal i_RR As Integer, ByVal s_YYMM As String) As Boolean

        Dim a() As String = Nothing, i As Integer, b_Error As Boolean, ss As String

        For i = 0 To aaa.GetUpperBound(0)
            ss = aaa(i).Trim
            If ss.IndexOf(":") > 0 Then

                b_Error = A_Sel_Add(s_Cod, ss, a_Sel, a_DD, a_Cnf, a_Form,
                                        s_FFF, i_RR, s_YYMM)


                If Not b_Error Then


                Else
                    Exit For
                End If
            Else

                Call A_AddS(a, ss)
            End If
        Next
        If Not b_Error Then
            If IsNothing(a) Then
                MsgBox("Ошибка в блоке логического контроля " & vbCrLf & a_Txt(i_Log), MsgBoxStyle.Critical)
                b_Error = True
            Else
                For i = 0 To a.GetUpperBound(0)
                    ss = a(i)
                    s_Txt = s_Txt & ss & vbCrLf
                Next
                a_Txt(i_Log) = s_Txt
            End If
        End If

        Return b_Error


    End Function

    ''' <summary>
    ''' Resolves one reference line into an a_Sel entry. The part before ":" must pass Is_Digit.
    ''' After it, with "FIX" removed, the first word is the referenced form code and the rest names
    ''' the section and an optional period. V_FFF picks the base period for the current s_YYMM, V_RR
    ''' checks the section and may shift the period and comment, and A_Sel_Add_ adds the entry.
    ''' </summary>
    Private Function A_Sel_Add(ByVal s_Cod As String, ByVal s_Sel As String, ByRef a_Sel() As Object, ByRef a_DD() As Object,
                    ByRef a_Cnf() As Object, ByRef a_Form() As Object, ByVal s_FFF As String,
                               ByVal i_RR As Integer, ByVal s_YYMM As String) As Boolean

        Dim i As Integer
        Dim ss As String, ss_RR As String, ss_FFF As String, ss_Base_Per As String, ss_Comment As String, ss1 As String
        Dim s_YYMM_I As String
        ' s_YYMM_I keeps the period being checked, while s_YYMM may be shifted by V_RR. A_Sel_Add_
        ' receives them in the opposite roles: the unshifted one as its s_YYMM and the shifted one
        ' as its s_YYMM_I.
        s_YYMM_I = s_YYMM

        i = s_Sel.IndexOf(":")
        ss_RR = ""
        ss = F_Str(s_Sel, ":", ss_RR)
        If Is_Digit(ss) Then
            ss = ss_RR
            ss = ss.Replace("FIX", "")
            ss = ss.Trim
            If ss.Length = 0 Then
                MsgBox("Не выделена ссылка на формо-раздел-дату !!!", MsgBoxStyle.Critical, s_Sel)
                A_Sel_Add = True
            ElseIf ss.IndexOf(" ") = -1 Then
                MsgBox("Не выделен идентификатор раздела !!!", MsgBoxStyle.Critical, s_Sel)
                A_Sel_Add = True
            Else
                ss = F_Str(ss, " ", ss_RR)
                ss_FFF = ss

                ss_Base_Per = ""
                A_Sel_Add = V_FFF(a_Form, ss_FFF, s_YYMM, ss_Base_Per)


                If Not A_Sel_Add Then
                    ss_Comment = ""
                    ss_RR = ss_RR.Trim
                    ss1 = F_Str(ss_RR, " ", ss)

                    A_Sel_Add = V_RR(a_Form, ss_RR.Trim, s_Sel, ss_Comment, ss_FFF, ss_Base_Per, s_YYMM)
                    If Not A_Sel_Add Then

                        A_Sel_Add = A_Sel_Add_(s_Cod, s_FFF, N_Char(i_RR), s_YYMM_I, s_Sel, a_Sel, a_DD, a_Cnf, a_Form, ss_FFF, ss1, s_YYMM, ss_Comment, ss_Base_Per)
                    End If
                End If

            End If

        Else

            MsgBox("Нечисловая ссылка на формо-раздел-дату !!!", MsgBoxStyle.Critical, s_Sel)
            A_Sel_Add = True

        End If

    End Function

    ''' <summary>
    ''' Parses the text after the form code. A single word is the section id, used with the current
    ''' period. Otherwise the first word is the section and the rest decides the branch: a "//"
    ''' comment keeps the period, a leading "-" goes to V_RR_Last for a relative period, and
    ''' anything else goes to V_RR_FIX for LAST, YEAR or a YYYYMM value.
    ''' </summary>
    Private Function V_RR(ByRef a_Form() As Object, ByVal ss As String, ByVal s_Sel As String, ByRef s_Comment As String, ByVal s_FFF As String, ByRef s_BasePer As String, ByRef s_YYMM As String) As Boolean

        Dim ss_Last_RR As String, ss_Rest As String

        If ss.IndexOf(" ") = -1 Then
            ss_Last_RR = ss
            V_RR = V_RR_Id(a_Form, ss_Last_RR, s_FFF, s_Sel, s_Comment, s_BasePer)

        Else
            ss_Rest = ""
            ss_Last_RR = F_Str(ss, " ", ss_Rest)
            ss = ss_Rest.Trim
            If Left(ss, 2) = "//" Then
                s_Comment = ss
                V_RR = V_RR_Id(a_Form, ss_Last_RR, s_FFF, s_Sel, s_Comment, s_BasePer)
            ElseIf Left(ss, 1) = "-" Then
                V_RR = V_RR_Last(ss, s_YYMM, a_Form, ss_Last_RR, s_FFF, s_Sel, s_Comment, s_BasePer)
            Else
                V_RR = V_RR_FIX(ss, s_YYMM, a_Form, ss_Last_RR, s_FFF, s_Sel, s_Comment, s_BasePer)

            End If
        End If

    End Function


    ''' <summary>
    ''' Checks that section s_RR exists in the form entry with code s_FFF and base period s_BasePer.
    ''' Ids match as text or through Int, so "05" and "5" are the same section. An empty comment
    ''' becomes a default built from the form code and section id, and a comment starting with "//"
    ''' has every "//" removed.
    ''' </summary>
    Private Function V_RR_Id(ByRef a_Form() As Object,
                       ByVal s_RR As String, ByVal s_FFF As String, ByVal s_Sel As String,
                               ByRef s_Comment As String, ByRef s_BasePer As String) As Boolean
        Dim a_F() As Object = Nothing
        Dim i As Integer

        Dim b_Error As Boolean, b_Find As Boolean

        For i = 0 To a_Form.GetUpperBound(0)
            If a_Form(i)(STAT.i_FORM_COD) = s_FFF And a_Form(i)(STAT.i_FORM_BASE_PER) = s_BasePer Then
                a_F = a_Form(i)(STAT.i_FORM_RR)
                Exit For
            End If
        Next

        For i = 0 To a_F.GetUpperBound(0)
            If a_F(i)(0) = s_RR Or Int(a_F(i)(0)) = Int(s_RR) Then
                b_Find = True
                Exit For
            End If
        Next

        If Not b_Find Then
            MsgBox("Недопустимое значение идентификатора раздела !!!", MsgBoxStyle.Critical, s_Sel)
            b_Error = True
        End If

        If s_Comment.Length = 0 Then
            s_Comment = "Форма_" & s_FFF & "_раздел_" & s_RR

        Else
            If Left(s_Comment, 2) = "//" Then
                s_Comment = s_Comment.Replace("//", "").Trim
            End If

        End If


        V_RR_Id = b_Error
    End Function

    ''' <summary>
    ''' Builds the a_Sel entry for a resolved reference. The arguments without a suffix describe the
    ''' section being checked; those ending in _I describe the referenced form, section and period.
    ''' When the reference points at the same form and section and at the period shown in the STAT
    ''' window, the in-memory a_DD row is used. Otherwise the matrix is loaded from a file under the
    ''' DAT directory if that file exists, and left Nothing if it does not.
    ''' </summary>
    Private Function A_Sel_Add_(ByVal s_Cod As String, ByVal s_FFF As String, ByVal s_RR As String, ByVal s_YYMM As String,
                    ByVal s_Sel As String, ByRef a_Sel() As Object, ByRef a_DD() As Object,
                    ByRef a_Cnf() As Object, ByRef a_Form() As Object, ByVal s_FFF_I As String,
                        ByVal s_RR_I As String, ByVal s_YYMM_I As String,
                               ByVal s_Comment As String, ByVal s_Base_Per As String) As Boolean

        Dim ss_YYYY As String, ss_Cod As String, ss_YYMM As String, ss_MM As String
        Dim ss_File_GR As String, ss_File_DD As String, b_Error As Boolean

        Dim ss_Sel As String, ss_Txt As String

        Dim a_Form_ As Object()
        Dim a_Gr() As String, a_Gr_ As String(), a_F_ As Object()
        Dim i As Integer

        ss_Sel = ""
        ' The part F_Str returns for the ":" delimiter, trimmed, becomes the entry's reference id
        ' in slot 0.
        ss_Cod = F_Str(s_Sel, ":", ss_Sel)
        ss_Cod = ss_Cod.Trim

        ' The current period comes from the window's month and year boxes. The year goes through
        ' N_Char_ with width 4 and keeps only the characters after the first two.
        ss_MM = N_Char(CInt(WindowsApplication1.STAT.Text_MM.Text.Trim))
        ss_YYMM = N_Char_(CInt(WindowsApplication1.STAT.Text_YYYY.Text.Trim), 4).Substring(2)
        a_F_ = Nothing : a_Gr_ = Nothing
        For i = 0 To a_Form.GetUpperBound(0)
            If a_Form(i)(STAT.i_FORM_COD) = s_FFF_I And a_Form(i)(STAT.i_FORM_BASE_PER) = s_Base_Per Then
                a_F_ = a_Form(i)(STAT.i_FORM_RR)
                Exit For
            End If
        Next


        a_Gr_ = Nothing : a_Gr = Nothing
        For i = 0 To a_F_.GetUpperBound(0)
            If a_F_(i)(0) = s_RR_I Or Int(a_F_(i)(0)) = Int(s_RR_I) Then
                a_Gr_ = a_F_(i)(1)
                a_Gr = a_F_(i)(2)
                Exit For
            End If
        Next


        a_F_ = Nothing
        Call A_AddOS(a_F_, a_Gr_)
        Call A_AddOS(a_F_, a_Gr)

        If Left(s_YYMM_I, 2) > "50" Then
            ss_YYYY = "19" & ss_YYMM
        Else
            ss_YYYY = "20" & ss_YYMM
        End If

        a_Form_ = Nothing 'новый формат файла
        ' Data for other periods lives in one folder per period and form: with DAT directory
        ' "D:\DAT", period "1406", form "047", s_Cod "12345" and section "3", the file is
        ' "D:\DAT\DAT_1406.047\12345.3".
        ss_File_DD = F_Dir(a_Cnf, "DAT") & "\DAT_" & Left(s_YYMM_I, 2) & Right(s_YYMM_I, 2) & "." & s_FFF_I
        ss_File_GR = ss_File_DD & "\" & s_Cod & "." & s_RR_I

        ss_Txt = ""
        If s_YYMM_I = ss_YYMM & ss_MM And s_FFF = s_FFF_I And s_RR = s_RR_I Then
            ss_Txt = s_FFF & s_RR & ss_YYMM & ss_MM
            a_Form_ = a_DD(CInt(s_RR) - 1)
        Else
            ' An empty referenced section falls back to the section being checked, both for the
            ' file name and for slot 5.
            If s_RR_I.Length = 0 Then
                ss_Txt = s_RR
                ss_File_GR = ss_File_DD & "\" & s_Cod & "." & s_RR
            Else
                ss_Txt = s_RR_I
            End If

            If IO.File.Exists(ss_File_GR) Then

                b_Error = F_A_DD(ss_File_GR, a_F_, a_Form_)

            End If
        End If

        Dim a_Item() As Object
        ReDim a_Item(5)
        a_Item(0) = ss_Cod
        a_Item(1) = a_F_
        a_Item(2) = ss_File_DD
        a_Item(3) = a_Form_

        a_Item(4) = s_Comment
        a_Item(5) = ss_Txt
        Call A_AddOO(a_Sel, a_Item)

        A_Sel_Add_ = b_Error
    End Function

    ''' <summary>
    ''' Entry point for one section's logic checks. Each block of a_Txt is split into lines. A block
    ''' opening with "//" goes to F_A_Sel_ for PERIOD and COD handling; in other blocks, every line
    ''' with ":" after its first character is resolved by A_Sel_Add. The first error stops the scan.
    ''' If no entry was added at all, A_Sel_Add1 adds the section's own data, and its error is ORed
    ''' with the earlier result.
    ''' </summary>
    Function F_A_Sel(ByVal s_Cod As String, ByRef a_Sel() As Object, ByRef a_DD() As Object, ByRef a_Txt() As String, ByRef a_Cnf() As Object, ByRef a_Form() As Object,
                          ByVal s_FFF As String, ByVal i_RR As Integer, ByVal s_BasePer As String, ByVal s_YYMM As String) As Boolean

        Dim a() As String, i As Integer, j As Integer
        Dim ss As String


        For i = 0 To a_Txt.GetUpperBound(0)
            ss = a_Txt(i).Trim & vbCrLf

            a = Nothing
            Txt_Split(a, ss, vbCrLf)
            If Left(ss, 2) = "//" Then
                F_A_Sel = F_A_Sel_(s_Cod, a_Sel, a_DD, a_Txt, i, a_Cnf, a_Form, s_FFF, i_RR, s_BasePer, s_YYMM)
            Else
                For j = 0 To a.GetUpperBound(0)
                    ss = a(j)
                    If ss.IndexOf(":") > 0 Then
                        ' A reference without a comment gets " //" appended, so its section part
                        ' ends with a comment marker and V_RR takes its comment branch, keeping
                        ' the current period.
                        If ss.IndexOf("//") = -1 Then ss = ss & " //"
                        F_A_Sel = A_Sel_Add(s_Cod, ss, a_Sel, a_DD, a_Cnf, a_Form, s_FFF, i_RR, s_YYMM)
                        If F_A_Sel Then Exit For

                    ElseIf ss.IndexOf(":") = 0 Then
                        MsgBox("Не выделена ссылка на формо-раздел-дату !!!", MsgBoxStyle.Critical, ss)
                        F_A_Sel = True
                        Exit For
                    End If
                Next j
            End If
            If F_A_Sel Then Exit For
        Next i


        If IsNothing(a_Sel) Then
            F_A_Sel = A_Sel_Add1(s_Cod, a_Sel, a_DD, a_Cnf, a_Form, s_FFF, i_RR, s_YYMM, s_BasePer) Or F_A_Sel
        End If
    End Function



    ''' <summary>
    ''' Scans from the line after the header for the first PERIOD line whose range In_Diap_PERIOD
    ''' accepts in local YYYYMM mode for s_YYMM; the function's own return value doubles as that
    ''' flag. Once it is set, the following lines up to the next PERIOD line are added to aaa.
    ''' Returns False, with aaa untouched, when no local range matches.
    ''' </summary>
    Private Function F_b_Period_Local(ByVal aa() As String, ByRef aaa() As String, ByVal s_YYMM As String) As Boolean
        Dim i As Integer, ss As String

        For i = 1 To aa.GetUpperBound(0)
            ss = aa(i).Trim
            If F_b_Period_Local Then
                If ss.Length > 7 And Left(ss, 6) = "PERIOD" Then
                    Exit For
                Else
                    Call A_AddS(aaa, ss)
                End If
            Else
                If ss.Length > 7 And Left(ss, 6) = "PERIOD" Then
                    ' Substring(7) drops "PERIOD" and the character after it; the whole line is
                    ' passed as the message title.
                    Call In_Diap_PERIOD(ss.Substring(7).Trim, Left(s_YYMM, 2), Right(s_YYMM, 2), ss, F_b_Period_Local)
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Returns True when some PERIOD line matches s_YYMM. A line with "&lt;" compares the
    ''' four-digit current period with the value after "&lt;": "1503" becomes 201503, which is below
    ''' 201601, so b_Period_Menshe is set. Other PERIOD lines are range lists for In_Diap_PERIOD,
    ''' and the first match ends the scan. A block holding only a header line shows a message and
    ''' returns False.
    ''' </summary>
    Private Function F_b_Period_(ByVal aa() As String, ByVal s_YYMM As String, ByRef b_Period_Menshe As Boolean) As Boolean
        Dim i As Integer, ss As String, ss_Start As String, ss_Period As String, b_Return As Boolean
        Dim b_Period_Local As Boolean

        ss_Start = ""
        ss_Period = ""
        ss = ""
        If aa.GetUpperBound(0) = 0 Then
            MsgBox("В блоке логических соотношений присутствует только комментарий !!!", MsgBoxStyle.Critical, aa(0))
            Exit Function
        End If

        For i = 1 To aa.GetUpperBound(0)
            ss = aa(i).Trim
            If ss.Length > 7 And Left(ss, 6) = "PERIOD" Then
                If ss.IndexOf("<") > 0 Then
                    ss_Start = F_Str(ss, "<", ss_Period)
                    If Left(s_YYMM, 2) > "50" Then
                        ss = "19" & s_YYMM
                    Else
                        ss = "20" & s_YYMM
                    End If

                    If CInt(ss) < CInt(ss_Period) Then
                        b_Period_Menshe = True
                        b_Return = True
                    End If

                ElseIf In_Diap_PERIOD(ss.Substring(7).Trim, Left(s_YYMM, 2), Right(s_YYMM, 2), ss, b_Period_Local) Then
                    b_Return = True
                    Exit For
                End If
            End If
        Next
        Return b_Return
    End Function

    ''' <summary>
    ''' Narrows aa to the PERIOD group that applies to s_YYMM. When a "&lt;" limit was hit, the
    ''' group starts at the first PERIOD line in the block and ends at the next one. Otherwise it
    ''' starts at the first matching PERIOD line and runs until a PERIOD line that does not match.
    ''' If F_b_Period_ finds nothing, the same range scan is repeated from the position
    ''' Poz_Scan_Near returns. aa changes only when something matched.
    ''' </summary>
    Function F_b_Period(ByRef aa() As String, ByVal s_YYMM As String, ByRef b_Period_Menshe As Boolean) As Boolean
        Dim ss As String, b_Return As Boolean, i As Integer, j As Integer
        Dim b_Period As Boolean

        Dim aaa() As String = Nothing
        b_Return = F_b_Period_(aa, s_YYMM, b_Period_Menshe)

        aaa = Nothing
        ss = aa(0)

        If b_Return Then
            b_Return = False
            For i = 1 To aa.GetUpperBound(0)
                ss = aa(i)
                If ss.Length > 7 And Left(ss, 6) = "PERIOD" Then
                    If b_Period_Menshe Then
                        b_Return = True
                        Call A_AddS(aaa, aa(0))
                        If aaa.Length > 1 Then
                            Exit For
                        End If

                    Else
                        If In_Diap_PERIOD(ss.Substring(7).Trim, Left(s_YYMM, 2), Right(s_YYMM, 2), ss, b_Period) Then
                            b_Return = True
                            Call A_AddS(aaa, aa(0))
                        Else
                            If b_Return Then Exit For
                        End If
                    End If
                End If
                If b_Return Then
                    If b_Period_Menshe And aaa.Length > 1 Then
                        Call A_AddS(aaa, ss)
                    Else
                        Call A_AddS(aaa, ss)
                    End If
                End If
            Next i
            If b_Return Then
                aa = aaa
            End If
        Else
            i = Poz_Scan_Near(aa, "PERIOD")
            If i >= 0 Then
                For j = i To aa.GetUpperBound(0)
                    ss = aa(j)
                    If ss.Length > 7 And Left(ss, 6) = "PERIOD" Then
                        If In_Diap_PERIOD(ss.Substring(7).Trim, Left(s_YYMM, 2), Right(s_YYMM, 2), ss, b_Period) Then
                            b_Return = True
                            Call A_AddS(aaa, aa(0))
                        Else
                            If b_Return Then Exit For
                        End If
                    End If
                    If b_Return Then
                        Call A_AddS(aaa, ss)
                    End If

                Next j
                If b_Return Then
                    aa = aaa
                End If
            End If
        End If


        F_b_Period = b_Return
    End Function

    ''' <summary>
    ''' Returns True when the window's period, the year text followed by N_Char of the month, is
    ''' numerically below the value NN_Back returns from ss. A window period of 201503 against
    ''' 201601 gives True. An empty or non-numeric value gives False.
    ''' </summary>
    Private Function IN_Period_Menshe(ByVal ss As String) As Boolean
        Dim ss1 As String, ss_YYMM As String
        IN_Period_Menshe = False
        ss_YYMM = NN_Back(ss)
        ss1 = WindowsApplication1.STAT.Text_YYYY.Text.Trim & N_Char(CInt(WindowsApplication1.STAT.Text_MM.Text))
        If ss_YYMM.Length > 0 AndAlso IsNumeric(ss_YYMM) AndAlso Val(ss1) < Val(ss_YYMM) Then
            IN_Period_Menshe = True
        End If
    End Function


    '------------------------------------------
    '		заполнение по s_sel
    '------------------------------------------
    Private Function F_A_Sel_(ByVal s_Cod As String, ByRef a_Sel() As Object, ByRef a_DD() As Object, ByRef a_Txt() As String,
                              ByVal i_Log As Integer, ByRef a_Cnf() As Object, ByRef a_Form() As Object, ByVal s_FFF As String,
                          ByVal i_RR As Integer, ByVal s_BasePer As String, ByVal s_YYMM As String) As Boolean

        ' Handles a block that opens with "//". F_b_Period narrows a to the matching PERIOD group,
        ' and V_PERIODS may narrow it further. A group with a local YYYYMM range has its following
        ' lines resolved directly by A_Sel_Add_Local; otherwise A_Sel_Add_Period does the
        ' collecting. When no group matches but the block has PERIOD lines, it is replaced by the
        ' constant "1=1" check. A block without PERIOD lines goes through its COD line if it has
        ' one; a block with neither is left as it is and returns False.
        Dim a() As String = Nothing, ss As String, b_Return As Boolean, b_Return1 As Boolean
        Dim b_Period_Menshe As Boolean = False
        Dim ss_Sel As String = ""
        Dim aaa() As String
        Dim b_Local_Per As Boolean
        ss = a_Txt(i_Log).Trim & vbCrLf
        Txt_Split(a, ss, vbCrLf)

        aaa = Nothing
        b_Local_Per = False
        b_Return1 = F_b_Period(a, s_YYMM, b_Period_Menshe)
        If b_Return1 Then
            b_Return = V_PERIODS(a, b_Period_Menshe)
            If Not b_Return Then
                b_Local_Per = F_b_Period_Local(a, aaa, s_YYMM)
                If b_Local_Per Then
                    b_Return = A_Sel_Add_Local(a(0) & vbCrLf, aaa, a_Txt, i_Log, s_Cod, ss_Sel, a_Sel, a_DD,
                                               a_Cnf, a_Form, s_FFF, i_RR, s_YYMM)
                Else
                    b_Return = A_Sel_Add_Period(a, a_Txt, i_Log, s_Cod, ss_Sel, a_Sel, a_DD, a_Cnf, a_Form, s_FFF, i_RR, s_YYMM)
                End If
            End If

        Else


            ss_Sel = AScan_STR_Near(a, "PERIOD")



            If ss_Sel.Length > 0 Then
                ss_Sel = "// 1=1" & vbCrLf & "1=1"

                a_Txt(i_Log) = ss_Sel

            Else
                ss_Sel = AScan_STR_Near(a, "COD")
                If ss_Sel.Length > 0 Then

                    b_Return = A_Sel_Add_Cod(ss_Sel, a_Txt, i_Log, s_Cod, a_Sel, a_DD, a_Cnf, a_Form, s_FFF, i_RR, s_YYMM)

                End If

            End If

        End If


        Return b_Return
    End Function
    ''' <summary>
    ''' Picks a subgroup within the narrowed block. It first looks for a PERIOD line that also
    ''' contains "="; that line and the lines after it, up to the next PERIOD or "//" line, replace
    ''' aa after the header. Without such a line, it looks for a PERIOD line with "&lt;" whose value
    ''' IN_Period_Menshe finds later than the window's period, and keeps that group the same way.
    ''' b_Period_Menshe is cleared first and set only in the second case; with no match, aa is left
    ''' unchanged.
    ''' </summary>
    Private Function V_PERIODS(ByRef aa() As String, ByRef b_Period_Menshe As Boolean) As Boolean
        Dim ss As String, i As Integer, a() As String = Nothing, b_YYMM As Boolean
        V_PERIODS = False
        b_YYMM = False
        i = 0 : ss = ""


        ss = aa(0)
        Call A_AddS(a, ss)
        For i = 1 To aa.Length - 1
            ss = aa(i)
            If Not b_YYMM Then
                If ss.IndexOf("PERIOD") >= 0 And ss.IndexOf("=") >= 0 Then
                    b_YYMM = True
                    Call A_AddS(a, ss)
                End If
            Else
                If ss.IndexOf("PERIOD") >= 0 Or ss.Substring(0, 2) = "//" Then Exit For
                Call A_AddS(a, ss)
            End If
        Next
        If b_YYMM Then
            b_Period_Menshe = False
            aa = Nothing
            For i = 0 To a.Length - 1
                Call A_AddS(aa, a(i))
            Next

        Else
            b_Period_Menshe = False
            For i = 1 To aa.Length - 1
                ss = aa(i)
                If Not b_Period_Menshe Then
                    If ss.IndexOf("PERIOD") >= 0 And ss.IndexOf("<") >= 0 And IN_Period_Menshe(ss) Then
                        b_Period_Menshe = True
                        Call A_AddS(a, ss)
                    End If
                Else
                    If ss.IndexOf("PERIOD") >= 0 Or ss.Substring(0, 2) = "//" Then Exit For
                    Call A_AddS(a, ss)
                End If
            Next
            If b_Period_Menshe Then
                aa = Nothing
                For i = 0 To a.Length - 1
                    Call A_AddS(aa, a(i))
                Next
            End If
        End If

        If IsNothing(aa) Then V_PERIODS = True
    End Function

    ''' <summary>
    ''' Always returns False and changes no state.
    ''' </summary>
    Private Function F_() As Boolean
        F_ = False
    End Function

End Module
