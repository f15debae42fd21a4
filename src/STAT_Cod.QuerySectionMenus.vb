' Implements the menu actions behind a tree of saved queries and section folders. Each tree node's
' Tag holds a file or folder path, and the actions work on the node selected in STAT.Tree_View.
' They rename a query together with its companion files, create, rename and archive section
' folders, and open the query editor; after a folder change the tree is rebuilt through F_Tree or
' Scan_Folder1. Alongside sit lookups over form tables that pick a base period and its section
' structure, loading of the STAT_WIN.INI configuration, and small string and array helpers. The
' menu actions and loaders report a failure by returning True, while the lookups Found_BasePer and
' In_A_Cnf return True on a match.
Imports System.IO

Partial Module STAT_Cod

#Region "Создание WWW_old-stile запроса"
    ''' <summary>
    ''' Takes no input and returns the same markup on every call. It holds a title paragraph and a
    ''' bordered table with one header row and one body row of four cells each, whose body cells
    ''' carry literal backslash tokens.
    ''' </summary>
    Private Function Pasp_Head() As String
        Dim ss As String
        ss = _
        "<head>" & vbCrLf & _
        "<title></title>" & vbCrLf & _
        "</head>" & vbCrLf & _
        "<body lang=RU style='tab-interval:35.4pt'>" & vbCrLf & _
        "<div class=Section1>" & vbCrLf & _
        "<p><b><span style='font-size:10.0pt;mso-bidi-font-size:12.0pt'>январь-отчетный_период " & vbCrLf & _
        "года<o:p></o:p></span></b></p>" & vbCrLf & _
        "<table border=1 cellspacing=0 cellpadding=0 style='border-collapse:collapse;" & vbCrLf & _
        "border:none;mso-border-alt:solid windowtext .5pt;mso-padding-alt:0cm 5.4pt 0cm 5.4pt'>" & vbCrLf & _
        "<tr>" & vbCrLf & _
        "<td width=211 valign=top style='width:158.4pt;border:solid windowtext .5pt;" & vbCrLf & _
        "padding:0cm 5.4pt 0cm 5.4pt'>" & vbCrLf & _
        "<p class=MsoNormal align=center style='text-align:center'><![if !supportEmptyParas]>&nbsp;<![endif]><b><o:p></o:p></b></p>" & vbCrLf & _
        "</td>" & vbCrLf & _
        "<td width=88 valign=top style='width:65.8pt;border:solid windowtext .5pt;" & vbCrLf & _
        "border-left:none;mso-border-left-alt:solid windowtext .5pt;padding:0cm 5.4pt 0cm 5.4pt'>" & vbCrLf & _
        "<p class=MsoNormal align=center style='text-align:center'><b>текущий<o:p></o:p></b></p>" & vbCrLf & _
        "</td>" & vbCrLf & _
        "<td width=85 valign=top style='width:63.55pt;border:solid windowtext .5pt;" & vbCrLf & _
        "border-left:none;mso-border-left-alt:solid windowtext .5pt;padding:0cm 5.4pt 0cm 5.4pt'>" & vbCrLf & _
        "<p class=MsoNormal align=center style='text-align:center'><b>прошлый<o:p></o:p></b></p>" & vbCrLf & _
        "</td>" & vbCrLf & _
        "<td width=84 valign=top style='width:63.0pt;border:solid windowtext .5pt;" & vbCrLf & _
        "border-left:none;mso-border-left-alt:solid windowtext .5pt;padding:0cm 5.4pt 0cm 5.4pt'>" & vbCrLf & _
        "<p class=MsoNormal align=center style='text-align:center'><b><span" & vbCrLf & _
        "lang=EN-US style='mso-ansi-language:EN-US'>%<o:p></o:p></span></b></p>" & vbCrLf & _
        "</td>" & vbCrLf & _
        "</tr>" & vbCrLf & _
        "<tr>" & vbCrLf & _
        "<td width=211 valign=top style='width:158.4pt;border:solid windowtext .5pt;" & vbCrLf & _
        "border-top:none;mso-border-top-alt:solid windowtext .5pt;padding:0cm 5.4pt 0cm 5.4pt'>" & vbCrLf & _
        "<p class=MsoNormal><b><span lang=EN-US style='font-size:10.0pt;mso-bidi-font-size:" & vbCrLf & _
        "12.0pt;mso-ansi-language:EN-US'>1\1\0<o:p></o:p></span></b></p>" & vbCrLf & _
        "</td>" & vbCrLf & _
        "<td width=88 valign=top style='width:65.8pt;border-top:none;border-left:none;" & vbCrLf & _
        "border-bottom:solid windowtext .5pt;border-right:solid windowtext .5pt;" & vbCrLf & _
        "mso-border-top-alt:solid windowtext .5pt;mso-border-left-alt:solid windowtext .5pt;" & vbCrLf & _
        "padding:0cm 5.4pt 0cm 5.4pt'>" & vbCrLf & _
        "<p class=MsoNormal align=right style='text-align:right'><span lang=EN-US" & vbCrLf & _
        "style='font-size:10.0pt;mso-bidi-font-size:12.0pt;mso-ansi-language:EN-US'>1\1\1<o:p></o:p></span></p>" & vbCrLf & _
        "</td>" & vbCrLf & _
        "<td width=85 valign=top style='width:63.55pt;border-top:none;border-left:" & vbCrLf & _
        "none;border-bottom:solid windowtext .5pt;border-right:solid windowtext .5pt;" & vbCrLf & _
        "mso-border-top-alt:solid windowtext .5pt;mso-border-left-alt:solid windowtext .5pt;" & vbCrLf & _
        "padding:0cm 5.4pt 0cm 5.4pt'>" & vbCrLf & _
        "<p class=MsoNormal align=right style='text-align:right'><span lang=EN-US" & vbCrLf & _
        "style='font-size:10.0pt;mso-bidi-font-size:12.0pt;mso-ansi-language:EN-US'>1\1\2<o:p></o:p></span></p>" & vbCrLf & _
        "</td>" & vbCrLf & _
        "<td width=84 valign=top style='width:63.0pt;border-top:none;border-left:none;" & vbCrLf & _
        "border-bottom:solid windowtext .5pt;border-right:solid windowtext .5pt;" & vbCrLf & _
        "mso-border-top-alt:solid windowtext .5pt;mso-border-left-alt:solid windowtext .5pt;" & vbCrLf & _
        "padding:0cm 5.4pt 0cm 5.4pt'>" & vbCrLf & _
        "<p class=MsoNormal align=right style='text-align:right'><span lang=EN-US" & vbCrLf & _
        "style='font-size:10.0pt;mso-bidi-font-size:12.0pt;mso-ansi-language:EN-US'>1\1\3<o:p></o:p></span></p>" & vbCrLf & _
        "</td>" & vbCrLf & _
        "</tr> " & vbCrLf & _
        "</table>" & vbCrLf & _
        "<p class=MsoNormal><span lang=EN-US style='mso-ansi-language:EN-US'><![if !supportEmptyParas]>&nbsp;<![endif]><o:p></o:p></span></p>" & vbCrLf & _
        "</div>" & vbCrLf & _
        "</body>" & vbCrLf & _
        "</html>" & vbCrLf
        Return ss
    End Function
#End Region 'Создание запроса (old_stile)

#Region "Определение базового периода"
    ''' <summary>
    ''' Picks, for form code s_FFF, the latest base period that is not after the requested year and
    ''' month. s_BasePer receives the result, and the return value is True only when one is found.
    ''' Example: the periods for the code are "200101", "200501" and "201001" and the request is
    ''' "2007" &amp; "03" = "200703". Walking down from the top, 201001 is rejected and 200501 is
    ''' accepted.
    ''' </summary>
    Public Function Found_BasePer(ByRef a_Form() As Object, _
                         ByVal s_YYYY As String, _
                         ByVal s_MM As String, _
                         ByVal s_FFF As String, _
                         ByRef s_BasePer As String) As Boolean
        Dim ii As Integer
        Dim a_BasePer() As String
        Found_BasePer = False
        a_BasePer = Nothing
        ' Each a_Form row is an array read late-bound by the STAT.i_FORM_* indexes; every row with
        ' a matching code adds its base period, duplicates included.
        For ii = 0 To a_Form.GetUpperBound(0)
            If a_Form(ii)(STAT.i_FORM_COD) = s_FFF Then
                Call A_AddS(a_BasePer, a_Form(ii)(STAT.i_FORM_BASE_PER))
            End If
        Next
        ' a_BasePer is still Nothing when no row has this code, so sorting and searching are
        ' skipped and the function returns False.
        If Not IsNothing(a_BasePer) Then
            Call Array.Sort(a_BasePer)
            ' After an ascending sort, scanning from the upper bound down means the first accepted
            ' value is the largest one that qualifies.
            For ii = a_BasePer.GetUpperBound(0) To 0 Step -1
                s_BasePer = a_BasePer(ii)
                ' This is a string comparison, so it orders periods by date only while every
                ' period and the year-month key share one fixed-width year-then-month layout.
                If s_BasePer <= s_YYYY & s_MM Then
                    Found_BasePer = True
                    Exit For
                End If
            Next
        End If
        ' s_BasePer was overwritten on every step of the loop, so it is cleared here to avoid
        ' returning the smallest rejected period.
        If Not Found_BasePer Then
            s_BasePer = ""
        End If
    End Function
