' Produces a regional statistics report in three stages: it loads source data files into a
' key-indexed cache, builds one arithmetic expression per formula from cached values, and
' evaluates these into the rows of a_DD. It then copies a_DD values into an Excel template through
' late-bound COM. Calc_2__NEW drives the calculation: F__A_Formul and F__A_Calc build the formula
' list, F_a_DD_Reg_2 fills the cache through F_A_DD_New, and each row goes through Calc_2__NEW_,
' F_DD_New and Script_Control_Eval. Cache entries are {key, rows, flag} arrays shared by the
' loaders and F_DD_New. Settings come from STAT.g_A_CNF and the STAT form's controls.
Imports Microsoft.VisualBasic.FileIO
Imports System.IO
Partial Module STAT_Calc

    ''' <summary>
    ''' Fills the template in s_File with values from a_DD and returns True on failure. A cell is
    ''' filled only if it holds a marker naming a row and a column of a_DD.
    ''' </summary>
    Private Function Write2_To_XLS(ByVal b_LINK_Xls As Boolean, ByVal s_File As String, _
                                   ByVal a_DD() As Object, ByVal s_Reg As String, _
                                   ByVal b_Paket As Boolean, ByRef oo_Book As Object) As Boolean

        Dim b_Err As Boolean = False

        Dim ii, j, k, l, N As Integer
        Dim o_Book, o_Sheet As Object

        Dim s As String
        Dim a_D() As Object

        o_Sheet = Nothing

        Dim o_Xlp As Object, o_Ap As Object
        Dim o_Area As Object, o_Cel As Object
        Dim s_Form As String

        o_Book = Nothing
        o_Xlp = Nothing
        o_Cel = Nothing
        o_Ap = Nothing

        ' If Open_Sheet reports failure (True), Excel is quit and no cell is touched.
        o_Ap = CreateObject("Excel.Application")
        a_D = Nothing
        s = Nothing
        b_Err = Open_Sheet(s_File, o_Ap, o_Book, o_Sheet)
        If b_Err Then o_Ap.Quit()
        If Not b_Err Then

            With o_Sheet

                If Not In_A_Cnf(STAT.g_A_CNF, "NOT_RENAME_LIST", "STAT_WIN") Then
                    ' A name longer than 31 characters is cut to its first 30. A name of exactly
                    ' 31 characters is kept whole.
                    If s_Reg.Length > 31 Then
                        .Name = s_Reg.Substring(0, 30)
                    Else
                        .Name = s_Reg
                    End If
                End If

                o_Area = .UsedRange
                XLS_Replace(o_Area, "отчетный_период", Name_Mes(STAT.Text_MM.Text) & " " & STAT.Text_YYYY.Text)
                XLS_Replace(o_Area, "наименование_региона", s_Reg)

                a_D = a_DD(0)
                ' k is the upper bound of the first row minus one, which is the largest column
                ' number a marker may use because the value is read from position l+1. For rows
                ' with upper bound 10, markers may name columns 1 to 9.
                k = a_D.GetUpperBound(0) - 1

                ' The scan covers rows 1 to 999 and columns A to AY. Column 52 (AZ) is never read
                ' because of the exit below.
                For j = 1 To 999

                    o_Area = .Range("A" & j, "AZ" & j)
                    For ii = 1 To o_Area.Columns.Count
                        l = 1
                        If ii = 52 Then Exit For
                        If ii <= 26 Then
                            s_Form = Chr(64 + ii) & j
                        Else
                            ' Column numbers past 26 map to two letters: 27 gives "A" & Chr(65) =
                            ' "AA", and 51 gives "AY".
                            s_Form = "A" & Chr(38 + ii) & j
                        End If
                        Try
                            o_Cel = .Range(s_Form)
                        Catch ex As Exception
                            b_Err = True
                        End Try
                        If b_Err Then Exit For
                        s = o_Cel.Value

                        If Not IsNothing(s) Then
                            If s.Length > 4 Then
                                ' A marker has the form 1\N\...\l. For "1\3\5", N is the text
                                ' between the first and second backslash (3), l is the text after
                                ' the last backslash (5), and the cell receives a_DD(2)(6).
                                If s.Substring(0, 2) = "1\" Then
                                    s_Form = s.Substring(2)
                                    s_Form = Left(s_Form, s_Form.IndexOf("\"))
                                    N = s_Form
                                    l = s.Substring(s.LastIndexOf("\") + 1)
                                    If l > 0 And l <= k Then
                                        s = a_DD(N - 1)(l + 1)
                                        FORMAT_SPACE(s)
                                        o_Cel.Value = s
                                    End If
                                End If
                            End If
                        End If
                        ' l is reset to 1 for every cell, so only a marker whose column exceeds k
                        ' ends the scan of the current row.
                        If l > k Then Exit For
                    Next
                    ' N keeps the last parsed value across rows, so scanning stops once a marker
                    ' names a row past the end of a_DD. With five rows (upper bound 4), N=5 is
                    ' still used and N=6 stops the scan.
                    If b_Err Or N > a_DD.GetUpperBound(0) Then Exit For
                Next

                Try
                    If In_A_Cnf(STAT.g_A_CNF, "ADD_DATE", "STAT_WIN") Or
                       In_A_Cnf(STAT.g_A_CNF, "APP_DATE", "STAT_WIN") _
                     Then
                        ' The date goes two rows below the last row scanned. After a full scan j
                        ' is 1000, so it lands in A1002.
                        o_Area = .Range("A" & j + 2)
                        o_Area.Value = "дата - " & Now
                    End If
                Catch ex As Exception

                End Try

            End With

            ' On a cell-access error the workbook is left unsaved and Excel is quit.
            If b_Err Then
                Try
                    o_Ap.Quit()
                    o_Ap = Nothing
                Catch ex As Exception

                End Try
            Else
                Try
                    ' The book is always saved, but closed only for b_LINK_Xls. Excel is quit only
                    ' in batch mode (b_Paket), so otherwise the application stays open.
                    o_Book.Save()
                    If b_LINK_Xls Then o_Book.close()
                Catch ex As Exception
                    b_Err = True
                    MsgBox(s_File, MsgBoxStyle.Critical, "Ошибка при сохранении рабочей книги !!!")
                    Try
                        o_Ap.Quit()
                        o_Ap = Nothing
                    Catch ex2 As Exception

                    End Try
                End Try
                If Not b_Err Then

                    If b_Paket Then
                        o_Ap.Quit()
                        o_Ap = Nothing
                    End If

                End If
            End If
        End If

        Return b_Err

    End Function

    ''' <summary>
    ''' Builds the data cache from calculation entries, where element 1 of each entry lists link
    ''' cells holding region, year, month and table at positions 1 to 4. Each distinct concatenated
    ''' key is loaded once. The return value is always False.
    ''' </summary>
    Private Function F_a_DD_Reg(ByRef a_DD_Reg() As Object, ByVal a_Calc() As Object, ByVal s_Cod As String) As Boolean
        Dim a_Reg() As Object
        Dim a_Cel() As Object
        Dim a_LINK() As Object
        Dim a_Look() As Object

        Dim b_Err As Boolean = False
        Dim b_Ford As Boolean = False

        Dim N As Integer
        Dim j As Integer = 0
        Dim i As Integer = 0
        Dim K As Integer = 0

        Dim s_Rng As String
        Dim s_Key As String = ""
        Dim s_Reg As String = ""
        Dim s_Tab As String = ""

        Dim s_YYYY As String = ""
        Dim s_MM As String = ""
        Dim s As String = ""


        a_Reg = Nothing
        a_LINK = Nothing
        a_Cel = Nothing
        a_Look = Nothing

        For j = 0 To a_Calc.GetUpperBound(0)
            a_Reg = a_Calc(j)
            a_LINK = a_Reg(1)
            For i = 0 To a_LINK.GetUpperBound(0)
                a_Cel = a_LINK(i)
                s_Reg = a_Cel(1)
                s_YYYY = a_Cel(2)
                s_MM = a_Cel(3)
                s_Tab = a_Cel(4)
                s_Key = "" & s_Reg & s_YYYY & s_MM & s_Tab

                If s_Key.Length > 0 Then
                    ' A_Scan returning -1 means the key is not cached yet, so a duplicate link
                    ' never reloads its file.
                    If A_Scan(a_DD_Reg, s_Key) = -1 Then
                        ' The four link fields are passed to F_A_DD_New by position, and its file
                        ' path is built from those positions.
                        a_Cel = F_A_DD_New(s_Reg, s_YYYY, s_MM, s_Tab, s_Cod)
                        If Not IsNothing(a_Cel) Then
                            ' A file is cached only if its first row has a non-empty second field.
                            ' Otherwise the key stays absent, and F_DD_New later treats lookups
                            ' for it as errors.
                            If a_Cel(0)(1).ToString.Length > 0 Then
                                ' The flag is stored as False, which makes F_DD_New address rows
                                ' by position rather than by searching.
                                a_Look = {s_Key, a_Cel, b_Ford}
                                A_AddOO(a_DD_Reg, a_Look)
                            End If
                        End If
                    End If
                End If
            Next
        Next

        Return b_Err
    End Function

    ''' <summary>
    ''' Evaluates the formulas of one output row. It returns True (stop) when a term resolves to an
    ''' empty string or Script_Control_Eval returns True. A term that cannot be resolved ("-") skips
    ''' only that formula.
    ''' </summary>
    Private Function F_DD_New( _
                                ByVal a_DD_Reg() As Object, _
                                ByRef a_Calc() As Object, _
                                ByRef a_DD() As Object, _
                                ByVal iii As Integer, _
                                ByVal i_Cod As Integer, _
                                ByRef a_Dec() As Object, _
                                ByVal s_Perep As String _
                              ) As Boolean

        Dim a_LINK() As Object, a_Reg() As Object
        Dim a_COD() As String

        Dim a_Cel() As Object

        Dim b_Ford As Boolean
        Dim b_Err As Boolean = False
        Dim b_Ex As Boolean

        Dim N, j As Integer
        Dim k As Integer = 0
        Dim l, m, i As Integer

        Dim Ind As Integer = 0
        Dim s_Key As String = ""
        Dim s_Koef As String = ""

        Dim s_Expr As String
        Dim s_HM As String

        Dim s_Reg As String = "", s_YYYY As String = "", s_MM As String = ""
        Dim s_Rash As String = ""

        Dim a() As Object, r() As Object
        Dim a_LOOK() As String

        Dim s_Razr As String = ""
        Dim s_Major As String = ""

        Dim oo_Par As Object

        a_Cel = Nothing
        a_LINK = Nothing
        a_LOOK = Nothing


        If Not IsNothing(a_Calc) Then
            a_Cel = Nothing
            s_Koef = ""
            s_Expr = ""
            a_COD = Nothing
            m = 0

            For j = 0 To a_Calc.GetUpperBound(0)
                l = -1
                b_Ex = False
                b_Err = False
                ' Each entry holds the target number N, the list of terms, and optionally a code
                ' array at position 2.
                N = a_Calc(j)(0)
                a_Reg = a_Calc(j)(1)
                If IsArray(a_Calc(j)(2)) Then
                    a_COD = a_Calc(j)(2)
                    ' If A_Scan_not_calc returns anything other than -1, this formula is not
                    ' evaluated for i_Cod.
                    l = A_Scan_not_calc(a_COD, i_Cod)
                End If
                If l = -1 Then
                    s_Koef = ""
                    For i = 0 To a_Reg.GetUpperBound(0)
                        ' The expression is built by concatenation. Each term contributes its left
                        ' text, for example an operator or parenthesis, followed by its resolved
                        ' value.
                        s_Koef = s_Koef & a_Reg(i)(i_DD_LEFT)
                        If Len(a_Reg(i)(1)) > 0 Then
                            ' "-" is a sentinel: it stays when no cached key or cell is found, or
                            ' when the lookup throws, and it marks the formula as failed.
                            s_Expr = "-"

                            s_HM = a_Reg(i)(i_DD_COD)
                            ' A term with no code reads from the cache. A term with a code is
                            ' resolved by F_DD_ from the data directory instead.
                            If s_HM.Length = 0 Then

                                a_Cel = a_Reg(i)
                                s_YYYY = a_Cel(2)
                                s_MM = a_Cel(3)
                                s_Rash = a_Cel(4)

                                s_Reg = a_Cel(1)
                                s_Key = "" & s_Reg & s_YYYY & s_MM & s_Rash
                                If s_Key.Length > 0 Then
                                    k = A_Scan(a_DD_Reg, s_Key)
                                    If k >= 0 Then

                                        a = a_DD_Reg(k)(1)
                                        b_Ex = a_DD_Reg(k)(2)

                                        s_Razr = a_Reg(i)(i_DD_STR)
                                        s_Major = a_Reg(i)(i_DD_GR)
                                        Try
                                            If b_Ex Then
                                                For m = 0 To a.GetUpperBound(0)
                                                    ' With the flag set, the row is found by comparing
                                                    ' its first field with s_Razr.
                                                    If a(m)(0) = s_Razr Then
                                                        s_Expr = a(m)(CInt(s_Major))
                                                        Exit For
                                                    End If
                                                Next
                                            Else
                                                ' Without the flag, s_Razr is a 1-based row number
                                                ' and s_Major a 0-based field index. s_Razr "3" with
                                                ' s_Major "2" reads a(2)(2).
                                                s_Expr = a(CInt(s_Razr) - 1)(CInt(s_Major))
                                            End If
                                        Catch ex As Exception

                                        End Try
                                    End If
                                End If
                            Else

                                s_Expr = F_DD_(F_Dir(STAT.g_A_CNF, "DAT"), a_Reg(i), i_Cod, a_LOOK)

                            End If

                            If s_Expr = "-" Then
                                b_Err = True
                                Exit For
                            End If
                            ' An empty value stops the whole row, not just this formula, because
                            ' b_Ford also ends the outer loop.
                            If s_Expr = "" Then
                                b_Ford = True
                                Exit For
                            End If

                            s_Koef = s_Koef & s_Expr

                        End If
                    Next

                Else
                    b_Err = True
                End If


                If b_Ford Then Exit For
                If Not b_Err Then
                    Ind = F_I_Dec(a_Dec, N)
                    ' The finished expression is handed to Script_Control_Eval with the index that
                    ' F_I_Dec derives from a_Dec for target N.
                    b_Ford = Script_Control_Eval(s_Koef, Ind, a_DD, iii, N, s_Perep, i_Cod)
                    If b_Ford Then Exit For
                End If
            Next
        End If

        Return b_Ford
    End Function

    ''' <summary>
    ''' Reads one data file and returns its numeric lines as arrays of space-separated fields. It
    ''' returns Nothing when the file does not exist.
    ''' </summary>
    Private Function F_A_DD_New(ByVal s_FFF As String, ByVal s_RR As String, ByVal s_YYYY As String, _
                                ByVal s_MM As String, ByVal s_Cod As String) As Object()
        Dim a() As String
        Dim a_D() As Object
        Dim a_S() As String
        Dim b_Err As Boolean = False
        Dim k As Integer = 0
        Dim ss, sss As String

        ' The path is the DAT directory, then folder "DAT_" followed by the third argument from
        ' its third character on, the fourth argument, "." and the first argument, then file s_Cod
        ' & "." & N_Char of the second argument. Third argument "2023", fourth "05" and first "12"
        ' give folder DAT_2305.12, so the third argument needs at least two characters.
        ss = F_Dir(STAT.g_A_CNF, "DAT") & "\DAT_" & s_YYYY.Substring(2) & s_MM & "." & s_FFF & "\" & s_Cod & "." & N_Char(CInt(s_RR))

        sss = ""
        a_D = Nothing
        a_S = Nothing
        a = Nothing

        If File.Exists(ss) Then
            sss = File.ReadAllText(ss)
            Txt_Split(a_S, sss, vbCrLf)

            For k = 0 To a_S.Length - 1
                sss = a_S(k)
                ' Only lines starting with a digit are kept, which drops headings and text lines.
                If IsNumeric(sss.Substring(0, 1)) Then
                    a = sss.Split(" "c)
                    A_AddOS(a_D, a)
                End If
            Next
        End If

        Return a_D
    End Function

    ''' <summary>
    ''' Groups the digits of s_var with spaces in threes, from the right, when the FORMAT_SPACE
    ''' setting is present. The text after a comma, taken from F_Str into s_B, is appended
    ''' unchanged. The return value is always False.
    ''' </summary>
    Private Function FORMAT_SPACE(ByRef s_var As String) As Boolean
        Dim b_Err As Boolean = False
        Dim s_B As String = ""
        Dim ss As String = ""
        Dim s As String
        Dim sss As String = ""

        s = F_Str(s_var, ",", s_B)
        If Not IsNothing(s_var) Then
            If In_A_Cnf(STAT.g_A_CNF, "FORMAT_SPACE", "STAT_WIN") Then

                ' Without a comma the whole string is grouped. With a comma, the part grouped is
                ' what F_Str returned.
                If s_var.IndexOf(",") = -1 Then
                    s = s_var
                End If
                If s.Length > 3 Then
                    ' Negative values and values of three characters or fewer are left unchanged.
                    If s.Substring(0, 1) = "-" Then
                    Else
                        ' Three characters are peeled off the right per pass. "1234567" becomes s
                        ' "1234" with ss " 567", then s "1" with ss " 234 567", giving "1 234
                        ' 567". "123456" gives "123 456".
                        Do
                            If s.Length < 4 Then
                                s_var = s & ss
                                If s_B.Length > 0 Then s_var = s & ss & "," & s_B
                                Exit Do
                            Else
                                sss = Right(s, 3)
                                ss = " " & sss & ss
                                s = s.Substring(0, s.Length - 3)
                            End If

                        Loop
                    End If
                End If
            End If

        End If
        Return b_Err
    End Function


    ''' <summary>
    ''' Runs the whole calculation. It adds one blank row of i_Graf+2 strings to a_DD per entry in
    ''' a_Str_All, builds the formulas, loads the data cache and computes each row while advancing
    ''' the progress bar. It returns True on the first failure.
    ''' </summary>
    Private Function Calc_2__NEW(ByVal s_DirDat As String, ByRef a_Form() As Object, ByRef i_Cod As Integer, ByRef i_Graf As Integer, _
                                 ByRef a_DD() As Object, ByRef a_Str_All() As Object, ByRef a_Main() As Object, _
                                 ByRef a_Formul() As Object, ByRef a_Dec() As Object, ByRef a_Rang() As Object, _
                                 ByRef a_Ind() As Object, ByRef a_Summ() As Integer, ByRef a_Mid() As Integer, _
                                 ByRef a_Shif() As Object, ByVal a_Sort() As Integer, ByRef a_Link() As Object, _
                                 ByRef a_Del() As Integer, ByRef a_VV() As String, ByRef a_reg() As Object, ByVal a_SSort() As String) As Boolean
        Dim s_b() As String = New String(i_Graf + 1) {}
        Dim s_All() As Object = Nothing
        Dim ii As Integer
        Dim b_Err As Boolean
        Dim a_CALC() As Object

        For ii = 0 To UBound(a_Str_All)
            s_b = New String(i_Graf + 1) {}
            A_AddOO(a_DD, s_b)
        Next

        a_CALC = Nothing
        ' Formula building and preparation must both succeed before any row is computed. Otherwise
        ' the error returns at once and a_DD keeps its blank rows.
        b_Err = F__A_Formul(a_Form, a_Str_All, a_CALC, i_Graf, a_Dec, a_Rang, a_Ind, a_Summ, a_Mid, _
                            a_Sort, a_Link, a_VV, a_Del, i_Cod, a_reg, a_SSort)
        If Not b_Err Then b_Err = F__A_Calc(a_Form, a_CALC, a_Link, a_reg)
        If b_Err Then Return b_Err
        STAT.Progress_Bar.Minimum = 0
        STAT.Progress_Bar.Maximum = a_Str_All.GetUpperBound(0)

        ' The cache is loaded once for all rows, so each data file is read only once per run.
        F_a_DD_Reg_2(s_All, a_Link, i_Cod)

        For ii = 0 To UBound(a_Str_All)
            a_DD(ii)(1) = LTrim(Str(i_Cod))
            If ii > 0 Then
                ' Blanking the previous row's field 1 leaves the code only in the most recently
                ' calculated row.
                a_DD(ii - 1)(1) = ""
            End If

            ' a_Main is re-initialised per row from that row's formulas and decimal settings
            ' before Calc_2__NEW_ reads them.
            b_Err = Ini_A_Main(a_Main, a_CALC(ii), a_Dec(ii), a_Rang, a_Ind, a_Summ, a_Mid, a_Shif, a_Sort)
            b_Err = Calc_2__NEW_(s_DirDat, i_Cod, a_Main, a_DD, i_Graf, ii, s_All)
            If b_Err Then Exit For
            STAT.Progress_Bar.Value = ii
        Next
        STAT.Progress_Bar.Value = 0

        Return b_Err

    End Function

    ''' <summary>
    ''' Same cache loading as F_a_DD_Reg, but over a flat list of link cells. The integer code
    ''' passed by Calc_2__NEW arrives here as a string.
    ''' </summary>
    Private Function F_a_DD_Reg_2(ByRef a_DD_Reg() As Object, ByVal a_LINK() As Object, ByVal s_Cod As String) As Boolean
        Dim a_Reg() As Object
        Dim a_Cel() As Object
        Dim a_Look() As Object

        Dim b_Err As Boolean = False
        Dim b_Ford As Boolean = False

        Dim N As Integer
        Dim j As Integer = 0
        Dim i As Integer = 0
        Dim K As Integer = 0

        Dim s_Rng As String
        Dim s_Key As String = ""
        Dim s_Reg As String = ""
        Dim s_Tab As String = ""

        Dim s_YYYY As String = ""
        Dim s_MM As String = ""
        Dim s As String = ""


        a_Reg = Nothing

        a_Cel = Nothing
        a_Look = Nothing

        For j = 0 To a_LINK.GetUpperBound(0)
            a_Reg = a_LINK(j)
            s_Reg = a_Reg(1)
            s_YYYY = a_Reg(2)
            s_MM = a_Reg(3)
            s_Tab = a_Reg(4)
            s_Key = "" & s_Reg & s_YYYY & s_MM & s_Tab

            If s_Key.Length > 0 Then
                If A_Scan(a_DD_Reg, s_Key) = -1 Then
                    a_Cel = F_A_DD_New(s_Reg, s_YYYY, s_MM, s_Tab, s_Cod)
                    If Not IsNothing(a_Cel) Then
                        If a_Cel(0)(1).ToString.Length > 0 Then
                            a_Look = {s_Key, a_Cel, b_Ford}
                            A_AddOO(a_DD_Reg, a_Look)
                        End If
                    End If
                End If
            End If
        Next


        Return b_Err
    End Function

    ''' <summary>
    ''' Computes row ii of a_DD. It stamps a 1-based row number in field 0 and the code in field 1,
    ''' then runs each formula group from a_Main through F_DD_New until one signals stop.
    ''' </summary>
    Private Function Calc_2__NEW_(ByVal s_DirDat As String, ByVal i_Cod As Integer, ByRef a_Main() As Object, _
                                  ByRef a_DD() As Object, ByVal i_Graf As Integer, ByVal ii As Integer, ByRef a_DD_Reg() As Object) As Boolean
        Dim a() As Object
        Dim a_Arkt() As String = Nothing
        Dim b_Err As Boolean
        Dim j, k As Integer
        Dim s_P As String = "***"
        Dim b_P As Boolean = True

        k = UBound(a_DD)

        ' Str(ii) + 1 is numeric addition under late binding, so ii=0 gives "1".
        a_DD(ii)(0) = LTrim(Str(ii) + 1)
        a_DD(ii)(1) = i_Cod

        a = a_Main(i_A_CALC)

        For j = 0 To a.GetUpperBound(0)
            ' "***" is passed as s_Perep, together with the decimal settings held at i_A_DEC in
            ' a_Main.
            b_Err = F_DD_New(a_DD_Reg, a(j), a_DD, ii, i_Cod, a_Main(i_A_DEC), s_P)
            If b_Err Then Exit For
        Next

        Return b_Err
    End Function

End Module
