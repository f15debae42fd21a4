' Handles the logical-control side of the form. It expands range placeholders in rule lines,
' checks and records IF rules, folds SUMM_S( / SUMM_G( range sums into formulas, evaluates
' formulas through the shared STAT.g_Excel object, and writes the resulting HTML log. Podst_S
' drives the expansion by handing the first line that still holds a placeholder to Podst_S_ or
' Podst_Delta, the latter resolving "(S+n)" offsets through Podst_SG_Delta, and then rescanning
' until no placeholder is left. F_Tree_Podr fills Tree_View with key nodes and file children for
' one period, and Load_File dispatches on the selected node. Log_View saves the log and then
' either shows and mails it or merges it into a running summary file.
Imports VB = Microsoft.VisualBasic

Partial Public Class Stat_LoadDD
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the HTML log through Log_Write_HTM and saves it in the configured TEMP folder, or in
    ''' the current directory when that setting is empty. Returns True only when this first write
    ''' fails; a failure on the summary file shows a message but leaves the result False.
    ''' </summary>
    Private Function Log_View(ByVal s_Mail_Adr As String, a_Inf_All() As Object, ByVal a_NotNum() As String, ByVal s_Cod As String, _
                              ByVal s_FFF As String, ByVal s_YYMM As String, ByVal a_Reg() As Object, ByVal s_File_SLOG As String) As Boolean
        Dim R_Error As Boolean
        Dim ii_Cod As Integer
        Dim sDir As String
        Dim sOut_File As String
        Dim sReg As String
        Dim sLog As String

        Dim sys_LOG As String = ""
        Dim sys_HTM As String = ""

        ' The header line is built only when s_Cod is found in a_Reg, with element (1) of the
        ' matching entry giving the name shown before the code; otherwise the header passed to
        ' Log_Write_HTM stays empty.
        ii_Cod = STAT_Cod.A_Scan(a_Reg, s_Cod)
        If ii_Cod >= 0 Then
            sReg = a_Reg(ii_Cod)(1)
            sys_LOG = sReg & " ( " & s_Cod & " ) - " & s_FFF & " " & s_YYMM & " ( " & Now & " )"
        End If

        sDir = STAT_Cod.F_Dir(STAT.g_A_CNF, "TEMP")
        If sDir.Length = 0 Then sDir = System.IO.Directory.GetCurrentDirectory
        ' The file name joins the code, s_FFF and the text from STAT_Calc.F_Name_Now, e.g.
        ' LOG_<s_Cod>_<s_FFF>-<F_Name_Now result>.
        sOut_File = sDir & "\" & "LOG_" & s_Cod & "_" & s_FFF & "-" & STAT_Calc.F_Name_Now(".HTM")
        sLog = Log_Write_HTM(a_Inf_All, a_NotNum, sys_LOG)

        Try
            System.IO.File.WriteAllText(sOut_File, sLog, System.Text.Encoding.Default)
        Catch ex As Exception
            MsgBox("Ошибка записи протокола логического контроля !!!", MsgBoxStyle.Critical, sOut_File)
            R_Error = True
        End Try

        If Not R_Error Then
            ' With no summary file, the log is opened in the browser when the mail address is
            ' Nothing or empty, or when In_A_Cnf reports STAT_WIN for MAIL_LOAD.
            If s_File_SLOG.Length = 0 Then
                If IsNothing(s_Mail_Adr) Then
                    o_IE_navigate(sOut_File)
                ElseIf s_Mail_Adr.Length = 0 Then
                    o_IE_navigate(sOut_File)
                ElseIf STAT_Cod.In_A_Cnf(STAT.g_A_CNF, "MAIL_LOAD", "STAT_WIN") Then
                    o_IE_navigate(sOut_File)
                End If

                ' Mailing is decided separately from display, so a log can be both shown and
                ' mailed.
                If STAT_Cod.In_A_Cnf(STAT.g_A_CNF, "MAIL_OUT", "STAT_WIN") Then
                    F_MAIL_OUT(s_Mail_Adr, sOut_File, s_Cod, s_FFF, s_YYMM)
                End If
            Else
                ' With a summary file, an empty one simply receives the whole new log; otherwise
                ' only the body of the new log is added inside the existing document.
                sys_LOG = System.IO.File.ReadAllText(s_File_SLOG, System.Text.Encoding.Default)

                If sys_LOG.Length = 0 Then
                    sys_LOG = sLog
                    Try
                        System.IO.File.WriteAllText(s_File_SLOG, sys_LOG, System.Text.Encoding.Default)
                    Catch ex As Exception
                        MsgBox("Ошибка записи протокола логического контроля !!!", MsgBoxStyle.Critical, s_File_SLOG)
                    End Try
                Else
                    ' The first call leaves the text after <body> of the new log in sys_HTM, and
                    ' the second keeps what precedes </body>, so sys_HTM ends up holding only the
                    ' new body content.
                    STAT_Cod.F_Str(sLog, "<body>", sys_HTM)
                    sys_HTM = STAT_Cod.F_Str(sys_HTM, "</body>", sLog)
                    ' The existing summary is cut at its last </body>, so it must contain that
                    ' tag. The new body is spliced in before the closing tags are written back,
                    ' letting one file collect several logs in order.
                    ii_Cod = sys_LOG.LastIndexOf("</body>")
                    sys_LOG = sys_LOG.Substring(0, ii_Cod) & sys_HTM & "</body></html>"

                    Try
                        System.IO.File.WriteAllText(s_File_SLOG, sys_LOG, System.Text.Encoding.Default)
                    Catch ex As Exception
                        MsgBox("Ошибка записи протокола логического контроля !!!", MsgBoxStyle.Critical, s_File_SLOG)
                    End Try
                End If
            End If
        End If

        Return R_Error
    End Function


    ''' <summary>
    ''' Builds Tree_View from the files in s_Dir with extension s_Ext whose names start with a
    ''' numeric field and carry the period ss_Per. Keys are first gathered, kept once each and
    ''' sorted; each key then becomes a top node whose children are its files, with the full path in
    ''' each child's Tag. Nodes are added to whatever Tree_View already holds.
    ''' </summary>
    Private Function F_Tree_Podr(ByVal s_Dir As String, ByVal s_Ext As String, ByVal ss_Per As String) As Boolean
        Dim a_Names() As String = Nothing
        Dim a_Period() As String = Nothing
        Dim a_Podr() As String = Nothing

        Dim R_Error As Boolean = False
        Dim ii As Integer = 0
        Dim jj As Integer = 0

        Dim node_otch As TreeNode
        Dim node_file As TreeNode

        Dim sys As String = ""
        Dim s_Val As String = ""
        Dim s_Per As String = ""
        Dim s_Period As String = ""

        a_Period = Nothing
        a_Podr = Nothing
        a_Names = Nothing

        a_Names = System.IO.Directory.GetFiles(s_Dir, "*" & s_Ext)

        node_otch = Nothing
        node_file = Nothing

        If a_Names.Length > 0 Then
            Array.Sort(a_Names)

            For ii = 0 To a_Names.Length - 1
                ' Only the file name is parsed. The text before the first "_" must be numeric, and
                ' the rest, in sys, holds the period and, after its last "-", an optional name.
                s_Per = a_Names(ii).Substring(a_Names(ii).LastIndexOfAny("\/".ToCharArray) + 1)
                s_Per = STAT_Cod.F_Str(s_Per, "_", sys).ToString.Trim
                If s_Per.Length > 0 Then
                    If IsNumeric(s_Per) Then
                        ' When sys has no "-", the whole remainder is used. Example: leading field
                        ' 0601 and text Region.xls after the last "-", with s_Ext .xls, give s_Val
                        ' Region and the key "Region [0601]"; the key is the bare 0601 only when
                        ' nothing is left once the extension is removed.
                        s_Val = sys.Substring(sys.LastIndexOf("-") + 1).Trim
                        s_Val = s_Val.Replace(s_Ext, "")
                        ' The next "_"-separated field and the text after it go through
                        ' STAT_Cod.NN to form s_Period, which must equal ss_Per exactly for the
                        ' file to count.
                        sys = STAT_Cod.F_Str(sys, "_", s_Period)
                        If sys.Length > 0 Then
                            s_Period = STAT_Cod.NN(s_Period, sys)
                        End If
                        If s_Period.Length > 0 And s_Period = ss_Per Then
                            If s_Val.Length = 0 Then
                                sys = s_Per
                            Else
                                sys = s_Val & " " & "[" & s_Per & "]"
                            End If
                            ' A_ScanS keeps each key once, since many files of one key share the
                            ' same prefix and period.
                            If STAT_Cod.A_ScanS(a_Podr, sys) = -1 Then
                                STAT_Cod.A_AddS(a_Podr, sys)
                            End If
                        End If
                    End If
                End If
            Next


            If Not IsNothing(a_Podr) Then
                Array.Sort(a_Podr)

                For ii = 0 To a_Podr.Length - 1
                    node_otch = New TreeNode
                    node_otch.Text = a_Podr(ii)
                    node_otch.Tag = a_Podr(ii)

                    ' For a key of the form "Name [0601]", the numeric prefix used in the file
                    ' mask is recovered through STAT_Cod.NN from the text after "["; a bare key is
                    ' itself the prefix.
                    If a_Podr(ii).IndexOf("[") > 0 Then
                        STAT_Cod.F_Str(a_Podr(ii), "[", s_Per).ToString.Trim()
                        s_Per = STAT_Cod.NN(s_Per, sys)
                    Else
                        s_Per = a_Podr(ii)
                    End If

                    ' Only the files of the period ss_Per are listed under the key.
                    a_Names = System.IO.Directory.GetFiles(s_Dir, s_Per & "_*" & ss_Per & "*" & s_Ext)
                    Array.Sort(a_Names)

                    For jj = 0 To a_Names.GetUpperBound(0)
                        node_file = New TreeNode
                        node_file.Text = a_Names(jj).Substring(a_Names(jj).LastIndexOfAny("\/".ToCharArray) + 1)
                        node_file.Tag = a_Names(jj)
                        node_otch.Nodes.Add(node_file)
                    Next

                    Tree_View.Nodes.Add(node_otch)
                Next

                Tree_View.ExpandAll()
            End If
        End If

        Return R_Error
    End Function


    ''' <summary>
    ''' Acts on the selected node, which must exist. A node whose first word is numeric, or that has
    ''' children, is loaded whole through Load_NodeAll, which covers the key nodes built by
    ''' F_Tree_Podr. A leaf is loaded alone through Load_Node only when its parent's text has a
    ''' non-empty first word. A leaf without a parent only raises a message, worded by whether its
    ''' own first word is empty.
    ''' </summary>
    Private Function Load_File() As Boolean
        Dim R_Error As Boolean
        Dim nn As TreeNode
        Dim ipr As String
        Dim s_Txt As String
        s_Txt = Tree_View.SelectedNode.Text
        ' ipr holds the text before the first space, e.g. Region for the node "Region [0601]",
        ' which is not numeric and is then handled by the child-count test.
        ipr = STAT_Cod.F_Str(s_Txt, " ", s_Txt)

        If IsNumeric(ipr) Then
            Load_NodeAll(g_a_Form, Tree_View.SelectedNode)

        ElseIf Tree_View.SelectedNode.Nodes.Count > 0 Then
            Load_NodeAll(g_a_Form, Tree_View.SelectedNode)
        Else
            nn = Tree_View.SelectedNode.Parent

            If IsNothing(nn) Then
                If ipr.Length = 0 Then
                    MsgBox("Форма некаталогизирована !!!", MsgBoxStyle.Critical, Tree_View.SelectedNode.Text)
                Else
                    MsgBox("Файл не может быть загружен !!!", MsgBoxStyle.Critical, Tree_View.SelectedNode.Text)
                End If
            Else
                s_Txt = nn.Text
                ipr = STAT_Cod.F_Str(s_Txt, " ", s_Txt)

                If ipr.Length > 0 Then
                    Load_Node(g_a_Form, Tree_View.SelectedNode, "")
                End If
            End If
        End If

        Return R_Error
    End Function


    ' ----------------------------------------------------------------------------------------------------------------
    ' 08.06.2011
    ' ----------------------------------------------------------------------------------------------------------------
    ' Подстановка значений для всех перечисленных в БД показателей внутри диапазона 
    ' 15.11.2012
    Private Function Podst_S(ByRef a_Txt() As String, ByVal i_Txt As Integer, ByRef aa() As String, ByVal s_Par As String) As Boolean
        ' Expands the range placeholders in the rule lines aa, then writes the surviving lines
        ' back, joined, into a_Txt(i_Txt). With s_Par "S", lines holding \S\ go to Podst_S_ and
        ' lines holding \(S go to Podst_Delta; with "G", lines holding \G go to Podst_S_.
        Dim jj As Integer
        Dim s_Diap As String
        Dim s_Txt As String
        Dim aa_Diap() As String = Nothing
        Dim R_Error As Boolean
        Dim b_NO_Skobka As Boolean

        ' .......................... Название диапазона 
        For jj = 0 To aa.GetUpperBound(0)
            ' Only lines whose first character is s_Par define ranges, SUMM_S( / SUMM_G( control
            ' lines excepted. Every line must be non-empty here, since Substring(0, 1) needs one
            ' character.
            s_Diap = aa(jj)
            If s_Diap.Substring(0, 1) = s_Par AndAlso Not s_Diap.StartsWith("SUMM_") Then
                STAT_Cod.F_A_Diap(s_Diap, aa_Diap)
            End If
        Next

        ' ....................................................... 
        If Not IsNothing(aa_Diap) Then
            ' Each pass expands only the first matching line and then rescans from the top, since
            ' expansion inserts lines and shifts the indexes. The loop ends when a pass finds no
            ' placeholder or an expansion reports an error. Without any range line, no expansion
            ' runs, but the cleanup below still does.
            Do While True
                b_NO_Skobka = False

                For jj = 0 To aa.GetUpperBound(0)
                    s_Diap = aa(jj)

                    If s_Par = "S" Then
                        ' The tests use > 0, so a placeholder at the very start of a line is not
                        ' matched.
                        If s_Diap.IndexOf("\S\") > 0 Then
                            R_Error = Podst_S_(aa_Diap, aa, jj, s_Par)
                            If R_Error Then Exit Do
                            b_NO_Skobka = True

                        ElseIf s_Diap.IndexOf("\(S") > 0 Then
                            R_Error = Podst_Delta(aa_Diap, aa, jj, s_Par)
                            If R_Error Then Exit Do
                            b_NO_Skobka = True
                        End If
                    ElseIf s_Par = "G" Then
                        If s_Diap.IndexOf("\G") > 0 Then

                            R_Error = Podst_S_(aa_Diap, aa, jj, s_Par)
                            If R_Error Then Exit Do
                            b_NO_Skobka = True
                        End If
                    End If

                    If b_NO_Skobka Then Exit For
                Next

                If Not b_NO_Skobka Or R_Error Then Exit Do
            Loop
        End If

        '-- Очистка
        '-- если автоввод по показателям, то не ставить
        If s_Par = "S" Then
            ' Range-definition lines and empty lines are removed (SUMM_ control lines stay), and
            ' the rest is rejoined with line breaks into a_Txt(i_Txt).
            s_Txt = ""
            ' Empty lines, including those left by the insertions during expansion, are dropped
            ' here.
            For jj = 0 To aa.GetUpperBound(0)
                s_Diap = aa(jj)
                If s_Diap.Length > 0 Then
                    If s_Diap.Substring(0, 1) <> "S" OrElse s_Diap.StartsWith("SUMM_") Then s_Txt = s_Txt & s_Diap & ControlChars.NewLine
                End If
            Next

            a_Txt(i_Txt) = s_Txt

        ElseIf s_Par = "G" Then
            s_Txt = ""
            For jj = 0 To aa.GetUpperBound(0)
                s_Diap = aa(jj)
                If s_Diap.Length > 0 Then
                    ' With "G", every line starting with G is removed, with no SUMM_ exception.
                    If s_Diap.Substring(0, 1) <> "G" Then s_Txt = s_Txt & s_Diap & ControlChars.NewLine
                End If
            Next

            a_Txt(i_Txt) = s_Txt
        End If

        Return R_Error
    End Function


    ' 08.06.2011
    '
    ' Подстановка значений для всех перечисленных в БД показателей внутри диапазона 
    Private Function Podst_S_(ByVal a_Diap() As String, ByRef aa() As String, ByVal i_Poz As Integer, ByVal s_Par As String) As Boolean
        ' Replaces line i_Poz with one copy per value of every range in a_Diap. For S, \S\ becomes
        ' \n\ and ,S becomes ,n; for G, \G becomes \n and ,G becomes ,n. Ranges are walked from
        ' last to first and spans from end to start. Each value is written at i_Poz, followed by
        ' A_Ins with an empty entry there. The result is always False.
        Dim ii_SN As Integer
        Dim ii_Sk As Integer
        Dim jj, jj_B As Integer
        Dim s_Diap As String
        Dim s_Znac As String
        Dim s, s_ss As String
        Dim R_Error As Boolean

        s = aa(i_Poz)
        STAT_Cod.Del_Space(s)

        For jj = a_Diap.GetUpperBound(0) To 0 Step -1
            s_Diap = a_Diap(jj)
            Dim s_Rep As String

            ' A "-" after the first character marks a span start-end, whose ends must be integers
            ' with start not above end. Example: a line A\S\2 with the range 3-5 is written as
            ' A\5\2, then A\4\2, then A\3\2.
            If s_Diap.IndexOf("-") > 0 Then
                s_Znac = ""
                s_ss = STAT_Cod.F_Str(s_Diap, "-", s_Znac)
                ii_SN = s_ss
                ii_Sk = s_Znac

                For jj_B = ii_Sk To ii_SN Step -1
                    s_Rep = ""
                    If s_Par = "S" Then
                        s_Rep = s.Replace("\S\", "\" & jj_B & "\")
                        s_Rep = s_Rep.Replace(",S", "," & jj_B)
                    Else
                        s_Rep = s.Replace("\G", "\" & jj_B)
                        s_Rep = s_Rep.Replace(",G", "," & jj_B)
                    End If

                    aa(i_Poz) = s_Rep
                    A_Ins(aa, "", i_Poz)
                Next
            Else
                If s_Par = "S" Then
                    s_Rep = s.Replace("\S\", "\" & s_Diap & "\")
                    s_Rep = s_Rep.Replace(",S", "," & s_Diap)
                Else
                    s_Rep = s.Replace("\G", "\" & s_Diap)
                    s_Rep = s_Rep.Replace(",G", "," & s_Diap)
                End If

                aa(i_Poz) = s_Rep

                ' No empty entry is inserted after the final single value, since no further value
                ' would fill it.
                If jj > 0 Then
                    A_Ins(aa, "", i_Poz)
                End If
            End If
        Next

        Return R_Error
    End Function


    ' 15.11.2012
    ' Подстановка значений для всех перечисленных в БД показателей внутри диапазона 
    Private Function Podst_Delta(ByVal a_Diap() As String, ByRef aa() As String, ByVal i_Poz As Integer, ByVal s_Par As String) As Boolean
        ' Performs the same expansion as Podst_S_, but each copy also has its (S+n) / (S-n)
        ' offsets resolved against its own value by Podst_SG_Delta. A failed offset makes the
        ' result True, while the remaining copies are still written.
        Dim ii_SN As Integer
        Dim ii_Sk As Integer
        Dim jj, jj_B As Integer
        Dim s_Diap As String
        Dim s_Znac As String
        Dim s, s_ss As String
        Dim R_Error As Boolean

        s = aa(i_Poz)
        STAT_Cod.Del_Space(s)

        For jj = a_Diap.GetUpperBound(0) To 0 Step -1
            s_Diap = a_Diap(jj)

            If s_Diap.IndexOf("-") > 0 Then
                s_Znac = ""
                s_ss = STAT_Cod.F_Str(s_Diap, "-", s_Znac)
                ii_SN = s_ss
                ii_Sk = s_Znac

                Dim s_Rep As String
                For jj_B = ii_Sk To ii_SN Step -1
                    s_Rep = ""
                    If s_Par = "S" Then
                        s_Rep = s.Replace("\S\", "\" & jj_B & "\")
                        s_Rep = s_Rep.Replace(",S", "," & jj_B)
                    Else
                        s_Rep = s.Replace("\G", "\" & jj_B)
                        s_Rep = s_Rep.Replace(",G", "," & jj_B)
                    End If
                    ' Each number of the span also fills the offset placeholders.
                    If Podst_SG_Delta(s_Rep, jj_B, s_Par) Then R_Error = True

                    aa(i_Poz) = s_Rep
                    A_Ins(aa, "", i_Poz)
                Next
            Else
                ' Each value fills a copy, so the placeholders stay for the next one.
                Dim s_One As String = s
                If Podst_SG_Delta(s_One, s_Diap, s_Par) Then R_Error = True
                aa(i_Poz) = s_One
                If jj > 0 Then
                    A_Ins(aa, "", i_Poz)
                End If
            End If
        Next

        Return R_Error
    End Function

    ' -- 20.11.2012
    ' Подстановки " (S+n\...)" 
    Private Function Podst_SG_Delta(ByRef ss As String, ByVal s_Diap As String, ByVal s_Par As String) As Boolean
        ' Rewrites every "(" & s_Par & sign & number & ")" in ss as s_Diap plus or minus that
        ' number, dropping the brackets and leaving other text unchanged. Example: ss \(S+1)\3
        ' with s_Diap 4 becomes \5\3, and (S-2) with 4 gives 2. s_Diap must be an integer for
        ' CInt.
        Dim R_Error As Boolean = False
        Dim b_plus As Boolean = False
        Dim ii As Integer = 0
        Dim sn As String = ""
        Dim s_sk As String = ""

        Do While True
            ii = ss.IndexOf("(" & s_Par)

            If ii >= 0 Then

                sn &= ss.Substring(0, ii)
                ' Skips the two characters "(" and s_Par. The finished text builds up in sn, while
                ' ss keeps the part still to scan.
                ss = ss.Substring(ii + 2)
                If ss.Length = 0 Then
                    R_Error = True
                    Exit Do
                End If

                ' A missing sign, number or closing bracket returns True. Since sn is not joined
                ' back on those exits, ss keeps only the unscanned tail, or nothing after a bad
                ' sign.
                If ss.Substring(0, 1) = "+" Then
                    b_plus = True
                ElseIf ss.Substring(0, 1) = "-" Then
                    b_plus = False
                Else
                    R_Error = True
                    ss = ""
                    Exit Do
                End If

                If Not R_Error Then
                    ss = ss.Substring(1)
                    If ss.Length = 0 Then
                        R_Error = True
                        Exit Do
                    End If

                    ' NN must take the number off the front of ss, leaving ss at the ")" that is
                    ' checked below.
                    s_sk = STAT_Cod.NN(ss, ss)
                    If s_sk.Length = 0 Then
                        R_Error = True
                        Exit Do
                    End If

                    ' Every offset applies to the base value s_Diap.
                    If b_plus Then
                        s_sk = CInt(s_Diap) + CInt(s_sk)
                    Else
                        s_sk = CInt(s_Diap) - CInt(s_sk)
                    End If

                    If ss.Length = 0 Then
                        R_Error = True
                        Exit Do
                    End If

                    If ss.Substring(0, 1) = ")" Then
                        sn &= s_sk
                        ss = ss.Substring(1)
                    Else
                        R_Error = True
                        Exit Do
                    End If

                End If
            Else
                ' With no further placeholder, the rebuilt prefix and the remaining text are
                ' joined back into ss.
                ss = sn & ss
                Exit Do
            End If
        Loop

        Return R_Error
    End Function


    ''' <summary>
    ''' Splits s_Log at one of the operators in a_OpZnac, passes both sides through Mod_S_Log, and
    ''' evaluates the rebuilt expression with Script_Eval_Log into b_True. b_True is reset to False
    ''' only just before that evaluation. So when splitting fails, a side is empty or Mod_S_Log
    ''' reports an error, the caller's value stays as it was.
    ''' </summary>
    Private Function XLS_F_Log_IF(ByVal a_Str_Alt As Object, ByRef b_True As Boolean, ByVal s_Txt As String, ByVal s_Log As String, _
            ByRef a_Cnf() As Object, ByRef a_Form() As Object, ByRef a_DD() As Object, ByVal s_Cod As String, ByVal s_YYMM As String, ByVal a_Sel() As Object, _
                                  ByVal s_File_SLOG As String, ByVal i_RR As Integer) As Boolean
        Dim s_Condition As String
        Dim ss_Alter As String
        Dim s_Right As String
        Dim v_Res As String
        Dim a_R() As Object
        Dim a_OpZnac() As String = {"=", ">", "<", "<>", "#", ">=", "<="}
        Dim R_Error As Boolean

        Dim a_Res(1) As Object
        Dim a_Txt() As String = Nothing

        s_Condition = ""
        v_Res = ""
        s_Right = ""
        ss_Alter = ""

        R_Error = Log_Left_Right(a_OpZnac, s_Log, s_Condition, v_Res, s_Right)
        If Not R_Error Then
            a_R = Nothing
            R_Error = Mod_S_Log(a_Str_Alt, a_R, s_Condition, v_Res, s_Right, a_Cnf, a_Form, a_DD, s_Cod, s_YYMM, a_Sel, s_File_SLOG, i_RR)
            If s_Condition.Length > 0 And s_Right.Length > 0 Then
                If Not R_Error Then
                    b_True = False
                    R_Error = Script_Eval_Log(s_Condition & v_Res & s_Right, b_True, a_DD)
                End If
            End If
        End If

        Return R_Error
    End Function

    ''' <summary>
    ''' Records a violated rule "IF s1 THEN s2" under the key s_Txt in a_Info, whose entries are
    ''' two-element arrays holding the key and a list of message lines. Mod_S_Log returns in a_R the
    ''' left and right sides in two forms, index 0 and 1. Both forms of the condition are logged,
    ''' the first after the "condition violated: IF" prefix, but only form 0 of the consequence is
    ''' logged, after "THEN". Add_Res then adds its own lines, and only its result is returned. If
    ''' s1 cannot be split, nothing is recorded and that error is returned.
    ''' </summary>
    Private Function XLS_IF_Log_Add(ByVal a_Str_Alt As Object, ByRef a_Info() As Object, ByVal s_Txt As String, ByVal s1 As String, ByVal s2 As String, _
                                    ByRef a_Cnf() As Object, ByRef a_Form() As Object, ByRef a_DD() As Object, _
                                    ByVal s_Cod As String, ByVal s_YYMM As String, ByVal a_Sel() As Object, _
                                  ByVal s_File_SLOG As String, ByVal i_RR As Integer) As Boolean
        Dim a_OpZnac() As String = {"=", ">", "<", "<>", "#", ">=", "<="}
        Dim a_R() As Object
        Dim Res As Boolean
        Dim j As Integer

        Dim s_Condition As String
        Dim s_Right As String
        Dim s_Res As String
        Dim ss_Alter As String

        s_Condition = ""
        s_Res = ""
        s_Right = ""
        ss_Alter = ""

        Dim ss(1) As Object
        Dim bb() As String = Nothing


        Res = Log_Left_Right(a_OpZnac, s1, s_Condition, s_Res, s_Right)
        If Not Res Then

            a_R = Nothing
            Res = Mod_S_Log(a_Str_Alt, a_R, s_Condition, s_Res, s_Right, a_Cnf, a_Form, a_DD, s_Cod, s_YYMM, a_Sel, s_File_SLOG, i_RR)

            ' An existing entry for s_Txt is extended, so repeated violations of one rule collect
            ' under one key.
            j = STAT_Cod.A_Scan(a_Info, s_Txt)
            If j = -1 Then
                ss(0) = s_Txt
                ss_Alter = a_R(0)(0) & s_Res & a_R(1)(0)
                STAT_Cod.A_AddS(bb, "НАРУШЕНО УСЛОВИЕ : ЕСЛИ " & ss_Alter)
                ss_Alter = a_R(0)(1) & s_Res & a_R(1)(1)
                STAT_Cod.A_AddS(bb, ss_Alter)
            Else
                ss = a_Info(j)
                bb = ss(1)
                ss_Alter = a_R(0)(0) & s_Res & a_R(1)(0)
                STAT_Cod.A_AddS(bb, "НАРУШЕНО УСЛОВИЕ : ЕСЛИ " & ss_Alter)
                ss_Alter = a_R(0)(1) & s_Res & a_R(1)(1)
                STAT_Cod.A_AddS(bb, ss_Alter)
            End If

            s_Condition = ""
            s_Res = ""
            s_Right = ""
            ss_Alter = ""


            Res = Log_Left_Right(a_OpZnac, s2, s_Condition, s_Res, s_Right)

            a_R = Nothing
            Res = Mod_S_Log(a_Str_Alt, a_R, s_Condition, s_Res, s_Right, a_Cnf, a_Form, a_DD, s_Cod, s_YYMM, a_Sel, s_File_SLOG, i_RR)
            ss_Alter = a_R(0)(0) & s_Res & a_R(1)(0)
            STAT_Cod.A_AddS(bb, "------------------ ТО : " & ss_Alter)

            Res = Add_Res(bb, a_OpZnac, s_Txt, s_Condition, s_Res, s_Right)

            ' After the additions, the list is stored back into the entry and the entry into
            ' a_Info, appended when the key was new.
            ss(1) = bb
            If j = -1 Then
                STAT_Cod.A_AddOO(a_Info, ss)
            Else
                a_Info(j) = ss
            End If
        End If

        Return Res
    End Function


    ''' <summary>
    ''' Replaces each s_PR call in s_Formul ("SUMM_S(" or the G form) with the text Summ_Diap_S or
    ''' Summ_Diap_G produces for its three numbers, keeping whatever follows the closing bracket.
    ''' The formula is split at s_PR. Every piece holding a comma and ")" after its first character
    ''' is parsed as i, j, k ")" rest, and other pieces are copied as they are. On the first error a
    ''' message is shown, the loop stops and True is returned with s_Formul not replaced by the
    ''' joined text.
    ''' </summary>
    Private Function Mod_Formul_Summ_(ByRef s_Formul As String, ByVal a_DD() As Object, ByVal s_PR As String) As Boolean
        Dim ii As Integer
        Dim a_chet() As String = Nothing
        Dim s_Err As Boolean = False
        Dim i, j, k As String
        Dim s As String
        Dim s_Chet As String
        Dim sys As String = ""

        '-- Разделить
        STAT_Cod.Txt_Split(a_chet, s_Formul, s_PR)
        For ii = 0 To a_chet.GetUpperBound(0)

            s_Chet = a_chet(ii).Trim
            If s_Chet.IndexOf(",") > 0 And s_Chet.IndexOf(")") > 0 Then

                ' Example: the piece 1,3,5)+2 gives i 1, j 3, k 5 and s +2. The error messages
                ' call these the start and end positions of the summed range and its row (column).
                k = STAT_Cod.NN(s_Chet, s_Chet)
                s_Chet = s_Chet.Trim

                If s_Chet.Substring(0, 1) = "," Then
                    i = k

                    s_Chet = s_Chet.Substring(1).Trim
                    k = STAT_Cod.NN(s_Chet, s_Chet)
                    s_Chet = s_Chet.Trim

                    If s_Chet.Substring(0, 1) = "," Then
                        j = k

                        s_Chet = s_Chet.Substring(1).Trim
                        k = STAT_Cod.NN(s_Chet, s_Chet)
                        s_Chet = s_Chet.Trim

                        If s_Chet.Substring(0, 1) = ")" Then

                            s = s_Chet.Substring(1).Trim

                            If s_PR = "SUMM_S(" Then
                                s_Err = Summ_Diap_S(s_Formul, i, j, k, s_PR, a_DD)
                            Else
                                s_Err = Summ_Diap_G(s_Formul, i, j, k, s_PR, a_DD)
                            End If

                            ' The text left in s_Formul after the call is taken as the replacement
                            ' for the range. The pieces were split off beforehand, so reusing
                            ' s_Formul does not disturb the loop.
                            If Not s_Err Then s_Chet = s_Formul & s

                        Else
                            MsgBox("Ошибка при выделении строки (графы) диапазона !!!", MsgBoxStyle.Critical, s_Formul)
                            s_Err = True
                        End If
                    Else
                        MsgBox("Ошибка при выделении конечной позиции суммарного диапазона !!!", MsgBoxStyle.Critical, s_Formul)
                        s_Err = True
                    End If
                Else
                    MsgBox("Ошибка при выделении стартовой позиции суммарного диапазона !!!", MsgBoxStyle.Critical, s_Formul)
                    s_Err = True
                End If

                If s_Err Then Exit For
                sys += s_Chet
            Else
                sys += s_Chet
            End If
        Next

        If Not s_Err Then
            s_Formul = sys
        End If

        Return s_Err
    End Function

    ''' <summary>
    ''' Evaluates s_Formul through STAT.g_Excel.Evaluate and returns the result as text;
    ''' concatenating with "" turns a Nothing result into an empty string.
    ''' </summary>
    Private Function Script_Summ(ByVal s_Formul As String) As String
        Dim i As Integer
        Dim R_Result As String = ""
        i = 0

        Dim sys As String = ""

        sys = "" & STAT.g_Excel.Evaluate(s_Formul)
        Script_Summ = sys
    End Function

    ''' <summary>
    ''' Checks the formula with STAT_Calc.V_IF first and evaluates it only when that reports no
    ''' error, putting the result into s_Res as text.
    ''' </summary>
    Public Function Script_Eval(ByVal s_Formul As String, ByRef s_Res As String) As Boolean
        Dim R_Error As Boolean = STAT_Calc.V_IF(s_Formul)

        If Not R_Error Then
            ' The formula is evaluated as "0 + formula", so 2*3 is sent as 0 + 2*3 and s_Res
            ' becomes 6.
            s_Formul = "0 + " & s_Formul
            s_Res = STAT.g_Excel.Evaluate(s_Formul)

            ' Either of the two error codes checked shows the evaluated formula in a message and
            ' returns True.
            If s_Res = "-2146826281" Or s_Res = "-2146826273" Then 'Лев Вычетаем - не число, Division par 0 НЕ верный синтаксис 
                MsgBox(s_Formul, MsgBoxStyle.Critical, "Ошибка вычисления !!!")
                R_Error = True
            End If

        End If

        Return R_Error
    End Function

End Class
