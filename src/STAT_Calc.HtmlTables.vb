' Turns row arrays into HTML table markup and checks imported report text against the form catalog
' and the reporting period. Row arrays (`a_DD`) hold a label in element 0 and values in later
' elements. They are merged into cell templates by placeholder replacement, either into a line
' array or into a whole page. Whole pages are always written as `1.HTM` in the directory `F_Dir`
' returns for EXPORT, or the current directory when that is empty. The month and year text boxes
' on `STAT` are shared state: the page title row and `V_Param`'s period check both read them.
' `Add_A_Formul` walks `a_Str` with the by-reference cursor `ii`, and `A_LinkPoz` is a linear
' lookup by key.
Imports System.IO

Partial Module STAT_Calc

    ''' <summary>
    ''' Builds table rows into `aa` from the templates in `a_txt`. Template 0 gets `s_Bok` replaced
    ''' by row element 0, and template J gets placeholder `1\1\J` replaced by row element J+1. The
    ''' result is `lError`, which nothing here sets, so it stays at its default False.
    ''' </summary>
    Private Function Write1_To_HTML1(ByRef aa() As Object, ByRef a_txt() As Object, _
                                                        ByRef a_DD() As Object, _
                                                        ByVal s_Bok As String, _
                                                        ByVal i_Graf_DD As Integer) As Boolean

        ' `aa` is reset to one empty slot whatever the caller passed. The first row overwrites
        ' `aa(0)` and later rows append, so the array never starts with a blank line. If `a_txt`
        ' is Nothing, `aa` stays one empty element.
        REDIM aa( 0 )
        '=====================================================================
        ' Сборник-заполнитель шаблонов
        '=====================================================================
        Dim lError As Boolean
        Dim i, i_Count, i_Blok As Integer
        Dim s_Stroka As String
        Dim lokProp As Boolean

        i = 0
        i_count = 0
        lokProp = False
        If Not IsNothing(a_txt) Then
            ' Выделение массива строки
            i_Blok = UBound(a_txt)
            ' Only templates 1..`i_Blok` are used, with `i_Blok` the smaller of `i_Graf_DD` and
            ' the last template index. Example: `a_txt` with UBound 5 and `i_Graf_DD` = 3 gives
            ' `i_Blok` = 3, so row elements 2 to 4 are written.
            i_Blok = IIf(i_Graf_DD < i_Blok, i_Graf_DD, i_Blok)
            For I = 0 To UBound(a_DD)
                ' Each row starts from a fresh copy of template 0, because `Replace` returns a new
                ' string and templates must keep their placeholders for the next row.
                s_Stroka = a_txt(0)
                ' Табл. Часть - A - 0
                s_Stroka = Replace(s_Stroka, s_Bok, a_DD(I)(0))
                ' `lokProp` is False only for the first row, which must write `aa(0)` instead of
                ' appending. The two branches also match placeholders differently.
                If lokProp Then
                    REDIM PRESERVE aa( UBound(aa) + 1)
                    aa( UBound(aa)) = "<tr>"
                    REDIM PRESERVE aa( UBound(aa) + 1)
                    aa( UBound(aa)) = s_Stroka
                    ' For rows after the first, the placeholder is matched anywhere in the cell
                    ' template. `Str(J)` carries a leading space for the sign, which `LTrim`
                    ' removes, so J = 2 looks for `1\1\2` and puts `a_DD(I)(3)` there.
                    For J = 1 To i_Blok
                        ' в MS_Word:
                        s_Stroka = a_txt(J)

                        ' в FireFox:
                        '<td width=98 style='width:73.5pt;padding:0cm 5.4pt 0cm 5.4pt'><p class=MsoNormal align=right style='text-align:right'><span
                        '        style='font-size:8.0pt;font-family:"Times New Roman","serif";mso-fareast-font-family:
                        '        "Times New Roman";mso-bidi-font-family:"Times New Roman";mso-ansi-language:RU'>1_2<o:p></o:p></span></p></td>
                        s_Stroka = Replace(s_Stroka, "1" + "\" + "1" + "\" + LTrim(Str(J)), a_DD(I)(J + 1))
                        REDIM PRESERVE aa( UBound(aa) + 1)
                        aa( UBound(aa)) = s_Stroka
                    Next
                    REDIM PRESERVE aa( UBound(aa) + 1)
                    aa( UBound(aa)) = "</tr>"
                Else

                    ' The first row reuses the slot made by the ReDim above, so `<tr>` lands at
                    ' index 0.
                    aa( 0 ) = "<tr>"
                    REDIM PRESERVE aa( UBound(aa) + 1)
                    aa( UBound(aa)) = s_Stroka
                    ' In the first row the placeholder must sit between `>` and `<`, so only
                    ' element text is replaced. J = 1 turns `>1\1\1<` into `>` & `a_DD(I)(2)` &
                    ' `<`.
                    For J = 1 To i_Blok
                        ' в MS_Word:
                        s_Stroka = a_txt(J)

                        ' в FireFox:
                        '<td width=98 style='width:73.5pt;padding:0cm 5.4pt 0cm 5.4pt'><p class=MsoNormal align=right style='text-align:right'><span
                        '        style='font-size:8.0pt;font-family:"Times New Roman","serif";mso-fareast-font-family:
                        '        "Times New Roman";mso-bidi-font-family:"Times New Roman";mso-ansi-language:RU'>1_2<o:p></o:p></span></p></td>
                        s_Stroka = Replace(s_Stroka, ">" + "1" + "\" + "1" + "\" + LTrim(Str(J)) + "<" _
                                                   , ">" & a_DD(I)(J + 1) & "<")
                        REDIM PRESERVE aa( UBound(aa) + 1)
                        aa( UBound(aa)) = s_Stroka
                    Next
                    REDIM PRESERVE aa( UBound(aa) + 1)
                    aa( UBound(aa)) = "</tr>"
                    ' From here on every row is appended after the ones already in `aa`.
                    lokProp = True

                End If
            Next
        End If
        Write1_To_HTML1 = lError
    End Function

    ''' <summary>
    ''' Writes `a_DD` as a full HTML page and opens it with `IE_Navigate`. The `s_File` argument is
    ''' ignored and replaced by `1.HTM` in the export directory. Returns True only when the write
    ''' fails; otherwise the result stays False.
    ''' </summary>
    Private Function Write_Html2_(ByVal s_File As String, ByVal a_DD() As Object, s_Reg As String) As Boolean

        Dim i, j As Integer
        Dim pr_Txt, a_Txt As String
        ' An empty result from `F_Dir` falls back to the process's current directory, so a file is
        ' always attempted somewhere.
        Dim a_Kat As String = F_Dir(STAT.g_A_CNF, "EXPORT")
        If a_Kat.Length = 0 Then a_Kat = Directory.GetCurrentDirectory()
        s_File = a_Kat & "\1.HTM"

        a_Txt = ""

        a_Txt = a_Txt & "<html
