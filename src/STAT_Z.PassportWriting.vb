' Assembles the query passport, a string array of numbered link lines, template formula lines and
' keyword sections, and writes it out. Add_A_Pasp builds it for per-cell mode into g_a_Pasp, and
' Add_A2_Pasp builds it for regional mode into the array passed in. Both finish by calling V_Old,
' which hands each prior-year link line to V_Old1 so that formulas of forms whose structure
' changed between the previous and the selected year are remapped through Found_Formul. Pasp2_Save
' collects the regional blocks from the list box first, and Write_PaspZ stores the result as 1.PSP
' with an HTM companion.
Imports System.IO

Partial Public Class STAT_Z
    ''' <summary>
    ''' Only link lines with both a ':' and a '-' past position 0 reach V_Old1, e.g. "2: 001 02 -1";
    ''' plain links such as "1: 001 02", section names such as "DAT" and formula lines such as "1=
    ''' 1\3\4" are skipped.
    ''' </summary>
    Public Function V_Old(ByRef a_Pasp() As String, ByVal a_Form() As Object) As Boolean
        Dim i As Integer
        Dim s As String

        For i = 0 To a_Pasp.Length() - 1
            s = a_Pasp(i).Trim
            If s.Length = 0 Then Continue For
            If s.IndexOf(":") <= 0 Then Continue For
            If s.IndexOf("-") <= 0 Then Continue For
            ' V_Old1 may blank other entries of this same array; the loop bound was fixed when the
            ' For started, so those entries are still visited and then dropped by the empty-length
            ' check.
            V_Old1(s, a_Pasp, a_Form)
        Next

    End Function
    ''' <summary>
    ''' Looks up the block "STR&lt;s_STR&gt;" in the old-structure table and returns, in s_Pok_New,
    ''' the right side of its line "&lt;s_GR&gt;=...". A right side containing '+', '-', '*' or '/' is
    ''' wrapped in parentheses so it can be substituted into a larger formula. The block ends at the
    ''' first line without '='. Returns False when the block is missing or empty.
    ''' </summary>
    Public Function Found_Formul(ByVal a_OLD() As String, ByRef s_Pok_New As String, ByVal s_STR As String, ByVal s_GR As String) As Boolean
        Dim a() As String = Nothing
        Dim s As String
        Dim i As Integer
        s = ""
        For i = 0 To a_OLD.Length - 1
            s = a_OLD(i)
            ' The header comparison is exact and case-sensitive, which is why V_Old1 upper-cases
            ' the table and removes its spaces first; s_STR "3" matches only a line "STR3".
            If s = "STR" & s_STR Then
                ' Stepping past the header before Exit For leaves i on the first formula line,
                ' where the second loop resumes with "For i = i".
                i = i + 1
                Found_Formul = True
                Exit For
            End If
        Next
        If Found_Formul Then
            For i = i To a_OLD.Length - 1
                s = a_OLD(i)
                If s.IndexOf("=") < 0 Then Exit For
                A_AddS(a, s)
            Next
        End If
        ' a also stays Nothing when the header is the last line or is followed directly by a line
        ' without '=', so both count as a missing block.
        If IsNothing(a) Then Found_Formul = False : Exit Function
        For i = 0 To a.Length - 1
            s = a(i)
            s_Pok_New = s.Substring(0, s.IndexOf("="))
            If s_Pok_New = s_GR Then
                s_Pok_New = s.Substring(s.IndexOf("=") + 1)
                ' An operator counts only past position 0: "G1+G2" becomes "(G1+G2)", while "-5"
                ' stays as it is.
                If s_Pok_New.IndexOf("+") > 0 Or _
                    s_Pok_New.IndexOf("-") > 0 Or _
                    s_Pok_New.IndexOf("*") > 0 Or _
                    s_Pok_New.IndexOf("/") > 0 Then
                    s_Pok_New = "(" & s_Pok_New & ")"
                End If
                Exit For
            End If
        Next
    End Function
    ''' <summary>
    ''' Writes the passport to 1.PSP in the configured EXPORT folder, or in the current directory
    ''' when none is set, then an HTM of the same name. True means failure; Btn_Calc_Click builds
    ''' the same path to pass to Calc_Pasp.
    ''' </summary>
    Private Function Write_PaspZ(ByRef a_Pasp() As String) As Boolean
        Dim i_Poz As Integer
        Dim s As String = ""
        Dim ss As String = ""
        Dim sss As String
        Dim s_File As String
        sss = F_Dir(STAT.g_A_CNF, "EXPORT")
        If sss.Length = 0 Then sss = IO.Directory.GetCurrentDirectory
        s_File = sss & "\1.PSP"
        ' Mod_PASP returns True when the write failed, so the message is shown and no HTM is
        ' attempted.
        Write_PaspZ = Mod_PASP(a_Pasp, s_File)
        If Write_PaspZ Then
            MsgBox("Запрос не сохранен в файл !!!", MsgBoxStyle.Information, s_File)
            Write_PaspZ = True
            Exit Function
        End If
        ' A checked Menu_Reg means per-cell mode and the Write_HTM layout; otherwise Write_2HTM is
        ' used. The HTM name replaces the last three characters, so "…\1.PSP" becomes "…\1.HTM",
        ' and both writers return True on success, hence the Not.
        If Me.Menu_Reg.Checked Then
            Dim b As Boolean = Write_HTM(Mid$(s_File, 1, s_File.Length - 3) & "HTM")
            If Not b Then
                MsgBox("Запрос не сохранен в файл !!!", MsgBoxStyle.Information, s_File)
                Write_PaspZ = True
            End If
        Else
            Dim b As Boolean = Write_2HTM(Mid$(s_File, 1, s_File.Length - 3) & "HTM")
            If Not b Then
                MsgBox("Запрос не сохранен в файл !!!", MsgBoxStyle.Information, s_File)
                Write_PaspZ = True
            End If
        End If
    End Function
    ''' <summary>
    ''' Regional counterpart of Pasp_Save: only list lines whose first word is "ФОРМА" contribute,
    ''' each through A_Shb2_Pok, which appends a whole STR block to aaaa and a link pair to aa. When
    ''' no such line exists, a message is shown and True is returned.
    ''' </summary>
    Private Function Pasp2_Save(ByVal b_Save As Boolean) As Boolean
        Dim a() As String = Nothing
        Dim aa() As String = Nothing
        Dim aaa() As String = Nothing
        Dim aaaa() As String = Nothing
        Dim i As Integer
        For i = 0 To List_Box.Items.Count - 1
            Dim s As String = List_Box.Items(i)
            Dim aa1() As String = s.Split(" ")
            If aa1(0).ToUpper = "ФОРМА" Then
                A_Shb2_Pok(aaaa, aa, aa1, i)
            End If
        Next
        If Not IsNothing(aaaa) AndAlso Not IsNothing(aa) Then
            Dim bbb As Boolean = Add_A2_Pasp(aaaa, aa, g_a_Pasp)

            ' With b_Save the form tree is replaced by the folder tree from F_Tree; the file is
            ' written only when a folder is double-clicked, and the caption set here is what
            ' Btn_Save_Click checks to cancel.
            If b_Save Then
                Me.Numeric_UpDown.Visible = False
                Me.Tree_View.Nodes.Clear()
                Me.Lbl.Text = "Выберите директорий для записи и сделайте двойной щелчек !!!"
                Me.Data_GridView.Visible = False
                Me.Btn_Save.Text = "Отменить запись"
                b_Save = F_Tree(g_a_Cnf)
            End If
        Else
            MsgBox("Запрос не сохранен !!!", MsgBoxStyle.Critical, "ОШИБКА !!!")
            Pasp2_Save = True
        End If
    End Function
    ''' <summary>
    ''' Rebuilds g_a_Pasp in a fixed order: numbered links, an optional code-table line, then DAT
    ''' with the template lines, DEC, RANG and ind, separated by blank lines; V_Old runs on the
    ''' finished array.
    ''' </summary>
    Private Function Add_A_Pasp(ByRef a_Shb() As String, _
    ByRef a_Link() As String, _
    ByRef a_Rang() As String, _
    ByRef a_Ind() As String) As Boolean
        g_a_Pasp = Nothing
        Dim i As Integer
        ' Link numbers are 1-based positions in a_Link, the numbers the A_Shb_ builders write as
        ' i_Poz + 1: a_Link(0) "001 02" becomes "1: 001 02" and is referenced as "1\row\col".
        For i = 0 To a_Link.GetUpperBound(0)
            AAdd_S(g_a_Pasp, i + 1 & ": " & a_Link(i))
        Next
        AAdd_S(g_a_Pasp, "")
        Dim s As String
        Dim ss As String
        Dim aRR_All() As String = Nothing
        Dim aa() As String
        ' Items of Combo_Shif read "text (file.txt)" as F_Combo_Shif builds them; the two F_Str
        ' calls cut at "(" and ")" to get the line written here.
        If Me.Combo_Shif.Visible Then
            s = ""
            F_Str(Me.Combo_Shif.Text, "(", s)
            ss = ""
            s = F_Str(s, ")", ss)
            AAdd_S(g_a_Pasp, s)
            AAdd_S(g_a_Pasp, "")
        End If
        AAdd_S(g_a_Pasp, "DAT")
        For i = 0 To a_Shb.GetUpperBound(0)
            AAdd_S(g_a_Pasp, a_Shb(i))
            s = List_Box.Items(i)
            If s.IndexOf("темпы прироста в процентах") >= 0 Then
                AAdd_S(aRR_All, i + 1 & " 2")
            End If
            If s.IndexOf("удельный вес") >= 0 Then
                AAdd_S(aRR_All, i + 1 & " 1")
            End If
            If s.IndexOf(">>") >= 0 Then
                aa = s.Split(">")
                AAdd_S(aRR_All, i + 1 & " " & aa(aa.GetUpperBound(0)))
            End If
        Next
        AAdd_S(g_a_Pasp, "")
        If Not IsNothing(aRR_All) Then
            AAdd_S(g_a_Pasp, "DEC")
            For i = 0 To aRR_All.GetUpperBound(0)
                AAdd_S(g_a_Pasp, aRR_All(i))
            Next
        End If
        AAdd_S(g_a_Pasp, "")
        If Not IsNothing(a_Rang) Then
            AAdd_S(g_a_Pasp, "RANG")
            For i = 0 To a_Rang.GetUpperBound(0)
                AAdd_S(g_a_Pasp, a_Rang(i))
            Next
        End If
        AAdd_S(g_a_Pasp, "")
        If Not IsNothing(a_Ind) Then
            AAdd_S(g_a_Pasp, "ind")
            For i = 0 To a_Ind.GetUpperBound(0)
                AAdd_S(g_a_Pasp, a_Ind(i))
            Next
        End If
        V_Old(g_a_Pasp, STAT.g_A_Form)

    End Function
    ''' <summary>
    ''' Regional passport: links, the STR blocks, then a COD section with the region code chosen in
    ''' Combo_Reg, or "0" when the box is empty.
    ''' </summary>
    Private Function Add_A2_Pasp(ByRef a_Shb() As String, _
    ByRef a_Link() As String, _
    ByRef a_Pasp() As String) As Boolean
        a_Pasp = Nothing
        Dim i As Integer
        For i = 0 To a_Link.GetUpperBound(0)
            AAdd_S(a_Pasp, i + 1 & ": " & a_Link(i))
        Next
        Dim s As String
        AAdd_S(a_Pasp, "")
        For i = 0 To a_Shb.GetUpperBound(0)
            AAdd_S(a_Pasp, a_Shb(i))
        Next
        AAdd_S(a_Pasp, "")
        AAdd_S(a_Pasp, "COD")
        s = Me.Combo_Reg.Text.Trim
        If s.Length > 0 Then
            ' Combo_Reg items read "code - name"; Mid$ is 1-based, so i - 1 characters stop before
            ' the space ahead of '-': "45 - Name" gives i = 3 and "45".
            i = s.IndexOf("-")
            If i >= 0 Then
                s = Mid$(s, 1, i - 1).Trim
            End If
        Else
            s = "0"
        End If
        AAdd_S(a_Pasp, s)
        V_Old(a_Pasp, STAT.g_A_Form)

    End Function

    ''' <summary>
    ''' Builds a cell name from the section text file of the base period valid for the selected year
    ''' and month: the column's header line plus, lower-cased, the text NN yields from the row's
    ''' line. Returns "" when the period, the file, the form entry or the row is not found.
    ''' </summary>
    Private Function Name_Pok_(ByVal a_Form() As Object, _
    ByVal s_FFF As String, ByVal s_RR As String, _
    ByVal s_Str As String, ByVal s_Gr As String) As String
        Dim a() As Object
        Dim aa_Str_Gr() As Integer
        Dim bbb As Boolean
        Dim i As Integer
        Dim i_Gr As Integer
        Dim s_Period As String = ""
        Dim s_Dir_YYYY As String = ""
        Dim ss1 As String = ""
        Dim ss As String = ""
        Dim s As String = ""
        Dim aa() As String
        Dim sss As String
        Name_Pok_ = ""
        bbb = Found_BasePer(a_Form, STAT.Text_YYYY.Text, N_Char(CType(STAT.Text_MM.Text, Integer)), s_FFF, s_Period)
        If Not bbb Then Exit Function
        ' For period "202306", form "001" and section 2 the file is
        ' g_Dir_Form\2023_06.001\001_2306.<N_Char(2)>.TXT.
        s_Dir_YYYY = STAT.g_Dir_Form & "\" & _
        s_Period.Substring(0, 4) & "_" & s_Period.Substring(4) & "." & s_FFF
        ss1 = s_Dir_YYYY & "\" & s_FFF & "_" & s_Period.Substring(2, 2) & s_Period.Substring(4) & "." & _
        N_Char(CType(s_RR, Integer)) & ".TXT"
        If Not File.Exists(ss1) Then Exit Function
        aa = Nothing
        If IO.File.Exists(ss1) Then
            ss = File.ReadAllText(ss1, System.Text.Encoding.Default)
            Txt_Split(aa, ss, vbCrLf)
            i_Gr = CType(s_Gr, Integer)
            If i_Gr > aa.GetUpperBound(0) Then Exit Function
        End If

        a = Nothing
        ReDim aa_Str_Gr(1)
        For i = 0 To a_Form.GetUpperBound(0)
            ' a_Form entries are indexed by the i_FORM_ values set in STAT_Z_Load; element
            ' i_FORM_RR lists sections as (number, row count, column count).
            If (a_Form(i)(i_FORM_COD) = s_FFF) And a_Form(i)(i_FORM_BASE_PER) = s_Period Then
                a = a_Form(i)(i_FORM_RR)
                Exit For
            End If
        Next
        If IsNothing(a) Then Exit Function
        For i = 0 To a.GetUpperBound(0)
            If CType(a(i)(0), Integer) = CType(s_RR, Integer) Then
                aa_Str_Gr(0) = a(i)(1)
                aa_Str_Gr(1) = a(i)(2)
                Exit For
            End If
        Next
        i_Gr = CType(s_Gr, Integer)
        If i > aa.GetUpperBound(0) Then Exit Function
        Name_Pok_ = aa(i_Gr - 1)
        i = CType(s_Str, Integer)
        sss = ""
        If i <= aa.GetUpperBound(0) - aa_Str_Gr(1) + 1 Then
            sss = aa(i + aa_Str_Gr(1) - 1)
            sss = NN(sss, s)
            Name_Pok_ = Name_Pok_ & " " & s.ToLower.Trim
        Else
            Name_Pok_ = ""
        End If

    End Function
End Class
