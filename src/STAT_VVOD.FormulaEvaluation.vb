' Turns formula text for a data-entry form into computed values and checks what was entered.
' F_A_Calc splits the text into lines and resolves the link table, using a default link when none
' is declared. Calc_Vvod_ then groups the lines into STR blocks with F_A_Str_All, parses each
' block with F_A_Formul, and computes it with F_A_Calc_. F_A_Calc_I breaks a formula into
' reference elements, checking row ids through F_Id_Str and F_A_Str_Gr. DD_Recalc joins the
' element values back into one expression for Script_Eval, which has Excel evaluate it. Most
' functions return True on error.
Partial Public Class STAT_VVOD
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every cell of a_Old is compared with a_DD (two numbers by value: 4 equals 4,0), so a_DD needs
    ''' at least as many rows and columns.
    ''' All differences go into one message, numbered from 1: a_Old(0,2) is shown as стр.1 гр.3.
    ''' </summary>
    Private Function V_ReCalc(ByVal a_DD() As Object, ByVal a_Old As Object(,)) As Boolean
        Dim b_Ok As Boolean = True

        Dim s_Err As String = "Данные были изменены при перерасчете !!!" & vbNewLine

        Dim i_Str As Integer, i_Gr As Integer

        For i_Str = 0 To a_Old.GetUpperBound(0)
            For i_Gr = 0 To a_Old.GetUpperBound(1)
                ' a_DD is read as a jagged array (row, then cell) and a_Old as a 2-D array. When
                ' either value is not numeric, the two are compared with general Object inequality
                ' instead of as Double.
                If If(IsNumeric(a_Old(i_Str, i_Gr)) AndAlso IsNumeric(a_DD(i_Str)(i_Gr)), CDbl(a_Old(i_Str, i_Gr)) <> CDbl(a_DD(i_Str)(i_Gr)), a_Old(i_Str, i_Gr) <> a_DD(i_Str)(i_Gr)) Then
                    s_Err &= vbNewLine & _
                                "стр." & i_Str + 1 & " гр." & i_Gr + 1 & " = " & _
                                a_DD(i_Str)(i_Gr) & " ( было " & a_Old(i_Str, i_Gr) & " )"
                    b_Ok = False
                End If
            Next
        Next

        ' The message is shown once, after every cell has been checked, so it lists all
        ' differences together.
        If Not b_Ok Then MsgBox(s_Err, MsgBoxStyle.Critical, "ВНИМАНИЕ !!!")
    End Function

    Private Function F_A_Calc(ByRef a_DD() As Object, ByRef a_Calc() As Object, _
                              ByVal s_Txt_Pasp As String, ByVal s_YYYY As String, _
                              ByVal s_MM As String, ByVal s_FFF As String, _
                              ByVal s_RR As String, ByVal s_Poz_Base_Per As String, _
                              ByRef a_Form() As Object) As Boolean

        Dim a_Str() As String

        Dim a_Link_Fix() As String
        ' Holds N_LINK_FIX + 1 fields, enough for every N_LINK_* index filled below.
        ReDim a_Link_Fix(N_LINK_FIX)

        Dim a_Link()

        Del_All(s_Txt_Pasp).ToUpper()

        ' From here on the text is handled line by line; both the scan and the link parsing work
        ' on a_Str.
        Txt_Split(a_Str, s_Txt_Pasp, vbNewLine)

        ' Like every step here, True means an error, and it is passed straight back to the caller.
        F_A_Calc = Scan_A_Strings(a_Str)
        If F_A_Calc Then Return F_A_Calc

        ' One slot is enough before F_A_Link runs; F_A_Link may add more.
        ReDim a_Link(0)

        F_A_Calc = F_A_Link(a_Str, a_Link, s_YYYY, s_MM)
        If F_A_Calc Then Return F_A_Calc

        ' If no link was declared, the first field of the first entry is empty. It is then
        ' replaced by a link keyed "1" that is built from the caller's form, section, year, month
        ' and base period.
        If Len(a_Link(0)(0)) = 0 Then
            a_Link_Fix(N_LINK) = "1"
            a_Link_Fix(N_LINK_FFF) = s_FFF
            a_Link_Fix(N_LINK_RR) = s_RR
            a_Link_Fix(N_LINK_YEAR) = s_YYYY
            a_Link_Fix(N_LINK_MOUNTH) = s_MM
            a_Link_Fix(N_POZ_BASE_PER) = s_Poz_Base_Per
            a_Link(0) = a_Link_Fix
        End If


        Return Calc_Vvod_(a_DD, a_Calc, a_Str, a_Link)

    End Function

    Private Function Calc_Vvod_(ByRef a_DD() As Object, ByRef a_Calc() As Object, ByVal a_Str() As String, ByRef a_Link() As Object) As Boolean


        Dim a_Reg() As Integer

        Dim a_RR() As Int32
        Dim a_Last_Script() As Int32

        Dim a_Str_All()

        Dim a_Text_Formul() As String

        Dim a_i_Gr_Link(,) As Integer
        Dim a_N_Gr(,) As Integer
        Dim a_Last(,) As Integer

        Dim s() As String = {""}

        Dim a_Str_DD()

        ReDim a_Str_All(0)
        a_Str_All(0) = ""

        Dim a_Form()

        Dim a_I_DD()
        ReDim a_I_DD(0)
        a_I_DD(0) = ""

        Dim a_N_Str() As String = {""}

        Dim i_Str_Gr As Integer


        ' Groups lines into blocks, one per STR header; a_N_Str gets each block's identifier at
        ' the same index.
        Dim a_Err As Boolean = F_A_Str_All(a_Str, a_Str_All, a_N_Str)
        If a_Err Then Return a_Err

        ' Fixed scratch buffers of 100 entries (0 to 99), shared by every F_A_Formul call in the
        ' loop below.
        ReDim a_Text_Formul(99)
        ReDim a_Last_Script(99)
        ReDim a_Last(99, 3)
        ReDim a_N_Gr(99, 3)

        Dim i_Int As Integer, ii_Int_UB As Integer

        ii_Int_UB = UBound(a_Str_All)

        ReDim a_i_Gr_Link(999, 1)

        ReDim a_Str_DD(0)
        a_Str_DD(0) = ""

        Dim a_FF_left()

        ' First pass: each block is only parsed, and a parse error on any block stops everything
        ' before any value is computed.
        For i_Int = 0 To ii_Int_UB

            Dim a_Str_All_ As String() = a_Str_All(i_Int)

            a_Err = AS_Ins(a_Str_All_, "DAT", 0)
            ' The same a_i_Gr_Link array serves every block, so it is refilled before each parse.
            a_Err = AI_Fill(a_i_Gr_Link, 0, 1)

            ' Cleared so one block's parsed elements never carry over into the next.
            a_FF_left = Nothing

            a_Err = F_A_Formul(a_DD, a_Str_All_, a_FF_left, _
                                    i_Str_Gr, a_i_Gr_Link, a_N_Gr, a_Last, a_Reg, _
                                    a_Last_Script, a_Text_Formul, a_Link, s, a_RR)


            If a_Err Then Exit For

            ' a_Str_DD starts with a "" placeholder. The first result replaces it and later ones
            ' grow the array, so index i matches block i of a_Str_All.
            If VarType(a_Str_DD(0)) = VariantType.String Then
                a_Str_DD(0) = a_FF_left
                a_I_DD(0) = a_i_Gr_Link
            Else
                Dim i_UB As Integer = UBound(a_Str_DD) + 1
                ReDim Preserve a_Str_DD(i_UB)
                a_Str_DD(i_UB) = a_FF_left
                ReDim Preserve a_I_DD(i_UB)
                a_I_DD(i_UB) = a_i_Gr_Link
            End If
        Next

        ' Second pass: values are computed only when every block parsed. Each computed block is
        ' written back to its slot.
        If Not a_Err Then
            For i_Int = 0 To ii_Int_UB
                Dim a_Str_DD_()
                a_Str_DD_ = Nothing
                a_Str_DD_ = a_Str_DD(i_Int)
                Dim buff As Boolean = True
                a_Err = F_A_Calc_(a_DD, a_Str_DD_, a_Link, a_Form, i_Str_Gr, buff)
                If a_Err Then Exit For
                a_Str_DD(i_Int) = a_Str_DD_
            Next
            If a_Err Then Return a_Err

            ' a_Calc receives the computed blocks in the same order as the identifiers stored just
            ' below.
            a_Calc = a_Str_DD

            g_a_N_Str = a_N_Str

        End If

        Return a_Err
    End Function


    Private Function F_Id_Str(ByVal ss As String, ByVal s_Info As String, ByRef ii As Integer, ByVal a_Link() As Object, ByVal s_Link As String) As String

        F_Id_Str = ""

        ' InStr is 1-based: 0 means no backslash and 1 means an empty identifier, so both are
        ' rejected.
        Dim i_Int As Integer = InStr(ss, "\")

        If i_Int <= 1 Then
            MsgBox("Не выделен идентификатор строки !!!", MsgBoxStyle.Critical, s_Info)
            Return F_Id_Str
        End If

        ' Element 1 of the returned array is the highest row number allowed for the linked form
        ' section.
        Dim a_Int() As Integer = F_A_Str_Gr(a_Link, s_Link)

        ' Example: ss = "12\3" gives a backslash at 3, so the id is "12" and ii moves 3
        ' characters, onto the next backslash.
        F_Id_Str = Trim(ss.Substring(0, i_Int - 1))

        ' "I" is accepted without the numeric or range checks.
        If F_Id_Str = "I" Then
            ii += i_Int
        ElseIf Not IsNumeric(F_Id_Str) Then
            MsgBox("Нечисловое значение идентификатора строки ( " & F_Id_Str & " ) !!!", MsgBoxStyle.Critical, s_Info)
            F_Id_Str = ""
            Return F_Id_Str
        ElseIf CType(F_Id_Str, Integer) > a_Int(1) Then
            MsgBox("Значение идентификатора строки ( " & _
                   F_Id_Str & " ) больше допустимого ( " & _
                   a_Int(1) & " ) !!!", MsgBoxStyle.Critical, s_Info)
            F_Id_Str = ""
            Return F_Id_Str
        ElseIf CType(F_Id_Str, Integer) = 0 Then
            MsgBox(s_Info, MsgBoxStyle.Critical, "Значение идентификатора строки = 0 !!!")
            F_Id_Str = ""
            Return F_Id_Str
        Else
            ii += i_Int
        End If

    End Function

    Private Sub Data_DD_CellValidating(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles Data_DD.CellValidating
        ' Empty text passes both checks. Non-empty text that is not numeric cancels the edit and
        ' keeps the focus on the cell.
        If Not IsNumeric(e.FormattedValue) And Not IsNothing(e.FormattedValue) Then
            If e.FormattedValue.ToString().Length > 0 Then
                MsgBox("Нечисловое данное !!!", MsgBoxStyle.Critical, e.FormattedValue.ToString())
                e.Cancel = True
            End If
        ElseIf Not IsNothing(e.FormattedValue) AndAlso _
                    Data_DD.Rows(e.RowIndex).Cells(e.ColumnIndex).Style.BackColor = Color.Blue And _
                     Data_DD.Rows(e.RowIndex).Cells(e.ColumnIndex).Style.ForeColor = Color.Yellow And _
                     e.FormattedValue <> "0" Then
            ' A blue-on-yellow cell that gets any value other than "0" is turned red.
            Data_DD.Rows(e.RowIndex).Cells(e.ColumnIndex).Style.BackColor = Color.Red
        End If
    End Sub

    Private Function F_A_Str_All(ByVal a_Str() As String, ByRef a_Str_All() As Object, ByRef a_N_Str() As String) As Boolean

        Dim a_Str_Buff() As String = Nothing

        Dim s As String, s_Int As String


        Dim i_Int As Long, ii_Int_UB As Long

        ii_Int_UB = UBound(a_Str)

        Dim b_Calc As Boolean

        For i_Int = 0 To ii_Int_UB
            s_Int = a_Str(i_Int)

            ' A header must be longer than 3 characters and start with "STR" in any case. Shorter
            ' lines outside a block are skipped.
            If s_Int.Length <= 3 OrElse s_Int.ToUpper.Substring(0, 3) <> "STR" Then
                Continue For
            End If

            ' The rest after "STR", trimmed, is the block identifier; for example "STR 12" gives
            ' "12".
            s = Trim(Mid(s_Int, 4))

            If Len(s) = 0 Then
                MsgBox("Недействительное значение идентификатора строки формируемой таблицы -> " & s_Int)
                GoTo Err_
            End If

            b_Calc = False

            ' A header on the last line has no formula lines after it.
            If (i_Int = ii_Int_UB) Then
                MsgBox("Не выделен блок формул !!!")
                GoTo Err_
            End If

            i_Int += 1

            ReDim a_Str_Buff(0)

            a_Str_Buff(0) = ""

            Do
                s_Int = a_Str(i_Int)

                ' A line of 3 characters or fewer ends the current block, and the block is stored.
                If CBool(s_Int.Length > 3) Then

                    ' A new STR header ends the block. A header with no formula lines before it is
                    ' an error.
                    If CBool(s_Int.Substring(0, 3) = "STR") Then

                        If CBool(Len(a_Str_Buff(0)) = 0) Then
                            MsgBox("Не выделен блок формул !!!")
                            GoTo Err_

                        End If

                        If Len(a_Str_Buff(0)) = 0 Then
                            a_Str_Buff(0) = s_Int
                        End If

                        ' Stepping back one line lets the For increment land on this new header,
                        ' so it starts the next block.
                        i_Int -= 1

                        Add_Str_All(a_Str_All, a_N_Str, a_Str_Buff, s)

                        b_Calc = True

                        Exit Do

                    Else
                        If Len(a_Str_Buff(0)) = 0 Then
                            a_Str_Buff(0) = s_Int

                        Else
                            ReDim Preserve a_Str_Buff(UBound(a_Str_Buff) + 1)
                            a_Str_Buff(UBound(a_Str_Buff)) = s_Int
                        End If

                        i_Int += 1
                    End If

                    ' Past the last line, the block is stored here directly, which keeps the next
                    ' pass from reading beyond a_Str.
                    If i_Int > ii_Int_UB Then

                        If b_Calc Then Exit Do

                        If VarType(a_Str_All(0)) = VariantType.String Then


                            If s_Int.Substring(0, 1) = "J" Then
                                a_Str_All(0) = a_Str_Buff

                                a_N_Str(0) = s

                            Else
                                a_Str_All(0) = a_Str_Buff
                                a_N_Str(0) = s
                            End If
                        Else

                            ' Both arrays grow together so a block and its identifier keep the
                            ' same index.
                            ReDim Preserve a_Str_All(UBound(a_Str_All) + 1), a_N_Str(UBound(a_N_Str) + 1)

                            a_Str_All(UBound(a_Str_All)) = a_Str_Buff

                            a_N_Str(UBound(a_N_Str)) = s

                        End If

                        Exit Do
                    End If

                Else
                    Add_Str_All(a_Str_All, a_N_Str, a_Str_Buff, s)
                    Exit Do
                End If

            Loop

        Next

        ' If a_Str_All still holds its "" placeholder, no block was stored, which is an error.
        If VarType(a_Str_All(0)) = VariantType.String Then
            If IsNothing(a_Str_Buff) Then
                GoTo Err_
            ElseIf Len(a_Str_Buff(0)) = 0 Then
                GoTo Err_
            End If
        End If

        Return False

Err_:
        Return True

    End Function

    Private Sub Menu_TestDD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_TestDD.Click

        Dim i_Str As Integer, i_Gr As Integer
        Dim ss As String, ss_ As String, ss_Cell As String
        Dim b_Err As Boolean
        ss = Me.Text

        ss_ = ""

        F_Str(ss, "раздел", ss_)

        ss_ = ss_.Trim()

        ss_ = NN_(ss_)

        With Data_DD
            For i_Str = 0 To .RowCount - 1
                For i_Gr = 0 To .ColumnCount - 1

                    ' & binds more loosely than +, so row and column are added first. With prefix
                    ' "2", row index 2 and column index 3, the expected text is "234".
                    ss = ss_ & i_Str + 1 & i_Gr + 1

                    ' An empty cell compares as "" and is reported like any other mismatch.
                    ss_Cell = ("" & .Rows(i_Str).Cells(i_Gr).Value).Trim()

                    ' Checking stops at the first mismatch, and that cell is marked red.
                    If ss <> ss_Cell Then
                        MsgBox("Ошибка в данных тестовой загрузки !!!", MsgBoxStyle.Critical, "Должно = " & ss)
                        .Rows(i_Str).Cells(i_Gr).Style.BackColor = Color.Red
                        b_Err = True
                        GoTo Err_
                    End If
                Next
            Next
        End With
Err_:
        ' The form closes only when every cell matched.
        If Not b_Err Then Me.Close()

    End Sub

    Private Function F_A_Str_Gr(ByVal a_Link() As Object, ByVal s_Link As String) As Integer()

        Dim s_Form, s_RR, s_Mounth As String
        Dim i_Link As Integer

        Dim i_RR As Integer, a_RR() As Object
        Dim a_Form() As String

        Dim i_Int As Integer

        ' AA_Scan gives a 1-based position, so 1 is subtracted to get the index.
        i_RR = AA_Scan(a_Link, s_Link, 0) - 1

        s_Form = a_Link(i_RR)(N_LINK_FFF)
        s_RR = a_Link(i_RR)(N_LINK_RR)

        ' Collects the base periods of every form version with this form code.
        For i_Int = 0 To WindowsApplication1.STAT.g_A_Form.GetUpperBound(0)
            If s_Form = WindowsApplication1.STAT.g_A_Form(i_Int)(WindowsApplication1.STAT.i_FORM_COD) Then
                s_Mounth = WindowsApplication1.STAT.g_A_Form(i_Int)(WindowsApplication1.STAT.i_FORM_BASE_PER)
                AAdd_S(a_Form, s_Mounth)
            End If
        Next

        Array.Sort(a_Form)

        ' The year and month are joined and compared as strings. The last sorted period not later
        ' than them is chosen; if none qualifies, i_Link stays 0 and the earliest period is used.
        For i_Int = 0 To a_Form.GetUpperBound(0)
            If a_Link(i_RR)(N_LINK_YEAR) & a_Link(i_RR)(N_LINK_MOUNTH) >= a_Form(i_Int) Then
                i_Link = i_Int
            End If
        Next

        s_Mounth = a_Form(i_Link)

        For i_Int = 0 To WindowsApplication1.STAT.g_A_Form.GetUpperBound(0)
            If s_Form = WindowsApplication1.STAT.g_A_Form(i_Int)(WindowsApplication1.STAT.i_FORM_COD) And _
                        s_Mounth = WindowsApplication1.STAT.g_A_Form(i_Int)(WindowsApplication1.STAT.i_FORM_BASE_PER) Then

                a_RR = WindowsApplication1.STAT.g_A_Form(i_Int)(WindowsApplication1.STAT.i_FORM_RR)
                Exit For
            End If
        Next

        ' The section number is 1-based, so section s_RR is read at index s_RR - 1.
        F_A_Str_Gr = a_RR(CInt(s_RR) - 1)

    End Function


    Private Function DD_Recalc(ByRef a_DD() As Object, ByVal a_Formul() As Object, _
                    ByVal s_Cod As String, ByVal s_Dir As String, _
                    ByVal i_Str As Integer, ByVal i_Gr As Integer, _
                    ByRef b_Err As Boolean) As String
        Dim b_Empty As Boolean

        ' With no elements, the result stays "0".
        DD_Recalc = "0"

        Dim i_Int As Integer

        Dim s_Script As String = ""

        If Not IsNothing(a_Formul) Then

            ' Builds one expression from each element's left text and its value. For example,
            ' lefts "(" and "+", values "5" and "3", and a tail ")*2" give "(5+3)*2".
            For i_Int = 0 To UBound(a_Formul)
                s_Script &= a_Formul(i_Int)(N_DD_LEFT)
                DD_Recalc = F_DD_(a_DD, a_Formul(i_Int), s_Cod, i_Str, i_Gr, s_Dir)
                ' "-" from F_DD_ marks an empty value, and "" marks an error; either one stops the
                ' loop.
                If DD_Recalc = "-" Then
                    b_Empty = True
                    Exit For
                ElseIf DD_Recalc = "" Then
                    b_Err = True
                    Exit For
                Else
                    s_Script &= DD_Recalc
                    If i_Int = UBound(a_Formul) Then
                        s_Script &= a_Formul(i_Int)(N_DD_ELEMENT)
                    End If
                End If
            Next

            ' Evaluated only when every element gave a value. The result is "" on an evaluation
            ' error and "-" when any element was empty.
            If Not b_Err And Not b_Empty Then
                b_Err = Script_Eval(a_DD, s_Script, DD_Recalc)
                If b_Err Then DD_Recalc = ""
            ElseIf b_Empty Then
                DD_Recalc = "-"
            End If


        End If

    End Function

    Private Function Script_Eval(ByRef a_DD() As Object, ByVal s_Formul As String, ByRef s_Res As String) As Boolean

        ' V_IF runs first; a True result ends the function with an error and nothing evaluated.
        Script_Eval = V_IF(s_Formul)
        If Script_Eval Then Exit Function

        ' Dots are replaced by commas before evaluation.
        s_Formul = s_Formul.Replace(".", ",")

        ' Expressions with SUMM_S( or SUMM_G( go through Mod_Formul_Summ first, and its True
        ' result is passed back as an error.
        If s_Formul.IndexOf("SUMM_S(") >= 0 Or _
                        s_Formul.IndexOf("SUMM_G(") >= 0 Then

            Script_Eval = WindowsApplication1.Stat_LoadDD.Mod_Formul_Summ(s_Formul, a_DD)
            If Script_Eval Then Exit Function

        End If

        ' Excel returns the result, which is stored as a string in s_Res.
        s_Res = WindowsApplication1.STAT.g_Excel.Evaluate(s_Formul)

        ' These two numeric results are treated as a failed calculation: the formula is shown and
        ' True is returned.
        If s_Res = "-2146826281" Or _
                  s_Res = "-2146826273" Then
            MsgBox(s_Formul, MsgBoxStyle.Critical, "Ошибка вычисления !!!")
            Return True
        End If


    End Function


    Private Function F_A_Calc_I(ByRef a_DD() As Object, ByRef aa() As Object, ByVal a_reg() As Object, ByVal a_Link() As Object, ByVal b_Vvod As Boolean) As Boolean

        Dim a_FF(N_DD_ELEMENT) As String, a_FF_left() As Object

        Dim b_First As Boolean = True

        Dim b_Cod As Boolean


        Dim c As Char

        Dim i_Len As Integer

        Dim s_left As String = ""

        Dim s_rezerv As String
        Dim s_Form As String
        Dim s_Sub As String

        Dim s_Str As String
        Dim s_Idx As String

        Dim ss As String = aa(1)

        ' A formula with no reference gets key\1\1 added once and subtracted once, using the first
        ' link's key. For example, "5" becomes "5 + K\1\1 - K\1\1", so there is always at least
        ' one element.
        If ss.IndexOf("\") = -1 Then
            ss = ss & " + " & a_Link(0)(0) & "\1\1 - " + a_Link(0)(0) & "\1\1"
        End If

        i_Len = Len(ss)

        Dim i_Link As Integer, i_Int As Integer, ii_Int As Integer

        ' Characters before each backslash build up as left text. At each backslash, the helpers
        ' read the link, row, column, code and trailing text, and move i_Int past what they used.
        For i_Int = 1 To i_Len
            c = Mid(ss, i_Int, 1)
            If c = "\" Then

                b_Cod = True


                s_Form = F_S_Link(i_Int, ss, ii_Int)

                If s_Form = "" Then
                    MsgBox("Не выделена ссылка на форму-раздел-дату -> " & ss, MsgBoxStyle.Critical)
                    GoTo Err_
                End If


                ' AA_Scan returns 0 when the key is not in the link table.
                i_Link = AA_Scan(a_Link, s_Form, 0)

                If i_Link = 0 Then
                    MsgBox("Не действительна ссылка на форму-раздел-дату -> " & ss, MsgBoxStyle.Critical)
                    GoTo Err_
                End If

                s_left = Mod_S_Left(s_left)

                s_Str = F_Id_Str(Mid(ss, i_Int + 1), ss, i_Int, a_Link, s_Form)

                If s_Str = "" Then GoTo Err_

                s_Idx = F_Id_Gr(Mid(ss, i_Int + 1), ss, i_Int, a_Link, s_Form)

                If s_Idx = "" Then GoTo Err_


                If Mid(ss, i_Int + 1).Length > 0 Then
                    s_rezerv = F_Cod_Reg(a_reg, Mid(ss, i_Int + 1), ss, i_Int)
                Else
                    s_rezerv = ""
                End If

                ' F_Cod_Reg returns "0" to signal an invalid code.
                If s_rezerv = "0" Then GoTo Err_

                If Mid(ss, i_Int + 1).Length > 0 Then
                    s_Sub = F_I_Sub(Mid(ss, i_Int + 1), ss, i_Int)
                Else
                    s_Sub = ""
                End If

                ' Converts the 1-based AA_Scan position into an index into a_Link.
                i_Link -= 1


                ReDim a_FF(N_DD_ELEMENT)

                a_FF(N_DD_LEFT) = s_left

                ' In input mode, the link keyed "1" gets an empty form code.
                If b_Vvod And s_Form = "1" Then
                    a_FF(N_DD_FFF) = ""
                Else
                    a_FF(N_DD_FFF) = a_Link(i_Link)(N_LINK_FFF)
                End If

                a_FF(N_DD_RR) = a_Link(i_Link)(N_LINK_RR)
                a_FF(N_DD_YEAR) = a_Link(i_Link)(N_LINK_YEAR)
                a_FF(N_DD_MOUNTH) = a_Link(i_Link)(N_LINK_MOUNTH)

                a_FF(N_DD_COD) = s_rezerv
                a_FF(N_DD_STR) = s_Str
                a_FF(N_DD_GR) = s_Idx
                a_FF(N_DD_ELEMENT) = s_Sub


                If b_First Then
                    ReDim a_FF_left(0)
                    a_FF_left(0) = a_FF
                    b_First = False
                Else
                    ReDim Preserve a_FF_left(UBound(a_FF_left) + 1)
                    a_FF_left(UBound(a_FF_left)) = a_FF
                End If

                s_left = ""


                b_Cod = False


                ' Trailing text with no further backslash is the end of the formula, so parsing
                ' stops here.
                If s_Sub.Length > 0 And s_Sub.IndexOf("\") = -1 Then
                    GoTo Ok_
                End If

            Else
                s_left &= c
            End If
        Next


Ok_:
        ' The formula text in aa(1) is replaced by the list of parsed elements that DD_Recalc
        ' later rebuilds into an expression.
        aa(1) = a_FF_left

        Return False

Err_:
        Return True

    End Function

End Class