#End Region 'Определение базового периода

#Region "Определение структуры раздела"
    ''' <summary>
    ''' Copies the section structure (the i_FORM_RR element) of the first a_Form row whose code and
    ''' base period both match into a_RR. It returns False on every path, and when no row matches,
    ''' a_RR keeps whatever the caller passed in.
    ''' </summary>
    Public Function F_A_RR_Summ(ByRef a_Form() As Object, _
                        ByRef a_RR() As Object, _
                        ByVal s_FFF As String, _
                        ByRef s_BasePer As String) As Boolean
        Dim ii As Integer
        F_A_RR_Summ = False
        For ii = 0 To a_Form.GetUpperBound(0)
            If s_FFF = a_Form(ii)(i_FORM_COD) And _
            s_BasePer = a_Form(ii)(i_FORM_BASE_PER) Then
                a_RR = a_Form(ii)(i_FORM_RR)
                Exit For
            End If
        Next
    End Function
#End Region 'Определение структуры раздела

#Region "Переименование запроса"
    ''' <summary>
    ''' Renames the selected query to a name the user types, keeping it in the same folder. A .LINK
    ''' file moves alone. A .PSP file moves first, then any .HTM, .XLS and .DOC files sharing its
    ''' base name. The return value is True only when a move throws.
    ''' </summary>
    Public Function MenuRename() As Boolean
        Dim INPUT As String
        Dim FILE_PASP_OLD As String
        Dim FILE_PASP_NEW As String
        Dim TREE_NODE As TreeNode

        MenuRename = False
        TREE_NODE = STAT.Tree_View.SelectedNode
        If IsNothing(TREE_NODE) Then
            MsgBox("Выделите запрос !!!", MsgBoxStyle.Information)
            GoTo END_Function
        End If
        ' A node whose Tag is not an existing file, such as a section folder, makes the function
        ' end silently with False.
        FILE_PASP_OLD = TREE_NODE.Tag
        If Not IO.File.Exists(FILE_PASP_OLD) Then
            GoTo END_Function
        End If
        ' The default name is the text between the last path separator and the last dot:
        ' "C:\Q\Sales.PSP" gives "Sales".
        INPUT = FILE_PASP_OLD.Substring(FILE_PASP_OLD.LastIndexOfAny("\/".ToCharArray) + 1)
        INPUT = INPUT.Substring(0, INPUT.LastIndexOf("."))
        INPUT = InputBox$("ВВЕДИТЕ НОВОЕ ИМЯ", _
                         "Переименование запроса.", INPUT)
        ' InputBox returns an empty string on Cancel, so cancelling changes nothing.
        If INPUT.Length > 0 Then
            ' The new path has no extension yet; for the example above with input "Profit" it is
            ' "C:\Q\Profit", and each move appends its own extension.
            FILE_PASP_NEW = FILE_PASP_OLD.Substring(0, FILE_PASP_OLD.LastIndexOfAny("\/".ToCharArray) + 1) & INPUT
            ' The clash check looks only for an existing .PSP file of the new name, whatever the
            ' type of the selected file.
            If IO.File.Exists(FILE_PASP_NEW & ".PSP") Then
                MsgBox("Запрос с таким именем существует !!!", MsgBoxStyle.Critical, "Внимание !!!")
                GoTo END_Function
            End If
            ' A .LINK file has no companions: after its single move the function leaves before any
            ' .PSP step.
            If FILE_PASP_OLD.Substring(FILE_PASP_OLD.Length - 5).ToUpper = ".LINK" Then
                Try
                    IO.File.Move(FILE_PASP_OLD, FILE_PASP_NEW & ".LINK")
                    TREE_NODE.Text = INPUT
                    TREE_NODE.Tag = FILE_PASP_NEW & ".LINK"
                Catch ex As Exception
                    MenuRename = True
                    MsgBox(FILE_PASP_OLD, MsgBoxStyle.Critical, "Ошибка при переименовании файла !!!")
                    GoTo END_Function
                End Try
                GoTo END_Function
            End If
            Try
                ' The .PSP file moves first. Its .HTM, .XLS and .DOC companions with the same base
                ' name follow it only if this move succeeds.
                IO.File.Move(FILE_PASP_OLD, FILE_PASP_NEW & ".PSP")
                TREE_NODE.Text = INPUT
                TREE_NODE.Tag = FILE_PASP_NEW & ".PSP"
            Catch ex As Exception
                MenuRename = True
                MsgBox(FILE_PASP_OLD, MsgBoxStyle.Critical, "Ошибка при переименовании файла !!!")
                GoTo END_Function
            End Try
            ' Dropping the last four characters strips the four-character extension. Because
            ' FILE_PASP_OLD is reused, each step strips the previous companion's extension, so
            ' every companion path comes from the same base: Sales.PSP, then Sales.HTM, Sales.XLS
            ' and Sales.DOC.
            FILE_PASP_OLD = FILE_PASP_OLD.Substring(0, FILE_PASP_OLD.Length - 4) & ".HTM"
            If IO.File.Exists(FILE_PASP_OLD) Then
                Try
                    IO.File.Move(FILE_PASP_OLD, FILE_PASP_NEW & ".HTM")
                    TREE_NODE.Text = INPUT
                    TREE_NODE.Tag = FILE_PASP_NEW & ".PSP"
                Catch ex As Exception
                    MenuRename = True
                    MsgBox(FILE_PASP_OLD, MsgBoxStyle.Critical, "Ошибка при переименовании файла !!!")
                    GoTo END_Function
                End Try
            End If
            ' When an earlier companion's move fails, the function exits, leaving the node renamed
            ' and the remaining companions under the old name.
            FILE_PASP_OLD = FILE_PASP_OLD.Substring(0, FILE_PASP_OLD.Length - 4) & ".XLS"
            If IO.File.Exists(FILE_PASP_OLD) Then
                If IO.File.Exists(FILE_PASP_OLD) Then
                    Try
                        IO.File.Move(FILE_PASP_OLD, FILE_PASP_NEW & ".XLS")
                        TREE_NODE.Text = INPUT
                        TREE_NODE.Tag = FILE_PASP_NEW & ".PSP"
                    Catch ex As Exception
                        MenuRename = True
                        MsgBox(FILE_PASP_OLD, MsgBoxStyle.Critical, "Ошибка при переименовании файла !!!")
                        GoTo END_Function
                    End Try
                End If
            End If
            FILE_PASP_OLD = FILE_PASP_OLD.Substring(0, FILE_PASP_OLD.Length - 4) & ".DOC"
            If IO.File.Exists(FILE_PASP_OLD) Then
                Try
                    IO.File.Move(FILE_PASP_OLD, FILE_PASP_NEW & ".DOC")
                Catch ex As Exception
                    MenuRename = True
                    MsgBox(FILE_PASP_OLD, MsgBoxStyle.Critical, "Ошибка при переименовании файла !!!")
                    GoTo END_Function
                End Try
            End If
            ' The node ends up pointing at the renamed .PSP file, however many companions existed.
            TREE_NODE.Text = INPUT
            TREE_NODE.Tag = FILE_PASP_NEW & ".PSP"
        End If
