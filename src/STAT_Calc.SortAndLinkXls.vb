' Post-processing for the statistics calculation: it reorders multi-region result rows by a chosen
' column, runs the staged calculation for one text block, validates a form code against the
' catalogued base periods, recalculates and merges a batch of Excel workbooks into one, copies a
' document into the export folder, and fills Word placeholders. Most functions return True to
' signal failure, and their callers stop at the first True. V_FFF_ is the exception: it returns
' True on success. Shared state comes from My.Forms.STAT: the configuration, form and region
' tables, the shared Excel instance, the window caption and the year and month boxes.
Imports vb = Microsoft.VisualBasic
Imports System.IO
Partial Module STAT_Calc

    ''' <summary>
    ''' Reorders a_DD by the numeric values of one cell, and a_Reg in step with it, but only when
    ''' s_Multy is "MULTY_REG" and the upper-cased passport file contains "SORT". Returns True only
    ''' when the requested row or column is out of range, and in that case nothing is reordered.
    ''' </summary>
    Private Function Sort_A_DD(ByRef a_DD() As Object, ByVal s_File_Pasp As String, ByVal s_Multy As String, ByRef a_Reg() As Object) As Boolean
        Dim strAll As String
        Dim Arr()
        Dim Arr1() As Double
        Dim Arr2()
        Sort_A_DD = False
        Dim Sort_Decrease As Boolean = False

        Dim zn_Var As Double
        Dim zn_Sort As Double
        Dim i_Str_Sort As Integer
        Dim i_Col_Sort As Integer
        Dim i1 As Integer, i2 As Integer
        Dim s_Range As String
        ' The trailing CRLF lets the split at vbCrLf below find an end even when the SORT line is
        ' the last line of the file.
        strAll = System.IO.File.ReadAllText(s_File_Pasp).ToUpper + vbCr + vbLf
        s_Range = ""
        i_Str_Sort = 1
        i_Col_Sort = 1
        i1 = 0
        i2 = 0
        Dim ii_Dd1 As Integer = 1
        Dim ii_Dd2 As Integer = 1
        zn_Var = 0
        zn_Sort = 0
        Arr1 = Nothing
        Arr2 = Nothing
        Arr = Nothing
        ' ii_Dd1 is the number of rows in the first element, and ii_Dd2 is the length of its first
        ' row minus the two leading entries that are not sortable columns. The range checks below
        ' use both.
        Dim o_Arr1() As Object = a_DD(0)
        ii_Dd1 = o_Arr1.GetUpperBound(0) + 1
        o_Arr1 = o_Arr1(0)
        ii_Dd2 = o_Arr1.Length - 2
        o_Arr1 = Nothing
        If (s_Multy = "MULTY_REG") Then
            If (strAll.IndexOf("SORT") >= 0) Then
                s_Range = F_Str(strAll, "SORT", strAll)
                strAll = strAll.Trim
                ' A leading "-" after SORT selects descending order. The rest of that line is the
                ' sort spec.
                If strAll.Substring(0, 1) = "-" Then
                    Sort_Decrease = True
                    strAll = strAll.Substring(1).Trim
                End If
                s_Range = F_Str(strAll, vbCrLf, strAll)
                strAll = s_Range.ToString.Trim
                ' The spec is read as follows: empty gives row 1, column 1; "3" gives row 3,
                ' column 1; "2\4" gives row 2, column 4. Anything else falls back to 1\1.
                If (strAll.Length = 0) Then
                    i_Str_Sort = 1 : i_Col_Sort = 1
                ElseIf Is_Digit(strAll) = True Then '             одно число  - номер циклической графы
                    i_Str_Sort = CInt(strAll)
                    i_Col_Sort = 1
                Else
                    s_Range = F_Str(strAll, "\", strAll)
                    If Is_Digit(s_Range) = True And Is_Digit(strAll) = True Then '   два числа  - номер строки \ номер графы
                        i_Str_Sort = CInt(s_Range)
                        i_Col_Sort = CInt(strAll)
                    Else
                        i_Str_Sort = 1
                        i_Col_Sort = 1
                    End If
                End If
                ' An oversized row or column shows a message and sets the error result, which
                ' skips collecting keys. Row 0 is treated as 1\1.
                If (i_Str_Sort > ii_Dd1) Then
                    MsgBox("Номер строки сортировки больше количества строк !!!", vbCritical, "Допустимо - " + CStr(ii_Dd1)) : Sort_A_DD = True
                ElseIf (i_Col_Sort > ii_Dd2) Then
                    MsgBox("Номер графы сортировки больше количества граф !!!", vbCritical, "Допустимо - " + CStr(ii_Dd2)) : Sort_A_DD = True
                ElseIf (i_Str_Sort = 0) Then
                    i_Str_Sort = 1 : i_Col_Sort = 1
                End If
                If Sort_A_DD = False Then
                    For i1 = 0 To a_DD.GetUpperBound(0)
                        ' The column number is offset by one past the zero-based index because the
                        ' first two entries of each row are skipped, so column 1 reads index 2.
                        ' Only keys accepted by Is_Digit are collected.
                        strAll = a_DD(i1)(i_Str_Sort - 1)(i_Col_Sort + 1)
                        If Is_Digit(strAll) Then
                            If IsNothing(Arr1) Then
                                ReDim Arr1(0)
                                Arr1(0) = CDbl(strAll)
                            Else
                                ReDim Preserve Arr1(Arr1.Length)
                                Arr1(Arr1.Length - 1) = CDbl(strAll)
                            End If
                        End If
                    Next
                End If
            End If
            If Not IsNothing(Arr1) Then
                ' Arr1 keeps duplicate keys. The loops below use it as an ordered list of values
                ' and pull the matching rows out of a_DD for each value.
                System.Array.Sort(Arr1)
                If Sort_Decrease Then
                    For i1 = Arr1.Length - 1 To 0 Step -1
                        zn_Var = Arr1(i1)
                        For i2 = 0 To a_DD.GetUpperBound(0)
                            strAll = a_DD(i2)(i_Str_Sort - 1)(i_Col_Sort + 1)
                            If Is_Digit(strAll) Then
                                zn_Sort = CDbl(strAll)
                                ' A value equal to the neighbour already processed is skipped, so
                                ' each distinct key emits its rows only once. For example, sorted
                                ' keys [2,5,5] taken in descending order add all rows with key 5
                                ' at the last index, skip the middle 5, then add the key-2 rows.
                                If zn_Sort = zn_Var AndAlso (i1 = Arr1.Length - 1 OrElse Arr1(i1 + 1) <> zn_Var) Then
                                    A_AddOO(Arr2, a_DD(i2))
                                    A_AddOO(Arr, a_Reg(i2))
                                End If
                            End If
                        Next
                    Next
                Else
                    For i1 = 0 To Arr1.Length - 1
                        zn_Var = Arr1(i1)
                        For i2 = 0 To a_DD.GetUpperBound(0)
                            strAll = a_DD(i2)(i_Str_Sort - 1)(i_Col_Sort + 1)
                            If Is_Digit(strAll) Then
                                zn_Sort = CDbl(strAll)
                                If zn_Sort = zn_Var AndAlso (i1 = 0 OrElse Arr1(i1 - 1) <> zn_Var) Then
                                    A_AddOO(Arr2, a_DD(i2))
                                    A_AddOO(Arr, a_Reg(i2))
                                End If
                            End If
                        Next
                    Next
                End If
                ' Rows whose key is "***" go after the numeric rows, then rows with a blank key.
                ' Rows with any other non-numeric key are left out of the result.
                For i2 = 0 To a_DD.GetUpperBound(0)
                    strAll = a_DD(i2)(i_Str_Sort - 1)(i_Col_Sort + 1)
                    If strAll = "***" Then
                        A_AddOO(Arr2, a_DD(i2))
                        A_AddOO(Arr, a_Reg(i2))
                    End If
                Next
                For i2 = 0 To a_DD.GetUpperBound(0)
                    strAll = a_DD(i2)(i_Str_Sort - 1)(i_Col_Sort + 1)
                    If strAll.Trim.Length = 0 Then
                        A_AddOO(Arr2, a_DD(i2))
                        A_AddOO(Arr, a_Reg(i2))
                    End If
                Next
                ' Both arrays are replaced only when at least one numeric key was found. Otherwise
                ' a_DD and a_Reg keep their original order.
                a_DD = Arr2
                a_Reg = Arr
            End If
        End If
    End Function
    ''' <summary>
    ''' Builds formula and decimal arrays for each row of a_Str_All through F_A_Formul. It stops at
    ''' the first row that reports failure and returns that result.
    ''' </summary>
    Private Function F__A_Formul(ByRef a_Form() As Object, ByRef a_Str_All() As Object, ByRef a_Formul() As Object, ByRef i_Graf As Integer, ByRef a_Dec() As Object, ByRef a_Rang() As Object,
                                                     ByRef a_Ind() As Object, ByRef a_Summ() As Integer, ByRef a_Mid() As Integer, ByRef a_Sort() As Integer, ByRef a_Link() As Object, ByRef a_VV() As String,
                                                     ByRef a_Del() As Integer, ByVal i_Cod As Integer, ByRef a_Reg() As Object, ByRef a_SSort() As String) As Boolean
        a_Formul = Nothing
        Dim i_Str As Integer
        Dim Arr_DEC() : Dim Arr_Form()
        Dim a_Str_Form() As String
        For i_Str = 0 To UBound(a_Str_All, 1)
            a_Str_Form = a_Str_All(i_Str)
            F__A_Formul = AS_Ins(a_Str_Form, "DAT", 0)
            ' Both per-row arrays are reset so that F_A_Formul starts each row from empty.
            Arr_DEC = Nothing : Arr_Form = Nothing
            F__A_Formul = F_A_Formul(a_Form, a_Str_Form, a_Link, Arr_Form, i_Graf, a_Rang, a_Ind, Arr_DEC, a_Summ, a_Mid, a_Sort, a_VV, a_Del, a_SSort)
            If F__A_Formul = True Then Exit For
            If F__A_Formul = True Then Exit For
            ' Appending only after a successful row keeps a_Formul and a_Dec index-aligned with
            ' the processed rows of a_Str_All.
            A_AddOO(a_Formul, Arr_Form)
            A_AddOO(a_Dec, Arr_DEC)
        Next

    End Function
    ''' <summary>
    ''' Splits s_Txt into lines and runs the stages in a fixed order: links, ranges, strings,
    ''' formulas, calculation and final assembly. Each stage runs only if the previous one returned
    ''' False, and the first True is returned as the error.
    ''' </summary>
    Private Function Calc2_Step_I(ByVal s_Txt As String, ByVal i_Graf As Integer, ByVal a_Form() As Object, ByRef a_DD() As Object, ByVal a_Reg() As Object, ByVal i_Cod As Integer) As Boolean
        Dim a_Rng() As String
        Dim a_Dec() As Object
        Dim a_Del() As Integer
        Dim a_Formul(), a_Ind(), a_Link(), a_Res() As Object
        Dim a_Mid() As Integer
        Dim a_Graf() As String
        Dim a_Rang(), a_Res2() As Object
        Dim a_Sort() As Integer
        Dim a_SSort() As String
        Dim a_Txt(), a_Str_All() As Object
        Dim a_Summ() As Integer
        Dim a_VV() As String
        Calc2_Step_I = False
        Dim s_Per As String = ""
        a_Rng = Nothing
        a_VV = Nothing
        a_Graf = Nothing
        a_Txt = Nothing
        a_Str_All = Nothing
        a_Link = Nothing
        a_Formul = Nothing
        a_Rang = Nothing
        a_Ind = Nothing
        a_Dec = Nothing
        a_Res = Nothing
        a_Res2 = Nothing
        ' a_DD is an output. It is cleared here and refilled by Calc_2_All.
        a_DD = Nothing
        a_Del = Nothing
        a_Summ = Nothing
        a_Mid = Nothing
        a_Sort = Nothing
        a_SSort = Nothing
        Txt_Split(a_Txt, s_Txt, vbCrLf)
        ' The report period is passed as a four-character year from Text_YYYY followed by the
        ' month from Text_MM, both formatted by N_Char_ and N_Char.
        Calc2_Step_I = F_A_Link(s_Per, a_Txt, a_Link, a_Form, N_Char_(CInt(My.Forms.STAT.Text_YYYY.Text.Trim), 4), N_Char(CInt(My.Forms.STAT.Text_MM.Text.Trim)))
        If Not Calc2_Step_I Then
            Calc2_Step_I = F_RANG2(i_Cod, a_Rng, a_Reg, a_Txt, a_Link, a_Form, N_Char_(CInt(My.Forms.STAT.Text_YYYY.Text.Trim), 4), N_Char(CInt(My.Forms.STAT.Text_MM.Text.Trim)))
            If Not Calc2_Step_I Then
                Calc2_Step_I = F__A_Str_All(a_Form, a_Txt, a_Str_All, a_Link, a_Graf, a_VV)
                If Not Calc2_Step_I Then
                    Calc2_Step_I = F__A_Formul(a_Form, a_Str_All, a_Formul, i_Graf, a_Dec, a_Rang, a_Ind, a_Summ, a_Mid, a_Sort, a_Link, a_VV, a_Del, i_Cod, a_Reg, a_SSort)
                    If Not Calc2_Step_I Then
                        Calc2_Step_I = F__A_Calc(a_Form, a_Formul, a_Link, a_Reg)
                        If Not Calc2_Step_I Then
                            Calc2_Step_I = Calc_2_All(F_Dir(My.Forms.STAT.g_A_CNF, "DAT"), a_Form, i_Cod, i_Graf, a_DD, a_Str_All, a_Res, a_Formul, a_Dec, a_Rang, a_Ind, a_Summ, a_Mid, a_Res2, a_Sort, a_Link, a_Del, a_VV, a_Reg, a_SSort)
                        End If
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns True when s_FFF passes Is_Digit, matches at least one catalogued form code, and some
    ''' base period of that code is not later than the given year and month. That base period is
    ''' written to s_BasePer. Each failure shows its own message.
    ''' </summary>
    Private Function V_FFF_(ByRef a_Form() As Object, ByVal s_FFF As String, ByVal s_YYYY As String, ByVal s_MM As String, ByRef s_BasePer As String) As Boolean
        Dim a_Per() As String
        If Is_Digit(s_FFF) Then
            a_Per = Nothing
            Dim i As Integer
            Dim s_Per As String
            For i = 0 To a_Form.GetUpperBound(0)
                If s_FFF = a_Form(i)(i_FORM_COD) Then
                    V_FFF_ = True
                    AAdd_S(a_Per, a_Form(i)(i_FORM_BASE_PER))
                End If
            Next
            If V_FFF_ Then
                ' The base periods are fixed-width strings, so an ordinal sort and string
                ' comparison order them by date.
                System.Array.Sort(a_Per)
                V_FFF_ = False
                s_Per = N_Char_(CInt(s_YYYY), 4) + N_Char(CInt(s_MM))
                For i = a_Per.GetUpperBound(0) To 0 Step -1
                    ' The scan runs from the latest base period down and takes the first one not
                    ' after the report period. For example, with base periods 201801 and 202001
                    ' and report period 201906, 202001 is rejected and 201801 is chosen.
                    If s_Per >= a_Per(i) Then
                        V_FFF_ = True
                        s_BasePer = a_Per(i)
                        Exit For
                    End If
                Next
                If Not V_FFF_ Then
                    MsgBox("Форма некаталогизирована для данного отчетного периода !!!", vbCritical, s_Per)
                End If
            Else
                MsgBox("Недопустимое значение кода формы !!!", vbCritical, s_FFF)
            End If
        Else
            MsgBox("Нечисловое значение кода формы !!!", vbCritical, s_FFF)
            V_FFF_ = False
        End If
    End Function
    ''' <summary>
    ''' For each entry in a_Strings that has a matching .XLS file in s_Dir, it reruns Calc in batch
    ''' mode on the matching .PSP file. It then collects the resulting workbooks from the export
    ''' folder into a single workbook, one sheet per entry. It returns True on the first failure.
    ''' </summary>
    Private Function Calc_LINK_Xls(ByVal a_Form() As Object, ByVal a_CNF() As Object, ByVal a_Reg() As Object, ByVal s_Dir As String, ByVal a_Strings() As String, ByVal s_File_ As String) As Boolean
        Dim a_Names() As String
        Dim l_Pak As Boolean = True
        a_Names = Nothing
        Dim i As Integer
        Dim o_Book, o_Book2 As Object
        Dim o_Excel As Object = Nothing
        o_Book = Nothing
        Dim o_Sheet As Object = Nothing
        o_Book2 = Nothing
        Dim o_Sheet2 As Object = Nothing
        o_Excel = My.Forms.STAT.g_Excel
        Dim s_File, s_File2, s_Caption, s_Name As String
        s_Caption = My.Forms.STAT.Text
        Dim s_Str As String
        For i = 0 To a_Strings.GetUpperBound(0)
            s_Str = a_Strings(i).Trim
            ' Entries must be a single line longer than four characters. The last four characters,
            ' taken to be the extension, are dropped to get the base name.
            If s_Str.Length > 4 AndAlso s_Str.IndexOf(vbCrLf) = -1 Then
                s_Str = s_Str.Substring(0, s_Str.Length - 4)
                s_File = s_Dir + "\" + s_Str + ".XLS"
                If System.IO.File.Exists(s_File) Then
                    My.Forms.STAT.Text = s_Str
                    ' The caption shows the item being calculated and is restored after the loop.
                    ' Calc uses the global configuration, form and region tables from STAT.
                    Calc_LINK_Xls = Calc(l_Pak, s_Dir + "\" + s_Str + ".PSP", My.Forms.STAT.g_A_CNF, My.Forms.STAT.g_A_Form, My.Forms.STAT.g_A_Reg)
                    If Calc_LINK_Xls Then Exit For
                    AAdd_S(a_Names, s_Str)
                End If
            End If
        Next
        My.Forms.STAT.Text = s_Caption
        If Not Calc_LINK_Xls AndAlso Not IsNothing(a_Names) Then
            ' The merge reads the workbooks from the EXPORT folder, not from s_Dir, and the first
            ' collected name supplies the target book.
            s_Dir = F_Dir(a_CNF, "EXPORT")
            s_Str = a_Names(0)
            s_File = s_Dir + "\" + s_Str + ".XLS"
            If System.IO.File.Exists(s_File) Then
                Calc_LINK_Xls = Open_XLS(s_File, o_Excel, o_Book, o_Sheet)
                s_Str = a_Names(0) + vbCrLf
                ' The names are walked backwards and each copy is inserted right after sheet 1, so
                ' the final order matches the list. For example, with A,B,C,D the sheets go A,D,
                ' then A,C,D, then A,B,C,D.
                For i = a_Names.Length - 1 To 1 Step -1
                    If Calc_LINK_Xls Then Exit For
                    s_Name = a_Names(i)
                    s_Str = s_Str + s_Name + vbCrLf
                    s_File2 = s_Dir + "\" + s_Name + ".XLS"
                    Calc_LINK_Xls = Open_XLS(s_File2, o_Excel, o_Book2, o_Sheet2)
                    If Calc_LINK_Xls Then
                        o_Book.close()
                        Exit For
                    End If
                    ' The sheet name is limited to the first 22 characters of the file name.
                    If s_Name.Length > 22 Then s_Name = s_Name.Substring(0, 22)
                    Try
                        o_Book2.Sheets(1).Copy(after:=o_Book.Sheets(1))
                    Catch ex As Exception
                        MsgBox(ex.Message, vbCritical, s_Name)
                        Calc_LINK_Xls = True
                        o_Book2.close()
                        o_Book.close()
                        Exit For
                    End Try
                    If Not Calc_LINK_Xls Then
                        Try
                            ' The sheet just copied sits at position 2, so that is the one
                            ' renamed.
                            o_Book.Sheets(2).name = s_Name
                        Catch ex As Exception
                            MsgBox(ex.Message, vbCritical, s_Name)
                            Calc_LINK_Xls = True
                            o_Book2.close()
                            o_Book.close()
                            Exit For
                        End Try
                    End If
                    o_Sheet2 = Nothing
                    o_Book2.close()
                Next
                If Not Calc_LINK_Xls Then
                    Try
                        ' The output name comes from s_File_: the last path part with .LINK
                        ' replaced by .XLS, placed in the EXPORT folder. For example, ...\REP.LINK
                        ' becomes EXPORT\REP.XLS, and a doubled .XLSXLS is collapsed.
                        s_File_ = s_File_.Replace(".LINK", ".XLS")
                        s_File_ = s_File_.Substring(s_File_.LastIndexOf("\"))
                        s_File_ = F_Dir(My.Forms.STAT.g_A_CNF, "EXPORT") + s_File_
                        s_File_ = s_File_.Replace(".XLSXLS", ".XLS")
                        ' The first book is saved in place and also copied under the combined name
                        ' before it is closed.
                        o_Book.Save()
                        o_Book.SaveCopyAs(s_File_)
                        o_Book.close()
                        o_Book2 = Nothing
                        o_Book = Nothing
                        o_Sheet = Nothing
                        o_Sheet2 = Nothing
                        o_Excel = Nothing
                    Catch ex As Exception
                        MsgBox(ex.Message, vbCritical, "Ошибка при сохранении книги EXCEL !!!")
                        Calc_LINK_Xls = True
                        ' On a save error, the shared Excel instance is made visible with the
                        ' books left open.
                        o_Excel.visible = True
                    End Try
                    If Not Calc_LINK_Xls Then
                        MsgBox(s_Str, vbInformation, "Пакетная запись завершена !!!")
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Copies s_File into the EXPORT folder under the same name, overwriting any existing file, and
    ''' points s_File at the copy. With no EXPORT folder configured it does nothing and returns
    ''' False. A copy error shows a message and returns True.
    ''' </summary>
    Private Function Copy_DOC(ByRef s_File As String) As Boolean
        Dim s_Dir As String = F_Dir(My.Forms.STAT.g_A_CNF, "EXPORT")
        If s_Dir.Length > 0 Then
            Dim s_File_New As String = s_Dir + s_File.Substring(s_File.LastIndexOf("\"))
            Try
                System.IO.File.Copy(s_File, s_File_New, True)
                s_File = s_File_New
            Catch ex As Exception
                MsgBox(s_File, vbCritical, "Ошибка при копировании образа запроса !!!")
                Copy_DOC = True
            End Try
        End If
    End Function
    ''' <summary>
    ''' Fills one row, jj, of a_DD into a Word selection. The placeholder 1\1\0 gets entry 0, and
    ''' 1\1\k gets entry k+1. The number of placeholders comes from the length of a_DD(0), not the
    ''' length of row jj.
    ''' </summary>
    Private Function F__Replace(ByVal o_Selection As Object, ByVal a_DD() As Object, ByVal jj As Integer) As Boolean
        Dim o_Arr() As Object
        F__Replace = False
        Dim ii As Integer, i As Integer
        Dim s1 As String = ""
        Dim s2 As String = ""
        o_Arr = a_DD(0)
        ii = o_Arr.Length - 1
        s1 = "1\1\0"
        s2 = a_DD(jj)(0)
        F__Replace_(o_Selection, s1, s2)
        ' Replacing from the highest number down stops 1\1\1 from matching inside 1\1\10 or 1\1\12
        ' before those are filled. For example, with a row length of 5, 1\1\3, 1\1\2 and 1\1\1
        ' receive entries 4, 3 and 2.
        For i = ii To 2 Step -1
            s1 = "1\1\" + CStr(i - 1)
            s2 = a_DD(jj)(i)
            F__Replace_(o_Selection, s1, s2)
        Next
    End Function
    ''' <summary>
    ''' Replaces every occurrence of s1 with s2 inside a Word range. It returns the result of
    ''' Find.Execute, which is True when a match was found.
    ''' </summary>
    Public Function F_Replace_(ByVal o_Range As Object, ByVal s1 As String, ByVal s2 As String) As Boolean
        F_Replace_ = False
        Dim o_Find As Object = o_Range.Find
        o_Find.ClearFormatting()
        o_Find.Text = s1
        Dim o_Repl As Object = o_Find.Replacement
        o_Repl.ClearFormatting()
        o_Repl.Text = s2
        o_Repl = Nothing
        ' Replace:=2 is Word's wdReplaceAll. The formatting is cleared on both Find and
        ' Replacement so that earlier searches do not restrict the match.
        F_Replace_ = o_Find.Execute(Replace:=2)
        o_Find = Nothing
    End Function
    ''' <summary>
    ''' Does the same replace-all as F_Replace_, but on a Word selection object.
    ''' </summary>
    Private Function F__Replace_(ByVal o_Selection As Object, ByVal s1 As String, ByVal s2 As String) As Boolean
        F__Replace_ = False
        Dim o_Find As Object = o_Selection.Find
        o_Find.ClearFormatting()
        o_Find.Text = s1
        Dim o_Repl As Object = o_Find.Replacement
        o_Repl.ClearFormatting()
        o_Repl.Text = s2
        o_Repl = Nothing
        F__Replace_ = o_Find.Execute(Replace:=2)
        o_Find = Nothing
    End Function
    ''' <summary>
    ''' Replaces the reporting-period placeholder throughout the whole document with the month and
    ''' year taken from the STAT form.
    ''' </summary>
    Public Function F_Otch_Per(ByVal o_DOC As Object) As Boolean
        F_Otch_Per = False
        Dim o_Range As Object
        Dim s1 As String = "отчетный_период"
        Dim s2 As String = ""
        Dim s_MM As String = My.Forms.STAT.Text_MM.Text
        Dim s_YYYY As String = My.Forms.STAT.Text_YYYY.Text
        o_Range = o_DOC.Range
        ' A numeric month is turned into its name by Name_Mes. Any other text in the month box is
        ' used exactly as typed.
        If IsNumeric(s_MM) Then
            s_MM = Name_Mes(CInt(s_MM))
        End If
        s2 = s_MM + " " + s_YYYY
        F_Replace_(o_Range, s1, s2)
    End Function
End Module
