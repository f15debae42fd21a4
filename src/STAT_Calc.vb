' Runs a calculation for a passport file chosen in the STAT tree view and fills Excel sheets
' through late-bound Object calls, which work only because Option Strict is Off. Pasp_Calc turns
' the selected node into a .PSP or .LINK path and passes it to Calc, which picks Calc_LINK, Calc_2
' or Calc_1 from the extension and from STR or DAT markers in the text. The sheet helpers find the
' "1\1\1" marker cell, copy a column block sideways once per year, and fill "1\x\y" placeholders
' with data. Year and month are read from the STAT text boxes, and F_Step_I changes the year box
' as it runs.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO.FileSystem
Partial Module STAT_Calc
    Public Function Pasp_Calc(ss As String) As Boolean
        Dim b_LINK_Xls As Boolean
        b_LINK_Xls = False
        ' IndexOf > 0 means a ">>" at position 0 is not treated as a header node.
        If ss.IndexOf(">>") > 0 Then
            MsgBox("Выберите запрос !!!", MsgBoxStyle.Critical, "ВНИМАНИЕ !!!")
        Else
            ' The .PSP path is tried before .LINK, so a node with both files always uses the
            ' passport file. If neither exists, the function returns its default False.
            ss = STAT.Tree_View.SelectedNode.FullPath + ".PSP"
            ss = ss.Replace(" >> ", "")
            If System.IO.File.Exists(ss) Then
                Pasp_Calc = Calc(b_LINK_Xls, ss, STAT.g_A_CNF, STAT.g_A_Form, STAT.g_A_Reg)
            Else
                ss = STAT.Tree_View.SelectedNode.FullPath + ".LINK"
                ss = ss.Replace(" >> ", "")
                If System.IO.File.Exists(ss) Then
                    Pasp_Calc = Calc(b_LINK_Xls, ss, STAT.g_A_CNF, STAT.g_A_Form, STAT.g_A_Reg)
                Else
                    MsgBox(ss, MsgBoxStyle.Critical, "Отсутствует паспорт счета !!!")
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the row of the "1\1\1" cell, counted inside UsedRange rather than from sheet row 1,
    ''' or 0 if there is none. Exit is checked only after the inner loop, so i_Col_End becomes the
    ''' last "1\" cell on the marker row, even one to the right of the marker.
    ''' </summary>
    Private Function F_Row_Start(o_Sheet As Object,
                                   ByRef i_Col_End As Integer) As Integer
        Dim b_Exit As Boolean = False
        Dim i_Row_Start As Integer
        Dim i_Row As Integer
        Dim i_Col As Integer
        Dim s_Txt As String

        Dim o_UsedRange As Object = Nothing
        Dim o_Row As Object = Nothing
        i_Row_Start = 0
        o_UsedRange = o_Sheet.usedrange
        For i_Row = 1 To o_UsedRange.rows.count
            o_Row = o_UsedRange.rows(i_Row)
            For i_Col = 1 To o_Row.cells.count
                s_Txt = "" & o_Row.cells(i_Col).value
                If s_Txt = "1\1\1" Then
                    i_Row_Start = i_Row
                    b_Exit = True
                    i_Col_End = i_Col
                Else
                    ' The two padding spaces keep Substring(0, 2) from throwing on empty or
                    ' one-character cells.
                    s_Txt = "" & o_Row.cells(i_Col).value & "  "
                    If s_Txt.Substring(0, 2) = "1\" Then
                        i_Col_End = i_Col
                    End If
                End If
            Next
            If b_Exit Then Exit For
        Next
        Return i_Row_Start
    End Function

    ''' <summary>
    ''' Copies the block of columns i_Col_Start..i_Col_End (rows 1..used row count) i_Multy block
    ''' widths to the right and returns the block width. For example, start 2, end 4 and multy 2
    ''' give width 3, and columns 8..10 go to F_Col_Name.
    ''' </summary>
    Private Function F_Step1(ByRef o_Sheet As Object,
                               ByRef o_Range As Object,
                               ByRef o_Range1 As Object,
                               ByRef o_Range2 As Object,
                               i_Col_Start As Integer,
                               i_Col_End As Integer,
                               ByRef i_Row_End As Integer,
                               i_Multy As Integer) As Integer
        Dim b_Exit As Boolean = False
        Dim s_Address As String
        Dim s_Address1 As String
        Dim ss As String
        Dim i_Graf As Integer

        'Создаем первоначальный график
        s_Address = Chr(64 + i_Col_Start) & "1"
        o_Range1 = o_Sheet.usedrange
        i_Row_End = o_Range1.rows.count

        s_Address1 = Chr(64 + i_Col_End) & i_Row_End

        o_Range1 = o_Sheet.range(s_Address, s_Address1)
        i_Graf = i_Col_End - i_Col_Start + 1

        s_Address = F_Col_Name(i_Col_Start + i_Multy * i_Graf) & "1"
        s_Address1 = F_Col_Name(i_Col_End + i_Multy * i_Graf) & i_Row_End
        o_Range = o_Sheet.range(s_Address, s_Address1)

        ' The copy is made before the year is written into the source, so o_Range keeps the
        ' template's original first cell for later F_Step_I calls.
        o_Range1.copy(o_Range)
        o_Range2 = o_Range1
        o_Range1.rows(1).cells(1).value = STAT.Text_YYYY.Text

        Return i_Graf
    End Function

    ''' <summary>
    ''' Pastes the saved template o_Range into block number i_Step. Start 2, width 3 and step 3 give
    ''' columns 8..10, and step 1 lands on the source columns themselves. The year then goes into
    ''' the first cell, and the function always returns False.
    ''' </summary>
    Private Function F_Step_I(ByRef o_Sheet As Object,
                                ByRef o_Range As Object,
                                ByRef o_Range2 As Object,
                                i_Step As Integer,
                                i_Col_Start As Integer,
                                i_Col_End As Integer,
                                i_Graf As Integer,
                                i_Row_End As Integer) As Boolean
        Dim b_Err As Boolean = False


        Dim s_Address As String
        Dim s_Address1 As String

        s_Address = F_Col_Name(i_Col_Start + (i_Step - 1) * i_Graf) & "1"
        s_Address1 = F_Col_Name(i_Col_End + (i_Step - 1) * i_Graf) & i_Row_End
        ' This writes back into the year box, so each call goes one year back from the previous one.
        STAT.Text_YYYY.Text = CInt(STAT.Text_YYYY.Text) - 1
        o_Range2 = o_Sheet.range(s_Address, s_Address1)
        o_Range.copy(o_Range2)
        o_Range2.rows(1).cells(1).value = STAT.Text_YYYY.Text

        Return b_Err
    End Function

    ''' <summary>
    ''' Same scan as F_Row_Start, but it returns the marker's column instead of its row, again
    ''' relative to UsedRange and 0 when no marker is found.
    ''' </summary>
    Private Function F_Col_Start(o_Sheet As Object,
                                   ByRef i_Col_End As Integer) As Integer
        Dim b_Exit As Boolean = False
        Dim i_Col_Start As Integer
        Dim i_Row As Integer
        Dim i_Col As Integer
        Dim s_Txt As String

        Dim o_UsedRange As Object = Nothing
        Dim o_Row As Object = Nothing
        i_Col_Start = 0
        o_UsedRange = o_Sheet.usedrange
        For i_Row = 0 To o_UsedRange.rows.count - 1
            o_Row = o_UsedRange.rows(i_Row + 1)
            For i_Col = 1 To o_Row.cells.count
                s_Txt = "" & o_Row.cells(i_Col).value
                If s_Txt = "1\1\1" Then
                    i_Col_Start = i_Col
                    b_Exit = True
                    i_Col_End = i_Col
                Else
                    s_Txt = "" & o_Row.cells(i_Col).value & "  "
                    If s_Txt.Substring(0, 2) = "1\" Then
                        i_Col_End = i_Col
                    End If
                End If
            Next
            If b_Exit Then Exit For
        Next
        Return i_Col_Start
    End Function

    ''' <summary>
    ''' Replaces every "1\" placeholder longer than four characters with a value from a_DD. i_Start
    ''' is set to the first "1\1\1" column only while it is still 0. Placeholders that are not
    ''' numeric or out of range make CInt or the array index throw, and the function always returns
    ''' False.
    ''' </summary>
    Private Function Write2multy_XLS(ByRef o_Range As Object,
                                      a_DD() As Object,
                                      ByRef i_Start As Integer,
                                      s_Reg As String) As Boolean
        Dim s As String
        Dim a_Col() As String

        Dim b_Err As Boolean = False
        Dim o_Row As Object = Nothing
        Dim s_V As String
        Dim s_VV As String
        Dim s_Sr As String
        Dim i_Row As Object
        Dim i_Col As Object
        Dim i_Row_End As Object
        Dim i_Col_End As Object

        For i_Row = 0 To o_Range.rows.count - 1
            o_Row = o_Range.rows(i_Row + 1)
            For i_Col = 1 To o_Row.cells.count
                s_V = "" & o_Row.cells(i_Col).value
                If s_V.Length > 4 Then
                    If Left(s_V, 2) = "1\" Then
                        If s_V = "1\1\1" AndAlso i_Start = 0 Then i_Start = i_Col
                        ' After the two F_Str splits, s_VV picks the a_DD entry (1-based) and s_Sr
                        ' plus one picks the element within it, so element 0 of each a_Col is
                        ' never read here.
                        s_VV = "" : s_Sr = "" : s_VV = F_Str(s_V, "\", s_Sr) : s_VV = F_Str(s_Sr, "\", s_Sr)
                        s_VV = s_VV
                        a_Col = a_DD(CInt(s_VV) - 1)
                        o_Row.cells(i_Col).value = a_Col(CInt(s_Sr) + 1)
                    End If
                End If
            Next
        Next
        Return b_Err
    End Function

    ''' <summary>
    ''' Returns True on failure, the opposite of All_Xls. s_File1 receives the target path.
    ''' </summary>
    Private Function Copy_TO_File1(s_File As String, ByRef s_File1 As String) As Boolean
        Dim b_Err As Boolean = False
        Dim s_DIR As String

        s_DIR = F_Dir(STAT.g_A_CNF, "EXPORT")
        ' Substring from LastIndexOf("\") keeps the leading backslash, so the name is appended
        ' straight after the EXPORT directory. A path with no backslash makes Substring throw.
        s_File1 = s_DIR + s_File.Substring(s_File.LastIndexOf("\"))
        ' The existing target is deleted first because File.Copy without overwrite throws when the
        ' target exists.
        If System.IO.File.Exists(s_File1) Then
            Try
                System.IO.File.Delete(s_File1)
            Catch ex As Exception
                MsgBox(s_File1, MsgBoxStyle.Critical, "Ошибка при удалении файла  !!!")
                b_Err = True
            End Try
        End If
        If Not b_Err Then
            Try
                System.IO.File.Copy(s_File, s_File1)
            Catch ex As Exception
                MsgBox(s_File, MsgBoxStyle.Critical, "Ошибка при сопироавании файла  !!!")
                b_Err = True
            End Try
        End If
        Return b_Err
    End Function

    ''' <summary>
    ''' Checks that each listed file has a matching .XLS header in s_Dir by replacing its last four
    ''' characters. For example, "A.PSP" becomes "A.XLS". Entries of four characters or fewer, and
    ''' entries with CRLF, are skipped, and the check stops at the first missing file. Returns True
    ''' when nothing is missing.
    ''' </summary>
    Private Function All_Xls(a_Strings() As String, s_Dir As String) As Boolean
        Dim b_Err As Boolean = False
        Dim s_File As String
        Dim s_File_XLS As String
        Dim i_Row As Integer

        For i_Row = 0 To a_Strings.GetUpperBound(0)
            s_File_XLS = a_Strings(i_Row).Trim()
            If s_File_XLS.Length > 4 AndAlso s_File_XLS.IndexOf(vbCrLf) = -1 Then
                s_File_XLS = s_File_XLS.Substring(0, s_File_XLS.Length - 4) + ".XLS"
                s_File = s_Dir + "\" + s_File_XLS
                If Not System.IO.File.Exists(s_File) Then
                    MsgBox(s_File_XLS, MsgBoxStyle.Critical, "Нет шапки для паспорта счета !!!")
                    b_Err = True
                    Exit For
                End If
            End If
        Next

        Return Not b_Err
    End Function

    Public Function Calc(b_LINK_Xls As Boolean, s_File As String, a_CNF() As Object,
                           a_Form() As Object, a_Reg() As Object) As Boolean
        Dim s_Str As String
        Dim s_Out As String
        Dim s_FileLINK As String = ""
        Dim s_FileDat As String = ""
        Dim s_T As String = ""
        Dim a_Link() As Object
        Dim a_String() As String

        s_Str = ""
        s_FileDat = ""
        s_T = ""
        ' A file name with no dot makes Substring(-1) throw. The compare is case-sensitive, so
        ' ".link" takes the passport path.
        s_T = s_File.Substring(s_File.LastIndexOf("."))
        If s_T = ".LINK" Then
            Return Calc_LINK(a_Form, a_CNF, a_Reg, s_File)
        End If

        ' When Gen_Pasp returns True, nothing further runs and Calc returns its default False.
        If Not Gen_Pasp(a_CNF, s_File, a_Form) Then

            V_All_Fix(s_File, s_Str)

            ' STR is tested before DAT, so text with both markers goes to Calc_2. A marker must
            ' follow a line break, so one on the first line is not found.
            If s_Str.IndexOf(vbCrLf & "STR") > 0 Then
                Return Calc_2(b_LINK_Xls, s_File, s_Str, a_CNF, a_Form, a_Reg)
            ElseIf s_Str.IndexOf(vbCrLf & "DAT") > 0 Then
                a_String = Nothing
                Txt_Split(a_String, s_Str, vbCrLf)
                a_Link = Nothing
                ' s_FileLINK is still empty here. Calc_1 runs only when F_A_Link produced a_Link.
                Calc = F_A_Link(s_FileLINK, a_String, a_Link, a_Form, N_Char_(CInt(STAT.Text_YYYY.Text), 4), N_Char(CInt(STAT.Text_MM.Text)))
                If Not IsNothing(a_Link) Then
                    Calc = Calc_1(b_LINK_Xls, a_Form, a_CNF, a_String, a_Link, s_File)
                End If
            Else
                MsgBox(s_File, MsgBoxStyle.Critical, "Не определен вид запроса !!!")
            End If
        End If

    End Function

    ''' <summary>
    ''' Replaces period tokens in ss in place and returns no value.
    ''' </summary>
    Private Function SS_Replace(ByRef ss As String) As Boolean
        ' N_YYYYMM must be replaced before N_YYYY, or N_YYYY would match its prefix and leave a
        ' stray "MM". The same holds for N_PERIOD versus nothing shorter, so only this pair
        ' depends on order.
        ss = ss.Replace("N_YYYYMM", STAT.Text_YYYY.Text.Trim + N_Char(CInt(STAT.Text_MM.Text.Trim)))
        ss = ss.Replace("N_YEAR", STAT.Text_YYYY.Text.Trim)
        ss = ss.Replace("N_YYYY", STAT.Text_YYYY.Text.Trim)
        ' CInt drops leading zeros, so a month box of "03" produces "3".
        ss = ss.Replace("N_MM", CInt(STAT.Text_MM.Text.Trim))
        ss = ss.Replace("N_MONTH", CInt(STAT.Text_MM.Text.Trim))
        ss = ss.Replace("N_PERIOD", STAT.Text_YYYY.Text.Trim + N_Char(CInt(STAT.Text_MM.Text.Trim)))
    End Function

End Module
