' Turns per-region section data files into reports and helps keep those files complete.
' F_Menu_Otchet enables the Excel, Word and HTML report menus according to which templates exist
' for a form and period. The HTML report goes from menu_HTM_Click through F_OTCHET_HTM, which
' loads the region's numbered section files, to Otchet_HTM, which fills placeholder cells in each
' template, saves the copies with any companion folder and offers to open them. Other routines
' write zero-filled section files for empty grid cells, scan a period's data for values with a
' decimal point or comma, and build a plain HTML table from an array. Form, year, month and region
' come from Combo_FFF, Txt_YYYY, Txt_MM and the Data_Grid row header.
Imports System.IO
Imports System.Text

Partial Public Class STAT_VV
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds one HTML string: a title and heading naming the period, then a table with one row per
    ''' a_SPR row. Each row holds the code from column 0, the name from column 1, and one cell per
    ''' Combo_FFF item taken from column 2 onward, so a_SPR needs Combo_FFF.Items.Count + 2 columns.
    ''' Values are inserted as they are, without HTML escaping.
    ''' </summary>
    Private Function F_TXT_HTM(ByVal a_SPR(,) As Object, _
                              ByVal a_Reg() As Object, _
                              ByVal s_YYYY As String, _
                              ByVal s_MM As String) As String
        Dim ss_Cod As String
        Dim ss_Name As String
        Dim Txt_SPR As String
        Dim s_Row As String
        Dim s_Val As String
        Dim i_Row, i_Col As Integer
        Dim b_Read_File As Boolean = False

        ' CInt then CStr drops leading zeros from the month, so an s_MM of "03" prints as "3".
        Txt_SPR = "<html><head><title>СПРАВКА по формам за " & CStr(CInt(s_MM)) & " месяцев " & s_YYYY & " г.</title></head><body>СПРАВКА по формам за " & CStr(CInt(s_MM)) & " месяцев " & s_YYYY & " г."
        s_Row = "<table>"
        For i_Row = 0 To a_Reg.Length

            s_Row = s_Row & "<tr><td>"

            ss_Cod = CStr(a_SPR(i_Row, 0))
            s_Row = s_Row & ss_Cod & "</td><td>"

            ss_Name = CStr(a_SPR(i_Row, 1))
            s_Row = s_Row & ss_Name & "</td>"

            For i_Col = 0 To Combo_FFF.Items.Count - 1
                s_Row = s_Row & "<td>"

                s_Val = CStr(a_SPR(i_Row, i_Col + 2))
                s_Row = s_Row & s_Val & "</td>"
            Next
            s_Row = s_Row & "</tr>"

        Next
        s_Row = s_Row & "</table>"

        Txt_SPR = Txt_SPR & s_Row & "</body></html>"

        Return Txt_SPR

    End Function
    ''' <summary>
    ''' Sets the Enabled state of the report menu items from the template files found in the FORM
    ''' config directory. s_BasePer must be at least six characters, since it is cut at fixed
    ''' positions.
    ''' </summary>
    Private Function F_Menu_Otchet(ByVal s_FFF As String, _
                                  ByVal s_BasePer As String) As Boolean
        Dim e As Boolean = False
        Dim s_File_XLS, s_Dir_Form, s_File_Form, s_List As String
        Dim i_Row As Integer
        Dim a_List() As String
        Dim Enab_HTM As Boolean
        Enab_HTM = False

        Dim s_Dir_CNF As String = STAT_Cod.F_Dir(STAT.g_A_CNF, "FORM")

        If s_BasePer.Length > 0 Then

            ' With s_FFF "F1" and s_BasePer "202403", Substring(2, 4) is "2403", so the Excel
            ' template is FORM\F1_2403.XLS.
            s_File_XLS = s_Dir_CNF & "\" & s_FFF & "_" & s_BasePer.Substring(2, 4) & ".XLS"
            If File.Exists(s_File_XLS) Then
                menu_EXCEL.Enabled = True
            Else
                menu_EXCEL.Enabled = False
            End If
            ' A .DOC template beside it reports through Word.
            Menu_WORD.Enabled = File.Exists(s_Dir_CNF & "\" & s_FFF & "_" & s_BasePer.Substring(2, 4) & ".DOC")

            ' Continuing the example, the per-period form directory is FORM\2024_03.F1 and the
            ' list file read below is FORM\2024_03.F1\F1_2403.TXT.
            s_Dir_Form = s_Dir_CNF & "\" & s_BasePer.Substring(0, 4) & "_" & s_BasePer.Substring(4, 2) & "." & s_FFF

            s_File_Form = s_Dir_Form & "\" & s_FFF & "_" & s_BasePer.Substring(2, 4) & ".TXT"

            ' The list file is read with the system default ANSI encoding. Each non-blank line may
            ' name an HTML template in the same directory.
            a_List = IO.File.ReadAllLines(s_File_Form, System.Text.Encoding.Default)
            If a_List.Length > 0 Then
                For i_Row = 0 To a_List.Length - 1
                    s_List = a_List(i_Row)
                    s_List = s_List.Trim
                    If s_List.Length > 0 Then
                        ' Lines are upper-cased before the test, so a lowercase ".htm" entry also
                        ' matches. A line of only ".HTM" is skipped because it must be longer than
                        ' four characters.
                        s_List = s_List.ToUpper
                        If s_List.Length > 4 Then
                            If s_List.Substring(s_List.Length - 4) = ".HTM" Then
                                s_File_Form = s_Dir_Form & "\" & s_List
                                If File.Exists(s_File_Form) Then
                                    Enab_HTM = True
                                Else
                                    Enab_HTM = False
                                    ' The first listed template that is missing disables the HTML
                                    ' report, and the remaining lines are not checked.
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next

                ' If the list has no .HTM lines, Enab_HTM stays False and the item is disabled. An
                ' empty list file leaves menu_HTM as it was.
                If Enab_HTM Then
                    menu_HTM.Enabled = True
                Else
                    menu_HTM.Enabled = False
                End If
            End If

        End If

        ' The report menu is enabled when at least one of its items is enabled. With an
        ' empty s_BasePer they keep their previous state.
        If menu_HTM.Enabled = False And menu_EXCEL.Enabled = False And Menu_WORD.Enabled = False Then
            Menu_Otchet.Enabled = False
        Else
            Menu_Otchet.Enabled = True
        End If

        Return e

    End Function
    Private Sub menu_EXCEL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_EXCEL.Click

        F_OTCHET_VV()

    End Sub
    Private Sub menu_HTM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_HTM.Click

        Dim s_File_XLS As String
        Dim s_FFF As String
        Dim s_Reg, s_YYYY, s_MM As String
        Dim s_Err As String = ""

        s_FFF = STAT_Cod.F_Str(Combo_FFF.Text.Trim, "-", s_Err).ToString.Trim()
        s_YYYY = Txt_YYYY.Text
        s_MM = STAT_Cod.N_Char(CInt(Txt_MM.Text))
        ' Concatenating with "" turns a Nothing header value into an empty string. The row header
        ' holds the region code.
        s_Reg = "" & Data_Grid.CurrentRow.HeaderCell.Value

        ' Produces a path such as DAT\dat_2403.F1\25, ending in the region code. F_OTCHET_HTM
        ' splits that last part off again to find the region's files.
        s_File_XLS = STAT_Cod.F_Dir(STAT.g_A_CNF, "DAT") & "\dat_" & s_YYYY.Substring(2, 2) & s_MM & "." & s_FFF & "\" & s_Reg
        F_OTCHET_HTM(s_File_XLS)

    End Sub
    ''' <summary>
    ''' Fills in missing sections for one grid row and then passes the region's data through the
    ''' logging and writing routines. Every step reports failure as True, and each later step runs
    ''' only while the earlier ones returned False. The function returns that error flag.
    ''' </summary>
    Private Function Log_Reg(ByVal i_Row As Integer, _
                             ByVal s_File_SLOG As String) As Boolean
        Dim s_Der As String = ""
        Dim s_NameTable As String = ""
        Dim s_Dec As String
        Dim s_FFF, s_Reg, s_YYYY, s_YY, s_MM, s_Per As String
        Dim a_Form_VV() As Object = Nothing
        Dim b_ERR As Boolean
        Dim a_Dec() As Object = Nothing
        Dim a_Log() As Object = Nothing
        Dim b_Writ() As Boolean = Nothing
        Dim i, i_Col, i_VV_Dec As Integer
        Dim o_ERR As Object = Nothing
        Dim i_ERR As Integer

        s_FFF = STAT_Cod.F_Str(Combo_FFF.Text.Trim, "-", s_Der).ToString.Trim()
        s_Dec = s_Der.Trim
        s_YYYY = Txt_YYYY.Text
        s_YY = s_YYYY.Substring(2, 2)
        s_MM = STAT_Cod.N_Char(CInt(Txt_MM.Text))
        s_Per = s_YY & s_MM

        s_Reg = CStr(Data_Grid.Rows(i_Row).HeaderCell.Value)

        STAT_Cod.Found_BasePer(STAT.g_A_Form, s_YYYY, s_MM, s_FFF, s_NameTable)
        ' Each entry of a_Form_VV is read below as three numbers. Element 0 is matched against a
        ' grid column. Element 1 becomes the line count in Write_0, and element 2 becomes the
        ' number of zeros on each line.
        STAT_Cod.VV_A_RR(a_Form_VV, STAT.g_A_Form, s_FFF, s_NameTable)

        ' Columns 0 and 1 are skipped. Column i is matched with the descriptor whose element 0
        ' equals i - 1.
        For i = 2 To Data_Grid.Columns.Count - 1
            s_Der = CStr(Data_Grid.Rows(i_Row).Cells(i).Value)
            ' Only an empty cell, meaning no data file for that section, gets a zero-filled file.
            If s_Der.Length = 0 Then
                For i_VV_Dec = 0 To a_Form_VV.GetUpperBound(0)
                    If a_Form_VV(i_VV_Dec)(0) = i - 1 Then
                        i_Col = a_Form_VV(i_VV_Dec)(1)
                        i_ERR = a_Form_VV(i_VV_Dec)(2)
                        Exit For
                    End If
                Next

                ' When no descriptor matched, the For loop ends with i_VV_Dec one past the upper
                ' bound, so that column is skipped.
                If i_VV_Dec <= a_Form_VV.GetUpperBound(0) Then
                    ' A failure to write stops the scan. b_ERR then keeps the later steps from
                    ' running.
                    b_ERR = Write_0(s_FFF, STAT_Cod.N_Char(i_VV_Dec + 1), s_YY, s_MM, s_Reg, i_ERR, i_Col, i_Row)
                    If b_ERR Then
                        Exit For
                    End If
                End If
            End If
        Next

        If b_ERR = False Then
            ' Runs only when every zero file was written. It passes the section count as
            ' GetUpperBound + 1.
            b_ERR = F_A_DD(a_Form_VV, a_Dec, s_FFF, a_Form_VV.GetUpperBound(0) + 1, s_Per, s_Reg)
            If b_ERR = False Then

                Log_Reg = True

                ' b_Writ gets one flag per section. The same array goes to XLS_V_Log and then to
                ' XLS_Write_DD.
                ReDim b_Writ(a_Form_VV.GetUpperBound(0))
                b_ERR = Stat_Log.F_A_Form_Log(a_Log, STAT.g_A_CNF)

                If b_ERR = False Then
                    b_ERR = Stat_LoadDD.XLS_V_Log(o_ERR, STAT.g_A_CNF, a_Log, a_Dec, s_FFF, s_NameTable, s_Reg, s_Per, s_File_SLOG, b_Writ, "")
                    If b_ERR = False Then
                        b_ERR = Stat_LoadDD.XLS_Write_DD(STAT.g_A_CNF, a_Dec, s_Reg, s_FFF, s_Per.Substring(0, 2), s_Per.Substring(2, 2), b_Writ)
                    End If
                End If
            End If
        End If

        Return b_ERR

    End Function
    ''' <summary>
    ''' Lists every region and section whose data file in DAT_&lt;YYMM&gt;.&lt;form&gt; contains a
    ''' decimal point or comma. It shows them in a message box, or says that none were found.
    ''' </summary>
    Private Sub Menu_V_Dec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_V_Dec.Click
        Dim a_DD() As Object = Nothing
        Dim a_Log() As Object = Nothing
        Dim a_File_Reg() As String = Nothing
        Dim s_Dec As String = ""
        Dim s_Error As String = ""
        Dim s_Log As String = ""

        Dim iSq, iSt, iRow As Integer
        Dim s_Text As String
        Dim s_path, s_FFF, s_File As String
        Dim a_Temp() As String
        Dim s_YYYY, s_YY, s_MM, s_Per As String
        s_Text = ""
        s_FFF = STAT_Cod.F_Str(Combo_FFF.Text.Trim, "-", s_Error).ToString.Trim()
        s_YYYY = Txt_YYYY.Text.Trim
        s_YY = s_YYYY.Substring(2, 2)
        s_MM = STAT_Cod.N_Char(CInt(Txt_MM.Text))
        s_Per = s_YY & s_MM

        s_path = STAT_Cod.F_Dir(STAT.g_A_CNF, "DAT") & "\DAT_" & s_Per & "." & s_FFF

        a_DD = Nothing
        a_Log = Nothing
        a_Temp = Nothing

        If Directory.Exists(s_path) Then
            a_File_Reg = Directory.GetFiles(s_path)
            If a_File_Reg.Length > 0 Then
                For iRow = 0 To a_File_Reg.Length - 1
                    s_File = a_File_Reg(iRow)
                    ' Only the file name is kept. The files there are named <region
                    ' code>.<section>, for example "25.03".
                    s_File = s_File.Substring(s_File.LastIndexOfAny("\/".ToCharArray) + 1)
                    a_File_Reg(iRow) = s_File
                Next

                ' Sorting puts files in name order, so each region's sections are grouped and
                ' listed in order.
                Array.Sort(a_File_Reg)

                For iRow = 0 To a_File_Reg.Length - 1
                    s_File = a_File_Reg(iRow)

                    s_Text = IO.File.ReadAllText(s_path & "\" & s_File)
                    ' A "." or "," at any position after the first character counts as non-integer
                    ' data. A match at position 0 is ignored.
                    If s_Text.IndexOf(".") > 0 Or s_Text.IndexOf(",") > 0 Then
                        ' For the file "25.03", s_Dec becomes "03" and s_File becomes "25".
                        s_Dec = s_File.Substring(s_File.IndexOf(".") + 1)
                        s_File = s_File.Substring(0, s_File.IndexOf("."))

                        ' a_DD collects one pair per region: the region code, then a string array
                        ' of section labels. A_Scan finds the pair for a code already seen.
                        If IsNothing(a_DD) Then
                            ReDim a_Temp(0)
                            a_Temp(0) = "раздел " & s_Dec

                            ReDim a_Log(1)
                            a_Log(0) = s_File
                            a_Log(1) = a_Temp

                            ReDim a_DD(0)
                            a_DD(0) = a_Log
                        Else
                            iSq = STAT_Cod.A_Scan(a_DD, s_File)
                            If iSq >= 0 Then
                                a_Log = a_DD(iSq)
                                a_Temp = a_Log(1)
                                ' Grows the region's label array by one and writes the new label
                                ' into the last slot.
                                ReDim Preserve a_Temp(a_Temp.Length)
                                a_Temp(a_Temp.Length - 1) = "раздел " & s_Dec

                                a_Log(1) = a_Temp
                                a_DD(iSq) = a_Log
                            Else
                                ReDim a_Temp(0)
                                a_Temp(0) = "раздел " & s_Dec

                                ReDim a_Log(1)
                                a_Log(0) = s_File
                                a_Log(1) = a_Temp

                                ' A region not yet in a_DD gets a new pair appended at the end.
                                ReDim Preserve a_DD(a_DD.GetUpperBound(0) + 1)
                                a_DD(a_DD.GetUpperBound(0)) = a_Log
                            End If
                        End If
                    End If
                Next

                If IsNothing(a_DD) Then
                    MsgBox("НЕ ОБНАРУЖЕНО НЕЦЕЛОЧИСЛЕННЫХ ДАННЫХ !!!", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "OK !!!")
                Else
                    For iSq = 0 To a_DD.GetUpperBound(0)
                        a_Log = a_DD(iSq)
                        a_Temp = a_Log(1)

                        s_File = a_Log(0)
                        ' The region code is replaced by the second field of its STAT.g_A_Reg
                        ' entry when one is found. Otherwise the code itself is shown.
                        iRow = STAT_Cod.A_Scan1(STAT.g_A_Reg, s_File)
                        If iRow >= 0 Then
                            s_File = STAT.g_A_Reg(iRow)(1)
                        End If

                        For iSt = 0 To a_Temp.Length - 1
                            s_Log = s_Log & s_File & " : " & a_Temp(iSt) & vbNewLine
                        Next
                    Next
                    MsgBox(s_Log, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "ОБНАРУЖЕНЫ НЕЦЕЛОЧИСЛЕННЫЕ ДАННЫЕ !!!")
                End If
            Else
                ' Shown only when the directory exists but is empty. A missing directory shows no
                ' message.
                MsgBox("НЕТ ДАННЫХ !!!", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "ВНИМАНИЕ !!!")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes a zero-filled section file &lt;s_Cod&gt;.&lt;s_RR&gt; into the period's data
    ''' directory and marks the grid cell as "0". Returns True on failure, after a message has been
    ''' shown.
    ''' </summary>
    Public Function Write_0(ByVal s_FFF As String, ByVal s_RR As String, ByVal s_YY As String, _
                            ByVal s_MM As String, ByVal s_Cod As String, ByVal i_Gr As Integer, _
                            ByVal i_Str As Integer, ByVal i_Row As Integer) As Boolean
        Dim s_DirOUT As String = STAT.g_Dir_Dat & "\DAT_" & s_YY & s_MM & "." & s_FFF
        Dim b_Error As Boolean
        Dim s_File As String
        Dim i, iGr As Integer
        Dim sNull, sGr As String

        If Directory.Exists(s_DirOUT) = False Then
            Try
                Directory.CreateDirectory(s_DirOUT)
            Catch exp As Exception
                b_Error = True
                MsgBox("Ошибка при создании директория !!!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, s_DirOUT)
            End Try
        End If

        If Not b_Error Then
            s_File = s_DirOUT & "\" & s_Cod & "." & s_RR

            ' The file starts with a "PR_0" line and a header line built from form, section, year,
            ' month and code. With i_Str = 2 and i_Gr = 3, the data lines are "1 0 0 0" and "2 0 0
            ' 0".
            sGr = "PR_0 " & vbNewLine & "! 0000" & " " & s_FFF & " " & s_RR & " " & s_YY & " " & s_MM & " " & s_Cod & vbNewLine
            For i = 1 To i_Str
                sNull = CStr(i)
                For iGr = 0 To i_Gr - 1
                    sNull = sNull & " " & "0"
                Next
                sGr = sGr & sNull & vbNewLine
            Next i

            Try
                File.WriteAllText(s_File, sGr, Encoding.Default)
            Catch exp As Exception
                b_Error = True
                MsgBox("Ошибка при записи данных в файл !!!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, s_File)
            End Try

            If Not b_Error Then
                ' The grid column is the section number plus one, so section "03" updates cell 4
                ' of the row.
                Data_Grid.Rows(i_Row).Cells(CInt(s_RR) + 1).Value = "0"
            End If
        End If

        Return b_Error

    End Function
    ''' <summary>
    ''' ss is a data path ending in a region code. The function loads each of that region's numbered
    ''' section files into a_Dec_Log as {section number, values} pairs, then hands them, with the
    ''' template list, to Otchet_HTM. Returns True if a file failed to load or no templates were
    ''' found.
    ''' </summary>
    Private Function F_OTCHET_HTM(ByVal ss As String) As Boolean
        Dim m_Values() As Object
        Dim b_Err As Boolean = False
        Dim iRow As Integer
        Dim a_RR() As Object
        Dim s_FFF, s_Reg, s_YYYY, s_Per, s_MM, s_File_XLS As String
        Dim shPos As Integer
        Dim sH, sExt As String
        Dim a_Dec_Log() As Object
        Dim a_List_File() As String
        Dim a_List_HTM() As String
        Dim [iF] As Integer
        Dim s_Err As String = ""
        s_FFF = STAT_Cod.F_Str(Combo_FFF.Text.Trim, "-", s_Err).ToString.Trim()
        s_YYYY = Txt_YYYY.Text
        s_MM = STAT_Cod.N_Char(CInt(Txt_MM.Text))
        a_List_HTM = Nothing
        s_Reg = ""

        s_Per = ""

        STAT_Cod.Found_BasePer(STAT.g_A_Form, s_YYYY, s_MM, s_FFF, s_Per)

        a_Dec_Log = Nothing

        shPos = ss.LastIndexOf("\")
        sH = ss.Substring(shPos + 1)

        ' Proceeds only when the last path component is numeric. Otherwise nothing is loaded and
        ' False is returned.
        If STAT_Cod.Is_Digit(sH) Then
            ss = ss.Substring(0, shPos)

            ' Collects every file named <code>.* in the period directory. Sorting keeps the
            ' sections in name order for Otchet_HTM.
            a_List_File = Directory.GetFiles(ss, sH & ".*")
            Array.Sort(a_List_File)
            For [iF] = 0 To a_List_File.GetUpperBound(0)
                s_File_XLS = a_List_File([iF])
                sExt = s_File_XLS.Substring(s_File_XLS.LastIndexOf(".") + 1)
                ' Only files with a numeric extension are sections. The extension becomes the
                ' section number stored with the values.
                If STAT_Cod.Is_Digit(sExt) Then

                    iRow = CInt(sExt)
                    m_Values = Nothing
                    b_Err = STAT_Calc.DD_Array(m_Values, s_File_XLS)

                    If b_Err Then
                        ' The first file that fails to load ends the loop, and no report is
                        ' produced.
                        Exit For
                    Else
                        a_RR = New Object(1) {}
                        a_RR(0) = iRow
                        a_RR(1) = m_Values

                        STAT_Cod.A_AddOO(a_Dec_Log, a_RR)
                    End If
                End If
            Next

            If b_Err = False Then
                STAT_Cod.F_A_HTM(a_List_HTM, s_FFF, s_Per)
                If IsNothing(a_List_HTM) Then
                    MsgBox("Нет файлов *.HTM", MsgBoxStyle.Information, "ОШИБКА !!!")
                    b_Err = True
                Else
                    Dim s_Dir_CNF As String = STAT_Cod.F_Dir(STAT.g_A_CNF, "EXPORT")
                    ' With region "25", form "F1", year "2024" and s_MM "03", the base name is
                    ' EXPORT\25_F1_2403.XLS. Otchet_HTM derives each saved HTML file name from it.
                    s_File_XLS = s_Dir_CNF & "\" & sH & "_" & s_FFF & "_" & s_YYYY.Substring(2) & s_MM & ".XLS"
                    Otchet_HTM(a_Dec_Log, s_File_XLS, STAT.g_A_Form, s_FFF, s_Per, s_MM, s_YYYY, s_Reg, sH, a_List_HTM)
                End If
            End If
        End If

        Return b_Err

    End Function
    ''' <summary>
    ''' Opens each listed file. If the EXCEL key is set in the config, each file opens in a new
    ''' visible Excel instance started through late-bound COM. Otherwise it goes to
    ''' STAT_Calc.IE_Navigate. A workbook that fails to open stops the loop and returns True.
    ''' </summary>
    Private Function View_a_Inf(ByVal a_Inf() As String) As Boolean
        Dim b_Err As Boolean = False
        Dim b_Ole As Boolean = STAT_Cod.V_Found_(STAT.g_A_CNF, "EXCEL")
        Dim iRow As Integer
        Dim o_Excel As Object = Nothing
        Dim o_Temp As Object = Nothing
        Dim sF As String
        For iRow = 0 To a_Inf.Length - 1
            sF = a_Inf(iRow)
            If b_Ole = True Then
                o_Excel = CreateObject("Excel.Application")
                o_Excel.Visible = True
                Try
                    o_Excel.Workbooks.Open(sF)
                Catch ex As Exception
                    MsgBox("Ошибка при открытии рабочей книги MS EXCEL !!!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, sF)
                    b_Err = True
                    Exit For
                End Try
            Else
                STAT_Calc.IE_Navigate(sF)
            End If
        Next

        Return b_Err

    End Function
    ''' <summary>
    ''' Returns True when the config array holds either the NOT_SUMM or the NO_SUMM key, and False
    ''' otherwise.
    ''' </summary>
    Public Function V_Not_Summ(ByVal a_CNF() As Object) As Boolean
        Dim b_Not_Summ As Boolean
        If STAT_Cod.V_Found_(a_CNF, "NOT_SUMM") Then
            b_Not_Summ = True
        ElseIf STAT_Cod.V_Found_(a_CNF, "NO_SUMM") Then
            b_Not_Summ = True
        End If
        Return b_Not_Summ
    End Function
    ''' <summary>
    ''' Fills the HTML templates in a_HTM, in order, with the values in a_DD. Each template is read
    ''' as text and its placeholder cells are replaced, and the result is saved beside the export
    ''' path with the region name added. The progress bar counts the filled cells against the total
    ''' from F_I_Max. At the end, the user is told if the counts differ, or is offered the files to
    ''' open.
    ''' </summary>
    Private Function Otchet_HTM(ByVal a_DD() As Object, _
                                ByVal s_File_XLS As String, _
                                ByVal a_Form() As Object, _
                                ByVal s_FFF As String, _
                                ByVal s_BasePer As String, _
                                ByVal s_MM As String, _
                                ByVal s_YYYY As String, _
                                ByVal s_Reg As String, _
                                ByVal s_Cod As String, _
                                ByVal a_HTM() As String) As Boolean
        Dim a_Log() As Object = Nothing
        Dim a_SubLog() As String = Nothing
        Dim a_List() As String = Nothing
        Dim a_Inf() As String = Nothing
        Dim s_File_HTM As String
        Dim b_Err As Boolean = False
        Dim b_Not_Summ As Boolean = False
        Dim b_Break As Boolean = False
        Dim i As Integer
        Dim iHTM As Integer
        Dim iLog As Integer
        Dim iRow As Integer
        Dim i_All As Integer
        Dim i_CLine As Long
        Dim iSql As Integer
        Dim iSt As Integer
        Dim s_HTM_Table, s_date, s_File_SAVE, s_Dir_Files, s_Text As String
        Dim ss, ss2 As String

        With Progress_Bar
            .Minimum = 0
            ' The bar's maximum is one above i_All, so it can reach i_All without overflowing.
            i_All = STAT_Cod.F_I_Max(a_DD)
            .Maximum = i_All + 1
            i = 0

            iLog = 1
            ' Keeps the form caption so it can be restored after each template's name has been
            ' shown in it.
            s_date = Text

            For iHTM = 0 To a_HTM.GetUpperBound(0)
                s_File_HTM = a_HTM(iHTM)
                s_HTM_Table = IO.File.ReadAllText(s_File_HTM, Encoding.Default)

                b_Break = False
                b_Not_Summ = False

                ' iLog numbers the sections across all templates. Each template starts at iLog -
                ' 1, so sections already placed in an earlier template are not scanned again.
                For iSql = iLog - 1 To a_DD.GetUpperBound(0)
                    a_Log = a_DD(iSql)(1)

                    For iSt = 0 To a_Log.GetUpperBound(0)
                        a_SubLog = a_Log(iSt)

                        For iRow = 1 To a_SubLog.GetUpperBound(0)
                            i = i + 1
                            .Value = i
                            ' Placeholders are cell texts of the form >section\row\column<. For
                            ' example, iLog 2, iSt 0 and iRow 3 give ">2\1\3<". Element 0 of each
                            ' value row is not placed, because iRow starts at 1.
                            Dim s_Seach As String = ">" & CStr(iLog) & "\" & CStr(iSt + 1) & "\" & CStr(iRow) & "<"
                            i_CLine = s_HTM_Table.IndexOf(s_Seach)
                            ' IndexOf returns -1 when the text is absent. Only a match after
                            ' position 0 counts as found.
                            If i_CLine > 0 Then
                                ss = a_SubLog(iRow)
                                s_HTM_Table = s_HTM_Table.Replace(s_Seach, ">" & ss & "<")
                            Else
                                ' A placeholder missing after the count has reached i_All sets
                                ' b_Break, which ends the work on this template.
                                If i >= i_All Then
                                    b_Break = True
                                    Exit For
                                Else
                                    ' If the section's first cell is missing while data remain,
                                    ' this cell's count is undone and iLog is lowered by one. The
                                    ' increment after the loop then leaves iLog unchanged for this
                                    ' entry.
                                    If iSt = 0 And iRow = 1 Then
                                        b_Not_Summ = True
                                        i = i - 1
                                        iLog = iLog - 1

                                        Exit For
                                    End If
                                End If
                            End If
                        Next

                        If b_Break Or b_Not_Summ Then
                            Exit For
                        End If
                    Next

                    iLog = iLog + 1
                    If b_Break Then
                        Exit For
                    End If
                Next

                ' A template is saved unless b_Break was set while filling it. The last template
                ' is always saved.
                If b_Break = False Or iHTM = a_HTM.GetUpperBound(0) Then
                    ' Replaces the text markers for the reporting period, region name and region
                    ' code. The period becomes the month name and the year.
                    s_HTM_Table = s_HTM_Table.Replace("отчетный_период", STAT_Cod.Name_Mes(CInt(s_MM)) & " " & s_YYYY)
                    s_HTM_Table = s_HTM_Table.Replace("наименование_региона", STAT_Calc.Name_Reg(STAT.g_A_Reg, s_Cod))
                    s_HTM_Table = s_HTM_Table.Replace("код_региона", s_Cod)

                    s_File_SAVE = s_File_HTM.Substring(s_File_HTM.LastIndexOf("\") + 1)
                    Me.Text = s_File_SAVE

                    ' With template ...\A.HTM and base EXPORT\25_F1_2403.XLS, the saved name is
                    ' EXPORT\25_F1_2403 - A - <region name>.HTM.
                    s_File_SAVE = s_File_XLS.Replace(".XLS", " - " & s_File_SAVE)
                    s_File_SAVE = s_File_SAVE.Replace(".HTM", " - " & STAT_Calc.Name_Reg(STAT.g_A_Reg, s_Cod) & ".HTM")

                    STAT_Cod.A_AddS(a_List, s_File_SAVE)

                    Try
                        IO.File.WriteAllText(s_File_SAVE, s_HTM_Table, Encoding.Default)

                        ss = s_File_HTM.ToUpper
                        ' An upper-cased template path C:\T\A.HTM gives the companion folder
                        ' C:\T\A.files. When it exists, its files are copied into a folder with
                        ' the same suffix beside the saved file.
                        ss = ss.Substring(0, ss.Length - 3) & "files"
                        If Directory.Exists(ss) Then
                            s_Dir_Files = s_File_SAVE.Substring(0, s_File_SAVE.Length - 3) & "files"
                            Try
                                Directory.CreateDirectory(s_Dir_Files)
                            Catch exp As Exception
                                b_Err = True
                                MsgBox(exp.Message & vbNewLine & vbNewLine & s_Dir_Files, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Ошибка при создании директория !!!")
                            End Try

                            If b_Err = False Then
                                a_Inf = Directory.GetFiles(ss)
                                If a_Inf.Length > 0 Then
                                    For iSt = 0 To a_Inf.Length - 1
                                        ss = a_Inf(iSt)
                                        ' LastIndexOfAny keeps the leading separator, so appending
                                        ' it to s_Dir_Files gives the full target path. Existing
                                        ' files are overwritten.
                                        ss2 = s_Dir_Files & ss.Substring(ss.LastIndexOfAny("\/".ToCharArray))
                                        Try
                                            IO.File.Copy(ss, ss2, True)
                                        Catch exp As Exception
                                            b_Err = True
                                            MsgBox(exp.Message & vbNewLine & vbNewLine & ss, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Ошибка при копировании файла !!!")
                                        End Try

                                        If b_Err Then
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Catch exp As Exception
                        b_Err = True
                    End Try

                    ' Any failure to write or copy shows the saved file's path and stops
                    ' processing the remaining templates.
                    If b_Err Then
                        MsgBox(s_File_SAVE, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Ошибка при записи в файл !!!")
                        b_Err = True
                        Exit For
                    End If
                End If
            Next

            .Value = 0
        End With
        Me.Text = s_date

        ' A count different from i_All means some values found no placeholder, and the two counts
        ' are shown in the title.
        If i <> i_All Then
            MsgBox("Выгружены не все данные !!!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, i & " <> " & i_All)
        Else
            iHTM = MsgBox("Открыть файлы ?", MsgBoxStyle.OkCancel)
            ' MsgBox returns 1 when OK is pressed. Any other answer only lists the saved paths.
            If iHTM = 1 Then
                View_a_Inf(a_List)
            Else
                s_Text = ""
                For i = 0 To a_List.GetUpperBound(0)
                    s_Text = s_Text & vbNewLine & a_List(i)
                Next

                MsgBox(s_Text, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Информация выгружена !!!")
            End If
        End If

        Return b_Err

    End Function
End Class