END_Function:
    End Function
#End Region 'Переименование запроса

#Region "Создание раздела"
    ''' <summary>
    ''' Creates a subfolder, named by the user, inside the folder held in the selected node's Tag,
    ''' then rebuilds the whole tree. The return value is True on failure, otherwise F_Tree's
    ''' result.
    ''' </summary>
    Public Function MenuRazdel() As Boolean
        Dim PAR As String
        Dim PAR1 As String
        Dim TREE_NODE As TreeNode
        MenuRazdel = False
        TREE_NODE = STAT.Tree_View.SelectedNode
        If IsNothing(TREE_NODE) Then
            MsgBox("Выделите раздел !!!", MsgBoxStyle.Information)
            GoTo End_Function
        End If
        ' The Tag is used as the parent path unchanged, so the new section lands directly under
        ' whatever path the selected node holds.
        PAR = TREE_NODE.Tag
        PAR1 = InputBox$("", _
                         "Введите наименование раздела", "")
        PAR1 = PAR1.Trim
        If PAR1.Length = 0 Then
            GoTo End_Function
        End If
        PAR = PAR & "\" & PAR1
        Try
            ' Directory.CreateDirectory throws on illegal characters but not when the folder
            ' already exists, so a duplicate name passes silently.
            IO.Directory.CreateDirectory(PAR)
        Catch ex As Exception
            MenuRazdel = True
        End Try
        If MenuRazdel Then
            MsgBox("Недопустимое имя раздела !!!", MsgBoxStyle.Critical, PAR1)
            GoTo End_Function
        End If
        ' Nodes are cleared before F_Tree repopulates from the configuration table, so the new
        ' folder appears in its sorted place.
        STAT.Tree_View.Nodes.Clear()
        MenuRazdel = F_Tree(STAT.g_A_CNF)
End_Function:
    End Function
#End Region 'Создание раздела

#Region "Переименование раздела"
    ''' <summary>
    ''' Renames the selected section folder in place and rebuilds the tree, returning True on
    ''' failure; renaming the root section is refused.
    ''' </summary>
    Public Function MenuRazdel_Ren() As Boolean
        Dim PAR As String
        Dim PAR1 As String
        Dim PAR2 As String
        Dim TREE_NODE As TreeNode
        Dim i As Integer
        MenuRazdel_Ren = False
        TREE_NODE = STAT.Tree_View.SelectedNode
        If IsNothing(TREE_NODE) Then
            MsgBox("Выделите раздел !!!", MsgBoxStyle.Information)
            GoTo end_Function
        End If
        ' A node without a parent is the root section, which stays fixed because the tree is built
        ' from it.
        If IsNothing(TREE_NODE.Parent) Then
            MsgBox("Корневой раздел переименовывать запрещено !!!", _
                   MsgBoxStyle.Critical, "ОШИБКА !!!")
            GoTo end_Function
        End If
        PAR = TREE_NODE.Tag

        ' i points just past the last separator: for "D:\PASP\Old", i = 8, so the old name is
        ' "Old" and the kept prefix is "D:\PASP\".
        i = PAR.LastIndexOfAny("\/".ToCharArray) + 1
        PAR1 = PAR.Substring(i)
        PAR1 = InputBox$(PAR1, "Введите новое название раздела", PAR1)
        PAR1 = PAR1.Trim
        If PAR1.Length = 0 Then
            GoTo end_Function
        End If
        PAR2 = PAR.Substring(0, i) & PAR1
        Try
            ' Directory.Move throws when the target exists or the name is invalid; both cases get
            ' the same message.
            IO.Directory.Move(PAR, PAR2)
        Catch ex As Exception
            MenuRazdel_Ren = True
        End Try
        If MenuRazdel_Ren Then
            MsgBox("Недопустимое имя раздела !!!", MsgBoxStyle.Critical, PAR1)
            GoTo end_Function
        End If
        ' The whole tree is rebuilt so that every descendant node's Tag carries the new path.
        STAT.Tree_View.Nodes.Clear()
        MenuRazdel_Ren = F_Tree(STAT.g_A_CNF)
end_Function:
    End Function
#End Region 'Переименование раздела

#Region "Редактирование запроса"
    ''' <summary>
    ''' Opens the modal query editor for the selected query file and always returns False.
    ''' </summary>
    Public Function MenuEdit() As Boolean
        Dim PAR As String
        Dim TREE_NODE As TreeNode
        MenuEdit = False
        TREE_NODE = STAT.Tree_View.SelectedNode
        If IsNothing(TREE_NODE) Then
            MsgBox("Выделите запрос !!!", MsgBoxStyle.Information)
            GoTo end_Function
        End If
        PAR = TREE_NODE.Tag
        If Not IO.File.Exists(PAR) Then
            MsgBox("Выделите запрос !!!", MsgBoxStyle.Information)
            GoTo end_Function
        End If
        ' The path reaches the editor through the shared field STAT.g_File, so it is set before
        ' ShowDialog.
        STAT.g_File = PAR
        STAT_Editor.ShowDialog()
