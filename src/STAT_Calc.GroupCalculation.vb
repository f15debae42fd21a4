' Runs a calculation over groups of rows taken from a_Main and builds a result table, ranks and
' sorts it, then passes it to DD_Del. Shared state is the STAT progress bar, the STAT window title
' and STAT_Z's text, which are set while rows are processed. The order of steps is: F_A_DD_I
' builds a group's table; F_DD or F_DD_New fills it row by row; DD_Rang adds the RANG and IND
' columns; then F_A_DD_ merges the groups. A True result from a row call is a stop signal that
' ends the loops and skips ranking. The module also expands "STR I" line blocks and assigns
' tie-aware ranks.
Partial Module STAT_Calc

    ''' <summary>
    ''' With one calculation, every group in a_Main(i_A_SHIF) is processed and the groups are
    ''' merged. With several calculations, only the first group is used and each calculation runs
    ''' over it in turn. Returns the last stop flag.
    ''' </summary>
    Private Function Calc_1_(ByVal s_DirDat As String, _
                             ByRef a_Main() As Object, ByRef a_DD() As Object, ByVal i_Graf As Integer, ByVal s_File_Pasp As String, ByVal a_OLD_COD() As String) As Boolean

        Dim a_DD_ALL() As Object = Nothing

        Dim a_NameClRaw() As Object
        Dim a_Calc() As Object
        Dim a_REG() As Object
        Dim a_DD_I() As Object
        Dim k3 As Boolean
        ' Running count of processed rows across groups, which is handed to F_A_DD_ when the
        ' groups are merged.
        Dim nn As Integer = 0
        Dim i, i_A, j As Integer, s_Del As String

        s_Del = "***"

        a_NameClRaw = a_Main(i_A_SHIF)
        a_Calc = a_Main(i_A_CALC)

        If a_Calc.Length = 1 Then

            For i_A = 0 To a_NameClRaw.GetUpperBound(0)
                a_REG = a_NameClRaw(i_A)

                a_DD_I = Nothing

                ' Builds an empty per-group table in a_DD_I from the group's rows before any row
                ' is calculated.
                F_A_DD_I(a_DD_I, a_REG, i_Graf)

                With STAT.Progress_Bar
                    .Minimum = 0
                    .Maximum = a_REG.GetUpperBound(0)
                End With

                For i = 0 To a_REG.GetUpperBound(0)

                    For j = 0 To a_Calc.GetUpperBound(0)
                        ' Each call gets the row index i and the row's first field; a True result
                        ' stops the group.
                        k3 = F_DD(s_DirDat, a_Calc(j), a_DD_I, i, a_REG(i)(0), _
                                            a_Main(i_A_DEC), s_Del, a_OLD_COD)
                        If k3 Then Exit For
                    Next

                    ' The inner Exit For only leaves the j loop, so the flag is tested again to
                    ' leave the row loop.
                    If k3 Then Exit For

                    STAT.Progress_Bar.Value = i
                Next

                ' After a full loop, i equals the row count: 5 rows (0..4) add 5. After a stop at
                ' row 2, only 2 is added.
                nn = nn + i

                With STAT.Progress_Bar
                    .Value = 0
                End With

                If Not k3 Then
                    ' k3 is overwritten by the IND call, so only that call's result survives.
                    k3 = DD_Rang(a_DD_I, CType(a_Main(i_A_RANG), Object()), i_Graf, "RANG")
                    k3 = DD_Rang(a_DD_I, CType(a_Main(i_A_IND), Object()), i_Graf, "IND")
                    ' Groups are sorted one by one only when there are several; a single group is
                    ' sorted after the merge below.
                    If a_NameClRaw.GetUpperBound(0) > 0 Then
                        k3 = DD_Sort(a_DD_I, i_Graf, s_File_Pasp)
                    End If
                    ' A group that was stopped is not appended. k3 is reassigned by the next
                    ' group's calls, so the loop carries on.
                    A_AddOO(a_DD_ALL, a_DD_I)
                End If
            Next

            ' Merges all collected group tables into a_DD, using the total row count nn.
            F_A_DD_(a_DD_ALL, a_DD, nn, i_Graf)

            If Not k3 And a_NameClRaw.GetUpperBound(0) = 0 Then
                k3 = DD_Sort(a_DD, i_Graf, s_File_Pasp)
            End If
        Else
            ' Several calculations: only the first group is used, and every calculation writes
            ' into the same a_DD_I.
            a_REG = a_NameClRaw(0)

            a_DD_I = Nothing

            F_A_DD_I(a_DD_I, a_REG, i_Graf)

            For j = 0 To a_Calc.GetUpperBound(0)
                With STAT.Progress_Bar
                    .Minimum = 0
                    .Maximum = a_REG.GetUpperBound(0)
                End With

                For i = 0 To a_REG.GetUpperBound(0)

                    k3 = F_DD(s_DirDat, a_Calc(j), a_DD_I, i, a_REG(i)(0), _
                                            a_Main(i_A_DEC), s_Del, a_OLD_COD)

                    If k3 Then Exit For

                    STAT.Progress_Bar.Value = i
                Next

                ' Ranking runs after each calculation pass, so RANG and IND are recomputed once
                ' per calculation.
                If Not k3 Then
                    k3 = DD_Rang(a_DD_I, CType(a_Main(i_A_RANG), Object()), i_Graf, "RANG")
                    k3 = DD_Rang(a_DD_I, CType(a_Main(i_A_IND), Object()), i_Graf, "IND")
                End If
            Next

            With STAT.Progress_Bar
                .Value = 0
            End With
            a_DD = a_DD_I

        End If

        ' Runs on every path, including after a stop.
        DD_Del(s_File_Pasp, a_DD)

        Return k3


    End Function

    ''' <summary>
    ''' Same two-branch flow as Calc_1_, but with F_DD_New. In the one-calculation branch, the
    ''' per-group row work is handed to Calc_1_New_.
    ''' </summary>
    Private Function Calc_1_New(ByVal a_Reg() As Object, ByRef a_Main() As Object, ByRef a_DD() As Object, ByVal i_Graf As Integer, ByVal s_File_Pasp As String) As Boolean

        Dim a_NameClRaw() As Object
        Dim a_Calc() As Object


        Dim a_DD_All() As Object = Nothing

        Dim k3 As Boolean
        Dim kn As Boolean = False
        Dim nn As Integer = 0

        Dim a_DD_I() As Object = Nothing
        Dim a10() As Object = Nothing
        Dim i, j, l_I As Integer, s_Del, s_Title, s_Z1 As String

        s_Z1 = ""
        s_Title = STAT.Text
        nn = 0

        s_Del = "***"

        a_NameClRaw = a_Main(i_A_SHIF)
        a_Calc = a_Main(i_A_CALC)

        If a_Calc.Length = 1 Then
            If IsNothing(a_Reg) Then
                a_Reg = STAT.g_A_Reg
            End If
            For i_A As Integer = 0 To a_NameClRaw.GetUpperBound(0)
                a_Reg = a_NameClRaw(i_A)

                ' Calc_1_New_ resets and rebuilds a_DD_I itself, so this table is replaced inside
                ' that call.
                F_A_DD_I(a_DD_I, a_Reg, i_Graf)


                With STAT.Progress_Bar
                    .Minimum = 0
                    .Maximum = a_Reg.GetUpperBound(0)
                End With

                k3 = Calc_1_New_(a_DD_All, a_DD_I, a_Calc, a_Reg, a_Main, a_DD, i_Graf, s_File_Pasp)

                If Not k3 Then
                    k3 = DD_Rang(a_DD_I, CType(a_Main(i_A_RANG), Object()), i_Graf, "RANG")
                    k3 = DD_Rang(a_DD_I, CType(a_Main(i_A_IND), Object()), i_Graf, "IND")
                End If

                ' Adds the full row count of the group even when it was stopped early, unlike the
                ' i-based count in Calc_1_.
                nn = nn + a_Reg.GetUpperBound(0) + 1


                ' Appended whether or not the group was stopped.
                A_AddOO(a_DD_all, a_DD_I)

                With STAT.Progress_Bar
                    .Value = 0
                End With
            Next

            F_A_DD_(a_DD_all, a_dd, nn, i_Graf)


            ' The merged table is sorted whenever the last result is False, whatever the group
            ' count.
            If Not k3 Then

                k3 = DD_Sort(a_DD, i_Graf, s_File_Pasp)

            End If

        Else

            a_REG = a_NameClRaw(0)

            a_DD_I = Nothing

            F_A_DD_I(a_DD_I, a_REG, i_Graf)


            For j = 0 To a_Calc.GetUpperBound(0)
                With STAT.Progress_Bar
                    .Minimum = 0
                    .Maximum = a_REG.GetUpperBound(0)
                End With

                For i = 0 To a_REG.GetUpperBound(0)
                    a10 = Nothing
                    ' The per-row input a10 is always built from the first calculation, even when
                    ' j points to a later one.
                    F_a_DD_Reg(a10, a_Calc(0), a_Reg(i)(0))

                    ' Shows the row's second field as a status text while it is calculated.
                    STAT_Z.Text = a_Reg(i)(1)
                    l_i = a_Reg(i)(0)

                    k3 = F_DD_New(a10, a_Calc(j), a_DD_I, i, l_I, _
                                            a_Main(i_A_DEC), s_Del)
                    If k3 Then Exit For

                    STAT.Progress_Bar.Value = i
                Next

                If Not k3 Then
                    k3 = DD_Rang(a_DD_I, CType(a_Main(i_A_RANG), Object()), i_Graf, "RANG")
                    k3 = DD_Rang(a_DD_I, CType(a_Main(i_A_IND), Object()), i_Graf, "IND")
                End If
            Next


            With STAT.Progress_Bar
                .Value = 0
            End With


            ' The single-group table becomes the result without going through F_A_DD_.
            a_DD = a_DD_I

        End If

        DD_Del(s_File_Pasp, a_DD)

        Return k3
    End Function
    ''' <summary>
    ''' Fills one group's table row by row: each row's input is built once, then every calculation
    ''' is applied to it, stopping on the first True. The window title and STAT_Z text are restored
    ''' before returning.
    ''' </summary>
    Private Function Calc_1_New_(ByRef a_DD_All() As Object, ByRef a_DD_I() As Object, _
                                             ByVal a_Calc() As Object, ByVal a_Reg() As Object, _
                                             ByRef a_Main() As Object, ByRef a_DD() As Object, _
                                             ByVal i_Graf As Integer, ByVal s_File_Pasp As String) As Boolean

        Dim k3 As Boolean
        Dim kn As Boolean = False
        Dim nn As Integer = 0
        Dim a1() As Object = Nothing
        Dim i, j, l_I As Integer, s_Del, s_Title, s_Z1 As String

        s_Z1 = ""
        s_Title = STAT.Text
        nn = 0

        s_Del = "***"

        a_DD_I = Nothing
        F_A_DD_I(a_DD_I, a_Reg, i_Graf)

        With STAT.Progress_Bar
            .Minimum = 0
            ' Maximum is the row count and Value is set to i+1 before each row, so the bar is full
            ' on the last row: 4 rows give a Maximum of 4.
            .Maximum = a_Reg.GetUpperBound(0) + 1
        End With
        ' Saved so the status text, changed per row, can be put back at the end.
        s_Z1 = STAT_Z.Text
        For i = 0 To a_Reg.GetUpperBound(0)
            STAT.Text = a_Reg(i)(1)
            STAT.Progress_Bar.Value = i + 1

            a1 = Nothing
            ' Built from the first calculation and shared by all calculations of this row.
            F_a_DD_Reg(a1, a_Calc(0), a_Reg(i)(0))
            For j = 0 To a_Calc.GetUpperBound(0)
                ' Rows whose first field is not numeric are skipped, and k3 keeps its value from
                ' the previous row (False at the start).
                If IsNumeric(a_Reg(i)(0)) Then
                    STAT_Z.Text = a_Reg(i)(1)
                    l_i = a_Reg(i)(0)
                    k3 = F_DD_New(a1, a_Calc(j), a_DD_I, i, l_I, _
                                            a_Main(i_A_DEC), s_Del)
                End If

                If k3 Then Exit For
            Next

            If k3 Then Exit For

        Next

        STAT_Z.Text = s_Z1

        STAT.Text = s_Title

        Return k3
    End Function


    ''' <summary>
    ''' Finds the "STR I" header in aa and collects the lines after it. It then repeats that block l
    ''' times, with l looked up for the linked form in a_Link(0). The "\I\" placeholder becomes
    ''' "\1\" in the original block and 2..l in the copies. Returns the last insert result, or False
    ''' when there is no header.
    ''' </summary>
    Private Function V_Str_I(ByRef a_Form() As Object, ByRef aa() As String, ByRef a_Link() As Object) As Boolean
        Dim a As String
        Dim a1() As String = Nothing
        Dim a10() As String
        Dim i, j, k, l, ii, n, m As Integer
        Dim c As Char
        Dim s As String
        Dim a_Po() As String
        Dim a_Form1() As Object
        Dim a_Form_RRR() As Object
        Dim kn As Boolean

        ' Index of the header line; it stays -1 when none is found and then nothing is changed.
        ' Lines after every header go into a1, and ii ends at the last header.
        ii = -1
        l = 0
        Do
            a = aa(l)
            ' A header is a line starting with "STR" whose remainder, trimmed, is exactly "I".
            If Left(a, 3) = "STR" Then
                a = Trim(Mid(a, 4))
                If a = "I" Then
                    ii = l
                    If l < UBound(aa) Then
                        Do
                            l = l + 1
                            ' The last line is checked separately so the scan ends without reading
                            ' past aa's upper bound.
                            If l = UBound(aa) Then
                                a = aa(l)
                                c = Left(a, 1)
                                If IsNumeric(c) Or c = "V" Or c = "J" Or _
                                    Left(a, 3) = "DEC" Then
                                    AAdd_S(a1, a)
                                End If

                                Exit Do
                            End If

                            a = aa(l)
                            c = Left(a, 1)
                            ' Block lines begin with a digit, "V" or "J", or with "DEC". The first
                            ' other line ends the block.
                            If IsNumeric(c) Or c = "V" Or c = "J" Or _
                                    Left(a, 3) = "DEC" Then

                                AAdd_S(a1, a)

                            Else
                                Exit Do
                            End If
                        Loop
                    End If
                End If
            End If

            If l = UBound(aa) Then Exit Do
            l = l + 1

        Loop

        ' ii stays -1 when no header is found.
        If ii >= 0 Then

            ' Looks up the repetition count: the row of the form's i_FORM_RR table whose first
            ' field equals the link's i_LINK_RR value gives l. If several rows match, the last one
            ' wins.
            a_Po = a_Link(0)
            s = a_Po(i_LINK_POZBASEPER)
            a_Form1 = a_Form(s)
            a_Form_RRR = a_Form1(i_FORM_RR)
            n = CInt(a_Po(i_LINK_RR))
            l = 0
            k = 0
            For j = 0 To a_Form_RRR.GetUpperBound(0)
                If a_Form_RRR(j)(0) = n Then
                    l = a_Form_RRR(j)(1)
                    k = a_Form_RRR(j)(2)
                End If
            Next

            a = aa(ii)

            ' The header is put at the front of a1, so m is the last index of header plus lines.
            ' Example: two lines give m = 2.
            kn = AS_Ins(a1, "STR I", 0)
            m = UBound(a1)
            If l > 1 Then
                ' Copies are made from l down to 2, each inserted at the same index just past the
                ' block. Example: l = 3 inserts a "\3\" copy, then a "\2\" copy.
                For i = l To 2 Step -1
                    ReDim a10(a1.GetUpperBound(0))
                    For j = 0 To a1.GetUpperBound(0)
                        a10(j) = a1(j)
                    Next

                    For j = 0 To m
                        a = a1(j)
                        a = Replace(a, "\I\", "\" & CType(i, String) & "\")
                        a10(j) = a
                    Next

                    kn = AS_Ins_Arr(aa, a10, ii + m + 1)
                Next

            End If
            ' Writes back over aa(ii..ii+m) with "\1\". This expects a1 to be exactly the header
            ' and its lines at ii, which holds when there was a single block.
            For j = 0 To m
                a = a1(j)
                a = Replace(a, "\I\", "\1\")
                aa(ii + j) = a
            Next

        End If
        Return kn
    End Function


    ''' <summary>
    ''' Ranks the rows of a_DD by the number in column i1+1 and writes the rank text into column
    ''' i2+1. Rows whose key in column 1 is in a_Not_Calc are excluded. "IND" ranks from the largest
    ''' value and "RANG" from the smallest. Tied rows share a rank.
    ''' </summary>
    Private Function DD_Rang_3(ByRef a_DD() As Object, ByVal i1 As Integer, ByVal i2 As Integer, _
                               ByVal i_Type As Integer, _
                               ByRef a_Not_Calc() As String, ByVal s_Type As String) As Boolean
        Dim a1() As String = Nothing
        Dim kn As Boolean
        Dim a2() As Double = Nothing
        Dim i, j, k, k_I, l, li As Integer, s, sR, s_Z, wtx As String

        s_Z = ""
        sR = ""

        If s_Type = "IND" Then

            ' Each value is rewritten with a comma decimal separator and stored back into the row.
            ' The numeric, non-excluded values are collected as Doubles.
            For j = 0 To a_DD.GetUpperBound(0)
                wtx = a_DD(j)(i1 + 1)

                If Not IsNothing(wtx) Then
                    wtx = wtx.Replace(".", ",")
                    a_DD(j)(i1 + 1) = wtx
                End If

                If IsNumeric(wtx) Then
                    s_Z = a_DD(j)(1)
                    If A_ScanS(a_Not_Calc, s_Z) = -1 Then
                        AAdd_D(a2, wtx)
                    End If
                End If

            Next

            If Not IsNothing(a2) Then
                k_I = 1
                Array.Sort(a2)
                k = 0
                ' k becomes the largest number of decimals in the column, counting excluded rows
                ' too: "2,5" and "1,125" give k = 3.
                For j = 0 To a_DD.GetUpperBound(0)
                    wtx = a_DD(j)(i1 + 1)
                    If Not IsNothing(wtx) Then

                        li = wtx.IndexOf(",")
                        If li >= 0 Then
                            k = IIf((k < wtx.Length - li - 1), wtx.Length - li - 1, k)
                        End If
                    End If
                Next

                a1 = Nothing
                ' IND walks the sorted values from the largest down; a1 makes sure each distinct
                ' value is ranked only once.
                For j = a2.GetUpperBound(0) To 0 Step -1
                    wtx = a2(j)
                    If A_ScanS(a1, wtx) = -1 Then
                        AAdd_S(a1, wtx)
                        s = ""
                        ' Pads the value's text to k decimals, with at most nine zeros available:
                        ' 2.5 becomes "2,500" when k = 3.
                        If k > 0 Then
                            s = Left("000000000", k)
                            li = wtx.IndexOf(",")
                            If li = -1 Then
                                wtx = wtx & "," & s
                            ElseIf li = wtx.Length Then
                                wtx = wtx & s
                            Else
                                sR = wtx.Substring(wtx.IndexOf(",") + 1)
                                If sR.Length < k Then
                                    sR = sR & s
                                    sR = sR.Substring(0, k)
                                    wtx = wtx.Substring(0, wtx.IndexOf(",") + 1) & sR
                                End If
                            End If

                        End If
                        ' Rows are matched by the value's text, first padded to k decimals, or
                        ' by its numeric value.
                        l = 0
                        For i = 0 To a_DD.GetUpperBound(0)
                            If a_DD(i)(i1 + 1) = wtx OrElse (IsNumeric(a_DD(i)(i1 + 1)) AndAlso CDbl(a_DD(i)(i1 + 1)) = CDbl(a2(j))) Then
                                s_Z = a_DD(i)(1)
                                If A_ScanS(a_Not_Calc, s_Z) = -1 Then
                                    l = l + 1

                                    a_DD(i)(i2 + 1) = CType(k_I, String)

                                End If
                            End If
                        Next

                        ' The rank advances by the number of tied rows. For IND with values 5, 3,
                        ' 3, 1, the ranks are 1, 2, 2, 4.
                        k_I = k_I + l
                    End If
                Next

                ' Rank cells holding "0" are blanked.
                For i = 0 To a_DD.GetUpperBound(0)
                    If a_DD(i)(i2 + 1) = "0" Then
                        a_DD(i)(i2 + 1) = ""
                    End If
                Next

            End If

        ElseIf s_Type = "RANG" Then


            For j = 0 To a_DD.GetUpperBound(0)
                wtx = a_DD(j)(i1 + 1)

                If Not IsNothing(wtx) Then
                    wtx = wtx.Replace(".", ",")
                    a_DD(j)(i1 + 1) = wtx
                End If

                If IsNumeric(wtx) Then
                    s_Z = a_DD(j)(1)
                    If A_ScanS(a_Not_Calc, s_Z) = -1 Then
                        AAdd_D(a2, wtx)
                    End If
                End If

            Next

            If Not IsNothing(a2) Then
                k_I = 1
                Array.Sort(a2)
                k = 0
                For j = 0 To a_DD.GetUpperBound(0)
                    wtx = a_DD(j)(i1 + 1)
                    If Not IsNothing(wtx) Then

                        li = wtx.IndexOf(",")
                        If li >= 0 Then
                            k = IIf((k < wtx.Length - li - 1), wtx.Length - li - 1, k)
                        End If
                    End If
                Next

                a1 = Nothing
                ' RANG walks from the smallest value: 1, 3, 3, 5 get ranks 1, 2, 2, 4.
                For j = 0 To a2.GetUpperBound(0)
                    wtx = a2(j)
                    If A_ScanS(a1, wtx) = -1 Then
                        AAdd_S(a1, wtx)
                        s = ""
                        If k > 0 Then
                            s = Left("000000000", k)
                            li = wtx.IndexOf(",")
                            If li = -1 Then
                                wtx = wtx & "," & s
                            ElseIf li = wtx.Length Then
                                wtx = wtx & s
                            Else
                                sR = wtx.Substring(wtx.IndexOf(",") + 1)
                                If sR.Length < k Then
                                    sR = sR & s
                                    sR = sR.Substring(0, k)
                                    wtx = wtx.Substring(0, wtx.IndexOf(",") + 1) & sR
                                End If
                            End If

                        End If
                        l = 0
                        For i = 0 To a_DD.GetUpperBound(0)
                            If a_DD(i)(i1 + 1) = wtx OrElse (IsNumeric(a_DD(i)(i1 + 1)) AndAlso CDbl(a_DD(i)(i1 + 1)) = CDbl(a2(j))) Then
                                s_Z = a_DD(i)(1)
                                If A_ScanS(a_Not_Calc, s_Z) = -1 Then
                                    l = l + 1

                                    a_DD(i)(i2 + 1) = CType(k_I, String)

                                End If
                            End If
                        Next

                        k_I = k_I + l
                    End If
                Next

                For i = 0 To a_DD.GetUpperBound(0)
                    If a_DD(i)(i2 + 1) = "0" Then
                        a_DD(i)(i2 + 1) = ""
                    End If
                Next

            End If

        End If

        ' kn is never assigned, so the result is always False.
        Return kn
    End Function

    ''' <summary>
    ''' Always returns False.
    ''' </summary>
    Private Function F_() As Boolean
        Dim kn As Boolean = False
        Return kn

    End Function



End Module
