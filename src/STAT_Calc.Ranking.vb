' Ranks one numeric column of a table held as an array of rows, and sorts a list of formula
' entries into lists by kind. All three ranking functions follow the same steps: put commas in
' place of points in the source cells, collect and sort the numbers from rows whose column-1 key
' is not in the exclusion list, then write a rank into the target column for each distinct value.
' They differ only in how they handle tied values. After ranking, "IND" reverses the ranks so the
' largest value comes first, and "RANG" blanks cells holding "0". F_A_Formul passes each entry to
' Add_A_Formul or Add_A_All and stops at the first one that returns True; the final checks run
' only when no entry stopped the loop.
Partial Module STAT_Calc


#Region "DD_Rang"
    ''' <summary>
    ''' Gives dense ranks in ascending order: tied values share one rank and the next distinct value
    ''' gets the next whole number. Values 3,5,5,7 are ranked 1,2,2,3. Column i1+1 is read and
    ''' column i2+1 is written, so both indexes are offset by one inside each row.
    ''' </summary>
    Private Function DD_Rang_(ByRef a_DD As Object(), i1 As Integer, i2 As Integer, _
                              i_Type As Integer, ByRef a_Not_Calc As String(), _
                              s_Type As String) As Boolean
        Dim _DD_Rang_ As Boolean
        Dim i_Str, i_Int, i_Int2, i_Pos As Integer
        Dim s1, s2 As String
        Dim dd As Double()
        Dim ss As String()
        Dim s As String = ""
        Dim ss1 As String = ""
        Dim i As Integer = 0
        dd = Nothing
        ' The point-to-comma change is written back to every row, including excluded ones, so
        ' later text comparisons see one form. Only numeric cells from rows whose column-1 key is
        ' not in a_Not_Calc go into dd.
        For i = 0 To a_DD.GetUpperBound(0)
            s1 = a_DD(i)(i1 + 1)
            If Not IsNothing(s1) Then
                s1 = s1.Replace(".", ",") : a_DD(i)(i1 + 1) = s1
            End If
            If IsNumeric(s1) Then
                ss1 = a_DD(i)(1)
                If A_ScanS(a_Not_Calc, ss1) = -1 Then
                    AAdd_D(dd, s1)
                End If
            End If
        Next
        If Not IsNothing(dd) Then
            ' The array is sorted ascending, so the smallest value gets rank 1. i_Str becomes the
            ' widest fraction found in any row's cell that contains a comma, excluded rows
            ' included.
            i_Int = 1 : Array.Sort(dd) : i_Str = 0
            For i = 0 To a_DD.GetUpperBound(0)
                s1 = a_DD(i)(i1 + 1)
                If Not IsNothing(s1) Then
                    i_Pos = s1.IndexOf(",")
                    If i_Pos >= 0 Then
                        i_Str = IIf(i_Str < s1.Length - i_Pos - 1, s1.Length - i_Pos - 1, i_Str)
                    End If
                End If
            Next

            ss = Nothing
            ' dd holds duplicates, so ss stores each distinct value's text and a repeat is
            ' skipped. The text goes into ss before padding, so later lookups compare the unpadded
            ' form.
            For i = 0 To dd.GetUpperBound(0)
                s1 = dd(i)
                If A_ScanS(ss, s1) = -1 Then
                    AAdd_S(ss, s1)
                    s2 = ""
                    ' Sorted doubles are padded back to the column's widest fraction so they can
                    ' match the cell text, e.g. with i_Str = 2, "5" becomes "5,00". Cells whose
                    ' text differs from this form are matched by their numeric value.
                    If i_Str > 0 Then
                        s2 = Left("000000000", i_Str)
                        i_Pos = s1.IndexOf(",")
                        If i_Pos = -1 Then
                            s1 = s1 & "," & s2
                        ElseIf i_Pos = s1.Length Then
                            s1 = s1 & s2
                        Else
                            s = s1.Substring(s1.IndexOf(",") + 1)
                            If s.Length < i_Str Then
                                s = s.PadRight(i_Str, "0"c)
                                s1 = s1.Substring(0, s1.IndexOf(",") + 1) & s
                            End If
                        End If
                    End If
                    ' Scans every row for the current value, matching either the padded text or
                    ' the numeric value. Rows whose key is excluded are skipped, so their target
                    ' cell keeps its old content.
                    For i_Int2 = 0 To a_DD.GetUpperBound(0)
                        If a_DD(i_Int2)(i1 + 1) = s1 OrElse (IsNumeric(a_DD(i_Int2)(i1 + 1)) AndAlso CDbl(a_DD(i_Int2)(i1 + 1)) = dd(i)) Then
                            ss1 = a_DD(i_Int2)(1)
                            If A_ScanS(a_Not_Calc, ss1) = -1 Then
                                a_DD(i_Int2)(i2 + 1) = CStr(i_Int)
                            End If
                        End If
                    Next
                    ' The rank advances once per distinct value, not once per row, which is what
                    ' makes tied values share a rank.
                    i_Int = i_Int + 1
                End If
            Next

            ' After the loop i_Int is the distinct count plus one, so rank r becomes i_Int - r.
            ' With 1,2,2,3 and i_Int = 4 this gives 3,2,2,1. i_Str is reused here to hold the
            ' cell's rank as an integer. Any other s_Type leaves the ranks unchanged.
            If s_Type = "IND" Then
                For i = 0 To a_DD.GetUpperBound(0)
                    If a_DD(i)(i2 + 1).ToString.Length > 0 Then
                        i_Str = a_DD(i)(i2 + 1)
                        If i_Str = "0" Then
                            a_DD(i)(i2 + 1) = ""
                        Else
                            a_DD(i)(i2 + 1) = CStr(i_Int - i_Str)
                        End If
                    End If
                Next
            ElseIf s_Type = "RANG" Then
                For i = 0 To a_DD.GetUpperBound(0)
                    If a_DD(i)(i2 + 1) = "0" Then
                        a_DD(i)(i2 + 1) = ""
                    End If
                Next
            End If
        End If
        DD_Rang_ = _DD_Rang_
    End Function

    ''' <summary>
    ''' Same steps as DD_Rang_, but gives ordinal ranks: every ranked row gets its own number, and
    ''' tied rows are numbered in row order.
    ''' </summary>
    Private Function DD_Rang_2(ByRef a_DD As Object(), i1 As Integer, i2 As Integer, _
                         i_Type As Integer, ByRef a_Not_Calc As String(), _
                         s_Type As String) As Boolean
        Dim _DD_Rang_2 As Boolean
        Dim ss As String()
        Dim i_Str, i_Int, i_Int2, i_Pos As Integer
        Dim s1, s2, s As String
        Dim i As Integer
        Dim dd As Double()
        i_Int = 0 : dd = Nothing
        Dim ss1 As String = ""
        Dim s3 As String
        s = "" : s3 = ""
        For i = 0 To a_DD.GetUpperBound(0)
            s1 = a_DD(i)(i1 + 1)
            If Not IsNothing(s1) Then
                s1 = s1.Replace(".", ",") : a_DD(i)(i1 + 1) = s1
            End If
            If IsNumeric(s1) Then
                s3 = a_DD(i)(1)
                If A_ScanS(a_Not_Calc, s3) = -1 Then
                    AAdd_D(dd, s1)
                End If
            End If
        Next
        If Not IsNothing(dd) Then
            i_Int = 1 : Array.Sort(dd) : i_Str = 0
            For i = 0 To a_DD.GetUpperBound(0)
                s1 = a_DD(i)(i1 + 1)
                If Not IsNothing(s1) Then
                    i_Pos = s1.IndexOf(",")
                    If i_Pos >= 0 Then
                        i_Str = IIf(i_Str < s1.Length - i_Pos - 1, s1.Length - i_Pos - 1, i_Str)
                    End If
                End If
            Next

            ss = Nothing
            For i = 0 To dd.GetUpperBound(0)
                s1 = dd(i)
                If A_ScanS(ss, s1) = -1 Then
                    AAdd_S(ss, s1)
                    s2 = ""
                    If i_Str > 0 Then
                        s2 = Left("000000000", i_Str)
                        i_Pos = s1.IndexOf(",")
                        If i_Pos = -1 Then
                            s1 = s1 & "," & s2
                        ElseIf i_Pos = s1.Length Then
                            s1 = s1 & s2
                        Else
                            s = s1.Substring(s1.IndexOf(",") + 1)
                            If s.Length < i_Str Then
                                s = s.PadRight(i_Str, "0"c)
                                s1 = s1.Substring(0, s1.IndexOf(",") + 1) & s
                            End If
                        End If
                    End If
                    For i_Int2 = 0 To a_DD.GetUpperBound(0)
                        If a_DD(i_Int2)(i1 + 1) = s1 OrElse (IsNumeric(a_DD(i_Int2)(i1 + 1)) AndAlso CDbl(a_DD(i_Int2)(i1 + 1)) = dd(i)) Then
                            ss1 = a_DD(i_Int2)(1)
                            If A_ScanS(a_Not_Calc, ss1) = -1 Then
                                a_DD(i_Int2)(i2 + 1) = CStr(i_Int)
                                ' Counting here, per written row, gives 3,5,5,7 the ranks 1,2,3,4.
                                ' An excluded row uses up no number.
                                i_Int = i_Int + 1
                            End If
                        End If
                    Next
                End If
            Next

            ' i_Int is now the count of ranked rows plus one, so 1,2,3,4 with i_Int = 5 become
            ' 4,3,2,1.
            If s_Type = "IND" Then
                For i = 0 To a_DD.GetUpperBound(0)
                    If a_DD(i)(i2 + 1).ToString.Length > 0 Then
                        i_Str = a_DD(i)(i2 + 1)
                        If i_Str = "0" Then
                            a_DD(i)(i2 + 1) = ""
                        Else
                            a_DD(i)(i2 + 1) = CStr(i_Int - i_Str)
                        End If
                    End If
                Next
            ElseIf s_Type = "RANG" Then
                For i = 0 To a_DD.GetUpperBound(0)
                    If a_DD(i)(i2 + 1) = "0" Then
                        a_DD(i)(i2 + 1) = ""
                    End If
                Next
            End If
        End If
        DD_Rang_2 = _DD_Rang_2
    End Function
    ''' <summary>
    ''' Returns the index of the first row whose column i_Col equals ss, or -1 when there is no
    ''' match or aa is Nothing.
    ''' </summary>
    Private Function A_Scan_I(ByRef aa As Object(), ByVal ss As String, _
                              ByVal i_Col As Integer) As Integer

        Dim t_Scan As Boolean = False
        Dim i As Integer = 0
        A_Scan_I = -1
        If IsNothing(aa) Then
            A_Scan_I = -1
        Else
            For i = 0 To aa.GetUpperBound(0)
                ' A row that cannot be indexed at i_Col throws, and the catch skips it so the
                ' search goes on to the next row.
                Try
                    If aa(i)(i_Col) = ss Then
                        A_Scan_I = i : Exit For
                    End If
                Catch ex As Exception
                End Try
            Next
        End If
    End Function

    ''' <summary>
    ''' Gives competition ranks written as ranges: tied rows all get "first-last". Values 3,5,5,7
    ''' are ranked "1","2-3","2-3","4".
    ''' </summary>
    Private Function DD_Rang_4(ByRef a_DD As Object(), i1 As Integer, i2 As Integer, _
                               i_Type As Integer, ByRef a_Not_Calc As String(), _
                               s_Type As String) As Boolean
        Dim _DD_Rang_4 As Boolean
        Dim ss As String()
        Dim i_Str, i_Int, i_Int2, i, i_Pos As Integer
        Dim s1, s2, s As String
        Dim i_Col() As Integer
        i_Col = Nothing
        ss = Nothing

        Dim i_Try As Integer
        Dim dd As Double()
        i_Try = 0 : dd = Nothing
        Dim ss1 As String = ""
        Dim s3 As String
        s = "" : s3 = ""

        For i = 0 To a_DD.GetUpperBound(0)
            s1 = a_DD(i)(i1 + 1)
            If Not IsNothing(s1) Then
                s1 = s1.Replace(".", ",") : a_DD(i)(i1 + 1) = s1
            End If
            If IsNumeric(s1) Then
                s3 = a_DD(i)(1)
                If A_ScanS(a_Not_Calc, s3) = -1 Then
                    AAdd_D(dd, s1)
                End If
            End If
        Next
        If Not IsNothing(dd) Then
            i_Int = 1 : Array.Sort(dd) : i_Str = 0
            For i = 0 To a_DD.GetUpperBound(0)
                s1 = a_DD(i)(i1 + 1)
                If Not IsNothing(s1) Then
                    i_Pos = s1.IndexOf(",")
                    If i_Pos >= 0 Then
                        i_Str = IIf(i_Str < s1.Length - i_Pos - 1, s1.Length - i_Pos - 1, i_Str)
                    End If
                End If
            Next
            ss = Nothing

            For i = 0 To dd.GetUpperBound(0)
                s1 = dd(i)
                If A_ScanS(ss, s1) = -1 Then
                    AAdd_S(ss, s1)
                    s2 = ""
                    If i_Str > 0 Then
                        s2 = Left("000000000", i_Str)
                        i_Pos = s1.IndexOf(",")
                        If i_Pos = -1 Then
                            s1 = s1 & "," & s2
                        ElseIf i_Pos = s1.Length Then
                            s1 = s1 & s2
                        Else
                            s = s1.Substring(s1.IndexOf(",") + 1)
                            If s.Length < i_Str Then
                                s = s.PadRight(i_Str, "0"c)
                                s1 = s1.Substring(0, s1.IndexOf(",") + 1) & s
                            End If
                        End If
                    End If
                    ' For each distinct value, i_Try counts every matching row, excluded rows
                    ' included. i_Col collects only the rows that will be written.
                    i_Try = 0 : i_Col = Nothing
                    For i_Int2 = 0 To a_DD.GetUpperBound(0)
                        If a_DD(i_Int2)(i1 + 1) = s1 OrElse (IsNumeric(a_DD(i_Int2)(i1 + 1)) AndAlso CDbl(a_DD(i_Int2)(i1 + 1)) = dd(i)) Then
                            i_Try = i_Try + 1
                            ss1 = a_DD(i_Int2)(1)
                            If A_ScanS(a_Not_Calc, ss1) = -1 Then
                                A_Add_Int(i_Col, i_Int2)
                            End If
                        End If
                    Next
                    ' One written row gets a plain rank. Several written rows get the range from
                    ' i_Int to i_Int + i_Try - 1.
                    If Not IsNothing(i_Col) Then
                        If i_Col.Length = 1 Then
                            a_DD(i_Col(0))(i2 + 1) = CStr(i_Int)
                        Else
                            For i_Int2 = 0 To i_Col.GetUpperBound(0)
                                a_DD(i_Col(i_Int2))(i2 + 1) = i_Int & "-" & i_Int + i_Try - 1
                            Next
                        End If
                    End If
                    ' Advancing by i_Try means an excluded tied row still takes a position. Take
                    ' two rows of 5 where one is excluded, after a 3 ranked 1: the kept row gets
                    ' "2" and a following 7 gets "4".
                    i_Int = i_Int + i_Try
                End If
            Next

            ' Each rank is mirrored against i_Int, which is the last position plus one. With i_Int
            ' = 5 a plain "4" becomes "1". A range is split at "-" with F_Str, and both ends are
            ' mirrored.
            If s_Type = "IND" Then
                For i = 0 To a_DD.GetUpperBound(0)
                    If a_DD(i)(i2 + 1).ToString.Length > 0 Then
                        s1 = a_DD(i)(i2 + 1)
                        If s1 = "0" Then
                            a_DD(i)(i2 + 1) = ""
                        ElseIf s1.IndexOf("-") > 0 Then
                            s1 = F_Str(s1, "-", s)
                            a_DD(i)(i2 + 1) = i_Int - CInt(s) & "-" & i_Int - CInt(s1)
                        Else
                            a_DD(i)(i2 + 1) = CStr(i_Int - CInt(s1))
                        End If
                    End If
                Next
            ElseIf s_Type = "RANG" Then
                For i = 0 To a_DD.GetUpperBound(0)
                    If a_DD(i)(i2 + 1) = "0" Then
                        a_DD(i)(i2 + 1) = ""
                    End If
                Next
            End If
        End If
        DD_Rang_4 = _DD_Rang_4
    End Function
#End Region

#Region "A_Calc"
    ''' <summary>
    ''' Sends entry a_Str(ii) to the handler that matches its prefix. The result starts False, and
    ''' each later test runs only while it is still False, so the first handler to return True ends
    ''' the chain.
    ''' </summary>
    Private Function Add_A_All(ByRef ii As Integer, ByRef i_Len As Integer, _
                               ByRef a_Form As Object(), ByRef a_Str As String(), _
                               ByRef a_Link As Object(), ByRef a_Formul As Object(), _
                               ByRef a_Rang As Object(), ByRef a_Ind As Object(), _
                               ByRef a_Dec As Object(), ByRef a_Summ As Integer(), _
                               ByRef a_Mid As Integer(), ByRef a_Sort As Integer(), _
                               ByRef a_VV As String(), ByRef a_Del As Integer(), _
                               ByRef a_SSort As String()) As Boolean
        Dim _Add_A_All As Boolean
        If Left(a_Str(ii), 2) = "VV" Then
            _Add_A_All = Add_A_VV(a_Str, ii, i_Len, a_VV)
        End If

        If _Add_A_All = False Then
            If Left(a_Str(ii), 3) = "DEC" Then
                _Add_A_All = Add_A_DEC(a_Str, ii, i_Len, a_Dec, 0)
            End If

            If _Add_A_All = False Then
                ' Add_A_Rng is tried, with no prefix test, on every entry that the VV and DEC
                ' handlers did not claim.
                _Add_A_All = Add_A_Rng(a_Str, ii, i_Len, a_Rang, a_Ind)
            End If

            If _Add_A_All = False Then
                If Left(a_Str(ii), 3) = "SUM" Then
                    _Add_A_All = Add_A_Cod(a_Str, ii, i_Len, a_Summ, "SUMM")
                End If

                If _Add_A_All = False Then
                    If Left(a_Str(ii), 3) = "MID" Then
                        _Add_A_All = Add_A_Cod(a_Str, ii, i_Len, a_Mid, "MID")
                    End If

                    If _Add_A_All = False Then
                        If Left(a_Str(ii), 3) = "DEL" Then
                            _Add_A_All = Add_A_Cod(a_Str, ii, i_Len, a_Del, "DEL")
                        End If

                        If _Add_A_All = False Then
                            ' A bare "SORT" counts as ascending, and "SORT+" or "SORT-" give the
                            ' direction. Any other suffix, such as "SORTX", calls no handler and
                            ' the result stays False.
                            If Left(a_Str(ii), 4) = "SORT" Then
                                Dim ss As String
                                If a_Str(ii).Length = 4 Then
                                    ss = "+"
                                Else
                                    ss = Mid(a_Str(ii), 5)
                                End If
                                If ss = "+" Or ss = "-" Then
                                    _Add_A_All = Add_A_Sort(a_Str, ii, i_Len, a_Sort, ss, a_SSort)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Add_A_All = _Add_A_All
    End Function

    ''' <summary>
    ''' Walks every formula entry and fills the output lists through the handlers. A True result,
    ''' which Add_A_Sort returns after showing an error message, stops the walk and is returned.
    ''' </summary>
    Private Function F_A_Formul(ByRef a_Form As Object(), ByRef a_Str As String(), _
                                ByRef a_Link As Object(), ByRef a_Formul As Object(), _
                                ByRef i_Graf As Integer, ByRef a_Rang As Object(), _
                                ByRef a_Ind As Object(), ByRef a_Dec As Object(), _
                                ByRef a_Summ As Integer(), ByRef a_Mid As Integer(), _
                                ByRef a_Sort As Integer(), ByRef a_VV As String(), _
                                ByRef a_Del As Integer(), ByRef a_SSort As String()) As Boolean
        Dim i As Integer
        Dim i_Len As Integer
        i_Len = a_Str.GetUpperBound(0)
        Dim t_Del As Boolean = True
        ' The loop index is passed by reference as ii to Add_A_All, so a handler that changes it
        ' moves the point where the loop resumes.
        For i = 0 To i_Len
            If Left(a_Str(i), 3) = "DAT" Then
                ' Any entry returning True stops the loop.
                F_A_Formul = Add_A_Formul(a_Form, a_Str, a_Formul, i, i_Len, t_Del, a_Link)
                If F_A_Formul Then
                    Exit For
                End If
            Else
                F_A_Formul = Add_A_All(i, i_Len, a_Form, a_Str, a_Link, a_Formul, a_Rang, _
                                       a_Ind, a_Dec, a_Summ, a_Mid, a_Sort, a_VV, a_Del, a_SSort)
                If F_A_Formul Then
                    Exit For
                End If
            End If
        Next

        ' Runs only when no entry returned True, and also when a_Str is empty because the result
        ' then stays False. F_I_Graf fills i_Graf from a_Str, V_G is checked first, and V_A_Dec
        ' runs only if V_G returned False.
        If F_A_Formul = False Then
            Call F_I_Graf(a_Str, i_Graf)

            F_A_Formul = V_G(a_Formul, i_Graf)
            If F_A_Formul = False Then
                F_A_Formul = V_A_Dec(a_Dec, i_Graf, "")
            End If
        End If
    End Function

    ''' <summary>
    ''' Turns a SORT entry and the entry after it into a signed column number in a_sort or a text
    ''' pair in a_SSort. It returns True only after showing an error message.
    ''' </summary>
    Private Function Add_A_Sort(ByRef aa As String(), ByRef ii As Integer, _
                                ByRef i_Len As Integer, ByRef a_sort As Integer(), _
                                s_Sign As String, ByRef a_SSort As String()) As Boolean
        Dim i As Integer
        Dim s, s1 As String
        s = "" : s1 = ""
        ' SORT as the last entry has no column after it, so column 1 is used, negative when descending.
        If ii = i_Len Then
            If s_Sign = "+" Or s_Sign = "-" Then
                i = 1
                If s_Sign = "-" Then
                    i = -1
                End If
                Call AAdd_I(a_sort, i)
            End If
        Else
            ' A plain number in the next entry is the sort column, made negative for descending
            ' order; with s_Sign "-", "3" becomes -3.
            s = aa(ii + 1)
            If Is_Digit(s) Then
                If s_Sign = "-" Then
                    s = "-" & s
                End If
                i = CInt(Val(s))
                ' Column 0 is rejected because its sign could not carry the direction.
                If i = 0 Then
                    MsgBox("Неверно определена графа сортировки данных !!!", _
                           MsgBoxStyle.Critical, "ВНИМАНИЕ !!!") : Add_A_Sort = True
                Else
                    Call AAdd_I(a_sort, i)
                End If
            ElseIf s.IndexOf("\") > 0 Then
                s = F_Str(s, "\", s1)
                If IsNumeric(s) And IsNumeric(s1) Then
                    If s = "0" Then
                        s = "1"
                    End If
                    AAdd_S(a_SSort, s & "\" & s1)
                End If
            Else
                ' Any other text after SORT is rejected with a message, and the True result stops
                ' F_A_Formul.
                MsgBox("Нечисловое значение графы сортировки данных !!!", _
                       MsgBoxStyle.Critical, "ВНИМАНИЕ !!!") : Add_A_Sort = True
            End If
        End If
    End Function

#End Region

End Module