end_Function:

    End Function
#End Region 'Редактирование запроса

#Region "Проверка наличия параметра в секции"
    ''' <summary>
    ''' Reports whether parameter s_Par is listed in configuration section s_Section. Each a_Cnf row
    ''' is a pair of a section name and an array of parameter strings.
    ''' </summary>
    Public Function In_A_Cnf(ByRef a_Cnf() As Object, _
                               ByVal s_Par As String, _
                               ByVal s_Section As String) As Boolean
        Dim i As Integer
        Dim s_Section1 As String = ""
        Dim A_PAR_vers() As String
        ' Nothing converts to False for a Boolean, so a section that exists but lacks the
        ' parameter also returns False.
        In_A_Cnf = Nothing
        A_PAR_vers = Nothing
        For i = 0 To a_Cnf.GetUpperBound(0)
            s_Section1 = a_Cnf(i)(0)
            ' Only s_Section is upper-cased, so stored section names match only when they are
            ' upper case. When several rows have the same name, the last one wins because the loop
            ' does not stop.
            If s_Section1 = s_Section.ToUpper Then
                A_PAR_vers = a_Cnf(i)(1)
            End If
        Next
        If IsNothing(A_PAR_vers) Then
            In_A_Cnf = False
        ElseIf A_ScanS(A_PAR_vers, s_Par) >= 0 Then
            In_A_Cnf = True
        End If
    End Function
