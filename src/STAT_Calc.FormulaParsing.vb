' Checks and reshapes the text lines of a table-building script, then fills an HTML template with
' the computed rows. F__A_Str_All runs its three steps in order: V_Str_I, then collecting "VV"
' references into a_VV, then grouping lines under each "STR" header into a_Str_All with the header
' identifiers in a_N_Str. Because the steps are joined with OrElse, the first one that returns
' True stops the chain. Formula entries are Object arrays indexed by the i_FORMUL_* constants, and
' V_G checks their G column references against i_Graf. Podst_G puts row values in place of G
' references, Round_ formats numbers as text, and Write1_To_HTML turns a template file into a page
' and navigates to it, with errors shown by MsgBox and signalled by returning True.
Partial Module STAT_Calc
    ''' <summary>
    ''' Checks the text at index 1 of every formula in every non-Nothing group, skipping formulas
    ''' that contain "RANG(". Each G reference must give a number from 1 to i_Graf - 1; for example,
    ''' with i_Graf = 5, G4 passes and G5 or G0 shows an error and returns True.
    ''' </summary>
    Private Function V_G(ByRef a_Formul() As Object, ByVal i_Graf As Integer) As Boolean
        Dim i_Rec As Integer = 0
        Dim a() As Object

        For i As Integer = i_Rec To a_Formul.GetUpperBound(0)
            a = a_Formul(i)
            If IsNothing(a) = False Then
                For J As Integer = 0 To a.GetUpperBound(0)
                    Dim ss As String = a(J)(1)
                    If ss.IndexOf("RANG(") = -1 Then
                        Dim s_Form As String = ss
                        Dim iPz As Integer = ss.IndexOf("G")
                        If iPz >= 0 Then
                            Dim s_N As String
                            Do
                                Dim s_G As String = F_Str(ss, "G", ss)
                                If s_G.Length = 0 Then
                                    Exit Do
                                End If
                                s_N = ""
                                ' A formula wrapped in parentheses loses its first and last
                                ' characters, so "(G2+G3)" becomes "G2+G3".
                                If ss.Substring(0, 1) = "(" Then
                                    ss = ss.Substring(1, ss.Length - 2)
                                End If
                                Dim s_Nom As String = NN(ss, s_N)
                                If CInt(s_Nom) = 0 Or CInt(s_Nom) >= i_Graf Then
                                    MsgBox("Неверная ссылка на графу формируемой таблицы !!!", MsgBoxStyle.Critical, s_Form)
                                    V_G = True
                                    Exit Do
                                End If
                            Loop
                            If V_G = True Then
                                Exit For
                            End If
                        End If
                    End If
                    If V_G = True Then
                        Exit For
                    End If
                Next
            End If
        Next
    End Function

    ''' <summary>
    ''' Raises i_Graf to the highest column number found after a line that reads exactly "DAT" once
    ''' trimmed; lines before it are ignored. For example, lines "DAT", "3 = x", "7=y" with i_Graf 0
    ''' leave i_Graf at 7. The caller must set i_Graf first, because it is only ever increased.
    ''' </summary>
    Private Function F_I_Graf(ByRef a_Str() As String, ByRef i_Graf As Integer) As Boolean
        Dim b_DAT As Boolean
        For i As Integer = 0 To a_Str.GetUpperBound(0)
            Dim ss As String = a_Str(i).Trim
            If ss.Length > 0 Then
                If ss = "DAT" Then
                    b_DAT = True
                Else
                    If b_DAT = True Then
                        Dim c As Char = Left(ss, 1)
                        Dim iPz = ss.IndexOf("=")
                        If iPz >= 0 Then
                            Dim s_Num As String = Left(ss, iPz).Trim
                            ' Only a purely numeric left-hand side counts, so lines without "=" or
                            ' with a non-numeric key leave i_Graf unchanged.
                            If Is_Digit(s_Num) Then
                                i_Graf = IIf(i_Graf < CInt(s_Num), CInt(s_Num), i_Graf)
                            End If
                        End If
                    End If
                End If
            End If
        Next
    End Function
    ''' <summary>
    ''' Returns the index of the first element at or after i_Start that begins with ss, or -1 if
    ''' there is none. For example, aa = {"VV1","STR 2"} with ss "STR" and i_Start 0 gives 1.
    ''' </summary>
    Public Function In_Array_S(ByRef aa() As String, ByVal ss As String, ByVal i_Start As Integer) As Integer
        Dim b_T As Boolean = False
        Dim I, j As Long

        I = UBound(aa, 1)
        ' A one-element array is handled separately: it matches only when i_Start is 0.
        If I = 0 And Left(aa(0), Len(ss)) = ss Then
            If i_Start = 0 Then
                b_T = True
            Else
                b_T = False
            End If
        Else
            For j = i_Start To I
                If Left(aa(j), Len(ss)) = ss Then
                    b_T = True
                    Exit For
                End If
            Next
        End If
        ' When the For loop runs to the end without a match, j is past the last index, so it is
        ' reset to -1 here.
        If b_T = False Then
            j = -1
        End If
        In_Array_S = j
    End Function
    ''' <summary>
    ''' Reads the column numbers that follow position ii into aaa. If ii is already the last line, a
    ''' SUMM or MID list is an error (True), and DEL resets aaa to the single value 0. Otherwise
    ''' numbers are appended until a zero or the end of the lines.
    ''' </summary>
    Private Function Add_A_Cod(ByRef aa() As String, ByRef ii As Integer, ByVal i_Len As Integer, ByRef aaa() As Integer, ByVal s_Info As String) As Boolean
        If ii = i_Len Then
            If s_Info = "SUMM" Then
                MsgBox("Не перечислены графы суммирования !!!", MsgBoxStyle.Critical, "ВНИМАНИЕ !!!")
                Return True
            ElseIf s_Info = "MID" Then
                MsgBox("Не перечислены графы расчета средних значений !!!", MsgBoxStyle.Critical, "ВНИМАНИЕ !!!")
                Return True
            End If
            If s_Info = "DEL" Then
                ReDim aaa(0)
                aaa(0) = 0
            End If
        Else
            ii = ii + 1
            Do
                Dim s As String = aa(ii)
                Dim N As Integer = Val(NN(s, s))
                ' A zero ends the list, and ii steps back so it points at the last line used. For
                ' example, from ii = 0 with two numbers following and then a zero, ii ends at 2.
                If N = 0 Then
                    ii = ii - 1
                    Exit Do
                End If
                AAdd_I(aaa, N)
                If ii = i_Len Then
                    Exit Do
                End If
                ii = ii + 1
            Loop
        End If

    End Function
    ''' <summary>
    ''' Handles a "VV" line: Mid(s, 3) drops the first two characters, NN must give a nonzero
    ''' number, and the text left after an optional "=" must not be empty. Only that text is
    ''' appended to aaa; N is checked but not stored.
    ''' </summary>
    Private Function Add_A_VV(ByRef aa() As String, ByRef ii As Integer, ByVal i_Len As Integer, ByRef aaa() As String) As Boolean
        Dim s As String = aa(ii)
        s = Mid(s, 3)
        Dim N As Integer = Val(NN(s, s))
        If N = 0 Then
            MsgBox("Не определен номер глобальной виртуальной ссылки !!!", MsgBoxStyle.Critical, aa(ii))
            Return True
        Else
            s = s.Trim
            If Left(s, 1) = "=" Then
                s = Mid(s, 2).Trim
            End If
            If Len(s) = 0 Then
                MsgBox("Не определена глобальная виртуальная ссылка !!!", MsgBoxStyle.Critical, aa(ii))
                Return True
            Else
                AAdd_S(aaa, s)
            End If
        End If

    End Function
    ''' <summary>
    ''' Turns the line ss into a formula entry: the left-hand value from NN goes to i_FORMUL_N, the
    ''' trimmed text after "=" goes to i_FORMUL_FORMULA, and i_FORMUL_NOTCALC is set empty. The
    ''' entry is appended to a_Formul_I and b_Empty is cleared. Errors quote the original line
    ''' a_Str(ii).
    ''' </summary>
    Private Function Add_A_Formul_I(ByVal ss As String, ByRef a_Str() As String, ByRef a_Formul_I() As Object, ByRef ii As Integer, ByVal i_Len As Integer, ByRef b_Empty As Boolean, ByRef b_Exit As Boolean) As Boolean
        ' The array is sized by i_FORMUL_NOTCALC, so that index must be the highest of the
        ' i_FORMUL_* positions written below.
        Dim a(i_FORMUL_NOTCALC) As Object

        Dim s_LH As String = NN(ss, ss)
        ss = ss.Trim
        If Left(ss, 1) <> "=" Then
            MsgBox("Неверная формула -> " & a_Str(ii), MsgBoxStyle.Critical, "ОШИБКА !!!")
            Add_A_Formul_I = True
        Else
            ss = Mid(ss, 2).Trim
            If Len(ss) = 0 Then
                MsgBox("Не задана формула -> " & a_Str(ii), MsgBoxStyle.Critical, "ОШИБКА !!!")
                Add_A_Formul_I = True
            Else
                a(i_FORMUL_N) = s_LH
                a(i_FORMUL_FORMULA) = ss
                a(i_FORMUL_NOTCALC) = ""
                A_AddOO(a_Formul_I, a)
                b_Empty = False
            End If
        End If

        ' This runs even after an error, so every call either moves ii on or sets b_Exit at the
        ' last line.
        If ii = i_Len Then
            b_Exit = True
        Else
            ii = ii + 1
        End If

    End Function
    ''' <summary>
    ''' Expands line i_Str into one copy per record, replacing every "J" with the record number. The
    ''' record count is a_SG(2) from F_A_SG. Copies are written from the highest number down, with
    ''' an empty slot inserted before each one, so "G1=J" with three records becomes "G1=1", "G1=2",
    ''' "G1=3", and i_Len grows by 2.
    ''' </summary>
    Private Function Cycle_J(ByVal a_Form() As Object, ByVal a_Link() As Object, ByRef a_Str() As String, ByVal i_Str As Integer, ByRef i_Len As Integer) As Boolean
        Dim a_SG() As Integer = Nothing
        F_A_SG(a_Link(0), a_Form, a_SG)
        Dim i_Rec As Integer = a_SG(2)
        Dim s_Str As String = a_Str(i_Str)
        For i As Integer = i_Rec To 1 Step -1
            Dim ss As String = s_Str.Replace("J", i)
            a_Str(i_Str) = ss
            If i > 1 Then
                AS_Ins(a_Str, "", i_Str)
            End If
        Next
        i_Len = i_Len + i_Rec - 1
    End Function
    ''' <summary>
    ''' Finds the entry for the link: the form index is CInt of the link's i_LINK_POZBASEPER field,
    ''' and the entry is the one in that form's i_FORM_RR list whose element 0 equals i_LINK_RR. If
    ''' nothing matches, a_SG is left as passed.
    ''' </summary>
    Private Function F_A_SG(ByRef aaa() As Object, ByRef a_Form() As Object, ByRef a_SG() As Integer) As Boolean
        Dim s_Form As String = aaa(i_LINK_POZBASEPER)
        Dim i_Poz As Integer = aaa(i_LINK_RR)
        Dim i_Form As Integer = CInt(s_Form)
        Dim aaa_1() As Object = a_Form(i_Form)
        Dim A1() As Object = aaa_1(i_FORM_RR)
        For il As Integer = 0 To A1.GetUpperBound(0)
            If i_Poz = A1(il)(0) Then
                a_SG = A1(il)
                Exit For
            End If
        Next
    End Function
    ''' <summary>
    ''' Appends ii, creating a one-element array when aa is Nothing.
    ''' </summary>
    Public Function AAdd_I(ByRef aa() As Integer, ByVal ii As Integer) As Boolean
        If IsNothing(aa) Then
            ReDim aa(0)
        Else
            ReDim Preserve aa(aa.GetUpperBound(0) + 1)
        End If
        aa(aa.GetUpperBound(0)) = ii
    End Function
    ''' <summary>
    ''' Same as AAdd_I, but stores the Integer in an Object array.
    ''' </summary>
    Public Function AAdd_OI(ByRef aa() As Object, ByRef ii As Integer) As Boolean
        If IsNothing(aa) Then
            ReDim aa(0)
        Else
            ReDim Preserve aa(aa.GetUpperBound(0) + 1)
        End If
        aa(aa.GetUpperBound(0)) = ii

    End Function
    Private Function F__A_Str_All(ByRef a_Form() As Object, ByRef a_Str() As String,
                             ByRef a_Str_All() As Object, ByRef a_Link() As Object,
                             ByRef a_N_Str() As String, ByRef a_VV() As String) As Boolean

        ' Each step runs only while b_Err is still False.
        Dim b_Err As Boolean = V_Str_I(a_Form, a_Str, a_Link)
        b_Err = b_Err OrElse Add_A_VV2(a_Str, a_VV)
        b_Err = b_Err OrElse F_A_Str_All(a_Str, a_Str_All, a_N_Str)
        Return b_Err
    End Function
    ''' <summary>
    ''' Groups the lines after each "STR" header into one block, stopping at the next "STR" line or
    ''' the end. Blocks go to a_Str_All and identifiers to a_N_Str in the same order. For example,
    ''' {"STR 1","G1=2","STR 2","G1=3"} gives blocks {"G1=2"} and {"G1=3"} with identifiers "1" and
    ''' "2". An empty identifier, a header on the last line, or an empty block returns True.
    ''' </summary>
    Private Function F_A_Str_All(ByRef a_Str() As String, ByRef a_Str_All() As Object, ByRef a_N_Str() As String) As Boolean
        Dim a() As String = Nothing
        Dim b_Flag As Boolean
        Dim n As Integer = UBound(a_Str, 1)
        For i As Integer = 0 To n
            Dim s_Str As String = a_Str(i)
            If Left(s_Str, 3) <> "STR" Then
                Continue For
            End If
            ' The identifier is whatever follows the first three characters, trimmed, so "STR 12"
            ' gives "12".
            Dim Nom As String = Trim(Mid(s_Str, 4))
            If Len(Nom) = 0 Then
                MsgBox("Недействительное значение идентификатора строки формируемой таблицы -> " & s_Str, MsgBoxStyle.Critical, "ВНИМАНИЕ !!!")
                Return True
            Else
                b_Flag = False
                If i = n Then
                    MsgBox("Не выделен блок формул !!!", MsgBoxStyle.Critical, "ВНИМАНИЕ !!!")
                    Return True
                Else
                    i = i + 1
                    Erase a
                    Do
                        s_Str = a_Str(i)
                        If Left(s_Str, 3) = "STR" Then
                            If IsNothing(a) OrElse Len(a(0)) = 0 Then
                                MsgBox("Не выделен блок формул !!!", MsgBoxStyle.Critical, "ВНИМАНИЕ !!!")
                                Return True
                            Else
                                If IsNothing(a) = True Then
                                    ReDim a(0)
                                    a(0) = s_Str
                                End If
                                ' Steps back so the For loop's increment lands on this next "STR"
                                ' line again.
                                i = i - 1
                                If IsNothing(a_Str_All) = True Then
                                    A_AddOO(a_Str_All, a)
                                    AAdd_S(a_N_Str, Nom)
                                Else
                                    A_AddOO(a_Str_All, a)
                                    AAdd_S(a_N_Str, Nom)
                                End If
                                b_Flag = True
                                Exit Do
                            End If
                        Else
                            AAdd_S(a, s_Str)
                        End If
                        i = i + 1

                        ' Past the last line, the open block is stored under the current
                        ' identifier.
                        If i > n Then
                            If b_Flag = True Then
                                Exit Do
                            End If
                            Dim ss As String
                            If IsNothing(a_Str_All) = False Then
                                ss = a(0)
                            End If
                            A_AddOO(a_Str_All, a)
                            AAdd_S(a_N_Str, Nom)
                            Exit Do
                        End If
                    Loop
                End If
            End If
        Next
        If VarType(a_Str_All(0)) = VariantType.String Then
            If a(0).Length = 0 Then
                F_A_Str_All = True
            End If
        End If
    End Function
    ''' <summary>
    ''' Passes each line that starts with "VV" to Add_A_VV and stops at the first one that returns
    ''' True.
    ''' </summary>
    Private Function Add_A_VV2(ByRef a_Str() As String, ByRef a_VV() As String) As Boolean

        Dim N As Integer = a_Str.GetUpperBound(0)

        For i As Integer = 0 To N
            If Left(a_Str(i), 2) = "VV" Then
                Add_A_VV2 = Add_A_VV(a_Str, i, N, a_VV)
                If (Add_A_VV2 = True) Then Exit For
            End If
        Next
    End Function
    ''' <summary>
    ''' Inserts ss at i_Poz, shifting later elements up by one; {"a","b"} with "x" at 1 becomes
    ''' {"a","x","b"}. With i_Poz one past the end, ss is appended. aa must already exist.
    ''' </summary>
    Public Function AS_Ins(ByRef aa() As String, ByVal ss As String, ByVal i_Poz As Integer) As Boolean

        Dim i_Len As Integer = aa.GetUpperBound(0)
        ReDim Preserve aa(i_Len + 1)
        For j As Integer = i_Len + 1 To i_Poz + 1 Step -1
            aa(j) = aa(j - 1)
        Next
        aa(i_Poz) = ss
    End Function
    ''' <summary>
    ''' Inserts all of aaa at i_Poz. With aa = {"a","b","c"}, aaa = {"x","y"} and i_Poz 1, the tail
    ''' moves up two places, giving {"a","x","y","b","c"}.
    ''' </summary>
    Public Function AS_Ins_Arr(ByRef aa() As String, ByRef aaa() As String, ByVal i_Poz As Integer) As Boolean
        Dim i_Len As Integer = UBound(aa, 1)
        Dim i_Len_1 As Integer = UBound(aaa, 1)
        ReDim Preserve aa(i_Len + i_Len_1 + 1)

        For j As Integer = i_Len + i_Len_1 + 1 To i_Poz + i_Len_1 + 1 Step -1
            aa(j) = aa(j - i_Len_1 - 1)
        Next
        For j As Integer = i_Poz To i_Poz + i_Len_1
            aa(j) = aaa(j - i_Poz)
        Next
    End Function
    ''' <summary>
    ''' Replaces G references in s_Formul with values from row ii of a_DD. Column n is read from
    ''' index n + 1, so G2 reads a_DD(ii)(3). A missing or empty value turns the whole formula into
    ''' "". A formula without "G" is left unchanged.
    ''' </summary>
    Private Function Podst_G(ByRef a_DD() As Object, ByVal ii As Integer, ByVal i_Gr As Integer, ByRef s_Formul As String) As Boolean
        Dim s_Formul_0 As String = s_Formul
        Dim iPz As Integer = s_Formul.IndexOf("G")
        If iPz < 0 Then
            Exit Function
        End If
        Dim s_N As String = ""
        Do
            Dim s_G As String = F_Str(s_Formul, "G", s_Formul)
            s_N = s_N & s_G
            ' The loop ends once F_Str gives nothing and no formula text is left.
            If s_G.Length = 0 And s_Formul.Length = 0 Then
                Exit Do
            End If
            Dim s_Num As String = NN(s_Formul, s_Formul)
            If s_Num.Length > 0 Then
                Dim s_Znach As String = a_DD(ii)(CInt(s_Num) + 1)
                If IsNothing(s_Znach) Then
                    s_N = ""
                    Exit Do
                Else
                    If s_Znach.Length = 0 Then
                        s_N = ""
                        Exit Do
                    End If
                End If
                s_Znach = s_Znach.Trim
                ' Values are trimmed and commas become dots, so " 1,5" is inserted as "1.5".
                s_Znach = s_Znach.Replace(",", ".")
                s_N = s_N & s_Znach
            Else
                s_N = s_N & s_Formul
                Exit Do
            End If
        Loop
        s_Formul = s_N

    End Function

    ''' <summary>
    ''' Removes everything between "&lt;tr" and the next "&gt;" in each tag, so "&lt;tr
    ''' class=a&gt;x" becomes "&lt;tr&gt;x". F__A_Txt depends on this bare "&lt;tr&gt;" form.
    ''' </summary>
    Private Function Mod_TR(ByVal s_Txt As Object) As String
        Dim n As Integer
        Dim S As String = ""
        Do
            n = InStr(s_Txt, "<tr")

            If n = 0 Then
                Exit Do
            End If
            S = S & Left(s_Txt, n + 2)
            s_Txt = Mid(s_Txt, n + 3)
            If Left(s_Txt, 1) <> ">" Then
                n = InStr(s_Txt, ">")
                s_Txt = Mid(s_Txt, n)
            End If
        Loop
        S = S & s_Txt
        Mod_TR = S
    End Function
    ''' <summary>
    ''' Reads the template with the system default encoding and replaces the reporting-period
    ''' placeholder with the month name and year from the STAT form. It then splits the text around
    ''' the cell whose whole content is the marker "1\1\0". If the marker is missing, nothing is
    ''' written and the result stays False.
    ''' </summary>
    Private Function Write1_To_HTML(ByRef a_Form() As Object, ByVal i_Graf_DD As Integer, ByVal s_File_Pasp As String, ByRef a_DD() As Object) As Boolean
        Dim s_Tx As String = System.IO.File.ReadAllText(s_File_Pasp, System.Text.Encoding.Default)
        s_Tx = Replace(s_Tx, "отчетный_период", Name_Mes(STAT.Text_MM.Text) & " " & STAT.Text_YYYY.Text)
        s_Tx = Mod_TR(s_Tx)
        Dim sss As String = "1\1\0"
        Dim n As Integer = InStr(s_Tx, ">" & sss & "<")
        If n > 0 Then
            Dim s_Lef As String = Left(s_Tx, n)
            ' s_Lef ends with the ">" before the marker and s_Rest starts at the "<" after it,
            ' because the marker is five characters long.
            Dim s_Rest As String = Mid(s_Tx, n + sss.Length + 1)
            Dim a_Str() As Object = Nothing
            Dim a_T_1() As Object = F__A_Txt(a_Str, s_Tx, s_Lef, s_Rest, sss)

            Mod_Shap(a_Form, a_DD, s_Lef)

            Write1_To_HTML = Write1_To_HTML1(a_Str, a_T_1, a_DD, sss, i_Graf_DD)
            Dim s_Nav As String = Write1__To_HTML1(a_Str, s_Lef, s_Rest)
            If s_Nav.Length = 0 Then
                Write1_To_HTML = True
            End If
            IE_Navigate(s_Nav)
        End If

    End Function
    ''' <summary>
    ''' Rounds a numeric string to i_Dec decimals, using "." or "," as the separator. A value
    ''' without a separator gets "." and i_Dec zeros appended (at most ten). A Nothing value is
    ''' returned as it is.
    ''' </summary>
    Public Function Round_(ByVal vvar As Object, ByVal i_Dec As Integer) As String
        Dim c As Char
        Dim n As Double = 1 / (10 ^ (i_Dec))
        Dim i_Poz As Integer

        Dim ss As String = vvar
        If Not IsNothing(ss) Then
            i_Poz = ss.IndexOf(".")
            If i_Poz = -1 Then
                i_Poz = ss.IndexOf(",")
            End If
            If i_Poz = -1 Then
                Dim z As String = Left("0000000000", i_Dec)
                ss = ss & "." & z
            Else
                ' Reads the first digit after the kept decimals; for "2,346" with i_Dec 2 this is
                ' position 5, the "6". Anything above "4" moves the value away from zero by
                ' 10^-i_Dec.
                c = Mid(vvar, i_Poz + i_Dec + 2, 1)
                If c > "4" Then
                    If Left(vvar, 1) = "-" Then
                        vvar = vvar - n
                    Else
                        vvar = vvar + n
                    End If
                End If
                ss = vvar
                i_Poz = ss.IndexOf(",")
                If i_Poz >= 0 Then
                    ss = ss & "000"
                    ' Cuts the text to i_Poz + i_Dec + 1 characters, so the result keeps exactly
                    ' i_Dec digits after the comma; for example, four characters give "2,35". The
                    ' "000" added first pads values that have fewer decimals.
                    ss = Left(ss, i_Poz + i_Dec + 1)
                End If
                ' Puts back a leading zero, so ",5" becomes "0,5" and "-,5" becomes "-0,5".
                If Left(ss, 1) = "," Then
                    ss = "0" & ss
                ElseIf Left(ss, 2) = "-," Then
                    ss = "-0" & Mid(ss, 2)
                End If
            End If
        End If


        Return ss
    End Function

    ''' <summary>
    ''' Widens the split around the marker to the whole table row. s_Left is cut before its last
    ''' "&lt;tr" and s_Rest after the next "&lt;/tr&gt;". The row's inner text, with the marker put
    ''' back, goes to F_A_Txt. Returns Nothing when no "&lt;tr" comes before the marker.
    ''' </summary>
    Private Function F__A_Txt(ByRef aa() As Object, ByVal s_Txt As String, ByRef s_Left As String, ByRef s_Rest As String, ByVal s_Bok As String) As Object
        Dim a() As Object = Nothing
        Dim I As Long = InStrRev(s_Left, "<tr")
        If I > 0 Then
            ' I + 4 skips the four characters of "<tr>", which works because Mod_TR has already
            ' removed the tag's attributes.
            Dim s_N As String = Mid(s_Left, I + 4)
            s_Left = Left(s_Left, I - 1)
            I = InStr(s_Rest, "</tr")
            s_N = s_N & s_Bok & Left(s_Rest, I - 1)
            s_Rest = Mid(s_Rest, I + 5)
            a = F_A_Txt(s_N)
        End If
        Return a
    End Function


End Module
