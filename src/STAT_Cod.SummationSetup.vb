' Prepares the summation setup and backs the query-tree menu commands, with shared text-cleanup
' and array-scan helpers. V_Summ reads STAT_WIN.INI through F_A_Cnf_Summ and enables or disables
' STAT.Menu_Summ from the NOT_SUMM, NO_SUMM and SUM parameters. It then has V_Param_Summ parse
' each SUM file, cleaned by Del_All, into groups of codes checked against the a_Reg pairs that
' F_A_Reg_ builds. The menu functions act on STAT.Tree_View.SelectedNode, whose Tag holds a file
' or directory path: MenuApp numbers and Pasp_Create writes a new .PSP/.HTM pair, MenuPaket writes
' a .LINK list, MenuDel deletes a file. Most Boolean functions report a problem with a message box
' and return True.
Partial Module STAT_Cod

    ''' <summary>
    ''' Turns one "name code" line into a two-element pair appended to a_Reg; element 0 is the key
    ''' that A_Scan1 later matches in V_Param_Summ.
    ''' </summary>
    Function F_A_Reg_(ByRef a_Reg() As Object, ByVal ss As String) As Boolean

        Dim ob_PAR() As Object
        ReDim ob_PAR(1)

        Dim s_Name, s_NN As String

        ' Lines without any space are ignored, so a bare name never enters a_Reg.
        If ss.IndexOf(" ") >= 0 Then

            ' F_Str returns one part of the split and hands back the other through the ByRef s_NN,
            ' which is why s_NN is cleared first.
            s_NN = "" : s_Name = F_Str(ss, " ", s_NN)

            s_NN = s_NN.Trim() : s_Name = s_Name.Trim()
            ' Both parts must be non-empty after trimming, so a line such as "name   " adds
            ' nothing.
            If s_Name.Length > 0 And s_NN.Length > 0 Then

                ReDim ob_PAR(1)
                ob_PAR(0) = s_Name : ob_PAR(1) = s_NN

                A_AddOO(a_Reg, ob_PAR)
            End If
        End If

    End Function


    ''' <summary>
    ''' Normalises text in place and also returns it: tabs become spaces, then the passes run in an
    ''' order that matters. For "a" CRLF, two spaces, CRLF, "b": Del_2Space leaves one space,
    ''' Del_Hvost removes it to give "a" CRLF CRLF "b", and Del_PustStr collapses that to "a" CRLF
    ''' "b". Lines holding only spaces therefore disappear only because the space passes run before
    ''' Del_PustStr.
    ''' </summary>
    Function Del_All(ByRef s_Txt As String) As String

        s_Txt = s_Txt.Replace(Chr(9), " ").Trim()

        Dim ss As String : ss = s_Txt

        ' Text that is empty after trimming skips all passes and comes back empty.
        If s_Txt.Length > 0 Then

            Del_2Space(ss)
            Del_Hvost(ss)
            Del_HeadSpace(ss)
            Del_PustStr(ss)

            s_Txt = ss
        End If

        Return ss
    End Function

    ''' <summary>
    ''' Same as Del_All except that Del_PustStr2 keeps one blank line between blocks instead of
    ''' removing every empty line, and trailing CRLF pairs are then stripped.
    ''' </summary>
    Function Del_All_(ByRef s_Txt As String) As String

        s_Txt = s_Txt.Replace(Chr(9), " ").Trim()

        Dim ss As String : ss = s_Txt

        If s_Txt.Length > 0 Then
            Del_2Space(ss)
            Del_Hvost(ss)
            Del_HeadSpace(ss)
            Del_PustStr2(ss)
            Del_Hvost_vbCrLf(ss)

            s_Txt = ss
        End If

        Return ss
    End Function

    ''' <summary>
    ''' Removes CRLF pairs from the end one at a time; a lone trailing CR or LF is left, and an
    ''' empty string exits at once because Right returns "".
    ''' </summary>
    Function Del_Hvost_vbCrLf(ByRef ss As String) As String
        Do
            If Microsoft.VisualBasic.Right(ss, 2) <> vbCrLf Then
                Exit Do
            Else
                ss = Microsoft.VisualBasic.Left(ss, ss.Length - 2)
            End If
        Loop

        Return ss
    End Function

    ''' <summary>
    ''' Replace works on non-overlapping pairs, so one pass only halves a run; the loop repeats
    ''' until no pair is left. Five spaces go 5, 3, 2, 1.
    ''' </summary>
    Function Del_2Space(ByRef ss As String) As String

        Dim i As Long

        Do
            i = ss.IndexOf("  ")

            If i = -1 Then Exit Do

            ss = ss.Replace("  ", " ")

        Loop

        Return ss
    End Function

    ''' <summary>
    ''' Removes every space; a single Replace already does so, and the loop's second check then
    ''' finds none and exits.
    ''' </summary>
    Function Del_Space(ByRef ss As String) As String

        Dim i As Integer

        Do
            i = ss.IndexOf(" ")

            If i = -1 Then Exit Do

            ss = ss.Replace(" ", "")

        Loop

        Return ss
    End Function

    ' Удалить пробелы в хвостах 
    Function Del_Hvost(ByRef ss As String) As String

        Dim i As Long

        Do
            ' Repeats because each pass removes only one space per line end: "x", two spaces, CRLF
            ' becomes "x", one space, CRLF, then "x" CRLF.
            i = ss.IndexOf(" " & vbCrLf)

            If i = -1 Then Exit Do

            ss = ss.Replace(" " & vbCrLf, vbCrLf)

        Loop

        Return ss
    End Function

    ' Удалить пробелы в головах 
    Function Del_HeadSpace(ByRef ss As String) As String

        Dim i As Long

        Do
            ' Repeats for the same reason as Del_Hvost: CRLF plus two spaces before "x" needs two
            ' passes to become CRLF "x".
            i = ss.IndexOf(vbCrLf & " ")

            If i = -1 Then Exit Do

            ss = ss.Replace(vbCrLf & " ", vbCrLf)

        Loop

        Return ss
    End Function

    ' Удалить пустые 
    Function Del_PustStr(ByRef ss As String) As String

        Dim i As Long

        Do
            ' Only truly empty lines collapse; three CRLFs become two after one pass and one after
            ' the next.
            i = ss.IndexOf(vbCrLf & vbCrLf)

            If i = -1 Then Exit Do

            ss = ss.Replace(vbCrLf & vbCrLf, vbCrLf)

        Loop

        Return ss
    End Function

    ' Удалить пустые strok
    Function Del_PustStr2(ByRef ss As String) As String

        Dim i As Long

        Do
            ' Runs of three or more line breaks shrink until at most one blank line remains; four
            ' CRLFs go to three, then two.
            i = ss.IndexOf(vbCrLf & vbCrLf & vbCrLf)

            If i = -1 Then Exit Do

            ss = ss.Replace(vbCrLf & vbCrLf & vbCrLf, vbCrLf & vbCrLf)

        Loop

        Return ss
    End Function

    ''' <summary>
    ''' Returns True on failure. Menu_Summ is enabled only when the SHIF directory is set, no config
    ''' section carries NOT_SUMM or NO_SUMM, and some section's SUM parameter names an existing
    ''' file; the parsed summation list is then built into a_Summ.
    ''' </summary>
    Private Function V_Summ(ByVal g_a_CNF() As Object, ByVal a_Reg() As Object, ByRef a_Summ() As Object) As Boolean
        Dim obCNF_Summ() As Object = Nothing

        Dim a_Par() As String

        ' A True result means STAT_WIN.INI is missing or unreadable, so V_Summ exits returning
        ' True.
        V_Summ = F_A_Cnf_Summ(obCNF_Summ)
        If V_Summ Then Exit Function

        Dim b_ok As Boolean
        Dim K As Integer

        Dim i_File As Integer

        Dim s_File, s_RaSb, s_Par As String

        ' Формируем настройки 
        Dim s_Dir_Summ As String = F_Dir(g_a_CNF, "SHIF")
        If s_Dir_Summ.Length > 0 Then

            ' Poz_Scan_Near matches by prefix, so any parameter starting with NOT_SUMM in any
            ' section disables summation. K starts at 0, so a list with no sections also leaves
            ' the menu disabled.
            For i_File = 0 To obCNF_Summ.GetUpperBound(0)
                a_Par = obCNF_Summ(i_File)(1)
                K = Poz_Scan_Near(a_Par, "NOT_SUMM")
                If K >= 0 Then Exit For
            Next i_File

            If K = -1 Then

                For i_File = 0 To obCNF_Summ.GetUpperBound(0)
                    a_Par = obCNF_Summ(i_File)(1)
                    ' "NO_SUMM" is a distinct prefix from "NOT_SUMM", so both spellings need their
                    ' own scan.
                    K = Poz_Scan_Near(a_Par, "NO_SUMM")
                    If K >= 0 Then Exit For
                Next i_File

                If K = -1 Then

                    ' Проверяем наличие суммирования 
                    For i_File = 0 To obCNF_Summ.GetUpperBound(0)
                        a_Par = obCNF_Summ(i_File)(1)

                        s_RaSb = obCNF_Summ(i_File)(0)

                        ' The first section whose SUM parameter names an existing file in the SHIF
                        ' directory enables the menu; a missing file is reported and the scan
                        ' moves on to the next section.
                        s_Par = AScan_STR_Near(a_Par, "SUM")
                        If s_Par.Length > 0 Then
                            s_File = s_Dir_Summ & "\" & s_Par
                            If System.IO.File.Exists(s_File) Then
                                ' A section with an empty name also relabels the menu item for the
                                ' reporting-period summation.
                                If s_RaSb.Length = 0 Then
                                    STAT.Menu_Summ.Text = "Суммирование данных отчетного периода"
                                End If
                                b_ok = True
                                Exit For
                            Else
                                MsgBox(s_File, MsgBoxStyle.Critical, "Файл суммирования не существует !!!")
                            End If
                        End If

                    Next i_File
                Else
                    b_ok = False
                End If
            Else
                b_ok = False
            End If

            If b_ok Then
                STAT.Menu_Summ.Enabled = True
            Else
                STAT.Menu_Summ.Enabled = False
            End If
        End If

        ' Cleared so that a_Summ holds only the groups built in this call.
        a_Summ = Nothing

        ' Runs even when the SHIF directory is empty or the menu was disabled. A True result from
        ' V_Param_Summ is returned as is; when no groups were built the menu is disabled,
        ' otherwise V_A_Summ processes the list and its result is returned.
        V_Summ = V_Param_Summ(a_Summ, obCNF_Summ, a_Reg)
        If Not V_Summ Then
            If IsNothing(a_Summ) Then
                STAT.Menu_Summ.Enabled = False
            Else
                V_Summ = V_A_Summ(a_Summ)
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the index of the first element whose trimmed, upper-cased text starts with s_Par, or
    ''' -1 for Nothing or no match. Only the elements are upper-cased, so s_Par must be given in
    ''' upper case: "  not_summ=1" matches "NOT_SUMM".
    ''' </summary>
    Function Poz_Scan_Near(ByRef aa() As String, ByVal s_Par As String) As Integer
        Poz_Scan_Near = -1
        If Not IsNothing(aa) Then
            Dim K As Integer
            Dim ss As String
            With s_Par
                For K = 0 To aa.GetUpperBound(0)
                    ss = aa(K).ToUpper.Trim()
                    If .Length <= ss.Length And Microsoft.VisualBasic.Left(ss, s_Par.Length) = s_Par Then
                        Return K
                    End If
                Next K
            End With

        End If

    End Function

    ''' <summary>
    ''' For each config section, every parameter longer than six characters that starts with SUM
    ''' names a file in the SHIF directory. Each file's lines become an Alg list of [target code,
    ''' component codes] pairs appended to a_ALL. Codes absent from a_Reg are gathered in
    ''' v_Sum_source and reported together, and the call then returns True.
    ''' </summary>
    Function V_Param_Summ(ByRef a_ALL() As Object, ByVal a_Cnf() As Object, ByVal a_Reg() As Object) As Boolean

        Dim v_Sum_source() As Object = Nothing
        Dim ob_PAR() As Object = Nothing
        Dim a_Raz() As String = Nothing

        Dim i_File As Integer

        Dim s_Par As String

        Dim K_Par, k As Integer

        Dim s_NN, s_File, s_Dir_Summ, s_SOURCE As String

        V_Param_Summ = False : s_File = ""

        ' Формируем настройки 
        s_Dir_Summ = F_Dir(a_Cnf, "SHIF")

        For i_File = 0 To a_Cnf.GetUpperBound(0)

            s_SOURCE = a_Cnf(i_File)(0)

            Dim a_Summ() As String : a_Summ = a_Cnf(i_File)(1)

            For K_Par = 0 To a_Summ.GetUpperBound(0)

                s_Par = a_Summ(K_Par).Trim()

                ' The six-character minimum skips short values; "SUM.TXT" (7 characters) passes.
                ' The file name is built from the upper-cased parameter.
                If s_Par.Length > 6 Then

                    s_Par = s_Par.ToUpper()

                    If s_Par.Substring(0, 3) = "SUM" Then

                        s_File = s_Dir_Summ & "\" & s_Par

                        If System.IO.File.Exists(s_File) Then

                            '--------------------- 
                            Dim s_R As String = System.IO.File.ReadAllText(s_File)
                            s_R = Del_All(s_R)

                            '--------------------- Извлекаем Формы 
                            Dim a_Form_S() As String = Nothing
                            ' Cleaning first with Del_All removes blank lines and edge spaces, so
                            ' every split line carries content.
                            Txt_Split(a_Form_S, s_R, vbCrLf)

                            If IsNothing(a_Form_S) Then
                                MsgBox(s_File, MsgBoxStyle.Critical, "Ошибка в файле суммирования !!!")
                            Else

                                '--------------------- 
                                Dim b_N_11_Found As Boolean = False

                                ' Для каждой строки соберм Alg 
                                Dim Alg() As Object = Nothing, LLL As String = ""

                                '---------------------
                                For K = 0 To a_Form_S.GetUpperBound(0)

                                    s_NN = a_Form_S(K)

                                    ' A colon after the first character marks a header line that
                                    ' starts a new group; a colon at position 0 does not.
                                    If s_NN.IndexOf(":") > 0 Then
                                        ' The previous group is stored before the next header
                                        ' starts. The first header skips this because b_N_11_Found
                                        ' is still False, and a header followed directly by
                                        ' another header leaves a_Raz empty, which aborts with
                                        ' True.
                                        If b_N_11_Found Then
                                            If IsNothing(a_Raz) Then
                                                MsgBox(s_File, MsgBoxStyle.Critical, "Ошибка при формировании алгоритма суммирования !!!")
                                                V_Param_Summ = True
                                                Exit For
                                            End If

                                            ReDim ob_PAR(1)

                                            ob_PAR(0) = LLL
                                            ob_PAR(1) = a_Raz

                                            A_AddOO(Alg, ob_PAR)
                                        End If

                                        b_N_11_Found = True

                                        ' The header's own code is also checked against a_Reg, so
                                        ' an unknown target is reported with the component codes.
                                        LLL = NN_(s_NN)

                                        ' Определение Наличия Показателя в DataSetS
                                        If A_Scan1(a_Reg, LLL) = -1 Then
                                            Dim v As String()
                                            v = v_Sum_source : A_AddS(v, LLL) : v_Sum_source = v
                                        End If

                                        ' s_NN is cleared so the header code is not also added as
                                        ' a component of its own group in the step below.
                                        a_Raz = Nothing : s_NN = ""
                                    Else
                                        s_NN = NN_(s_NN)
                                    End If

                                    ' Known component codes join the current group; unknown ones
                                    ' are only collected for the final error message.
                                    If s_NN.Length > 0 Then
                                        If A_Scan1(a_Reg, s_NN) = -1 Then
                                            Dim v As String()
                                            v = v_Sum_source : A_AddS(v, s_NN) : v_Sum_source = v
                                        Else
                                            AAdd_S(a_Raz, s_NN)
                                        End If
                                    End If

                                    ' The last line closes the final group, because no later
                                    ' header will store it.
                                    If K = a_Form_S.GetUpperBound(0) Then
                                        ReDim ob_PAR(1)

                                        ob_PAR(0) = LLL
                                        ob_PAR(1) = a_Raz
                                        A_AddOO(Alg, ob_PAR)
                                    End If

                                Next K

                                '---------------------
                                If Not V_Param_Summ Then
                                    A_AddOO(a_ALL, Alg)
                                End If
                            End If

                        Else
                            ' A missing SUM file stops the scan of all remaining sections.
                            MsgBox(s_File, MsgBoxStyle.Critical, "Файл суммирования не существует !!!")
                            V_Param_Summ = True
                            Exit For
                        End If
                    End If
                End If

                If V_Param_Summ Then Exit For
            Next K_Par

            If V_Param_Summ Then Exit For
        Next i_File

        '--------------------------------- Проверяем наличие неучтенных показателей 
        Dim sS As String = ""
        ' Any unknown code fails the whole call, even though a_ALL may already hold groups; V_Summ
        ' then skips V_A_Summ because the result is True.
        If Not IsNothing(v_Sum_source) Then
            For k = 0 To v_Sum_source.GetUpperBound(0)
                sS = sS & v_Sum_source(k) & vbCrLf
            Next k

            MsgBox("Недействительное значение кода подразделения !!!" & vbCrLf & sS, MsgBoxStyle.Critical, "ОШИБКА !!!")
            V_Param_Summ = True
            Exit Function
        End If

    End Function

    ''' <summary>
    ''' Each entry of aa must be indexable, with element 0 compared case-insensitively and trimmed
    ''' against sss. Returns the first matching index, or -1 when aa is Nothing or nothing matches.
    ''' </summary>
    Function A_Scan1(ByRef aa() As Object, ByVal sss As String) As Integer
        A_Scan1 = -1
        If Not IsNothing(aa) Then
            Dim K As Integer
            Dim ss As String
            With sss
                For K = 0 To aa.GetUpperBound(0)
                    ss = aa(K)(0)
                    If ss.ToUpper.Trim() = sss.ToUpper.Trim() Then
                        Return K
                    End If
                Next K
            End With

        End If
    End Function


    ''' <summary>
    ''' STAT_WIN.INI is looked up in the process's current working directory, which may differ from
    ''' the program's folder. A missing file or a True result from A_From_File returns True;
    ''' otherwise the lines are passed to A_Cnf_Add to fill a_Cnf.
    ''' </summary>
    Private Function F_A_Cnf_Summ(ByRef a_Cnf() As Object) As Boolean

        Dim a_SS() As String
        Dim s_Paht As String = System.IO.Directory.GetCurrentDirectory()

        Dim s_File As String = s_Paht & "\STAT_WIN.INI"

        If System.IO.File.Exists(s_File) Then
            ' замечание случая , если не на диске C 

            a_SS = Nothing
            F_A_Cnf_Summ = A_From_File(a_SS, s_File)
            If F_A_Cnf_Summ Then Exit Function

            A_Cnf_Add(a_Cnf, a_SS)

        Else
            MsgBox("Отсутствует файл STAT_WIN.INI !!!", MsgBoxStyle.Critical, s_Paht)
            F_A_Cnf_Summ = True
            Exit Function
        End If

    End Function


    ''' <summary>
    ''' Same case-insensitive, trimmed match as A_Scan1 but on plain strings; a Nothing array or
    ''' search value gives -1.
    ''' </summary>
    Function A_ScanS(ByRef aa() As String, ByVal sss As String) As Integer
        A_ScanS = -1
        If Not IsNothing(aa) And Not IsNothing(sss) Then

            Dim K As Integer

            With sss
                For K = 0 To aa.GetUpperBound(0)
                    If aa(K).ToString.ToUpper.Trim() = sss.ToUpper.Trim() Then
                        Return K
                    End If
                Next K
            End With
        End If
    End Function

    ''' <summary>
    ''' Grows aa by one slot per call with ReDim Preserve, which copies the array each time, and
    ''' stores the os array reference in the new last slot.
    ''' </summary>
    Function AAdd_OS(ByRef aa() As Object, ByRef os() As String) As Boolean

        If IsNothing(aa) Then
            ReDim aa(0)
        Else
            ReDim Preserve aa(aa.GetUpperBound(0) + 1)
        End If

        aa(aa.GetUpperBound(0)) = os

    End Function

    ''' <summary>
    ''' Accepts extensions shaped like a dot, two digits and an upper-case "S", returning the
    ''' digits: ".05S" gives "05". ".12S3" fails the last-character test, ".5S" fails because "5S"
    ''' is not numeric, and ".05s" fails the case-sensitive "S" check; each returns "".
    ''' </summary>
    Function F_Old_Str(ByVal s_Ext As String) As String

        F_Old_Str = Mid(s_Ext, 2, 2)

        If Microsoft.VisualBasic.Right(s_Ext, 1) = "S" And _
           IsNumeric(F_Old_Str) And Mid(s_Ext, 1, 1) = "." Then
        Else
            F_Old_Str = ""
        End If

    End Function

    ''' <summary>
    ''' Measures a section matrix in a text file. Each line with semicolons sets i_Gr to the field
    ''' count minus two, so "a;b;c;" (four fields) gives 2. Counting starts after the first such
    ''' line: each following line without a semicolon adds one to i_Str until the first empty line.
    ''' Either count ending at zero is reported and returns True.
    ''' </summary>
    Private Function F_Str_Gr(ByVal s_File As String, ByRef i_Str As Integer, ByRef i_Gr As Integer) As Boolean

        Dim i As Integer

        i_Str = 0
        i_Gr = 0

        Dim s As String = System.IO.File.ReadAllText(s_File).Trim
        Dim a() As String

        If s.Length = 0 Then
            F_Str_Gr = True
            MsgBox("Ошибка !!! Файл пустой :" & vbCrLf & s_File)
        Else

            ' After Trim the text ends with content, so the appended line break guarantees an
            ' empty final line that stops the row count.
            s = s & vbCrLf

            a = s.Split(vbCrLf)

            Dim yy As Integer, x As String
            Dim bb() As String


            Dim b_Start As Boolean
            For i = 0 To a.GetUpperBound(0)

                x = a(i).Trim

                yy = x.IndexOf(";")
                If yy >= 0 Then

                    bb = x.Split(";")

                    i_Gr = bb.GetUpperBound(0) - 1
                    b_Start = True

                ElseIf b_Start Then
                    If x.Length = 0 Then Exit For
                    i_Str = i_Str + 1
                End If
            Next i
        End If

        If i_Str = 0 Or i_Gr = 0 Then
            F_Str_Gr = True
            MsgBox("Ошибка неверно определена размерность матрицы раздела в файле :" & vbCrLf & s_File, MsgBoxStyle.Critical)
            Exit Function
        End If

    End Function

    ''' <summary>
    ''' Every character of each element must be "-" or a digit according to Is_Digit. The first bad
    ''' element is shown in the message and ends the check with True.
    ''' </summary>
    Function V_A_Diap(ByVal aa() As String) As Boolean
        V_A_Diap = False
        Dim c As Char
        Dim K, i As Integer
        Dim s As String
        For K = 0 To aa.GetUpperBound(0)
            s = aa(K)
            For i = 0 To s.Length - 1
                c = s.Substring(i, 1)
                If c <> "-" Then
                    If Not Is_Digit(c) Then
                        MsgBox("Нечисловое значение в записи диапазона !!!", MsgBoxStyle.Critical, s)
                        V_A_Diap = True
                        Exit For
                    End If
                End If
            Next

            If V_A_Diap Then Exit Function
        Next K
    End Function


    ''' <summary>
    ''' True when any element is a six-character code, or a range whose part returned by F_Str
    ''' before the "-" is six characters long; otherwise the default False. An element starting with
    ''' "-" has IndexOf 0, so it takes the length-six test on the whole text.
    ''' </summary>
    Function Is_Diap_Local(ByVal aa() As String) As Boolean

        Dim K As Integer
        Dim s, sss As String
        For K = 0 To aa.GetUpperBound(0)
            s = aa(K)
            If s.IndexOf("-") > 0 Then
                sss = "" : s = F_Str(s, "-", sss)
                If s.Length <> 6 Then
                    Continue For
                End If
                Is_Diap_Local = True
                Exit Function
            Else
                If s.Length = 6 Then
                    Is_Diap_Local = True
                    Exit Function
                End If
            End If
        Next K

    End Function

    '---------------------------------------------------------------------------------------- 
    Function F_A_Diap(ByVal ss As String, ByRef aa() As String) As Boolean

        ' Skips everything before the first digit, removes all spaces, then splits on commas,
        ' appending each piece to aa. "range 1-5, 7" gives "1-5" and "7"; a trailing or doubled
        ' comma appends an empty piece. Text with no digit is split unchanged.
        F_A_Diap = False

        Dim i As Integer
        Dim c As Char

        For i = 0 To ss.Length - 1
            c = ss.Substring(i, 1)

            If IsNumeric(c) Then
                ss = ss.Substring(i)
                Exit For
            End If
        Next

        '--------------------------------- 
        Dim s_Diak As String = ""
        ' Del_Space takes ss ByRef, so the spaces are removed in place without using the return
        ' value.
        Del_Space(ss)

        For i = 0 To ss.Length - 1
            c = ss.Substring(i, 1)
            If CStr(c) = "," Then
                A_AddS(aa, s_Diak) : s_Diak = ""
            Else
                s_Diak = s_Diak & c
            End If
        Next i

        A_AddS(aa, s_Diak)

    End Function


    Function Tree_Expand(ByRef o_Node As TreeNode) As Boolean

        Tree_Expand = False
        ' поиск файлов в каталоге и добавление в тэг 

        Dim s_Dir As String = ""
        ' The node path is turned into a directory path by treating " >> " as the separator,
        ' collapsing doubled backslashes and dropping the first character.
        s_Dir = o_Node.FullPath

        s_Dir = s_Dir.Replace(" >> ", "\")
        s_Dir = s_Dir.Replace("\\", "\")

        s_Dir = Mid(s_Dir, 2)

        STAT.Combo_Box.Visible = False

        If Not System.IO.Directory.Exists(s_Dir) Then Exit Function

        ' Children are cleared before In_Diap_Per is consulted, so a rejected directory ends up
        ' with no child nodes.
        o_Node.Nodes.Clear()

        If In_Diap_Per(s_Dir) Then
            STAT.Combo_Box.Visible = False
            Scan_Folder1(s_Dir, o_Node)
        End If

    End Function

    ''' <summary>
    ''' When d1 is not greater than d2, d2 wins, so NaN passes through asymmetrically: dMax(NaN, 3)
    ''' is 3 but dMax(3, NaN) is NaN.
    ''' </summary>
    Function dMax(ByVal d1 As Double, ByVal d2 As Double) As Double
        dMax = d1
        If d1 > d2 Then
            dMax = d1
        Else
            dMax = d2
        End If
    End Function

    ''' <summary>
    ''' The same asymmetry holds: dMin(NaN, 3) is 3 while dMin(3, NaN) is NaN.
    ''' </summary>
    Function dMin(ByVal d1 As Double, ByVal d2 As Double) As Double
        dMin = d1
        If d1 < d2 Then
            dMin = d1
        Else
            dMin = d2
        End If
    End Function

    Function MenuDel() As Boolean
        MenuDel = False
        Dim o_N As TreeNode

        o_N = STAT.Tree_View.SelectedNode
        If IsNothing(o_N) Then
            MsgBox("Выделите запрос !!!", MsgBoxStyle.Information, "ВНИМАНИЕ !!!")
            Exit Function
        End If

        Dim s_Dir As String
        ' The node's Tag holds a full file path; a directory node fails the File.Exists check
        ' below and is refused.
        s_Dir = o_N.Tag

        If Not System.IO.File.Exists(s_Dir) Then
            MsgBox("Выделите запрос !!!", MsgBoxStyle.Information)
            Exit Function
        End If

        Try
            System.IO.File.Delete(s_Dir)
        Catch ex As Exception
            MenuDel = True
            MsgBox(s_Dir, MsgBoxStyle.Critical, "Ошибка при удалении файла !!!")
        End Try

        If MenuDel Then Exit Function

        ' The node is removed only after the file was deleted, so the tree never drops an entry
        ' whose file is still on disk.
        o_N.Remove()

    End Function

    ''' <summary>
    ''' Writes a batch job for the selected directory: the sorted .PSP file names, each followed by
    ''' a blank line, go to "&lt;dir&gt;\&lt;last folder name&gt;.LINK" in the system default
    ''' encoding. For directory C:\Q\Sec1 that is C:\Q\Sec1\Sec1.LINK. The old job file is deleted
    ''' first, and the new node is added and expanded.
    ''' </summary>
    Function MenuPaket() As Boolean

        Dim a_File() As String

        MenuPaket = False : Dim a_R() As String = Nothing

        Dim s_Dir As String
        Dim o_Node As TreeNode

        o_Node = STAT.Tree_View.SelectedNode
        If IsNothing(o_Node) Then
            MsgBox("Выделите раздел !!!", MsgBoxStyle.Critical, "ВНИМАНИЕ !!!")
            Exit Function
        End If

        s_Dir = o_Node.Tag
        If Not System.IO.Directory.Exists(s_Dir) Then
            MsgBox("Выделите раздел !!!", MsgBoxStyle.Critical, "ВНИМАНИЕ !!!")
            Exit Function
        End If

        a_File = System.IO.Directory.GetFiles(s_Dir, "*.PSP")

        If a_File.Length = 0 Then
            MsgBox("В разделе нет паспортов счета таблиц !!!", MsgBoxStyle.Critical, s_Dir)
            Exit Function
        End If

        '---------------Формируем Найденные Паспорта 
        Dim K, s_Poz As Integer
        Dim s_NN As String

        For K = 0 To a_File.GetUpperBound(0)
            s_NN = a_File(K)

            ' Either slash counts as a separator; with none, LastIndexOfAny returns -1 and the
            ' whole name is kept.
            s_Poz = s_NN.LastIndexOfAny("\/".ToCharArray)
            s_NN = s_NN.Substring(s_Poz + 1)

            A_AddS(a_R, s_NN)

        Next K

        System.Array.Sort(a_R)


        ' Определяем файл Задания 
        s_NN = s_Dir.Substring(s_Dir.LastIndexOfAny("\/".ToCharArray) + 1)
        Dim s_File As String = s_Dir & "\" & s_NN & ".LINK"

        If System.IO.File.Exists(s_File) Then
            Try
                System.IO.File.Delete(s_File)
            Catch ex As Exception
                MenuPaket = True
                MsgBox("Ошибка при удалении старой версии задания для пакетной выдачи !!!", MsgBoxStyle.Critical, s_File)
            End Try
        End If

        ' A failed delete of the old job file skips writing entirely, leaving MenuPaket True.
        If Not MenuPaket Then
            s_NN = ""

            For K = 0 To a_R.GetUpperBound(0)
                s_NN = s_NN & (a_R(K)) & vbCrLf & vbCrLf
            Next K

            Try
                System.IO.File.WriteAllText(s_File, s_NN, System.Text.Encoding.Default)
            Catch ex As Exception
                MenuPaket = True
                MsgBox("Ошибка при записи задания для пакетной выдачи !!!", MsgBoxStyle.Critical, s_File)

            End Try

            If Not MenuPaket Then MsgBox(s_File, MsgBoxStyle.Information, "Задание для пакетной выдачи записано !!!")
            If MenuPaket Then Exit Function

            ' Добавляем Задание на Пакетную Выдачу в Дерево  
            K = s_File.LastIndexOf(".") : o_Node_Add(o_Node, s_File, K, ".LINK")

            o_Node.Expand()
        End If

    End Function

    ''' <summary>
    ''' Finds the highest number among .PSP queries in the selected directory whose names start with
    ''' "-", then has Pasp_Create add the next one. Each value collected through NN must convert
    ''' with CInt, or the conversion throws.
    ''' </summary>
    Function MenuApp() As Boolean

        Dim a_File As String()

        MenuApp = False : Dim a_R() As String = Nothing

        Dim s_NN_File As String

        If IsNothing(STAT.Tree_View.SelectedNode) Then
            MsgBox("Выделите раздел !!!", MsgBoxStyle.Information)
            Exit Function
        End If

        Dim s_Dir As String

        s_Dir = STAT.Tree_View.SelectedNode.Tag
        If Not System.IO.Directory.Exists(s_Dir) Then
            MsgBox("Выделите раздел !!!", MsgBoxStyle.Information)
            Exit Function
        End If

        Dim s_Name As String
        Dim s_NN As String
        Dim i_Poz, K, Kmax As Integer

        a_File = System.IO.Directory.GetFiles(s_Dir)

        For K = 0 To a_File.Length - 1
            s_NN = a_File(K)
            i_Poz = s_NN.LastIndexOf(".")

            If i_Poz >= 0 Then
                ' LastIndexOf is zero-based and Mid is one-based, so Mid from i_Poz + 1 starts at
                ' the dot: for "a.psp" i_Poz is 1 and Mid returns ".psp".
                s_Name = Mid(s_NN, i_Poz + 1)
                s_Name = s_Name.ToUpper
                If s_Name = ".PSP" Then
                    i_Poz = s_NN.LastIndexOfAny("\/".ToCharArray)
                    ' i_Poz + 2 starts just past the last slash; the next step drops the four
                    ' characters of ".PSP".
                    s_NN_File = Mid(s_NN, i_Poz + 2)
                    s_NN_File = Mid(s_NN_File, 1, s_NN_File.Length - 4)
                    ' Only names starting with '-' are counted. Pasp_Create adds that prefix to
                    ' every new name.
                    If s_NN_File.Substring(0, 1) = "-" Then
                        s_Name = s_NN_File.Substring(1).Trim

                        s_NN = NN(s_Name, s_Name)

                        AAdd_S(a_R, s_NN)
                    End If
                End If
            End If
        Next K

        If IsNothing(a_R) Then
            ' Starting at 0 means a directory with no numbered queries gets "- 1 - новый запрос".
            Kmax = 0
        Else
            ' Определяем Максимальный 
            Kmax = 0
            For K = 0 To a_R.GetUpperBound(0)
                If Kmax < CInt(a_R(K)) Then Kmax = a_R(K)
            Next K
        End If

        Return Pasp_Create(Kmax, STAT.Tree_View.SelectedNode.Tag, STAT.g_A_Form)

    End Function


    ' Создание паспорта 
    Private Function Pasp_Create(ByVal i_Max As Integer, ByVal s_Dir As String, ByVal a_Form() As Object) As Boolean
        Dim s_FULL_Dir As String
        Dim s_NN As String

        ' The prefix depends on the previous maximum. i_Max 3 gives "- 4 - новый запрос", 42 gives
        ' "-43 - новый запрос", and 120 gives "-121 - новый запрос".
        If i_Max > 9 Then
            s_NN = "-" & (i_Max + 1) & " - новый запрос"
        Else
            s_NN = "- " & (i_Max + 1) & " - новый запрос"
        End If

        ' The path without extension is shared by the .PSP and .HTM files written below.
        s_FULL_Dir = s_Dir & "\" & s_NN

        ' The template uses the code taken from the first form in a_Form.
        Dim s_CodeTable As String _
            = a_Form(0)(i_FORM_COD)

        ' The starter query template; it is written with WriteAllText's default UTF-8 encoding,
        ' while the .HTM below uses the system default encoding.
        s_NN = "1: " & s_CodeTable & " 01" & vbCrLf & _
               "2: " & s_CodeTable & " 01 -1" & vbCrLf & _
               "DAT" & vbCrLf & _
               "1= 1\1\1" & vbCrLf & _
               "2= 2\1\1" & vbCrLf & _
               "3= 100* (g1- g2)/ g2" & vbCrLf & _
               "DEC" & vbCrLf & _
               "3 2" & vbCrLf

        Try
            System.IO.File.WriteAllText(s_FULL_Dir & ".PSP", s_NN)
        Catch ex As Exception
            Pasp_Create = True
            MsgBox("Ошибка при записи в файл !!!", MsgBoxStyle.Critical, s_FULL_Dir & ".PSP")

        End Try

        ' A failed .PSP write stops before the .HTM file or the tree node is created.
        If Pasp_Create Then Exit Function

        s_NN = Pasp_Head()

        ' Файл Стартового запроса 
        Try
            System.IO.File.WriteAllText(s_FULL_Dir & ".HTM", s_NN, System.Text.Encoding.Default)
        Catch ex As Exception
            Pasp_Create = True
            MsgBox("Ошибка при записи в файл !!!", MsgBoxStyle.Critical, s_FULL_Dir & ".HTM")

        End Try

        If Pasp_Create Then Exit Function


        Dim o_Node As TreeNode

        ' The node text is the file name part of the path, and the node goes under the selected
        ' directory node that MenuApp checked.
        s_NN = s_FULL_Dir.Substring(s_FULL_Dir.LastIndexOf("\") + 1)
        o_Node = STAT.Tree_View.SelectedNode.Nodes.Add(s_NN)

        ' The Tag keeps the full .PSP path, the form MenuDel expects when it deletes a query.
        o_Node.Tag = s_FULL_Dir & ".PSP"

        MsgBox("Запрос добавлен !!!", MsgBoxStyle.Information, s_FULL_Dir)

    End Function


End Module
