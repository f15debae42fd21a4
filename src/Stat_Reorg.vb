''' <summary>
''' Reorders the .PSP request files in the directory of the node selected in STAT.Tree_View. The
''' left list starts with the bare file names. Moving a name to the right list gives it a running
''' number, and the order of the right list becomes the new sequence. On save, every file in the
''' directory is moved into a new timestamped folder under the PASP archive. Then each archived file
''' whose base name matches a right-list entry is copied back under its numbered name. If a move
''' fails, files already moved are copied back by Vosst_From_Arch. Names left in the left list stay
''' only in the archive.
''' </summary>
Public Class Stat_Reorg

#Region ""

    ''' <summary>
    ''' This is the prefix that marks a numbered name; it starts every right-list entry and every
    ''' file name written back by Write_New_Z.
    ''' </summary>
    Dim s_First As String = "_"

#End Region

    Private Sub Stat_Reorg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim Node_Dir As TreeNode

        Node_Dir = STAT.Tree_View.SelectedNode
        ' Load and Button_Save_Click both resolve the directory from the tree node that is
        ' selected at that moment.
        Dim Dir_Node As String = STAT_Cod.Dir_Node(Node_Dir)
        Dim S_Form As String

        S_Form = "Реорганизация списка запросов ( директорий - " + Dir_Node + " )"
        Me.Text = S_Form

        Button_Move.Left = Button_Move.Height / 4
        Button_Save.Left = (Me.Width - Button_Save.Width) / 2

        With List_Right
            .Width = (Me.Width / 2) - 1
            .Left = (Me.Width / 2) + 1
            .Items.Clear()
        End With

        Dim Sf As String
        Dim ii As Integer

        With List_Left
            .Width = (Me.Width - 1) / 2
            .Items.Clear()
            Dim A_File() As String

            A_File = IO.Directory.GetFiles(Dir_Node, "*.PSP")

            If A_File.Length > 0 Then
                For ii = 0 To A_File.GetUpperBound(0)
                    S_Form = A_File(ii)
                    Sf = S_Form.Substring(S_Form.LastIndexOfAny("\/".ToCharArray) + 1)
                    ' The text after the last slash or backslash is kept and its last four
                    ' characters are dropped, so "C:\Q\Sales.PSP" lists as "Sales".
                    Sf = Sf.Substring(0, Sf.Length - 4)
                    .Items.Add(Sf)
                Next
            End If
            .Focus()
        End With

    End Sub

    ''' <summary>
    ''' The two lists split the width, so a 600-wide form gets a right list 299 wide starting at
    ''' 301.
    ''' </summary>
    Private Sub Stat_Reorg_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        Button_Save.Left = (Me.Width - Button_Save.Width) / 2

        With List_Left
            .Width = (Me.Width - 1) / 2
        End With
        With List_Right
            .Width = (Me.Width / 2) - 1
            .Left = (Me.Width / 2) + 1
        End With

    End Sub

    ''' <summary>
    ''' Button_Move is placed and labelled for the focused list, and Button_Move_Click branches on
    ''' its text; Save is enabled only if both lists have items.
    ''' </summary>
    Private Sub List_Left_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles List_Left.GotFocus

        With Button_Move
            .Left = Button_Move.Height / 4
            .Text = ">>>"

            If List_Left.Items.Count = 0 Then
                .Enabled = False
                Button_Save.Enabled = False
            Else
                .Enabled = True
                Button_Save.Enabled = True
                If List_Right.Items.Count = 0 Then
                    Button_Save.Enabled = False
                Else
                    Button_Save.Enabled = True
                End If
            End If

        End With

    End Sub

    ''' <summary>
    ''' Here Save follows only the right list, because an empty right list leaves nothing to write.
    ''' </summary>
    Private Sub List_Right_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles List_Right.GotFocus

        With Button_Move

            .Left = Me.Width - .Width - .Height
            .Text = "<<<"

            If List_Right.Items.Count = 0 Then
                .Enabled = False
                Button_Save.Enabled = False
            Else
                .Enabled = True
                Button_Save.Enabled = True
            End If

        End With

    End Sub

    Private Sub List_Left_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles List_Left.KeyPress

        If e.KeyChar = ControlChars.Cr Then
            Mod_Right(CType(List_Left.SelectedItem, String))
        End If

    End Sub

    Private Sub List_Right_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles List_Right.KeyPress

        If e.KeyChar = ControlChars.Cr Then
            Mod_Left(CType(List_Right.SelectedItem, String))
        End If

    End Sub

    Private Sub List_Left_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles List_Left.DoubleClick

        Mod_Right(CType(List_Left.SelectedItem, String))

    End Sub
    ''' <summary>
    ''' Appends the name to the right list with the next number and removes it from the left list.
    ''' </summary>
    Private Function Mod_Right(ByVal s_File As String) As Boolean

        Mod_Right = False
        If s_File Is Nothing Then Exit Function

        Dim s_No As String

        With List_Right
            s_No = "   " + CStr(.Items.Count + 1)
            ' The number is padded on the left to four characters, so with 11 items already in the
            ' list the new entry gets "  12".
            s_No = s_No.Substring(s_No.Length - 4)

            List_Left.Items.Remove(s_File)
            ' A name that already starts with the marker is stripped of it and passed through
            ' STAT_Cod.NN, so it is not numbered twice.
            If s_File.Substring(0, 1) = s_First Then
                s_File = s_File.Substring(1).Trim
                STAT_Cod.NN(s_File, s_File)
            End If

            ' The entry looks like "_  12 : Sales"; Write_New_Z later takes the text after ":" as
            ' the base name.
            .Items.Add(s_First + s_No + " : " + s_File.Trim)

            Button_Save.Enabled = True
        End With

    End Function

    Private Sub List_Right_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles List_Right.DoubleClick

        Mod_Left(CType(List_Right.SelectedItem, String))

    End Sub

    Private Sub Button_Move_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Move.Click
        Dim ii As Integer
        Dim oo As Object

        If Button_Move.Text = ">>>" Then
            If Not IsNothing(List_Left.SelectedItems) Then
                ' The loop count is fixed at the start, and the code always takes item 0, because
                ' each Mod call removes that item and shrinks the selection.
                For ii = 0 To List_Left.SelectedItems.Count - 1
                    oo = List_Left.SelectedItems(0)
                    Mod_Right(oo)
                Next
            End If
        Else
            If Not IsNothing(List_Right.SelectedItems) Then
                For ii = 0 To List_Right.SelectedItems.Count - 1
                    oo = List_Right.SelectedItems(0)
                    Mod_Left(oo)
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copies each archived path in a_Del back into s_Dir under its own file name, stopping at the
    ''' first failure and then returning True.
    ''' </summary>
    Private Function Vosst_From_Arch(ByVal a_Del() As String, ByVal s_Dir As String) As Boolean

        Vosst_From_Arch = False

        If Not IsNothing(a_Del) Then
            Dim ii As Integer
            Dim s_File As String
            Dim s_Oldfile As String
            For ii = 0 To a_Del.GetUpperBound(0)
                s_Oldfile = a_Del(ii)
                ' The separator is kept by the Substring, so s_Dir must not end with one.
                s_File = s_Dir + s_Oldfile.Substring(s_Oldfile.LastIndexOfAny("\/".ToCharArray))
                Try
                    IO.File.Copy(s_Oldfile, s_File)
                Catch exErr As Exception
                    MsgBox("Ошибка при восстановлении из архива !!!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
                    Vosst_From_Arch = True
                    Exit For
                End Try
            Next
        End If

    End Function

    Private Sub Button_Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Save.Click

        Dim Node_Dir As TreeNode
        Dim NodeText As String
        Dim StrText As String
        Dim NewText As String
        Dim Err_All As Boolean = False
        Dim ii As Integer

        Node_Dir = STAT.Tree_View.SelectedNode
        Dim A_Del() As String = Nothing

        Dim Dir_Node As String, Dir_Prg_From As String
        NodeText = Me.Text
        StrText = ""
        Dir_Node = STAT_Cod.Dir_Node(Node_Dir)

        ' The archive root is the configured PASP directory plus "\ARCHIVE", created if missing.
        Dir_Prg_From = STAT_Cod.F_Dir(STAT.g_A_CNF, "PASP") + "\ARCHIVE"
        If Not IO.Directory.Exists(Dir_Prg_From) Then
            Try
                IO.Directory.CreateDirectory(Dir_Prg_From)
            Catch exErr As Exception
                Err_All = True
            End Try
        End If

        If Not Err_All Then
            ' Each save gets a fresh folder named after the last segment of the node plus
            ' STAT_Calc.F_Now, for example "...\ARCHIVE\Sales.<F_Now>"; File.Copy does not
            ' overwrite, so a folder reused with files already in it makes the copies fail.
            Dir_Prg_From = Dir_Prg_From + Dir_Node.Substring(Dir_Node.LastIndexOfAny("\/".ToCharArray)) + "." + STAT_Calc.F_Now
            Try
                IO.Directory.CreateDirectory(Dir_Prg_From)
            Catch exErr As Exception
                Err_All = True
            End Try

            If Not Err_All Then
                '  Перемещение всего файлового массива из Dir_Node в архив Dir_Prg_From
                Dim A_File_Del() As String
                ' Every file in the directory is archived, not only .PSP files.
                A_File_Del = IO.Directory.GetFiles(Dir_Node)
                If A_File_Del.Length > 0 Then
                    For ii = 0 To A_File_Del.GetUpperBound(0)
                        StrText = A_File_Del(ii)
                        NewText = StrText.Substring(StrText.LastIndexOfAny("\/".ToCharArray))
                        NewText = Dir_Prg_From + NewText
                        Try
                            IO.File.Copy(StrText, NewText)
                        Catch exErr As Exception
                            MsgBox(StrText, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Ошибка при копировании файла в архив ")
                            Err_All = True
                        End Try
                        ' A_Del holds only files that were both copied and deleted, so the restore
                        ' copies back exactly those; the failing file is still in place.
                        If Err_All Then
                            Call Vosst_From_Arch(A_Del, Dir_Node)
                        Else
                            Try
                                IO.File.Delete(StrText)
                            Catch exErr As Exception
                                MsgBox(StrText, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Ошибка при перемещении файла в архив ")
                                Err_All = True
                            End Try
                            If Err_All Then
                                Call Vosst_From_Arch(A_Del, Dir_Node)
                                Exit For
                            End If
                            ' The archive path is recorded only after the original is deleted.
                            Call STAT_Cod.A_AddS(A_Del, NewText)
                        End If
                        If Err_All Then Exit For
                    Next
                End If
                ' New names are written only after the directory has been emptied without error.
                If Not Err_All Then
                    '  Исходная директория очищена, можем записать новую группу запросов
                    Call Write_New_Z(Dir_Prg_From, Dir_Node)
                End If
            End If
        End If

        ' The form closes whether or not the save succeeded; the Write_New_Z result is not
        ' checked.
        Me.Close()

    End Sub
    ''' <summary>
    ''' For each right-list entry in order, copies matching archive files into s_Dir under the
    ''' numbered name, and returns True on the first failed copy.
    ''' </summary>
    Private Function Write_New_Z(ByVal s_Dir_Arch As String, ByVal s_Dir As String) As Boolean

        Write_New_Z = False
        Dim A_File_New() As String = Nothing
        Dim ii As Integer

        For Each ItemX As Object In List_Right.Items

            Dim s_ExtI As String
            Dim s_File As String = CType(ItemX, String)
            ' The base name is the text after the first ":", so "_   1 : Sales" gives "Sales".
            s_File = s_File.Substring(s_File.IndexOf(":") + 1).Trim

            '  Формируем список имён файлов, соответствующих ItemX
            A_File_New = IO.Directory.GetFiles(s_Dir_Arch, "*" + s_File + ".*")

            If A_File_New.Length > 0 Then

                For ii = 0 To A_File_New.GetUpperBound(0)

                    Dim str As String = A_File_New(ii)
                    Dim str_Temp As String = CType(ItemX, String)
                    str_Temp = str_Temp.Substring(str_Temp.IndexOf(":") + 1).Trim

                    ' A numbered name "_   2  NAME" counts as NAME, as Mod_Right reads it; a name that
                    ' merely ends in NAME does not.
                    Dim s_Arch As String = str.Substring(str.LastIndexOfAny("\/".ToCharArray) + 1)
                    If s_Arch.StartsWith(s_First) Then s_Arch = s_Arch.Substring(1).Trim : STAT_Cod.NN(s_Arch, s_Arch)
                    If s_Arch.Trim.StartsWith(str_Temp + ".") Then

                        ' The extension is taken from the last dot, so Sales.PSP and Sales.DAT are
                        ' both copied under the same number.
                        s_ExtI = str.Substring(str.LastIndexOf("."))
                        s_File = CType(ItemX, String)
                        ' Removing ":" leaves the number and the name, so "_   1 : Sales" with
                        ' ".PSP" is written as "_   1  Sales.PSP".
                        s_File = s_File.Replace(":", "")
                        s_File = s_Dir + "\" + s_File + s_ExtI

                        Try
                            IO.File.Copy(str, s_File)
                        Catch exErr As Exception
                            MsgBox(s_File, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Ошибка записи запроса !!!")
                            Write_New_Z = True
                            Exit For
                        End Try

                    End If

                Next
                ' One failed copy stops the outer loop too, leaving later entries unwritten.
                If Write_New_Z = True Then Exit For
            End If

        Next

    End Function
    ''' <summary>
    ''' Returns the entry to the left list as its bare name and renumbers the entries that followed
    ''' it.
    ''' </summary>
    Private Function Mod_Left(ByVal s_File As String) As Boolean

        Mod_Left = False
        If s_File Is Nothing Then Exit Function

        Dim i_Find, ii As Integer
        Dim s_NN As String

        With List_Right
            s_NN = ""
            ' The index is found before removal, so after Remove it points at the first entry that
            ' has to shift up.
            i_Find = .FindString(s_File)
            .Items.Remove(s_File)
            STAT_Cod.F_Str(s_File, ":", s_NN)
            List_Left.Items.Add(s_NN.Trim)

            If .Items.Count = 0 Then
                Button_Save.Enabled = False
            Else
                ' Entries from that index on are renumbered as ii + 1, so removing entry 2 of 4
                ' turns the old 3 and 4 into 2 and 3.
                For ii = i_Find To .Items.Count - 1
                    s_File = CType(.Items(ii), String)
                    STAT_Cod.F_Str(s_File, ":", s_NN)
                    s_File = "   " + CStr(ii + 1)
                    s_File = s_First + s_File.Substring(s_File.Length - 4) + ": " + s_NN.Trim
                    .Items.Item(ii) = s_File
                Next
            End If

        End With

    End Function

    Private Function F_() As Boolean
        F_ = False
    End Function
End Class
