''' <summary>
''' Shows statistical report forms as a tree and fills deeper levels only when a node is selected.
''' The top level is grouped either by form code then base period, or by base period then form. On
''' load, a_Form is filled through Stat_Log.F_A_Form_Log and F_Tree builds the top level.
''' Tree_View_AfterSelect then routes each selection by node depth and Tag to FFF_AfterSelect,
''' Add_Node_RR or Add_Ops. Add_Ops_ reads a section's .TXT and .OLD files, and Add_Ops_Str and
''' Add_Ops_Gr list row and column descriptors that V_Sopost and V_Sopost_G colour by matching them
''' against the .OLD formulas. Every handler searches the shared a_Form, so it must be loaded before
''' any selection is handled.
''' </summary>
Public Class STAT_FFF
    ''' <summary>
    ''' Each element is itself indexed by the STAT.i_FORM_* constants (code, name, period, base
    ''' period, sections). One code can appear in several rows with different base periods, which is
    ''' why FFF_AfterSelect collects base periods per code.
    ''' </summary>
    Private a_Form() As Object
    Private Sub STAT_FFF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim b1 As Boolean
        ' a_Form is cleared first, so the tree and all later lookups use only what F_A_Form_Log
        ' leaves in it.
        a_Form = Nothing
        b1 = Stat_Log.F_A_Form_Log(a_Form, STAT.g_A_CNF)
        If b1 = False Then
            ' The tree is built only when F_A_Form_Log returns False, from the same a_Form the
            ' handlers below search.
            F_Tree(STAT.b_FormCod, STAT.g_A_CNF, a_Form)
        End If
    End Sub
    ''' <summary>
    ''' Builds only the top level of the tree and leaves deeper levels to Tree_View_AfterSelect.
    ''' When b_FormCod is True it adds one node per distinct form code; otherwise it adds one node
    ''' per distinct base period. The a_Form parameter hides the field of the same name, but the
    ''' load handler passes the field. Rez is never set, so the result is always False.
    ''' </summary>
    Private Function F_Tree(ByVal b_FormCod As Boolean, ByVal a_CNF() As Object, ByVal a_Form() As Object) As Boolean
        Dim Rez As Boolean
        Dim i_Row, i_Cod, i_Period As Integer
        Dim s_Write, s_Read As String
        Dim aWork() As String, Node As System.Windows.Forms.TreeNode

        Dim A_(,) As String
        Rez = False
        i_Period = 0
        aWork = Nothing
        ' Clearing first keeps a repeated load from doubling the top-level nodes.
        Tree_View.Nodes.Clear()

        If b_FormCod = True Then
            ' A_ScanS returning -1 is treated as "not yet in aWork", so aWork ends up holding each
            ' form code once, in first-seen order until the sort below.
            For i_Row = 0 To a_Form.GetUpperBound(0)
                s_Write = a_Form(i_Row)(STAT.i_FORM_COD)
                i_Cod = STAT_Cod.A_ScanS(aWork, s_Write)
                If i_Cod = -1 Then
                    STAT_Cod.A_AddS(aWork, s_Write)
                End If
            Next

            ' The sort runs while aWork still holds bare codes, so the nodes are ordered by code
            ' and not by name.
            Array.Sort(aWork)
            For i_Row = 0 To aWork.GetUpperBound(0)
                s_Write = aWork(i_Row)
                ' The name shown comes from the row index A_Scan1 returns for this code. If rows
                ' with the same code carry different names, only that row's name is used.
                i_Cod = STAT_Cod.A_Scan1(a_Form, s_Write)
                i_Period = a_Form(i_Cod)(STAT.i_FORM_PERIOD)
                ' The code is put first in the node text, e.g. code "123" with name "X" gives "123
                ' - X". FFF_AfterSelect and Tree_View_AfterSelect later take the code back out of
                ' this text with F_Str and a space.
                aWork(i_Row) = s_Write & " - " & a_Form(i_Cod)(STAT.i_FORM_NAME)
            Next

            ' These code nodes get no Tag. In this mode Tree_View_AfterSelect recognises them by
            ' having no Parent.
            For i_Row = 0 To aWork.GetUpperBound(0)
                s_Write = aWork(i_Row)
                Node = New System.Windows.Forms.TreeNode
                Node.Text = s_Write
                Tree_View.Nodes.Add(Node)
            Next
        Else
            For i_Row = 0 To a_Form.GetUpperBound(0)
                ' Base period values must be at least six characters long, because the display
                ' below reads Substring(0, 4) and Substring(4, 2).
                s_Write = a_Form(i_Row)(STAT.i_FORM_BASE_PER)
                i_Cod = STAT_Cod.A_ScanS(aWork, s_Write)
                If i_Cod = -1 Then
                    STAT_Cod.A_AddS(aWork, s_Write)
                End If
            Next

            Array.Sort(aWork)
            For i_Row = 0 To aWork.GetUpperBound(0)
                s_Write = aWork(i_Row)
                Node = New System.Windows.Forms.TreeNode
                ' The Tag keeps the unsplit value, e.g. "202312", which is shown as "2023 12".
                ' Tree_View_AfterSelect recognises these nodes by IsNumeric(.Tag) and compares the
                ' Tag with i_FORM_BASE_PER.
                Node.Tag = s_Write
                Node.Text = s_Write.Substring(0, 4) & " " & s_Write.Substring(4, 2)
                Tree_View.Nodes.Add(Node)
            Next
        End If

        Return Rez
    End Function

    ''' <summary>
    ''' Turns the number of reports per year into a Russian word: 1 annual, 2 half-yearly, 4
    ''' quarterly, 12 monthly. Any other value returns "", and FFF_AfterSelect then leaves out the
    ''' bracketed part.
    ''' </summary>
    Private Function F_s_Period(ByVal i_Period As Integer) As String
        Dim Rez As Boolean = False
        Dim s_Rez As String = ""
        Select Case i_Period
            Case 1
                s_Rez = "годовая"
            Case 2
                s_Rez = "полугодовая"
            Case 4
                s_Rez = "квартальная"
            Case 12
                s_Rez = "ежемесячная"
        End Select

        Return s_Rez
    End Function
    ''' <summary>
    ''' Runs for a top-level code node in code mode and fills it with one child per distinct base
    ''' period of that code. Each child's text carries the period word, and its Tag is what
    ''' Tree_View_AfterSelect's IsNumeric check and Add_Node_RR's base-period match rely on.
    ''' </summary>
    Private Function FFF_AfterSelect(ByRef o_Node As System.Windows.Forms.TreeNode) As Boolean
        Dim Rez As Boolean = False
        Dim i_Row, i_Cod As Integer
        Dim s_Write, s_Read, s_FFF, s_NewText As String
        Dim aWork(), sPeriod As String

        Dim Node As System.Windows.Forms.TreeNode
        sPeriod = "ежемесячная"
        aWork = Nothing
        With o_Node
            s_FFF = .Text
            ' The code is recovered from the "code - name" text that F_Tree built, then compared
            ' with i_FORM_COD.
            s_NewText = STAT_Cod.F_Str(s_FFF, " ", "").ToString.Trim
            aWork = Nothing
            For i_Row = 0 To a_Form.GetUpperBound(0)
                If s_NewText = a_Form(i_Row)(STAT.i_FORM_COD) Then
                    s_Read = a_Form(i_Row)(STAT.i_FORM_BASE_PER)
                    ' F_s_Period receives the period column as stored in the row, and an unmapped
                    ' value yields no bracket.
                    sPeriod = F_s_Period(a_Form(i_Row)(STAT.i_FORM_PERIOD))
                    If sPeriod.Length > 0 Then
                        s_Read &= " ( " + sPeriod + " )"
                    End If
                    ' Distinct strings are collected, so two rows with the same base period and
                    ' the same period word give one child.
                    i_Cod = STAT_Cod.A_ScanS(aWork, s_Read)
                    If i_Cod = -1 Then
                        STAT_Cod.A_AddS(aWork, s_Read)
                    End If
                End If
            Next
            ' Every string starts with the base period digits, so sorting puts the periods in
            ' ascending order.
            Array.Sort(aWork)
            ' Existing children are dropped so that selecting the same code again rebuilds the
            ' list instead of adding to it.
            o_Node.Nodes.Clear()
            Dim i As Integer
            For i_Row = 0 To aWork.GetUpperBound(0)
                ' A space is inserted after the year, e.g. "202312 ( ежемесячная )" becomes "2023
                ' 12 ( ежемесячная )".
                s_Write = aWork(i_Row).Substring(0, 4) & " " & aWork(i_Row).Substring(4)
                Node = New System.Windows.Forms.TreeNode
                Node.Text = s_Write
                i = s_Write.IndexOf("(")
                ' A "(" is present only when a period word was appended. In that case the Tag is
                ' built through F_Str from the unsplit string; otherwise the Tag is the unsplit
                ' string itself.
                If i > 0 Then
                    Node.Tag = STAT_Cod.F_Str(aWork(i_Row), "(", s_Write).ToString.Trim
                Else
                    Node.Tag = aWork(i_Row)
                End If
                .Nodes.Add(Node)
            Next
            .Expand()
        End With

        Return Rez
    End Function

    ''' <summary>
    ''' Acts only on section nodes, whose text starts with "раздел" as Add_Node_RR writes it; every
    ''' other node passed in does nothing. It climbs to the ancestors to find the form code and base
    ''' period and takes the first matching a_Form row's section list. It then picks the entry for
    ''' the selected section and hands that entry's two title arrays to Add_Ops_.
    ''' </summary>
    Private Function Add_Ops(ByRef o_Node As System.Windows.Forms.TreeNode) As Boolean
        Dim bRR As Object()
        Dim Str_Title() As String
        Dim Gr_Title() As String
        Dim Str_RR() As String
        Dim Rez As Boolean
        Dim i_Row, i_Cod As Integer
        Dim s_Write, s_Read, s_RR, s_FFF, s_FFF_COD, s_FFF_BASEPER, s_NewText As String
        Dim aWork(), sPeriod As String

        Dim Node As System.Windows.Forms.TreeNode
        bRR = Nothing
        Gr_Title = Nothing
        Str_Title = Nothing
        Str_RR = Nothing
        With o_Node
            s_NewText = .Text
            ' IndexOf returning 0 means the text starts with the word. Group headers and
            ' descriptor nodes, which also reach this method through Tree_View_AfterSelect, fail
            ' this test.
            If s_NewText.IndexOf("раздел") = 0 Then

                s_FFF_BASEPER = ""
                ' The tree order differs by mode. In code mode the path is code → period →
                ' section, so the period Tag is on Parent and the code text is on Parent.Parent.
                ' In period mode the path is period → form → section, so it is the other way
                ' round.
                If STAT.b_FormCod = True Then
                    s_NewText = .Parent.Parent.Text
                    s_FFF_COD = STAT_Cod.F_Str(s_NewText, " ", "").ToString.Trim
                    s_FFF_BASEPER = .Parent.Tag
                Else
                    s_NewText = .Parent.Text
                    s_FFF_COD = STAT_Cod.F_Str(s_NewText, " ", "").ToString.Trim
                    s_FFF_BASEPER = .Parent.Parent.Tag
                End If

                For i_Row = 0 To a_Form.GetUpperBound(0)
                    ' Only the first row matching both code and base period is used, because of
                    ' the Exit For.
                    If s_FFF_COD = a_Form(i_Row)(STAT.i_FORM_COD) And s_FFF_BASEPER = a_Form(i_Row)(STAT.i_FORM_BASE_PER) Then
                        bRR = a_Form(i_Row)(STAT.i_FORM_RR)

                        Exit For
                    End If
                Next
                s_NewText = .Text
                s_RR = STAT_Cod.F_Str(s_NewText, " ", s_NewText).ToString.Trim
                s_RR = STAT_Cod.F_Str(s_NewText, " ", s_NewText).ToString.Trim
                ' Each bRR element is indexed as (0) section id, (1) and (2) title arrays. The
                ' section id is compared with what F_Str extracts from the "раздел …" node text.
                For i_Row = 0 To bRR.GetUpperBound(0)
                    If bRR(i_Row)(0) = s_RR Then
                        ' Add_Node_RR counts element 1 as rows (строк) and element 2 as columns
                        ' (граф). Add_Ops_ therefore receives element 1 as a_Str and element 2 as
                        ' a_Gr, whatever the local variable names suggest.
                        Gr_Title = bRR(i_Row)(1)
                        Str_Title = bRR(i_Row)(2)
                        Exit For
                    End If
                Next

                Add_Ops_(o_Node, s_FFF_COD, s_RR, s_FFF_BASEPER, Gr_Title, Str_Title)
            End If
        End With

        Return Rez
    End Function

    ''' <summary>
    ''' Adds a "column descriptors" group node under o_Node with one child per entry of a_Gr, then
    ''' lets V_Sopost_G mark those children against the .OLD text. The a_Str parameter is not read
    ''' here.
    ''' </summary>
    Private Function Add_Ops_Gr(ByRef o_Node As System.Windows.Forms.TreeNode, s_TXT As String, ByVal a_Str() As String, ByVal a_Gr() As String, ByVal aa() As String, ByVal a_OLD() As String, ByVal s_FFF As String, ByVal s_RR As String) As Boolean
        Dim Rez As Boolean = False
        Dim Node, Node0 As System.Windows.Forms.TreeNode
        Dim s_Descrip, s_Line As String
        s_Descrip = ""
        s_Line = ""
        With o_Node
            Node0 = New System.Windows.Forms.TreeNode
            Node0.Text = s_TXT

            .Nodes.Add(Node0)
            Dim j, i_Pos As Integer
            ' aa is Nothing when Add_Ops_ found no .TXT file or found it empty, and then the
            ' column names are shown without descriptions.
            If IsNothing(aa) = True Then
                For j = 0 To a_Gr.GetUpperBound(0)
                    Node = New System.Windows.Forms.TreeNode
                    Node.Text = a_Gr(j)
                    Node0.Nodes.Add(Node)
                Next
            Else
                For j = 0 To a_Gr.GetUpperBound(0)
                    Node = New System.Windows.Forms.TreeNode
                    ' Column j is paired with line j of the .TXT file, so the file's first lines
                    ' describe the columns. Columns past the end of the file keep their bare name.
                    If j <= aa.GetUpperBound(0) Then
                        Node.Text = a_Gr(j) & " - " & aa(j)
                    Else
                        Node.Text = a_Gr(j)
                    End If
                    Node0.Nodes.Add(Node)
                Next
            End If
            V_Sopost_G(Node0, a_OLD, s_FFF, s_RR)
        End With
        Return Rez
    End Function

    ''' <summary>
    ''' Marks row descriptor nodes under o_Node against the .OLD sections in a_OLD. A row found
    ''' there whose formula, as rendered by F_S_Sopost, is non-empty is shown with that text in
    ''' brackets in red. A row not found is tagged "несопоставима" (not comparable) in white on
    ''' black. Either outcome turns the group node red. Nothing happens when a_OLD is Nothing, that
    ''' is, when no .OLD file was found.
    ''' </summary>
    Private Function V_Sopost(ByRef o_Node As System.Windows.Forms.TreeNode, ByVal a_OLD() As String, ByVal s_FFF As String, ByVal s_RR As String) As Boolean
        Dim Rez As Boolean = False
        Dim b1 As Boolean = False
        Dim i, i1, i_Pos As Integer
        i = 0
        i_Pos = 0
        Dim Node As System.Windows.Forms.TreeNode
        Dim s_NewText, s_Word, s_Write, s_NN, s_Comment As String
        s_NewText = ""
        s_Write = ""
        s_Comment = ""
        s_Word = ""
        Node = Nothing

        If IsNothing(a_OLD) = False Then
            For Each Node In o_Node.Nodes
                s_NewText = Node.Text
                ' Position 0 does not count as a dash, so only text with something before the dash
                ' is split into word and comment.
                i_Pos = s_NewText.IndexOf("-")

                If i_Pos > 0 Then
                    s_Word = STAT_Cod.F_Str(s_NewText, "-", s_NewText).ToString.Trim
                    ' s_Comment takes whatever s_NewText holds after the F_Str call, and that is
                    ' what is shown after the dash when the node is rewritten.
                    s_Comment = s_NewText
                Else
                    s_Word = s_NewText
                End If
                b1 = False
                ' After Exit For, i still points at the matching entry, and the code below uses
                ' it. When nothing matches, i ends at a_OLD.Length, but then b1 is False and i is
                ' not used.
                For i = 0 To a_OLD.Length - 1
                    s_Write = a_OLD(i)
                    s_NewText = STAT_Cod.F_Str(s_Write, vbCrLf, s_Write).ToString.Trim
                    If s_NewText = s_Word Then
                        b1 = True
                        Exit For
                    End If
                Next

                If b1 = True Then
                    s_NewText = F_S_Sopost(a_OLD(i), s_Word, s_RR, s_FFF)
                    If s_NewText.Length > 0 Then
                        If i_Pos > 0 Then
                            Node.Text = s_Word & " ( " & s_NewText & " ) - " & s_Comment
                        Else
                            Node.Text = s_Word & " ( " & s_NewText & " )"
                        End If
                        Node.ForeColor = Color.Red
                        Node.BackColor = Color.White

                        o_Node.ForeColor = Color.Red
                        o_Node.BackColor = Color.White
                    End If
                Else
                    If i_Pos > 0 Then
                        s_NewText = s_Word & " ( несопоставима ) - " & s_Comment
                        ' Only the variant with a comment is upper-cased; the bare variant keeps
                        ' its case.
                        s_NewText = s_NewText.ToUpper
                        Node.Text = s_NewText
                    Else
                        Node.Text = s_Word & " ( несопоставима )"
                    End If

                    Node.ForeColor = Color.White
                    Node.BackColor = Color.Black
                    o_Node.ForeColor = Color.Red
                    o_Node.BackColor = Color.White
                End If

            Next
        End If
        Return Rez

    End Function

    ''' <summary>
    ''' Turns one .OLD formula into a readable list of references. Each operand longer than one
    ''' character is split into a form code (first three characters of s_All) and a section (the
    ''' rest). For example, s_All "12302" gives form "123" and section "02". Same form and section
    ''' gives just the line, same form but other section gives "р.02 стр.&lt;line&gt;", and another
    ''' form adds "ф.123". Single-character items such as the operators from F_a_POK are copied
    ''' between spaces.
    ''' </summary>
    Private Function F_S_Sopost(sss As String, ByVal s_NN As String, ByVal s_RR As String, ByVal s_FFF As String) As String
        Dim Rez As Boolean = False
        Dim i As Integer = 0
        Dim s_Rez As String = ""
        Dim s_All As String = ""
        Dim s_FFF_Ref As String = ""
        Dim s_Pok As String = ""
        Dim s_RR_Ref As String = ""
        Dim c_Sim As Char
        Dim Razd(), SS() As String
        Razd = F_a_POK(sss)

        If Razd.Length > 0 Then

            For i = 0 To Razd.Length - 1
                sss = Razd(i).Trim
                If sss.Length > 1 Then

                    s_All = STAT_Cod.F_Str(sss, "\", sss)
                    s_FFF_Ref = s_All.Substring(0, 3)
                    s_Pok = STAT_Cod.F_Str(sss, "\", sss)
                    s_RR_Ref = s_All.Substring(3)
                    If s_FFF_Ref = s_FFF Then
                        If s_RR_Ref = s_RR Then
                            s_Rez &= " " & s_Pok
                        Else
                            s_Rez &= " р." & s_RR_Ref & " стр." & s_Pok
                        End If
                    Else
                        s_Rez &= " ф." + s_FFF_Ref + " р." & s_RR_Ref & " стр." & s_Pok
                    End If
                Else
                    s_Rez &= " " & Razd(i) & " "
                End If
            Next
        End If
        ' s_Pok, s_RR_Ref and s_FFF_Ref still hold the values from the last operand. If that
        ' operand names the row itself (line s_NN in this section and form), the result is
        ' emptied, so a formula ending in a reference to its own row is not flagged.
        If s_Pok <> s_NN Or s_RR_Ref <> s_RR Or s_FFF_Ref <> s_FFF Then
            s_Rez = s_Rez.Trim
        Else
            s_Rez = ""
        End If


        Return s_Rez
    End Function

    ''' <summary>
    ''' Splits a formula into operands and operators. Each of + - * / closes the current operand and
    ''' is added as an item of its own. For example, "A+B*C" gives "A", "+", "B", "*", "C". A
    ''' leading or doubled operator produces an empty operand, and a formula with no operator gives
    ''' a one-element array.
    ''' </summary>
    Private Function F_a_POK(sss As String) As String()
        Dim Rez As Boolean = False
        Dim i As Integer = 0
        Dim s_Word As String = ""
        Dim c_Sim As Char = ""
        Dim a_Rez() As String = Nothing
        sss = sss.Trim
        STAT_Cod.F_Str(sss, "=", sss)
        ' A line break is appended so the vbCrLf separator passed to F_Str is always present in
        ' the text.
        sss &= vbCrLf
        sss = STAT_Cod.F_Str(sss, vbCrLf, s_Word)
        s_Word = ""

        For i = 0 To sss.Length - 1
            c_Sim = sss.Substring(i, 1)
            If c_Sim = "+" Or c_Sim = "-" Or c_Sim = "*" Or c_Sim = "/" Then
                STAT_Cod.A_AddS(a_Rez, s_Word)
                STAT_Cod.A_AddS(a_Rez, c_Sim)
                s_Word = ""
            Else
                s_Word &= c_Sim
            End If
        Next
        ' The text after the last operator is added after the loop, so the final operand is never
        ' lost.
        STAT_Cod.A_AddS(a_Rez, s_Word)
        Return a_Rez
    End Function

    ''' <summary>
    ''' Like V_Sopost, but for column descriptors. Only the first non-empty a_OLD entry is used, and
    ''' it is split into lines of the form "name = formula". A column whose formula yields a value
    ''' different from its own name is shown in red with that value in brackets. A column with no
    ''' line is tagged "несопоставима" in white on black, but unlike in V_Sopost this does not turn
    ''' the group node red.
    ''' </summary>
    Private Function V_Sopost_G(ByRef o_Node As System.Windows.Forms.TreeNode, ByVal a_OLD() As String, ByVal s_FFF As String, ByVal s_RR As String) As Boolean
        Dim Rez As Boolean = False
        Dim b1 As Boolean = False
        Dim i, i1, i_Pos, i_Size As Integer
        Dim s_NewText, s_Word, s_Seek, s_Write, s_NN As String
        Dim s_Pok, s_Comment, s_Text(), sss As String
        Dim Node As System.Windows.Forms.TreeNode
        i = 0
        i_Pos = 0
        i_Size = 0
        s_NewText = ""
        s_Word = ""
        s_NN = ""
        s_Seek = ""
        s_Comment = ""
        s_Pok = ""
        s_Text = Nothing

        Node = Nothing

        If IsNothing(a_OLD) = False Then
            For Each Node In o_Node.Nodes
                s_NewText = Node.Text
                i_Pos = s_NewText.IndexOf("-")

                If i_Pos > 0 Then
                    s_Write = STAT_Cod.F_Str(s_NewText, "-", s_NewText).ToString.Trim
                    s_Comment = s_NewText
                Else
                    s_Write = s_NewText
                End If
                b1 = False
                ' Only the first non-empty section is searched. If every entry is empty, s_Pok
                ' stays empty, no column matches, and all columns are marked not comparable.
                For i = 0 To a_OLD.Length - 1
                    s_Pok = a_OLD(i)
                    If s_Pok.Length > 0 Then
                        Exit For
                    End If
                Next
                If s_Pok.Length > 0 Then
                    STAT_Cod.F_Str(s_Pok, vbCrLf, s_Pok)
                    STAT_Cod.Txt_Split(s_Text, s_Pok, vbCrLf)
                    For i = 0 To s_Text.Length - 1
                        s_NewText = s_Text(i)
                        s_Word = STAT_Cod.F_Str(s_NewText, "=", s_NewText).ToString.Trim
                        ' After Exit For, i keeps the index of the matching line, which the
                        ' formula extraction below relies on.
                        If s_Word = s_Write Then
                            b1 = True
                            Exit For
                        End If
                    Next
                End If

                If b1 = True Then
                    ' For a formula with more than one operand, s_NewText keeps the value from
                    ' this F_Str call and is what gets compared with the column name.
                    s_NewText = STAT_Cod.F_Str(s_Text(i), "=", s_Pok).ToString.Trim
                    s_Pok = s_Pok.Trim
                    s_Text = F_a_POK(s_Pok)
                    If s_Pok.Length > 0 Then
                        ' A single-operand formula is split on "\" and its third part is compared
                        ' instead, so such an operand must contain at least two backslashes; e.g.
                        ' "a\b\c" gives "c".
                        If s_Text.Length = 1 Then
                            s_Pok = s_Text(0)
                            s_Text = s_Pok.Split("\")
                            s_NewText = s_Text(2)
                        End If


                        If s_NewText <> s_Write Then
                            If i_Pos > 0 Then
                                Node.Text = s_Write & " ( " & s_NewText & " ) - " & s_Comment
                            Else
                                Node.Text = s_Write & " ( " & s_NewText & " )"
                            End If

                            Node.ForeColor = Color.Red
                            Node.BackColor = Color.White

                            o_Node.ForeColor = Color.Red
                            o_Node.BackColor = Color.White
                        End If

                    End If
                Else
                    If i_Pos > 0 Then
                        s_NewText = s_Write & " ( несопоставима ) - " & s_Comment
                        s_NewText = s_NewText.ToUpper
                        Node.Text = s_NewText
                    Else
                        Node.Text = s_Write & " ( несопоставима )"
                    End If

                    Node.ForeColor = Color.White
                    Node.BackColor = Color.Black
                End If
            Next
        End If
        Return Rez
    End Function

    ''' <summary>
    ''' Fills the selected node with one child per section of the first a_Form row matching code
    ''' s_FFF and base period ss. A section child is red, and its parent is turned red too, when
    ''' File_OLD_Exists finds an .OLD file for it. The "раздел" text prefix is what lets Add_Ops
    ''' handle these children when they are selected.
    ''' </summary>
    Private Function Add_Node_RR(ByVal s_FFF As String, ByVal ss As String) As Boolean
        Dim Rez As Boolean
        Dim bRR As Object(), OO_Node, n_Node As System.Windows.Forms.TreeNode
        Dim s_BasePer As String = ""
        Dim Gr_Title(), Str_Title() As String
        Dim i_Row As Integer
        bRR = Nothing
        OO_Node = Tree_View.SelectedNode
        For i_Row = 0 To a_Form.GetUpperBound(0)
            If s_FFF = a_Form(i_Row)(STAT.i_FORM_COD) And ss = a_Form(i_Row)(STAT.i_FORM_BASE_PER) Then
                bRR = a_Form(i_Row)(STAT.i_FORM_RR)
                Exit For
            End If
        Next

        With OO_Node
            ' Old children are removed so that reselecting the node rebuilds the section list.
            .Nodes.Clear()

            For i_Row = 0 To bRR.GetUpperBound(0)
                n_Node = New System.Windows.Forms.TreeNode
                Gr_Title = bRR(i_Row)(1)
                Str_Title = bRR(i_Row)(2)

                ' For example, section id "1" with a 5-entry element 1 and a 3-entry element 2
                ' gives "раздел 1 ( строк - 5, граф - 3 )".
                n_Node.Text = "раздел " & bRR(i_Row)(0) & " ( строк - " & Gr_Title.Length & ", граф - " & Str_Title.Length & " )"
                n_Node.Tag = "раздел " & bRR(i_Row)(0)
                If File_OLD_Exists(s_BasePer, s_FFF, ss, bRR(i_Row)(0)) Then
                    .ForeColor = Color.Red
                    n_Node.ForeColor = Color.Red
                End If
                .Nodes.Add(n_Node)
                .Expand()
            Next

        End With
        Return Rez
    End Function
    ''' <summary>
    ''' Checks the same two .OLD locations that Add_Ops_ reads, so a red section means Add_Ops_ will
    ''' find its formulas. For base period "202312", form F and section R (after N_Char), it looks
    ''' first for "F_2312.R.OLD" in the FORM folder, then in its subfolder "2023_12.F". The s_File
    ''' argument is overwritten and not read.
    ''' </summary>
    Private Function File_OLD_Exists(ByVal s_File As String, ByVal s_FFF As String, ByVal s_YYYYMM As String, ByVal s_RR As String) As Boolean
        Dim Rez As Boolean = False
        Dim s_MM As String = s_YYYYMM.Substring(2)
        s_RR = STAT_Cod.N_Char(s_RR)
        s_File = STAT_Cod.F_Dir(STAT.g_A_CNF, "FORM") & "\" & s_FFF & "_" & s_MM & "." & s_RR & ".OLD"
        If System.IO.File.Exists(s_File) = True Then
            Rez = True
        Else
            s_File = STAT_Cod.F_Dir(STAT.g_A_CNF, "FORM") & "\" & s_YYYYMM.Substring(0, 4) & "_" & s_YYYYMM.Substring(4) & "." & s_FFF & "\" & s_FFF & "_" & s_MM & "." & s_RR & ".OLD"
            If System.IO.File.Exists(s_File) = True Then
                Rez = True
            End If
        End If

        Return Rez
    End Function

    ''' <summary>
    ''' Routes a selection by mode and by node kind. In code mode, a root node lists periods, a node
    ''' with a numeric Tag (a period) lists sections, and anything else goes to Add_Ops. In period
    ''' mode, a numeric Tag (a period root) lists that period's forms, and a form node lists
    ''' sections.
    ''' </summary>
    Private Sub Tree_View_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles Tree_View.AfterSelect
        Dim bRR As Object(), OO_Node, n_Node As System.Windows.Forms.TreeNode
        Dim i_Row, i_Cod As Integer

        Dim aWork(), sPeriod As String
        Dim s_Write, s_FFF, s_RR, s_Read, s_NewText, s_OO_Text As String
        sPeriod = "ежемесячная"
        aWork = Nothing
        bRR = Nothing
        Dim gr1() As String = Nothing, Str1() As String = Nothing



        s_OO_Text = ""
        If STAT.b_FormCod = True Then
            OO_Node = Tree_View.SelectedNode
            With OO_Node
                If IsNothing(.Parent) Then
                    FFF_AfterSelect(OO_Node)
                Else
                    ' Period nodes made by FFF_AfterSelect are expected to have numeric Tags.
                    ' Section nodes carry "раздел …" and descriptor nodes carry no Tag, so both
                    ' fail this test and go to Add_Ops, which ignores anything that is not a
                    ' section.
                    If IsNumeric(.Tag) Then
                        s_Write = .Parent.Text
                        s_NewText = ""
                        s_FFF = STAT_Cod.F_Str(s_Write, " ", s_NewText).ToString.Trim
                        s_NewText = .Tag
                        Add_Node_RR(s_FFF, s_NewText)
                    Else
                        Add_Ops(OO_Node)
                    End If
                End If
            End With
        Else
            OO_Node = Tree_View.SelectedNode
            With OO_Node
                If IsNumeric(.Tag) Then
                    s_NewText = .Tag
                    ' Forms are listed in a_Form row order with no de-duplication, after the
                    ' period's old children are cleared.
                    .Nodes.Clear()
                    For i_Row = 0 To a_Form.GetUpperBound(0)
                        If s_NewText = a_Form(i_Row)(STAT.i_FORM_BASE_PER) Then
                            s_FFF = a_Form(i_Row)(STAT.i_FORM_COD)
                            s_Write = s_FFF & " - " & a_Form(i_Row)(STAT.i_FORM_NAME)
                            n_Node = New System.Windows.Forms.TreeNode
                            n_Node.Text = s_Write
                            ' The Tag repeats the "code - name" text so that a later selection can
                            ' take the code from it and recognise a form node.
                            n_Node.Tag = s_Write
                            .Nodes.Add(n_Node)
                        End If
                    Next
                    .Expand()

                Else
                    s_NewText = .Tag
                    If IsNothing(s_NewText) = False Then
                        s_Write = STAT_Cod.F_Str(s_NewText, " - ", s_NewText)
                        ' Only a numeric form code identifies a form node. Section tags fail this
                        ' test and go to Add_Ops, and descriptor nodes have no Tag, so the If
                        ' above skips them.
                        If IsNumeric(s_Write) Then
                            s_NewText = .Parent.Tag
                            If IsNumeric(s_NewText) Then
                                Add_Node_RR(s_Write, s_NewText)
                            End If
                        Else
                            Add_Ops(OO_Node)
                        End If
                    End If

                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Adds a "row descriptors" group node with one child per entry of a_Str, then lets V_Sopost
    ''' mark those children. The .TXT lines for rows follow the column lines, so row i reads
    ''' aa(a_Gr.GetUpperBound(0) + i + 1). For example, with three columns (upper bound 2), row 0
    ''' reads aa(3).
    ''' </summary>
    Private Function Add_Ops_Str(ByRef o_Node As System.Windows.Forms.TreeNode, s_TXT As String, ByVal a_Str() As String, ByVal a_Gr() As String, ByVal aa() As String, ByVal a_OLD() As String, ByVal s_FFF As String, ByVal s_RR As String) As Boolean
        Dim Rez As Boolean = False
        Dim Node, Node0 As System.Windows.Forms.TreeNode
        Dim s_Descrip, s_Line As String
        s_Descrip = ""
        s_Line = ""
        With o_Node
            Node0 = New System.Windows.Forms.TreeNode
            Node0.Text = s_TXT

            .Nodes.Add(Node0)
            Dim i, i_Pos As Integer
            If IsNothing(aa) = True Then
                For i = 0 To a_Str.GetUpperBound(0)
                    Node = New System.Windows.Forms.TreeNode
                    Node.Text = a_Str(i)
                    Node0.Nodes.Add(Node)
                Next
            Else
                For i = 0 To a_Str.GetUpperBound(0)
                    Node = New System.Windows.Forms.TreeNode
                    If a_Gr.GetUpperBound(0) + i + 1 <= aa.GetUpperBound(0) Then
                        s_Line = aa(a_Gr.GetUpperBound(0) + i + 1)
                        s_Descrip = STAT_Cod.F_Str(s_Line, " ", s_Line)
                        ' A leading token that IsNumeric accepts is not put back into the
                        ' description. Any other leading token is rejoined with a space.
                        If IsNumeric(s_Descrip) = False Then
                            s_Line = s_Descrip & " " & s_Line
                        End If
                        Node.Text = a_Str(i) & " - " & s_Line
                    Else
                        Node.Text = a_Str(i)
                    End If
                    Node0.Nodes.Add(Node)
                Next
            End If
            V_Sopost(Node0, a_OLD, s_FFF, s_RR)
        End With
        Return Rez
    End Function

    ''' <summary>
    ''' Gathers the inputs for one section and rebuilds its descriptors. The .TXT file in the period
    ''' subfolder supplies description lines, upper-cased and split by line. The .OLD file, looked
    ''' up where File_OLD_Exists looks, supplies formula sections, upper-cased and split on "STR".
    ''' Both lists may stay Nothing when a file is missing or empty, and the two Add_Ops_* methods
    ''' handle Nothing.
    ''' </summary>
    Private Function Add_Ops_(ByRef o_Node As System.Windows.Forms.TreeNode, ByVal s_FFF As String, ByVal s_RR As String, ByVal s_BasePer As String, ByVal a_Str() As String, ByVal a_Gr() As String) As Boolean
        Dim Rez As Boolean = False
        Dim b1 As Boolean = False
        Dim s_FFF_Name, s_FFF_Vid, s_FFF_OLD, s_OLD_Text As String
        s_FFF_Name = ""
        s_FFF_Vid = ""

        Dim s_Bas_RR(), s_OLD_RR() As String
        Dim Node, Node0 As System.Windows.Forms.TreeNode
        s_Bas_RR = Nothing
        s_OLD_RR = Nothing

        s_RR = STAT_Cod.N_Char(s_RR)
        Node0 = o_Node
        ' For base period "202312" the name is "<g_Dir_Form>\2023_12.F\F_2312.<section>.TXT". The
        ' section number goes through Val and N_Char again here.
        s_FFF_Name = STAT.g_Dir_Form & "\" & s_BasePer.Substring(0, 4) & "_" & s_BasePer.Substring(4, 2) & "." & s_FFF & "\" & s_FFF & "_" & s_BasePer.Substring(2, 4) & "." & STAT_Cod.N_Char(Val(s_RR)) & ".TXT"
        s_Bas_RR = Nothing
        If System.IO.File.Exists(s_FFF_Name) = True Then
            s_OLD_Text = System.IO.File.ReadAllText(s_FFF_Name, System.Text.Encoding.Default).ToString.Trim
            If s_OLD_Text.Length > 0 Then
                s_OLD_Text = s_OLD_Text.ToUpper
                STAT_Cod.Txt_Split(s_Bas_RR, s_OLD_Text, vbCrLf)
            End If
        End If
        s_FFF_OLD = STAT_Cod.F_Dir(STAT.g_A_CNF, "FORM") & "\" & s_FFF & "_" & s_BasePer.Substring(2) & "." & s_RR & ".OLD"
        If System.IO.File.Exists(s_FFF_OLD) = True Then
            b1 = True
        Else
            s_FFF_OLD = STAT_Cod.F_Dir(STAT.g_A_CNF, "FORM") & "\" & s_BasePer.Substring(0, 4) & "_" & s_BasePer.Substring(4) & "." & s_FFF & "\" & s_FFF & "_" & s_BasePer.Substring(2) & "." & s_RR & ".OLD"
            If System.IO.File.Exists(s_FFF_OLD) = True Then
                b1 = True
            End If
        End If
        If b1 = True Then
            s_OLD_Text = System.IO.File.ReadAllText(s_FFF_OLD, System.Text.Encoding.Default)
            If s_OLD_Text.Length > 0 Then
                s_OLD_Text = s_OLD_Text.ToUpper
                ' The text is upper-cased before splitting, so a lower-case "str" marker also
                ' splits it.
                STAT_Cod.Del_All(s_OLD_Text)
                STAT_Cod.Txt_Split(s_OLD_RR, s_OLD_Text, "STR")
            End If
        End If
        ' Old descriptors are removed first, and the row group is added before the column group,
        ' so rows appear above columns.
        Node0.Nodes.Clear()
        Add_Ops_Str(o_Node, "описатели строк :", a_Str, a_Gr, s_Bas_RR, s_OLD_RR, s_FFF, s_RR)
        Add_Ops_Gr(o_Node, "описатели граф :", a_Str, a_Gr, s_Bas_RR, s_OLD_RR, s_FFF, s_RR)

        Node0 = Nothing
        Return Rez
    End Function

    Private Sub Tree_View_NodeMouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles Tree_View.NodeMouseDoubleClick
        Dim b_1 As Boolean = False
        Dim s_BasePer As String = ""
        Dim s_FFF_COD As String = ""
        Dim s_RR As String = ""
        ' The selected node is handed to STAT_Cod, and the Form_RR dialog opens only when that
        ' call returns False.
        b_1 = STAT_Cod.TreeViewNodeMouseDoubleClick(Tree_View.SelectedNode, s_FFF_COD, s_RR, s_BasePer)
        If b_1 = False Then
            Form_RR.ShowDialog()
        End If
    End Sub
    Private Function F_() As Boolean
        Dim Rez As Boolean = False
        Return Rez
    End Function
End Class