<body lang=RU style='tab-interval:35.4pt'>
<div class=Section1>
<table border=1 cellspacing=0 cellpadding=0 style='border-collapse:collapse;
border:none;mso-border-alt:solid windowtext .5pt;mso-padding-alt:0cm 5.4pt 0cm 5.4pt'>"


        ' The title row holds trimmed month and year from the form plus `s_Reg`, and is padded
        ' with empty cells below.
        pr_Txt = "<tr> <td>" & Trim(STAT.Text_MM.Text) &
                " " & Trim(STAT.Text_YYYY.Text) & " - " & s_Reg & "</td>"
        ' The column count comes from row 0 only. With `a_DD(0)` of UBound 5, J = 2..5 adds four
        ' empty cells, giving five header cells to match one label cell plus four value cells per
        ' data row.
        For j = 2 To a_DD(0).GetUpperBound(0)
            pr_Txt = pr_Txt & "<td></td>"
        Next
        a_Txt = a_Txt & pr_Txt & "</tr>"


        ' Every row is read with row 0's bounds, so each row must have at least as many elements
        ' as `a_DD(0)`.
        For i = 0 To a_DD.GetUpperBound(0)
            pr_Txt = "<tr>"
            a_Txt = a_Txt & pr_Txt
            pr_Txt = "  <td width=222 valign=top style='width:159.5pt;border:solid windowtext .5pt;
  padding:0cm 5.4pt 0cm 5.4pt'>
