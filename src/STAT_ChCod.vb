' Recodes subdivision codes in the data folders. On load it reads the recoding table, checks every
' non-empty table line against the register of codes, and lists the DAT_ folders as root nodes of
' the tree. The button moves each listed folder into a new time-stamped archive folder. It then
' rebuilds each folder from its archived copy, renaming files by the table, and lists the
' resulting codes under each folder node. The table lines in a_Cod are shared by load, the rebuild
' and the lookups, so load must fill them first. After a run with no failure, the table moves into
' the archive and the menu item is disabled.
Imports System.IO
Imports WindowsApplication1.STAT_Cod
Imports WindowsApplication1.STAT


Public Class STAT_ChCod

    ''' <summary>
    ''' Lines of CORR_COD.TXT, filled by Load; per the comments in Change_Cod_, each line holds an
    ''' old code, a space and the new code.
    ''' </summary>
    Dim a_Cod() As String
    ''' <summary>
    ''' Sets b_Err when the table cannot be read or holds a code the register does not know; either
    ''' case, or an empty folder list, leaves Button1 disabled.
    ''' </summary>
    Private Sub STAT_ChCod_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim b_Err As Boolean = False
        a_Cod = Nothing

        Dim Dir_CodO As String
        Dim File_CodO As String
        Dim i As Integer
        Dim tt As TreeNode

        Dir_CodO = STAT_Cod.F_Dir(STAT.g_A_CNF, "SHIF")
        File_CodO = Dir_CodO & "\CORR_COD.TXT"
        ' Load runs on every ShowDialog, so the folder list of the last showing is dropped first.
        Tree_View.Nodes.Clear()
        '*********************
        '* перекодировка     *
        '*********************
        Dim t As String
        Dim s As String
        Dim t_Err As String = ""

        '*** Файл Перекодировка ***
        b_Err = STAT_Cod.A_From_File(a_Cod, File_CodO)
        If Not b_Err Then
            '**** проверка таблицы перекодировки на соотверствие данным ***
            For i = 0 To a_Cod.GetUpperBound(0)
                t = a_Cod(i)
                ' F_Str splits the line at the space; a line whose returned part is empty is
                ' skipped rather than reported.
                s = STAT_Cod.F_Str(t, " ", t)
                If s.Length > 0 Then
                    ' A_Scan1 gives -1 when the trimmed code is not in g_A_Reg; all such lines are
                    ' gathered into one message instead of stopping at the first.
                    If STAT_Cod.A_Scan1(STAT.g_A_Reg, t.Trim()) = -1 Then
                        t_Err = t_Err & t & vbCrLf
                    End If
                End If
            Next
            If t_Err.Length > 0 Then
                MsgBox("Ошибка в таблице перекодировки !!!" & vbCrLf & vbCrLf & _
                       "недопустимые значения кодов подразделения :" & vbCrLf & t_Err, MsgBoxStyle.Critical, File_CodO)
                b_Err = True
            Else
                '************ Даты ****************
                Dir_CodO = STAT_Cod.F_Dir(STAT.g_A_CNF, "DAT")
                For Each t In Directory.GetDirectories(Dir_CodO)
                    ' Keeps only the last path segment, so a path ending in \dat_x becomes DAT_X
                    ' after ToUpper and passes both tests; a folder named exactly DAT_ fails the
                    ' length test.
                    i = t.LastIndexOfAny("\/".ToCharArray)
                    t = t.Substring(i + 1).ToUpper
                    If t.Length > 4 Then
                        If t.Substring(0, 4) = "DAT_" Then
                            tt = New TreeNode
                            tt.Text = t
                            Tree_View.Nodes.Add(tt)
                        End If
                    End If
                Next
            End If
        End If
        If b_Err Or Tree_View.Nodes.Count = 0 Then
            Button1.Enabled = False
        Else
            ' Sorting makes the folders move and rebuild in name order.
            Tree_View.Sort()
        End If
    End Sub
    '==================================================================
    Private Function Mod_Nodes(ByVal a_Dir() As String, _
                               ByVal a_Reg() As Object) As Boolean
        ' For each folder node, collects the distinct codes of the files in the rebuilt folder and
        ' adds a child node for each code the register knows, labelled with the second element of
        ' its register entry.
        Dim a() As String
        Dim a_1() As String
        Dim i As Integer
        Dim s As String
        Dim poz As Integer
        Dim progress As Integer = 0
        Dim tr1 As TreeNode
        Dim tr2 As TreeNode
        Dim d_ As String
        Dim f_ As String
        Dim d As String

        For Each tr1 In Tree_View.Nodes
            a_1 = Nothing
            ' Nodes that Change_Cod_ prefixed with an error mark fail this test, so failed folders
            ' get no children.
            If tr1.Text.Substring(0, 4) = "DAT_" Then
                d_ = (STAT.g_Dir_Dat & "\" & tr1.Text)
                a = Directory.GetFiles(d_)
                If a.Length > 0 Then
                    For i = 0 To a.GetUpperBound(0)
                        d = a(i)
                        poz = d.LastIndexOfAny("\/".ToCharArray)
                        f_ = d.Substring(poz + 1)
                        Button1.Text = f_
                        ' The code is the name up to the first dot, e.g. AB.12 gives AB; A_ScanS
                        ' keeps each code once even when it has files with several extensions.
                        s = f_.Substring(0, f_.IndexOf("."))
                        If STAT_Cod.A_ScanS(a_1, s) = -1 Then
                            STAT_Cod.A_AddS(a_1, s)
                        End If
                    Next
                End If
            End If
            If Not IsNothing(a_1) Then
                For i = 0 To a_1.GetUpperBound(0)
                    d = a_1(i)
                    poz = STAT_Cod.A_Scan1(a_Reg, d)
                    If poz >= 0 Then
                        tr2 = New TreeNode
                        tr2.Text = a_Reg(poz)(1)
                        ' Poz_Scan_Str2 matches the code against the new-code side of the table
                        ' line, so a renamed file is labelled with the code it had before.
                        poz = Poz_Scan_Str2(a_Cod, d)
                        If poz >= 0 Then
                            d = a_Cod(poz)
                            s = STAT_Cod.F_Str(d, " ", d)
                            tr2.Text = tr2.Text & " (старый код - " & s & ")"
                        End If
                        tr1.Nodes.Add(tr2)
                    End If
                Next
            End If
            ' Change_Cod set Progress_Bar.Maximum to the node count, so one step per node ends the
            ' bar full.
            progress += 1
            Progress_Bar.Value = progress

        Next

    End Function
    Private Sub Button1_Click(ByVal sender As System.Object, _
                              ByVal e As System.EventArgs) Handles Button1.Click
        Change_Cod(STAT.g_A_Form, STAT.g_A_Reg)
    End Sub
    '==================================================================
    Private Function Change_Cod(ByVal a_Form() As Object, _
                                ByVal a_Reg() As Object) As Boolean
        ' The result starts False. If the archive cannot be created, every later step is skipped.
        ' A failed move stops stage 1, but stage 2 still rebuilds each folder already archived.
        ' Any failure keeps CORR_COD.TXT in place.
        Dim Dir_In As String
        Dim Dir_Arch As String
        Dim Dir_CodO As String
        Dim File_CodO As String
        Dim progress As Integer
        Dim N_Name As String
        Dim a_Dir() As String

        Progress_Bar.Minimum = 0
        Progress_Bar.Maximum = Tree_View.Nodes.Count
        N_Name = Now()
        ' The text of Now() contains colons, which Windows forbids in folder names, so a time such
        ' as 14:05:09 becomes 14_05_09.
        N_Name = N_Name.Replace(":", "_")
        Dir_Arch = STAT.g_Dir_Dat & "\" & N_Name & " - ЗАМЕНА КОДОВ"
        '*** создание архив директория ***
        '**********************************
        Try
            Directory.CreateDirectory(Dir_Arch)
        Catch ex As Exception
            MsgBox("Ошибка при создании директория !!!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, Dir_Arch)
            Change_Cod = True
        End Try
        If Not Change_Cod Then
            '***   1 -й этап   ********************************
            '**   переносу всех директориев данных в архив   ***
            '********************************************************
            Progress_Bar.ForeColor = Color.Red
            Dim tr As TreeNode
            For Each tr In Tree_View.Nodes
                Dir_In = tr.Text
                tr.ForeColor = Color.Red
                Button1.Text = Dir_In
                Button1.Refresh()
                Dir_In = STAT.g_Dir_Dat & "\" & Dir_In
                Try
                    ' Moving rather than copying empties the data location, so Change_Cod_ can
                    ' recreate it holding only the recoded files.
                    Directory.Move(Dir_In, Dir_Arch & "\" & tr.Text)
                Catch ex As Exception
                    MsgBox("Ошибка при переносе директория в архив !!!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, Dir_In)
                    Change_Cod = True
                    ' Folders after the failed one stay in place; stage 2 skips them because they
                    ' are absent from the archive.
                    Exit For
                End Try
                progress += 1
                Progress_Bar.Value = progress
            Next
            '*** 2 - й этап перенос перекодировыных директории ***
            '***      директориев данных                      ***
            '************************************************************
            a_Dir = Nothing
            Progress_Bar.ForeColor = Color.Blue
            For Each tr In Tree_View.Nodes
                If Directory.Exists(Dir_Arch & "\" & tr.Text) Then
                ' The bar counts back down: with three folders of which two moved before a
                ' failure, stage 1 leaves it at 2 and stage 2 takes it to 1, then 0.
                progress -= 1
                Dir_In = tr.Text
                tr.ForeColor = Color.Blue
                Button1.Text = Dir_In
                Button1.Refresh()
                Dir_In = STAT.g_Dir_Dat & "\" & Dir_In
                ' OR-ing keeps an earlier failure while later folders are still rebuilt; a_Dir
                ' collects the names of folders rebuilt without error.
                Change_Cod = Change_Cod_(Dir_In, Dir_Arch & "\" & tr.Text, a_Reg, a_Cod, tr, a_Dir) Or Change_Cod
                Progress_Bar.Value = progress
                End If
            Next

            '******** 4 - й этап  Перенос CORR_COD.TXT ********************
            '*              в архив              *
            '***************************************
            If Not IsNothing(a_Dir) Then
                ' Runs only when at least one folder was rebuilt.
                Mod_Nodes(a_Dir, a_Reg)
            End If
            If Not Change_Cod Then
                Dir_CodO = STAT_Cod.F_Dir(STAT.g_A_CNF, "SHIF")
                File_CodO = Dir_CodO & "\CORR_COD.TXT"
                Try
                    File.Move(File_CodO, Dir_Arch & "\CORR_COD.TXT")
                    STAT.Menu_ChangeCod.Enabled = False
                    MsgBox("Данные перекодированы !!!", MsgBoxStyle.Information)
                Catch ex As Exception
                    MsgBox("Ошибка при переносе CORR_COD.TXT в архив !!!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, Dir_Arch)
                    Change_Cod = True
                End Try
            End If
        End If
        ' The button stays disabled whatever the outcome, so one showing performs at most one run.
        Button1.Enabled = False

    End Function
    '==================================================================
    Private Function Change_Cod_(ByVal s_Dir As String, _
                                 ByVal s_DirArch As String, _
                                 ByVal a_Reg() As Object, _
                                 ByVal a_Cod() As String, _
                                 ByRef o_Node As TreeNode, _
                                 ByRef a_Dir() As String _
                                 ) As Boolean
        ' Rebuilds s_Dir from s_DirArch and returns True on failure; on success the node text is
        ' appended to a_Dir, on failure the node turns red and is marked.
        Dim a_File() As String
        Dim File_Dat_In As String
        Dim s_Name As String
        Dim s_Ext As String
        Dim d As String
        Dim i As Integer
        Dim s As String
        Dim s_Old_N As String
        ' Only files matching *.?? are taken; an archived folder with none of them counts as a
        ' failure.
        a_File = Directory.GetFiles(s_DirArch, "*.??")
        ' Such a node also gets the error mark below, in front of this no-data mark.
        If a_File.Length = 0 Then
            o_Node.Text = "!!! НЕТ ДАННЫХ - " & o_Node.Text
            Change_Cod_ = True
        Else
            Try
                Directory.CreateDirectory(s_Dir)
            Catch ex As Exception
                MsgBox("Ошибка при создании директория !!!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, s_DirArch)
                Change_Cod_ = True
            End Try

            If Not Change_Cod_ Then
                For Each File_Dat_In In a_File
                    i = File_Dat_In.LastIndexOfAny("\/".ToCharArray)
                    s_Name = File_Dat_In.Substring(i + 1)
                    ' Code and extension are split at the first dot, so in a name with several
                    ' dots everything after the first dot is the extension.
                    s_Ext = s_Name.Substring(s_Name.IndexOf(".") + 1)    'расширение файлу
                    Button1.Text = s_Name
                    s_Old_N = s_Name.Substring(0, s_Name.IndexOf("."))    '**** старый код ***
                    ' A file whose code is in the table is copied under its new code. Otherwise it
                    ' is copied unchanged only if the register knows its code. A file with an
                    ' unknown code stays only in the archive.
                    i = Poz_Scan_Str(a_Cod, s_Old_N)
                    If i = -1 Then
                        i = STAT_Cod.A_Scan1(a_Reg, s_Old_N)

                        If i >= 0 Then
                            Change_Cod_ = Copy_From_Arch(s_DirArch & "\" & s_Name, s_Dir & "\" & s_Name)
                        End If
                    Else
                        d = a_Cod(i)
                        s = STAT_Cod.F_Str(d, " ", d)    '** старый код **
                        d = d.Trim
                        i = STAT_Cod.A_Scan1(a_Reg, d)    '*** новый код ***
                        If i >= 0 Then
                            ' E.g. for a table line with old code 12 and new code 34, archived
                            ' 12.AB is written as 34.AB.
                            Change_Cod_ = Copy_From_Arch(s_DirArch & "\" & s_Name, s_Dir & "\" & d & "." & s_Ext)
                        End If
                    End If
                    ' The first failed copy stops this folder, leaving it partly rebuilt.
                    If Change_Cod_ Then
                        Exit For
                    End If
                Next
            End If
        End If
        If Change_Cod_ Then
            o_Node.ForeColor = Color.Red
            o_Node.Text = "!!! ОШИБКА " & o_Node.Text
        Else
            STAT_Cod.A_AddS(a_Dir, o_Node.Text)
        End If

    End Function
    '==================================================================
    Private Function Copy_From_Arch(ByVal File_From As String, _
                                    ByVal File_To As String) As Boolean
        ' Returns True if deleting the target or copying fails, else the default False; when two
        ' archived files map to one target name, the one copied last remains.
        Try
            File.Delete(File_To)
        Catch ex As Exception
            MsgBox("Ошибка при удалении файла !!!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, File_To)
            Copy_From_Arch = True
            Exit Function
        End Try
        Try
            File.Copy(File_From, File_To, True)
        Catch ex As Exception
            MsgBox("Ошибка при копировании файла !!!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, File_From)
            Copy_From_Arch = True
            Exit Function
        End Try
    End Function
    '==================================================================
    Public Function Poz_Scan_Str(ByRef aa() As String, ByVal s_Par As String) As Integer
        ' Returns the index of the first line whose part returned by F_Str, trimmed and
        ' upper-cased, is non-empty and equals s_Par, else -1. s_Par is not upper-cased, so a
        ' lower-case file code finds no line. aa must not be Nothing.
        Dim i As Integer
        Dim s As String
        Dim t As String
        Poz_Scan_Str = -1
        For i = 0 To aa.GetUpperBound(0)
            t = aa(i).ToUpper.Trim
            s = ""
            '**** проверка код ****
            s = STAT_Cod.F_Str(t, " ", s).ToString.Trim.ToUpper
            If s.Length > 0 And s = s_Par Then
                Poz_Scan_Str = i
                Exit Function
            End If
        Next
    End Function
    '========================= Поиска по старому коду =======================
    Public Function Poz_Scan_Str2(ByRef aa() As String, ByVal s_Par As String) As Integer
        ' Same search as Poz_Scan_Str, but compares the value left in F_Str's third argument,
        ' still requiring the returned part to be non-empty.
        Dim i As Integer
        Dim s As String
        Dim t As String
        Poz_Scan_Str2 = -1
        For i = 0 To aa.GetUpperBound(0)
            t = aa(i).ToUpper.Trim
            s = ""
            '**** проверка код ****
            t = STAT_Cod.F_Str(t, " ", s)
            s = s.Trim.ToUpper
            If t.Length > 0 And s = s_Par Then
                Poz_Scan_Str2 = i
                Exit Function
            End If
        Next
    End Function
End Class
