' Lets the user pick a form code, a section number and a column number, then fills a grid with one
' cell per register entry and row of that section. On load, F_ComboFFF scans STAT.g_A_Form for
' forms whose base period is not after the selected year and month, and fills Combo_FFF.
' Button_Load_Click checks the section and column against the limits from STAT_Cod.VV_A_RR and
' then calls Load_GR. Load_GR reads the row captions and window title from a per-section text file
' and calls DD_GR for each cell. DD_GR reads one data file per register code and section and takes
' the value from the line whose leading number equals the row index plus one.
Option Compare Binary
Option Explicit On
Public Class Form_vv_1_gr
    '  ------------------------
    '  форма  - table-грид
    '  форма  - раздел и графа
    '  ------------------------
    '
    Public s_BasePer As String = ""
    '
    Private Sub Form_vv_1_gr_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        '
        With Data_Grid
            ' The grid is hidden and emptied until a Load click fills it.
            .Visible = False
            .Rows.Clear()
            .ColumnCount = 0
        End With
        ' Without a numeric month the combo is not filled at all.
        If IsNumeric(STAT.Text_MM.Text) Then F_ComboFFF(STAT.g_A_Form, STAT.Text_YYYY.Text, STAT_Cod.N_Char(CType(STAT.Text_MM.Text, Integer)))
    End Sub
    '
    Public Function F_ComboFFF(ByVal a_Form() As Object, _
                               ByVal s_YYYY As String, _
                               ByVal s_MM As String) As Boolean
        '  -------------
        '  интерфейс вып
        '  -------------
        Dim b_Rez As Boolean = False
        Dim i_iF As Integer
        Dim i_kolF As Integer
        Dim Ar, Ar_FF As String()
        Dim Ar1 As String()
        Dim s_FFF, s_Base_Per As String
        Dim s_Name_FFF As String = ""
        Dim i_MM As Integer
        '
        s_FFF = ""
        s_Base_Per = ""
        Ar1 = Nothing
        Ar = Nothing
        Ar_FF = Nothing
        ' The conversion throws if s_MM is not an integer string.
        i_MM = CType(s_MM, Integer)
        '
        For i_iF = 0 To a_Form.GetUpperBound(0)
            ' These are string comparisons, so they match calendar order only for fixed-width
            ' digit text: "202403" <= "2024" & "05" is True. And does not short-circuit, so the
            ' period comparison runs even when the year is not four characters.
            If s_YYYY.Length = 4 And _
               a_Form(i_iF)(STAT.i_FORM_BASE_PER) <= s_YYYY & s_MM Then
                s_FFF = CType(a_Form(i_iF)(STAT.i_FORM_COD), String)
                If STAT_Cod.Is_Not_Stop(s_FFF, CType(a_Form(i_iF)(STAT.i_FORM_BASE_PER), String)) Then
                    If STAT_Cod.A_ScanS(Ar_FF, s_FFF) = -1 Then
                        '
                        Ar = Nothing
                        ' Every base period of the same code that is not after the selected month
                        ' is gathered. After an ascending sort, the last one is the latest: with
                        ' "202201", "202301" and selection "202305", the result is "202301".
                        For i_kolF = 0 To a_Form.GetUpperBound(0)
                            If a_Form(i_kolF)(STAT.i_FORM_COD) = s_FFF And _
                                a_Form(i_kolF)(STAT.i_FORM_BASE_PER) <= s_YYYY & s_MM Then
                                STAT_Cod.A_AddS(Ar, CType(a_Form(i_kolF)(STAT.i_FORM_BASE_PER), String))
                            End If
                        Next i_kolF
                        If Not IsNothing(Ar) Then
                            Array.Sort(Ar)
                            s_Base_Per = Ar(Ar.Length - 1)
                            '
                            STAT_Cod.In_Period_VV(Ar1, s_FFF, s_Base_Per, i_MM, CType(a_Form(i_iF)(STAT.i_FORM_NAME), String))
                        End If
                    End If
                End If
            End If
        Next i_iF
        '
        With Combo_FFF
            .Items.Clear()
            '
            If IsNothing(Ar1) Then
                ' The function returns True only when no entry was collected.
                b_Rez = True
            Else
                Array.Sort(Ar1)
                For i_iF = 0 To Ar1.GetUpperBound(0)
                    .Items.Add(Ar1(i_iF))
                Next i_iF
            End If
        End With
        '
        Return b_Rez
    End Function
    '
    Private Sub Combo_FFF_TextChanged(sender As Object, e As EventArgs) Handles Combo_FFF.TextChanged
        Dim b_Rez As Boolean = False
        Dim i_iCnt As Integer
        Dim s As String = ""
        '
        i_iCnt = 0
        ' A typed code such as "123" is matched against items starting with "123 -", and the full
        ' item text replaces it. Assigning Text raises this handler again with that full text.
        s = Combo_FFF.Text.Trim
        i_iCnt = Combo_FFF.FindString(s & " -")
        If i_iCnt = -1 Then
            i_iCnt = Combo_FFF.FindStringExact(s)
        Else
            Combo_FFF.Text = Combo_FFF.Items(i_iCnt).ToString
        End If
    End Sub

    Private Sub Button_Load_Click(sender As Object, e As EventArgs) Handles Button_Load.Click
        ' ---------------
        '  variable block 
        ' ---------------

        Dim i_ks As Integer = 0
        Dim s_FFF As String = Combo_FFF.Text
        Dim s_Name_FFF As String = ""
        '
        Dim s_dop, s_YY, s_MM As String
        '
        Dim r_Form() As Object
        Dim r_Reg() As Integer

        s_dop = STAT.Text_YYYY.Text
        If s_dop.Length >= 4 Then s_YY = s_dop.Substring(2, 2) Else s_YY = ""
        ' The month goes through N_Char, the same as on load, so the file paths below use the same
        ' month text.
        If IsNumeric(STAT.Text_MM.Text) Then s_MM = STAT_Cod.N_Char(CType(STAT.Text_MM.Text, Integer)) Else s_MM = ""
        r_Form = Nothing
        r_Reg = Nothing
        '
        If IsNothing(s_FFF) Then Exit Sub
        ' Whatever F_Str returns must, once trimmed, be exactly three digits. For example, "123 "
        ' passes as "123".
        s_FFF = CType(STAT_Cod.F_Str(s_FFF, "-", s_Name_FFF), String)
        If s_FFF.Length = 0 Then Exit Sub
        s_FFF = s_FFF.Trim
        ' These numeric checks guard every later CType to Integer. They also guard the year
        ' Substring in DD_GR.
        If s_FFF.Length = 3 AndAlso _
            (IsNumeric(s_FFF) And _
             IsNumeric(STAT.Text_YYYY.Text) And _
             s_dop.Length >= 4 And _
             IsNumeric(STAT.Text_MM.Text) And _
             IsNumeric(Text_RR.Text) And _
             IsNumeric(Text_GR.Text)) Then
            ' s_BasePer is the form-level field. Load_GR needs it to be at least six characters
            ' long for its Substring calls.
            STAT_Cod.Found_BasePer(STAT.g_A_Form, s_dop, s_MM, s_FFF, s_BasePer)
            STAT_Cod.VV_A_RR(r_Form, STAT.g_A_Form, s_FFF, s_BasePer)
            ' The section text goes through Integer and back to text, so "02" is looked up as "2".
            i_ks = STAT_Cod.A_Scan1(r_Form, CStr(CType(Text_RR.Text, Integer)))
            ' ---------------------------------------------
            If i_ks = -1 Then
                MsgBox("Недопустимое значение номера раздела !!!", _
                  MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, _
                  "Максимальное значение = " & CStr(r_Form.GetUpperBound(0) + 1))
                '
                Text_RR.Focus()
            Else
                ' Element 1 of the section entry is passed as the row count. Element 2 is both the
                ' column limit checked here and the i_Gr argument of Load_GR.
                r_Reg = CType(r_Form(i_ks), Integer())
                If CType(Text_GR.Text, Integer) > r_Reg(2) Then
                    MsgBox("Недопустимое значение номера графы !!!", _
                       MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, _
                         "Максимальное значение = " & CStr(r_Reg(2)))
                    '
                    Text_GR.Focus()
                Else
                    Load_GR(s_FFF, s_BasePer, _
                            CType(Text_RR.Text, Integer), _
                            CType(Text_GR.Text, Integer), _
                            r_Reg(1), _
                            r_Reg(2))
                End If
                '
            End If
        End If
    End Sub
    '
    Private Function Load_GR(ByVal s_FFF As String, _
            ByVal s_BasePer As String, _
            ByVal i_RR As Integer, _
            ByVal i_NN As Integer, _
            ByVal i_Str As Integer, _
            ByVal i_Gr As Integer) As Boolean
        Dim b_Rez As Boolean = False
        Dim i_Reg, i_Str1 As Integer
        Dim s_dop As String = ""
        Dim A_Reg As String()
        Dim A_Form() As Object
        Dim ColName As DataGridViewTextBoxColumn = Nothing
        Dim newRow As DataGridViewRow = Nothing
        Dim s_FName As String
        '
        A_Reg = Nothing
        ' One grid column is made for each entry of STAT.g_A_Reg. Element 1 gives the header, and
        ' DD_GR uses element 0 as the data file name.
        A_Form = STAT.g_A_Reg
        '
        s_FName = STAT.g_Dir_Form & "\" & _
                  s_BasePer.Substring(0, 4) & "_" & _
                    s_BasePer.Substring(4, 2) & "." & _
                       s_FFF & "\" & _
                           s_FFF & "_" & _
                             s_BasePer.Substring(2, 4) & "." & _
                                  STAT_Cod.N_Char(i_RR) & ".TXT"
        '
        If System.IO.File.Exists(s_FName) Then
            ' The path built above, for base period "202301" and code "123", is
            ' g_Dir_Form\2023_01.123\123_2301.<N_Char of the section>.TXT. If the file is missing,
            ' the title is left as it was and the rows are headed by their index.
            s_dop = System.IO.File.ReadAllText(s_FName, System.Text.Encoding.Default)
            STAT_Cod.Del_All(s_dop)
            STAT_Cod.Txt_Split(A_Reg, s_dop, vbCrLf)
            If IsNothing(A_Reg) Then
                Text = "ГРАФА " & CStr(i_NN)
            Else
                ' Column i_NN takes caption line i_NN - 1, so column 3 uses the third line. A
                ' column past the last line gets only the number.
                If i_NN <= A_Reg.Length Then
                    Text = "ГРАФА " & CStr(i_NN) & " - " & A_Reg(i_NN - 1)
                Else
                    Text = "ГРАФА " & CStr(i_NN)
                End If
            End If
        End If
        '
        With Data_Grid
            .Visible = False
            .Rows.Clear()
            .ColumnCount = 0
            ' -------------------
            ' заголовки  граф
            ' -------------------
            For i_Reg = 0 To A_Form.GetUpperBound(0)
                ColName = New DataGridViewTextBoxColumn
                ColName.HeaderText = CStr(A_Form(i_Reg)(1))
                ColName.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                .Columns.Add(ColName)
            Next i_Reg
            '
            .Visible = True
            ' -------------------
            ' заполнение строк
            ' -------------------
            Progress_Bar.Minimum = 0
            ' The bar runs from 0 to i_Str - 1 during the fill and is reset to 0 afterwards.
            Progress_Bar.Maximum = i_Str
            '
            For i_Str1 = 0 To i_Str - 1
                Progress_Bar.Value = i_Str1
                newRow = New DataGridViewRow()
                newRow.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                If IsNothing(A_Reg) Then
                    newRow.HeaderCell.Value = CStr(i_Str1)
                Else
                    ' F_s_Txt_OPS receives the caption lines, the row index, the upper bound minus
                    ' the column count, and the column count.
                    s_dop = STAT_Cod.F_s_Txt_OPS(A_Reg, i_Str1, A_Reg.GetUpperBound(0) - i_Gr, i_Gr)
                    newRow.HeaderCell.Value = s_dop
                End If
                .Rows.Add(newRow)
                For i_Reg = 0 To A_Form.GetUpperBound(0)
                    ' The rows were cleared above, so each new row's index equals i_Str1. Each
                    ' cell call opens and reads its own file, which means rows × columns file
                    ' reads.
                    .Rows(i_Str1).Cells(i_Reg).Value = DD_GR(s_FFF, i_RR, i_Reg, i_Str1, i_NN)
                Next i_Reg
            Next i_Str1
            Progress_Bar.Value = 0
        End With
        '
        Return b_Rez

    End Function
    '
    Private Function DD_GR(ByVal s_FFF As String, _
                           ByVal i_RR As Integer, _
                           ByVal i_Reg As Integer, _
                           ByVal i_Str As Integer, _
                           ByVal i_NN As Integer) As String
        '  ------------
        '  результат - значение ячейки по разделу, строке графы
        '  ------------
        Dim b_Rez As Boolean = False
        Dim i_st As Integer
        ' ---------
        Dim s_YY, s_MM, s_Kod As String
        Dim s_Zn As String = ""
        Dim s_Txt As String = ""
        Dim s_FName, s_Rez As String
        Dim r_Row As String()
        ' ---------------------------------------------
        Dim r_Data As String()
        ' ---------------------------------------------
        s_Rez = ""
        '
        s_Kod = CStr(STAT.g_A_Reg(i_Reg)(0))
        s_YY = STAT.Text_YYYY.Text
        ' Substring(2, 2) needs a year of at least four characters. For example, "2024" gives
        ' "24", which is checked before Load_GR is reached.
        s_YY = s_YY.Substring(2, 2)
        s_MM = STAT_Cod.N_Char(CType(STAT.Text_MM.Text, Integer))
        '
        s_FName = STAT.g_Dir_Dat & "\DAT_" & s_YY & s_MM & "." & s_FFF & "\" & _
                   s_Kod & "." & _
                       STAT_Cod.N_Char(i_RR)

        ' With year "2024" and code "123", the path above is g_Dir_Dat\DAT_24<month>.123\<register
        ' code>.<N_Char of the section>.
        r_Row = Nothing
        ' ---------------------------------------------
        r_Data = Nothing
        ' ---------------------------------------------
        '
        If System.IO.File.Exists(s_FName) Then
            s_Rez = System.IO.File.ReadAllText(s_FName, System.Text.Encoding.Default).Trim
            If s_Rez.Length > 0 Then
                ' A trailing CrLf is appended after Trim, so the last line also ends with the
                ' separator used for the split.
                s_Rez = s_Rez & vbCrLf
                STAT_Cod.Del_All(s_Rez)
                STAT_Cod.Txt_Split(r_Row, s_Rez, vbCrLf)
                ' A row missing from the file gives an empty value.
                s_Rez = ""

                If r_Row.Length > 0 Then
                    For i_st = 0 To r_Row.Length - 1
                        s_Zn = r_Row(i_st)
                        ' The text before the first space is treated as the row number, and the
                        ' rest goes into s_Txt.
                        s_Zn = CType(STAT_Cod.F_Str(s_Zn, " ", s_Txt), String)
                        If s_Zn.Length > 0 Then
                            If IsNumeric(s_Zn) Then
                                ' The row number is matched as text. Grid row 2 matches a line
                                ' starting "3", but "03" would not match.
                                If s_Zn = CStr(i_Str + 1) Then
                                    ' For the line "3 10 20 30" and column 2, the split gives
                                    ' "10", "20", "30", and the result is "20".
                                    r_Data = s_Txt.Split(CChar(" "))
                                    ' If this line has fewer values than i_NN, the search goes on
                                    ' through the later lines.
                                    If i_NN <= r_Data.Length Then
                                        s_Rez = r_Data(i_NN - 1)
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    Next i_st
                End If
            End If
        End If
        '
        Return s_Rez
        '
    End Function
    '
    Private Sub menu_ВыходБезСохранения_Click(sender As Object, e As EventArgs) Handles menu_ВыходБезСохранения.Click
        '
        Me.Close()
        '
    End Sub
    '
    Private Sub menu_СохранитьИВыйти_Click(sender As Object, e As EventArgs) Handles menu_СохранитьИВыйти.Click
        ' The check list is shown modally, and this form closes only after the dialog is
        ' dismissed.
        Form_CheckList.ShowDialog()
        Me.Close()
    End Sub
    ''' <summary>
    ''' Always returns False.
    ''' </summary>
    Private Function F_() As Boolean
        Dim b_Rez As Boolean = False
        '
        Return b_Rez
    End Function
End Class