#End Region 'Проверка наличия параметра в секции

#Region "Проверка суммируемых кодов"
    ''' <summary>
    ''' Checks a chain of summation levels and returns True after the first failure, which it also
    ''' reports in a message box. Each a_ALL element is a level, each level entry holds a code at
    ''' index 0 and a code array at index 1, and every code of a level must appear in the arrays of
    ''' some later level.
    ''' </summary>
    Public Function V_A_Summ(ByVal a_ALL()) As Boolean
        Dim ii As Integer
        Dim iii As Integer
        Dim iRow As Integer
        Dim iCol As Integer
        Dim ipp As Integer
        Dim i_Ok As Boolean
        Dim a_Pr() As String, pr_A()
        Dim s_Pr As String
        V_A_Summ = Nothing
        For ii = 0 To a_ALL.GetUpperBound(0)
            pr_A = a_ALL(ii)
            For iii = 0 To pr_A.GetUpperBound(0)
                s_Pr = pr_A(iii)(0)
                ' The last level has no later level and is never checked.
                If ii < a_ALL.GetUpperBound(0) Then
                    i_Ok = False
                    ' Example: level 0 holds code "A" and level 1 holds an entry whose array is
                    ' {"A","C"}. The search finds "A" at level 1 and stops, so no error is raised.
                    For iRow = ii + 1 To a_ALL.GetUpperBound(0)
                        For iCol = 0 To a_ALL(iRow).GetUpperBound(0)
                            a_Pr = a_ALL(iRow)(iCol)(1)
                            ipp = A_ScanS(a_Pr, s_Pr)
                            If ipp >= 0 Then
                                i_Ok = True
                                Exit For
                            End If
                        Next
                        If i_Ok Then
                            Exit For
                        End If
                    Next
                    If Not i_Ok Then
                        MsgBox("Ошибка !!! Код не входит в последующие массивы суммирования.", MsgBoxStyle.Critical, s_Pr)
                        V_A_Summ = True
                    End If
                End If
                ' Leaving on the first unmatched code shows at most one message per call.
                If V_A_Summ Then
                    Exit Function
                End If
            Next
        Next
    End Function
