' Selects region codes from command tokens, works out spreadsheet column letters, rewrites formula
' references, opens Excel workbooks through late binding, checks and dispatches batch
' account-passport jobs, and drives the row-by-row calculation into the shared a_DD matrix. Most
' functions show a message box on bad input and return True to signal failure, while V_Cod_Reg
' returns True on success. Calc_2_All calls F__A_Formul and F__A_Calc first, then Ini_A_Main and
' Calc_2__ for each row; Calc_2__ in turn calls F_DD for each element of the calculation list.
' Progress is shown on STAT.Progress_Bar, and the export folder comes from the shared STAT.g_A_CNF
' configuration.
Imports System.IO

Partial Module STAT_Calc

    ''' <summary>
    ''' Walks the range cell by cell and returns the column letter of the last cell in an unbroken
    ''' run of values containing a backslash at a position past the first character; the run ends at
    ''' an empty cell or at a cell without one, and i_Max is left at the index of the last matching
    ''' cell.
    ''' </summary>
    Private Function F_Id_GrMax(ByVal o_Range As Object, ByVal i_Str As Integer, ByRef i_Max As Integer) As String
        Dim i As Integer, s As String
        F_Id_GrMax = "A"
        For i = 1 To o_Range.cells.count
            If IsNothing(o_Range.cells(i).Value) Then
                Exit For
            End If
            s = o_Range.cells(i).Value.ToString
            If s.IndexOf("\") > 0 Then
                ' i_Max still holds the previous cell's index at this point, so i = 26 (i_Max 25)
                ' gives Chr(90) "Z" and i = 27 (i_Max 26) gives "A" & Chr(65), "AA"; the result is
                ' "A" when the first cell does not match.
                If i_Max > 25 Then
                    F_Id_GrMax = "A" & Chr(38 + i)
                Else
                    F_Id_GrMax = Chr(64 + i)
                End If
                i_Max = i
            Else
                Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' Returns True when a region selection follows a token starting with "COD"; a_Cods gathers the
    ''' selected codes, and a single valid code is moved into i_Cod with a_Cods set back to Nothing.
    ''' </summary>
    Private Function V_Cod_Reg(ByRef a_Str() As String, ByRef a_Reg() As Object, ByRef i_Cod As Integer, ByRef a_Cods() As String) As Boolean
        Dim i, i_Max As Long
        Dim s As String
        i_Max = UBound(a_Str)
        V_Cod_Reg = False
        Dim b_Fault As Boolean
        s = ""
        b_Fault = False
        For i = 0 To i_Max
            s = a_Str(i)
            If Left(s, 3) = "COD" Then
                If i = i_Max Then
                    MsgBox("После COD не задан код региона !!!", MsgBoxStyle.Critical, "ОШИБКА !!!")
                    b_Fault = True
                Else
                    V_Cod_Reg = True
                    ' Moving the loop variable forward makes the block below read the token after
                    ' COD instead of COD itself.
                    i += 1
                End If

            End If
            If V_Cod_Reg Then
                s = a_Str(i).Trim
                If STAT_Cod.Is_Digit(s) Then
                    ' A code of "0" stands for the first region in a_Reg.
                    If s = "0" Then
                        s = a_Reg(0)(0)
                    End If
                    STAT_Cod.AAdd_S(a_Cods, s)
                Else
                    ' A "*" ends the scan, and the check after the loop then appends every region
                    ' code.
                    If s = "*" Then
                        Exit For
                    End If
                End If
            End If
        Next
        If V_Cod_Reg Then
            ' s still holds the last token read in the loop, so this branch is taken only when the
            ' scan stopped on "*".
            If s = "*" Then
                For i = 0 To a_Reg.GetUpperBound(0)
                    s = a_Reg(i)(0)
                    STAT_Cod.AAdd_S(a_Cods, s)
                Next
            Else
                If IsNothing(a_Cods) Then

                    MsgBox("Не задан код региона !!!", MsgBoxStyle.Critical, "ОШИБКА !!!")
                    V_Cod_Reg = False
                Else
                    ' With two or more codes the list is kept and True is returned unchecked; only
                    ' a single code is looked up in a_Reg.
                    If a_Cods.Length = 1 Then
                        s = a_Cods(0)
                        a_Cods = Nothing
                        If STAT_Cod.A_Scan(a_Reg, s) >= 0 Then
                            i_Cod = Val(s)
                            V_Cod_Reg = True
                        Else
                            MsgBox("Не найден код региона -> " & s, MsgBoxStyle.Critical, "ОШИБКА !!!")
                            V_Cod_Reg = False
                        End If
                    End If

                End If

            End If
        Else
            ' Also reached when COD was the final token, because V_Cod_Reg was never set in that
            ' case.
            MsgBox("Не задан код региона !!!", MsgBoxStyle.Critical, "ОШИБКА !!!")
            V_Cod_Reg = False
        End If

    End Function

    ''' <summary>
    ''' Turns the current date and time, formatted by the current culture, into text where every
    ''' non-digit becomes "_", so the result can be used in a file name.
    ''' </summary>
    Function F_Now() As String
        Dim sNow As String
        Dim i As Integer
        Dim s As String
        Dim c As Char
        sNow = Now
        s = ""
        For i = 1 To Len(sNow)
            c = Mid(sNow, i, 1)
            If Not IsNumeric(c) Then
                c = "_"
            End If
            s += c
        Next
        F_Now = s
    End Function

    ''' <summary>
    ''' When ss starts with a backslash followed by digits, returns those digits if they match the
    ''' first column of some a_Reg row; an unknown code gives "0" after a message. ii advances by
    ''' one per digit and by one more when the code is found, so the caller can skip past the
    ''' reference. A double backslash, or text without a leading backslash, returns an empty string.
    ''' </summary>
    Private Function F_Cod_Reg(ByRef a_Reg() As Object, ss As String, s_Info As String, ByRef ii As Integer) As String
        Dim c1 As Char
        Dim s1 As String
        Dim b_Fault As Boolean
        Dim i_L, i1, i2 As Integer
        Dim s_Break As String
        s1 = ""
        c1 = Left(ss, 1)
        If CStr(c1) = "\" Then
            c1 = Mid(ss, 2, 1)
            If IsNumeric(c1) Then
                s_Break = "+-*/()\=<>"
                i_L = ss.Length
                ' For "\12+S3", the digits 1 and 2 are taken and the loop stops at "+", giving
                ' "12" and ii increased by 2, plus 1 if 12 is a known region.
                For i1 = 2 To i_L
                    c1 = Mid(ss, i1, 1)
                    If Not IsNumeric(c1) Then
                        Exit For
                    End If
                    s1 = s1 & c1
                    ii = ii + 1
                Next
                s1 = s1.Trim
                b_Fault = False
                For i2 = 0 To a_Reg.GetUpperBound(0)
                    If a_Reg(i2)(0) = s1 Then
                        b_Fault = True
                    End If
                Next
                If b_Fault Then
                    ii = ii + 1
                Else
                    MsgBox("Недействительное значение кода -> " & s_Info, MsgBoxStyle.Critical, s1)
                    s1 = "0"

                End If
            Else
                If CStr(c1) = "\" Then
                Else
                    MsgBox("Не выделен код -> " & s_Info, MsgBoxStyle.Critical, "ОШИБКА !!!")
                    s1 = "0"

                End If

            End If
        End If
        F_Cod_Reg = s1
    End Function

    ''' <summary>
    ''' Reads a batch job file in which the passport file names are separated by blank lines; it
    ''' checks that at least two names are given, that each name is on one line and that each file
    ''' exists next to the job file. Work then goes to Calc_LINK_HTM or Calc_LINK_Xls.
    ''' </summary>
    Private Function Calc_LINK(ByVal a_Form() As Object, ByVal a_CNF() As Object, ByVal a_Reg() As Object, ByVal s_File As String) As Boolean
        Dim a_File() As String = Nothing
        Dim a_Ok() As Boolean = Nothing
        Dim b_Ok As Boolean
        Dim i, i_Max As Integer
        Dim s_Dir As String = ""
        Dim s_NamePasp, s_Path, s_NamePaspOut As String
        Dim s_Txt As String = ""
        Dim b_All_Ok As Boolean
        s_Path = s_File
        ' A task outside the first [DIR_PASP] folder is named after its file alone.
        s_Txt = s_File.Substring(s_File.LastIndexOf("\"))
        s_NamePasp = STAT_Cod.F_Str(s_File, STAT_Cod.F_Dir(a_CNF, "PASP"), s_Txt)
        s_NamePaspOut = s_Txt.Replace("\", "_")
        ' The part kept starts at the last backslash, so "\JOB1.ABCD" becomes "_JOB1.ABCD", then
        ' "_JOB1" after the last five characters are cut, and finally "_JOB1.HTM".
        s_NamePaspOut = s_NamePaspOut.Substring(0, s_NamePaspOut.Length - 5) & ".HTM"
        ' Read with the system's default ANSI code page, not UTF-8.
        Dim s_Body As String = File.ReadAllText(s_File, System.Text.Encoding.Default)

        ' Only a blank line separates two names, so a block that still contains a line break means
        ' two names were written on adjacent lines.
        STAT_Cod.Txt_Split(a_File, s_Body, vbCrLf & vbCrLf)
        If a_File.Length > 1 Then
            s_Dir = s_File.Substring(0, s_File.LastIndexOf("\"))
            For i = 0 To a_File.GetUpperBound(0)
                s_Txt = a_File(i).Trim
                If s_Txt.Length > 0 Then
                    If s_Txt.IndexOf(vbCrLf) = -1 Then
                        s_File = s_Dir & "\" & s_Txt
                        If File.Exists(s_File) Then
                        Else
                            b_Ok = True
                            MsgBox(s_Txt, MsgBoxStyle.Critical, "Не найден паспорт счета !!!")
                            Exit For
                        End If
                    Else
                        b_Ok = True
                        MsgBox(s_Txt, MsgBoxStyle.Critical, "Паспорта счета не разделены пустой строкой !!!")
                        Exit For
                    End If
                End If
            Next
        Else
            b_Ok = True
            MsgBox("В задании для пакетной выдачи должно быть перечислено несколько паспортов счета !!!", MsgBoxStyle.Critical, s_File)
        End If
        ' b_Ok is True here only if a check above failed; in that case no output is built and True
        ' is returned.
        If b_Ok Then
        Else
            ReDim a_Ok(a_File.GetUpperBound(0))
            For i = 0 To a_File.GetUpperBound(0)
                s_Txt = a_File(i).Trim
                ' The last four characters are replaced, so "ACC1.XLS" is tested as "ACC1.HTM" in
                ' the same folder; blocks of four characters or fewer count as present.
                If s_Txt.Length > 4 Then
                    If s_Txt.IndexOf(vbCrLf) = -1 Then
                        s_Txt = s_Txt.Substring(0, s_Txt.Length - 4) & ".HTM"
                        s_File = s_Dir & "\" & s_Txt
                        If File.Exists(s_File) Then
                            a_Ok(i) = True
                        Else
                            a_Ok(i) = False
                        End If
                    End If
                Else
                    a_Ok(i) = True
                End If
            Next
            b_All_Ok = True
            For i = 0 To a_Ok.GetUpperBound(0)
                If Not a_Ok(i) Then
                    b_All_Ok = False
                    Exit For
                End If
            Next
            ' The HTML route needs every listed passport to have an .HTM file already; otherwise
            ' the Excel route is tried, and if All_Xls rejects the list nothing runs and False is
            ' returned.
            If b_All_Ok Then
                b_Ok = Calc_LINK_HTM(a_Form, a_CNF, a_Reg, s_Dir, a_File, s_NamePaspOut)
            Else
                If All_Xls(a_File, s_Dir) Then
                    b_Ok = Calc_LINK_Xls(a_Form, a_CNF, a_Reg, s_Dir, a_File, s_Path)
                End If
            End If
        End If

        Return b_Ok

    End Function

    ''' <summary>
    ''' o_Excel must already be a live Excel application object; this makes it visible, opens
    ''' s_File, and hands back the first worksheet. On failure it returns True and leaves o_Sheet
    ''' unset.
    ''' </summary>
    Function Open_XLS(ByVal s_File As String, ByRef o_Excel As Object, ByRef o_Book As Object, ByRef o_Sheet As Object) As Boolean
        Open_XLS = False
        o_Excel.Visible = True
        Try
            o_Book = o_Excel.Workbooks.Open(s_File)
        Catch ex As Exception
            MsgBox(s_File, MsgBoxStyle.Critical, "Ошибка при открытии рабочей книги MS EXCEL !!!")
            Open_XLS = True
        End Try
        If Not Open_XLS Then
            o_Sheet = o_Book.Worksheets.Item(1)
        End If
    End Function

    ''' <summary>
    ''' For each row of a1, rewrites the formula in column 1 by replacing each single-V reference
    ''' with the matching a2 row's column 1 in parentheses; a doubled V is left alone. It returns
    ''' True and stops at the first reference that cannot be found in a2.
    ''' </summary>
    Private Function F_Podst_V(ByRef a1() As Object, ByRef a2() As Object) As Boolean
        Dim i, i_1, i_2, i_3 As Integer
        Dim s2, s_1, s_2 As String
        Dim c As Char
        Dim s_Itog As String
        For i = 0 To a1.GetUpperBound(0)
            s_1 = a1(i)(1)
            s_Itog = ""
            i_2 = 0
            Do While True
                i_1 = s_1.IndexOf("V", i_2)
                If i_1 = -1 Then
                    s_Itog &= s_1
                    Exit Do
                Else
                    ' When the remaining text begins with "VV", it replaces the whole result and
                    ' the row's scan ends.
                    If Left(s_1, 2) = "VV" Then
                        s_Itog = s_1
                        Exit Do
                    Else
                        ' Mid counts from 1 while IndexOf counts from 0, so i_1 + 2 is the
                        ' character right after the found V; for "AVVB", the V at index 1 is
                        ' followed by V and the search resumes at index 3.
                        c = Mid(s_1, i_1 + 2, 1)
                        If CStr(c) = "V" Then
                            i_2 = i_1 + 2
                        Else
                            If i_1 >= 0 Then
                                If Mid(s_1, i_1 + 2, 1) = "V" Then
                                    i_2 = i_1 + 2
                                Else
                                    If i_1 > 0 Then
                                        s2 = Left(s_1, i_1)
                                    Else
                                        s2 = ""
                                    End If
                                    s_1 = Mid(s_1, i_1 + 2)
                                    s_2 = STAT_Cod.NN(s_1, s_1)
                                    ' The search starts again at the head of the shortened text.
                                    i_2 = 0
                                    i_3 = STAT_Cod.A_Scan(a2, s_2)
                                    ' The key returned by NN is looked up in a2 with A_Scan, which
                                    ' returns -1 when there is no match.
                                    If i_3 = -1 Then
                                        MsgBox("Недопустимое значение ссылки (" & s_2 & ") на виртуальную графу -> " & vbCrLf & vbCrLf & a1(i)(0) & "=" & a1(i)(1), MsgBoxStyle.Critical, "ОШИБКА !!!")
                                        F_Podst_V = True
                                        Exit Do
                                    Else
                                        s_Itog &= s2 & "(" & a2(i_3)(1) & ")"

                                    End If
                                End If
                            Else
                                s2 = Left(s_1, i_1 + 1)
                                s_1 = Mid(s_1, i_1 + 2)
                                s_2 = STAT_Cod.NN(s_1, s_1)
                                i_3 = STAT_Cod.A_Scan(a2, s_2)
                                If i_3 = -1 Then
                                    MsgBox("Недопустимое значение ссылки (" & s_2 & ") на виртуальную графу -> " & vbCrLf & vbCrLf & a1(i)(0) & "=" & a1(i)(1), MsgBoxStyle.Critical, "ОШИБКА !!!")
                                    F_Podst_V = True
                                    Exit Do
                                Else
                                    s_Itog &= s2 & "(" & a2(i_3)(1) & ")"
                                End If

                            End If

                        End If
                    End If
                End If
            Loop
            ' The row where the fault occurred is not written back, so its formula keeps its old
            ' text.
            If F_Podst_V Then
                Exit For
            End If
            a1(i)(1) = s_Itog
        Next

    End Function

    ''' <summary>
    ''' Copies s_File into the EXPORT folder, overwriting any file of the same name, then opens that
    ''' copy in visible Excel and returns its first sheet, so the source file is never modified.
    ''' Returns True when the copy or the open fails.
    ''' </summary>
    Private Function Open_Sheet(s_File As String, ByRef o_Excel As Object, ByRef o_Book As Object, ByRef o_Sheet As Object) As Boolean
        Dim s_Path, s_NameFile As String
        Open_Sheet = False
        s_Path = STAT_Cod.F_Dir(STAT.g_A_CNF, "EXPORT")

        ' With no EXPORT folder configured, nothing is opened, o_Sheet is left as it was, and
        ' False is returned.
        If s_Path.Length > 0 Then
            ' The name part keeps its leading backslash, so it is joined straight onto the
            ' configured folder.
            s_NameFile = s_Path & s_File.Substring(s_File.LastIndexOf("\"))
            Try
                System.IO.File.Copy(s_File, s_NameFile, True)
            Catch ex As Exception
                MsgBox(s_File, MsgBoxStyle.Critical, "Ошибка при копировании образа запроса !!!")

                Open_Sheet = True
            End Try
            If Not Open_Sheet Then
                o_Excel.Visible = True
                Try
                    o_Book = o_Excel.Workbooks.Open(s_NameFile)
                Catch ex As Exception
                    MsgBox(s_File, MsgBoxStyle.Critical, "Ошибка при открытии рабочей книги MS EXCEL !!!")
                    Open_Sheet = True
                End Try
                If Not Open_Sheet Then
                    o_Sheet = o_Book.Worksheets.Item(1)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Stamps row ii of a_DD with its row number and the region code, then runs F_DD for each entry
    ''' of the main array's calculation list. It returns the first True result, or False when the
    ''' list is empty.
    ''' </summary>
    Private Function Calc_2__(s_DirDat As String, i_Cod As Integer, ByRef a_Main() As Object, ByRef a_DD() As Object, i_Graf As Integer, ii As Integer) As Boolean
        Dim i As Integer
        Dim s_Info As String
        Dim a_Str() As String = Nothing
        Dim i_Graf_DD As Integer
        Dim a_LowRange() As Object
        s_Info = "***"
        Dim b_Fault As Boolean
        b_Fault = True
        i_Graf_DD = UBound(a_DD)
        ' Str(ii) yields text such as " 0", and adding 1 converts it back to a number, so row 0 is
        ' labelled "1".
        a_DD(ii)(0) = LTrim(Str(ii) + 1)
        a_DD(ii)(1) = i_Cod
        a_LowRange = a_Main(STAT_Cod.i_A_CALC)
        For i = 0 To a_LowRange.GetUpperBound(0)
            Calc_2__ = F_DD(s_DirDat, a_LowRange(i), a_DD, ii, i_Cod, a_Main(STAT_Cod.i_A_DEC), s_Info, a_Str)
            If Calc_2__ Then
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Appends one blank row to a_DD for each entry in a_Str_All, builds and checks the formulas,
    ''' and then calculates the rows in order. It stops at the first step that returns True and
    ''' passes that value on.
    ''' </summary>
    Private Function Calc_2_All(s_DirDat As String, ByRef a_Form() As Object, ByRef i_Cod As Integer, ByRef i_Graf As Integer, ByRef a_DD() As Object, ByRef a_Str_All() As Object, ByRef a_Main() As Object, ByRef a_Formul() As Object, ByRef a_Dec() As Object, ByRef a_Rang() As Object, ByRef a_Ind() As Object, ByRef a_Summ() As Integer, ByRef a_Mid() As Integer, ByRef a_Shif() As Object, a_Sort() As Integer, ByRef a_Link() As Object, ByRef a_Del() As Integer, ByRef a_VV() As String, ByRef a_reg() As Object, a_SSort() As String) As Boolean
        Dim a_Struct(i_Graf + 1) As String
        Dim i As Integer
        Dim b_Fault As Boolean
        Dim a_Out() As Object = Nothing
        For i = 0 To UBound(a_Str_All)
            ' ReDim creates a new array for each row, so rows never share one array even when
            ' A_AddOO keeps the reference.
            ReDim a_Struct(i_Graf + 1)
            STAT_Cod.A_AddOO(a_DD, a_Struct)
        Next


        ' Formulas must be built into a_Out before F__A_Calc checks them and before the row loop
        ' reads a_Out(i).
        b_Fault = F__A_Formul(a_Form, a_Str_All, a_Out, i_Graf, a_Dec, a_Rang, a_Ind, a_Summ, a_Mid, a_Sort, a_Link, a_VV, a_Del, i_Cod, a_reg, a_SSort)
        If Not b_Fault Then b_Fault = F__A_Calc(a_Form, a_Out, a_Link, a_reg)
        If b_Fault Then Return b_Fault
        STAT.Progress_Bar.Minimum = 0
        STAT.Progress_Bar.Maximum = a_Str_All.GetUpperBound(0)
        For i = 0 To UBound(a_Str_All)

            ' Only the row being calculated carries the region code in column 1; the previous
            ' row's code is cleared, so after the loop only the last processed row keeps it. The
            ' loop writes rows 0 onward, so these match the rows just appended only when a_DD
            ' started empty.
            a_DD(i)(1) = LTrim(Str(i_Cod))
            If i > 0 Then
                a_DD(i - 1)(1) = ""
            End If

            b_Fault = Ini_A_Main(a_Main, a_Out(i), a_Dec(i), a_Rang, a_Ind, a_Summ, a_Mid, a_Shif, a_Sort)

            ' A fault stops the loop at once and leaves the progress bar at the last completed row
            ' before it is reset.
            b_Fault = Calc_2__(s_DirDat, i_Cod, a_Main, a_DD, i_Graf, i)
            If b_Fault Then
                Exit For
            End If
            STAT.Progress_Bar.Value = i
        Next
        STAT.Progress_Bar.Value = 0
        Return b_Fault
    End Function

    ''' <summary>
    ''' Replaces each "S&lt;n&gt;" row reference in s_Formul with the text in column i_Gr + 1 of
    ''' a_DD row n, followed by whatever NN leaves in s_4. Returns True after a message on a bad
    ''' reference.
    ''' </summary>
    Private Function Podst_S(a_DD() As Object, ByRef s_Formul As String, i_Gr As Integer) As Boolean
        Dim s1, s_2, s_3(), s_4, s_1 As String
        Dim s0 As Integer
        Dim i_Str As Integer
        Podst_S = False
        s_2 = ""
        s_4 = ""
        s_3 = Nothing
        If s_Formul.IndexOf("S") >= 0 Then
            ' Splitting on the capital letter S means each piece after the first begins with a row
            ' number; lower-case s is not treated as a reference.
            s_3 = s_Formul.Split("S"c)
            s1 = s_3(0)
            For i_Str = 1 To s_3.Length - 1
                s_1 = s_3(i_Str)
                s_4 = ""
                s_2 = STAT_Cod.NN(s_1, s_4)
                If s_2.Length = 0 Then
                    Podst_S = True
                    MsgBox("Ошибка при выделении номера строки !!!", MsgBoxStyle.Critical, s_Formul)
                    Exit For
                Else
                    s0 = Val(s_2)
                    ' n counts from 1, so with three rows "S3" reads index 2 and "S4" is rejected.
                    If s0 > a_DD.GetUpperBound(0) + 1 Then
                        Podst_S = True
                        MsgBox("Недопустимое значение номера строки матрицы !!!", MsgBoxStyle.Critical, s_Formul)
                        Exit For
                    Else
                        ' For i_Gr = 2, the text comes from column 3 of the referenced row.
                        s_1 = a_DD(s0 - 1)(i_Gr + 1) & s_4
                        s1 &= s_1
                    End If
                End If
            Next
            ' On any fault s_Formul keeps its original text, so a partly substituted formula is
            ' never returned.
            If Not Podst_S Then
                s_Formul = s1
            End If
        End If
    End Function

End Module
