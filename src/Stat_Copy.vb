' Copies or moves query files and folders from the directory of the node selected in
' STAT.Tree_View into a destination directory held in Text_Box. Load lists that directory's
' subfolders, prefixed with " >> ", and its *.PSP names without extension, then F_Tree builds
' Tree_View from the DIR_PASP roots in STAT.g_A_CNF. Selecting or expanding a tree node rescans
' its subfolders and puts its Tag path in Text_Box, so clicking a node picks the destination.
' Double-click, Enter or Button_Copy pass list items to Copy_Move, which copies them, or moves
' them when Check_Box is not unchecked, and removes each finished item from the list.
Option Explicit On
Option Infer Off


Public Class Stat_Copy
    Private Sub Stat_Copy_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '*** Установка директорий
        Dim a_Dir() As String
        Dim b_Else As Boolean = False
        Dim i As Integer
        Dim s_Dir, s_Item_Dir, s_Item As String
        Dim n_Node As TreeNode = STAT.Tree_View.SelectedNode

        Tree_View.Nodes.Clear()
        s_Dir = Dir_Node(n_Node)

        '** Имя окна
        s_Item = "Копирование (перенос) запросов ( директорий - " & s_Dir & " )"
        Me.Text = s_Item

        '*** Установка файлов
        With List_Box
            .Items.Clear()

            '** В LIst Box выводим содержание директория
            a_Dir = System.IO.Directory.GetDirectories(s_Dir)
            If a_Dir.Length > 0 Then
                For i = 0 To a_Dir.GetUpperBound(0)
                    s_Item = a_Dir(i)
                    ' Keeps the text after the last slash or backslash, e.g. C:\Q\Old gives Old;
                    ' with no separator LastIndexOfAny returns -1 and the whole path stays.
                    s_Item_Dir = s_Item.Substring(s_Item.LastIndexOfAny("\/".ToCharArray) + 1)
                    s_Item_Dir = " >> " & s_Item_Dir.Trim()
                    .Items.Add(s_Item_Dir)
                Next
            End If
            a_Dir = System.IO.Directory.GetFiles(s_Dir, "*.PSP")
            If a_Dir.Length > 0 Then
                For i = 0 To a_Dir.GetUpperBound(0)
                    s_Item = a_Dir(i)
                    s_Item_Dir = s_Item.Substring(s_Item.LastIndexOfAny("\/".ToCharArray) + 1)
                    ' Drops the four characters of ".PSP", e.g. Q1.PSP gives Q1; Copy_Move later
                    ' matches that base name against every extension.
                    s_Item_Dir = s_Item_Dir.Substring(0, s_Item_Dir.Length - 4)
                    .Items.Add(s_Item_Dir)
                Next
            End If
        End With

        '*** Установка Tree View
        b_Else = F_Tree(STAT.g_A_CNF)
    End Sub

    ''' <summary>
    ''' Returns True when a configured directory is missing; the first missing one is reported and
    ''' no nodes are built. Without a DIR_PASP section nothing is done and False is returned.
    ''' </summary>
    Private Function F_Tree(ByRef a_Cnf() As Object) As Boolean
        Dim a_Dir() As String = Nothing
        Dim b_Else As Boolean
        Dim i As Integer
        Dim n_Node As TreeNode
        Dim s_Item, s_Dir As String

        i = Poz_Section(a_Cnf, "DIR_PASP")
        If i >= 0 Then
            a_Dir = CType(a_Cnf(i)(1), String())
            '********************** Проверка есть ли несуществующие директорий
            For i = 0 To a_Dir.GetUpperBound(0)
                If Not System.IO.Directory.Exists(a_Dir(i)) Then
                    b_Else = True
                    MsgBox(a_Dir(i), MsgBoxStyle.Critical, "В файле STAT_WIN.INI указан несуществующий директорий !!!")
                    Exit For
                End If
            Next
            If Not b_Else Then
                '** Tree View  Вывод исходных директорий
                For i = 0 To a_Dir.GetUpperBound(0)
                    ' Key and Tag hold the bare root path, while the text carries the " >> "
                    ' prefix that TreeView_AfterSelect strips when it rebuilds a path from
                    ' FullPath.
                    n_Node = Tree_View.Nodes.Add(a_Dir(i), " >> " & a_Dir(i))
                    n_Node.Tag = a_Dir(i)
                    Call Scan_Folder1(a_Dir(i), n_Node)
                    ' Expanding a node that has children raises AfterExpand, which routes to
                    ' TreeView_AfterSelect and rescans this root.
                    n_Node.Expand()
                Next
                ' Only reached with an empty DIR_PASP list; the red placeholder has an empty Tag,
                ' so selecting it clears Text_Box.
                If Tree_View.Nodes.Count = 0 Then
                    s_Dir = F_Dir(a_Cnf, "PASP")
                    If s_Dir.Length > 0 Then
                        s_Item = "!!! Нет запросов в директории " & s_Dir
                        n_Node = Tree_View.Nodes.Add(s_Item, s_Item)
                        n_Node.Tag = ""
                        n_Node.ForeColor = Color.Red
                    End If
                Else
                    Tree_View.Sort()
                End If
            End If
        End If
        Return b_Else
    End Function

    '****************** Sub Дерево папок
    ' > Входные переменные :
    ' s_Dir - Директорий
    ' o_Node - Node родитель
    '****************************************************************
    Private Function Scan_Folder1(ByVal s_Dir As String, ByRef o_Node As TreeNode) As Boolean
        ' Adds one level of child nodes for the subfolders of s_Dir. Each child gets a dummy
        ' grandchild, so the tree shows an expand glyph before that folder is scanned; the real
        ' scan happens when the child is expanded or selected. Always returns False.
        Dim b_Else As Boolean = False
        Dim i As Integer
        Dim n1_Node As TreeNode
        Dim n_Node As TreeNode
        Dim s_Item1 As String
        Dim s_Item2 As String

        '*** Директорий
        Dim a_Dirs() As String = Nothing
        Try
            a_Dirs = System.IO.Directory.GetDirectories(s_Dir)
        Catch ex As UnauthorizedAccessException
            ' An unreadable folder simply gets no children; any other exception from
            ' GetDirectories propagates.
            a_Dirs = New String() {}
        End Try
        For Each s_Item1 In a_Dirs
            i = s_Item1.LastIndexOfAny("\/".ToCharArray)
            ' Mid is 1-based, so i + 2 starts just after the separator: D:\Q\Sub has its last
            ' backslash at index 4, and Mid from position 6 gives Sub.
            s_Item2 = Mid(s_Item1, i + 2)
            If Not Node_Exist(o_Node, s_Item1) Then
                n_Node = New TreeNode()
                n_Node.Text = " >> " & s_Item2
                n1_Node = New TreeNode()
                n1_Node.Text = " "
                n1_Node.Tag = s_Item1 & "-"
                n_Node.Nodes.Add(n1_Node)
                n_Node.Tag = s_Item1
                o_Node.Nodes.Add(n_Node)
            End If
        Next

        Return b_Else
    End Function

    ''' <summary>
    ''' Turns a node back into a directory path, rebuilds its children from disk and copies its Tag
    ''' into Text_Box as the destination; the result is always False.
    ''' </summary>
    Private Function TreeView_AfterSelect(ByRef o_Node As TreeNode) As Boolean
        Dim b_Else As Boolean = False
        Dim s_Dir As String

        If Not IsNothing(o_Node) Then
            s_Dir = o_Node.FullPath
            ' FullPath joins node texts with the tree's PathSeparator, a backslash by default:
            ' root " >> D:\Q" and child " >> Sub" give " >> D:\Q\ >> Sub", then "\D:\Q\\Sub", then
            ' "\D:\Q\Sub", and Mid drops the leading backslash to leave D:\Q\Sub.
            s_Dir = s_Dir.Replace(" >> ", "\")
            s_Dir = s_Dir.Replace("\\", "\")
            s_Dir = Mid(s_Dir, 2)
            STAT.Combo_Box.Visible = False
            '*** Добавляем все файлы если их нет
            If System.IO.Directory.Exists(s_Dir) Then
                ' Clearing first removes the dummy child and any stale entries before Scan_Folder1
                ' adds the current subfolders.
                o_Node.Nodes.Clear()
                Scan_Folder1(s_Dir, o_Node)
            End If
            ' Text_Box gets the Tag, not the rebuilt path; for a dummy or placeholder node that is
            ' a dash-suffixed path or an empty string.
            Text_Box.Text = CType(o_Node.Tag, String)
        End If
        Return b_Else
    End Function

    Private Sub Tree_View_AfterExpand(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles Tree_View.AfterExpand
        Call TreeView_AfterSelect(e.Node)
    End Sub

    Private Sub Tree_View_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles Tree_View.AfterSelect
        Call TreeView_AfterSelect(e.Node)
    End Sub

    ''' <summary>
    ''' Handles one list item and returns True on any failure so callers can stop. The source is the
    ''' directory of STAT's selected node, and the destination is the trimmed Text_Box text, created
    ''' if missing. When both name the same directory, ignoring case, nothing is copied. With no
    ''' item, only the destination is checked and created.
    ''' </summary>
    Private Function Copy_Move(ByVal s_Item As String) As Boolean
        Dim a_Dir() As String
        Dim b_Else As Boolean = False
        Dim i As Integer
        Dim s_Dir1, s_Dir2, s_Dir1_Item, s_Dir2_Item As String

        s_Dir1 = Dir_Node(STAT.Tree_View.SelectedNode)
        s_Dir2 = Text_Box.Text.Trim()
        a_Dir = Nothing

        If Not System.IO.Directory.Exists(s_Dir2) Then
            Try
                System.IO.Directory.CreateDirectory(s_Dir2)
            Catch ex As Exception
                MsgBox(s_Dir2, MsgBoxStyle.Critical, "Недопустимое имя директория !!!")
                b_Else = True
            End Try
        End If
        If Not b_Else Then
            If s_Dir2.ToUpper = s_Dir1.ToUpper Then
                MsgBox(s_Dir2, MsgBoxStyle.Critical, "Имена исходного и конечного директория совпадают !!!")
                b_Else = True
            ElseIf Not IsNothing(s_Item) Then
                ' Folder entries read " >> name", so ">>" sits at index 1 and Substring(4) removes
                ' the prefix; file entries are bare base names.
                If s_Item.IndexOf(">>") > 0 Then
                    s_Item = s_Item.Substring(4)
                    s_Dir1_Item = s_Dir1 & "\" & s_Item
                    s_Dir2_Item = s_Dir2 & "\" & s_Item
                    ' Any state other than Unchecked, including Indeterminate, selects a move.
                    If Check_Box.CheckState <> CheckState.Unchecked Then
                        ' MoveDirectory fails when the destination exists, so an existing target
                        ' folder is deleted first. A non-empty folder cannot be deleted this way,
                        ' and then the move is abandoned with a message.
                        If System.IO.Directory.Exists(s_Dir2_Item) Then
                            '*** Если директорий существует
                            Try
                                System.IO.Directory.Delete(s_Dir2_Item)
                            Catch ex As Exception
                                MsgBox(s_Dir2_Item, MsgBoxStyle.Critical, "Ошибка при удалении директория !!!")
                                b_Else = True
                            End Try
                        End If
                        If Not b_Else Then
                            Try
                                My.Computer.FileSystem.MoveDirectory(s_Dir1_Item, s_Dir2_Item)
                            Catch ex As Exception
                                MsgBox(s_Dir1_Item, MsgBoxStyle.Critical, "Ошибка при переносе директория !!!")
                                b_Else = True
                            End Try
                            If Not b_Else Then
                                List_Box.Items.Remove(" >> " & s_Item)
                            End If
                        End If
                    Else
                        '*** Скопируем если директорий существует
                        Try
                            ' The True argument overwrites files already present in the target
                            ' folder.
                            My.Computer.FileSystem.CopyDirectory(s_Dir1_Item, s_Dir2_Item, True)
                        Catch ex As Exception
                            MsgBox(s_Dir1_Item, MsgBoxStyle.Critical, "Ошибка при копировании директория !!!")
                            b_Else = True
                        End Try
                        If Not b_Else Then
                            List_Box.Items.Remove(" >> " & s_Item)
                        End If
                    End If
                Else
                    '*** Копирование файлов
                    s_Dir1_Item = s_Dir1 & "\" & s_Item
                    s_Dir2_Item = s_Dir2 & "\" & s_Item
                    ' Every file sharing the base name is handled, whatever its extension: item Q1
                    ' matches Q1.PSP and Q1.TXT. When none match, nothing happens and the item
                    ' stays listed.
                    a_Dir = System.IO.Directory.GetFiles(s_Dir1, s_Item & ".*")
                    If a_Dir.Length > 0 Then
                        For i = 0 To a_Dir.GetUpperBound(0)
                            Dim s_File, s_Item1 As String
                            s_File = a_Dir(i)
                            s_Item1 = System.IO.Path.GetFileName(s_File)
                            Try
                                System.IO.File.Copy(s_File, s_Dir2 & "\" & s_Item1, True)
                            Catch ex As Exception
                                MsgBox(s_File, MsgBoxStyle.Critical, "Ошибка при копировании файла !!!")
                                b_Else = True
                                Exit For
                            End Try
                            If Not b_Else Then
                                If Check_Box.CheckState <> CheckState.Unchecked Then
                                    Try
                                        ' In move mode each source file is deleted only after its
                                        ' own copy succeeded; the first failure stops the loop, so
                                        ' earlier files may already be moved.
                                        System.IO.File.Delete(s_File)
                                    Catch ex As Exception
                                        MsgBox(s_File, MsgBoxStyle.Critical, "Ошибка при удалении файла !!!")
                                        b_Else = True
                                        Exit For
                                    End Try
                                End If
                            End If
                        Next
                        If Not b_Else Then
                            ' The item leaves the list only when every matching file was handled.
                            List_Box.Items.Remove(s_Item)
                        End If
                    End If
                End If
            End If
        End If
        Return b_Else
    End Function

    Private Sub List_Box_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles List_Box.DoubleClick
        Call Copy_Move(CType(List_Box.SelectedItem, String))
    End Sub

    Private Sub List_Box_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles List_Box.KeyPress
        If e.KeyChar = Chr(13) Then
            Call Copy_Move(CType(List_Box.SelectedItem, String))
        End If
    End Sub

    ''' <summary>
    ''' Selected items are copied into a_Count first because Copy_Move removes finished items from
    ''' List_Box, which changes SelectedItems while they are being processed. Processing stops at
    ''' the first item that fails.
    ''' </summary>
    Private Sub Button_Copy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Copy.Click
        Dim a_Count() As Object
        Dim b_Else As Boolean = False
        Dim i, j As Integer
        Dim s_Item As Object

        With List_Box
            a_Count = Nothing
            For Each s_Item In .SelectedItems
                A_AddS(a_Count, s_Item.ToString)
            Next
            j = .SelectedItems.Count
            For i = 0 To j - 1
                b_Else = Copy_Move(CType(a_Count(i), String))
                If b_Else Then Exit For
            Next
        End With
    End Sub

    Private Function F_() As Boolean
        Dim b_Else As Boolean = False


        Return b_Else
    End Function

End Class