#End Region 'Проверка суммируемых кодов

#Region "Базовый директорий отмеченного узла"
    ''' <summary>
    ''' Returns the node's own folder when its Tag is a directory; otherwise, for a query file node,
    ''' returns its parent's Tag, the section holding the file.
    ''' </summary>
    Public Function Dir_Node(ByVal o_Node As TreeNode) As String
        Dim i_Ret As Boolean = False
        Dim O_NODE_Par As TreeNode
        Dir_Node = o_Node.Tag
        If Not IO.Directory.Exists(Dir_Node) Then
            O_NODE_Par = o_Node.Parent
            Dir_Node = O_NODE_Par.Tag
        End If
    End Function
#End Region 'Базовый директорий отмеченного узла

#Region "Удаление раздела"
    ''' <summary>
    ''' Removes the selected section from the tree by moving its folder into ARCHIVE under the PASP
    ''' directory from the configuration, so its contents are kept on disk. The return value is True
    ''' on failure.
    ''' </summary>
    Public Function MenuRazdel_Del() As Boolean
        Dim O_Node As TreeNode
        Dim O_Node_Par As TreeNode
        Dim b_Dir As String
        Dim Dir As String
        Dim i As Integer
        Dim Folder As String
        Dim Folder_New As String
        MenuRazdel_Del = False
        O_Node = STAT.Tree_View.SelectedNode
        If IsNothing(O_Node) Then
            MsgBox("Выделите раздел !!!", MsgBoxStyle.Information)
            GoTo end_Function
        End If
        O_Node_Par = O_Node.Parent
        If IsNothing(O_Node_Par) Then
            MsgBox("Корневой раздел удалять запрещено !!!", _
    MsgBoxStyle.Critical, "ОШИБКА !!!")
            GoTo end_Function
        End If
        ' The folder's last path segment becomes its name in the archive: "D:\PASP\Sales\2020"
        ' goes to ARCHIVE\2020.
        Dir = O_Node.Tag
        i = Dir.LastIndexOfAny("\/".ToCharArray) + 1
        Folder = Dir.Substring(i)
        ' The archive sits under the configured PASP directory, not under the removed section's
        ' parent.
        b_Dir = F_Dir(STAT.g_A_CNF, "PASP")
        Folder_New = b_Dir & "\ARCHIVE"
        Try
            IO.Directory.CreateDirectory(Folder_New)
        Catch ex As Exception
            MenuRazdel_Del = True
        End Try
        If MenuRazdel_Del Then
            MsgBox("Не могу создать директорий для архивации удаленных разделов !!!", _
                       MsgBoxStyle.Critical, "ОШИБКА !!!")
            GoTo end_Function
        End If
        Try
            ' Directory.Move throws when the archive already holds a folder of the same name, so a
            ' second removal of a like-named section fails with the message below.
            IO.Directory.Move(Dir, Folder_New & "\" & Folder)
        Catch ex As Exception
            MenuRazdel_Del = True
        End Try
        If MenuRazdel_Del = True Then
            MsgBox("Ошибка при переносе раздела в архив !!!", MsgBoxStyle.Critical, Dir)
            GoTo end_Function
        End If
        ' Only the parent's children are rescanned from disk and the parent re-expanded, leaving
        ' the rest of the tree as it is.
        Dir = O_Node_Par.Tag
        O_Node_Par.Nodes.Clear()
        Call Scan_Folder1(Dir, O_Node_Par)
        O_Node_Par.Expand()
end_Function:
    End Function
#End Region 'Удаление раздела

#Region "Создание таблицы *.INI"
    ''' <summary>
    ''' Fills a_Cnf from STAT_WIN.INI and returns True on any failure. The file in the current
    ''' working directory is read first. When it names a DIR_ARM folder other than the current one,
    ''' that folder's STAT_WIN.INI is read into a separate table and merged in by Mod_A_Cnf.
    ''' Otherwise the local file is read again and merged the same way.
    ''' </summary>
    Public Function F_A_Cnf(ByRef a_Cnf()) As Boolean
        Dim A_CNF_DEF() As String
        Dim A_CNF_DEF_Ar()
        Dim n_INI As String
        ' The path depends on the process working directory at call time, not on where the
        ' executable lives.
        Dim n_INI1 As String = Directory.GetCurrentDirectory & "\STAT_WIN.INI"
        F_A_Cnf = False
        ' A missing file is created by Create_INI, and its failure (True) aborts loading.
        If Not File.Exists(n_INI1) Then
            F_A_Cnf = Create_INI(n_INI1)
        End If
        If F_A_Cnf Then
            GoTo end_F_A_Cnf
        End If
        A_CNF_DEF = Nothing
        F_A_Cnf = A_From_File(A_CNF_DEF, n_INI1)
        If F_A_Cnf Then
            GoTo end_F_A_Cnf
        End If
        ' A_Cnf_Add turns the raw lines into the section table; lookups such as Param_Cnf work
        ' only after this.
        A_Cnf_Add(a_Cnf, A_CNF_DEF)
        n_INI = Param_Cnf(a_Cnf, "DIR_ARM")
        ' The directory comparison ignores case, so "c:\arm" and "C:\ARM" count as the same folder
        ' and take the local branch.
        If n_INI.Length > 0 And n_INI.ToUpper <> Directory.GetCurrentDirectory.ToUpper Then
            If Not Directory.Exists(n_INI) Then
                MsgBox(n_INI, MsgBoxStyle.Critical, "Отсутствует директорий !!!")
                F_A_Cnf = True
                GoTo end_F_A_Cnf
            End If
            ' The second file is built into A_CNF_DEF_Ar rather than a_Cnf, so its entries reach
            ' a_Cnf only through Mod_A_Cnf.
            n_INI1 = n_INI & "\STAT_WIN.INI"
            A_CNF_DEF = Nothing
            F_A_Cnf = A_From_File(A_CNF_DEF, n_INI1)
            If F_A_Cnf Then
                GoTo end_F_A_Cnf
            End If
            A_CNF_DEF_Ar = Nothing

            A_Cnf_Add(A_CNF_DEF_Ar, A_CNF_DEF)
            Mod_A_Cnf(A_CNF_DEF_Ar, a_Cnf)
        Else
            n_INI1 = Directory.GetCurrentDirectory & "\STAT_WIN.INI"
            A_CNF_DEF = Nothing
            F_A_Cnf = A_From_File(A_CNF_DEF, n_INI1)
            If F_A_Cnf Then
                GoTo end_F_A_Cnf
            End If
            A_CNF_DEF_Ar = Nothing

            A_Cnf_Add(A_CNF_DEF_Ar, A_CNF_DEF)
            Mod_A_Cnf(A_CNF_DEF_Ar, a_Cnf)
        End If
        ' V_Dirs runs only after a successful merge, since every failure above jumps past it.
        V_Dirs(a_Cnf)
end_F_A_Cnf:
    End Function
#End Region 'Создание таблицы *.INI

#Region "Получения подстроки SS(от начала строки до первого вхождения SSS) и остатка"
    ''' <summary>
    ''' Splits ss at the first occurrence of sss: it returns the text before it and puts the text
    ''' after it in s_Rest. With no return type declared, the result is an Object holding a string.
    ''' </summary>
    Public Function F_Str(ByVal ss As String, _
                          ByVal sss As String, _
                          ByRef s_Rest As String)
        Dim II As Integer
        F_Str = ""
        If IsNothing(ss) Then
            Exit Function
        End If
        F_Str = ""
        ' When sss is absent, the function returns "" and leaves s_Rest untouched.
        II = ss.IndexOf(sss)
        If II >= 0 Then
            F_Str = Left(ss, II)
            ' IndexOf is zero-based but Mid is one-based, hence the +1. For ss = "AB;CD" and sss =
            ' ";", II = 2, the result is "AB" and Mid starts at 4, giving "CD".
            s_Rest = Mid(ss, II + 1 + sss.Length)
        End If
    End Function
#End Region 'Получения подстроки SS(от начала строки до первого вхождения SSS) и остатка

#Region "Добавление строки в массив строк"
    ''' <summary>
    ''' Appends ss to the array, creating a one-element array when aa is Nothing. The result is
    ''' Nothing, which reads as False.
    ''' </summary>
    Public Function A_AddS(ByRef aa() As String, _
                           ByVal ss As String) As Boolean
        If IsNothing(aa) Then
            ReDim aa(0)
        Else
            ' ReDim Preserve copies the whole array on each call, so building n items this way
            ' costs time proportional to n squared.
            ReDim Preserve aa(aa.GetUpperBound(0) + 1)
        End If
        aa(aa.GetUpperBound(0)) = ss
        A_AddS = Nothing
    End Function
#End Region 'Добавление строки в массив строк

#Region "Определение структуры раздела"
    ''' <summary>
    ''' Builds a section table for a form from the files in s_Dir and appends one row {level, code,
    ''' UR} per section file. It returns True when a file cannot be parsed or when a_RR ends up
    ''' empty.
    ''' </summary>
    Private Function F_A_RR(ByRef a_RR() As Object, ByVal s_Txt As String, _
                           ByVal s_Dir As String) As Boolean
        Dim RR(2) As Integer
        Dim COD_INI As Integer
        Dim UR As Integer
        Dim UR_INI As Integer
        Dim FILE_INI As String
        Dim FILE_STR As String
        Dim Dir_STR As String = ""
        Dim s_Old As String
        Dim FFFF As String
        Dim sYYYY As String
        Dim sFFF As String
        Dim sMM As String
        Dim sUR As String
        Dim A_File() As String
        Dim i As Integer
        ' These slices only label the error message: "2007 03 012" gives FFFF = "2007", sMM =
        ' "03", sFFF = "012".
        FFFF = Left(s_Txt, 4)
        sMM = Mid(s_Txt, 6, 2)
        sFFF = Right(s_Txt, 3)
        ' Directory.GetFiles gives no guaranteed order, so the names are sorted: the rows of a_RR
        ' follow the section numbers.
        A_File = Directory.GetFiles(s_Dir) : Array.Sort(A_File)
        For i = 0 To A_File.Length - 1
            FILE_INI = A_File(i)
            FILE_INI = FILE_INI.ToUpper
            FILE_STR = Right(FILE_INI, 4)
            ' F_Old_Str returns a non-empty level text for the other recognised extensions, which
            ' are accepted alongside .STR files.
            s_Old = F_Old_Str(FILE_STR)
            If FILE_STR = ".STR" Or s_Old.Length > 0 Then
                If s_Old.Length = 0 Then
                    FILE_STR = Right(FILE_INI, 6)
                    ' For a .STR file the level is the two characters before the extension:
                    ' "R05.STR" gives "05.STR", then "05", then 5. Val yields 0 for non-digits.
                    UR_INI = Val(Left(FILE_STR, 2))
                Else
                    UR_INI = Val(s_Old)
                End If
                ' F_Str_Gr fills COD_INI and UR by reference; its True result stops the scan,
                ' keeping the rows added so far.
                F_A_RR = F_Str_Gr(FILE_INI, _
                            COD_INI, UR)
                If F_A_RR Then
                    Exit For
                End If
                ' ReDim makes a new array for each row; reusing one array would leave every row of
                ' a_RR pointing at the same three numbers.
                ReDim RR(2)
                RR(0) = UR_INI
                RR(1) = COD_INI
                RR(2) = UR
                If IsNothing(a_RR) Then
                    ReDim a_RR(0)
                    a_RR(0) = RR
                Else
                    ReDim Preserve a_RR(a_RR.GetUpperBound(0) + 1)
                    a_RR(a_RR.GetUpperBound(0)) = RR
                End If
            End If
        Next
        ' The message appears only when no row exists at all, including rows the caller passed in.
        If IsNothing(a_RR) Then
            MsgBox("Ошибка при определении структуры разделов формы !!!", _
                   MsgBoxStyle.Critical, sFFF & " " & FFFF & " " & sMM)
            F_A_RR = True
        End If
    End Function
