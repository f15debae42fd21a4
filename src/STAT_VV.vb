' Sets up a dialog for one reporting period. On load it copies month and year from the STAT form,
' fills Combo_FFF through F_ComboFFF, and enables menus according to the configuration in
' STAT.g_A_CNF. It then rebuilds g_vv_a_REG as a list of unit code and name pairs. On close it
' resets the controls and rebuilds the shared STAT.g_A_Reg, so the main form works with a fresh
' list. Private helpers read files under STAT.g_Dir_Dat and wrap table rows into an HTML page.
Imports System.IO
Imports System.Text
Imports System.ComponentModel
Partial Public Class STAT_VV
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Focus depends on whether the grid is shown. With the grid hidden and exactly one combo item,
    ''' there is nothing to choose, so the period menu is disabled and focus goes to the grid.
    ''' Otherwise the menu is enabled and the user starts at the combo.
    ''' </summary>
    Private Sub STAT_VV_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If Data_Grid.Visible = True Then
            Data_Grid.Focus()
        Else
            If Combo_FFF.Items.Count = 1 Then
                Menu_Spr_YYYYMM.Enabled = False
                Data_Grid.Focus()
            Else
                Menu_Spr_YYYYMM.Enabled = True
                Combo_FFF.Focus()
            End If
        End If
    End Sub

    Private Sub STAT_VV_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim s_Cod, s_NameReg As String
        s_Cod = ""
        s_NameReg = ""
        Txt_MM.Text = STAT.Text_MM.Text.Trim
        Txt_YYYY.Text = STAT.Text_YYYY.Text.Trim
        ' CInt runs on the month text copied from STAT before any validation, so a non-numeric
        ' month fails here.
        F_ComboFFF(STAT.g_A_Form, Txt_YYYY.Text, N_Char(CInt(Txt_MM.Text)))
        '=#==#==#==#==#==#==#==##=#==#==#==#==#==#==#==##=#==#==#==#==#==#==#==##=#==#==#==#==#==#==#==#'
        '+#-#-#-#-#-#-#-#-#-#-#-#-+#-#-#-#-#--#-#-#-#-#-#-#-+##+#-#-#-#-#-#-#-#-#-#-#-#+#--#-#-#-#-#-#-#-#+' 
        Call V_A_Summ(STAT.g_A_CNF)     ' Проверка наличия суммирований
        ' Menu_RW is enabled when the configuration contains either keyword, Russian or English,
        ' and disabled only when neither is found.
        If V_Found_(STAT.g_A_CNF, "ЗАЩИТА") = False And V_Found_(STAT.g_A_CNF, "PROTECT") = False Then
            Menu_RW.Enabled = False
        Else
            Menu_RW.Enabled = True
        End If
        ' The summation menus are only ever disabled here, never re-enabled, so their state
        ' otherwise comes from the designer or earlier use of the form.
        If V_Not_Summ(STAT.g_A_CNF) = True Then
            Menu_Summ.Enabled = False
            Menu_S.Enabled = False
        End If
        '+#-#-#-#-#-#-#-#-#-#-#-#+#-#-#-#-#-#--#-#-#-#-#-#-#-#-#-+##+#-#-#-#-#-#-#-#-#-#-#-#+#--#-#-#-#-#-#-#-#+' 
        '=#==#==#==#==#==#==#==##=#==#==#==#==#==#==#==##=#==#==#==#==#==#==#==##=#==#==#==#==#==#==#==#'
        ' Проверка одного формитивного объекта
        With Combo_FFF    ' Проверка числа объектов по одной форме  строка
            ' A single item is selected automatically, so exporting all units is pointless and
            ' that menu is disabled.
            If .Items.Count = 1 Then
                .Text = .Items(0)
                Menu_ExpPodrALL.Enabled = False
            Else
                Menu_ExpPodrALL.Enabled = True
            End If
        End With
        ' Cleared first: the dialog instance is reused, and VV_A_Reg appends to the list.
        g_vv_a_REG = Nothing
        Call VV_A_Reg(g_vv_a_REG, s_Cod, s_NameReg)
        ' An upper bound of 0 means the list holds exactly one pair. Example: one found code gives
        ' a list of length 1 with bound 0, so the export menu stays visible.
        If g_vv_a_REG.GetUpperBound(0) = 0 Then
            Menu_ExpPodrALL.Visible = True
        Else
            Menu_ExpPodrALL.Visible = False
        End If
    End Sub

    Private Sub ARM_STAT_VV_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Data_Grid.Visible = False
        Combo_FFF.Text = ""
        Menu_Log.Enabled = False
        Menu_S.Enabled = False
        Menu_A.Enabled = False
        Menu_TYPE.Enabled = False
        Menu_RW.Enabled = False
        Menu_Del.Enabled = False
        ' Вернуться к основной форме для корректировки баз реквизитов
        STAT.g_A_Reg = Nothing
        ' STAT.g_A_Reg is cleared before F__A_Reg refills it from the configuration, matching how
        ' g_vv_a_REG is cleared before VV_A_Reg.
        Call F__A_Reg(STAT.g_A_Reg, STAT.g_A_CNF)
    End Sub

    Private Sub Button_Str_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Str.Click
        ' All three fields must be non-empty before the loading dialog opens.
        If (Combo_FFF.Text.Length > 0 And Txt_RR.Text.Length > 0 And Txt_Str.Text.Length > 0) Then
            Stat_Str.ShowDialog()
        Else
            MsgBox("Введены не все параметры загрузки !!!", MsgBoxStyle.Critical)
        End If
    End Sub

    Private Sub Menu_TypeAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_TypeAll.Click
        Dim b_READONLY As Boolean
        b_READONLY = False
        ' Passing False opens the selected form for editing rather than read-only.
        Call Load_FFF(Combo_FFF.Text, b_READONLY)
    End Sub

    ''' <summary>
    ''' Looks for the first entry in section 0 of the configuration whose text before "-" is
    ''' numeric. If none is found it searches section 1, and if that also fails it falls back to the
    ''' whole STAT.g_A_Reg. The found code and the full entry text are returned through s_Cod and
    ''' s_NameReg.
    ''' </summary>
    Public Function VV_A_Reg(ByRef a_Reg() As Object, ByRef s_Cod As String, ByRef s_NameReg As String) As Boolean
        Dim a_Form() As String
        Dim a_Vib() As String
        Dim L As Integer
        a_Form = STAT.g_A_CNF(0)(1)
        a_Vib = Nothing
        For L = 0 To a_Form.GetUpperBound(0)
            s_NameReg = a_Form(L)
            ' A non-numeric code is cleared, as in the second section, so text such as an address
            ' with "-" is never taken for a unit.
            s_Cod = F_Str(s_NameReg, "-", s_NameReg).ToString.Trim
            If s_Cod.Length > 0 AndAlso IsNumeric(s_Cod) Then Exit For Else s_Cod = ""
        Next
        If s_Cod.Length > 0 Then
            ' Each list element is a two-slot array: index 0 holds the code, index 1 the full
            ' entry text.
            ReDim a_Vib(1)
            a_Vib(0) = s_Cod
            a_Vib(1) = s_NameReg
            A_AddOO(a_Reg, a_Vib)
        Else
            a_Form = STAT.g_A_CNF(1)(1)
            For L = 0 To a_Form.GetUpperBound(0)
                s_NameReg = a_Form(L)
                s_Cod = F_Str(s_NameReg, "-", s_NameReg).ToString.Trim
                If s_Cod.Length > 0 Then
                    If IsNumeric(s_Cod) Then
                        Exit For
                    Else
                        s_Cod = ""
                    End If
                End If
            Next
            If s_Cod.Length > 0 Then
                ReDim a_Vib(1)
                a_Vib(0) = s_Cod
                a_Vib(1) = s_NameReg
                A_AddOO(a_Reg, a_Vib)
            Else
                ' This assigns the shared list itself, so the form's list and STAT.g_A_Reg are the
                ' same object afterwards.
                a_Reg = STAT.g_A_Reg
            End If
        End If
    End Function

    Private Function Read_Matrix(ByVal s_File) As String
        Dim s_BAZA, s_str As String
        Dim ch As Char
        s_BAZA = ""
        If File.Exists(s_File) Then
            ' The appended CrLf ends the last line with a delimiter, so splitting on CrLf also
            ' yields that line.
            s_BAZA = System.IO.File.ReadAllText(s_File, Encoding.Default).Trim + vbCrLf
            Do
                s_str = F_Str(s_BAZA, vbCrLf, s_BAZA).ToString.Trim
                If s_str.Length = 0 Then Exit Do
                ch = s_str.Substring(0, 1)
                ' The first line starting with a digit is put back in front of the remaining text
                ' and returned with it. If no such line is found, the result is empty.
                If IsNumeric(ch) Then
                    s_BAZA = s_str + vbCrLf + s_BAZA
                    Exit Do
                End If
            Loop While (s_BAZA.Length <> 0)
        End If
        Return s_BAZA
    End Function

    Private Function HTM_V_Summ(ByRef ss As String) As Boolean
        Dim s_File As String
        s_File = "<html>" + _
        "<head>" + _
        "<meta http-equiv='Content-Language' content='ru'>" + _
        "<meta http-equiv='Content-Type' content='text/html; charset=windows-1251'>" + _
        "<meta name='GENERATOR' content='Microsoft FrontPage 4.0'>" + _
        "<meta name='ProgId' content='FrontPage.Editor.Document'>" + _
        "<title>Проверка суммирования</title>" + _
        "</head>" + _
        "<body>" + _
        "<div align='left'>" + _
              "<table border='1' width='100%' cellspacing='1'>" + _
                "<tr><td>*</td></tr>" + _
              "</table>" + _
        "</div>" + _
        "</body>" + _
        "</html>"
        ' The caller's row markup replaces the placeholder row, and the page is passed back
        ' through ss. The return value is always False.
        ss = s_File.Replace("<tr><td>*</td></tr>", ss)
        Return False
    End Function

    Private Function F_PR(ByVal s_FFF As String, ByVal i_RR As Integer, ByVal s_YY As String, ByVal s_MM As String, ByVal s_Cod As String) As String
        Dim s_File As String
        Dim s_PR, ss As String
        s_PR = ""
        ' The path has the form g_Dir_Dat\DAT_<year><month>.<form>\<code>.<N_Char of i_RR>.
        s_File = STAT.g_Dir_Dat + "\DAT_" + s_YY + s_MM + "." + s_FFF + "\" + s_Cod + "." + N_Char(i_RR)
        If File.Exists(s_File) Then
            ' Upper-casing lets a lowercase "pr_" prefix match as well.
            s_PR = System.IO.File.ReadAllText(s_File, Encoding.Default).Trim.ToUpper + vbCrLf
            ss = ""
            s_PR = F_Str(s_PR, vbCrLf, ss)
            s_PR = s_PR.Trim
            ' Only the first line is checked. A missing file returns "". A first line without the
            ' "PR_" prefix, or with nothing after it, returns "---".
            If s_PR.Length > 3 Then
                If s_PR.Substring(0, 3) = "PR_" Then
                    s_PR = F_Str(s_PR, "PR_", ss)
                    ss = ss.Trim
                    If ss.Length > 0 Then
                        s_PR = ss.Trim
                    Else
                        s_PR = "---"
                    End If
                Else
                    s_PR = "---"
                End If
            Else
                s_PR = "---"
            End If
        End If
        Return s_PR
    End Function

    Private Sub Txt_MM_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Txt_MM.Validating
        ' A bad month shows a message and returns focus to the field, but e.Cancel is left
        ' unchanged.
        If Not IsNumeric(Txt_MM.Text) Then
            MsgBox("Нечисловое значение месяца !!!", MsgBoxStyle.Critical)
            Txt_MM.Focus()
        ElseIf Txt_MM.Text.Length > 2 Then
            MsgBox("Длина номера месяца больше 2 !!!", MsgBoxStyle.Critical)
            Txt_MM.Focus()
        End If
    End Sub
End Class