<p class=MsoNormal><span lang=EN-US 
style='font-size:8.0pt;mso-bidi-font-size:12.0pt;mso-ansi-language:EN-US'>1_1<u2:p></u2:p></span></p>
</td>"

            ' Element 0 becomes the left, label cell of the row.
            pr_Txt = Replace(pr_Txt, "1_1", a_DD(I)(0))
            a_Txt = a_Txt & pr_Txt
            ' Values start at element 2, so element 1 of each row never appears in the page.
            For J = 2 To a_DD(0).GetUpperBound(0)
                pr_Txt = "<td width=99 valign=top style='width:159.5pt;border:solid windowtext .5pt;border-left:none;mso-border-left-alt:solid windowtext .5pt;padding:0cm 5.4pt 0cm 5.4pt'><p class=MsoNormal align=right style='text-align:right'><span lang=EN-US style='font-size:8.0pt;mso-bidi-font-size:12.0pt;mso-ansi-language:EN-US'>1_2<u2:p></u2:p></span></p></td>"

                pr_Txt = Replace(pr_Txt, "1_2", a_DD(I)(J))
                a_Txt = a_Txt & pr_Txt
            Next

            pr_Txt = " </tr>"
            a_Txt = a_Txt & pr_Txt

        Next

        ' Closes the table and page. The trailing paragraph with conditional markup follows the
        ' Word-style HTML used in the cells.
        pr_Txt = "</table>
