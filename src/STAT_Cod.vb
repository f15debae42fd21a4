' Startup code for the STAT form and a toolkit for a sectioned text configuration. Form_ARM_Load
' resets the shared state on STAT, then runs a chain of loaders in which each step runs only if
' the one before returned False, since True means failure throughout. A configuration is held as
' an Object array of two-element pairs: element 0 is a section name without brackets, and element
' 1 is that section's String array of lines, or Nothing. A_From_File and A_Cnf_Add build such
' arrays. The scan, lookup and directory functions read them by exact section name and by line
' prefix, and the AAdd/A_Add helpers grow arrays one element at a time.
Imports System.Windows.Forms
Imports System.IO 'объявляем директивой Imports пространство имен System.IO,
Imports System.Text
Partial Module STAT_Cod
    'структура формы
    Public i_LINK As Integer = 0
    Public i_LINK_FFF As Integer = 1
    Public i_LINK_RR As Integer = 2
    Public i_LINK_YEAR As Integer = 3
    Public i_LINK_MONTH As Integer = 4
    Public i_LINK_POZBASEPER As Integer = 5
    Public i_LINK_FIX As Integer = 6

    ''' <summary>
    ''' These form slot positions hold the same values F_Global assigns to the same-named members of
    ''' STAT: code 0, base period 1, name 2, period 3, RR 4.
    ''' </summary>
    Public i_FORM_COD As Integer = 0
    Public i_FORM_BASE_PER As Object = 1

    Public i_FORM_NAME As Integer = 2
    Public i_FORM_PERIOD As Integer = 3
    Public i_FORM_RR As Integer = 4

    Public i_FORMUL_N As Integer = 0
    Public i_FORMUL_FORMULA As Integer = 1
    Public i_FORMUL_NOTCALC As Integer = 2

    Public i_DD_LEFT As Integer = 0
    Public i_DD_FFF As Integer = 1
    Public i_DD_RR As Integer = 2
    Public i_DD_YEAR As Integer = 3
    Public i_DD_MOUNTH As Integer = 4
    Public i_DD_COD As Integer = 5
    Public i_DD_STR As Integer = 6
    Public i_DD_GR As Integer = 7
    Public i_DD_ELEMENT As Integer = 8

    Public i_A_CALC As Integer = 0
    Public i_A_DEC As Integer = 1
    Public i_A_RANG As Integer = 2
    Public i_A_IND As Integer = 3
    Public i_A_SUMM As Integer = 4
    Public i_A_MID As Integer = 5
    Public i_A_SHIF As Integer = 6
    Public i_A_SORT As Integer = 7

    ''' <summary>
    ''' Returns True on failure, and bb_ERR always ends equal to the returned value. The step at 67
    ''' sets it only when Fl_Err is already True, and 75 sets it again in that case.
    ''' </summary>
    Public Function Form_ARM_Load(ByRef bb_ERR As Boolean) As Boolean
        bb_ERR = False
        F_Global()
        Dim Fl_Err As Boolean = F_A_Cnf(STAT.g_A_CNF)
        If Fl_Err = False Then
            ' With a NOW entry present, the month box gets the previous calendar month, e.g. 2
            ' when run in March, or 12 when run in January. The year box is still read from the
            ' STAT_WIN section.
            If V_Found_(STAT.g_A_CNF, "NOW") Then
                STAT.Text_MM.Text = Now.AddMonths(-1).Month
            Else
                STAT.Text_MM.Text = Parameter_From_Cnf(STAT.g_A_CNF, "MM", "STAT_WIN").Trim
            End If
            STAT.Text_YYYY.Text = Parameter_From_Cnf(STAT.g_A_CNF, "YYYY", "STAT_WIN").Trim

            ' Each later loader runs only while every earlier one returned False, so an early
            ' failure skips the rest and ends in the disabled state at 75.
            Fl_Err = F__A_Reg(STAT.g_A_Reg, STAT.g_A_CNF)
            If Fl_Err = False Then
                Dim st As String = F_Dir(STAT.g_A_CNF, "DAT")
                STAT.g_Dir_Dat = st
                Fl_Err = V_Summ(STAT.g_A_CNF, STAT.g_A_Reg, STAT.g_a_Summ)
                If Fl_Err = False Then
                    ' g_A_Form is cleared here because F_A_Form receives it ByRef to fill.
                    STAT.g_A_Form = Nothing : st = F_Dir(STAT.g_A_CNF, "FORM")
                    STAT.g_Dir_Form = st
                    Fl_Err = F_A_Form(STAT.g_A_CNF, STAT.g_A_Form, st)
                    If Fl_Err Then
                        bb_ERR = True
                    Else
                        STAT_Z.List_Box.Location = STAT.Combo_Box.Location
                        Fl_Err = F_Tree(STAT.g_A_CNF)
                    End If
                End If
            End If
        End If
        ' Any failure in the chain leaves the month and year boxes disabled. Focus moves to the
        ' tree only after a complete load.
        If Fl_Err Then
            STAT.Text_MM.Enabled = False
            STAT.Text_YYYY.Enabled = False
            bb_ERR = True
        Else
            STAT.Tree_View.Focus()
        End If
        Return Fl_Err
    End Function

    ''' <summary>
    ''' Clears every shared array on STAT so a reload starts empty, and records the current
    ''' directory as the ARM directory. The return value is always False.
    ''' </summary>
    Private Function F_Global() As Boolean
        F_Global = False
        STAT.g_Shif = ""
        STAT.g_a_DD = Nothing : STAT.g_A_CNF = Nothing : STAT.g_A_Form = Nothing
        STAT.g_A_Reg = Nothing : STAT.g_a_Summ = Nothing : STAT.g_Dir_ARM = Directory.GetCurrentDirectory()
        STAT.i_FORM_COD = 0 : STAT.i_FORM_BASE_PER = 1 : STAT.i_FORM_NAME = 2 : STAT.i_FORM_PERIOD = 3 : STAT.i_FORM_RR = 4
        STAT.i_DirArm = 0 : STAT.i_DirFORM = 1 : STAT.i_DirSHIF = 2 : STAT.i_DirDAT = 3 : STAT.i_DirMAP = 4 : STAT.i_Dir = 5
    End Function

    ''' <summary>
    ''' Returns True only when the file is missing, after showing a message; otherwise it falls
    ''' through with the default False. The text is read in the system default ANSI encoding and
    ''' uppercased, so later prefix scans must use uppercase keys.
    ''' </summary>
    Public Function A_From_File(ByRef aa() As String, ByVal s_File As String) As Boolean
        If File.Exists(s_File) Then
            ' The appended line break gives the last line a break after it, so the next loop can
            ' strip its trailing spaces too.
            Dim s_Find As String = File.ReadAllText(s_File, System.Text.Encoding.Default).Trim.ToUpper & vbCrLf
            Dim ii As Integer
            Do
                ' Replace swaps every tab at once, so this loop makes a single pass; the search
                ' only tests whether any tab remains.
                ii = s_Find.LastIndexOf(Chr(9)) : If ii = -1 Then Exit Do
                s_Find = s_Find.Replace(Chr(9), " ")
            Loop
            Do
                ' This loop repeats because each pass removes only one space before every break. A
                ' line ending in three spaces needs three passes.
                ii = s_Find.LastIndexOf(" " + vbCrLf) : If ii = -1 Then Exit Do
                s_Find = s_Find.Replace(" " + vbCrLf, vbCrLf)
            Loop
            ' String.Trim also removes CR and LF, so the break appended at 96 is dropped again
            ' here.
            s_Find = s_Find.Trim()
            Do
                ii = s_Find.LastIndexOf(vbCrLf + " ") : If ii = -1 Then Exit Do
                s_Find = s_Find.Replace(vbCrLf + " ", vbCrLf)
            Loop
            Txt_Split(aa, s_Find, vbCrLf)
        Else
            MsgBox(s_File, MsgBoxStyle.Critical, "Файл не найден !!!")
            Return True
        End If
    End Function

    ''' <summary>
    ''' Turns cleaned lines into sections. A trimmed line wrapped in brackets starts a new section,
    ''' and any other non-empty line is added to the current one. For the lines "[A]", "X=1", "[B]",
    ''' an empty a_Cnf becomes {"A",{"X=1"}}, {"B",Nothing}. When the very first line is not a
    ''' header, its lines go into a section with an empty name.
    ''' </summary>
    Public Function A_Cnf_Add(ByRef a_Cnf As Object(), ByRef a_Str() As String) As Boolean
        Dim aa() As Object = Nothing
        Dim aaa() As String = Nothing
        For j As Integer = 0 To a_Str.GetUpperBound(0)
            Dim s As String = a_Str(j).Trim
            If s.Length > 0 Then
                If Left(s, 1) = "[" And Right(s, 1) = "]" Then
                    If IsNothing(a_Cnf) Then
                        If IsNothing(aaa) Then
                            ReDim aa(1) : aa(0) = Mid(s, 2, s.Length - 2)
                        Else
                            ReDim a_Cnf(0) : aa(1) = aaa : a_Cnf(0) = aa
                            aaa = Nothing : ReDim aa(1) : aa(0) = Mid(s, 2, s.Length - 2)
                        End If
                    Else
                        ' When a_Cnf already holds sections, the pending section is appended
                        ' through A_Cnf_Add_ before the next one starts.
                        A_Cnf_Add_(a_Cnf, aa, aaa)
                        ReDim aa(1) : aa(0) = Mid(s, 2, s.Length - 2)
                        aaa = Nothing
                    End If
                Else
                    If j = 0 Then
                        ReDim aa(1)
                        aa(0) = ""
                    End If
                    If IsNothing(aaa) Then
                        ReDim aaa(0) : aaa(0) = s
                    Else
                        ReDim Preserve aaa(aaa.GetUpperBound(0) + 1) : aaa(aaa.GetUpperBound(0)) = s
                    End If
                End If
            End If
        Next
        ' Flushes the last section, which no following header would close.
        A_Cnf_Add_(a_Cnf, aa, aaa)
    End Function

    ''' <summary>
    ''' Stores the line array into the pair's slot 1 and appends the pair as the new last element. A
    ''' Nothing a_Cnf becomes a one-element array.
    ''' </summary>
    Private Function A_Cnf_Add_(ByRef a_Cnf As Object(), ByRef aa() As Object, ByRef aaa() As String) As Boolean
        If IsNothing(a_Cnf) Then
            ReDim a_Cnf(0)
        Else
            ReDim Preserve a_Cnf(a_Cnf.GetUpperBound(0) + 1)
        End If
        aa(1) = aaa : a_Cnf(a_Cnf.GetUpperBound(0)) = aa
    End Function

    ''' <summary>
    ''' The section name is uppercased before comparing, and the first matching section is used.
    ''' s_Par is passed on unchanged, and AScan_STR_Near_ compares it against uppercased lines, so
    ''' it must already be uppercase (e.g. "MM"). Returns "" when the section or parameter is
    ''' missing.
    ''' </summary>
    Public Function Parameter_From_Cnf(ByRef a_Cnf() As Object, ByVal s_Par As String, ByVal s_Section As String) As String
        Parameter_From_Cnf = ""
        Dim aa() As String = Nothing
        For j As Integer = 0 To a_Cnf.GetUpperBound(0)
            Dim s As String = a_Cnf(j)(0)
            If s = s_Section.ToUpper() Then
                aa = a_Cnf(j)(1)
                Exit For
            End If
        Next
        If IsNothing(aa) = False Then
            Parameter_From_Cnf = AScan_STR_Near_(aa, s_Par)
        End If
    End Function

    ''' <summary>
    ''' Finds the first line whose trimmed, uppercased form starts with s_Par. This is a prefix
    ''' test, so "MM" also matches a line "MMX=1". If the remainder after the key is " = 05",
    ''' trimming gives "= 05", and dropping the "=" and trimming again returns "05". With no "=" the
    ''' trimmed remainder is returned as is.
    ''' </summary>
    Public Function AScan_STR_Near_(ByRef aa() As String, ByVal s_Par As String) As String
        Dim sss As String, s As String = "", ss As String = ""
        Dim v_F As Boolean, ii As Integer
        AScan_STR_Near_ = ""
        For ii = 0 To aa.GetUpperBound(0)
            sss = aa(ii).ToUpper().Trim
            If s_Par.Length <= sss.Length And Left(sss, s_Par.Length) = s_Par Then
                v_F = True : Exit For
            End If
        Next
        If v_F Then
            sss = aa(ii)
            s = F_Str(sss, s_Par, ss) : ss = ss.Trim() 'вычитаем, останется остаток строки
            If Left(ss, 1) = "=" Then
                s = Mid(ss, 2).Trim() 'вычитаем уже остаток строки
            Else
                s = ss
            End If
            AScan_STR_Near_ = s
        End If
    End Function

    ''' <summary>
    ''' Merges a_Cnf into aa_Cnf. A section present in both takes its lines from a_Cnf, and a
    ''' non-blank section found only in a_Cnf is appended. The merged array then replaces a_Cnf.
    ''' After that, if no section has a line starting with SUM and no line splits on "-" into a
    ''' numeric part and a non-empty rest, two menus on STAT are disabled.
    ''' </summary>
    Private Function Mod_A_Cnf(ByRef aa_Cnf As Object(), ByRef a_Cnf As Object()) As Boolean
        Dim s_Key As String
        Dim i_Pz As Integer
        For j As Integer = 0 To aa_Cnf.GetUpperBound(0)
            s_Key = aa_Cnf(j)(0)
            i_Pz = Poz_Section(a_Cnf, s_Key)
            If i_Pz >= 0 Then
                aa_Cnf(j)(1) = a_Cnf(i_Pz)(1)
            End If
        Next
        For i As Integer = 0 To a_Cnf.GetUpperBound(0)
            s_Key = a_Cnf(i)(0)
            If s_Key.Trim.Length > 0 Then
                i_Pz = Poz_Section(aa_Cnf, s_Key)
                If i_Pz = -1 Then A_AddOO(aa_Cnf, a_Cnf(i))
            End If
        Next
        a_Cnf = aa_Cnf
        Dim v_Sum As Boolean, v_Num As Boolean
        Dim aa() As String, s_Num As String
        For i As Integer = 0 To a_Cnf.GetUpperBound(0)
            s_Key = a_Cnf(i)(0)
            aa = a_Cnf(i)(1)
            If IsNothing(aa) = False AndAlso AScan_S_Near(aa, "SUM") Then v_Sum = True : Exit For
        Next
        If v_Sum = False Then
            For i As Integer = 0 To a_Cnf.GetUpperBound(0)
                aa = a_Cnf(i)(1)
                If IsNothing(aa) Then Continue For
                For j As Integer = 0 To aa.GetUpperBound(0)
                    s_Num = "" : s_Key = F_Str(aa(j), "-", s_Num)
                    If IsNumeric(s_Key) = True And s_Num.Length > 0 Then
                        ' Exit For leaves only the inner loop, but v_Num stays True, so the menus
                        ' remain enabled.
                        v_Num = True : Exit For
                    End If
                Next
            Next
            If v_Num = False Then
                STAT.Menu_VV.Enabled = False : STAT.Menu_Serv.Enabled = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Treats every line of each section named DIR_ plus at least one more character as a directory
    ''' path, and creates any path that does not exist. A failed creation is reported and the scan
    ''' continues. The function never sets its result, so it returns False.
    ''' </summary>
    Private Function V_Dirs(ByRef aa() As Object) As Boolean
        Dim s_Key As String, aa_Dir() As String, ss_Dir As String
        For j As Integer = 0 To aa.GetUpperBound(0)
            s_Key = aa(j)(0) : s_Key = s_Key.Trim
            If s_Key.Length > 4 Then
                If Left(s_Key, 4) = "DIR_" Then
                    aa_Dir = aa(j)(1)
                    If IsNothing(aa_Dir) Then Continue For
                    For i As Integer = 0 To aa_Dir.GetUpperBound(0)
                        ss_Dir = aa_Dir(i)
                        If Directory.Exists(ss_Dir) = False Then
                            Try
                                Directory.CreateDirectory(ss_Dir)
                            Catch ex As Exception
                                MsgBox(ss_Dir, MsgBoxStyle.Critical, "Ошибка при создании директория !!!")
                            End Try
                        End If
                    Next
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Returns the first line of the first section whose name matches exactly and has lines, with
    ''' no case conversion. Returns "" otherwise.
    ''' </summary>
    Public Function Param_Cnf(ByRef a_Cnf As Object(), ByVal s_Section As String) As String
        Param_Cnf = ""
        For j As Integer = 0 To a_Cnf.GetUpperBound(0)
            If a_Cnf(j)(0) = s_Section AndAlso Not IsNothing(a_Cnf(j)(1)) Then
                Param_Cnf = a_Cnf(j)(1)(0)
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Case-sensitive exact match on section names. Returns the first matching index, or -1.
    ''' </summary>
    Public Function Poz_Section(ByRef aa() As Object, ByVal ss As String) As Integer
        Poz_Section = -1
        For j As Integer = 0 To aa.GetUpperBound(0)
            If ss = aa(j)(0) Then Poz_Section = j : Exit For
        Next
    End Function

    ''' <summary>
    ''' Unlike AScan_STR_Near_, this returns the whole matching line, trimmed and uppercased, rather
    ''' than its value.
    ''' </summary>
    Public Function AScan_STR_Near(ByRef aa() As String, ByVal s_Par As String) As String
        Dim sss As String, s As String = ""
        AScan_STR_Near = ""
        For jj As Integer = 0 To aa.GetUpperBound(0)
            sss = aa(jj).ToUpper().Trim
            If s_Par.Length <= sss.Length And Left(sss, s_Par.Length) = s_Par Then
                AScan_STR_Near = sss : Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Returns the remainder that F_Str leaves after the key on the uppercased line, without
    ''' stripping "=". Returns "" when nothing matches.
    ''' </summary>
    Public Function Scan_STR_Near(ByRef aa() As String, ByVal s_Par As String) As String
        Dim sss As String, s As String = ""
        For jj As Integer = 0 To aa.GetUpperBound(0)
            sss = aa(jj).ToUpper().Trim
            If s_Par.Length <= sss.Length And Left(sss, s_Par.Length) = s_Par Then
                F_Str(sss, s_Par, s) : Exit For
            End If
        Next
        Return s
    End Function

    ''' <summary>
    ''' Same prefix test as the scans above, reduced to whether any line matches.
    ''' </summary>
    Public Function AScan_S_Near(ByRef aa() As String, ByVal s_Par As String) As Boolean
        Dim sss As String
        For jj As Integer = 0 To aa.GetUpperBound(0)
            sss = aa(jj).ToUpper().Trim
            If s_Par.Length <= sss.Length And Left(sss, s_Par.Length) = s_Par Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Same prefix test, returning the index of the first matching line, or -1.
    ''' </summary>
    Public Function A_Scan_Near(ByRef aa() As String, ByVal s_Par As String) As Integer
        Dim sss As String
        A_Scan_Near = -1
        For jj As Integer = 0 To aa.GetUpperBound(0)
            sss = aa(jj).ToUpper().Trim
            If s_Par.Length <= sss.Length And Left(sss, s_Par.Length) = s_Par Then
                Return jj
            End If
        Next
    End Function

    ''' <summary>
    ''' If s_Txt contains the key, this skips past the key and the rest of its line. It then
    ''' collects the following trimmed lines until the first one without ":\", so only path-like
    ''' lines are kept. If the key is absent, it falls back to the configuration section of that
    ''' name.
    ''' </summary>
    Public Function Parameter_Local(ByRef a_Cnf As Object(), ByRef aa() As String, ByVal s_Par As String, ByVal s_Txt As String) As Boolean
        aa = Nothing
        If s_Txt.IndexOf(s_Par.ToUpper) >= 0 Then
            Dim s As String, ss As String = ""
            Dim aaa() As String = Nothing
            s = F_Str(s_Txt, s_Par, ss)
            s = F_Str(ss, vbCrLf, ss)
            If ss.Length > 0 Then
                Txt_Split(aaa, ss, vbCrLf)
                For i As Integer = 0 To aaa.GetUpperBound(0)
                    ss = aaa(i).Trim
                    If ss.IndexOf(":\") = -1 Then Exit For
                    AAdd_S(aa, ss)
                Next
            End If
        Else
            Return Parameter_A_Cnf(a_Cnf, aa, s_Par)
        End If
    End Function

    ''' <summary>
    ''' Without Exit For the last matching section wins. aa is not reset here, so a caller's earlier
    ''' value survives when nothing matches (Parameter_Local clears it first). Returns True when aa
    ''' ends as Nothing.
    ''' </summary>
    Public Function Parameter_A_Cnf(ByRef a_Cnf As Object(), ByRef aa() As String, ByVal s_Par As String) As Boolean
        Dim s As String
        For i As Integer = 0 To a_Cnf.GetUpperBound(0)
            s = a_Cnf(i)(0)
            If s = s_Par.ToUpper() Then
                aa = a_Cnf(i)(1)
            End If
        Next
        If IsNothing(aa) Then Return True
    End Function

    ''' <summary>
    ''' Grows the array by one slot and puts the item last. A Nothing array becomes a one-element
    ''' array. ReDim Preserve copies the array on every call. The next three helpers follow the same
    ''' pattern.
    ''' </summary>
    Public Function A_AddOO(ByRef aa As Object(), ByRef oo As Object()) As Boolean
        If IsNothing(aa) Then
            ReDim aa(0)
        Else
            ReDim Preserve aa(aa.GetUpperBound(0) + 1)
        End If
        aa(aa.GetUpperBound(0)) = oo
    End Function

    Public Function A_AddOS(ByRef aa As Object(), ByRef oo As String()) As Boolean
        If IsNothing(aa) Then
            ReDim aa(0)
        Else
            ReDim Preserve aa(aa.GetUpperBound(0) + 1)
        End If
        aa(aa.GetUpperBound(0)) = oo
    End Function

    Public Function AAdd_S(ByRef aa() As String, ByVal ss As String) As Boolean
        If IsNothing(aa) Then
            ReDim aa(0)
        Else
            ReDim Preserve aa(aa.GetUpperBound(0) + 1)
        End If
        aa(aa.GetUpperBound(0)) = ss
    End Function

    Public Function AAdd_OS(ByRef aa() As Object, ByVal ss As String) As Boolean
        If IsNothing(aa) Then
            ReDim aa(0)
        Else
            ReDim Preserve aa(aa.GetUpperBound(0) + 1)
        End If
        aa(aa.GetUpperBound(0)) = ss
    End Function

    ''' <summary>
    ''' Uses the first line of section DIR_ plus ss, matched exactly without uppercasing. Otherwise
    ''' it uses the current directory with ss appended. The result is created if missing. Returns ""
    ''' when a file already has that name or the directory still does not exist after creation.
    ''' </summary>
    Public Function F_Dir_From_Cnf(ByRef a_Cnf As Object(), ByVal ss As String) As String
        F_Dir_From_Cnf = ""
        Dim a() As Object, aa() As String
        For i As Integer = 0 To a_Cnf.GetUpperBound(0)
            a = a_Cnf(i)
            If a(0).ToString().Length > 0 Then
                Dim s_Key As String = a(0)
                aa = a(1)
                If s_Key = "DIR_" + ss AndAlso Not IsNothing(aa) Then F_Dir_From_Cnf = aa(0) : Exit For
            End If
        Next
        Dim s As String
        If F_Dir_From_Cnf.Length = 0 Then
            s = Directory.GetCurrentDirectory() + "\" + ss
        Else
            s = F_Dir_From_Cnf
        End If
        If Directory.Exists(s) Then
            F_Dir_From_Cnf = s
        ElseIf File.Exists(s) Then
            MsgBox(s, MsgBoxStyle.Critical, "Ошибка при создании директория (существует файл с таким же именем) !!!")
            F_Dir_From_Cnf = ""
        Else
            Directory.CreateDirectory(s)
            If Directory.Exists(s) Then
                F_Dir_From_Cnf = s
            Else
                MsgBox(s, MsgBoxStyle.Critical, "Ошибка при создании директория !!!")
                F_Dir_From_Cnf = ""
            End If
        End If
    End Function

    ''' <summary>
    ''' Maps 1 to 12 to lowercase Russian month names; any other value gives "".
    ''' </summary>
    Public Function Name_Mes(ByVal ii As Integer) As String
        Name_Mes = ""
        Select Case ii
            Case 1
                Name_Mes = "январь"
            Case 2
                Name_Mes = "февраль"
            Case 3
                Name_Mes = "март"
            Case 4
                Name_Mes = "апрель"
            Case 5
                Name_Mes = "май"
            Case 6
                Name_Mes = "июнь"
            Case 7
                Name_Mes = "июль"
            Case 8
                Name_Mes = "август"
            Case 9
                Name_Mes = "сентябрь"
            Case 10
                Name_Mes = "октябрь"
            Case 11
                Name_Mes = "ноябрь"
            Case 12
                Name_Mes = "декабрь"
        End Select
    End Function

    ''' <summary>
    ''' When a DIR_ section for the uppercased name exists, its first line is returned as is,
    ''' without being checked or created. Otherwise the DIR_ARM first line, or the current
    ''' directory, gets the uppercased name appended and is created if missing. For example, "dat"
    ''' with DIR_ARM set to C:\ARM gives C:\ARM\DAT.
    ''' </summary>
    Public Function F_Dir(ByRef a_Cnf As Object(), ByVal s_Par As String) As String
        Dim aa() As String = Nothing
        Dim i_Pz As Integer = Poz_Section(a_Cnf, "DIR_" + s_Par.ToUpper())
        If i_Pz = -1 Then
            i_Pz = Poz_Section(a_Cnf, "DIR_ARM")
            If i_Pz = -1 Then
                F_Dir = Directory.GetCurrentDirectory() + "\" + s_Par.ToUpper()
            Else
                aa = a_Cnf(i_Pz)(1) : F_Dir = aa(0) + "\" + s_Par.ToUpper()
            End If
            If Directory.Exists(F_Dir) = False Then
                Try
                    Directory.CreateDirectory(F_Dir)
                Catch ex As Exception
                    MsgBox("Ошибка при создании директория !!!", MsgBoxStyle.Critical, F_Dir)
                End Try
            End If
        Else
            aa = a_Cnf(i_Pz)(1) : F_Dir = aa(0)
        End If
    End Function

    Public Function N_Char(ByVal ii As Integer) As String
        ' Pads to two digits by keeping only the last two characters: 5 gives "05", 12 gives "12",
        ' and 123 gives "23".
        Return Right("0" & ii, 2)
    End Function

    ''' <summary>
    ''' Pads with zeros to width iii, e.g. 42 with width 5 gives "00042". Digits beyond iii are cut
    ''' from the left.
    ''' </summary>
    Public Function N_Char_(ByVal ii As Integer, ByVal iii As Integer) As String
        Dim s As String = "000000000000000000000000000000000000000"
        Return Right(s & ii, iii)
    End Function

    ''' <summary>
    ''' Returns True only when the file is missing. Otherwise the text passes through Del_All and is
    ''' handed to F_A_Reg_ one trimmed line at a time.
    ''' </summary>
    Public Function F_A_Reg(ByRef a_Reg As Object(), ByVal s_File As String) As Boolean
        Dim aa(1) As Object
        If File.Exists(s_File) Then
            Dim s_All As String = File.ReadAllText(s_File, System.Text.Encoding.Default)
            s_All = Del_All(s_All) & vbCrLf
            Do
                Dim s As String = F_Str(s_All, vbCrLf, s_All) : s = s.Trim() : s_All = s_All.Trim()
                ' s_All was trimmed just before this test, so it never ends in a line break and
                ' the exit depends only on s being empty. At the first empty line, everything
                ' still left in s_All goes to F_A_Reg_ in one final call.
                If s.Length = 0 And Right(s_All, 2) <> vbCrLf Then
                    F_A_Reg_(a_Reg, s_All) : Exit Do
                Else
                    F_A_Reg_(a_Reg, s)
                End If
            Loop
        Else
            MsgBox("Отсутствует файл " & vbCrLf & s_File, MsgBoxStyle.Critical, "ОШИБКА !!!")
            Return True
        End If
    End Function

End Module
