' Builds multi-region and multiplexed statistical reports. Calc_2 splits the request text into
' lines, resolves its links and then picks one path: plain, MULTY_X, MULTY_Y or MULTY_REG,
' depending on a MULTY_ line. The MULTY_REG path opens a temporary copy of the passport's Excel
' workbook and computes one data set per region. It then places one copy of the template block per
' region and writes that region's data into it. The blocks go side by side, or are stacked when
' the mode is exactly MULTY_REG. Most functions return True to report failure, and the form
' caption STAT.Text briefly holds each region name, which the block steps use as the block header.
Partial Module STAT_Calc
    ''' <summary>
    ''' Acts only on the first line whose trimmed text begins with MULTY_X or MULTY_Y, checked
    ''' case-sensitively. The result is that prefix plus the count NN_Back extracts, so "MULTY_Y"
    ''' plus "3" gives "MULTY_Y3". A bare prefix defaults to a count of 2. A non-numeric count shows
    ''' an error and returns empty, and input with no such line also returns empty.
    ''' </summary>
    Private Function F_S_Multy(ByVal a_Str() As String) As String
        Dim i As Integer
        Dim Cod As String = ""
        F_S_Multy = ""
        For i = 0 To a_Str.Length - 1
            Cod = a_Str(i).Trim
            ' The length test comes first because Substring(0, 7) throws on shorter text.
            If Cod.Length >= 7 AndAlso (Cod.Substring(0, 7) = "MULTY_X" Or Cod.Substring(0, 7) = "MULTY_Y") Then
                F_S_Multy = NN_Back(Cod)
                If F_S_Multy.Length = 0 Then
                    ' Nothing was extracted, yet text follows the prefix, so the suffix is not a
                    ' number and is rejected rather than defaulted.
                    If Cod.Length > 7 Then
                        MsgBox("Нечисловое значение количества отчетных периодов при мультиплексировании данных !!!", MsgBoxStyle.Critical, Cod)
                        F_S_Multy = ""
                    Else
                        If Cod.Substring(0, 7) = "MULTY_X" Then
                            F_S_Multy = "MULTY_X2"
                        Else
                            F_S_Multy = "MULTY_Y2"
                        End If
                    End If
                    Exit Function
                ElseIf IsNumeric(F_S_Multy) Then
                    If Cod.Substring(0, 7) = "MULTY_X" Then
                        F_S_Multy = "MULTY_X" & F_S_Multy
                    Else
                        F_S_Multy = "MULTY_Y" & F_S_Multy
                    End If
                Else
                    MsgBox("Нечисловое значение количества отчетных периодов при мультиплексировании данных !!!", MsgBoxStyle.Critical, Cod)
                    F_S_Multy = ""
                End If
                Exit Function
            End If
        Next
    End Function
    ''' <summary>
    ''' Accumulates data sets across periods. In MULTY_X mode the first call adopts a_DD, and later
    ''' calls append each row's values from index 2 onward to the matching accumulated row, so a_DD
    ''' needs at least as many rows as a_DD_ALL. Any other mode appends the whole a_DD as one new
    ''' element. s_Multy must be at least 7 characters long, and the function always returns False.
    ''' </summary>
    Private Function Mod_DD_ALL(ByRef a_DD_ALL() As Object, ByVal a_DD() As Object, ByVal s_Multy As String) As Boolean
        Dim aa As Object() = Nothing
        Dim b As Object() = Nothing
        Mod_DD_ALL = False
        If s_Multy.Substring(0, 7) = "MULTY_X" Then
            If IsNothing(a_DD_ALL) Then
                a_DD_ALL = a_DD
            Else
                Dim i As Integer
                For i = 0 To a_DD_ALL.Length - 1
                    aa = a_DD_ALL(i)
                    b = a_DD(i)
                    Dim j As Integer
                    For j = 2 To b.Length - 1
                        ' Concatenating with "" turns a Nothing element into an empty string
                        ' before it is appended.
                        Dim Year As String = "" & b(j)
                        AAdd_OS(aa, Year)
                    Next
                    a_DD_ALL(i) = aa
                Next
            End If
        Else
            aa = a_DD
            A_AddOO(a_DD_ALL, aa)
        End If
    End Function
    ''' <summary>
    ''' Copies cell A(i_Str + 1) of the encoder sheet into row ii, column jj of o_Sheet, and does
    ''' nothing when o_Shif is Nothing. Columns 1 to 52 are covered: jj = 3 gives "C", jj = 27 gives
    ''' "A" &amp; Chr(65) = "AA", and jj = 52 gives "AZ". ss is ByVal, so the built address never
    ''' reaches the caller.
    ''' </summary>
    Private Function Format_Bok(ByRef o_Sheet As Object, ByVal o_Shif As Object, ByVal ss As String, ByVal i_Str As Integer, ByVal ii As Integer, ByVal jj As Integer) As Boolean
        Format_Bok = False
        Dim o_Range As Object = Nothing
        Dim o_Range1 As Object = Nothing
        If Not IsNothing(o_Shif) Then
            ' i_Str is zero-based, so one is added to reach the worksheet row.
            o_Range = o_Shif.Range("A" & (i_Str + 1))                   ' - найдем строку
            If jj > 26 Then
                ss = "A" & Chr(38 + jj) & ii
            Else
                ss = Chr(64 + jj) & ii
            End If
            o_Range1 = o_Sheet.Range(ss)                                ' - найдем ячейку
            o_Range.Copy(o_Range1)                                      ' - скопируем строку из Шифратора в ячейку
        End If
    End Function
    ''' <summary>
    ''' Loads each encoder file named on a SHIF line into a_Shif, one array per file, and records
    ''' the last existing path in s_FileShif. When nothing matches and a_Shif is still Nothing,
    ''' a_Shif holds only the passed a_Reg. It returns True when a named file is missing, and
    ''' otherwise returns the last F_A_Reg result.
    ''' </summary>
    Private Function F_A_Shif(ByRef a_Cnf() As Object, ByRef a_Str() As String, ByRef a_Shif() As Object, ByRef a_Reg() As Object, ByRef s_FileShif As String) As Boolean
        Dim s_F As String = ""
        Dim s_Shif As String = ""
        Dim i As Integer = 0
        Dim b As Boolean
        Do
            i = In_Array_S(a_Str, "SHIF", i + 1)
            If i = -1 Then
                If b Then Exit Do
                If IsNothing(a_Shif) Then
                    ReDim a_Shif(0)
                    a_Shif(0) = a_Reg
                    Exit Do
                End If
                ' i is -1 here, so the next search starts from 0 when a_Shif already held data; b
                ' makes a second miss end the loop.
                b = True
            Else
                b = True
                s_F = a_Str(i)
                ' The directory comes from the SHIF configuration entry; when that is empty, a
                ' SHIF folder under the current directory is used.
                s_Shif = F_Dir_From_Cnf(a_Cnf, "SHIF")
                If Len(s_Shif) = 0 Then
                    s_Shif = IO.Directory.GetCurrentDirectory() & "\SHIF\"
                Else
                    s_Shif = s_Shif & "\"
                End If
                ' The test ignores case, so a name ending in ".txt" keeps its extension as it is.
                If UCase(Right(s_F, 4)) <> ".TXT" Then s_F = s_F & ".TXT"
                s_F = s_Shif & s_F
                If IO.File.Exists(s_F) Then
                    ' a_Reg is cleared so F_A_Reg fills a fresh array for this file.
                    a_Reg = Nothing
                    F_A_Shif = F_A_Reg(a_Reg, s_F)
                    ' A file is added only when F_A_Reg returns False, the code's success value.
                    If Not F_A_Shif Then
                        If IsNothing(a_Shif) Then
                            ReDim a_Shif(0)
                            a_Shif(0) = a_Reg
                        Else
                            A_AddOO(a_Shif, a_Reg)
                        End If
                    End If
                Else
                    MsgBox(s_F, MsgBoxStyle.Critical, "Не существует шифратор !!!")
                    ' A missing file stops the whole scan with failure, and encoders loaded before
                    ' it stay in a_Shif.
                    F_A_Shif = True
                    Exit Do
                End If
            End If
        Loop
        If IO.File.Exists(s_F) Then
            s_FileShif = s_F
        End If
    End Function
    ''' <summary>
    ''' Entry point for a report request; it returns True on failure, and False when nothing was
    ''' run.
    ''' </summary>
    Public Function Calc_2(ByVal b_LINK_Xls As Boolean, ByVal s_File As String, ByVal s_Txt As String, ByVal a_CNF() As Object, ByVal a_Form() As Object, ByVal a_Reg() As Object) As Boolean
        Dim a_Link() As Object = Nothing
        Dim a_Str() As String
        Dim i As Integer
        Dim s_MULTY As String = ""
        Calc_2 = False
        s_MULTY = ""
        If s_Txt.IndexOf(":") = -1 Then
            MsgBox("Не определена ни одна ссылка на формо-раздел-дату !!!", MsgBoxStyle.Critical, "ОШИБКА !!!")
            Exit Function
        End If
        a_Str = Nothing
        Call V_SHIF(s_Txt.ToUpper, a_Reg)
        Txt_Split(a_Str, s_Txt, vbCrLf)
        ' Year and month are read from the form's text boxes, and CInt throws if either is not a
        ' number.
        Calc_2 = F_A_Link(s_MULTY, a_Str, a_Link, a_Form, N_Char_(CInt(STAT.Text_YYYY.Text.Trim()), 4), N_Char(CInt(STAT.Text_MM.Text.Trim())))
        ' Without links nothing can be computed, so the F_A_Link result is returned as is.
        If IsNothing(a_Link) Then Exit Function
        ' The last line that starts with MULTY_ after trimming and upper-casing decides the mode,
        ' and s_MULTY changes only on a match.
        For i = 0 To a_Str.Length - 1
            Dim s As String
            s = a_Str(i)
            s = s.Trim
            If s.Length > 5 Then
                s = s.ToUpper
                If Left(s, 6) = "MULTY_" Then
                    s_MULTY = s                                         ' Обнаружение MULTY_
                End If
            End If
        Next
        If s_MULTY.Length = 0 Then
            ' The plain calculation runs only when Is_Cod_Reg returns False.
            If Not Is_Cod_Reg(a_Reg, a_CNF, a_Str, s_File) Then
                Calc_2 = Calc_2_(b_LINK_Xls, a_Reg, a_Form, a_CNF, a_Str, a_Link, s_File)
            End If
        Else
            If Left(s_MULTY, 7) = "MULTY_X" Then
                Calc_2 = Calc2_MULTY_X(s_Txt, a_Reg, a_Form, a_CNF, a_Str, a_Link, s_File, s_MULTY)
            ElseIf Left(s_MULTY, 7) = "MULTY_Y" Then
                Calc_2 = Calc2_MULTY_Y(s_Txt, a_Reg, a_Form, a_CNF, a_Str, a_Link, s_File, s_MULTY)
            ElseIf s_MULTY.Length >= 9 AndAlso Left(s_MULTY, 9) = "MULTY_REG" Then
                Calc_2 = Calc2_MULTY_Reg(s_Txt, a_Reg, a_Form, a_CNF, a_Str, a_Link, s_File, s_MULTY)
            End If
        End If
    End Function
    ''' <summary>
    ''' Converts a 1-based column number to Excel letters in bijective base 26. For n = 28, (27 Mod
    ''' 26) = 1 gives "B", then n = 1 gives "A", so the result is "AB". n = 26 gives "Z", and zero
    ''' or less gives an empty string.
    ''' </summary>
    Private Function F_Col_Name(ByVal n As Integer) As String
        F_Col_Name = ""
        Do While n > 0
            F_Col_Name = Chr(65 + (n - 1) Mod 26) & F_Col_Name
            n = (n - 1) \ 26
        Loop
    End Function
    ''' <summary>
    ''' Sets up the horizontal layout. It takes the template block from i_Col_Start to i_Col_End
    ''' over all used rows, writes the caption into its first cell and copies it i_Multy widths to
    ''' the right. With columns 2 to 4 and i_Multy = 3 the width is 3, so the copy lands in
    ''' K1:M(last row). o_Range2 returns the template itself, so the first region is written in
    ''' place, and o_Range returns the copy used as the source for later regions.
    ''' </summary>
    Private Function F_Step_RegX1(ByRef o_sheet As Object, ByRef o_Range As Object, ByRef o_Range1 As Object, ByRef o_Range2 As Object, ByVal i_Col_Start As Integer, ByVal i_Col_End As Integer, ByRef i_Row_End As Integer, ByVal i_Multy As Integer) As Integer
        Dim a1 As String
        Dim a2 As String
        Dim b As Integer
        ' Chr(64 + n) gives a single letter, so the template columns must be 26 or less.
        a1 = Chr(64 + i_Col_Start) & "1"                                ' И.с.начала
        o_Range1 = o_sheet.usedrange
        ' The used-range row count becomes the last row, and the caller keeps it for later steps.
        i_Row_End = o_Range1.rows.count                                 ' И.р.конца
        a2 = Chr(64 + i_Col_End) & i_Row_End                            ' И.с.конца
        o_Range1 = o_sheet.range(a1, a2)                                ' Столбец
        o_Range1.rows(1).cells(1).value = STAT.Text                     ' Заголовок
        b = i_Col_End - i_Col_Start + 1                                 ' Ширина
        a1 = F_Col_Name(i_Col_Start + (i_Multy * b)) & "1"
        a2 = F_Col_Name(i_Col_End + (i_Multy * b)) & i_Row_End
        o_Range = o_sheet.range(a1, a2)
        ' The copy is taken before any region data is written, so later regions start from an
        ' unfilled block.
        o_Range1.copy(o_Range)
        o_Range2 = o_Range1
        F_Step_RegX1 = b
    End Function
    ''' <summary>
    ''' Places region i_Step by copying o_Range i_Step widths of i_Graf columns to the right of the
    ''' template. Step 2 with width 3 and start column 2 gives H to J. The caption then becomes the
    ''' header, and o_Range2 returns the new block.
    ''' </summary>
    Private Function F_Step_RegXI(ByRef o_sheet As Object, ByRef o_Range As Object, ByRef o_Range2 As Object, ByVal i_Step As Integer, _
                ByVal i_Col_Start As Integer, ByVal i_Col_End As Integer, ByVal i_Graf As Integer, ByVal i_Row_End As Integer) As Boolean
        Dim a1 As String
        Dim a2 As String
        F_Step_RegXI = False
        a1 = F_Col_Name(i_Col_Start + (i_Step * i_Graf)) & "1"
        a2 = F_Col_Name(i_Col_End + (i_Step * i_Graf)) & i_Row_End
        o_Range2 = o_sheet.range(a1, a2)                                ' Столбец
        o_Range.copy(o_Range2)
        o_Range2.rows(1).cells(1).value = STAT.Text                     ' Заголовок
    End Function
    ''' <summary>
    ''' Resets every passed array to Nothing; it always returns False.
    ''' </summary>
    Private Function ALL_Nothing(ByRef aa() As String, ByRef a_DD() As Object, ByRef a_VV() As String, ByRef a_Del() As Integer,
                    ByRef a_Formul() As Object, ByRef a_Rang() As Object, ByRef a_Reg() As Object,
                    ByRef a_Ind() As Object, ByRef a_Dec() As Object, ByRef a_Summ() As Integer, ByRef a_Mid() As Integer,
                    ByRef a_Sort() As Integer, ByRef a_Main() As Object) As Boolean
        ALL_Nothing = False
        aa = Nothing
        a_DD = Nothing
        a_VV = Nothing
        a_Del = Nothing
        a_Formul = Nothing
        a_Rang = Nothing
        a_Reg = Nothing
        a_Ind = Nothing
        a_Dec = Nothing
        a_Summ = Nothing
        a_Mid = Nothing
        a_Sort = Nothing
        a_Main = Nothing
    End Function
    ''' <summary>
    ''' MULTY_REG path, which returns True on failure. It opens a temporary copy of the workbook
    ''' beside the passport file and may replace a_Reg with the encoder named on a SHIF line. A
    ''' first pass computes one data set per region and the sets are then sorted. A second pass lays
    ''' out a block per region and writes its data.
    ''' </summary>
    Private Function Calc2_MULTY_Reg(ByVal s_Txt As String, ByVal a_Reg() As Object, ByVal a_Form() As Object, ByVal a_Cnf() As Object, _
                        ByRef a_Str() As Object, ByRef a_Link() As Object, ByVal s_File_Pasp As String, ByVal s_Multy As String) As Boolean
        Dim i_Col_End As Integer
        Dim i_Row_End As Integer
        Dim a_DD() As Object
        Dim a_DD_ALL() As Object = Nothing
        Dim oo As Object = Nothing
        Dim a_DD_Shif() As Object
        Dim a_Sort() As Integer
        Dim i_Col_Start As Integer
        Dim i_Row_Start As Integer
        Dim i_Multy As Integer
        Dim a_Sum_Shif() As Object
        Dim a_VV() As String
        Dim oo1() As String
        Dim ii_ALL() As Integer
        Dim a_Sum() As Integer
        Dim aa() As String
        Dim a_Str1() As String
        Dim a_Reg1() As Object
        Dim a_Shif() As Object
        Dim a_Formul() As Object
        Dim a_Ind() As Object
        Dim a_Dec() As Object
        Dim a_Mid() As Integer
        Dim s_File_Xls As String
        Dim s_File_XlsTmp As String
        Dim i As Integer
        Dim i_Reg As Integer
        Dim i_ReM As Integer
        Dim i_Reg1 As Integer
        Dim ExcelFile As Object = STAT.g_Excel
        Dim WorkBook As Object = Nothing
        Dim WorkSheet As Object = Nothing
        Dim o_Range As Object = Nothing
        Dim o_Range1 As Object = Nothing
        Dim o_Range2 As Object = Nothing
        Dim s_Reg As String = ""
        a_VV = Nothing
        a_DD = Nothing
        oo1 = Nothing
        a_Sort = Nothing
        a_DD_Shif = Nothing
        a_Sum_Shif = Nothing
        a_Reg1 = Nothing
        a_Formul = Nothing
        ii_ALL = Nothing
        a_Sum = Nothing
        a_Mid = Nothing
        a_Ind = Nothing
        a_Dec = Nothing
        a_Shif = Nothing
        aa = Nothing
        a_Str1 = Nothing
        s_File_XlsTmp = ""
        Dim s_Year0 As String = STAT.Text_YYYY.Text
        ' The last three characters are replaced, so "REP.TXT" becomes "REP.XLS".
        s_File_Xls = Left(s_File_Pasp, s_File_Pasp.Length - 3) & "XLS"
        If IO.File.Exists(s_File_Xls) Then
            ' Work goes to a copy; only that copy is opened and saved below.
            Calc2_MULTY_Reg = Copy_TO_File1(s_File_Xls, s_File_XlsTmp)
            If Not Calc2_MULTY_Reg Then
                Calc2_MULTY_Reg = Open_XLS(s_File_XlsTmp, ExcelFile, WorkBook, WorkSheet)
            End If
            If Not Calc2_MULTY_Reg Then
                i_Col_Start = 0                                         ' И.с.начала
                i_Col_End = 0                                           ' И.с.конца
                i_Col_Start = F_Col_Start(WorkSheet, i_Col_End)         ' И.с.конца
                i_Row_Start = F_Row_Start(WorkSheet, i_Col_End)
                Calc2_MULTY_Reg = F__A_Str_All(a_Form, a_Str, a_Shif, a_Link, aa, oo1)
                ' Exiting here skips the save at the end.
                If Calc2_MULTY_Reg Then Exit Function
                Dim f As String = ""
                ' f keeps the last line when no SHIF line exists, so the test is repeated after
                ' the loop.
                For i = 0 To a_Str.GetUpperBound(0)
                    f = a_Str(i)
                    If f.Length > 4 AndAlso Left(f, 4) = "SHIF" Then Exit For
                Next
                If f.Length > 4 AndAlso Left(f, 4) = "SHIF" Then
                    s_File_Xls = F_Dir(STAT.g_A_CNF, "SHIF") & "\" & f
                    ' ".TXT" is added only when the bare name does not exist but the name with
                    ' ".TXT" does.
                    If Not IO.File.Exists(s_File_Xls) AndAlso IO.File.Exists(s_File_Xls & ".TXT") Then
                        s_File_Xls = s_File_Xls & ".TXT"
                    End If
                    If IO.File.Exists(s_File_Xls) Then
                        a_Reg = Nothing
                        Calc2_MULTY_Reg = F_A_Reg(a_Reg, s_File_Xls)
                        If Calc2_MULTY_Reg Then Exit Function
                    End If
                End If
                ' a_Reg is now the loaded encoder or the array passed in; element 0 of each entry
                ' goes to Calc2_Step_I and element 1 is the region name.
                i_ReM = a_Reg.GetUpperBound(0)                          ' ALL REGIONS
                f = STAT.Text
                For i_Reg = 0 To i_ReM
                    i_Reg1 = a_Reg(i_Reg)(0)
                    s_Reg = a_Reg(i_Reg)(1)
                    STAT.Text = s_Reg
                    ' i_Multy is still 0 in this first pass; it gets the block size only in the
                    ' second pass.
                    Calc2_MULTY_Reg = Calc2_Step_I(s_Txt, i_Multy, a_Form, a_DD, a_Reg, i_Reg1)
                    If Calc2_MULTY_Reg Then Exit For
                    ' Results are collected first so Sort_A_DD can reorder them before anything is
                    ' written; the second pass pairs oo(i) with the name from a_Reg(i).
                    A_AddOO(oo, a_DD)
                Next
                If Not Calc2_MULTY_Reg Then
                    Sort_A_DD(oo, s_File_Pasp, s_Multy, a_Reg)
                    For i_Reg = 0 To i_ReM
                        i_Reg1 = a_Reg(i_Reg)(0)
                        s_Reg = a_Reg(i_Reg)(1)
                        STAT.Text = s_Reg
                        If i_Reg = 0 Then
                            ' Exactly "MULTY_REG" stacks the blocks vertically. A longer MULTY_REG
                            ' name lays them side by side and passes i_ReM, which puts the clean
                            ' copy in the last region's slot.
                            If s_Multy = "MULTY_REG" Then
                                i_Multy = F_StepY1(WorkSheet, o_Range, o_Range1, o_Range2, i_Row_Start, i_Col_End, i_Row_End, s_Reg)
                            Else
                                i_Multy = F_Step_RegX1(WorkSheet, o_Range, o_Range1, o_Range2, i_Col_Start, i_Col_End, i_Row_End, i_ReM)
                            End If
                        Else
                            If s_Multy = "MULTY_REG" Then
                                F_Step_YI(WorkSheet, o_Range, o_Range2, i_Reg + 1, i_Row_Start, i_Col_End, i_Multy, i_Row_End, s_Reg)
                            Else
                                F_Step_RegXI(WorkSheet, o_Range, o_Range2, i_Reg, i_Col_Start, i_Col_End, i_Multy, i_Row_End)
                            End If
                        End If
                        If Calc2_MULTY_Reg Then Exit For
                        ' Each region's sorted data is written into the block just placed,
                        ' labelled with its name.
                        a_DD = oo(i_Reg)
                        Write2multy_XLS(o_Range2, a_DD, 1, s_Reg)
                    Next
                End If
                STAT.Text = f
            End If
        Else
            MsgBox("Отсутствует файл" & vbCrLf & vbCrLf & s_File_Xls, MsgBoxStyle.Critical, "Запрос не выполняется !!!")
            Calc2_MULTY_Reg = True
        End If
        ' For the vertical layout, the range left in o_Range is cleared once all regions are
        ' written.
        If Not IsNothing(o_Range) AndAlso s_Multy = "MULTY_REG" Then
            o_Range.clear()
        End If
        ' The remaining output and the save run only on success, so a failed run leaves the copy
        ' unsaved.
        If Not Calc2_MULTY_Reg Then
            Wright_Rest(WorkSheet, s_Reg)
            If Not IsNothing(WorkBook) Then
                WorkBook.save()
            End If
        End If
    End Function
End Module
