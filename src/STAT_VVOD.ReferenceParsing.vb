' Reads reference data files into row arrays, resolves relative year and month references in link
' records, pulls numeric codes out of formula text, checks column numbers in sort, precision,
' ranking and indexing blocks, and expands G references inside formulas. The validating functions
' show a message box and return True on the first problem, so callers treat True as an error flag.
' Mod_A_Link reads the year and month text boxes of the STAT_VV form, and F_A_Calc_ runs it on the
' link records before any cell is evaluated. Text positions use the 1-based Mid and InStr, except
' where Substring is used.
Partial Public Class STAT_VVOD
    Inherits System.Windows.Forms.Form

    Private Function Load1_DD(ByRef a_DD() As Object, ByVal s_File As String, ByVal a_RR() As Object, ByVal i_RR As Integer) As Boolean
        Dim a_F() As String = Nothing
        Dim a_n() As String = Nothing
        Dim a(,) As String = Nothing
        Dim i As Integer = 0
        Dim N_Graf As Integer, s_str As String, n_str As Integer
        Dim N_Col As Integer, v1 As String
        Dim Line As String, NN_str As String

        '#####################  определение номера и количества вводимых граф ##################
        For ii As Integer = i To a_RR.GetUpperBound(0)
            If a_RR(ii)(0) = i_RR Then
                N_Graf = a_RR(ii)(1)
                N_Col = a_RR(ii)(2)
                Exit For
            End If
        Next
        '##############################################################################

        If Not System.IO.File.Exists(s_File) Then
            ' A missing file returns False, the same value as a successful load.
            Load1_DD = False
            Exit Function
        End If

        v1 = System.IO.File.ReadAllText(s_File, System.Text.Encoding.Default)
        Call STAT_Cod.Del_All(v1)
        ' Dots become commas so that decimal numbers use a comma as the separator.
        v1 = v1.Replace(".", ",")
        Call STAT_Cod.Txt_Split(a_F, v1, vbNewLine)
        If IsNothing(a_F) Then
            Load1_DD = True
            MsgBox("Разрушены данные !!!" & vbNewLine & vbNewLine & s_File, MsgBoxStyle.Critical, "ОШИБКА !!!")
            Exit Function
        End If
        For ii As Integer = 0 To a_F.GetUpperBound(0)
            Erase a_n
            Line = a_F(ii).Trim
            ' Lines without a space cannot hold both a row number and data, so they are skipped.
            If Line.IndexOf(" ") < 0 Then Continue For
            NN_str = ""
            ' F_Str splits off the text before the first space as the row number and leaves the
            ' rest in NN_str.
            Line = CStr(STAT_Cod.F_Str(Line, " ", NN_str))
            If Not IsNumeric(Line) Then Continue For
            n_str = CInt(Line)
            If n_str > N_Graf Then
                Load1_DD = True
                MsgBox("Номер строки превышает допустимое значение !!!" & vbNewLine & vbNewLine & s_File, MsgBoxStyle.Critical, n_str & " ( максимум= " & N_Graf & " )")
                Exit For
            End If
            a_n = NN_str.Split(" "c)
            ' Each line must carry exactly N_Col space-separated fields. Two spaces in a row yield
            ' an empty field and change the count.
            If a_n.Length <> N_Col Then
                Load1_DD = True
                MsgBox("Недопустимое значение номера графы !!!" & vbNewLine & vbNewLine & s_File, MsgBoxStyle.Critical, a_n.Length & " ( должно быть = " & N_Col & " )")
                Exit For
            End If
            For K1 As Integer = 0 To N_Col - 1
                s_str = a_n(K1).ToLower
                ' Row numbers are 1-based, so row 3 fills a_DD(2). Each a_DD row must already hold
                ' at least N_Col slots.
                a_DD(n_str - 1)(K1) = s_str
            Next
            If Not Load1_DD Then Continue For
            Exit For
        Next
    End Function

    ''' <summary>
    ''' Keeps a_Str_All and a_N_Str in step, so index k in one matches index k in the other. A
    ''' String still sitting in slot 0 marks the list as empty, and that slot is overwritten instead
    ''' of grown.
    ''' </summary>
    Private Function Add_Str_All(ByRef a_Str_All() As Object, ByRef a_N_Str() As String, ByVal aa() As Object, ByVal s_Str As String) As Boolean
        If VarType(a_Str_All(0)) = vbString Then
            a_Str_All(0) = aa
            a_N_Str(0) = s_Str
        Else
            ReDim Preserve a_Str_All(UBound(a_Str_All) + 1)
            a_Str_All(UBound(a_Str_All)) = aa
            ReDim Preserve a_N_Str(UBound(a_N_Str) + 1)
            a_N_Str(UBound(a_N_Str)) = s_Str
        End If
    End Function

    '##################### вычисление ячейки и ячеек ###############################
    Private Function F_A_Calc_(ByRef a_DD() As Object, ByVal aa() As Object, ByVal a_Link() As Object, ByVal a_Reg() As Object, ByVal i_Graf As Integer, ByVal b_Vvod As Boolean) As Boolean
        Dim ii As Integer, jj As Integer

        ' Link years and months are resolved first so that every cell computation sees concrete
        ' values.
        F_A_Calc_ = Mod_A_Link(a_Link, b_Vvod)

        For ii = 0 To UBound(aa)
            For jj = 0 To UBound(aa(ii))
                ' Stops at the first cell for which F_A_Calc_I returns True, and passes that True
                ' back.
                F_A_Calc_ = F_A_Calc_I(a_DD, aa(ii)(jj), a_Reg, a_Link, b_Vvod)
                If F_A_Calc_ Then Exit For
            Next
            If F_A_Calc_ Then Exit For
        Next
    End Function

    Private Function AS_Fill(ByRef aa() As String, ByVal ss As String) As Boolean
        Dim ii As Long

        For ii = 0 To UBound(aa)
            aa(ii) = ss
        Next

        AS_Fill = False
    End Function

    ''' <summary>
    ''' If ss starts with a backslash, digits are read from s_info starting two positions after ii.
    ''' For s_info "\12+3" with ii=0 it returns "12" and sets ii to 3. When the digits run to the
    ''' end, ii is left unchanged.
    ''' </summary>
    Private Function F_I_Sub(ByVal ss As String, ByVal s_info As String, ByRef ii As Integer) As String
        Dim s_Ch As Char, jj As Integer, kk As Integer
        Dim ss1 As String = ""
        s_Ch = ss.Substring(0, 1)
        If s_Ch = "\" Then
            jj = Len(s_info)
            For kk = ii + 2 To jj
                s_Ch = Mid(s_info, kk, 1)
                If IsNumeric(s_Ch) Then
                    ss1 = ss1 & s_Ch
                Else
                    ii = kk - 1
                    Exit For
                End If
            Next
        Else
            ' Text with a backslash anywhere after its first character returns an empty string.
            If ss.IndexOf("\") = -1 Then ss1 = ss
        End If
        F_I_Sub = ss1
    End Function

    Private Function F_Cod_Reg(ByVal a_reg() As Object, ByVal ss As String, ByVal s_info As String, ByRef ii As Integer) As String
        Dim ss1 As String = "", s_Ch As Char, jj As Integer, ss3 As String
        s_Ch = ss.Substring(0, 1)
        If s_Ch = "\" Then
            s_Ch = Mid(ss, 2, 1)
            If IsNumeric(s_Ch) Then
                ss3 = "+-*/()\"
                jj = Len(s_info)
                ' ii is itself the loop counter, so it ends on the first non-digit, or one past
                ' the end. Subtracting 1 leaves it on the last digit: "\12+" with ii=0 gives "12"
                ' and ii=3.
                For ii = ii + 2 To jj
                    s_Ch = Mid(s_info, ii, 1)
                    If IsNumeric(s_Ch) Then
                        ss1 = ss1 & s_Ch
                    Else
                        Exit For
                    End If
                Next
                ss1 = Trim(ss1)
                ii = ii - 1
            Else
                ' A second backslash returns an empty string. Any other non-digit reports the text
                ' and returns "0".
                If s_Ch <> "\" Then
                    MsgBox("Не выделен код -> " & s_info)
                    ss1 = "0"
                End If
            End If
        End If
        F_Cod_Reg = ss1
    End Function

    ''' <summary>
    ''' Returns the 1-based position of the match, or 0 when there is none.
    ''' </summary>
    Private Function AS_Scan(ByVal aa() As String, ByVal ss As String, ByVal b_Near As Boolean) As Long
        Dim i1 As Boolean = False, i2 As Long, sv As Long, ss1 As String

        ' A single-element array that matches exactly returns 1 at once. Otherwise it still goes
        ' through the loop.
        sv = UBound(aa) : If sv = 0 And aa(0) = ss Then AS_Scan = 1 : Exit Function

        For i2 = 0 To sv
            If b_Near Then
                ss1 = UCase(aa(i2))
                ' In near mode only prefixes are compared, against the upper-cased element, so ss
                ' must already be upper case. With {"ABC","XYZ"} and "XY" the result is 2.
                If Len(ss1) < Len(ss) OrElse ss1.Substring(0, Len(ss)) <> ss Then Continue For
                i1 = True : Exit For
            End If
            If aa(i2) = ss Then
                i1 = True : Exit For
            End If
        Next
        If i1 Then AS_Scan = i2 + 1
    End Function

    ''' <summary>
    ''' Collects the run of digits that ends just before position ii, reading backwards. For "A12+"
    ''' with ii=4 it returns "12" and leaves iii at 1. If the start is reached, iii ends at 0.
    ''' </summary>
    Private Function F_S_Link(ByVal ii As Integer, ByVal ss As String, ByRef iii As Integer) As String
        Dim s_Ch As Char

        F_S_Link = ""
        For iii = ii - 1 To 1 Step -1
            s_Ch = Mid(ss, iii, 1)
            If IsNumeric(s_Ch) Then
                F_S_Link = s_Ch & F_S_Link
            Else
                ii = iii
                Exit For
            End If
        Next
    End Function

    Private Function Mod_A_Link(ByRef aa() As Object, ByVal b_Vvod As Boolean) As Boolean
        Dim ii As Integer, N_BOTTOM As Long, N_TOP As Long, N1 As Long, ss As String, ss_mm As String

        For ii = 0 To UBound(aa)
            ' "YEAR" takes the entered year and "LAST" the year before it. "-n" and "+n" shift the
            ' entered year by n, so with 2000 entered "-2" gives "1998".
            ss = aa(ii)(N_LINK_YEAR)
            If ss = "YEAR" Or ss = "LAST" Then
                If b_Vvod Then
                    If ss = "YEAR" Then aa(ii)(N_LINK_YEAR) = STAT_VV.Txt_YYYY.Text Else aa(ii)(N_LINK_YEAR) = "" & Val(STAT_VV.Txt_YYYY.Text) - 1
                Else
                    If ss = "YEAR" Then aa(ii)(N_LINK_YEAR) = STAT_VV.Txt_YYYY.Text Else aa(ii)(N_LINK_YEAR) = "" & Val(STAT_VV.Txt_YYYY.Text) - 1
                End If
            ElseIf ss.Length > 0 Then
                If ss.Substring(0, 1) = "-" Then
                    N_BOTTOM = Val(Mid(ss, 2))
                    N1 = Val(STAT_VV.Txt_YYYY.Text) - N_BOTTOM
                    aa(ii)(N_LINK_YEAR) = LTrim(Str(N1))
                ElseIf ss.Substring(0, 1) = "+" Then
                    N_BOTTOM = Val(Mid(ss, 2))
                    N1 = Val(STAT_VV.Txt_YYYY.Text) + N_BOTTOM
                    aa(ii)(N_LINK_YEAR) = LTrim(Str(N1))
                End If
            End If
            ss_mm = aa(ii)(N_LINK_MOUNTH)
            If ss_mm = "MOUNTH" Then
                ' "MOUNTH" is replaced by whatever STAT_Cod.N_Char returns for the entered month
                ' text.
                aa(ii)(N_LINK_MOUNTH) = STAT_Cod.N_Char(STAT_VV.Txt_MM.Text)
            ElseIf ss_mm.Length > 0 Then
                If ss_mm.Substring(0, 1) = "-" Then
                    N_BOTTOM = Val(Mid(ss_mm, 2))

                    ' A shift before January carries into the year: month 1 with "-1" gives 12 of
                    ' the year before.
                    N_TOP = Val(STAT_VV.Txt_MM.Text) - N_BOTTOM
                    If N_TOP < 1 Then N_TOP = N_TOP + 12 : aa(ii)(N_LINK_YEAR) = "" & Val(aa(ii)(N_LINK_YEAR)) - 1
                    aa(ii)(N_LINK_MOUNTH) = LTrim(Str(N_TOP))
                ElseIf ss_mm.Substring(0, 1) = "+" Then
                    N_BOTTOM = Val(Mid(ss_mm, 2))

                    ' A forward shift is added to the month number without carrying into the year.
                    N_TOP = Val(STAT_VV.Txt_MM.Text) + N_BOTTOM
                    aa(ii)(N_LINK_MOUNTH) = LTrim(Str(N_TOP))
                End If
            End If
        Next
    End Function

    Private Function V_A_Sort(ByVal aa() As String, ByVal i_Graf As Integer, ByVal s_Key As String) As Boolean
        Dim ii As Integer

        ii = 0
        Do
            ' Checks slots 0 to 99, so aa needs at least 100 elements. Any non-empty slot with
            ' index ≥ i_Graf is flagged, and a message appears for every such slot, not only the
            ' first.
            If Len(aa(ii)) > 0 And ii > i_Graf - 1 Then
                MsgBox("Недопустимое значение графы сортировки !!!")
                V_A_Sort = True
            End If
            ii = ii + 1
        Loop While ii <= 99
    End Function

    Private Function V_A_Dec(ByVal aa(,) As Integer, ByVal i_Graf As Integer, ByVal s_Info As String) As Boolean
        Dim ii As Integer

        ' With a 2-D array, UBound gives the last row. An empty s_Info checks only column 0, while
        ' "RANG" and "IND" check both columns.
        For ii = 0 To UBound(aa)
            If s_Info = "" Then
                If aa(ii, 0) > i_Graf Then
                    MsgBox("Недопустимое значение номера графы (" & LTrim(Str(aa(ii, 0))) & ") в блоке определения точности вычислений !!!")
                    V_A_Dec = True : Exit For
                End If
            ElseIf aa(ii, 0) > i_Graf Or aa(ii, 1) > i_Graf Then
                If s_Info = "RANG" Then
                    MsgBox("Недопустимое значение номера графы в блоке определения граф ранжирования !!!")
                End If
                If s_Info = "IND" Then
                    MsgBox("Недопустимое значение номера графы в блоке определения граф индексирования !!!")
                End If
                V_A_Dec = True : Exit For
            End If
        Next
    End Function

    Private Function F_Podst_G(ByRef a1() As Object, ByRef i_Graf As Integer) As Boolean
        Dim i_Kod As Integer
        Dim ii As Integer, jj As Integer, ss As String, ss_link As String, ss_nn As String, ss_mm As String, ss_str As String
        Dim s_Array(1) As String, a_Link() As Object = Nothing, l_First As Boolean = True
        Dim iii As Integer

        ' The first pass raises i_Graf to the largest numeric code found. It also flattens every
        ' [code, formula] pair into a_Link, copying each pair, so later substitutions leave a_Link
        ' holding the original formulas.
        For ii = 0 To UBound(a1)
            For jj = 0 To UBound(a1(ii))
                i_Kod = Val(a1(ii)(jj)(0))
                i_Graf = CInt(IIf(i_Kod > i_Graf, i_Kod, i_Graf))
                ReDim s_Array(1)
                s_Array(0) = a1(ii)(jj)(0)
                s_Array(1) = a1(ii)(jj)(1)
                If l_First Then
                    ReDim a_Link(0)
                    a_Link(0) = s_Array
                    l_First = False
                Else
                    ReDim Preserve a_Link(UBound(a_Link) + 1)
                    a_Link(UBound(a_Link)) = s_Array
                End If
            Next
        Next
        '#######################  обнаружение текста с подстановкой "G" #########################
        For ii = 0 To UBound(a1)
            For jj = 0 To UBound(a1(ii))
                ss_str = a1(ii)(jj)(1)
                ss_mm = ""
                iii = 1
                Do
                    i_Kod = InStr(iii, ss_str, "G")
                    If i_Kod = 0 Then ss_mm = ss_mm & ss_str : Exit Do
                    ' A "G" followed by "(" is not a reference. The search resumes just after it.
                    If Mid(ss_str, i_Kod + 1, 1) = "(" Then
                        iii = i_Kod + 1 : Continue Do
                    End If
                    ss = ss_str.Substring(0, i_Kod - 1)
                    ss_str = Mid(ss_str, i_Kod + 1)
                    iii = 1
                    ss_nn = ""
                    ss_link = STAT_Cod.NN(ss_str, ss_nn)

                    ' AA_Scan gives a 1-based index into a_Link, and 0 means the reference is not
                    ' a known code.
                    i_Kod = AA_Scan(a_Link, ss_link, 0)
                    If i_Kod = 0 Then
                        MsgBox("Недопустимое значение ссылки (" & ss_link & ") на графу -> " & a1(ii)(jj)(0) & "=" & a1(ii)(jj)(1))
                        F_Podst_G = True : Exit Do
                    End If

                    ' The text before G is kept, and the referenced formula is inserted in
                    ' parentheses. The prefix "2*" with a referenced formula "A+B" yields
                    ' "2*(A+B)". Only one level is expanded, because a_Link still holds the
                    ' original formulas.
                    ss_mm = ss_mm & ss & "(" & a_Link(i_Kod - 1)(1) & ")"
                Loop

                ' On an error the current formula is left unchanged and both loops stop.
                If F_Podst_G Then Exit For
                a1(ii)(jj)(1) = ss_mm
            Next
            If F_Podst_G Then Exit For
        Next
        '##########################################################################################
    End Function

End Class
