''' <summary>
''' Builds a tree with one top-level node for each data directory, labelled by period and form code,
''' and then runs a format check on the files in each directory. F_TREE scans the folder in
''' STAT.g_Dir_Dat and looks up each directory's code in the form catalogue STAT.g_A_Form. It stores
''' the directory path in the node's Tag. Button1 then walks the nodes, and V_Format picks the
''' catalogue entry that is valid for the period. V_Format_ compares that entry's section
''' descriptions against each section file, and mismatches become red child nodes. Changing the
''' filter text rebuilds the tree and enables the button again.
''' </summary>
Public Class STAT_Format
    Public g_Excel As Object
    Private Sub STAT_Format_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Button1.Enabled = True
        g_Excel = Nothing
        F_TREE("")
        If Tree_View.Nodes.Count = 0 Then Button1.Enabled = False Else Tree_View.Sort()
    End Sub
    Private Function F_TREE(ByVal s_Filter As String) As Boolean
        Dim a_Dir() As String, Index As Integer
        Dim s_Dir As String, s_cod As String
        Dim s_year_mon As String, i As Integer, j As Integer
        Dim l_Node As TreeNode, s As String
        F_TREE = False
        Tree_View.Nodes.Clear()
        s_Dir = STAT.g_Dir_Dat
        ' An empty filter takes every directory; otherwise the first two characters are dropped,
        ' so the filter "202403" gives the pattern "DAT_2403.???".
        If s_Filter.Length = 0 Then a_Dir = IO.Directory.GetDirectories(s_Dir, "DAT_????.???") _
           Else a_Dir = IO.Directory.GetDirectories(s_Dir, "DAT_" & s_Filter.Substring(2) & ".???")
        If a_Dir.Length > 0 Then
            ' All paths share one parent, so sorting orders them by the period digits and then by
            ' the code.
            Array.Sort(a_Dir)
            For j = 0 To a_Dir.GetUpperBound(0)
                s_Dir = a_Dir(j).ToUpper() : i = s_Dir.LastIndexOfAny("\/".ToCharArray)
                s = s_Dir.Substring(i + 1) : s_cod = "" : s = F_Str(s, ".", s_cod)
                ' A directory produces a node only if its code after the dot is numeric and its
                ' period part has exactly four digits; any other directory is skipped without a
                ' node.
                If IsNumeric(s_cod) Then
                    s_year_mon = "" : s = F_Str(s, "DAT_", s_year_mon)
                    If IsNumeric(s_year_mon) And s_year_mon.Length = 4 Then
                        ' A 5000 cut-off on the four digits decides the century: "9912" is above
                        ' 5000 and becomes "1999 12", while "2403" becomes "2024 03".
                        If CType(s_year_mon, Int32) > 5000 Then s = "19" & s_year_mon.Substring(0, 2) & " " & s_year_mon.Substring(2, 2) _
                           Else s = "20" & s_year_mon.Substring(0, 2) & " " & s_year_mon.Substring(2, 2)
                        Index = A_Scan1(STAT.g_A_Form, s_cod)
                        ' An uncatalogued code gets a red node with no Tag, so Button1_Click skips
                        ' it. NodeText_Abcent keeps a single such node per code even when several
                        ' periods share that code.
                        If Index = -1 Then
                            l_Node = New TreeNode() : s = "ФОРМА НЕ КАТАЛОГИЗИРОВАНА !!! - " & s_cod
                            If NodeText_Abcent(s) Then l_Node.Text = s : l_Node.ForeColor = Color.Red : Tree_View.Nodes.Add(l_Node)
                        Else
                            l_Node = New TreeNode() : l_Node.Text = s & " - " & s_cod & " ( " & STAT.g_A_Form(Index)(STAT.i_FORM_NAME) _
                            & " )" : l_Node.Tag = s_Dir : Tree_View.Nodes.Add(l_Node)
                        End If
                    End If
                End If
            Next

        End If
    End Function

    ''' <summary>
    ''' Returns True when no top-level node has exactly this text; child nodes are not compared.
    ''' </summary>
    Private Function NodeText_Abcent(ByVal ss As String) As Boolean
        NodeText_Abcent = True
        For Each SubNode As TreeNode In Tree_View.Nodes
            If SubNode.Text = ss Then Return False
        Next
    End Function

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim a_F() As String, s_Dir As String, g68 As Boolean
        Dim i As Integer, a_Node As TreeNode

        Progress_Bar.Minimum = 0 : Progress_Bar.Maximum = Tree_View.Nodes.Count
        For i = 0 To Tree_View.Nodes.Count - 1
            Progress_Bar.Value = i + 1 : a_Node = Tree_View.Nodes(i) : With a_Node
                s_Dir = .Tag
                ' Only nodes with a Tag are checked, so red uncatalogued nodes are left as they
                ' are.
                If Not IsNothing(s_Dir) Then
                    ' Only files with a two-character extension count as data; a directory with
                    ' none is marked blue with a no-data prefix.
                    a_F = IO.Directory.GetFiles(s_Dir, "*.??")
                    If a_F.Length = 0 Then .ForeColor = Color.Blue : .Text = "!!! НЕТ ДАННЫХ - " & .Text : Continue For
                    g68 = V_Format(s_Dir.ToUpper, a_Node)
                    ' Green also covers the case where V_Format found no catalogue entry for the
                    ' period, because nothing was checked.
                    If g68 Then .ForeColor = Color.Red Else .ForeColor = Color.Green
                End If
            End With
        Next
        ' The button stays disabled after a run, so prefixes and child nodes are not added twice
        ' until the filter rebuilds the tree.
        Button1.Enabled = False : Progress_Bar.Value = 0
        MsgBox("Форматный контроль завершен !!!", MsgBoxStyle.Information)
    End Sub
    '==================================================================
    Private Function V_Format(ByVal s_Dir As String, ByRef o_Node As TreeNode) As Boolean
        Dim a_Rr() As Object, s_cod As String
        Dim i As Integer, a_Inf() As String
        Dim g69 As Boolean, n_Node As TreeNode, gg As Boolean, k As Integer
        Dim s As String, a_F() As String = Nothing, s_year_mon As String = "", cod_Form As String = "", s_base As String
        a_Rr = Nothing : a_Inf = Nothing : V_Format = False
        s_base = ""
        ' The code is the text after the last dot. Cutting off four characters assumes that code
        ' has three characters.
        s_cod = s_Dir.Substring(s_Dir.LastIndexOf(".") + 1)
        s_year_mon = s_Dir.Substring(0, s_Dir.Length - 4)
        s_year_mon = F_Str(s_year_mon, "DAT_", cod_Form)
        ' The period becomes six digits for comparison; for example "2403" gives "202403".
        If CType(cod_Form, Int32) > 5000 Then s = "19" & cod_Form Else s = "20" & cod_Form
        For i = 0 To STAT.g_A_Form.GetUpperBound(0)
            If STAT.g_A_Form(i)(STAT.i_FORM_COD) = s_cod Then A_AddS(a_F, STAT.g_A_Form(i)(STAT.i_FORM_BASE_PER))
        Next
        ' A form code can appear in several catalogue rows, each with its own base period. The
        ' latest base period not after the data period wins, compared as strings: with "201901"
        ' and "202201" and the period "202403", the choice is "202201". If none qualifies, no
        ' section is checked and the result is False.
        If Not IsNothing(a_F) Then
            Array.Sort(a_F)
            For i = a_F.GetUpperBound(0) To 0 Step -1
                If a_F(i) <= s Then s_base = a_F(i) : Exit For
            Next
            If s_base.Length > 0 Then
                For i = 0 To STAT.g_A_Form.GetUpperBound(0)
                    If STAT.g_A_Form(i)(STAT.i_FORM_COD) = s_cod And STAT.g_A_Form(i)(STAT.i_FORM_BASE_PER) = s_base Then a_Rr = STAT.g_A_Form(i)(STAT.i_FORM_RR) : Exit For
                Next

                g69 = False
                ' Each element of a_Rr holds a section number, the catalogued maximum row number
                ' and the column count, the same order used in the node text below.
                For i = 0 To a_Rr.GetUpperBound(0)
                    a_Inf = Nothing
                    ' a_Inf is reset for each section, so each red section node lists only its own
                    ' messages.
                    gg = V_Format_(s_Dir, a_Rr(i), STAT.g_A_Reg, a_Inf)
                    If gg Then
                        g69 = True
                        n_Node = New TreeNode() : n_Node.Text = "раздел " & N_Char(a_Rr(i)(0)) & " ( строк - " & CStr(a_Rr(i)(1)) & ", граф - " & CStr(a_Rr(i)(2)) & " )"
                        n_Node.ForeColor = Color.Red : o_Node.Nodes.Add(n_Node)
                        For k = 0 To a_Inf.GetUpperBound(0)
                            Dim n_Node_2 As New TreeNode()
                            n_Node_2.Text = a_Inf(k) : n_Node_2.ForeColor = Color.Red : n_Node.Nodes.Add(n_Node_2)
                        Next
                    End If
                Next
            End If
        End If
        Return g69
    End Function
    '==================================================================
    Private Function V_Format_(ByVal s_Dir As String, ByVal a_RR() As Int32, ByVal a_Reg() As Object, ByRef a_Inf() As String) As Boolean
        Dim a_F() As String, i As Integer, a_Data() As String, j As Integer, Index As Integer
        Dim s_Strok As String, s_Gr() As String
        Dim f69 As Boolean
        Dim N_Razdel As Int32 = a_RR(0)
        Dim s_Razdel As String = ""
        V_Format_ = False
        a_F = IO.Directory.GetFiles(s_Dir, "*." & N_Char(N_Razdel))
        For i = 0 To a_F.GetUpperBound(0)
            s_Razdel = "" : s_Strok = a_F(i).Trim() : s_Strok = s_Strok.Substring(s_Strok.LastIndexOfAny("\/".ToCharArray) + 1)
            Dim s_key As String = F_Str(s_Strok, ".", s_Strok)
            ' A file is checked only if the key taken from its name is numeric and found in a_Reg;
            ' the second column of that a_Reg entry supplies the label used in messages.
            If IsNumeric(s_key) Then
                Index = A_Scan(a_Reg, s_key)
                If Index >= 0 Then
                    s_Razdel = a_Reg(Index)(1)
                    s_Strok = IO.File.ReadAllText(a_F(i), System.Text.Encoding.Default).Trim() : Del_All(s_Strok)
                    ' A file that is empty after cleanup, or that holds a single line, is reported
                    ' as destroyed data and skipped.
                    If s_Strok.Length = 0 Then f69 = True : A_AddS(a_Inf, s_Razdel & " ( " & s_key & " ) - разрушены данные !!!") : Continue For
                    a_Data = Nothing : Txt_Split(a_Data, s_Strok, vbCrLf)
                    If a_Data.Length <= 1 Then f69 = True : A_AddS(a_Inf, s_Razdel & " ( " & s_key & " ) - разрушены данные !!!") : Continue For
                    For j = 0 To a_Data.GetUpperBound(0)
                        ' A line is a data row only if it has a space after its first character
                        ' and a numeric first token; that token is the row number.
                        s_Strok = a_Data(j).Trim() : If s_Strok.Length = 0 OrElse s_Strok.IndexOf(" ") <= 0 Then Continue For
                        ' Splitting on single spaces means consecutive spaces produce empty
                        ' tokens, and these count as columns.
                        s_Gr = s_Strok.Split(" ")
                        If Not IsNumeric(s_Gr(0)) Then Continue For
                        ' The first wrong column count, or a row number above the catalogued
                        ' maximum, records one message and stops checking this file; the remaining
                        ' files are still checked.
                        If s_Gr.Length - 1 <> a_RR(2) Then f69 = True : A_AddS(a_Inf, s_Razdel & " ( " & s_key & " ) - количество граф ( " & s_Gr.Length - 1 & " ) не равно каталогизированному значению !!!") : Exit For
                        If CType(s_Gr(0), Int32) > a_RR(1) Then f69 = True : A_AddS(a_Inf, s_Razdel & " ( " & s_key & " ) - количество строк ( " & s_Gr(0) & " ) не равно каталогизированному значению !!!") : Exit For
                    Next
                End If
            End If
        Next
        Return f69
    End Function


    Private Sub Text_Filter_TextChanged(sender As Object, e As EventArgs) Handles Text_Filter.TextChanged
        Dim s As String = Text_Filter.Text.Trim()
        ' Lengths other than 0 and 6 leave the tree unchanged, so a new tree is built only when
        ' the text is empty or a complete six-character filter.
        If s.Length = 0 Then F_TREE("") Else If s.Length = 6 Then F_TREE(s)
        If s.Length = 0 OrElse s.Length = 6 Then Button1.Enabled = Tree_View.Nodes.Count > 0
    End Sub
    '===============================================================================================
    Private Function F_() As Boolean
    End Function
    '===============================================================================================
End Class
