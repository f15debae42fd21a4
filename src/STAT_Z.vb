' Runs the query designer window. Picking grid cells of a form section, singly or by row or column
' header, adds lines such as "Форма 001 раздел 02 стр.3 гр.4" to List_Box, mirrored by keys in
' g_a_Pok; checked options append dependent lines starting with a space, and calculated lines take
' the form "calc >> name >> formula >> dec". Saving or calculating turns each line into a template
' formula plus link entries, from which g_a_Pasp is built. Regional mode uses only form lines and
' the region boxes, and saving goes through a folder tree.
Partial Public Class STAT_Z
    ''' <summary>
    ''' Configuration, form catalogue and region arrays copied from STAT in STAT_Z_Load before the
    ''' tree is built.
    ''' </summary>
    Public g_a_Cnf() As Object
    Public g_a_Menu() As Object
    Public g_a_Form() As Object
    Public g_A_Reg() As Object
    Public g_Dir_ARM As String
    Public g_Dir_Form As String

    Public g_Formul_CalcText As String
    Public g_Formul_CalcFormul As String
    Public g_Formul_CalcDec As String

    ''' <summary>
    ''' Element positions inside each a_Form entry; STAT_Z_Load sets them to 0 to 4, and every
    ''' lookup here goes through them.
    ''' </summary>
    Public i_FORM_COD As Integer
    Public i_FORM_BASE_PER As Integer
    Public i_FORM_NAME As Integer
    Public i_FORM_PERIOD As Integer
    Public i_FORM_RR As Integer

    Private Sub STAT_Z_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Combo_Shif.Visible = False
    End Sub

    Private b_First As Boolean = True
    ''' <summary>
    ''' Keys of picked cells, "form section row column", cut from Lbl.Text; a removed key is set to
    ''' "" rather than taken out, so indexes stay valid.
    ''' </summary>
    Private g_a_Pok() As String
    ''' <summary>
    ''' Passport built by Pasp_Save or Pasp2_Save and written by Write_Pasp or Write_PaspZ.
    ''' </summary>
    Private g_a_Pasp() As String
    ''' <summary>
    ''' The grid label "form section period" of the open section, restored whenever Lbl has shown
    ''' other text, because cell keys are derived from it.
    ''' </summary>
    Private g_Lbl_Text As String
    ''' <summary>
    ''' Fills the precision choices 0 to 9, lays List_Box beside the tree, loads the code-table
    ''' choices and shows the forms for STAT's month and year. Check_Box, which makes the HTM
    ''' writers replace list text by cell names, starts checked when In_A_Cnf finds OPS under
    ''' STAT_WIN in either the Latin or the Cyrillic spelling.
    ''' </summary>
    Private Sub STAT_Z_Load(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles Me.Load

        i_FORM_COD = 0
        i_FORM_BASE_PER = 1
        i_FORM_NAME = 2
        i_FORM_PERIOD = 3
        i_FORM_RR = 4
        Check_Box.Visible = True
        If In_A_Cnf(STAT.g_A_CNF, "OPS", "STAT_WIN") Or _
                In_A_Cnf(STAT.g_A_CNF, "ОПС", "STAT_WIN") Then
            Check_Box.Checked = True
        Else
            Check_Box.Checked = False
        End If

        Lbl.Text = ""
        Text_MM.Text = STAT.Text_MM.Text
        Text_YYYY.Text = STAT.Text_YYYY.Text
        For i = 0 To 9
            Menu_Formul_CalcDec.Items.Add(i)
        Next
        Dim ss As String = Me.Text
        Dim LB As ListBox = Me.List_Box
        LB.Top = Me.Tree_View.Top
        LB.Height = Me.Tree_View.Height
        LB.Left = Me.Btn_Save.Left
        LB = Nothing
        F_Combo_Shif()

        ' These copies must be in place before F_Tree_Form, which reads g_a_Form and sets
        ' g_a_Menu.
        g_a_Cnf = STAT.g_A_CNF
        g_a_Form = STAT.g_A_Form
        g_A_Reg = STAT.g_A_Reg
        Tree_View.Nodes.Clear()
        Dim b As Boolean = F_Tree_Form(g_a_Form)
        b_First = False
    End Sub
    ''' <summary>
    ''' Two roles: while the folder tree waits for a target (caption "Отменить запись") a click
    ''' cancels and restores the form tree; otherwise the list is checked and the passport built
    ''' with b_Save True, which switches to the folder tree.
    ''' </summary>
    Private Sub Btn_Save_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles Btn_Save.Click
        If Me.Btn_Save.Text = "Отменить запись" Then
            Me.Lbl.Text = ""
            Me.Btn_Save.Text = "Сохранить"
            Tree_View.Nodes.Clear()
            Dim b As Boolean = F_Tree_Form(g_a_Form)
            Exit Sub
        End If

        Me.Lbl.Text = Me.g_Lbl_Text
        Me.Numeric_UpDown.Visible = False
        ' V_List_Box returns True while a dependent line still has ".." instead of a column
        ' number.
        Dim bb As Boolean = V_List_Box()
        If bb Then Exit Sub
        Dim b_Save As Boolean = True
        If Menu_Reg.Checked Then
            Dim b As Boolean = Pasp_Save(b_Save)
        Else
            Dim b As Boolean = Pasp2_Save(b_Save)
        End If

    End Sub
    ''' <summary>
    ''' Regional links come in pairs, "FFF RR" directly followed by "FFF RR -1"; i_Poz returns the
    ''' plain entry's index, so A_Shb2_Pok refers to the pair as i_Poz + 1 and i_Poz + 2.
    ''' </summary>
    Private Function Add_A2_Link(ByRef i_Poz As Integer, _
    ByRef a_Link() As String, ByVal s_FFF As String, ByVal s_RR As String) As Boolean
        If IsNothing(a_Link) Then
            AAdd_S(a_Link, s_FFF + " " + s_RR)
            AAdd_S(a_Link, s_FFF + " " + s_RR + " -1")
        End If
        i_Poz = Array.IndexOf(a_Link, s_FFF + " " + s_RR)
        If i_Poz = -1 Then
            AAdd_S(a_Link, s_FFF + " " + s_RR)
            AAdd_S(a_Link, s_FFF + " " + s_RR + " -1")
            ' The pair was just appended, so the plain entry is second to last.
            i_Poz = a_Link.GetUpperBound(0) - 1
        End If
    End Function

    ''' <summary>
    ''' Ensures the " -1" link exists and returns its index in i_Poz; i_Poz_Pok gets the index of
    ''' the plain "FFF RR" entry, or -1 when there is none.
    ''' </summary>
    Private Function Add_A_LinkLast(ByRef i_Poz As Integer, _
    ByRef i_Poz_Pok As Integer, _
    ByRef a_Link() As String, _
    ByVal s_FFF As String, ByVal s_RR As String) As Boolean
        If IsNothing(a_Link) Then
            AAdd_S(a_Link, s_FFF + " " + s_RR + " -1")
            i_Poz_Pok = -1
            i_Poz = 0
        Else
            i_Poz_Pok = Array.IndexOf(a_Link, s_FFF + " " + s_RR)
            i_Poz = Array.IndexOf(a_Link, s_FFF + " " + s_RR + " -1")
            If i_Poz = -1 Then
                AAdd_S(a_Link, s_FFF + " " + s_RR + " -1")
                i_Poz = a_Link.GetUpperBound(0)
            End If
        End If
    End Function

    Private Function A_Shb_TMP(ByRef a_Shb() As String, ByRef a_Link() As String, ByRef aa() As String, ByVal ii As Integer) As Boolean
        Dim a() As String
        Dim Jj As Integer
        Dim Kk As Integer
        Dim i As Integer

        Dim s_Form As String = ""
        Dim s_Form_YY As String
        Dim s_Form_MM As String = ""
        Dim s_Form_PPV As String = ""
        s_Form_YY = ""
        Dim s_Str As String
        For i = ii - 1 To 0 Step -1
            s_Str = List_Box.Items(i)
            a = s_Str.Split(" ")
            If a(0).ToUpper = "ФОРМА" Then
                ' Form-line tokens: a(1) form code, a(3) section, a(4) and a(5) the "стр." and
                ' "гр." tokens, passed through NN_Back for row and column.
                s_Form = a(1).Trim
                s_Form_MM = a(3).Trim
                s_Form_MM = N_Char(CType(s_Form_MM, Integer))
                s_Form_PPV = NN_Back(a(4))
                s_Form_YY = NN_Back(a(5))
                Exit For
            End If
        Next
        Add_A_LinkLast(Jj, Kk, a_Link, s_Form, s_Form_MM)
        s_Str = Kk + 1 & "\" & s_Form_PPV & "\" & s_Form_YY
        Dim s_STR_Last As String = Jj + 1 & "\" & s_Form_PPV & "\" & s_Form_YY
        a_Shb(ii) = (ii + 1) & "= 100*(" & s_Str & " - " & s_STR_Last & ")/" & s_STR_Last
    End Function
    ''' <summary>
    ''' Enables both buttons and appends one dependent line per checked option. The leading space
    ''' ties a line to the form line above, which List_Del_, V_List_Box and A_Shb_UDVES rely on;
    ''' ".." placeholders must be replaced through Numeric_UpDown before saving.
    ''' </summary>
    Private Function List_Add_() As Boolean
        Btn_Save.Enabled = True
        Btn_Calc.Enabled = True

        If Menu_Formul_APPG.Checked Then
            List_Box.Items.Add(" - показатель АППГ")
        End If
        If Menu_Formul_TMP.Checked Then
            List_Box.Items.Add(" - темпы прироста в процентах")
        End If
        If Menu_Formul_UDVES.Checked Then
            List_Box.Items.Add(" - удельный вес к графе .. в процентах")
        End If
        If Menu_Formul_Rang.Checked Then
            List_Box.Items.Add(" - ранг графы ..")
        End If
        If Menu_Formul_Index.Checked Then
            List_Box.Items.Add(" - индекс графы ..")
        End If
    End Function
    ''' <summary>
    ''' A key without " &gt;&gt; " is a cell key; the section is padded to two characters so
    ''' List_Del can rebuild exactly this text: "001 2 3 4" gives "Форма 001 раздел 02 стр.3 гр.4".
    ''' </summary>
    Private Function List_Add(ByVal s_Pok As String) As Boolean
        Dim b As Boolean
        Dim s_Error As Boolean
        Dim i As Integer = s_Pok.IndexOf(" >> ")
        If i = -1 Then
            Dim a() As String = s_Pok.Split()
            Dim s_RR As String = a(1)
            If s_RR.Length = 1 Then s_RR = "0" & s_RR
            Me.List_Box.Items.Add("Форма " & a(0) & " раздел " & s_RR & " стр." & a(2) & " гр." & a(3))
            b = List_Add_()
        Else
            b = List_Add_Raschet(s_Pok, True)
        End If
    End Function
    Private Sub menu_Formul_CalcDel_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles Menu_Formul_CalcDel.Click
        Dim i As Integer = List_Box.SelectedIndex
        If i = -1 Then
            MsgBox("Не выделена строка шаблона запроса или шаблон пуст !!!", MsgBoxStyle.Critical)
            Exit Sub
        End If
        Dim s As String = List_Box.Items(i)
        ' Only calculated lines can be deleted from this menu; cell lines are removed by clicking
        ' the cell again.
        i = s.IndexOf(" >> ")
        If i = -1 Then
            MsgBox("Строка шаблона не является расчетным показателем !!!", MsgBoxStyle.Critical)
            Exit Sub
        End If
        i = Me.List_Box.FindStringExact(s)
        If i >= 0 And i < List_Box.Items.Count Then
            Dim b As Boolean = List_Del_(s, i)
        End If
    End Sub

    ''' <summary>
    ''' Removes the item with text ss and every following line that starts with a space, i.e. its
    ''' dependent lines. i_Poz is recomputed from ss, so the index passed in is not used.
    ''' </summary>
    Private Function List_Del_(ByVal ss As String, ByVal i_Poz As Integer) As Boolean
        i_Poz = Me.List_Box.FindStringExact(ss)
        If i_Poz >= 0 And i_Poz < List_Box.Items.Count Then
            Me.List_Box.Items.Remove(ss)
            If List_Box.Items.Count > 0 And i_Poz < List_Box.Items.Count Then
                Btn_Save.Enabled = True
                Btn_Calc.Enabled = True
                For i = i_Poz To List_Box.Items.Count - 1
                    If List_Box.Items.Count = 0 Then Exit For
                    ss = List_Box.Items(i)
                    If Mid$(ss, 1, 1) <> " " Then Exit For
                    Me.List_Box.Items.RemoveAt(i)
                    If List_Box.Items.Count = 0 Then Exit For
                    If i = List_Box.Items.Count Then Exit For
                    ' After RemoveAt the next item moves into index i, so i steps back to test
                    ' that position again: removing "Форма A" from [Форма A, " - АППГ", " -
                    ' темпы…", Форма B] removes both dependent lines and stops at Форма B.
                    i = i - 1
                Next
            Else
                Btn_Save.Enabled = False
                Btn_Calc.Enabled = False
            End If
        End If
        If List_Box.Items.Count = 0 Then
            Btn_Save.Enabled = False
            Btn_Calc.Enabled = False
        End If
    End Function
    ''' <summary>
    ''' Appends ss, growing the array by one; Nothing becomes a one-element array.
    ''' </summary>
    Private Function A_Pok_Add(ByRef a_Pok() As String, _
  ByVal ss As String) As Boolean
        If IsNothing(a_Pok) Then
            ReDim a_Pok(0)
            a_Pok(0) = ss
        Else
            ReDim Preserve a_Pok(a_Pok.GetUpperBound(0) + 1)
            a_Pok(a_Pok.GetUpperBound(0)) = ss
        End If
    End Function
    ''' <summary>
    ''' Rank and index lines: the token after "графы" is the column, and the entry "column line"
    ''' goes to a_Rang when the token "ранг" occurs, otherwise to a_Ind; " - ранг графы 3" at index
    ''' 4 gives "3 5". The template line keeps the "n= 0" preset by Pasp_Save.
    ''' </summary>
    Private Function A_Shb_Mesto(ByRef a_Shb() As String, _
    ByRef a_Link() As String, _
    ByRef aa() As String, _
    ByVal ii As Integer, _
    ByRef a_Rang() As String, ByRef a_Ind() As String) As Boolean
        Dim i As Integer = Array.IndexOf(aa, "графы")
        Dim s_GR = aa(i + 1)
        i = Array.IndexOf(aa, "ранг")
        If i >= 0 Then
            AAdd_S(a_Rang, s_GR & " " & ii + 1)
        Else
            AAdd_S(a_Ind, s_GR & " " & ii + 1)
        End If
    End Function
    Private Function A_Shb_UDVES(ByRef a_Shb() As String, ByRef a_Link() As String, ByRef aa() As String, ByVal ii As Integer) As Boolean
        Dim a() As String
        Dim i_Cod_Form As Integer
        Dim i As Integer
        For i_Cod_Form = ii - 1 To 0 Step -1
            Dim s As String = List_Box.Items(i_Cod_Form)
            a = s.Split(" ")
            If Mid$(s, 1, 1) <> " " Then
                Exit For
            End If
        Next
        i = Array.IndexOf(aa, "графе")
        Dim s_GG As String = aa(i + 1)
        a_Shb(ii) = "" & ii + 1 & "= 100*g" & i_Cod_Form + 1 & "/g" & s_GG
    End Function
    ''' <summary>
    ''' Refers to the owning form line's cell through the " -1" link, e.g. "2= 2\3\4" when that link
    ''' has index 1.
    ''' </summary>
    Private Function A_Shb_APPG(ByRef a_Shb() As String, ByRef a_Link() As String, ByRef aa() As String, ByVal ii As Integer) As Boolean
        Dim a() As String
        Dim i_Poz As Integer
        Dim i_Cod_Form As Integer
        Dim s_Form As String = ""
        Dim s_Form_MM As String
        Dim s_Form_PPV As String = ""
        Dim s_Form_YY As String = ""
        s_Form_MM = ""
        Dim s As String
        For i_Cod_Form = ii - 1 To 0 Step -1
            s = List_Box.Items(i_Cod_Form)
            a = s.Split(" ")
            If a(0).ToUpper = "ФОРМА" Then
                s_Form = a(1).Trim
                s_Form_MM = a(3).Trim
                s_Form_MM = N_Char(CType(s_Form_MM, Integer))
                s_Form_PPV = NN_Back(a(4))
                s_Form_YY = NN_Back(a(5))
                Exit For
            End If
        Next
        ' i_Cod_Form only fills the ByRef argument; its value is not used afterwards.
        Add_A_LinkLast(i_Poz, i_Cod_Form, a_Link, s_Form, s_Form_MM)
        a_Shb(ii) = "" & ii + 1 & "= " & i_Poz + 1 & "\" & s_Form_PPV & "\" & s_Form_YY
    End Function
    Private Sub menu_Forms_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_Forms.Click
        Me.Data_GridView.Visible = False
        Me.Lbl.Text = ""
        Tree_View.Refresh()
    End Sub
    ''' <summary>
    ''' a_Menu_I is left unchanged when no entry has code s_FFF.
    ''' </summary>
    Private Function Found_A_MenuI(ByRef a_Menu() As Object, ByRef a_Menu_I() As Object, _
    ByVal s_FFF As String) As Boolean
        For i = 0 To a_Menu.GetUpperBound(0)
            Dim s As String = a_Menu(i)(0)
            If s = s_FFF Then
                a_Menu_I = a_Menu(i)
                Exit For
            End If
        Next
    End Function
    ''' <summary>
    ''' Earliest base period over all forms; "YYYYMM" strings of equal length compare in date order,
    ''' so plain string comparison suffices.
    ''' </summary>
    Private Function Min_Period(ByRef a_Form() As Object) As String
        Dim i As Integer
        Min_Period = ""
        For i = 0 To a_Form.GetUpperBound(0)
            Dim s As String = a_Form(i)(i_FORM_BASE_PER)
            If Min_Period.Trim.Length = 0 Then
                Min_Period = s
            Else
                If s < Min_Period Then
                    Min_Period = s
                End If
            End If
        Next
    End Function
    ''' <summary>
    ''' These five handlers flip their item's check; the checked set decides which dependent lines
    ''' List_Add_ appends after each newly picked cell.
    ''' </summary>
    Private Sub menu_Formul_APPG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_Formul_APPG.Click
        If Me.Menu_Formul_APPG.Checked Then
            Me.Menu_Formul_APPG.Checked = False
        Else
            Me.Menu_Formul_APPG.Checked = True
        End If
    End Sub

    Private Sub menu_Formul_Index_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles Menu_Formul_Index.Click
        If Me.Menu_Formul_Index.Checked Then
            Me.Menu_Formul_Index.Checked = False
        Else
            Me.Menu_Formul_Index.Checked = True
        End If
    End Sub
    Private Sub menu_Formul_Rang_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles Menu_Formul_Rang.Click
        If Me.Menu_Formul_Rang.Checked Then
            Me.Menu_Formul_Rang.Checked = False
        Else
            Me.Menu_Formul_Rang.Checked = True
        End If
    End Sub
    Private Sub menu_Formul_TMP_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles Menu_Formul_TMP.Click
        If Me.Menu_Formul_TMP.Checked Then
            Me.Menu_Formul_TMP.Checked = False
        Else
            Me.Menu_Formul_TMP.Checked = True
        End If
    End Sub
    Private Sub menu_Formul_UDVES_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles Menu_Formul_UDVES.Click
        If Me.Menu_Formul_UDVES.Checked Then
            Me.Menu_Formul_UDVES.Checked = False
        Else
            Me.Menu_Formul_UDVES.Checked = True
        End If
    End Sub
    ''' <summary>
    ''' Values other than 1, 2, 4 and 12 give False; a quarterly form (4) is offered for month 9 but
    ''' not for month 8.
    ''' </summary>
    Private Function Is_In_Period(ByVal i_MM As Integer, ByVal i_Per As Integer) As Boolean
        Is_In_Period = False
        Select Case i_Per
            Case 1 ' Year
                If i_MM = 12 Then Is_In_Period = True
            Case 2 ' 6 month
                If i_MM = 6 Or i_MM = 12 Then Is_In_Period = True
            Case 4 ' 3 month
                If i_MM = 3 Or i_MM = 6 Or i_MM = 9 Or i_MM = 12 Then Is_In_Period = True
            Case 12 '1 month
                Is_In_Period = True
        End Select
    End Function
    ''' <summary>
    ''' Re-marks the picked cells of the section now in the grid: an entry belongs to it when its
    ''' first six characters equal those of Lbl.Text, and the rest is row and column, so "001 2 3 4"
    ''' marks row 3, column 4. Blanked entries never match.
    ''' </summary>
    Private Function F_Met_Pok() As Boolean
        If Not IsNothing(g_a_Pok) Then
            For i As Integer = 0 To g_a_Pok.GetUpperBound(0)
                Dim s As String = g_a_Pok(i)
                If Mid$(s, 1, 6) = Mid$(Me.Lbl.Text, 1, 6) Then
                    s = Mid$(s, 7).Trim
                    Dim a() As String = s.Split(" ")
                    Dim RR As Integer = CType(a(0), Integer) - 1
                    Dim GG As Integer = CType(a(1), Integer) - 1
                    Me.Data_GridView.Rows(RR).Cells(GG).Value = " +++ "
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' Writes the spinner value into the selected dependent line, keeping the text before the
    ''' keyword: "… графе .. в процентах" becomes "… графе 3 в процентах", "… графы .." becomes "…
    ''' графы 3". The start value 0 changes nothing.
    ''' </summary>
    Private Sub Numeric_UpDown_ValueChanged(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles Numeric_UpDown.ValueChanged
        If List_Box.Items.Count > 0 And Numeric_UpDown.Value > 0 Then
            Dim i As Integer = List_Box.SelectedIndex
            Dim ss As String = List_Box.Items(i)
            Dim iii As Integer = ss.IndexOf("графе")
            If iii > 0 Then
                List_Box.Items(i) = Mid$(ss, 1, iii) & "графе " & Numeric_UpDown.Value & " в процентах"
            Else
                iii = ss.IndexOf("графы")
                If iii > 0 Then
                    List_Box.Items(i) = Mid$(ss, 1, iii) & "графы " & Numeric_UpDown.Value
                End If
            End If
            Btn_Save.Enabled = True
            Btn_Calc.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Shows the text through the keyword in Lbl; Maximum equals the selected index, so the number
    ''' can only name a line above the selected one.
    ''' </summary>
    Private Function Mod_Numeric_UpDown(ByVal ss As String, ByVal sss As String, ByVal ii As Integer) As Boolean
        Lbl.Text = Mid$(ss, 1, ii) & sss
        With Numeric_UpDown
            .Maximum = List_Box.SelectedIndex
            .Visible = True
        End With
    End Function
    ''' <summary>
    ''' Returns True, and disables both buttons, at the first dependent line still holding "..";
    ''' lines not starting with a space are not checked.
    ''' </summary>
    Private Function V_List_Box() As Boolean
        For i = 0 To List_Box.Items.Count - 1
            Dim s As String = List_Box.Items(i)
            If Mid$(s, 1, 1) = " " Then
                If s.IndexOf("..") > 0 Then
                    MsgBox("Не указан номер графы !!!", MsgBoxStyle.Critical, s)
                    V_List_Box = True
                    Btn_Save.Enabled = False
                    Btn_Calc.Enabled = False
                    Exit For
                End If
            End If
        Next
    End Function
    ''' <summary>
    ''' Rebuilds the text List_Add made from the same key and removes it together with its dependent
    ''' lines.
    ''' </summary>
    Private Function List_Del(ByVal s_Pok As String) As Boolean
        Dim a() As String = s_Pok.Split()
        Dim s_RR As String = a(1)
        If s_RR.Length = 1 Then s_RR = "0" & s_RR
        Dim s_Find As String = "Форма " & a(0) & " раздел " & s_RR & " стр." & a(2) & " гр." & a(3)
        Dim k As Integer = Me.List_Box.FindStringExact(s_Find)
        If k >= 0 And k < List_Box.Items.Count Then
            List_Del_(s_Find, k)
        End If
        If List_Box.Items.Count = 0 Then
            Btn_Save.Enabled = False
            Btn_Calc.Enabled = False
        End If
    End Function

    ''' <summary>
    ''' A row-header click toggles the whole row; the first cell decides the direction: empty means
    ''' mark every cell and add missing keys, otherwise clear every cell and remove its key and list
    ''' line.
    ''' </summary>
    Private Function Fill_Row(ByVal i_Row As Integer) As Boolean
        Dim b_In As Boolean = False
        Dim s_Str As String
        If IsNothing(Data_GridView.Rows(i_Row - 1).Cells(0).Value) Then
            s_Str = ""
        Else
            s_Str = Data_GridView.Rows(i_Row - 1).Cells(0).Value
        End If

        If s_Str.Length = 0 Then
            s_Str = " +++ "
            b_In = True
        Else
            s_Str = ""
        End If
        For i As Integer = 0 To Data_GridView.ColumnCount - 1
            Data_GridView.Rows(i_Row - 1).Cells(i).Value = s_Str
            Dim i_Poz_Left As Integer = Lbl.Text.LastIndexOf(" ")
            ' Same key as a single cell click: the label text before its last space, i.e. form and
            ' section, plus row and column.
            Dim s_Str2 As String = Mid$(Lbl.Text, 1, i_Poz_Left) & " " & i_Row & " " & i + 1
            Dim i_Pok As Integer
            If IsNothing(g_a_Pok) Then
                i_Pok = -1
            Else
                i_Pok = Array.IndexOf(g_a_Pok, s_Str2)
            End If
            If b_In Then
                If i_Pok < 0 Then
                    Dim b As Boolean = A_Pok_Add(g_a_Pok, s_Str2)
                    b = Me.List_Add(s_Str2)
                End If
            Else
                If i_Pok >= 0 Then g_a_Pok(i_Pok) = ""
                List_Del(s_Str2)
            End If
        Next
    End Function

    ''' <summary>
    ''' Column counterpart of Fill_Row; the cell in the first row decides whether the column is
    ''' marked or cleared.
    ''' </summary>
    Private Function Fill_Col(ByVal i_Col As Integer) As Boolean
        Dim b_In As Boolean = False
        Dim s_Str As String
        If IsNothing(Data_GridView.Rows(0).Cells(i_Col - 1).Value) Then
            s_Str = ""
        Else
            s_Str = Data_GridView.Rows(0).Cells(i_Col - 1).Value
        End If
        If s_Str.Length = 0 Then
            s_Str = " +++ "
            b_In = True
        Else
            s_Str = ""
        End If
        For i As Integer = 0 To Data_GridView.RowCount - 1
            Data_GridView.Rows(i).Cells(i_Col - 1).Value = s_Str
            Dim i_Poz_Left As Integer = Lbl.Text.LastIndexOf(" ")
            Dim s_Str2 As String = Mid$(Lbl.Text, 1, i_Poz_Left) & " " & i + 1 & " " & i_Col

            Dim i_Pok As Integer
            If IsNothing(g_a_Pok) Then
                i_Pok = -1
            Else
                i_Pok = Array.IndexOf(g_a_Pok, s_Str2)
            End If
            If b_In Then
                If i_Pok < 0 Then
                    Dim b As Boolean = A_Pok_Add(g_a_Pok, s_Str2)
                    b = Me.List_Add(s_Str2)
                End If
            Else
                If i_Pok >= 0 Then g_a_Pok(i_Pok) = ""
                List_Del(s_Str2)
            End If
        Next
    End Function
    ''' <summary>
    ''' List_Add sees " &gt;&gt; " and passes the line to List_Add_Raschet, which validates it.
    ''' </summary>
    Private Sub menu_Formul_CalcAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_Formul_CalcAdd.Click
        Dim b As Boolean = False
        Dim s_Pok As String = _
        Me.Menu_Formul_Calc.Text & " >> " & _
        Me.Menu_Formul_CalcName.Text & " >> " & _
        Me.Menu_Formul_CalcFormul.Text & " >> " & _
        Me.Menu_Formul_CalcDec.Text

        Me.List_Add(s_Pok)
    End Sub
    ''' <summary>
    ''' A dependent line with ".." opens the spinner at 0, one already naming a column reopens it
    ''' through Mod_Numeric_UpDown, any other plain line restores the grid label; calculated lines
    ''' of the current calc kind are loaded into the three editors.
    ''' </summary>
    Private Sub List_Box_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles List_Box.MouseClick
        If List_Box.Items.Count <= 0 Then Exit Sub
        Dim b As Boolean = False
        Dim i As Integer = List_Box.SelectedIndex
        If i < 0 Then Exit Sub

        Dim s As String = List_Box.Items(i)
        Dim ii As Integer = s.IndexOf(" >> ")
        If ii = -1 Then
            ii = s.IndexOf("..")
            If ii = -1 Then
                Dim ss As String = "графе"
                ii = s.IndexOf(ss)
                If ii = -1 Then
                    ss = "графы"
                    ii = s.IndexOf(ss)
                    If ii = -1 Then
                        Lbl.Text = g_Lbl_Text
                        Me.Numeric_UpDown.Visible = False
                    Else
                        Mod_Numeric_UpDown(s, ss, ii)
                    End If
                Else
                    Mod_Numeric_UpDown(s, ss, ii)
                End If

            Else
                If ii > 0 Then
                    Lbl.Text = Mid$(s, 1, ii)
                    With Numeric_UpDown
                        .Maximum = List_Box.SelectedIndex
                        .Value = 0
                        .Visible = True
                    End With

                Else
                    Lbl.Text = Me.g_Lbl_Text
                    Numeric_UpDown.Visible = False
                End If
            End If
            Me.Menu_Formul_CalcSave.Enabled = False
            Me.Menu_Formul_CalcDel.Enabled = False
            Exit Sub
        End If
        ' Fields are read at 0, 2, 4 and 6 because splitting on '>' leaves an empty piece between
        ' the two '>' of each " >> ".
        Dim a() As String = List_Box.Items(i).Split(">>")
        s = Mid$(s, 1, ii).Trim
        If s <> Me.Menu_Formul_Calc.Text Then Exit Sub

        Me.Menu_Formul_CalcName.Text = a(2).Trim
        Me.Menu_Formul_CalcFormul.Text = a(4).Trim
        Me.Menu_Formul_CalcDec.Text = a(6).Trim
        Me.Menu_Formul_CalcSave.Enabled = True
        Me.Menu_Formul_CalcDel.Enabled = True
    End Sub
    Private Sub menu_Formul_CalcSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_Formul_CalcSave.Click
        Dim i As Integer = List_Box.SelectedIndex
        Dim ss As String = List_Box.Items(i)
        Dim bbb As Boolean = List_Add_Raschet(ss, False)
    End Sub
    ''' <summary>
    ''' Validates the editors, then adds s_Pok (b_Add, or nothing selected) or replaces the selected
    ''' calculated line with the editors' values. The formula needs a '\' that is not the last
    ''' character and a second one at least two places later: "1\2\3" passes, "1\\3" fails; the
    ''' precision must be numeric.
    ''' </summary>
    Private Function List_Add_Raschet(ByVal s_Pok As String, ByVal b_Add As Boolean) As Boolean
        Dim i_Poz As Integer

        Dim i_Sel As Integer = List_Box.SelectedIndex
        If i_Sel = -1 Then b_Add = True
        i_Poz = s_Pok.IndexOf(" >> ")
        Dim s_Formul_CalcName As String = Mid$(s_Pok, 1, i_Poz).Trim
        Dim s_Formul_CalcFormul As String = Me.Menu_Formul_CalcFormul.Text
        Dim s_Formul_CalcDec As String = Me.Menu_Formul_CalcDec.Text.Trim

        i_Poz = s_Formul_CalcFormul.IndexOf("\")
        If i_Poz <= -1 Then
            MsgBox("Не введена формула для расчетного показателя !!!", MsgBoxStyle.Critical, Me.Menu_Formul_CalcFormul.Text)
            Exit Function
        End If
        If i_Poz >= s_Formul_CalcFormul.Length - 1 Then
            MsgBox("Не введена формула для расчетного показателя !!!", MsgBoxStyle.Critical, Me.Menu_Formul_CalcFormul.Text)
            Exit Function
        End If
        Dim i_Poz2 As Integer = s_Formul_CalcFormul.IndexOf("\", i_Poz + 2)
        If i_Poz2 <= -1 Then
            MsgBox("Не введена формула для расчетного показателя !!!", MsgBoxStyle.Critical, Me.Menu_Formul_CalcFormul.Text)
            Exit Function
        End If
        If Not IsNumeric(s_Formul_CalcDec) Then
            MsgBox("Не определена точность вычисления расчетного показателя !!!", MsgBoxStyle.Critical, Me.Menu_Formul_CalcDec.Text)
            Exit Function
        End If

        If b_Add Then
            Me.List_Box.Items.Add(s_Pok)
            Dim b As Boolean = List_Add_()
        Else
            i_Sel = List_Box.SelectedIndex
            ' The selected item's fields are rejoined into "a >> b >> c >> d" to find the item by
            ' prefix before overwriting it.
            Dim a() As String = List_Box.Items(i_Sel).Split(">>")
            Dim s As String
            s = a(0).Trim & " >> "
            s = s & a(2).Trim & " >> "
            s = s & a(4).Trim & " >> "
            s = s & a(6).Trim
            i_Poz = List_Box.FindString(s)
            If i_Poz >= 0 Then
                s = "" & Menu_Formul_Calc.Text & " >> " & Me.Menu_Formul_CalcName.Text & " >> " & Menu_Formul_CalcFormul.Text & " >> " & Me.Menu_Formul_CalcDec.Text
                List_Box.Items(i_Poz) = s
            End If
        End If
    End Function
    ''' <summary>
    ''' Dispatches a dependent line by substring; a line that no builder handles keeps the "n= 0"
    ''' preset by Pasp_Save.
    ''' </summary>
    Private Function A_Shb_Add(ByVal ss As String, ByRef a_Shb() As String, ByRef a_Link() As String, ByRef aa() As String, ByVal ii As Integer, _
    ByRef a_Rang() As String, ByRef a_Ind() As String) As Boolean
        If ss.ToUpper.IndexOf("АППГ") >= 0 Then A_Shb_APPG(a_Shb, a_Link, aa, ii)
        If ss.IndexOf("темпы прироста в процентах") >= 0 Then A_Shb_TMP(a_Shb, a_Link, aa, ii)
        If ss.IndexOf("удельный вес") >= 0 Then A_Shb_UDVES(a_Shb, a_Link, aa, ii)
        If ss.IndexOf("графы") >= 0 Then A_Shb_Mesto(a_Shb, a_Link, aa, ii, a_Rang, a_Ind)
    End Function
    ''' <summary>
    ''' After segment ii, requires a numeric segment ii + 1, which goes to s_Str, and a segment ii +
    ''' 2 whose NN result is numeric and goes to s_Gr, with the rest of that segment in s_Right.
    ''' Each failure shows the line and returns False.
    ''' </summary>
    Private Function V_SG_Raschet(ByRef aa() As String, ByVal ii As Integer, ByRef s_Str As String, ByRef s_Gr As String, ByRef s_Right As String) As Boolean
        If ii + 1 >= aa.GetUpperBound(0) Then
            MsgBox("Неправильно записана формула расчетного показателя !!! !!!", _
                   MsgBoxStyle.Critical, List_Box.Items(ii))
            Return False
        End If
        s_Str = aa(ii + 1)
        If Not IsNumeric(s_Str) Then
            MsgBox("Неправильно записана формула расчетного показателя !!! !!!", _
                   MsgBoxStyle.Critical, List_Box.Items(ii))
            Return False
        End If

        If ii + 2 > aa.GetUpperBound(0) Then
            MsgBox("Неправильно записана формула расчетного показателя !!! !!!", _
                   MsgBoxStyle.Critical, List_Box.Items(ii))
            Return False
        End If
        s_Gr = NN(aa(ii + 2), s_Right)
        If Not IsNumeric(s_Gr) Then
            MsgBox("Неправильно записана формула расчетного показателя !!! !!!", _
                   MsgBoxStyle.Critical, List_Box.Items(ii))
            Return False
        End If


        Return True
    End Function

    ''' <summary>
    ''' Ensures the plain "FFF RR" link exists and returns its index in i_Poz.
    ''' </summary>
    Private Function Add_A_Link(ByRef i_Poz As Integer, _
ByRef a_Link() As String, ByVal s_FFF As String, ByVal s_RR As String) As Boolean
        If IsNothing(a_Link) Then
            AAdd_S(a_Link, s_FFF + " " + s_RR)
        End If
        i_Poz = Array.IndexOf(a_Link, _
        s_FFF + " " + s_RR)
        If i_Poz = -1 Then
            AAdd_S(a_Link, s_FFF + " " + s_RR)
            i_Poz = a_Link.GetUpperBound(0)
        End If
    End Function


    ''' <summary>
    ''' A reference must be exactly five digits, three for the form and two for the section;
    ''' sections above 50 denote the " -1" link of section 100 minus that number, so "00198" means
    ''' form 001, section N_Char(2). On success s_Link becomes the 1-based link number.
    ''' </summary>
    Private Function V_Link_Raschet(ByRef a_Link() As String, ByRef s_Link As String, ByVal ii As Integer) As Boolean
        If s_Link.Length < 5 Then
            MsgBox("Длина ссылки на ФОРМО-РАЗДЕЛ должна быть больше 4 !!!", MsgBoxStyle.Critical, List_Box.Items(ii))
            Return False
        End If
        If s_Link.Length <> 5 Then
            MsgBox("Длина ссылки на ФОРМО-РАЗДЕЛ должна быть = 5 !!!", MsgBoxStyle.Critical, List_Box.Items(ii))
            Return False
        End If

        Dim s_Form As String = Mid$(s_Link, 1, 3)
        If Not IsNumeric(s_Form) Then
            MsgBox("Нечисловое значение кода формы !!! !!!", MsgBoxStyle.Critical, List_Box.Items(ii))
            Return False
        End If
        Dim s_SHB As String = Mid$(s_Link, 4, 2)
        If Not IsNumeric(s_SHB) Then
            MsgBox("Нечисловое значение раздела !!! !!!", MsgBoxStyle.Critical, List_Box.Items(ii))
            Return False
        End If


        Dim i_Poz As Integer
        If CType(s_SHB, Integer) > 50 Then
            s_SHB = N_Char(100 - CType(s_SHB, Integer))
            Add_A_LinkLast(i_Poz, 0, a_Link, s_Form, s_SHB)
        Else
            Dim b As Boolean = Add_A_Link(i_Poz, a_Link, s_Form, s_SHB)
        End If
        s_Link = i_Poz + 1
        Return True
    End Function
    ''' <summary>
    ''' Turns the formula piece of a calculated line into template form. Split on '\', it is walked
    ''' in steps of two: segment i ends in a reference, i + 1 is the row, i + 2 the column plus any
    ''' further text, whose trailing part is written back into a(i + 2) as the next link segment.
    ''' The result is stored as "n= " plus the rebuilt formula.
    ''' </summary>
    Private Function A_Shb_Raschet(ByRef a_Shb() As String, ByRef a_Link() As String, ByVal i_Shb As Integer) As Boolean
        Dim a() As String
        Dim i As Integer

        Dim s As String = List_Box.Items(i_Shb)
        a = s.Trim.Split(">")
        s = a(4).Trim

        Dim sss As String
        Dim s_Link As String
        Dim s_LL As String
        Dim s_RR As String
        Dim s_RR_Right As String
        a = s.Trim.Split("\")
        If a.GetUpperBound(0) < 2 Then
            MsgBox("Неправильно записана формула расчетного показателя !!! !!!", MsgBoxStyle.Critical, List_Box.Items(i))
            Return True
        End If
        Dim s_Form As String = ""
        Dim s_Str As String
        For i = 0 To a.GetUpperBound(0)
            s_LL = a(i)
            s_RR = NN_Back(s_LL)

            ' s_Link is the text before the reference, such as an operator or parenthesis, copied
            ' unchanged.
            If s_RR.Length = s_LL.Length Then
                s_Link = ""
            Else
                s_Link = Mid$(s_LL, 1, s_LL.Length - s_RR.Length)
            End If

            If Not V_Link_Raschet(a_Link, s_RR, i_Shb) Then Exit For

            Dim s_Gr As String = ""
            Dim s_Str2 As String = ""
            Dim s_Right As String = ""

            If Not V_SG_Raschet(a, i, s_Gr, s_Str2, s_Right) Then Exit For

            s_Str = ""
            If s_Right.Trim.Length = 0 Then
                s_Form = s_Form & s_Link & s_RR & "\" & s_Gr & "\" & s_Str2
            Else
                If i = a.GetUpperBound(0) - 2 Then
                    s_Form = s_Form & s_Link & s_RR & "\" & s_Gr & "\" & s_Str2
                Else
                    s_Str = NN_Back(s_Right)
                    s_Form = s_Form & s_Link & s_RR & "\" & s_Gr & "\" & s_Str2 & Mid$(s_Right, 1, s_Right.Length - s_Str.Length)
                End If
            End If

            ' On the last reference the remainder after the column is appended whole and the walk
            ' ends.
            If i = a.GetUpperBound(0) - 2 Then
                s_Form = s_Form & s_Right
                Exit For
            Else
                a(i + 2) = s_Str
            End If
            ' With the For step this advances by two, as the column segment doubles as the next
            ' link segment.
            i = i + 1
            If i >= a.GetUpperBound(0) Then Exit For
        Next
        a_Shb(i_Shb) = "" & i_Shb + 1 & "= " & s_Form
    End Function

    ''' <summary>
    ''' For a code already in a_Menu, replaces the base period and sections when s_Base_Per is
    ''' later; the name in a(3) stays. A code not yet in a_Menu gets a new four-element entry.
    ''' </summary>
    Private Function Mod_A_Menu(ByRef a_Menu() As Object, ByVal s_FFF As String, ByVal s_Base_Per As String, ByVal s_YYYYMM As String, _
    ByRef a_RR() As Object, ByVal s_FormName As String) As Boolean
        Dim b_Found As Boolean = False
        For i = 0 To a_Menu.GetUpperBound(0)
            Dim a() As Object = a_Menu(i)
            If a(0) = s_FFF Then
                ' Both assignments after Then belong to the single-line If; base periods compare
                ' as "YYYYMM" strings.
                If s_Base_Per > a(1) Then a(1) = s_Base_Per : a(2) = a_RR
                b_Found = True
                Exit For
            End If
        Next

        If Not b_Found Then
            Dim a(3) As Object
            a(0) = s_FFF
            a(1) = s_Base_Per
            a(2) = a_RR
            a(3) = s_FormName
            ReDim Preserve a_Menu(a_Menu.GetUpperBound(0) + 1)
            a_Menu(a_Menu.GetUpperBound(0)) = a
        End If
    End Function

    ''' <summary>
    ''' Menu_Formul_Enabled sets both check marks itself: True selects per-cell mode with Menu_Reg
    ''' checked, False regional mode with Menu_Unique checked.
    ''' </summary>
    Private Sub Menu_Reg_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles Menu_Reg.Click
        If Me.Menu_Reg.Checked Then
            Menu_Formul_Enabled(False)
        Else
            Menu_Formul_Enabled(True)
        End If
    End Sub

    Private Sub Menu_Unique_Click(ByVal sender As System.Object, _
                    ByVal e As System.EventArgs) Handles Menu_Unique.Click
        If Me.Menu_Unique.Checked Then
            Menu_Formul_Enabled(True)
        Else
            Menu_Formul_Enabled(False)
        End If
    End Sub

    ''' <summary>
    ''' Replaces the tree with the folders a passport may be saved in. True means failure: no
    ''' STAT_WIN.INI, a True from the parameter readers, or a listed folder that does not exist.
    ''' Each folder becomes a root node " &gt;&gt; path" tagged with the path.
    ''' </summary>
    Private Function F_Tree(ByRef a_Cnf() As Object) As Boolean
        Dim a() As String = Nothing
        Dim s As String = IO.Directory.GetCurrentDirectory
        Dim s_File As String = s & "/STAT_WIN.INI"
        If IO.File.Exists(s_File) Then

            F_Tree = Parameter_Local(a_Cnf, a, "DIR_PASP", IO.File.ReadAllText(s_File, System.Text.Encoding.Default).ToUpper & vbCrLf)
            ' Folders without a drive (":\") pass no line of Parameter_Local: the configuration's list is used then.
            If IsNothing(a) Then F_Tree = Parameter_A_Cnf(a_Cnf, a, "DIR_PASP")
        Else
            F_Tree = True
        End If
        If F_Tree Then Exit Function

        For i = 0 To a.GetUpperBound(0)
            If Not IO.Directory.Exists(a(i)) Then
                F_Tree = True
                MsgBox("В файле STAT_WIN.INI указан несуществующий директорий !!!", MsgBoxStyle.Critical, a(i))
                Exit Function
            End If
        Next
        Dim Node As TreeNode
        For i = 0 To a.GetUpperBound(0)
            Node = Tree_View.Nodes.Add(a(i), " >> " & a(i))
            Node.Tag = a(i)
            Dim b As Boolean = _
           Scan_Folder(a(i), Node)
        Next
        Tree_View.Sort()
    End Function
    ''' <summary>
    ''' Adds one node per subfolder, tagged with its full path and filled recursively, then one per
    ''' .PSP file shown without extension; full-path tags let Tree_View_NodeMouseDoubleClick tell
    ''' folders from files.
    ''' </summary>
    Private Function Scan_Folder(ByVal s_Dir As String, _
    ByRef o_Node As TreeNode) As Boolean
        Dim i_Poz As Integer
        Dim s As String
        Dim s_Full As String
        Dim s_Ext As String
        Dim new_node As TreeNode
        Dim node_name As String

        ' Recursively list subdirectories.
        For Each subdir As String In IO.Directory.GetDirectories(s_Dir)
            s_Full = subdir
            i_Poz = s_Full.LastIndexOfAny("\/".ToCharArray)
            ' Mid is 1-based, so i_Poz + 2 starts right after the separator: "C:\A\B" has its last
            ' '\' at index 4 and yields "B".
            s_Ext = Mid(s_Full, i_Poz + 2)
            new_node = New TreeNode
            new_node.Text = " >> " & s_Ext
            new_node.Tag = s_Full
            o_Node.Nodes.Add(new_node)
            ' Recursively process the subdirectory.
            Dim b As Boolean = Scan_Folder(s_Full, new_node)
        Next

        For Each filename As String In IO.Directory.GetFiles(s_Dir)
            s_Full = filename
            i_Poz = s_Full.LastIndexOf(".")
            If i_Poz >= 0 Then
                s_Ext = Mid$(s_Full, i_Poz + 1)
                s_Ext = s_Ext.ToUpper
                If s_Ext = ".PSP" Then
                    i_Poz = s_Full.LastIndexOfAny("\/".ToCharArray)
                    s_Ext = Mid$(s_Full, i_Poz + 2)
                    ' Dropping the last four characters, ".PSP", shows "q.PSP" as "q".
                    s_Ext = Mid$(s_Ext, 1, s_Ext.Length - 4)
                    new_node = New TreeNode
                    new_node.Text = s_Ext
                    new_node.Tag = s_Full
                    o_Node.Nodes.Add(new_node)
                End If
            End If
        Next
    End Function
    ''' <summary>
    ''' Keeps the grid exactly over the tree area, where it is shown in place of the tree.
    ''' </summary>
    Private Sub Form1_Resize(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles Me.Resize
        With Me.Data_GridView
            If .Visible Then
                .Top = Tree_View.Top
                .Left = Tree_View.Left
                .Width = Tree_View.Width
                .Height = Tree_View.Height
            End If
        End With
    End Sub

    ''' <summary>
    ''' True: per-cell mode, region boxes hidden and dependent-line options enabled. False: regional
    ''' mode, region boxes refilled from STAT.g_A_Reg as "code - name", options disabled and
    ''' unchecked, and picked cells discarded with the list. The visible grid's marks are cleared in
    ''' both cases.
    ''' </summary>
    Private Function Menu_Formul_Enabled(ByVal b_True As Boolean) As Boolean
        Dim a() As Object

        If b_True = True Then
            Me.List_Box.Top = Tree_View.Top
            Me.Combo_Reg.Visible = False
            Me.Combo_RegBase.Visible = False
            Me.Label_Unique.Visible = False
            Me.Menu_Formul_APPG.Enabled = True
            Me.Menu_Formul_TMP.Enabled = True
            Me.Menu_Formul_UDVES.Enabled = True
            Me.Menu_Formul_Rang.Enabled = True
            Me.Menu_Formul_Index.Enabled = True
            Me.Menu_Formul_Calc.Enabled = True
            Me.Menu_Reg.Checked = True
            Me.Menu_Unique.Checked = False
            Dim ss As String = Me.Text
        Else

            ' The list moves down one and a half box heights to make room for the region boxes.
            Me.List_Box.Top = Tree_View.Top + 1.5 * Combo_Reg.Height
            Me.Combo_Reg.Visible = True
            Me.Combo_RegBase.Visible = True
            Me.Label_Unique.Visible = True

            a = STAT.g_A_Reg
            If Not b_True Then
                Combo_Reg.Items.Clear()
                Combo_RegBase.Items.Clear()
                For i As Integer = 0 To a.GetUpperBound(0)
                    Me.Combo_Reg.Items.Add(a(i)(0) & " - " & a(i)(1))
                    Me.Combo_RegBase.Items.Add(a(i)(0) & " - " & a(i)(1))
                Next
            End If

            Me.Menu_Formul_APPG.Enabled = False
            Me.Menu_Formul_TMP.Enabled = False
            Me.Menu_Formul_UDVES.Enabled = False
            Me.Menu_Formul_Rang.Enabled = False
            Me.Menu_Formul_Index.Enabled = False
            Me.Menu_Formul_Calc.Enabled = False
            If Me.Menu_Formul_APPG.Checked Then Me.Menu_Formul_APPG.Checked = False
            If Me.Menu_Formul_TMP.Checked Then Me.Menu_Formul_TMP.Checked = False
            If Me.Menu_Formul_UDVES.Checked Then Me.Menu_Formul_UDVES.Checked = False
            If Me.Menu_Formul_Rang.Checked Then Me.Menu_Formul_Rang.Checked = False
            If Me.Menu_Formul_Index.Checked Then Me.Menu_Formul_Index.Checked = False
            Me.Menu_Reg.Checked = False
            Me.Menu_Unique.Checked = True
            Dim ss As String = Me.Text
            If Not IsNothing(g_a_Pok) Then
                g_a_Pok = Nothing
                List_Box.Items.Clear()
                Btn_Save.Enabled = False
                Btn_Calc.Enabled = False
            End If
        End If

        With Me.Data_GridView
            If .Visible Then
                For i As Integer = 0 To Me.Data_GridView.RowCount - 1
                    For ii As Integer = 0 To Me.Data_GridView.Rows(i).Cells.Count - 1
                        Me.Data_GridView.Rows(i).Cells(ii).Value = ""
                    Next
                Next
            End If
        End With

    End Function

    ''' <summary>
    ''' Copies row count to a_SG(0) and column count to a_SG(1) for section i_RR; a_SG is unchanged
    ''' when the section is absent.
    ''' </summary>
    Private Function Found_A_SG(ByRef a_Menu_I() As Object, ByRef a_SG() As String, ByVal i_RR As Integer) As Boolean
        Dim a() As Object = a_Menu_I(2)
        For i As Integer = 0 To a.GetUpperBound(0)
            If a(i)(0) = i_RR Then
                a_SG(0) = a(i)(1)
                a_SG(1) = a(i)(2)
                Exit For
            End If
        Next
    End Function
    ''' <summary>
    ''' Builds the passport without the folder step, writes it as 1.PSP and calculates; s_File is
    ''' built as in Write_PaspZ, so Calc_Pasp gets the file just written.
    ''' </summary>
    Private Sub Btn_Calc_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles Btn_Calc.Click
        Me.Lbl.Text = Me.g_Lbl_Text
        Me.Numeric_UpDown.Visible = False
        Dim b As Boolean = Me.V_List_Box()
        If b Then Exit Sub

        Dim b_Save As Boolean = False
        If Menu_Reg.Checked Then
            Dim b_Save_1 As Boolean
            b = Pasp_Save(b_Save_1)
        Else
            b = Pasp2_Save(b_Save)
        End If
        If b Then
            Me.Btn_Calc.Enabled = False
            Exit Sub
        End If

        Dim s As String = STAT_Cod.F_Dir(STAT.g_A_CNF, "EXPORT")
        If s.Length = 0 Then s = IO.Directory.GetCurrentDirectory
        Dim s_File As String = s & "\1.PSP"
        b = Write_PaspZ(g_a_Pasp)
        If b Then
            MsgBox("ОШИБКА !!!", MsgBoxStyle.Critical, s_File)
            Exit Sub
        End If
        Calc_Pasp(g_a_Form, g_a_Cnf, s_File.ToUpper, Me.Text_YYYY.Text.Trim, Me.Text_MM.Text.Trim)
    End Sub
    Private Sub menu_Exit_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles Menu_Exit.Click

        Me.Close()
    End Sub

    ''' <summary>
    ''' The tag decides: three characters or fewer, such as a form node's code, do nothing; a file
    ''' path is refused; an existing folder from the save tree receives the passport; any other tag
    ''' is a section, code plus number, whose grid is built.
    ''' </summary>
    Private Sub Tree_View_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles Tree_View.NodeMouseDoubleClick
        Me.Check_Box.Visible = False
        Dim i As Integer
        Dim s As String = Tree_View.SelectedNode.Tag
        Dim b_Write As Boolean = False
        If s.Length > 3 Then
            If IO.File.Exists(s) Then
                MsgBox("Вы выбрали файл, а не директорий !!!", MsgBoxStyle.Critical, s)
            Else
                If IO.Directory.Exists(s) Then

                    b_Write = Write_Pasp(g_a_Pasp)
                    Exit Sub
                Else
                    Dim i_RR As Integer = Mid$(s, 4)
                    Dim s_FFF As String = Mid$(s, 1, 3)

                    With Me.Data_GridView
                        .Top = Me.Tree_View.Top
                        .Left = Me.Tree_View.Left
                        .Width = Me.Tree_View.Width
                        .Height = Me.Tree_View.Height
                    End With

                    Dim a() As Object
                    a = g_a_Menu
                    Dim a_Menu_I() As Object = Nothing

                    Dim b As Boolean = _
                    Found_A_MenuI(a, a_Menu_I, s_FFF)
                    Dim s_YYYYMM As String = a_Menu_I(1)

                    Dim a_SG(1) As String
                    b = Found_A_SG(a_Menu_I, a_SG, i_RR)

                    Me.Lbl.Text = s_FFF & " " & Mid$(s, 4) & " " & s_YYYYMM
                    g_Lbl_Text = Me.Lbl.Text

                    ' For "202306", form "001" and section 2 the path is
                    ' g_Dir_Form\2023_06.001\001_2306.<N_Char(2)>.TXT; without that file headers
                    ' fall back to "г.n" and "стр.n".
                    Dim s_FileName As String = STAT.g_Dir_Form & "\" & _
                    Mid$(s_YYYYMM, 1, 4) & "_" & Mid$(s_YYYYMM, 5, 2) & "." & s_FFF & "\" & _
                    s_FFF & "_" & Mid$(s_YYYYMM, 3, 4) & "." & N_Char(i_RR) & ".TXT"

                    Dim a_Form() As String
                    a_Form = Nothing
                    If IO.File.Exists(s_FileName) Then
                        Dim s_Form As String = _
                        IO.File.ReadAllText(s_FileName, System.Text.Encoding.Default)
                        Txt_Split(a_Form, s_Form, vbCrLf)
                    End If

                    With Me.Data_GridView
                        .ColumnCount = 1
                        .RowCount = 0
                        .Refresh()

                        If IsNothing(a_Form) Then
                            .Columns(0).Width = 33
                            .Columns(0).HeaderText = "г." & 1
                        Else
                            .Columns(0).Width = 99
                            ' i is still 0 here, so the file's first line heads column 0.
                            If i <= a_Form.GetUpperBound(0) Then
                                .Columns(0).HeaderText = a_Form(0)
                            End If
                        End If


                        For i = 1 To a_SG(1) - 1
                            .Columns.Add(New DataGridViewButtonColumn)
                            If IsNothing(a_Form) Then
                                .Columns(i).Width = 33
                                .Columns(i).HeaderText = "г." & i + 1
                            Else
                                .Columns(i).Width = 99
                                If i <= a_Form.GetUpperBound(0) Then
                                    Dim ss As String = a_Form(i).Trim
                                    If ss.Length > 0 Then
                                        Dim cc As Char = ss.Substring(0, 1)
                                        If Not IsNumeric(cc) Then
                                            ss = i + 1 & " - " & ss
                                        End If
                                    End If
                                    .Columns(i).HeaderText = ss
                                End If
                            End If

                        Next


                        For i = 0 To a_SG(0) - 1
                            Dim aRow As New DataGridViewRow()
                            If IsNothing(a_Form) Then
                                aRow.HeaderCell.Value = "стр." & i + 1
                            Else
                                ' Row headers follow the column headers in the file, so row i uses
                                ' line i + column count.
                                If i <= a_Form.GetUpperBound(0) - a_SG(1) Then
                                    aRow.HeaderCell.Value = a_Form(i + a_SG(1))
                                End If
                            End If
                            .Rows.Add(aRow)
                        Next
                        Dim bbb As Boolean = F_Met_Pok()
                        .Visible = True
                    End With

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Indexes become 1-based, so a header click gives 0: row headers go to Fill_Row, column
    ''' headers to Fill_Col, the corner does nothing. A cell click toggles its " +++ " mark, its key
    ''' and its list line.
    ''' </summary>
    Private Sub Data_GridView_CellClick1(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Data_GridView.CellClick
        Dim ii As Integer = e.RowIndex + 1
        Dim jj As Integer = e.ColumnIndex + 1
        If Me.Lbl.Text.Length = 0 Then
            Lbl.Text = Me.g_Lbl_Text
        End If
        ' Cell keys are cut from Lbl.Text, so a spinner prompt or empty label is replaced by the
        ' grid label first.
        If Me.Numeric_UpDown.Visible Then
            Me.Numeric_UpDown.Visible = False
            Me.Lbl.Text = Me.g_Lbl_Text
        End If
        If ii > 0 And jj > 0 Then
            Dim i_Poz_Left As Integer = Lbl.Text.LastIndexOf(" ")
            Dim s As String = Mid$(Lbl.Text, 1, i_Poz_Left) & " " & ii & " " & jj
            If Me.Data_GridView.CurrentCell.Value = "" Then
                Me.Data_GridView.CurrentCell.Value = " +++ "
                Dim b As Boolean = A_Pok_Add(g_a_Pok, s)
                b = Me.List_Add(s)
            Else
                Me.Data_GridView.CurrentCell.Value = ""
                If Not IsNothing(g_a_Pok) Then
                    i_Poz_Left = Array.IndexOf(g_a_Pok, s)
                    If i_Poz_Left >= 0 Then g_a_Pok(i_Poz_Left) = ""
                    Dim b As Boolean = List_Del(s)
                End If
            End If
        Else
            If jj = 0 And ii > 0 Then
                Dim b As Boolean = Fill_Row(ii)
            End If
            If ii = 0 And jj > 0 Then
                Dim b As Boolean = Fill_Col(jj)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Per-cell HTM layout: one header cell per list line, optionally renamed by Name_Pok, and one
    ''' data row holding "1\1\0" then "1\1\n" for list line n. Returns True on success, the reverse
    ''' of Mod_PASP.
    ''' </summary>
    Private Function Write_HTM(ByVal s_File As String) As Boolean
        Dim s_Head As String = "<html>" & vbCrLf & _
        "<head>" & vbCrLf & _
        "<meta http-equiv='Content-Language' content='ru'>" & vbCrLf & _
        "<meta http-equiv='Content-Type' content='text/html; charset=windows-1251'>" & vbCrLf & _
        "<meta name='GENERATOR' content='Microsoft FrontPage 4.0'>" & vbCrLf & _
        "<meta name='ProgId' content='FrontPage.Editor.Document'>" & vbCrLf & _
        "<title></title>" & vbCrLf & _
        "</head>" & vbCrLf & _
        "<body>" & vbCrLf & _
        "<p><font face='Times New Roman' size='2'>январь-отчетный_период</font></p>" & vbCrLf & _
        "<table border='2' width='760' height='89'>" & vbCrLf & _
        "<tr>" & vbCrLf & _
        "<td width='227' height='62' style='border-style: solid'></td>" & vbCrLf
        Dim s_STR_Pok As String = _
        "<td width='147' height='62' style='border-style: solid'>" & vbCrLf & _
        "<p align='center'<font size='2'>*</td>" & vbCrLf
        Dim s_STR_List As String = "</tr>" & vbCrLf & _
        "<tr>" & vbCrLf & _
        "<td width='227' height='15'><font size='2'><b>1\1\0</b></font></td>" & vbCrLf
        Dim s_STR As String = _
        "<td width='147' height='15'><p align='right'>" & vbCrLf & _
        "<font size='2'>1\1\1</font></td>" & vbCrLf
        Dim s_Last As String = "</tr>" & vbCrLf & _
        "</table>" & vbCrLf & _
        "</body>" & vbCrLf & _
        "</html>"

        For i As Integer = 0 To Me.List_Box.Items.Count - 1
            Dim s As String = Me.List_Box.Items(i)
            If Me.Check_Box.Checked Then Name_Pok(STAT.g_A_Form, s)
            Dim sss As String
            ' ">*<" in s_STR_Pok takes the line text, ">1\1\1<" in s_STR the line number.
            sss = s_STR_Pok.Replace(">*<", ">" & s & "<")
            s_Head = s_Head & sss
            sss = s_STR.Replace(">1\1\1<", ">1\1\" & i + 1 & "<")
            s_STR_List = s_STR_List & sss
        Next
        Dim s_Save As String = s_Head & s_STR_List & s_Last
        Write_HTM = True
        Try
            IO.File.WriteAllText(s_File, s_Save, System.Text.Encoding.Default)
        Catch ex As Exception
            MsgBox("Ошибка записи !!!", MsgBoxStyle.Critical, s_File)
            Write_HTM = False
        End Try
    End Function

    ''' <summary>
    ''' A form is offered when its base period is not later than the selected period, that period
    ''' lies between Min_Period and Max_Period, and the month fits its frequency. Entries are (code,
    ''' base period, sections, name), Mod_A_Menu keeping the latest qualifying base period per code;
    ''' the result becomes g_a_Menu and the tree.
    ''' </summary>
    Private Function F_Tree_Form(ByRef a_Form() As Object) As Boolean
        Dim s_Base_Per As String
        Dim i_Period As Integer
        Dim a_Period() As Object
        Dim a_RR() As Object
        Dim a() As Object
        Dim aa() As Object
        Dim s_Form_Period As String
        a = Nothing
        If Not IsNumeric(Text_YYYY.Text) OrElse Not IsNumeric(Text_MM.Text) Then
            MsgBox("Неправильно введены месяц и год !!!", MsgBoxStyle.Critical)
            Exit Function
        End If
        s_Form_Period = Text_YYYY.Text.Trim & N_Char(CType(Text_MM.Text.Trim, Integer))
        If IsNothing(a_Form) Then
            MsgBox("Не сформирован классификатор форм !!!", MsgBoxStyle.Critical, "ОШИБКА !!!")
            Exit Function
        End If
        For i = 0 To a_Form.GetUpperBound(0)
            aa = a_Form(i)
            a_RR = aa(i_FORM_RR)
            s_Base_Per = aa(i_FORM_BASE_PER)
            If s_Base_Per <= s_Form_Period Then
                i_Period = aa(i_FORM_PERIOD)
                If s_Form_Period >= Min_Period(a_Form) And s_Form_Period <= Max_Period(a_Form, aa, s_Form_Period) And Is_In_Period(CType(Text_MM.Text.Trim, Integer), i_Period) Then
                    If IsNothing(a) Then
                        ReDim a(0)
                        Dim bb() As Object
                        ReDim bb(3)
                        bb(0) = aa(i_FORM_COD)
                        bb(1) = aa(i_FORM_BASE_PER)
                        bb(2) = a_RR
                        bb(3) = aa(i_FORM_NAME)
                        a(0) = bb
                    Else
                        Dim b As Boolean = Mod_A_Menu(a, aa(i_FORM_COD), aa(i_FORM_BASE_PER), _
                        s_Form_Period, a_RR, aa(i_FORM_NAME))
                    End If
                End If
            End If
        Next
        If Not F_Tree_Form Then
            Dim b As Boolean = F_Tree_FFF(a)
            g_a_Menu = a
        End If
    End Function
    ''' <summary>
    ''' The last period a form is offered: the name up to the first '.' of a *.STOP file in its
    ''' base-period folder, e.g. "202112" from 202112.STOP, otherwise the selected period itself,
    ''' which lets the range check pass.
    ''' </summary>
    Private Function Max_Period(ByRef a_Form() As Object, ByRef aa() As Object, ByVal s_YYYYMM As String) As String
        Dim a() As String = Nothing
        Max_Period = s_YYYYMM
        Dim s, ss, sss As String
        s = aa(i_FORM_BASE_PER)
        ss = STAT.g_Dir_Form & "\" & s.Substring(0, 4) & "_" & s.Substring(4, 2) & "." & aa(i_FORM_COD)
        a = IO.Directory.GetFiles(ss, "*.STOP")
        If a.Length > 0 Then
            ss = a(0)
            Max_Period = ss.Substring(ss.LastIndexOfAny("\/".ToCharArray) + 1)
            Max_Period = Max_Period.Substring(0, Max_Period.IndexOf("."))
        End If
    End Function

    ''' <summary>
    ''' Each STAT_WIN entry starting with "SHIF" is split by F_Str at "//" into a file name and a
    ''' display text, listed as "text (file.txt)" when the file exists in the SHIF folder. The box
    ''' is shown only for two or more entries, and Add_A_Pasp uses it only while visible. Returns
    ''' True when Parameter_A_Cnf does.
    ''' </summary>
    Private Function F_Combo_Shif() As Boolean
        F_Combo_Shif = False
        Dim a() As String = Nothing
        Combo_Shif.Items.Clear()
        F_Combo_Shif = Parameter_A_Cnf(STAT.g_A_CNF, a, "STAT_WIN")
        If F_Combo_Shif Then Combo_Shif.Visible = False : Exit Function
        Dim s_Shif_1 As String = ""
        For i As Integer = 0 To a.GetUpperBound(0)
            Dim ss As String = ""
            Dim s As String = a(i).ToUpper
            If s.Length <= 4 Then Continue For
            If s.Substring(0, 4) <> "SHIF" Then Continue For
            s_Shif_1 = F_Str(s, "//", ss).ToString.Trim.ToUpper
            If s_Shif_1.Length = 0 Then Continue For
            Dim General_Shifr As String = F_Dir(STAT.g_A_CNF, "SHIF").Trim
            If General_Shifr.Length = 0 Then General_Shifr = IO.Directory.GetCurrentDirectory & "\SHIF"
            If Not IO.Directory.Exists(General_Shifr) Then Continue For
            ' A name without ".TXT" gets the extension, so "CODES" and "CODES.TXT" name the same
            ' file.
            If s_Shif_1.IndexOf(".TXT") = -1 Then s_Shif_1 = s_Shif_1 & ".TXT"
            Dim sFile_1 As String = General_Shifr & "\" & s_Shif_1
            If Not IO.File.Exists(sFile_1) Then Continue For
            Dim sText As String = ss & " (" & s_Shif_1.ToLower & ")"
            Combo_Shif.Items.Add(sText)
            Combo_Shif.Text = sText
        Next
        If Combo_Shif.Text.Trim.Length = 0 Then
            Combo_Shif.Visible = False
            Exit Function
        End If
        If Combo_Shif.Items.Count = 1 Then
            Combo_Shif.Visible = False
            Exit Function
        End If
        Combo_Shif.Width = Btn_Save.Left - Combo_Shif.Left - Btn_Save.Height
        Combo_Shif.Visible = True
    End Function

    Private Function Write_2HTM(ByVal s_File As String) As Boolean
        Dim s_Head As String = "<html>" & vbCrLf & _
        "<head>" & vbCrLf & _
        "<meta http-equiv='Content-Language' content='ru'>" & vbCrLf & _
        "<meta http-equiv='Content-Type' content='text/html; charset=windows-1251'>" & vbCrLf & _
        "<meta name='GENERATOR' content='Microsoft FrontPage 4.0'>" & vbCrLf & _
        "<meta name='ProgId' content='FrontPage.Editor.Document'>" & vbCrLf & _
        "<title></title>" & vbCrLf & _
        "</head>" & vbCrLf & _
        "<body>" & vbCrLf & _
        "<p><font SIZE='2' COLOR='#a31515'><b>январь-отчетный_период г.</b></font></p>" & vbCrLf & _
        "<table border='1' width='695'>" & vbCrLf & _
        "<tr>" & vbCrLf & _
        "<td width='263'>наименование_региона</td>" & vbCrLf & _
        "<td width='95'>" & vbCrLf & _
        "<p align='center'>Всего</td>" & vbCrLf & _
        "<td width='69'>АППГ</td>" & vbCrLf & _
        "<td width='69'>темпы" & vbCrLf & _
        "<p>прироста</td>" & vbCrLf

        If Not Me.Combo_RegBase.Text.Length = 0 Then
            s_Head = s_Head & _
    "<td width='104'>регион_сравнения</td>" & vbCrLf & _
    "<td width='104'>АППГ</td>" & vbCrLf & _
    "<td width='130'>темпы" & vbCrLf & _
    "<p>прироста</p>" & vbCrLf & _
    "<p>&nbsp;</p>" & vbCrLf & _
    "<p>&nbsp;</td>" & vbCrLf & _
    "<td width='130'>Уд.вес к региону" & vbCrLf & _
    "<p>сравнения</p>" & vbCrLf & _
    "<p>&nbsp;</td>" & vbCrLf
        End If

        s_Head = s_Head & "</tr>" & vbCrLf
        Dim s_STR_List As String
        If Me.Combo_RegBase.Text.Length = 0 Then
            s_STR_List = "<tr>" & vbCrLf & _
            "<td width='263'>наименование_строки</td>" & vbCrLf & _
            "<td width='95' align='right'>1\1\1</td>" & vbCrLf & _
            "<td width='69' align='right'>1\1\2</td>" & vbCrLf & _
            "<td width='69' align='right'>1\1\3</td>" & vbCrLf & _
            "</tr>" & vbCrLf
        Else
            s_STR_List = "<tr>" & vbCrLf & _
            "<td width='263'>наименование_строки</td>" & vbCrLf & _
            "<td width='95' align='right'>1\1\1</td>" & vbCrLf & _
            "<td width='69' align='right'>1\1\2</td>" & vbCrLf & _
            "<td width='69' align='right'>1\1\3</td>" & vbCrLf & _
            "<td width='104' align='right'>1\1\4</td>" & vbCrLf & _
            "<td width='104' align='right'>1\1\5</td>" & vbCrLf & _
            "<td width='130' align='right'>1\1\6</td>" & vbCrLf & _
            "<td width='130' align='right'>1\1\7</td>" & vbCrLf & _
            "</tr>" & vbCrLf
        End If

        Dim s_Last As String = "</table>" & vbCrLf & _
        "</body>" & vbCrLf & _
        "</html>" & vbCrLf

        s_Head = s_Head.Replace("регион_сравнения", Me.Combo_RegBase.Text)
        For i As Integer = 0 To Me.List_Box.Items.Count - 1
            Dim s As String = Me.List_Box.Items(i)
            If Me.Check_Box.Checked Then Name_Pok(STAT.g_A_Form, s)
            Dim sss As String
            sss = s_STR_List.Replace("наименование_строки", s)
            sss = sss.Replace("\1\", "\" & i + 1 & "\")
            s_Head = s_Head & sss
        Next

        Dim s_Save As String = s_Head & s_Last
        Write_2HTM = True
        Try
            System.IO.File.WriteAllText(s_File, s_Save, System.Text.Encoding.Default)
        Catch ex As Exception
            MsgBox("Ошибка записи !!!", MsgBoxStyle.Critical, s_File)
            Write_2HTM = False
        End Try
    End Function

    ''' <summary>
    ''' The F_Str calls walk "Форма FFF раздел RR стр.S гр.G", and Name_Pok_ uses the passed values
    ''' as form, section, row and column; s_Txt changes only when every part and the name are
    ''' non-empty.
    ''' </summary>
    Private Function Name_Pok(ByVal a_Form() As Object, ByRef s_Txt As String) As Boolean
        Dim s As String = ""
        Dim s_FFF As String = F_Str(s_Txt, " ", s)
        If s_FFF.Length = 0 Then Exit Function
        s = s.Trim
        Dim s_MM As String = F_Str(s, " ", s)
        If s_MM.Length = 0 Then Exit Function
        s = s.Trim
        Dim s_YY As String = F_Str(s, " ", s)
        s_YY = F_Str(s, " ", s)
        If s_YY.Length = 0 Then Exit Function
        s = s.Trim
        Dim s_Str As String = F_Str(s, ".", s)
        s_Str = F_Str(s, " ", s)
        If s_Str.Length = 0 Then Exit Function
        s = s.Trim
        Dim s_Gr As String = F_Str(s, ".", s)
        s_Gr = s
        If s_Gr.Length = 0 Then Exit Function
        s = Name_Pok_(a_Form, s_MM, s_YY, s_Str, s_Gr)
        If s.Length = 0 Then Exit Function
        s_Txt = s.ToLower
    End Function

    Private Function A_Shb2_Pok(ByRef a_Shb() As String, ByRef a_Link() As String, ByRef aa() As String, ByVal ii As Integer) As Boolean
        Dim i_Poz As Integer
        Dim s_Form As String = aa(1).Trim
        Dim s_Form_MM As String = aa(3).Trim
        s_Form_MM = N_Char(CType(s_Form_MM, Integer))
        Dim s_Form_PPV As String = NN_Back(aa(4))
        Dim s_Form_YY As String = NN_Back(aa(5))
        Dim i_Poz_Pok As Integer
        Dim s_Str As String
        Dim s_Str_Last As String
        Add_A2_Link(i_Poz, a_Link, s_Form, s_Form_MM)
        AAdd_S(a_Shb, "STR " & ii + 1)
        s_Str = "1 = " & i_Poz + 1 & "\" & s_Form_PPV & "\" & s_Form_YY
        AAdd_S(a_Shb, s_Str)
        s_Str = "2 = " & i_Poz + 2 & "\" & s_Form_PPV & "\" & s_Form_YY
        AAdd_S(a_Shb, s_Str)
        s_Str = "3 = 100* (g1- g2) / g2"
        AAdd_S(a_Shb, s_Str)
        s_Str = Me.Combo_RegBase.Text.Trim
        Dim s_Plus As String = "0"
        If s_Str.Length > 0 Then
            ' Combo_RegBase reads "code - name"; "45 - Name" gives "45".
            ii = s_Str.IndexOf("-")
            If ii >= 0 Then
                s_Plus = Mid$(s_Str, 1, ii - 1).Trim
            End If
        End If
        If s_Plus <> "0" Then
            s_Str = "4 = " & i_Poz + 1 & "\" & s_Form_PPV & "\" & s_Form_YY & "\" & s_Plus
            AAdd_S(a_Shb, s_Str)
            s_Str = "5 = " & i_Poz + 2 & "\" & s_Form_PPV & "\" & s_Form_YY & "\" & s_Plus
            AAdd_S(a_Shb, s_Str)
            s_Str = "6 = 100* (g4- g5) / g5"
            AAdd_S(a_Shb, s_Str)
            s_Str = "7 = 100* g1 / g4"
            AAdd_S(a_Shb, s_Str)
        End If
        AAdd_S(a_Shb, "DEC")
        AAdd_S(a_Shb, "3 2")
        If s_Plus <> "0" Then
            AAdd_S(a_Shb, "6 2")
            AAdd_S(a_Shb, "7 1")
        End If
    End Function

    Private Function A_Shb_Pok(ByRef a_Shb() As String, ByRef a_Link() As String, ByRef aa() As String, ByVal ii As Integer) As Boolean
        Dim i_Poz As Integer
        Dim s_Form As String = aa(1).Trim
        Dim s_Form_MM As String = aa(3).Trim
        s_Form_MM = N_Char(CType(s_Form_MM, Integer))
        Dim s_Form_PPV As String = NN_Back(aa(4))
        Dim s_Form_YY As String = NN_Back(aa(5))
        Dim i_Poz_Pok As Integer
        Add_A_Link(i_Poz, a_Link, s_Form, s_Form_MM)
        a_Shb(ii) = "" & ii + 1 & "= " & i_Poz + 1 & "\" & s_Form_PPV & "\" & s_Form_YY
    End Function
 
End Class
