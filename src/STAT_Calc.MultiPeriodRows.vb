' Produces report output from rows of tabular data. Each row is an object array with a label at
' index 0 and values from index 2 on. DD_Del and DD_Del_ drop rows whose values are zero.
' Write_To_HTML and Write2_To_DOC write the remaining rows into an HTML table or into placeholders
' in a Word document. Calc2_MULTY_Y fills an Excel sheet with one block per year: F_StepY1 must
' run first, because it makes the template copy that each later F_Step_YI call pastes from.
' Functions that return Boolean use True to mean stop or failure, and the caller goes on only
' while the result is False.
Imports System.IO
Partial Module STAT_Calc

    Public Function F_Podr(o_DOC As Object) As Boolean ''название_региона
        Dim rzlt As Boolean = False
        Dim o_Podr As Object
        Const s_Name = "наименование_региона"
        ' The combo text is expected as "code - name". For "12 - North", everything after the
        ' first dash, trimmed, gives "North".
        Dim s_Otch_Per As String = STAT.Combo_Box.Text.Trim
        o_Podr = o_DOC.Range
        ' IndexOf > 0 also skips text whose dash is its first character, so nothing is replaced
        ' when no name precedes it.
        If s_Otch_Per.Length > 0 AndAlso s_Otch_Per.IndexOf("-") > 0 Then
            s_Otch_Per = s_Otch_Per.Substring(s_Otch_Per.IndexOf("-") + 1).Trim
            ' The replacement runs over the whole document range, so every occurrence of the
            ' s_Name placeholder gets the region name.
            F_Replace_(o_Podr, s_Name, s_Otch_Per)
        End If

        Return rzlt
    End Function

    Private Function DD_Del(s_File As String, ByRef a_DD() As Object) As Boolean
        Dim rzlt As Boolean = False
        ' Upper-casing lets the DEL marker match in any letter case.
        Dim s_File_DEL As String = File.ReadAllText(s_File).ToUpper
        Dim s_NN As String = ""
        Dim i_GY As Integer = 0

        ' The marker must start a line. Because the result must be greater than 0, a DEL on the
        ' very first line of the file is not found.
        i_GY = s_File_DEL.IndexOf(vbCrLf & "DEL")
        If i_GY > 0 Then
            ' Adding 5 skips the two line-break characters and the three letters of DEL, leaving
            ' only what follows the marker.
            s_File_DEL = s_File_DEL.Substring(i_GY + 5).Trim
            If s_File_DEL.Length = 0 Then
                i_GY = 0
            Else
                s_NN = NN_(s_File_DEL)
                ' Anything non-numeric, like an empty tail, becomes column 0, which DD_Del_ treats
                ' as summing every value column.
                If IsNumeric(s_NN) Then
                    i_GY = CInt(s_NN)
                Else
                    i_GY = 0
                End If
            End If
            ' DD_Del_ is called only when the marker was found; otherwise a_DD is left as it came
            ' in.
            DD_Del_(a_DD, i_GY)
        End If
        Return rzlt
    End Function

    Private Function DD_Del_(ByRef a_DD As Object(), i_GR_Del As Integer) As Boolean
        Dim rzlt As Boolean = False
        Dim i_Sum As Double = 0
        Dim a_DD_Out() As Object
        Dim a_Str_Dd_all As Object()
        Dim i_str As Integer
        Dim i_GR As Integer
        Dim s_Sum As String
        a_DD_Out = Nothing
        ' Seeds the row variable before the loop, so the all-removed branch below has a row array
        ' to reuse.
        a_Str_Dd_all = a_DD(0)


        For i_str = 0 To a_DD.GetUpperBound(0)
            a_Str_Dd_all = a_DD(i_str)
            i_Sum = 0
            ' With column 0, a row is kept when its numeric values from index 2 on add up to
            ' non-zero. For example, {"A", x, "5", "-5"} sums to 0 and is dropped. Non-numeric
            ' cells count as nothing.
            If i_GR_Del = 0 Then
                For i_GR = 2 To a_Str_Dd_all.GetUpperBound(0)
                    s_Sum = "" & a_Str_Dd_all(i_GR)
                    If IsNumeric(s_Sum) Then
                        i_Sum = i_Sum + CDbl(s_Sum)
                    End If
                Next i_GR
            Else
                ' Column n is read from element n + 1. For example, column 3 checks element 4, and
                ' any other value is ignored.
                s_Sum = "" & a_Str_Dd_all(i_GR_Del + 1)
                If IsNumeric(s_Sum) Then
                    i_Sum = CDbl(s_Sum)
                Else
                    i_Sum = 0
                End If
            End If
            If i_Sum <> 0 Then
                A_AddOO(a_DD_Out, a_Str_Dd_all)
            End If
        Next i_str
        ' When no row survives, the last row seen is overwritten in place with a message and blank
        ' cells. Since arrays are references, that row in the caller's original data changes too,
        ' and it becomes the only output row.
        If IsNothing(a_DD_Out) Then
            a_Str_Dd_all(0) = "ВСЕ ЗАПИСИ УДАЛЕНЫ !!!"
            For i_GR = 1 To a_Str_Dd_all.GetUpperBound(0)
                a_Str_Dd_all(i_GR) = ""
            Next i_GR
            A_AddOO(a_DD_Out, a_Str_Dd_all)
        End If
        ' Replaces the caller's array through ByRef, so later writers see only the kept rows.
        a_DD = a_DD_Out

        Return rzlt
    End Function

    Private Function Write_To_HTML(ByRef a_DD As Object(), i_Graf As Integer) As Boolean
        Dim rzlt As Boolean
        Dim i_str, i_Graf1 As Integer
        Dim s_Html, s_HTML_1, s_HTML_2 As String
        ' The EXPORT folder comes from the configuration. When that is empty, the current
        ' directory is used, and 1.HTM there is overwritten on every call.
        Dim s_Folder As String = F_Dir(STAT.g_A_CNF, "EXPORT")
        If s_Folder.Length = 0 Then s_Folder = Directory.GetCurrentDirectory
        Dim s_File As String = s_Folder & "\1.HTM"
        s_Html = ""


        s_HTML_1 = "<html" & vbCrLf & _
                "<body lang=RU style='tab-interval:35.4pt'>" & vbCrLf & _
                "<div class=Section1>" & vbCrLf & _
                "<table border=1 cellspacing=0 cellpadding=0 style='border-collapse:collapse;" & vbCrLf & _
                "border:none;mso-border-alt:solid windowtext .5pt;mso-padding-alt:0cm 5.4pt 0cm 5.4pt'>"

        s_Html = s_Html & s_HTML_1
        ' The first table row is a caption built from the month and year boxes.
        s_HTML_1 = "<tr> <td>" & STAT.Text_MM.Text & " " & STAT.Text_YYYY.Text & ". " & "</td> <tr>"
        s_Html = s_Html & s_HTML_1

        For i_str = 0 To a_DD.GetUpperBound(0)
            s_HTML_1 = "<tr>"
            s_Html = s_Html & s_HTML_1


            s_HTML_1 = "  <td width=222 valign=top style='width:159.5pt;border:solid windowtext .5pt;" & vbCrLf & _
                        "  padding:0cm 5.4pt 0cm 5.4pt'>" & vbCrLf & _
                        "<p class=MsoNormal><span lang=EN-US " & vbCrLf & _
                        "style='font-size:8.0pt;mso-bidi-font-size:12.0pt;mso-ansi-language:EN-US'>" & _
                        "1_1" & _
                        "<u2:p></u2:p></span></p>" & vbCrLf & _
                        "</td>"
            ' Replace swaps every "1_1" in the cell template, so the row label from element 0
            ' lands inside the span.
            s_HTML_1 = s_HTML_1.Replace("1_1", a_DD(i_str)(0))

            s_Html = s_Html & s_HTML_1

            ' i_Graf value cells follow the label. For example, i_Graf = 3 writes elements 2, 3
            ' and 4 of the row, so every row needs at least i_Graf + 2 elements.
            For i_Graf1 = 1 To i_Graf
                s_HTML_1 = "<td width=33 valign=top style='width:159.5pt;border:solid windowtext .5pt;" & _
                            "border-left:none;mso-border-left-alt:solid windowtext .5pt;padding:0cm 5.4pt 0cm 5.4pt'>" & _
                            "<p class=MsoNormal align=right style='text-align:right'>" & _
                            "<span lang=EN-US " & _
                            "style='font-size:8.0pt;mso-bidi-font-size:12.0pt;mso-ansi-language:EN-US'>" & _
                            "1_2" & _
                            "<u2:p></u2:p></span></p>" & _
                            "</td>"
                s_HTML_1 = s_HTML_1.Replace("1_2", a_DD(i_str)(i_Graf1 + 1))
                s_Html = s_Html & s_HTML_1
            Next

            s_HTML_1 = " </tr>"
            s_Html = s_Html & s_HTML_1
        Next
        s_HTML_2 = "</table>" & vbCrLf & _
                    "<p class=MsoNormal><u2:p></u2:p><![if !supportEmptyParas]>&nbsp;<![endif]><o:p></o:p></p>" & vbCrLf & _
                    "</div>" & vbCrLf & _
                    "</body>" & vbCrLf & _
                    "</html>"
        s_Html = s_Html & s_HTML_2
        ' Encoding.Default writes in the system's ANSI code page, not UTF-8. The file is then
        ' opened with IE_Navigate.
        File.WriteAllText(s_File, s_Html, System.Text.Encoding.Default)
        IE_Navigate(s_File)

        Return rzlt
    End Function

    Private Function Calc2_MULTY_Y(ByVal s_Txt As String, ByVal a_Reg As Object(), ByVal a_Form As Object(), ByVal a_Cnf As Object(), ByRef a_Str As Object(), ByRef a_Link As Object(), ByVal s_File_Pasp As String, s_Multy As String) As Boolean
        Dim rzlt As Boolean
        Dim i_cnt As Integer = 0
        Dim a_Cod_S As Object() = Nothing
        Dim a_Cod_S_Summa As Object()
        Dim o_Excel_Multy As Object = STAT.g_Excel
        Dim o_Wb_Multy As Object = Nothing
        Dim o_Ws_Multy As Object = Nothing
        Dim a_All As Object()
        Dim i_FindStep As String()
        Dim a_Find As String()
        Dim i_Str_FindStep As Integer()
        Dim o_Step1, o_Step2, o_Step1_Link, o_Step2_Link As Object
        Dim i_Row_End, i_Step, i_Year As Integer
        Dim s_Nazv As String = ""
        Dim a_Str_Step_y1 As Object()
        Dim a_Str_Step_y2 As Object()
        Dim a_DisableP() As Object = Nothing
        Dim a_Str_Step_Find As Object()
        Dim a_Str_F1 As Object()
        Dim a_Str_F2 As Object()
        Dim a_Link_F1 As Object()
        Dim a_Link_F2 As Object()
        Dim i_RowEnd_Link, i_Str_Step As Integer
        Dim s_File_XLS As String
        Dim s_File_XLS1 As String
        Dim s_YYYY As String
        s_File_XLS1 = ""
        a_Str_Step_y1 = Nothing
        a_Str_Step_y2 = Nothing
        a_Cod_S_Summa = Nothing

        o_Step1 = Nothing
        o_Step1_Link = Nothing
        o_Step2 = Nothing
        o_Step2_Link = Nothing
        a_All = Nothing
        a_DisableP = Nothing
        i_FindStep = Nothing
        a_Find = Nothing
        i_Str_FindStep = Nothing
        a_Str_Step_Find = Nothing
        a_Str_F1 = Nothing
        a_Str_F2 = Nothing
        a_Link_F1 = Nothing
        a_Link_F2 = Nothing

        s_YYYY = STAT.Text_YYYY.Text

        ' A bare "MULTY_Y" is treated as two years. For "MULTY_Y3", the number NN_Back reads from
        ' the end gives three steps.
        If s_Multy = "MULTY_Y" Then s_Multy = "MULTY_Y2"
        ' The workbook path is the passport file name minus its last three characters, plus XLS.
        ' For example, "form.TXT" becomes "form.XLS".
        s_File_XLS = Left(s_File_Pasp, s_File_Pasp.Length - 3) & "XLS"

        If File.Exists(s_File_XLS) Then
            ' s_File_XLS1 receives the copy's name, and only that copy is opened and later saved,
            ' so the source workbook is not written to.
            rzlt = Copy_TO_File1(s_File_XLS, s_File_XLS1)
            If Not rzlt Then
                rzlt = Open_XLS(s_File_XLS1, o_Excel_Multy, o_Wb_Multy, o_Ws_Multy)
            End If

            If Not rzlt Then
                If Left(s_Multy, 7) = "MULTY_Y" Then
                    i_Year = CInt(NN_Back(s_Multy))
                End If

                i_Str_Step = F_Row_Start(o_Ws_Multy, i_RowEnd_Link)

                rzlt = F__A_Str_All(a_Form, a_Str, a_Cod_S_Summa, a_Link, i_FindStep, a_Find)
                ' Unlike AndAlso, And evaluates V_Cod_Reg even when rzlt is already True.
                If Not rzlt And V_Cod_Reg(a_Str, a_Reg, i_cnt, a_DisableP) Then
                    ' A positive global region code overrides the code V_Cod_Reg chose.
                    If STAT.g_Cod_Reg > 0 Then
                        i_cnt = STAT.g_Cod_Reg
                    End If
                    F_Cod_S(STAT.g_a_Summ, a_Cod_S_Summa, i_cnt)
                    s_Nazv = Name_Reg(a_Reg, CStr(i_cnt))

                    If Not rzlt Then
                        For i_Step = 1 To i_Year
                            ' A local declared without an initializer inside a loop keeps its
                            ' value between passes in VB. So the 1 that F_StepY1 returns on the
                            ' first pass is what F_Step_YI and Calc2_Step_I get on later passes.
                            Dim i_Step_Row_End As Integer
                            If i_Step = 1 Then
                                i_Step_Row_End = F_StepY1(o_Ws_Multy, o_Step1, o_Step2, o_Step2_Link, i_Str_Step, i_RowEnd_Link, i_Row_End, "")

                            Else
                                F_Step_YI(o_Ws_Multy, o_Step1, o_Step2_Link, i_Step, i_Str_Step, i_RowEnd_Link, i_Step_Row_End, i_Row_End, "")
                            End If
                            ' The first failing year ends the loop. Years already written stay in
                            ' the sheet, but the workbook is not saved, because rzlt is True.
                            rzlt = Calc2_Step_I(s_Txt, i_Step_Row_End, a_Form, a_Cod_S, a_Reg, i_cnt)
                            If rzlt Then
                                Exit For
                            Else
                                ' Each year's results go into the block that the step just made,
                                ' with o_Step2_Link pointing at it.
                                Write2multy_XLS(o_Step2_Link, a_Cod_S, 1, s_Nazv)
                            End If
                        Next
                    End If
                End If

            End If
        Else
            MsgBox("Отсутствует файл" & vbCrLf & vbCrLf & s_File_XLS, MsgBoxStyle.Critical, "Запрос не выполняется !!!")
            rzlt = True
        End If


        If Not IsNothing(o_Step1) Then
            ' Clears the template copy that F_StepY1 placed to the right of the data, so the
            ' scratch cells do not stay in the sheet.
            o_Step1.clear()
        End If


        ' F_Step_YI counts the year box down once per step, so the year shown before the run is
        ' put back here.
        STAT.Text_YYYY.Text = s_YYYY
        If Not rzlt Then
            Wright_Rest(o_Ws_Multy, s_Nazv)
            If Not IsNothing(o_Wb_Multy) Then o_Wb_Multy.save()
        End If


        Return rzlt
    End Function

    Private Function F_StepY1(ByRef o_Sheet As Object, ByRef o_Range As Object, ByRef o_Range1 As Object, ByRef o_Range2 As Object, ByVal i_Row_Start As Integer, ByVal i_Col_End As Integer, ByRef i_Row_End As Integer, ByVal s_Reg As String) As Integer
        Dim rzlt As Boolean = False
        Dim i_Step_row As Integer
        Dim d_Step As Integer = 0
        Dim s_Start As String = "A" & CStr(i_Row_Start)
        ' The used range's row count is taken as the last row of the template block.
        o_Range1 = o_Sheet.usedrange
        i_Row_End = o_Range1.rows.count
        ' Chr(64 + n) is a column letter only for n from 1 to 26, so i_Col_End must not be more
        ' than 26.
        Dim s_End As String = Chr(64 + i_Col_End) & CStr(i_Row_End)

        o_Range1 = o_Sheet.range(s_Start, s_End)
        i_Step_row = 1
        s_Start = "A" & CStr(i_Row_Start)
        ' The template copy goes into the columns just past the data. For example, with
        ' i_Row_Start = 3, i_Col_End = 5 and 20 used rows, A3:E20 is copied to columns 6 through
        ' 10 of rows 3 to 20, named by F_Col_Name.
        s_Start = F_Col_Name(i_Col_End + 1) & CStr(i_Row_Start)
        s_End = F_Col_Name(2 * i_Col_End) & CStr(i_Row_End)

        o_Range = o_Sheet.range(s_Start, s_End)
        o_Range1.copy(o_Range)

        ' The first year's block is the original data area itself. Its top-left cell gets the
        ' year, or s_Reg when one is given.
        o_Range2 = o_Range1
        If s_Reg.Length = 0 Then
            o_Range1.rows(1).cells(1).value = STAT.Text_YYYY.Text
        Else
            o_Range1.rows(1).cells(1).value = s_Reg
        End If

        Return i_Step_row
    End Function

    Private Function F_Step_YI(ByRef o_Sheet As Object, ByRef o_Range As Object, ByRef o_Range2 As Object, ByVal i_Step As Integer, ByVal i_Row_Start As Integer, ByVal i_Col_End As Integer, ByVal i_Graf As Integer, ByVal i_Row_End As Integer, ByVal s_Reg As String) As Boolean
        Dim rzlt As Boolean = False
        ' Each block is h = i_Row_End - i_Row_Start + 1 rows high. With start 3 and end 12, step 2
        ' covers rows 13 to 22, and step 3 covers rows 23 to 32.
        Dim s_Start As String = "A" & CStr(i_Row_Start + (i_Row_End - i_Row_Start + 1) * (i_Step - 1))
        Dim s_End As String = Chr(64 + i_Col_End) & CStr(i_Row_Start + (i_Row_End - i_Row_Start + 1) * i_Step - 1)

        If s_Reg.Length = 0 Then
            ' Each step goes one year back from what the box shows now.
            STAT.Text_YYYY.Text = CStr(CInt(STAT.Text_YYYY.Text) - 1)
        End If
        o_Range2 = o_Sheet.range(s_Start, s_End)
        ' Pastes from the template copy and not from the previous block, so every year starts from
        ' the unfilled layout.
        o_Range.copy(o_Range2)
        If s_Reg.Length = 0 Then
            o_Range2.rows(1).cells(1).value = STAT.Text_YYYY.Text
        Else
            o_Range2.rows(1).cells(1).value = s_Reg
        End If

        Return rzlt
    End Function

    Private Function Write2_To_DOC(ByVal s_File As String, ByVal a_DD As Object(), ByVal s_Reg As String) As Boolean
        Dim rzlt As Boolean
        Dim i_str, i_stb As Integer
        Dim a_Str() As Object
        Dim s_Text_1 As String = ""
        Dim s_Text_2 As String = ""
        Dim s_Text_3 As String = ""
        a_Str = a_DD(0)
        ' i_Cnt is the number of rows, and i_Col is the top element index of the first row, which
        ' sets the column count for every row.
        Dim i_Cnt As Integer = a_DD.GetUpperBound(0) + 1
        Dim i_Col As Integer = a_Str.Length - 1

        Dim o_rng, o_Table, o_doc, o_DOCs, o_table1, o_Word, o_Find, o_rng_Reg, o_Replac As Object

        o_rng_Reg = Nothing
        o_rng = Nothing
        o_Table = Nothing
        o_doc = Nothing
        o_DOCs = Nothing
        o_table1 = Nothing
        o_Word = Nothing
        o_Find = Nothing
        o_Replac = Nothing

        o_Word = CreateObject("Word.Application")

        rzlt = Copy_DOC(s_File)
        If rzlt Then
            o_Word.Quit()
        Else
            o_Word.Visible = True
            o_doc = o_Word.Documents.Open(s_File)

            If o_doc.Tables.Count = 0 Then
                MsgBox("Документ не содержит таблицу !!!", MsgBoxStyle.Critical)
            Else
                F_Otch_Per(o_doc)
                F_Podr(o_doc)
                o_Table = o_doc.Range
                ' Placeholders read "1\row\column", with column = element index - 1. For example,
                ' a_DD(0)(2) replaces "1\1\1". Counting down replaces longer numbers first, so
                ' "1\1\12" is done before "1\1\1" could match its first characters.
                For i_stb = i_Cnt To 1 Step -1
                    For i_str = i_Col To 2 Step -1
                        s_Text_2 = "1\" & CStr(i_stb) & "\" & CStr(i_str - 1)
                        s_Text_3 = CStr(a_DD(i_stb - 1)(i_str))
                        o_Find = o_Table.Find
                        o_Find.ClearFormatting()
                        o_Find.Text = s_Text_2
                        o_Replac = o_Find.Replacement
                        o_Replac.ClearFormatting()
                        o_Replac.Text = s_Text_3
                        o_Replac = Nothing
                        ' In Word, a Replace value of 2 means replace all, so every occurrence of
                        ' the placeholder is filled.
                        o_Find.Execute(Replace:=2)
                        o_Find = Nothing
                    Next
                Next
                ' The document is saved in place, and Word is left open and visible for the user.
                o_doc.Save()
            End If
            Return rzlt
        End If

    End Function

End Module