#End Region 'Определение структуры раздела

#Region "Проверка строки: состоит ли строка из цифр"
    ''' <summary>
    ''' Returns True when ss is an optionally negative number written with digits, commas and dots.
    ''' Other characters fail the first pass, and IsNumeric then rejects malformed text such as
    ''' "1.2.3" or a lone "-".
    ''' </summary>
    Public Function Is_Digit(ByVal ss As String) As Boolean
        Dim ii As Integer
        Dim c_Char As Char
        Is_Digit = True
        ' An empty string skips the loop and passes the first pass, but IsNumeric("") is False, so
        ' the result is False.
        For ii = 1 To Len(ss)
            c_Char = Mid(ss, ii, 1)
            ' A minus sign is allowed only in the first position.
            If ii = 1 And c_Char = "-" Then
                Continue For
            End If
            If c_Char <> "," And c_Char <> "." Then
                If Asc(c_Char) < 48 Or Asc(c_Char) > 57 Then
                    Is_Digit = Nothing
                    Exit For
                End If
            End If
        Next
        ' IsNumeric follows the current culture's number format, so the treatment of commas and
        ' dots in the final result depends on it.
        If Is_Digit Then
            If Not IsNumeric(ss) Then
                Is_Digit = Nothing
            End If
        End If
    End Function
#End Region 'Проверка строки: состоит ли строка из цифр

#Region "Проверка существования узла по ключу в  Tag"
    ''' <summary>
    ''' Compares s_Key, ignoring case, with the Tag of each direct child of o_Node; deeper
    ''' descendants are not searched, and a Nothing node gives False.
    ''' </summary>
    Public Function Node_Exist(ByRef o_Node As TreeNode, _
                               ByVal s_Key As String) As Boolean
        Dim s_Key1 As String
        Node_Exist = False
        If Not IsNothing(o_Node) Then
            If o_Node.Nodes.Count > 0 Then
                For Each NODE1 As TreeNode In o_Node.Nodes
                    s_Key1 = NODE1.Tag
                    If s_Key.ToUpper = s_Key1.ToUpper Then
                        Node_Exist = True
                        Exit For
                    End If
                Next
            End If
        End If
    End Function
#End Region 'Проверка существования узла по ключу в Tag

End Module