<p class=MsoNormal><u2:p></u2:p><![if !supportEmptyParas]>&nbsp;<![endif]><o:p></o:p></p>
</div>
</body>
</html>"
        a_Txt = a_Txt & pr_Txt

        Try
            ' Text is encoded with the platform's default encoding, and any existing `1.HTM` is
            ' overwritten.
            File.WriteAllText(s_File, a_Txt, System.Text.Encoding.Default)
        Catch ex As Exception
            ' On failure the file path is shown as the message text, True is returned and the
            ' browser step is skipped.
            MsgBox(s_File, MsgBoxStyle.Critical, "Ошибка при записи в файл !!!")
            Write_Html2_ = True
            Exit Function
        End Try

        ' `IE_Navigate` is reached only after a successful write.
        IE_Navigate(s_File)
        Exit Function

    End Function

    ''' <summary>
    ''' Reads formula lines after a DAT line, starting at `ii` + 1, and advances `ii`. The block
    ''' stops at the first line without `=` or with an unrecognised first character; `ii` is then
    ''' stepped back so it rests on the last consumed line. V lines go to `a_Formul_plus`; digit and
    ''' J lines go to `aAAA`. With no error, `aAAA` is appended to `a_Formul`. Returns True on
    ''' error.
    ''' </summary>
    Private Function Add_A_Formul(ByRef a_Form() As Object, _
                                       ByRef a_Str() As String, _
                                       ByRef a_Formul() As Object, _
                                       ByRef ii As Integer, _
                                       ByVal i_Len As Integer, _
                                       ByVal b_EmptyFormul As Boolean, _
                                       ByRef a_Link() As Object) As Boolean
        Dim NFG As Char
        Dim s_NFG, s_Txt As String
        Dim lok_First_Row, Not_calc As Boolean

        Not_calc = True
        lok_First_Row = True
        Dim lPPr As Boolean = False
        Dim lError As Boolean
        Dim aAAA() As Object = Nothing
        Dim a_Formul_plus() As Object = Nothing

        ' When `ii` already equals `i_Len`, no line can follow DAT, so the user is told and True
        ' is returned before reading anything.
        If ii = i_Len Then
            ' После DAT нет еще не одной формулы !!!
            MsgBox("После DAT не описана ни одна формула !!!", MsgBoxStyle.Critical, "ОШИБКА !!!")
            Return True
        End If

        ii = ii + 1
        While ii <= a_Str.GetUpperBound(0)
            s_Txt = a_Str(ii)
            ' A line without `=` ends the block, and `ii` goes back one so the caller continues
            ' from the line that ended it.
            If s_Txt.IndexOf("=") = -1 Then
                ii = ii - 1
                Exit While
            End If
            NFG = Left(s_Txt, 1)
            If NFG = "V" And Mid(s_Txt, 2) <> "V" Then
                s_NFG = Mid(s_Txt, 2)
                ' Here `s_NFG` is the line minus its leading V, and `lok_First_Row` is passed only
                ' on this path.
                lError = Add_A_Formul_I(s_NFG, a_Str, a_Formul_plus, ii, i_Len, lok_First_Row, lPPr)
                If lPPr Or lError Then Exit While
            ElseIf IsNumeric(NFG) Then
                lError = Add_A_Formul_I(s_Txt, a_Str, aAAA, ii, i_Len, Not_calc, lPPr)
                If lPPr Or lError Then Exit While

                ' `ii` is checked against the bound first, because `a_Str(ii)` past the end would
                ' throw.
                If ii <= a_Str.GetUpperBound(0) Then
                    If InStr(a_Str(ii), "NOT_CALC") > 0 Then
                        ii = ii + 1
                        ' The line after a NOT_CALC marker applies to the formula added last to
                        ' `aAAA`.
                        lError = Add_Not_Calc(a_Str, ii, lPPr, aAAA(aAAA.GetUpperBound(0)))
                        If lError Or lPPr Then Exit While
                    End If
                End If
            ElseIf NFG = "J" Then
                ' `Cycle_J` runs before the line is parsed, and `a_Str(ii)` is read again
                ' afterwards rather than reusing `s_Txt`.
                Cycle_J(a_Form, a_Link, a_Str, ii, i_Len)
                s_Txt = a_Str(ii)
                lError = Add_A_Formul_I(s_Txt, a_Str, aAAA, ii, i_Len, Not_calc, lPPr)

                If lPPr Or lError Then Exit While

            Else
                ' Any other first character ends the block. `ii` is stepped back unless it already
                ' ran past the array.
                If ii > a_Str.GetUpperBound(0) Then Exit While
                ii = ii - 1
                Exit While
            End If
        End While


        If Not lError Then
            ' `lok_First_Row` starts True and only the V-line call receives it, so `F_Podst_V`
            ' merges `a_Formul_plus` into `aAAA` only after that call has cleared it.
            If Not lok_First_Row Then
                lError = F_Podst_V(aAAA, a_Formul_plus)
            End If
            If Not lError Then A_AddOO(a_Formul, aAAA)

        End If

        Return lError
    End Function

    ''' <summary>
    ''' Checks an import record's form code, period, section and unit code, and returns the record
    ''' rebuilt as a `! 0000` header line plus its data lines. Any failed check appends a message
    ''' with `ss` to `a_Imp` through `AADD_A_Imp` and returns an empty string.
    ''' </summary>
    Private Function V_Param(a_Perecod() As Object, _
                            ByVal s_Txt As String, _
                                  ByVal ss As String, _
                                 ByVal s_FFF As String, _
                                 ByVal s_RR As String, _
                                 ByVal s_YY As String, _
                                 ByVal s_MM As String, _
                                 ByRef s_Cod As String, _
                                 ByRef a_Imp() As Object, _
                            ByVal a_Form() As Object, _
                            ByVal a_Reg() As Object) As String
        Dim i, j As Integer
        Dim s_rv, s As String
        Dim a_Data() As String = Nothing

        Dim a_Razd1() As String = Nothing


        Dim a_Form_Vid() As String = Nothing
        Dim a_Data_Razd() As String = Nothing
        Dim a_Data_v() As String = Nothing


        '===== Ошибки =====================================================
        Dim serr1 As String = "Недопустимое значение кода формы !!!"
        Dim serr1_1 As String = "Форма некаталогизирована для данного отчетного периода !!!"
        Dim serr2 As String = "Недопустимое значение отчетного периода !!!"
        Dim serr3 As String = "Недопустимое значение идентификатора раздела !!!"
        Dim serr5 As String = "Нечисловое значение кода подразделения !!!"
        Dim serr7 As String = "Недопустимое значение кода подразделения !!!"
        Dim serr9 As String = "Недопустимое число граф !!!"
        V_Param = ""

        Dim lError As Boolean
        Dim s36 As String


        '============= формируем список периодов ===========================================================================
        i = A_Scan(a_Form, CStr(s_FFF))
        If i = -1 Then
            AADD_A_Imp(a_Imp, serr1, ss)
        Else
            '============== 20201129 ==========================================================================================
            s36 = ""

            ' Every catalog entry for this form adds its base period, and sorting puts the
            ' earliest first.
            For I = 0 To a_Form.GetUpperBound(0)
                If a_Form(I)(i_FORM_COD) = s_FFF Then
                    AAdd_S(a_Form_Vid, a_Form(I)(i_FORM_BASE_PER))
                End If
            Next

            System.Array.Sort(a_Form_Vid)

            ' Two-digit years are compared as text: above "50" gives 19YY, anything else 20YY. So
            ' "98" becomes "1998" and "07" becomes "2007".
            If s_YY > "50" Then
                s = "19" & s_YY
            Else
                s = "20" & s_YY
            End If

            ' Periods are YYYYMM strings, so text comparison orders them. A period before the
            ' form's first base period is rejected.
            If s & s_MM < a_Form_Vid(0) Then
                AADD_A_Imp(a_Imp, serr1_1, ss)

            Else
                '===================================================================================================================================
                Dim ss1 As String = "00" & STAT.Text_MM.Text.Trim()
                ' The month from the form is left-padded to two digits. Month "3" and year "2021"
                ' give "202103", which the record must match exactly.
                ss1 = ss1.Substring(ss1.Length - 2)
                ss1 = STAT.Text_YYYY.Text.Trim() & ss1

                If s & s_MM <> ss1 Then
                    AADD_A_Imp(a_Imp, serr2, ss)

                Else
                    ' Scanning from the end picks the latest base period not after the report
                    ' period. Base periods 201901 and 202101 with period 202103 select 202101.
                    For I = a_Form_Vid.GetUpperBound(0) To 0 Step -1
                        If a_Form_Vid(I) <= s & s_MM Then
                            s36 = a_Form_Vid(I)
                            Exit For
                        End If
                    Next
                    Dim aa() As Object = Nothing
                    For I = 0 To a_Form.GetUpperBound(0)
                        If a_Form(I)(i_FORM_COD) = s_FFF And a_Form(I)(i_FORM_BASE_PER) = s36 Then
                            aa = a_Form(I)(i_FORM_RR)
                            Exit For
                        End If
                    Next


                    '================================================================ ====================================================================
                    i = A_Scan(aa, s_RR)
                    If i = -1 Then
                        AADD_A_Imp(a_Imp, serr3, ss)
                    Else

                        ' The matched section entry supplies a list in element 1 and the column
                        ' list in element 2, which sets the width check below.
                        a_Razd1 = aa(i)(1)
                        a_Data_Razd = aa(i)(2)
                        '==================================================================
                        ' 1) Код подразделения
                        If Is_Digit(s_Cod) Then
                            ' `CInt` drops leading zeros, so "007" becomes "7" before recoding
                            ' through `Pere_Cod`. The recoded value must be non-empty and listed
                            ' in `a_Reg`.
                            s_Cod = CInt(s_Cod).ToString()
                            s_Cod = Pere_Cod(a_Perecod, CStr(s_FFF), s_Cod)
                            If s_Cod.Length = 0 Or A_Scan(a_Reg, s_Cod) = -1 Then
                                AADD_A_Imp(a_Imp, serr7 & " ( " & s_Cod & " )", ss)
                                Exit Function
                            End If
                        Else
                            AADD_A_Imp(a_Imp, serr5, ss)
                            Exit Function
                        End If

                        V_Param = Nothing

                        ' A `0` directly after a line break is removed, so "X" CRLF "012 5"
                        ' becomes "X" CRLF "12 5". The first piece returned by `F_Str` is not
                        ' kept, and the added CRLF terminates the last line.
                        s_Txt = s_Txt.Replace(vbCrLf & "0", vbCrLf)
                        F_Str(s_Txt, vbCrLf, V_Param)
                        V_Param = V_Param & vbCrLf

                        s_rv = ""
                        While (True)
                            s_rv = F_Str(V_Param, vbCrLf, V_Param)
                            A_AddS(a_Data, s_rv)

                            a_Data_v = s_rv.Split(Chr(32))
                            ' Each line, split on spaces, must have one token more than
                            ' `a_Data_Razd` has entries. The first line that fails stops the loop
                            ' and clears the result.
                            If a_Data_v.GetUpperBound(0) <> a_Data_Razd.GetUpperBound(0) + 1 Then
                                ' 9) Нарушение структуры РАЗДЕЛА
                                ' Недопустимое число граф !!!
                                AADD_A_Imp(a_Imp, serr9, ss & " - " & s_rv)
                                lError = True
                                V_Param = ""
                                Exit While
                            End If
                            If V_Param.Length = 0 Then Exit While
                        End While

                        If Not lError Then

                            ' The rebuilt header uses the recoded unit code, not the code as
                            ' received.
                            V_Param = "! 0000 " & s_FFF & Chr(32) & s_RR & Chr(32) & _
                                    s_YY & Chr(32) & s_MM & Chr(32) & s_Cod & vbCrLf
                            For I = 0 To a_Data.GetUpperBound(0)
                                V_Param = V_Param & a_Data(I) & vbCrLf
                            Next

                        End If

                    End If
                    '=====================
                End If
            End If

        End If

    End Function

    ''' <summary>
    ''' Builds the same page as `Write_Html2_` without the section div and trailing paragraph, and
    ''' does not open it. The path is again fixed to `1.HTM` in the export directory. Returns True
    ''' only on a write error.
    ''' </summary>
    Private Function Write2_Html2_(ByVal s_File As String, ByVal a_DD() As Object, s_Reg As String) As Boolean

        Dim i, j As Integer
        Dim pr_Txt, a_Txt As String

        Dim a_Kat As String = F_Dir(STAT.g_A_CNF, "EXPORT")
        If a_Kat.Length = 0 Then a_Kat = Directory.GetCurrentDirectory()
        s_File = a_Kat & "\1.HTM"

        a_Txt = ""

        a_Txt = a_Txt & "<html
<body lang=RU style='tab-interval:35.4pt'>
<table border=1 cellspacing=0 cellpadding=0 style='border-collapse:collapse;
border:none;mso-border-alt:solid windowtext .5pt;mso-padding-alt:0cm 5.4pt 0cm 5.4pt'>"


        pr_Txt = "<tr> <td>" & Trim(STAT.Text_MM.Text) &
                " " & Trim(STAT.Text_YYYY.Text) & " - " & s_Reg & "</td>"
        For j = 2 To a_DD(0).GetUpperBound(0)
            pr_Txt = pr_Txt & "<td></td>"
        Next
        a_Txt = a_Txt & pr_Txt & "</tr>"


        For i = 0 To a_DD.GetUpperBound(0)
            pr_Txt = "<tr>"
            a_Txt = a_Txt & pr_Txt
            pr_Txt = "  <td width=222 valign=top style='width:159.5pt;border:solid windowtext .5pt;
  padding:0cm 5.4pt 0cm 5.4pt'>
<p class=MsoNormal><span lang=EN-US 
style='font-size:8.0pt;mso-bidi-font-size:12.0pt;mso-ansi-language:EN-US'>1_1<u2:p></u2:p></span></p>
</td>"

            pr_Txt = Replace(pr_Txt, "1_1", a_DD(I)(0))
            a_Txt = a_Txt & pr_Txt
            For J = 2 To a_DD(0).GetUpperBound(0)
                pr_Txt = "<td width=99 valign=top style='width:159.5pt;border:solid windowtext .5pt;border-left:none;mso-border-left-alt:solid windowtext .5pt;padding:0cm 5.4pt 0cm 5.4pt'><p class=MsoNormal align=right style='text-align:right'><span lang=EN-US style='font-size:8.0pt;mso-bidi-font-size:12.0pt;mso-ansi-language:EN-US'>1_2<u2:p></u2:p></span></p></td>"

                pr_Txt = Replace(pr_Txt, "1_2", a_DD(I)(J))
                a_Txt = a_Txt & pr_Txt
            Next

            pr_Txt = " </tr>"
            a_Txt = a_Txt & pr_Txt

        Next

        pr_Txt = "</table>
</body>
</html>"
        a_Txt = a_Txt & pr_Txt

        Try
            File.WriteAllText(s_File, a_Txt, System.Text.Encoding.Default)
        Catch ex As Exception
            MsgBox(s_File, MsgBoxStyle.Critical, "Ошибка при записи в файл !!!")
            Write2_Html2_ = True
        End Try

        Exit Function

    End Function

    ''' <summary>
    ''' Derives the document image path by replacing the last four characters of `s_File_Pasp` with
    ''' `.HTM`, so `PASP.TXT` becomes `PASP.HTM`. The code is looked up in `a_Reg` to get the name
    ''' in element 1, and the work goes to `Write_Paket_`. Returns True when the image is missing or
    ''' the code is unknown, otherwise `Write_Paket_`'s result.
    ''' </summary>
    Private Function Write_Paket(s_Dir_Exp As String, s_Cod As String, s_File_Pasp As String, _
                                 a_DD() As Object, a_Reg() As Object) As Boolean
        Dim s_File_Html, s_Doc, s_Reg As String
        Dim i_Reg As Integer

        ' Образ документа
        s_Doc = s_File_Pasp.Substring(0, s_File_Pasp.Length - 4)
        s_File_Html = s_Doc & ".HTM"

        If File.Exists(s_File_Html) Then
            i_Reg = A_Scan(a_Reg, s_Cod)
            If i_Reg = -1 Then
                MsgBox("Недействительное значение кода !!!", MsgBoxStyle.Critical, s_Cod)
                Return True
            End If
            s_Reg = a_Reg(i_Reg)(1)
            Write_Paket = Write_Paket_(s_Dir_Exp, s_File_Html, a_DD, s_Reg)
        Else
            MsgBox("Пакетная запись осуществляется только при наличии образа документа !!!", _
                                                     MsgBoxStyle.Critical, s_File_Html)
            Return True
        End If

    End Function

    ''' <summary>
    ''' Returns the index of the first entry whose element 0 equals `s_Link`, or -1 when `a_Link` is
    ''' Nothing or has no match.
    ''' </summary>
    Private Function A_LinkPoz(ByRef a_Link() As Object, s_Link As String) As Integer
        Dim bb As Boolean
        Dim i As Integer
        A_LinkPoz = -1
        If IsNothing(a_Link) Then Exit Function

        For i = 0 To a_Link.GetUpperBound(0)
            If s_Link = a_Link(i)(0) Then
                bb = True
                Exit For
            End If
        Next
        ' `bb` is needed because a loop that ends without a match leaves `i` at UBound + 1, not
        ' -1.
        If bb Then A_LinkPoz = i
    End Function


End Module
