' Sums numeric tables from per-unit data files into summary files and shows the data in a tree.
' The form's caption picks the mode: a caption longer than "суммирование" works on the single
' period typed in STAT's month and year boxes, and any other caption works on all periods. Data
' folders are named DAT_YYMM.FFF under STAT.g_Dir_Dat. Selecting tree nodes lists periods and unit
' codes. A summation run resolves the section layout through Found_BasePer and F_A_RR_Summ, then
' Summ_FFFYYMM archives old summaries, adds each member's section files into zeroed tables and
' writes the new files. Summary groups come from STAT.g_a_Summ, or from the form's own SUM files,
' which V_Unique_Summ parses and stores in the root node's Tag.
Imports System.IO

Public Class STAT_Summ

    ''' <summary>
    ''' Fills the tree with one root node per distinct "code - name" text built from the matching
    ''' data folders, then enables or disables the summation button. It exits early with the button
    ''' disabled when the period is invalid or no folder matches.
    ''' </summary>
    Private Sub STAT_Summ_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim s_Full_MM, s_Full_YY As String
        Dim f_Err_Full_MM, f_Err_Full_YY As Boolean
        Dim i_YY, i_MM As Integer
        Dim s_WC As String
        Dim s_YY, s_MM As String
        Dim s_Path_Full() As String
        Dim a_DD() As Object

        f_Err_Full_MM = False
        f_Err_Full_YY = False
        s_YY = ""
        s_MM = ""
        Tree_View.Nodes.Clear()
        a_DD = STAT.g_A_Reg
        Dim a_Cnf() As Object = STAT.g_A_CNF
        Dim a_D() As Object = STAT.g_A_Form
        Dim a_SUMM() As Object = STAT.g_a_Summ
        ' Every later mode check compares Text.Length with the 12 characters of "суммирование", so
        ' this assignment sets the mode for the whole form. Summation runs overwrite Text with
        ' progress and put the caption back afterwards.
        Text = STAT.Menu_Summ.Text

        If Text.Length > "суммирование".Length Then
            Check_Box.Visible = False
            ' Single-period mode: only folders of the period from the main form are listed. The
            ' pattern is DAT_, then the last two characters of the padded year, then the padded
            ' month, then ".*".
            s_Full_MM = STAT.Text_MM.Text.Trim
            If Is_Digit(s_Full_MM) Then
                s_MM = N_Char(CInt(s_Full_MM))
                s_Full_YY = STAT.Text_YYYY.Text.Trim
                If Is_Digit(s_Full_YY) Then
                    s_YY = N_Char_(CInt(s_Full_YY), 4)
                    ' Keeps the characters after the first two, so a four-character year such as
                    ' 2023 becomes 23.
                    s_YY = s_YY.Substring(2)
                Else
                    MsgBox("Нечисловое значение года !!!", MsgBoxStyle.Critical, s_Full_YY)
                    ' A bad year and a bad month set the same flag. Only the bad year shows a
                    ' message.
                    f_Err_Full_MM = True
                End If
            Else
                f_Err_Full_MM = True
            End If

            If f_Err_Full_MM = False Then
                s_WC = "DAT_" & s_YY & s_MM & ".*"
            End If
        Else
            Check_Box.Visible = True
            ' Setting Checked to False raises CheckedChanged, but that handler acts only when the
            ' box becomes checked, so loading never starts a global run.
            Check_Box.Checked = False
            ' Global mode: any year-month and any three-character form extension.
            s_WC = "DAT_????.???"
        End If

        If f_Err_Full_MM Then
            Button_Summ.Enabled = False
            Exit Sub
        End If

        s_Path_Full = Directory.GetDirectories(STAT.g_Dir_Dat, s_WC)

        If s_Path_Full.Length = 0 Then
            MsgBox("НЕТ ДАННЫХ !!!", MsgBoxStyle.Critical, s_WC)
            Button_Summ.Enabled = False
            Tree_View.Focus()
            Exit Sub
        Else
            Button_Summ.Enabled = True
        End If

        ' All paths share the same parent, so this orders them by year-month and then by form
        ' code.
        Array.Sort(s_Path_Full)

        For i_MM = 0 To s_Path_Full.GetUpperBound(0)
            s_WC = s_Path_Full(i_MM)
            ' The folder extension is the form code: for example, ...\DAT_2305.123 gives 123.
            s_WC = s_WC.Substring(s_WC.LastIndexOf(".") + 1)
            ' i_YY is reused here as the row of the code in g_A_Form. A result of -1 means the
            ' code is not catalogued. The entry is then overwritten in place with its display
            ' text.
            i_YY = A_Scan1(a_D, s_WC)

            If i_YY = -1 Then
                s_Path_Full(i_MM) = "Недопустимое значение кода формы - " & s_WC
            Else
                s_Path_Full(i_MM) = s_WC & " - " & a_D(i_YY)(STAT.i_FORM_NAME)
            End If
        Next

        For i_MM = 0 To s_Path_Full.GetUpperBound(0)
            s_WC = s_Path_Full(i_MM)
            ' Takes the text before the first hyphen, less its preceding space. For example, "123
            ' - Name" has its hyphen at index 4 and gives "123". Error entries give "Недопустимое
            ' значение кода формы", which is not a digit string.
            s_WC = (s_WC.Substring(0, s_WC.IndexOf("-") - 1)).Trim

            If Is_Digit(s_WC) Then
                ' The flag here only means that at least one entry carries a numeric, catalogued
                ' code.
                f_Err_Full_YY = True
                Exit For
            End If
        Next

        If f_Err_Full_YY Then
            ' Entries are sorted again and identical texts are merged. In global mode the same
            ' form shows up once per period folder. Error entries for uncatalogued codes also
            ' reach the tree.
            Array.Sort(s_Path_Full)
            Dim a_M() As String = Nothing

            For i_MM = 0 To s_Path_Full.GetUpperBound(0)
                s_WC = s_Path_Full(i_MM)

                If A_ScanS(a_M, s_WC) = -1 Then
                    AAdd_S(a_M, s_WC)
                End If
            Next

            F_Tree_Summ(a_M)
        Else
            MsgBox("НЕТ ДАННЫХ !!!", MsgBoxStyle.Critical)
            Button_Summ.Enabled = False
        End If

        Tree_View.Focus()
    End Sub

    ''' <summary>
    ''' Adds one root node per string, with the string as key, text and Tag. The Tag is a string
    ''' rather than an array, so IsArray tests treat these nodes as using the global summary groups
    ''' until a selection stores a unique group array in the Tag.
    ''' </summary>
    Private Function F_Tree_Summ(ByVal aa() As String) As Boolean
        Dim i As Integer

        For i = 0 To aa.GetUpperBound(0)
            Dim o_Node_New As TreeNode = Tree_View.Nodes.Add(aa(i), aa(i))
            o_Node_New.Tag = aa(i)
        Next
    End Function

    ''' <summary>
    ''' Reduces each path to its file name before the first dot and appends each name once to aa.
    ''' For example, ...\00123.01 gives 00123. Callers pass paths matched by "*.??", so every name
    ''' has a dot. When no names are added, aa stays as it came in, and Add_Nodes tests it for
    ''' Nothing afterwards.
    ''' </summary>
    Private Function Scan_A_Files(ByVal a_Files() As String, _
                                  ByRef aa() As String) As Boolean
        Dim s As String
        Dim i As Integer

        For i = 0 To a_Files.GetUpperBound(0)
            s = a_Files(i)
            s = s.Substring(s.LastIndexOfAny("\/".ToCharArray) + 1)
            s = s.Substring(0, s.IndexOf("."))

            If A_ScanS(aa, s) = -1 Then
                AAdd_S(aa, s)
            End If
        Next
    End Function

    Private Sub Button_Summ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Summ.Click
        Summ_(Tree_View.SelectedNode)
    End Sub

    ''' <summary>
    ''' Double-click and Enter honour the button's Enabled state, so a disabled button also blocks
    ''' these shortcuts.
    ''' </summary>
    Private Sub Tree_View_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tree_View.DoubleClick
        If Button_Summ.Enabled Then
            Summ_(Tree_View.SelectedNode)
        End If
    End Sub

    Private Sub Tree_View_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Tree_View.KeyPress
        If e.KeyChar = Chr(13) And Button_Summ.Enabled Then
            Summ_(Tree_View.SelectedNode)
        End If
    End Sub

    'Присвоение начального значения ячейке данных.
    Public Function Ini_A_DD(ByRef a_DD() As Object, _
                             ByVal a_RR() As Object, _
                             ByVal i_RR As Integer) As Boolean
        ' Builds one zero-filled table per section. a_RR(i) is an integer array with the row count
        ' at index 1 and the column count at index 2.
        Dim i, j, k, n_ROW, n_COL As Integer
        Dim aa() As Integer
        Dim a_DAT(,) As Object

        ' ReDim creates i_RR+1 slots and the last one stays Nothing, so the upper bound equals the
        ' section count. For example, with i_RR = 3, slots 0 to 3 exist and sections 1 to 3 use
        ' slots 0 to 2, which is the range Summ_FFFYYMM accepts.
        ReDim a_DD(i_RR)

        For i = 0 To i_RR - 1
            aa = a_RR(i)
            n_ROW = aa(1)
            n_COL = aa(2)
            ReDim a_DAT(n_ROW - 1, n_COL - 1)

            For j = 0 To n_ROW - 1
                For k = 0 To n_COL - 1
                    ' Cells start as the string "0". Add_DD converts them to Double while adding,
                    ' and Write_Summ writes cells that were never touched as 0.
                    a_DAT(j, k) = "0"
                Next
            Next

            a_DD(i) = a_DAT
        Next
    End Function

    ''' <summary>
    ''' Lists the unit codes under o_Node. Codes missing from g_A_Reg are dropped. Codes found in
    ''' any group of a_Summ are summary outputs: they come first, in blue and upper case. The other
    ''' codes follow in the default colour. Each list is sorted, and a red placeholder replaces a
    ''' list that is empty.
    ''' </summary>
    Private Function F_List_Reg(ByVal aa() As String, _
                                ByRef o_Node As TreeNode, _
                                ByVal a_Summ() As Object) As Boolean
        Dim o_Node_New As TreeNode
        Dim s As String
        Dim i, j, i_File, i_Summ As Integer
        Dim a() As String = Nothing
        Dim b() As String = Nothing
        Dim a_X() As Object = Nothing
        Dim f_Summ_UID As Boolean

        For i = 0 To aa.GetUpperBound(0)
            s = aa(i)
            i_File = A_Scan1(STAT.g_A_Reg, s)

            If i_File >= 0 Then
                f_Summ_UID = False

                ' A match in any group is enough to count the code as a summary code.
                For i_Summ = 0 To a_Summ.GetUpperBound(0)
                    a_X = a_Summ(i_Summ)
                    j = A_Scan1(a_X, s)

                    If j >= 0 Then
                        f_Summ_UID = True
                        Exit For
                    End If
                Next

                ' Display text is "name ( code )", using column 1 of g_A_Reg, so the Array.Sort
                ' calls below order units by name.
                s = STAT.g_A_Reg(i_File)(1) & " ( " & s & " )"

                If f_Summ_UID Then
                    AAdd_S(b, s)
                Else
                    AAdd_S(a, s)
                End If
            End If
        Next

        If IsNothing(b) Then
            o_Node_New = New TreeNode
            o_Node_New.Text = "ДАННЫЕ НЕ ПРОСУММИРОВАНЫ !!!"
            o_Node_New.ForeColor = Color.Red
            o_Node.Nodes.Add(o_Node_New)
        Else
            Array.Sort(b)

            For i = 0 To b.GetUpperBound(0)
                s = b(i)
                o_Node_New = New TreeNode
                o_Node_New.Text = s.ToUpper
                o_Node_New.ForeColor = Color.Blue
                o_Node.Nodes.Add(o_Node_New)
            Next
        End If

        If IsNothing(a) Then
            o_Node_New = New TreeNode
            o_Node_New.Text = "НЕТ ДАННЫХ !!!"
            o_Node_New.ForeColor = Color.Red
            o_Node.Nodes.Add(o_Node_New)
        Else
            Array.Sort(a)

            For i = 0 To a.GetUpperBound(0)
                s = a(i)
                o_Node_New = New TreeNode
                o_Node_New.Text = s
                o_Node.Nodes.Add(o_Node_New)
            Next
        End If

        o_Node.Expand()
    End Function

    ''' <summary>
    ''' Works out form code, year and month from the selected node and hands them to Summ__. A
    ''' Nothing node does nothing.
    ''' </summary>
    Private Function Summ_(ByVal o_Node As TreeNode) As Boolean
        Dim s_D, s_MM, s_YY As String
        Dim s_WC As String

        If Not IsNothing(o_Node) Then
            s_D = o_Node.Text

            If Text.Length > "суммирование".Length Then

                If s_D.IndexOf("-") > 0 Then
                    ' In single-period mode the selected node must be a root "code - name" node.
                    ' The period always comes from the main form's boxes, and a non-numeric month
                    ' or year ends the call silently.
                    s_WC = (s_D.Substring(0, s_D.IndexOf("-") - 1)).Trim
                    s_D = STAT.Text_MM.Text.Trim

                    If Is_Digit(s_D) Then
                        s_MM = N_Char(CInt(s_D))
                        s_D = STAT.Text_YYYY.Text.Trim

                        If Is_Digit(s_D) Then
                            s_YY = N_Char_(CInt(s_D), 4)
                            Summ__(s_YY, s_MM, s_WC)
                        End If
                    End If
                Else
                    MsgBox("Выберите форму !!!", MsgBoxStyle.Information)
                End If
            Else

                ' In global mode period nodes read "YYYY MM". Root nodes contain spaces too, so
                ' the Parent test tells them apart and asks for a period instead.
                If s_D.IndexOf(" ") > 0 Then

                    If IsNothing(o_Node.Parent) Then
                        MsgBox("Выберите отчетный период !!!", MsgBoxStyle.Information)
                        Exit Function
                    End If

                    Dim s_Par As String = o_Node.Parent.Text

                    If s_Par.IndexOf("-") > 0 Then
                        ' The parent of a period node is the root "code - name" node, which
                        ' supplies the form code. F_Str is used to split "YYYY MM" into the year
                        ' it returns and the month it writes into s_MM.
                        s_WC = (s_Par.Substring(0, s_Par.IndexOf("-") - 1)).Trim
                        s_MM = ""
                        s_YY = F_Str(s_D, " ", s_MM)
                        Summ__(s_YY, s_MM, s_WC)
                    End If
                Else
                    MsgBox("Выберите отчетный период !!!", MsgBoxStyle.Information)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Acts only when the box becomes checked and the user answers Yes. It rebuilds the period
    ''' children of every root node from the folders on disk and then runs Summ_All over them. The
    ''' box stays checked afterwards.
    ''' </summary>
    Private Sub Check_Box_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Check_Box.CheckedChanged
        Dim a_Path_Full() As String
        Dim f_Err As Boolean

        f_Err = False

        If Check_Box.Checked Then
            Select Case MsgBox("Суммировать глобально ?", MsgBoxStyle.YesNo, "ВНИМАНИЕ !!!")

                Case MsgBoxResult.Yes
                    Dim s_Text As String = Text
                    Dim i, j As Integer
                    Dim o_Node As TreeNode
                    Dim o_Node_New As TreeNode
                    Dim a_D() As String
                    Dim s_YY, s_WC, s_Y, s_M As String

                    For i = 0 To Tree_View.Nodes.Count - 1
                        o_Node = Tree_View.Nodes(i)
                        s_WC = o_Node.Text
                        o_Node.Nodes.Clear()

                        If s_WC.IndexOf("-") > 0 Then
                            ' s_Y holds the form code of the root node, not a year.
                            s_Y = (s_WC.Substring(0, s_WC.IndexOf("-") - 1)).Trim

                            If Is_Digit(s_Y) Then
                                a_Path_Full = Directory.GetDirectories(STAT.g_Dir_Dat, _
                                                                       "DAT_????." & s_Y)

                                If a_Path_Full.Length = 0 Then
                                    ' The prefix makes the node text start with "Нет", so
                                    ' Summ_All's form lookup no longer matches it and skips this
                                    ' node.
                                    o_Node.Text = "Нет данных !!! - " & o_Node.Text
                                Else
                                    a_D = Nothing

                                    For j = 0 To a_Path_Full.GetUpperBound(0)
                                        s_WC = a_Path_Full(j)
                                        s_WC = s_WC.Substring(s_WC.LastIndexOfAny("\/".ToCharArray) + 1)
                                        ' Keeps the folder name before the dot, such as DAT_0705.
                                        s_WC = s_WC.Substring(0, s_WC.IndexOf("."))
                                        AAdd_S(a_D, s_WC)
                                    Next

                                    If IsNothing(a_D) Then
                                        o_Node.Text = "Нет данных !!! - " & o_Node.Text
                                    Else
                                        Array.Sort(a_D)

                                        For j = 0 To a_D.GetUpperBound(0)
                                            s_WC = a_D(j)
                                            ' Drops "DAT_", leaving YYMM.
                                            s_WC = s_WC.Substring(4)
                                            s_M = s_WC.Substring(0, 2)

                                            ' Compares the two-digit years as strings to pick the
                                            ' century: 07 gives 2007, 99 gives 1999, and 50 itself
                                            ' gives 2050. The child text becomes, for example,
                                            ' "2007 05".
                                            If s_M > "50" Then
                                                s_M = "19" & s_M
                                            Else
                                                s_M = "20" & s_M
                                            End If

                                            s_YY = s_WC.Substring(2)
                                            o_Node_New = New TreeNode
                                            o_Node_New.Text = s_M & " " & s_YY
                                            o_Node.Nodes.Add(o_Node_New)
                                        Next

                                        o_Node.Expand()
                                    End If
                                End If
                            End If
                        End If
                    Next

                    f_Err = Summ_All()

                    If f_Err = False Then
                        MsgBox("Глобальное суммирование завершено !!!", MsgBoxStyle.Information)
                        Text = s_Text
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Sums every period child of every root node, passing True as the last argument so
    ''' Summ_FFFYYMM skips its message and tree rebuild. The caption and checkbox text show progress
    ''' and are put back at the end.
    ''' </summary>
    Private Function Summ_All() As Boolean
        Dim i, j As Integer
        Dim o_Node, o_Node_New As TreeNode
        Dim s_FF, s_YYMM_NN, s_S, s_M, s_WC, s_YY, s_MM As String
        Dim s_Text As String = Text
        Dim f_YYMM_First As Boolean = True
        Dim a_DD() As Object

        For i = 0 To Tree_View.Nodes.Count - 1
            o_Node = Tree_View.Nodes(i)
            s_M = o_Node.Text
            ' F_Str is used to split the root text at its first space, giving the form code and
            ' leaving the rest in s_M, which becomes the caption while this form is processed.
            s_FF = F_Str(s_M, " ", s_M)

            If A_Scan1(STAT.g_A_Form, s_FF) < 0 Then
                Continue For
            Else
                Text = s_M
            End If

            For j = 0 To o_Node.Nodes.Count - 1
                o_Node_New = o_Node.Nodes(j)
                s_YYMM_NN = o_Node_New.Text
                Check_Box.Text = s_YYMM_NN
                ' The loop runs on the UI thread without yielding, so Refresh forces the new
                ' period text to paint at once.
                Check_Box.Refresh()
                s_WC = ""
                s_S = F_Str(s_YYMM_NN, " ", s_WC)

                If Is_Digit(s_S) And Is_Digit(s_WC) Then
                    ' The folder name needs the two-digit year, while Found_BasePer receives the
                    ' four-digit one.
                    s_YY = s_S.Substring(2)
                    s_MM = ""
                    ' s_MM is reused as the output of Found_BasePer, the catalogue key that
                    ' F_A_RR_Summ needs. An empty result means the form has no catalogue entry for
                    ' this period.
                    Found_BasePer(STAT.g_A_Form, s_S, s_WC, s_FF, s_MM)

                    If s_MM.Length = 0 Then
                        o_Node_New.Text = s_S & " " & s_WC & _
                                          " - Форма некаталогизирована для данного отчетного периода !!!"
                        o_Node_New.ForeColor = Color.Red
                        Continue For
                    End If

                    a_DD = Nothing
                    F_A_RR_Summ(STAT.g_A_Form, a_DD, s_FF, s_MM)
                    ' s_WC is reused as the period folder path, for example
                    ' g_Dir_Dat\DAT_0705.123.
                    s_WC = STAT.g_Dir_Dat & "\DAT_" & s_YY & s_WC & "." & s_FF
                    Summ_All = Summ_FFFYYMM(o_Node_New, STAT.g_a_Summ, a_DD, s_WC, s_FF, f_YYMM_First)
                End If
            Next
        Next

        Text = s_Text
        Check_Box.Text = "глобально"
    End Function

    ''' <summary>
    ''' Writes one file per section, named summary code plus "." plus N_Char(section number), inside
    ''' s_Dir. Any existing file of that name is moved to ARCHIVE first. Returns True at the first
    ''' failure, and sections written before the failure stay on disk.
    ''' </summary>
    Public Function Write_Summ(ByVal a_DD() As Object, _
                                ByVal s_Dir As String, _
                                ByVal s_FFF As String, _
                                ByVal s_Summ As String, _
                                ByVal i_RR As Integer) As Boolean
        Dim i, j, k, n_Row, n_Col As Integer
        Dim a_Path_Full, a_Path_Full_Arch, s_H, s_WC As String
        Dim a_DAT(,) As Object
        ' s_YY holds the month and s_YY4 the last two digits of the year of the summed folder
        ' s_Dir, named DAT_YYMM.FFF.
        Dim s_YY As String = s_Dir.Substring(s_Dir.LastIndexOf("\DAT_") + 7, 2)
        Dim s_YY4 As String = s_Dir.Substring(s_Dir.LastIndexOf("\DAT_") + 5, 2)

        For j = 0 To i_RR - 1
            a_DAT = a_DD(j)
            ' These are upper bounds, so the loops below run inclusively to them.
            n_Row = a_DAT.GetUpperBound(0)
            n_Col = a_DAT.GetUpperBound(1)
            a_Path_Full = s_Dir & "\" & s_Summ & "." & N_Char(j + 1)

            If File.Exists(a_Path_Full) Then
                'Пишем старый файл суммирования в архив.
                If Directory.Exists(s_Dir & "\ARCHIVE") = False Then

                    Try
                        Directory.CreateDirectory(s_Dir & "\ARCHIVE")
                    Catch ex As Exception
                        MsgBox("Ошибка при создании директория !!!", MsgBoxStyle.Critical, s_Dir & "\ARCHIVE")
                        Write_Summ = True
                        Exit Function
                    End Try
                End If

                s_H = Now
                ' Now is turned into a string by the current culture. Colons are replaced because
                ' Windows file names cannot contain them. The result prefixes the archived name.
                s_H = s_H.Replace(":", "-") & " - "
                a_Path_Full_Arch = s_Dir & "\ARCHIVE\" & s_H & s_Summ & "." & N_Char(j + 1)

                Try
                    ' Two archive moves in the same second would produce the same name, and
                    ' File.Move fails when its target exists. That is why any previous file is
                    ' deleted first. A failed delete only warns, and the Move below then reports
                    ' the error.
                    File.Delete(a_Path_Full_Arch)
                Catch ex As Exception
                    MsgBox("Ошибка при удалении файла суммирования в архиве !!!", _
                           MsgBoxStyle.Critical, a_Path_Full_Arch)
                End Try

                Try
                    File.Move(a_Path_Full, a_Path_Full_Arch)
                Catch ex As Exception
                    MsgBox("Ошибка при переносе файла суммирования в архив !!!", _
                           MsgBoxStyle.Critical, a_Path_Full)
                    Write_Summ = True
                    Exit Function
                End Try
            End If

            'Записываем новый файл суммирования.
            s_H = "PR_? " & vbCrLf & _
                  "! 0000 " & s_FFF & " " & N_Char(j + 1) & " " & s_YY4 & " " & s_YY & " " & s_Summ & vbCrLf

            For k = 0 To n_Row
                ' Each row line is the 1-based row number followed by its cells. For example, row
                ' 0 holding "5" and "0" becomes "1 5 0", the layout Add_DD parses.
                s_WC = k + 1

                For i = 0 To n_Col
                    s_WC &= " " & a_DAT(k, i)
                Next

                s_H &= s_WC.Trim & vbCrLf
            Next

            Try
                File.WriteAllText(a_Path_Full, s_H)
            Catch ex As Exception
                MsgBox("Ошибка при записи файла суммирования !!!", _
                       MsgBoxStyle.Critical, a_Path_Full)
                Write_Summ = True
                Exit Function
            End Try
        Next
    End Function

    ''' <summary>
    ''' Moves every existing summary file of every code in a_Summ, with suffixes N_Char(1) through
    ''' N_Char(99), into ARCHIVE with a timestamp prefix. Summing then starts without old totals
    ''' lying in the folder. Returns True at the first failure.
    ''' </summary>
    Public Function Del_Summ(ByVal a_Summ() As Object, _
                             ByVal s_Dir As String) As Boolean
        Dim k, i, j As Integer
        Dim s_Path_Full, s_H1, s_H2, s_YYMMDDHHMM, s_Path_A As String
        Dim a_X() As Object

        For k = 0 To a_Summ.GetUpperBound(0)
            'Очищаем файлы суммирования территорий.
            a_X = a_Summ(k)

            For j = 0 To a_X.GetUpperBound(0)
                ' Element 0 of each entry is the summary code, the same layout Summ_FFFYYMM reads.
                s_H1 = a_X(j)(0)
                i = 1

                Do
                    s_Path_Full = s_Dir & "\" & s_H1 & "." & N_Char(i)

                    If File.Exists(s_Path_Full) Then
                        s_Path_A = s_Dir & "\ARCHIVE"

                        If Directory.Exists(s_Path_A) = False Then

                            Try
                                Directory.CreateDirectory(s_Path_A)
                            Catch ex As Exception
                                MsgBox("Ошибка при создании архивного директория !!!", _
                                       MsgBoxStyle.Critical, s_Path_A)
                                Del_Summ = True
                                Exit Function
                            End Try
                        End If

                        s_YYMMDDHHMM = Now
                        s_YYMMDDHHMM = s_YYMMDDHHMM.Replace(":", "-") & " - "
                        s_H2 = s_Path_A & "\" & s_YYMMDDHHMM & s_H1 & "." & N_Char(i)

                        ' Unlike in Write_Summ, a failed delete of an old archive copy stops the
                        ' whole call here.
                        If File.Exists(s_H2) Then

                            Try
                                File.Delete(s_H2)
                            Catch ex As Exception
                                MsgBox("Ошибка при удалении файла суммирования в архиве !!!", _
                                       MsgBoxStyle.Critical, s_H2)
                                Del_Summ = True
                                Exit Function
                            End Try
                        End If

                        Try
                            File.Move(s_Path_Full, s_H2)
                        Catch ex As Exception
                            MsgBox("Ошибка при переносе файла суммирования в архив !!!", _
                                   MsgBoxStyle.Critical, s_Path_Full)
                            Del_Summ = True
                            Exit Function
                        End Try
                    End If

                    i += 1
                Loop While i <= 99
            Next
        Next
    End Function

    ''' <summary>
    ''' For each summary code of each group, starts from zeroed tables, adds every matching member
    ''' section file and writes the summary if anything was added. Returns True on the first format
    ''' or file error. When b_SummAll is False, it also shows a completion message and rebuilds the
    ''' selected node's children.
    ''' </summary>
    Public Function Summ_FFFYYMM(ByRef o_Node As TreeNode, _
                                 ByVal a_Summ() As Object, _
                                 ByVal a_RR() As Object, _
                                 ByVal s_Dir As String, _
                                 ByVal s_FFF As String, _
                                 ByVal b_SummAll As Boolean) As Boolean
        Dim s_Path_File() As String
        Dim i, j, j_, i_RR, k, i_POSk, i_COD As Integer
        Dim s_YY, s_Summ, s_Razd, s_WC, s_Text_Old As String
        Dim a_DD(), a_Y() As Object
        Dim a_DAT As Object(,)
        Dim aa() As String
        Dim f_Summ As Boolean = False
        Dim f_Err As Boolean = False

        If b_SummAll Then
            s_Text_Old = ""
        Else
            s_Text_Old = Text
        End If

        If Directory.Exists(s_Dir) Then
            ' Old summaries are archived before listing, so they cannot be counted as inputs
            ' again.
            f_Err = Del_Summ(a_Summ, s_Dir)
            ' Lists files with short extensions. The digit checks below keep only numeric base
            ' names with numeric section extensions.
            s_Path_File = Directory.GetFiles(s_Dir, "*.??")

            If s_Path_File.Length = 0 Then
                o_Node.Text = o_Node.Text & " - НЕТ ДАННЫХ !!!"
                o_Node.ForeColor = Color.Red
            Else
                Array.Sort(s_Path_File)
                ' k counts summary codes and only feeds the progress caption.
                k = 1

                'j - номер территории, i - номер раздела.
                For j = 0 To a_Summ.GetUpperBound(0)
                    a_Y = a_Summ(j)

                    For i = 0 To a_Y.GetUpperBound(0)
                        f_Summ = False
                        a_DD = Nothing
                        i_RR = a_RR.GetUpperBound(0) + 1
                        ' Fresh zeroed tables for each summary code, so totals never carry over
                        ' from the previous code.
                        Ini_A_DD(a_DD, a_RR, i_RR)
                        s_Summ = a_Y(i)(0)
                        aa = a_Y(i)(1)
                        ' The folder is listed again for each summary code. Summary files written
                        ' earlier in this run are then visible and can be members of later codes,
                        ' so nested summaries work in the order the groups list them.
                        s_Path_File = Directory.GetFiles(s_Dir, "*.??")

                        'Выбираем коды предприятий территории, суммируем данные по разделу.
                        For j_ = 0 To s_Path_File.GetUpperBound(0)
                            s_WC = s_Path_File(j_)
                            i_POSk = s_WC.LastIndexOfAny("\/".ToCharArray)
                            s_WC = s_WC.Substring(i_POSk + 1)
                            i_POSk = s_WC.IndexOf(".")

                            If i_POSk > 0 Then
                                s_YY = s_WC.Substring(0, i_POSk)
                                s_Razd = s_WC.Substring(i_POSk + 1)

                                ' A base name such as 00123 is the unit code and an extension such
                                ' as 02 is the section number. Both must be all digits.
                                If Is_Digit(s_YY) And Is_Digit(s_Razd) Then
                                    i_POSk = A_ScanS(aa, s_YY)

                                    If i_POSk >= 0 Then
                                        i_POSk = A_Scan1(STAT.g_A_Reg, s_YY)

                                        If i_POSk >= 0 Then
                                            Text = CStr(k) & " - " & STAT.g_A_Reg(i_POSk)(1) & _
                                                   " ( раздел " & s_Razd & " )"
                                            i_COD = CInt(s_Razd)

                                            ' Sections outside 1 to the section count are skipped
                                            ' silently. With three sections, a file ending in .04
                                            ' adds nothing.
                                            If i_COD >= 1 AndAlso i_COD <= a_DD.GetUpperBound(0) Then
                                                ' a_DAT points to the same array object held in
                                                ' a_DD, so Add_DD's additions land in a_DD.
                                                a_DAT = a_DD(i_COD - 1)
                                                f_Err = Add_DD(a_DAT, s_Path_File(j_), _
                                                               s_YY, i_COD)

                                                If f_Err Then
                                                    o_Node.Text = o_Node.Text & " - ФОРМАТНАЯ ОШИБКА !!!"
                                                    o_Node.ForeColor = Color.Red
                                                    ' A format error stops the entire run. The current
                                                    ' summary is not written, and its old file has
                                                    ' already been archived by Del_Summ.
                                                    Exit For
                                                Else
                                                    f_Summ = True
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                            If f_Err Then
                                Exit For
                            End If
                        Next

                        If f_Err Then
                            Exit For
                        End If

                        'Пишем файлы суммирования территорий.
                        If f_Summ Then
                            f_Err = Write_Summ(a_DD, s_Dir, s_FFF, s_Summ, i_RR)

                            If f_Err Then
                                Exit For
                            End If
                        End If

                        k += 1
                    Next

                    If f_Err Then
                        Exit For
                    End If
                Next
            End If

            If b_SummAll = False Then
                'Очищаем ячейку дерева объектов.
                o_Node = Tree_View.SelectedNode
                o_Node.Nodes.Clear()

                If f_Err = False Then
                    MsgBox("Суммирование завершено !!!", MsgBoxStyle.Information)
                End If

                ' The caption must be restored before Add_Nodes, because Add_Nodes picks its mode
                ' from Text.Length and the progress caption would mislead it.
                Text = s_Text_Old

                ' An array in the Tag is the unique group set stored by Tree_View_AfterSelect, so
                ' the rebuilt list colours the same summary codes that were just used.
                If IsArray(Tree_View.SelectedNode.Tag) Then
                    Add_Nodes(s_FFF, o_Node, Tree_View.SelectedNode.Tag, "")
                Else
                    Add_Nodes(s_FFF, o_Node, STAT.g_a_Summ, "")
                End If
            End If
        End If

        Summ_FFFYYMM = f_Err
    End Function

    ''' <summary>
    ''' Adds the numbers of one data file into a_DD cell by cell. Returns True after a message for
    ''' an empty file, a row number past the table, too many columns or a non-numeric value. Cells
    ''' updated before the error keep their new values.
    ''' </summary>
    Public Function Add_DD(ByRef a_DD(,) As Object, _
                           ByVal s_File As String, _
                           ByVal s_Cod As String, ByVal i_RR As Integer) As Boolean
        Dim i, j As Integer
        Dim s As String
        Dim a_Txt() As String
        Dim c As Char
        Dim s_SF, s_WC As String
        Dim n_SS_Fact As Integer
        Dim i_COL, i_ROW, i_COL_Fact As Integer
        Dim f_Err As Boolean = False
        Dim s_Fact, s_Demand As Double
        Dim aa_() As String

        i_ROW = a_DD.GetUpperBound(0) + 1
        i_COL_Fact = a_DD.GetUpperBound(1) + 1

        'Читаем данные из файла.
        s = File.ReadAllText(s_File).Trim

        If s.Length = 0 Then
            MsgBox(s_File, MsgBoxStyle.Critical, "РАЗРУШЕНЫ ДАННЫЕ !!!")
            Return True
        End If

        s = Del_All(s)
        s = s.Replace(";", "")
        ' Semicolons are removed and points become commas, so CDbl, which follows the current
        ' culture, reads decimals where the comma is the decimal separator.
        s = s.Replace(".", ",")
        s = s.Trim

        ' Cuts everything after the last digit character, dropping trailing non-numeric text at
        ' the end of the file.
        For i = s.Length - 1 To 0 Step -1
            c = s.Substring(i, 1)

            If IsNumeric(c) Then
                s = s.Substring(0, i + 1)
                Exit For
            End If
        Next

        s &= vbCrLf
        a_Txt = Nothing
        Txt_Split(a_Txt, s, vbCrLf)

        For i = 0 To a_Txt.GetUpperBound(0)
            s = a_Txt(i)
            c = s.Substring(0, 1)

            ' Only lines that start with a digit are data rows. Header lines, including those
            ' Write_Summ produces, are skipped.
            If IsNumeric(c) = False Then
                Continue For
            End If

            s_WC = ""
            ' NN is used to separate the leading row number it returns from the rest of the line
            ' in s_WC.
            s_SF = NN(s, s_WC)

            If Is_Digit(s_SF) = False Then
                Continue For
            End If

            'Разбираем нумерованную строку данных.
            n_SS_Fact = CInt(s_SF)

            ' Row numbers are 1-based and must not exceed the table's row count.
            If n_SS_Fact <= i_ROW Then
                s_WC = s_WC.Trim
                aa_ = s_WC.Split(" "c)
                i_COL = aa_.GetUpperBound(0) + 1

                ' Fewer values than columns are allowed and leave the remaining cells unchanged.
                ' More values than columns are an error.
                If i_COL > i_COL_Fact Then
                    MsgBox("Количество граф больше допустимого значения !!!" & vbCrLf & _
                           vbCrLf & s_File, MsgBoxStyle.Critical, CStr(i_COL) & " > " & CStr(i_COL_Fact))
                    f_Err = True
                    Exit For
                End If

                For j = 0 To aa_.GetUpperBound(0)
                    s_Fact = a_DD(n_SS_Fact - 1, j)

                    Try
                        s_Demand = CDbl(aa_(j))
                    Catch ex As Exception
                        MsgBox(s_File, MsgBoxStyle.Critical, _
                               "Нечисловое данное !!! " & vbCrLf & aa_(j) & _
                               " (стр. " & CStr(n_SS_Fact) & _
                               ", гр. " & CStr(j + 1) & ")")
                        f_Err = True
                        Exit For
                    End Try

                    ' The existing cell string is converted to Double and the sum is stored back
                    ' as a string. For example, cell "3" plus file value "2,5" stores CStr(5.5).
                    s_Fact += s_Demand
                    a_DD(n_SS_Fact - 1, j) = CStr(s_Fact)
                Next
            Else
                MsgBox("Количество строк больше допустимого значения !!!" & vbCrLf & _
                       vbCrLf & s_File, MsgBoxStyle.Critical, CStr(n_SS_Fact) & " > " & CStr(i_ROW))
                f_Err = True
                Exit For
            End If

            If f_Err Then
                Exit For
            End If
        Next

        Add_DD = f_Err
    End Function

    Private Sub Button_Alg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Alg.Click
        ' Opens the algorithm dialog modally.
        STAT_Alg.ShowDialog()
    End Sub

    ''' <summary>
    ''' Parses summation algorithm files into a_ALL, one group per file. Each group is a list of
    ''' two-element arrays: a summary code and its member codes. A line containing ":" starts a new
    ''' summary, and the lines after it are its members. Codes not found in a_Reg are collected and
    ''' reported at the end, which makes the result True.
    ''' </summary>
    Private Function V__Param_Summ(ByRef a_ALL() As Object, _
                                   ByVal a_Cnf() As Object, _
                                   ByVal a_Reg() As Object, _
                                   ByVal a_File_Summ() As String) As Boolean
        Dim s_Summ_Files, a_Files() As String
        Dim f_Err As Boolean
        Dim i, j As Integer
        Dim s_Err_File As String = ""
        Dim s As String
        Dim a_File_Summ_() As String = Nothing
        Dim a_PP__() As String = Nothing
        Dim a_X__() As Object = Nothing
        Dim a_X_UID() As Object = Nothing
        Dim a_Template() As Object = Nothing

        For i = 0 To a_File_Summ.GetUpperBound(0)
            s_Err_File = a_File_Summ(i)
            s_Summ_Files = File.ReadAllText(s_Err_File)
            s_Summ_Files = Del_All(s_Summ_Files)
            a_Files = Nothing
            Txt_Split(a_Files, s_Summ_Files, vbCrLf)

            If IsNothing(a_Files) Then
                MsgBox(s_Err_File, MsgBoxStyle.Critical, _
                       "Ошибка в файле суммирования !!!")
                Continue For
            Else
                a_X__ = Nothing
            End If

            ' From here f_Err means "a summary header has been read", and s_Summ_Files holds that
            ' header's code.
            s_Summ_Files = "" : f_Err = False

            For j = 0 To a_Files.GetUpperBound(0)
                s = a_Files(j)

                If s.IndexOf(":") > 0 Then

                    If f_Err Then

                        ' The previous summary is closed when the next header arrives, and it must
                        ' have at least one member.
                        If IsNothing(a_PP__) Then
                            MsgBox(s_Err_File, MsgBoxStyle.Critical, _
                                   "Ошибка при формировании алгоритма суммирования !!!")
                            V__Param_Summ = True
                            Exit For
                        End If

                        ReDim a_X_UID(1)
                        a_X_UID(0) = s_Summ_Files
                        a_X_UID(1) = a_PP__
                        A_AddOO(a_X__, a_X_UID)
                    End If

                    f_Err = True
                    s_Summ_Files = NN_(s)

                    If A_Scan1(a_Reg, s_Summ_Files) = -1 Then
                        A_AddS(a_Template, s_Summ_Files)
                    End If

                    a_PP__ = Nothing
                    ' Clearing s keeps the header line from being added as a member of its own
                    ' summary.
                    s = ""
                Else
                    s = NN_(s)
                End If

                If s.Length > 0 Then
                    If A_Scan1(a_Reg, s) = -1 Then
                        A_AddS(a_Template, s)
                    Else
                        AAdd_S(a_PP__, s)
                    End If
                End If

                ' The last line of the file closes the final summary.
                If j = a_Files.GetUpperBound(0) Then
                    ReDim a_X_UID(1)
                    a_X_UID(0) = s_Summ_Files
                    a_X_UID(1) = a_PP__
                    A_AddOO(a_X__, a_X_UID)
                End If
            Next

            ' A file's group reaches a_ALL only while no error has been flagged.
            If V__Param_Summ = False Then
                A_AddOO(a_ALL, a_X__)
            End If
        Next

        s = ""

        If IsNothing(a_Template) = False Then
            'Определяем код файла, имеющий строки не из списка подразделений.
            For i = 0 To a_Template.GetUpperBound(0)
                s &= a_Template(i) & vbCrLf
            Next

            MsgBox("Недействительное значение кода подразделения !!!" & vbCrLf & s, MsgBoxStyle.Critical, "ОШИБКА !!!")
            V__Param_Summ = True
        End If
    End Function

    ''' <summary>
    ''' Single run for one form and period. Returns True when the form is not catalogued for the
    ''' period, otherwise Summ_FFFYYMM's result.
    ''' </summary>
    Private Function Summ__(ByVal s_YY As String, _
                            ByVal s_MM As String, _
                            ByVal s_FFF As String) As Boolean
        Dim a_DD() As Object
        Dim s_Dir As String = "", s_Path_Full As String
        Dim f_Summ_All As Boolean

        Found_BasePer(STAT.g_A_Form, s_YY, s_MM, s_FFF, s_Dir)

        If s_Dir.Length = 0 Then
            MsgBox("Форма некаталогизирована для данного отчетного периода !!!", MsgBoxStyle.Critical)
            Return True
        End If

        a_DD = Nothing
        F_A_RR_Summ(STAT.g_A_Form, a_DD, s_FFF, s_Dir)
        ' Found_BasePer gets the four-digit year, while the folder name uses the last two
        ' characters.
        s_YY = s_YY.Substring(2)
        s_Path_Full = STAT.g_Dir_Dat & "\DAT_" & s_YY & s_MM & "." & s_FFF
        f_Summ_All = False

        ' An array in the Tag means the form uses its own summary groups, set by
        ' Tree_View_AfterSelect. Otherwise the global groups apply.
        If IsArray(Tree_View.SelectedNode.Tag) Then
            Return Summ_FFFYYMM(Tree_View.SelectedNode, Tree_View.SelectedNode.Tag, a_DD, s_Path_Full, s_FFF, f_Summ_All)
        Else
            Return Summ_FFFYYMM(Tree_View.SelectedNode, STAT.g_a_Summ, a_DD, s_Path_Full, s_FFF, f_Summ_All)
        End If
    End Function

    ''' <summary>
    ''' Lists the units found in one period folder under o_Node through F_List_Reg. The period comes
    ''' from the main form's boxes in single-period mode, or from node text "YYYY MM" in global
    ''' mode. If the folder is missing, the node is left unchanged.
    ''' </summary>
    Private Function Add_Nodes(ByVal s_FFF As String, _
                               ByRef o_Node As TreeNode, _
                               ByVal a_Summ() As Object, _
                               ByVal s_Shif As String) As Boolean
        Dim a_Path_Full() As String
        Dim a_F() As String = Nothing
        Dim i As Integer
        Dim s_Path_Full, s_MM, s_YY As String
        Dim s As String = ""

        s_MM = ""
        s_YY = ""

        If Text.Length > "суммирование".Length Then
            s_MM = N_Char(CInt(STAT.Text_MM.Text.Trim))
            s_YY = N_Char_(CInt(STAT.Text_YYYY.Text.Trim), 4)
        Else
            s = o_Node.Text
            i = s.IndexOf(" ")

            If i > 0 Then
                s_MM = ""
                s_YY = F_Str(s, " ", s_MM)
            End If
        End If

        ' For example, year 2023, month 05 and form 123 give g_Dir_Dat\DAT_2305.123.
        s_Path_Full = STAT.g_Dir_Dat & "\DAT_" & s_YY.Substring(2) & s_MM & "." & s_FFF

        If Directory.Exists(s_Path_Full) = False Then
            Return False
        End If

        a_Path_Full = Directory.GetFiles(s_Path_Full, "*.??")

        If a_Path_Full.Length = 0 Then
            o_Node.Text = "Нет данных !!! - " & o_Node.Text
            Exit Function
        End If

        Scan_A_Files(a_Path_Full, a_F)

        If IsNothing(a_F) Then
            o_Node.Text = "Нет данных !!! - " & o_Node.Text
            Exit Function
        End If

        F_List_Reg(a_F, o_Node, a_Summ)
    End Function

    ''' <summary>
    ''' Rebuilds the children of whichever node was just selected, so re-selecting a node discards
    ''' what was expanded under it.
    ''' </summary>
    Private Sub Tree_View_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles Tree_View.AfterSelect
        Dim n_YY, n As Integer
        Dim o_Node, o_Node_New As TreeNode
        Dim s, s_M, s_YY, s_FFF As String
        Dim s_Destiation As String = ""
        Dim s_Shif As String = ""
        Dim a_Summ() As Object = Nothing
        Dim a_Y() As String = Nothing
        Dim a_Path_Full() As String = Nothing

        o_Node = Tree_View.SelectedNode
        o_Node.Nodes.Clear()
        s_FFF = o_Node.Text

        If Text.Length > "суммирование".Length Then

            If s_FFF.IndexOf("-") > 0 Then
                s_M = (s_FFF.Substring(0, s_FFF.IndexOf("-") - 1)).Trim

                If Is_Digit(s_M) Then

                    ' V_Unique_Summ returns True when the form has parsed group files of its own.
                    ' The node then shows the code-table file name in brackets and keeps the
                    ' groups in its Tag.
                    If V_Unique_Summ(a_Summ, s_M, s_Shif) Then
                        s_Shif = s_Shif.Substring(s_Shif.LastIndexOf("\") + 1)
                        s_FFF = o_Node.Text

                        ' Strips any earlier bracketed suffix so that repeated selections do not
                        ' stack brackets.
                        If s_FFF.IndexOf("[") >= 0 Then
                            s_FFF = F_Str(s_FFF, "[", s_Destiation)
                        End If

                        o_Node.Text = s_FFF & " [" & s_Shif & "]"
                        Add_Nodes(s_M, o_Node, a_Summ, s_Shif)
                        ' Summ__ and Summ_FFFYYMM later read this Tag to choose the groups.
                        o_Node.Tag = a_Summ
                    Else
                        Add_Nodes(s_M, o_Node, STAT.g_a_Summ, "")
                    End If
                End If
            End If
        Else
            o_Node.Nodes.Clear()

            ' Global mode: a root node gets one child per period folder of its form, built the
            ' same way as in Check_Box_CheckedChanged. A root prefixed with "Нет данных !!!" fails
            ' the digit test and stays empty.
            If s_FFF.IndexOf("-") > 0 Then
                s_M = (s_FFF.Substring(0, s_FFF.IndexOf("-") - 1)).Trim

                If Is_Digit(s_M) Then
                    a_Path_Full = Directory.GetDirectories( _
                                    STAT.g_Dir_Dat, "DAT_????." & s_M)

                    If a_Path_Full.Length = 0 Then
                        o_Node.Text = "Нет данных !!! - " & o_Node.Text
                    Else
                        For n = 0 To a_Path_Full.GetUpperBound(0)
                            s_FFF = a_Path_Full(n)
                            s_FFF = s_FFF.Substring(s_FFF.LastIndexOfAny("\/".ToCharArray) + 1)
                            s_FFF = s_FFF.Substring(0, s_FFF.IndexOf("."))
                            AAdd_S(a_Y, s_FFF)
                        Next

                        If IsNothing(a_Y) Then
                            o_Node.Text = "Нет данных !!! - " & o_Node.Text
                        Else
                            Array.Sort(a_Y)

                            For n = 0 To a_Y.GetUpperBound(0)
                                s_FFF = a_Y(n)
                                s_FFF = s_FFF.Substring(4)
                                s_YY = s_FFF.Substring(0, 2)

                                If s_YY > "50" Then
                                    s_YY = "19" & s_YY
                                Else
                                    s_YY = "20" & s_YY
                                End If

                                s_M = s_FFF.Substring(2)
                                o_Node_New = New TreeNode
                                o_Node_New.Text = s_YY & " " & s_M
                                o_Node.Nodes.Add(o_Node_New)
                            Next

                            o_Node.Expand()
                        End If
                    End If
                End If
            Else
                s_FFF = o_Node.Text
                n_YY = s_FFF.IndexOf(" ")

                If n_YY > 0 Then
                    ' Despite their names, s_M holds the year and s_YY the month of a period node.
                    s_M = s_FFF.Substring(0, n_YY).Trim
                    s_YY = s_FFF.Substring(n_YY).Trim

                    If Is_Digit(s_M) And Is_Digit(s_YY) Then
                        s_FFF = o_Node.Parent.Text
                        s = (s_FFF.Substring(0, s_FFF.IndexOf("-") - 1)).Trim
                        Add_Nodes(s, o_Node, STAT.g_a_Summ, s_Shif)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Decides whether form s_FFF, for the period on the main form, is summed by its own SUM files.
    ''' Returns True only when those files were parsed and V_A_Summ returned False. In that case
    ''' a_Summ holds the groups and s_File_Shif holds the code-table path. It also sets the two
    ''' buttons and STAT_VV.Menu_S.
    ''' </summary>
    Public Function V_Unique_Summ(ByRef a_Summ() As Object, _
                                   ByVal s_FFF As String, _
                                   ByRef s_File_Shif As String) As Boolean
        Dim a_Param(), a_X() As Object
        Dim a_YY_MM(), a_X_() As String
        Dim s_YY_MM, s_YY, s_MM, s_YY_MM_Cur, s_Shif_File, s_Shif As String
        Dim f_Err_All, f_Skip_Form_Sum As Boolean
        Dim i As Integer = 0

        a_X_ = Nothing
        a_YY_MM = Nothing
        a_Param = Nothing
        Button_Summ.Enabled = True
        Button_Alg.Enabled = True
        s_YY = STAT.Text_YYYY.Text

        If IsNumeric(s_YY) = False Then
            Return False
        End If

        s_MM = STAT.Text_MM.Text

        If IsNumeric(s_MM) = False Then
            Return False
        End If

        s_MM = N_Char(CInt(s_MM))
        a_YY_MM = Nothing

        ' Collects the base period of every catalogue entry for this form code.
        For i = 0 To STAT.g_A_Form.GetUpperBound(0)
            If s_FFF = STAT.g_A_Form(i)(i_FORM_COD) Then
                s_YY_MM_Cur = STAT.g_A_Form(i)(i_FORM_BASE_PER)
                A_AddS(a_YY_MM, s_YY_MM_Cur)
            End If
        Next

        If IsNothing(a_YY_MM) Then
            Exit Function
        End If

        Array.Sort(a_YY_MM)
        s_YY_MM = ""

        ' Picks the latest base period not after the current one, comparing six-digit YYYYMM
        ' strings. For example, current 202305 with base periods 201901, 202201 and 202401 picks
        ' 202201.
        For i = a_YY_MM.GetUpperBound(0) To 0 Step -1
            If s_YY & s_MM >= a_YY_MM(i) Then
                s_YY_MM = a_YY_MM(i)
                Exit For
            End If
        Next

        ' With no qualifying base period, s_YY_MM stays empty and the function exits.
        If s_YY_MM.Length <> 6 Then
            Exit Function
        End If

        ' For base period 202201 and form 123, the path is g_Dir_Form\2022_01.123\123_2201.TXT.
        s_Shif_File = STAT.g_Dir_Form & "\" & s_YY_MM.Substring(0, 4) & "_" & _
                      s_YY_MM.Substring(4, 2) & "." & s_FFF & "\" & _
                      s_FFF & "_" & s_YY_MM.Substring(2, 2) & _
                      s_YY_MM.Substring(4, 2) & ".TXT"

        If File.Exists(s_Shif_File) = False Then
            Exit Function
        End If

        ' Text is upper-cased, so the keyword tests below are case-insensitive.
        Dim s_Params As String = File.ReadAllText(s_Shif_File).ToUpper & vbCrLf
        f_Skip_Form_Sum = False
        Txt_Split(a_X_, s_Params, vbCrLf)

        If a_X_.Length <= 1 Then
            Exit Function
        End If

        a_YY_MM = Nothing
        s_Shif = ""

        For i = 0 To a_X_.GetUpperBound(0)
            s_Params = a_X_(i)

            If s_Params.Length >= 3 Then
                ' NOT_SUM anywhere in a line overrides everything and stops parsing.
                If s_Params.IndexOf("NOT_SUM") >= 0 Then
                    f_Skip_Form_Sum = True
                    Exit For
                End If

                Select Case s_Params.Substring(0, 3)
                    ' A line starting with SUM names an algorithm file. The whole line is kept as
                    ' the name and shown in the message.
                    Case "SUM"
                        A_AddS(a_YY_MM, s_Params)

                        If s_Shif.Length = 0 Then
                            s_Shif = s_Params
                        Else
                            s_Shif &= ", " & s_Params
                        End If
                End Select

                If s_Params.IndexOf("SHIF") >= 0 Then
                    'Проверяем данные о коде файла шифров.
                    If s_Params.IndexOf(".TXT") = -1 Then
                        s_Params &= ".TXT"
                    End If

                    s_File_Shif = STAT.g_Dir_Shif & "\" & s_Params

                    If File.Exists(s_File_Shif) = False Then
                        s_File_Shif = s_File_Shif.ToLower
                        MsgBox(s_File_Shif, MsgBoxStyle.Critical, "Файл не существует !!!")

                        s_File_Shif = ""
                        ' A missing code-table file ends parsing, so SUM lines after it are not
                        ' collected.
                        Exit For
                    End If
                End If
            End If
        Next

        If f_Skip_Form_Sum Then
            MsgBox("Форма не суммируется !!!", MsgBoxStyle.Information)
            Button_Summ.Enabled = False
            Button_Alg.Enabled = False
            STAT_VV.Menu_S.Visible = False
            Exit Function
        End If

        ' With no SUM lines the form falls back to the global groups.
        If IsNothing(a_YY_MM) Then
            STAT_VV.Menu_S.Visible = True
            Exit Function
        End If

        MsgBox("Форма суммируется по уникальному алгоритму !!!", MsgBoxStyle.Information, s_Shif)

        'Проверяем существование файлов суммирования.
        For i = 0 To a_YY_MM.GetUpperBound(0)
            ' a_YY_MM now holds SUM lines. Each entry is replaced by its full path once the file
            ' is found.
            s_Shif_File = STAT.g_Dir_Shif & "\" & a_YY_MM(i)

            If s_Shif_File.Substring(s_Shif_File.Length - 4, 4) <> ".TXT" Then
                s_Shif_File &= ".TXT"
            End If

            If File.Exists(s_Shif_File) = False Then
                MsgBox(s_Shif_File, MsgBoxStyle.Critical, "Файл суммирования не существует !!!")

                If IsNothing(Tree_View.SelectedNode) = False Then
                    ' An empty-string Tag makes later IsArray tests fail, so the global groups are
                    ' used.
                    Tree_View.SelectedNode.Tag = ""
                End If

                Button_Summ.Enabled = False
                Button_Alg.Enabled = False
                Exit For
            End If

            a_YY_MM(i) = s_Shif_File
        Next

        If Button_Summ.Enabled Then
            a_Summ = Nothing

            'Проверяем файл алгоритма на соответствие .CNF формату.
            If V__Param_Summ(a_Summ, STAT.g_A_CNF, STAT.g_A_Reg, a_YY_MM) = False Then

                If IsNothing(a_Summ) Then
                    Button_Summ.Enabled = False
                    Button_Alg.Enabled = False
                Else
                    If V_A_Summ(a_Summ) = False Then

                        ' Blocking check: a single group holding a single summary whose only
                        ' member is its own code, such as 100 made from 100, disables summation.
                        If a_Summ.Length = 1 Then
                            a_X = a_Summ(0)

                            If a_X.Length = 1 Then
                                a_X = a_X(0)
                                a_X_ = a_X(1)

                                If a_X_.Length = 1 And a_X(0) = a_X_(0) Then
                                    MsgBox("Суммирование заблокировано !!!", _
                                           MsgBoxStyle.Information, s_Shif)
                                    Button_Alg.Enabled = False
                                    Button_Summ.Enabled = False
                                Else
                                    Button_Alg.Enabled = True
                                    Button_Summ.Enabled = True
                                End If
                            End If
                        End If

                        ' True is returned even when summation is blocked. The disabled buttons
                        ' carry the block.
                        f_Err_All = True
                    End If
                End If
            End If
        End If

        Return f_Err_All
    End Function

    ''' <summary>
    ''' Returns False on every call.
    ''' </summary>
    Private Function F_() As Boolean
        Return False
    End Function
End Class
