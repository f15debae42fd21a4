' Builds a tree of units and their imported data folders for the year and month entered on the
' STAT form, then checks a unit by merging its files into a temp text file and passing that file
' to Stat_LoadDD.TXT_Load_. Load fills Tree_View with a top node for each STAT.g_A_Reg entry that
' has data, and each child's Tag holds a DAT_ folder path. A double-click or Enter checks the
' selected unit through Log_PERIOD, and Button_ALL checks every unit through Log_PERIOD_. In each
' run all checks write to one SLOG log file. A True result from these functions means failure and
' stops the remaining checks.
Imports System.IO

Public Class Stat_Log_PERIOD
    ''' <summary>
    ''' Passed to Stat_Log.F_A_Form_Log in Load, then handed on to every Stat_LoadDD.TXT_Load_ call.
    ''' </summary>
    Public g_aa_Form()
    Private Sub Stat_Log_PERIOD_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim s_Dir_DAT As String = ""
        Dim s_Dir As String = ""
        Dim s_Origin As String = ""
        Dim ss_Log() As String
        Dim ss_Files() As String

        Dim s_FName As String = ""
        Dim s_Node As System.Windows.Forms.TreeNode
        Dim m_Node As System.Windows.Forms.TreeNode
        Dim l_Text As String = ""
        Dim s_File_PR As String = ""
        Dim s_YYYY As String
        Dim LIKE_YYYY As String
        Dim LIKE_MM As String

        Dim N_Ind As Integer
        Dim i As Integer
        Dim i_Cod As Integer
        Dim from_NN As Boolean = False

        s_YYYY = STAT.Text_YYYY.Text.Trim
        LIKE_MM = STAT_Cod.N_Char(CInt(Val(STAT.Text_MM.Text.Trim)))
        ss_Files = Nothing

        'Разрешения
        Stat_Log.F_A_Form_Log(g_aa_Form, STAT.g_A_CNF)

        s_Dir_DAT = STAT.g_Dir_Dat
        ' This listing only tests whether the data folder has any subfolders at all; the filtered
        ' listing below replaces it.
        ss_Log = Directory.GetDirectories(s_Dir_DAT)

        If ss_Log.Length = 0 Then
            MsgBox("Нет данных !!!", MsgBoxStyle.Information, s_Dir_DAT)
            Exit Sub
        End If

        With Tree_View
            .Nodes.Clear()

            ' The tree is built only when STAT.g_A_Reg has an upper bound above zero, meaning at
            ' least two entries; otherwise the button is hidden and the tree stays empty.
            If STAT.g_A_Reg.GetUpperBound(0) > 0 Then
                ' Takes two characters of the year starting at index 2, so "2023" gives "23"; a
                ' year text shorter than four characters makes Substring throw.
                LIKE_YYYY = s_YYYY.Substring(2, 2)

                ' Matches folders named DAT_ followed by the year digits, the month text from
                ' N_Char and a three-character extension; that extension later seeds each child
                ' node's text.
                ss_Log = Directory.GetDirectories(s_Dir_DAT, "DAT_" & LIKE_YYYY & LIKE_MM & ".???")

                If ss_Log.Length = 0 Then
                    Button_ALL.Visible = False
                    Exit Sub
                End If
                Button_ALL.Visible = True

                For N_Ind = 0 To STAT.g_A_Reg.GetUpperBound(0)
                    ' Index 0 holds the code and index 1 the display name, giving "Name [code]".
                    ' Log_PERIOD_ recovers the code from this text, so the two formats must stay
                    ' in step, and CInt throws on a non-numeric code.
                    l_Text = STAT.g_A_Reg(N_Ind)(1) & " [" & STAT.g_A_Reg(N_Ind)(0) & "]"
                    i_Cod = CInt(STAT.g_A_Reg(N_Ind)(0))
                    s_Node = New System.Windows.Forms.TreeNode

                    For i = 0 To ss_Log.GetUpperBound(0)
                        s_Dir = ss_Log(i)
                        ' Whether a unit has data in a folder depends only on a file named exactly
                        ' "<code>.01" in that folder.
                        ss_Files = Directory.GetFiles(s_Dir, i_Cod.ToString & ".01")

                        If ss_Files.Length > 0 Then
                            s_File_PR = File.ReadAllText(ss_Files(0), System.Text.Encoding.Default).ToUpper

                            ' Folders whose .01 file contains "PR_" anywhere are skipped; the
                            ' check ignores case because the text was upper-cased.
                            If s_File_PR.IndexOf("PR_") < 0 Then
                                ' Empty text marks the unit's first matching folder, which also
                                ' names the parent node; after that, both branches add the same
                                ' kind of child.
                                If s_Node.Text.Length = 0 Then
                                    s_Node.Text = l_Text
                                    s_Origin = ""
                                    ' The child text starts as the folder extension and is handed
                                    ' to STAT_Cod.FFF_Name with the folder path; s_FName as it
                                    ' stands after that call becomes the node text.
                                    s_FName = s_Dir.Substring(s_Dir.LastIndexOf(".") + 1)

                                    from_NN = STAT_Cod.FFF_Name(s_Dir, s_FName, s_Origin)

                                    m_Node = New System.Windows.Forms.TreeNode
                                    m_Node.Text = s_FName
                                    s_Node.Nodes.Add(m_Node)
                                Else
                                    s_Origin = ""
                                    s_FName = s_Dir.Substring(s_Dir.LastIndexOf(".") + 1)

                                    from_NN = STAT_Cod.FFF_Name(s_Dir, s_FName, s_Origin)

                                    m_Node = New System.Windows.Forms.TreeNode
                                    m_Node.Text = s_FName
                                    s_Node.Nodes.Add(m_Node)

                                End If

                                ' Write_TEMP later reads the unit's files from the folder path
                                ' stored in Tag.
                                m_Node.Tag = s_Dir
                            End If
                        End If
                    Next

                    ' Units with no qualifying folder are left out of the tree.
                    If s_Node.Text.Length > 0 Then
                        .Nodes.Add(s_Node)
                    End If
                Next
                If .Nodes.Count = 0 Then

                    MsgBox("Нет отчетов, импортированных в базу данных !!!", MsgBoxStyle.Information, "OK !!!")
                    Button_ALL.Visible = False
                Else
                    ' Sorting orders units by their text, which starts with the name rather than
                    ' the code.
                    .Sort()
                End If
            Else
                Button_ALL.Visible = False
            End If
        End With
    End Sub

    Private Sub Tree_View_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles Tree_View.NodeMouseDoubleClick
        Dim s_File_ALL As String = ""

        ' An empty path makes Log_PERIOD create its own SLOG file and show it afterwards.
        Call Log_PERIOD(s_File_ALL)
    End Sub

    Private Sub Tree_View_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Tree_View.KeyPress
        If e.KeyChar = Chr(13) Then
            Dim s_File_ALL As String = ""

            Call Log_PERIOD(s_File_ALL)
        End If
    End Sub

    ''' <summary>
    ''' Joins every file in folder s_Tag named s_Cod plus a two-character extension into s_File,
    ''' using the system default encoding. Files are sorted by name, so "123.01" comes before
    ''' "123.02", and each is followed by CRLF. Returns True only when writing fails, after showing
    ''' the error; when no file matches, nothing is written and it returns False.
    ''' </summary>
    Public Function Write_TEMP(ByVal s_Tag As String, ByVal s_Cod As String, ByVal s_File As String) As Boolean
        Dim s_TEXT As String = ""
        Dim s_Dir_TEMP As String
        Dim ss_Files() As String
        Dim i As Integer

        Write_TEMP = False

        s_Dir_TEMP = STAT_Cod.F_Dir_From_Cnf(STAT.g_A_CNF, "TEMP")
        ss_Files = Directory.GetFiles(s_Tag, s_Cod & ".??")
        If ss_Files.Length > 0 Then
            Array.Sort(ss_Files)
            s_TEXT = ""
            For i = 0 To ss_Files.Length - 1
                s_TEXT = s_TEXT & File.ReadAllText(ss_Files(i), System.Text.Encoding.Default) + vbCrLf
            Next

            Try
                File.WriteAllText(s_File, s_TEXT, System.Text.Encoding.Default)
            Catch ex As Exception
                Write_TEMP = True
                MsgBox(ex.Message, MsgBoxStyle.Critical, "Ошибка записи в файл !!!")
            End Try
        End If
    End Function

    Private Sub Button_ALL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_ALL.Click
        Dim l_Return As Boolean = False
        Dim i As Integer = 0
        Dim s_Node As TreeNode
        Dim s_Origin As String = ""
        Dim s_Cod As String = ""
        Dim s_Kod As String = ""
        Dim s_MM As String = ""
        Dim s_YY As String = ""
        Dim i_Cod As String = ""

        Dim s_File_SLOG As String
        Dim s_Form_Text As String

        ' One SLOG file collects the results for every unit in this run.
        s_File_SLOG = STAT_Cod.F_File_SLOG()
        s_Form_Text = Me.Text
        For Each s_Node In Tree_View.Nodes
            s_Cod = ""
            l_Return = Log_PERIOD_(s_Node, s_Cod, s_File_SLOG)

            ' A checked unit stays in the tree with a prefix added to its text; a node whose text
            ' yields no numeric code is left unchanged.
            If IsNumeric(s_Cod) Then
                If l_Return = False Then
                    s_Node.Text = "!!! Проверено - " & s_Node.Text
                End If
            End If
            ' True means an error, and it stops the run before the later units.
            If l_Return = True Then
                Exit For
            End If
        Next

        Me.Text = s_Form_Text
        ' Nothing in this class enables the button again after a run.
        Button_ALL.Enabled = False

        ' The log is shown only when every unit passed.
        If l_Return = False Then
            STAT_Cod.View_File_SLOG(s_File_SLOG)
        End If


    End Sub

    ''' <summary>
    ''' Checks one unit node. It takes the code from the node text, then visits each child folder
    ''' whose text has "-" after its first character and yields a numeric second code. For each such
    ''' folder it writes the merged temp file and loads it with TXT_Load_. The code is returned
    ''' through s_Cod so callers can tell a unit node apart. The first True result ends the loop and
    ''' is returned.
    ''' </summary>
    Private Function Log_PERIOD_(ByRef o_Node As System.Windows.Forms.TreeNode, ByRef s_Cod As String, ByVal s_File_SLOG As String) As Boolean
        Dim t_Node As TreeNode
        Dim s_Text As String
        Dim s_Origin As String
        Dim s_Kod As String
        Dim s_File As String
        Dim s_MM As String
        Dim l_Return As Boolean = False
        Dim s_Form_Text As String
        Dim s_DIR_TEMP As String

        s_MM = STAT.Text_YYYY.Text
        s_Text = o_Node.Text
        s_Origin = ""
        s_Kod = ""
        s_File = ""

        s_Form_Text = Me.Text
        s_DIR_TEMP = STAT_Cod.F_Dir_From_Cnf(STAT.g_A_CNF, "TEMP")

        ' The period suffix is the year text after its first two characters plus the month text,
        ' so year "2023" gives "23" followed by N_Char of the month. CInt here throws on a
        ' non-numeric month, whereas Load uses Val.
        s_MM = s_MM.Substring(2) + STAT_Cod.N_Char(CInt(STAT.Text_MM.Text))

        ' The node text passes through STAT_Cod.F_Str with "[" and then STAT_Cod.NN, and only a
        ' numeric result is taken as the unit code.
        STAT_Cod.F_Str(s_Text, "[", s_Text)

        s_Text = STAT_Cod.NN(s_Text, s_Origin)

        If IsNumeric(s_Text) Then
            s_Cod = s_Text
            For Each t_Node In o_Node.Nodes
                s_Text = t_Node.Text
                s_Origin = t_Node.Tag
                ' IndexOf must be above zero, so a child whose text begins with "-" is skipped.
                If s_Text.IndexOf("-") > 0 Then
                    ' While a folder is checked, the title shows the unit and folder; the saved
                    ' title is restored after the loop.
                    Me.Text = s_Cod + " / " + s_Text + "                                                                          "
                    s_Kod = STAT_Cod.F_Str(s_Text, "-", s_Origin).trim

                    If IsNumeric(s_Kod) Then
                        ' Example: with TEMP folder C:\T, code 123, second code 45 and s_MM
                        ' "2305", the path becomes C:\T\123_45_2305.TXT.
                        s_File = s_DIR_TEMP + "\" + s_Cod + "_" + s_Kod + "_" + s_MM + ".TXT"

                        'Формируем файл для проверки
                        l_Return = Write_TEMP(t_Node.Tag, s_Cod, s_File)

                        ' TXT_Load_ runs only when the temp file was written without error, and
                        ' its own True result also ends the loop.
                        If l_Return = False Then
                            'Загружаем его в функцию проверки, предварительно создав ему необходимую структуру 
                            l_Return = Stat_LoadDD.TXT_Load_(Nothing, s_File, g_aa_Form, STAT.g_A_CNF, s_Cod, s_Kod, s_MM, t_Node, s_File_SLOG)
                        End If
                    End If
                End If
                If l_Return Then
                    Exit For
                End If
            Next
            Me.Text = s_Form_Text
        End If

        If Tree_View.Nodes.Count = 0 Then
            Button_ALL.Enabled = False
        End If

        Return l_Return
    End Function

    Private Function Log_PERIOD(ByVal s_File_ALL As String) As Boolean
        Dim l_Return As Boolean = False
        Dim i As Integer = 0
        Dim s_Node As TreeNode
        Dim s_Origin As String = ""
        Dim s_Cod As String = ""
        Dim s_Kod As String = ""
        Dim s_MM As String = ""
        Dim s_YY As String = ""
        Dim i_Cod As String = ""

        Dim s_File_SLOG As String
        Dim s_File As String = ""
        Dim ss_Files() As String = Nothing

        s_Node = Tree_View.SelectedNode
        ' A form node checks its unit: the unit code is read from the unit node's text.
        If Not IsNothing(s_Node) AndAlso Not IsNothing(s_Node.Parent) Then s_Node = s_Node.Parent

        ' A path supplied by the caller means the check is part of a larger run; an empty path
        ' makes this call create its own log and show it.
        If s_File_ALL.Length = 0 Then
            s_File_SLOG = STAT_Cod.F_File_SLOG()
        Else
            s_File_SLOG = s_File_ALL
        End If


        If IsNothing(s_Node) = False Then
            s_Origin = ""
            l_Return = Log_PERIOD_(s_Node, s_Cod, s_File_SLOG)

            ' A unit that yields a numeric code and passes is removed, so only failed units
            ' remain. A log that this call created is shown even after a failure.
            If IsNumeric(s_Cod) Then
                If l_Return = False Then
                    s_Node.Remove()
                End If
                If s_File_ALL.Length = 0 Then
                    STAT_Cod.View_File_SLOG(s_File_SLOG)
                End If
            End If
        End If

        Return l_Return
    End Function

    Private Function F_() As Boolean
        Dim l_Return As Boolean = False


        Return l_Return
    End Function

End Class
