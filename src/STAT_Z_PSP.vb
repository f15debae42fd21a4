' Saves a passport under a chosen name in a folder picked in the tree, and turns the list into
' template lines. Pasp_Save builds one template line per list line and hands them to Add_A_Pasp;
' Write_Pasp writes the .PSP through Mod_PASP plus an HTM layout, then returns to the form tree.
' For Write_Pasp, Pasp_Save and Mod_PASP, True means failure.
Partial Public Class STAT_Z
    Private Function Write_Pasp(ByRef a_Pasp() As String) As Boolean
        Dim s_File As String = ""
        Dim s As String
        Dim ss As String = ""
        s = N_Char_(Now.Year, 4) & "." & _
        N_Char(Now.Month) & "." & _
        N_Char(Now.Day) & " - " & _
        N_Char(Now.Hour) & "-" & _
        N_Char(Now.Minute) & "-" & _
        N_Char(Now.Second)
        s = InputBox("", "Наименование запроса", s)
        s = s.Trim
        If s.Length > 0 Then
            s_File = My.Computer.FileSystem.SpecialDirectories.Temp & _
                "\" & s
            Try
                ' Creating and at once deleting a temp file of that name tests that the name is
                ' usable; an exception rejects it.
                IO.File.Create(s_File, 1, IO.FileOptions.DeleteOnClose).Close()
            Catch ex As Exception
                MsgBox("Недействительное имя файла !!!", MsgBoxStyle.Critical, s)
                Write_Pasp = True
            End Try
        Else
            Write_Pasp = True
        End If

        If Not Write_Pasp Then
            ' The selected node is the folder just double-clicked.
            s_File = CType(Me.Tree_View.SelectedNode.Tag, String) & _
            "/" & s & ".PSP"
            Write_Pasp = Mod_PASP(a_Pasp, s_File)
            If IO.File.Exists(s_File) Then
                Dim NewNode As TreeNode
                Dim Parent As TreeNode
                Parent = Tree_View.SelectedNode
                NewNode = New TreeNode()
                NewNode.Text = s
                NewNode.Tag = s_File
                Parent.Nodes.Add(NewNode)

                ' An "STR" line marks a regional passport and selects Write_2HTM; both writers
                ' return True on success, hence the Not.
                If AScan_S_Near(a_Pasp, "STR") Then
                    Dim b As Boolean = Write_2HTM(Mid$(s_File, 1, s_File.Length - 3) & "HTM")
                    If Not b Then Write_Pasp = True
                Else
                    Dim b As Boolean = Write_HTM(Mid$(s_File, 1, s_File.Length - 3) & "HTM")
                    If Not b Then Write_Pasp = True
                End If

                If Not Write_Pasp Then
                    MsgBox(s, MsgBoxStyle.Information, "Запрос сохранен в файл !!!")
                End If
                Lbl.Text = ""
                Btn_Save.Text = "Сохранить"
                Tree_View.Nodes.Clear()
                ' A failure from either step keeps the result True.
                Write_Pasp = F_Tree_Form(g_a_Form) Or Write_Pasp
            Else
                MsgBox("Ошибка записи в файл !!!", MsgBoxStyle.Critical, s)
            End If
        End If
    End Function
    ''' <summary>
    ''' Every list line first gets "n= 0", then form, calculated and dependent lines overwrite it.
    ''' Lines go top down, so dependent lines find the links their form line created; a True from
    ''' A_Shb_Raschet stops the loop and nothing is built.
    ''' </summary>
    Private Function Pasp_Save(ByVal b_Save As Boolean) As Boolean
        Dim a() As String = Nothing
        Dim aa() As String = Nothing
        Dim aaa() As String = Nothing
        Dim aaaa(List_Box.Items.Count - 1) As String
        Dim i As Integer
        For i = 0 To List_Box.Items.Count - 1
            Dim s As String = List_Box.Items(i)
            Dim aa1() As String = s.Split(" ")
            aaaa(i) = "" & i + 1 & "= 0"
            If aa1(0).ToUpper = "ФОРМА" Then
                A_Shb_Pok(aaaa, aa, aa1, i)
            Else
                If s.IndexOf(">>") >= 0 Then
                    Pasp_Save = A_Shb_Raschet(aaaa, aa, i)
                    If Pasp_Save Then Exit For
                Else
                    Dim bb As Boolean = A_Shb_Add(s, aaaa, aa, aa1, i, aaa, a)
                End If
            End If
        Next
        If Not Pasp_Save Then
            Dim bbb As Boolean = Add_A_Pasp(aaaa, aa, aaa, a)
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
        End If
    End Function

    Private Function Mod_PASP(ByRef a_Pasp() As String, _
    ByVal s_File As String) As Boolean
        Dim s As String = ""
        s = Mod_PASP_(a_Pasp)
        Try
            IO.File.WriteAllText(s_File, s, System.Text.Encoding.Default)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & s_File, MsgBoxStyle.Critical, "Ошибка записи в файл !!!")
            Mod_PASP = True
        End Try
    End Function
    ''' <summary>
    ''' Serializes a passport. Each segment whose NN_Back_ result has five characters gets form FFF
    ''' and N_Char(100 - RR) appended, e.g. "00198" gets "001" &amp; N_Char(2), and each distinct
    ''' appended code is collected. Collected codes get link lines "code: FFF section -1", with
    ''' section 100 minus the code's last two digits, replacing lines that have ':' and '-' past
    ''' position 0.
    ''' </summary>
    Public Function Mod_PASP_(ByRef a_Pasp() As String) As String
        Mod_PASP_ = ""
        Dim b As Boolean = False
        Dim i As Integer
        Dim ii As Integer
        Dim s As String

        Dim sss As String
        Dim ssss As String
        Dim sssss As String
        Dim sss_FFFRR As String

        Dim s_FFF As String = ""
        Dim s_RR As String = ""
        Dim s_New As String = ""
        Dim s_FFF_MM As String = ""
        Dim s_RR_YYYY As String = ""
        Dim s_PB_Pok As String = ""
        Dim aR() As String = Nothing
        Dim a() As String = Nothing
        For i = 0 To a_Pasp.Length - 1
            s = a_Pasp(i)
            ' Only lines with a '\' past position 0, the formula lines, are rewritten.
            If s.IndexOf("\") <= 0 Then Continue For
            aR = s.Split("\")
            For ii = 0 To aR.Length - 1
                s = aR(ii)
                s_New = NN_Back_(s)
                If s_New.Length = 5 Then
                    s_FFF = s_New.Substring(0, 3)
                    s_RR_YYYY = N_Char(100 - CType(s_New.Substring(3), Integer))
                    s = s & s_FFF & s_RR_YYYY
                    aR(ii) = s
                    If IsNothing(a) Then
                        A_AddS(a, s_FFF & s_RR_YYYY)
                    ElseIf A_ScanS(a, (s_FFF & s_RR_YYYY)) = -1 Then
                        A_AddS(a, (s_FFF & s_RR_YYYY))
                    End If
                End If
            Next
            s = ""
            For ii = 0 To aR.Length - 1
                s = s & aR(ii) & "\"
            Next
            ' a_Pasp is updated in place, so the caller's array keeps the appended codes.
            a_Pasp(i) = s.Substring(0, s.Length - 1)
        Next
        If Not IsNothing(a) Then

            For i = 0 To a.GetUpperBound(0)
                sss_FFFRR = a(i)
                s_RR_YYYY = N_Char(100 - CType(sss_FFFRR.Substring(3), Integer))
                Mod_PASP_ = Mod_PASP_ & sss_FFFRR & ": " & sss_FFFRR.Substring(0, 3) _
                & " " & s_RR_YYYY & " -1"
                Mod_PASP_ = Mod_PASP_ & vbCrLf
            Next
        End If

        For i = 0 To a_Pasp.GetUpperBound(0)
            s = a_Pasp(i)
            If IsNothing(a) Then
                Mod_PASP_ = Mod_PASP_ & s & vbCrLf
            Else
                sssss = s
                If sssss.IndexOf(":") > 0 And sssss.IndexOf("-") > 0 Then Continue For
                Mod_PASP_ = Mod_PASP_ & s & vbCrLf
            End If
        Next
    End Function

End Class
