' Lets the user browse a folder tree rooted at the program's folder or at a drive, colours the
' subfolders whose names pass a three-part numeric check, and copies a chosen one into the
' settings folder STAT.g_Dir_Form. Loading the form fills the combo box, and a matching combo text
' makes F_Tree build the root node. Expanding or selecting a node rescans it through
' TreeView_AfterSelect and Scan_Folder1, and a double-click or Enter runs Node_DoubleClick.
' STAT.g_A_CNF, STAT.g_A_Form and STAT.g_Dir_Form are shared state that the scan reads and the
' copy refreshes.
Option Explicit On
Imports System.IO
Public Class Stat_Update

    Private Sub Stat_Update_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Internal code of Form activation.
        ' --------------------------------------------------------
        With Combo_Box
            .Items.Clear()
            Dim o_Val As Object
            ' The program's own folder comes first, then the drives.
            .Items.Add(STAT.g_Dir_ARM)
            ' Each drive's ToString gives its root path, such as "C:\", which becomes the root
            ' node's text and the start of every FullPath built from it.
            For Each o_Val In My.Computer.FileSystem.Drives
                .Items.Add(o_Val)
            Next o_Val
            ' Setting Text raises TextChanged, which builds the tree for the program's folder.
            .Text = .Items.Item(0).ToString
        End With
        ' --------------------------------------------------------
    End Sub

    Private Sub Combo_Box_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Combo_Box.TextChanged
        ' Internal code of Combo_Box activation.
        ' --------------------------------------------------------
        Dim b_Err As Boolean = True
        Dim o_Val As Object
        ' The tree is rebuilt only when the text equals a listed folder or drive exactly, so partly
        ' typed text does nothing.
        With Combo_Box.Text : For Each o_Val In Combo_Box.Items
                If .ToString = o_Val.ToString Then b_Err = False : Exit For
            Next o_Val : End With : If Not b_Err Then F_Tree(Combo_Box.Text)
        ' --------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Returns True when a folder listed in the DIR_FORM section of STAT.g_A_CNF is missing, and
    ''' the tree then stays empty. If the section is absent, Poz_Section returns a value below zero,
    ''' no check is made and the tree is built.
    ''' </summary>
    Private Function F_Tree(ByVal s_Dir As String) As Boolean
        ' Setting an object value for the new search.
        ' --------------------------------------------------------
        Dim a_CNF() As Object = STAT.g_A_CNF
        ' --------------------------------------------------------
        ' Erasing the variables.
        ' --------------------------------------------------------
        Tree_View.Nodes.Clear()
        ' --------------------------------------------------------
        Dim Array_Dirs() As String = Nothing
        Dim b_Error As Boolean
        Dim i_Pzs As Integer = STAT_Cod.Poz_Section(a_CNF, "DIR_FORM")
        If i_Pzs >= 0 Then : ' Checking the existence of directories. Directory entry.
            ' The section entry's second element must hold a String array, or the CType cast
            ' throws.
            Array_Dirs = CType(a_CNF(i_Pzs)(1), String())
            Dim i_Dir As Integer
            For i_Dir = 0 To Array_Dirs.GetUpperBound(0)
                ' The loop stops at the first missing folder, so only one message appears even
                ' when several are missing.
                If Not System.IO.Directory.Exists(Array_Dirs(i_Dir)) Then _
                        b_Error = True : MsgBox(Array_Dirs(i_Dir), MsgBoxStyle.Critical, _
                        "В файле STAT_WIN.INI указан несуществующий директорий !!!") : Exit For
            Next i_Dir
        End If
        If Not b_Error Then
            Dim o_Node As System.Windows.Forms.TreeNode
            ' The root node's text is the raw path, which TreeView_AfterSelect needs when it turns
            ' FullPath back into a folder path; its Tag keeps the same path for Node_DoubleClick.
            o_Node = Tree_View.Nodes.Add(s_Dir, s_Dir) : o_Node.Tag = s_Dir : Scan_Folder1(s_Dir, o_Node)
            o_Node.Expand()
            ' Every child text starts with " >> ", so sorting by text orders sibling folders by
            ' name.
            Tree_View.Sort()
        End If
        Return b_Error
    End Function

    ''' <summary>
    ''' Adds one child per immediate subfolder of s_Dir under o_Node, skipping those that
    ''' STAT_Cod.Node_Exist reports as present; the result is always False.
    ''' </summary>
    Private Function Scan_Folder1(ByVal s_Dir As String, ByRef o_Node As System.Windows.Forms.TreeNode) As Boolean
        ' Setting an object value for the new search.
        ' --------------------------------------------------------
        Dim a_F() As Object = STAT.g_A_Form
        ' --------------------------------------------------------
        Dim b_Out As Boolean = False
        ' --------------------------------------------------------
        If Not IsNothing(s_Dir) Then : If System.IO.Directory.Exists(s_Dir) Then
                Dim O_Node1 As System.Windows.Forms.TreeNode
                Dim O_Node2 As System.Windows.Forms.TreeNode
                Dim s_AD1 As String
                Dim s_AD2 As String
                Dim s_AD4 As String
                Dim s_Dir_Form As String
                Dim i_Pzs As Integer
                Dim i_Dir As Integer
                Dim a_Dirs() As String = Nothing
                Try
                    a_Dirs = System.IO.Directory.GetDirectories(s_Dir)
                Catch ex As UnauthorizedAccessException
                    ' A folder that cannot be listed yields an empty array, so the node just gets
                    ' no children.
                    a_Dirs = New String() {}
                End Try
                For Each s_Dir_Form In a_Dirs
                    ' Mid is 1-based, so i_Pzs + 2 starts right after the last separator: for
                    ' "D:\Prog\Sub" the index is 7 and s_AD2 is "Sub".
                    i_Pzs = s_Dir_Form.LastIndexOfAny("\/".ToCharArray) : s_AD2 = Mid(s_Dir_Form, i_Pzs + 2)
                    If Not STAT_Cod.Node_Exist(o_Node, s_Dir_Form) Then
                        O_Node2 = New System.Windows.Forms.TreeNode : O_Node2.Text = " >> " & s_AD2
                        ' The blank placeholder child makes the node show an expand sign before
                        ' its folder is read. Expanding it clears the placeholder and scans the
                        ' real subfolders, and its Tag ends in "-" so it differs from the folder's
                        ' own path.
                        O_Node1 = New System.Windows.Forms.TreeNode : O_Node1.Text = " " : O_Node1.Tag = s_Dir_Form & "-"
                        O_Node2.Nodes.Add(O_Node1) : O_Node2.Tag = s_Dir_Form : s_AD1 = CStr(STAT_Cod.F_Str(s_AD2, "_", s_AD2))
                        ' The parts are compared as strings, so the ranges order by character
                        ' rather than fix a length: "12" passes the "0000" to "9999" check too.
                        If IsNumeric(s_AD1) Then : If s_AD1 >= "0000" And s_AD1 <= "9999" Then
                                s_AD4 = "" : Dim s_AD3 As String = CStr(STAT_Cod.F_Str(s_AD2, ".", s_AD4))
                                If IsNumeric(s_AD3) Then : If s_AD3 >= "00" And s_AD3 <= "99" Then
                                        If IsNumeric(s_AD4) Then : If s_AD4 >= "000" And s_AD4 <= "999" Then
                                                ' Green marks a name whose three parts pass. It
                                                ' turns red when STAT.g_A_Form has an entry whose
                                                ' first item equals the last part and whose second
                                                ' item equals the first two parts joined.
                                                O_Node2.ForeColor = Color.DarkGreen
                                                ' --------------------------------------------------------
                                                For i_Dir = 0 To a_F.GetUpperBound(0)
                                                    If a_F(i_Dir)(0) = s_AD4 And a_F(i_Dir)(1) = s_AD1 & s_AD3 Then : O_Node2.ForeColor = Color.DarkRed : Exit For : End If
                                                Next i_Dir
                                                ' --------------------------------------------------------
                                            End If : End If
                                    End If : End If
                            End If : End If
                        ' Names that fail the checks are still added, keeping the default colour.
                        o_Node.Nodes.Add(O_Node2)
                    End If
                Next
            End If : End If
        Return b_Out
    End Function

    ''' <summary>
    ''' Rebuilds the folder path of o_Node from its FullPath and rereads its children from disk; the
    ''' result is always False.
    ''' </summary>
    Private Function TreeView_AfterSelect(ByRef o_Node As System.Windows.Forms.TreeNode) As Boolean
        ' Internal code of Tree_View activation.
        ' --------------------------------------------------------
        Dim b_Out As Boolean = False
        ' --------------------------------------------------------
        If Not IsNothing(o_Node) Then
            Dim s_Dir As String = o_Node.FullPath
            ' With the default "\" separator, root "C:\" and child " >> Data" give "C:\\ >> Data",
            ' which becomes "C:\\\Data" here. The next Replace leaves "C:\\Data" and the one after
            ' gives "C:\Data"; a root without a trailing backslash needs only one pass.
            s_Dir = s_Dir.Replace(" >> ", "\")
            s_Dir = s_Dir.Replace("\\", "\")
            s_Dir = s_Dir.Replace("\\", "\")
            If System.IO.Directory.Exists(s_Dir) Then
                ' Children, placeholder included, are thrown away and read again on every expand
                ' or select, so any expanded grandchildren collapse into fresh unread nodes.
                o_Node.Nodes.Clear()
                ' --------------------------------------------------------
                Scan_Folder1(s_Dir, o_Node)
                ' --------------------------------------------------------
            End If
        End If
        ' --------------------------------------------------------
        Return b_Out
    End Function

    Private Sub Tree_View_AfterExpand(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles Tree_View.AfterExpand
        ' Internal code of Tree_View activation.
        ' --------------------------------------------------------
        TreeView_AfterSelect(e.Node)
        ' --------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Selecting a node rescans it just as expanding does, so a click alone refreshes its children.
    ''' </summary>
    Private Sub Tree_View_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles Tree_View.AfterSelect
        ' Internal code of Tree_View activation.
        ' --------------------------------------------------------
        TreeView_AfterSelect(e.Node)
        ' --------------------------------------------------------
    End Sub

    Private Sub Tree_View_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Tree_View.DoubleClick
        ' Processing of mouse double-click event.
        ' --------------------------------------------------------
        Node_DoubleClick(Tree_View.SelectedNode)
        ' --------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Enter on the selected node does the same as a double-click.
    ''' </summary>
    Private Sub Tree_View_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Tree_View.KeyPress
        ' Processing of pressing event.
        ' --------------------------------------------------------
        If e.KeyChar = ChrW(Keys.Return) Then
            Node_DoubleClick(Tree_View.SelectedNode)
        End If
        ' --------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Copies the node's folder into STAT.g_Dir_Form under the same name, but only when the name
    ''' passes the same three-part checks as in Scan_Folder1; any other node does nothing. The
    ''' result is always False.
    ''' </summary>
    Private Function Node_DoubleClick(ByVal o_Node As System.Windows.Forms.TreeNode) As Boolean
        ' Node processing.
        ' --------------------------------------------------------
        Dim b_Out As Boolean = False
        If IsNothing(o_Node) Then Return b_Out
        ' --------------------------------------------------------
        Dim s_Dir As String = CType(o_Node.Tag, String)
        ' The Tag holds the full path, so only the last segment after "\" or "/" is kept as the
        ' folder name.
        s_Dir = s_Dir.Substring(s_Dir.LastIndexOfAny("\/".ToCharArray) + 1)
        ' --------------------------------------------------------
        Dim s_AD1 As String
        Dim s_AD2 As String
        Dim s_AD3 As String
        Dim s_Dir_Form As String = s_Dir
        ' --------------------------------------------------------
        s_AD1 = CStr(STAT_Cod.F_Str(s_Dir, "_", s_Dir)) : ' Identifier.
        If IsNumeric(s_AD1) Then : If s_AD1 >= "0000" And s_AD1 <= "9999" Then
                s_AD2 = "" : s_AD3 = CStr(STAT_Cod.F_Str(s_Dir, ".", s_AD2))
                If IsNumeric(s_AD3) Then : If s_AD3 >= "00" And s_AD3 <= "99" Then
                        If IsNumeric(s_AD2) Then : If s_AD2 >= "000" And s_AD2 <= "999" Then
                                ' s_Dir_Form is now the target folder, for example STAT.g_Dir_Form
                                ' & "\Sub" for a node named "Sub".
                                s_Dir_Form = STAT.g_Dir_Form & "\" & s_Dir_Form
                                ' --------------------------------------------------------
                                If o_Node.ForeColor <> Color.DarkGreen Then : Try
                                        My.Computer.FileSystem.CopyDirectory(s_Dir_Form, _
                                        s_Dir_Form & " - " & STAT_Calc.F_Now())
                                    Catch ex As Exception
                                        ' A failed backup shows a message and the package copy
                                        ' below is not run.
                                        MsgBox(s_Dir_Form, MsgBoxStyle.Critical, _
                                        "Ошибка при создании резервной копии директория с настройками !!!")
                                        Return b_Out
                                    End Try : End If
                                ' --------------------------------------------------------
                                Try
                                    ' With overwrite set to True, the copy merges into an existing
                                    ' target and replaces files with the same name.
                                    My.Computer.FileSystem.CopyDirectory(CStr(o_Node.Tag), _
                                    s_Dir_Form, True)
                                    o_Node.ForeColor = Color.DarkRed
                                    ' STAT.g_A_Form is cleared and passed to F_A_Form, the same
                                    ' call made when the form closes, so later scans compare
                                    ' against the list refreshed after the copy.
                                    STAT.g_A_Form = Nothing
                                    STAT_Cod.F_A_Form(STAT.g_A_CNF, STAT.g_A_Form, STAT.g_Dir_Form)
                                    ' The success message appears only if both the copy and the
                                    ' F_A_Form call finish. If F_A_Form throws, the node is
                                    ' already red and the error message shows instead.
                                    MsgBox(o_Node.Tag, MsgBoxStyle.Information, _
                                    "Настройки скопированы !!!")
                                Catch ex As Exception
                                    MsgBox(o_Node.Tag, MsgBoxStyle.Critical, _
                                    "Ошибка при копировании директория с настройками !!!")
                                End Try
                            End If : End If
                    End If : End If
            End If : End If
        ' --------------------------------------------------------
        Return b_Out
    End Function

    ''' <summary>
    ''' When the form closes, STAT.g_A_Form is cleared and passed to STAT_Cod.F_A_Form with the
    ''' configuration and the settings folder.
    ''' </summary>
    Private Sub Stat_Update_FormClosed(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Setting the array of objects.
        ' --------------------------------------------------------
        STAT.g_A_Form = Nothing
        STAT_Cod.F_A_Form(STAT.g_A_CNF, STAT.g_A_Form, STAT.g_Dir_Form)
        ' --------------------------------------------------------
    End Sub

    Private Function F_() As Boolean
        ' --------------------------------------------------------
        Dim b_Out As Boolean = False
        ' --------------------------------------------------------
        Return b_Out
    End Function

End Class
