' Collects attachments from the Outlook Inbox, saves them under new names into the import
' directory, can hand them to a loader, and then moves each fully handled mail to Deleted Items.
' The Load handler gets the MAPI namespace, reads g_Dir from STAT.g_A_CNF and copies the reporting
' year and month from the STAT form; Button_Start_Click can only do work if these steps succeed.
' Start makes two passes over a TreeView. In the first, each mail becomes a node, and
' V_Attachments, with F_s_YYMM, File_New and Node_Mod, saves its attachments and adds a child node
' for each one. In the second, Mail__LOAD reads those child texts back, checks them with
' Is_TRUE_PAR and passes the files to Stat_LoadDD. Node text and Tag are the only state that links
' the passes.
Imports System.IO

Public Class STAT_mail

    '================================================================================================
    ' Дата начала разработки 06.09.2008
    ' Дата окончания разработки 05.10.2008
    '================================================================================================

    Private g_Dir As String
    ''' <summary>
    ''' MAPI namespace taken from STAT.g_Mail in the Load handler; Button_Start_Click gets the Inbox
    ''' and Deleted Items folders from it, so Start is disabled whenever this could not be set.
    ''' </summary>
    Private o_NameSpace As Object = Nothing
    ''' <summary>
    ''' Passed to F_A_Form_Log on load and then to the Stat_LoadDD loaders in Mail__LOAD; this class
    ''' never reads it directly.
    ''' </summary>
    Private a_Form() As Object = Nothing

    '--------------------------------------------------------------------------------
    ' Функция  .. STAT_mail_Load
    '--------------------------------------------------------------------------------
    ' Назначение  : Загрузка формы
    '
    ' Входные переменные  : 
    '
    ' Выходные переменные : нет
    '--------------------------------------------------------------------------------
    Private Sub STAT_mail_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Setup runs in a fixed order: Outlook namespace, then the STAT_WIN.INI check, then the
        ' DIR_IMPORT entry, then that directory's existence. The first failure shows a message and
        ' disables Button_Start, and the later steps are skipped.
        Dim flag As Boolean = False

        Dim i As Integer
        Dim s_key, dir_Current As String
        Dim data_Current As DateTime
        g_Dir = ""
        Tree_View.Nodes.Clear()
        '
        'Microsoft Outlook 10.0 Object Library 
        'MS Outlook 8.0 Object Library
        '
        Try
            ' If Outlook cannot be reached, the exception is caught and flag skips all remaining
            ' setup, so g_Dir stays empty and o_NameSpace stays Nothing.
            o_NameSpace = STAT.g_Mail.GetNamespace("MAPI")
        Catch ex As Exception
            MsgBox("Ошибка при запуске MS Outlook", MsgBoxStyle.Critical)
            Button_Start.Enabled = False
            flag = True
        End Try
        If flag = False Then
            Me.Text = "MS Outlook загружен !!!"
            ' The relative name is resolved against the process's current directory, which is also
            ' what the error message below shows.
            If File.Exists("STAT_WIN.INI") = True Then
                '
                ' Проверить директорий получаемых файлов
                '
                If Not IsNothing(STAT.g_A_CNF) Then
                    ' Each config entry is an array whose element 0 is the key and whose element 1
                    ' is an array of values; only the first value of the first DIR_IMPORT entry is
                    ' used.
                    For i = 0 To STAT.g_A_CNF.GetUpperBound(0)
                        s_key = STAT.g_A_CNF(i)(0)
                        If s_key = "DIR_IMPORT" Then
                            g_Dir = STAT.g_A_CNF(i)(1)(0)
                            Exit For
                        End If
                    Next i
                End If
                '
                If g_Dir.Length = 0 Then
                    MsgBox("Не задан директорий загрузки файлов !!!", MsgBoxStyle.Critical)
                    Button_Start.Enabled = False
                Else
                    '
                    If Directory.Exists(g_Dir) = True Then
                        '
                        data_Current = Now()
                        '
                        Text_YYYY.Text = STAT.Text_YYYY.Text
                        Text_MM.Text = STAT.Text_MM.Text
                        ' The year and month copied above are the period that V_Attachments and
                        ' Is_TRUE_PAR compare file dates against, so they must be set before Start
                        ' is clicked.
                        F_A_Form_Log(a_Form, STAT.g_A_CNF)
                    Else
                        MsgBox(g_Dir, MsgBoxStyle.Critical, "Не существует директорий загрузки файлов !!!")
                        Button_Start.Enabled = False
                    End If
                End If
                '
                '
            Else
                dir_Current = Directory.GetCurrentDirectory()
                '
                MsgBox(dir_Current & "\STAT_WIN.INI", MsgBoxStyle.Critical, "Файл не найден !!!")
                Button_Start.Enabled = False
            End If
        End If
        '
        '
    End Sub

    '--------------------------------------------------------------------------------
    ' Функция  .. STAT_mail_FormClosing
    '--------------------------------------------------------------------------------
    ' Назначение  : Событие протекает непосредственно перед закрытием формы, 
    '               но после того как, форма позволяет отменить закрытие
    '
    ' Входные переменные  : sender - Событие протекает непосредственно перед закрытием формы
    '                       e - Параметры, которые изменяют поведенис приложения при событии
    ' 
    ' Выходные переменные : нет
    '--------------------------------------------------------------------------------
    Private Sub STAT_mail_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        '
        If Not IsNothing(o_NameSpace) Then
            ' Releasing the reference lets the namespace COM object be freed when the form closes.
            o_NameSpace = Nothing
        End If
    End Sub

    '--------------------------------------------------------------------------------
    ' Функция  .. Me_Text
    '--------------------------------------------------------------------------------
    ' Назначение  : Установка текста формы
    '
    ' Входные переменные  : o_Item - ссылка на письмо в ящике
    '
    ' Выходные переменные : тема письма
    '--------------------------------------------------------------------------------
    Private Function Me_Text(ByRef o_Item As Object) As String
        '
        Me_Text = "" & o_Item.Subject
        ' The subject is trimmed, and an empty result is replaced with a placeholder, so every
        ' mail node in the tree has visible text. The same text also becomes the form caption
        ' while the mail is processed.
        Me_Text = o_Item.Subject.Trim
        If Me_Text.Length = 0 Then
            Me_Text = "... нет темы !!!"
        End If
        Me.Text = Me_Text
        '
        Return Me_Text
        '
    End Function

    '--------------------------------------------------------------------------------
    ' Функция  .. F_s_YYMM
    '--------------------------------------------------------------------------------
    ' Назначение  : Подготовка строки по коду подразделения, форме и дате
    '
    ' Входные переменные  : o_Att - ссылка на вложение
    '                       s_Ext - расширение имени файла, если .TXT, то расширение задано
    '                       s_FFF_ - код формы
    ' Выходные переменные : Строка YYMM
    '--------------------------------------------------------------------------------
    Private Function F_s_YYMM(ByVal o_Att As Object, ByVal s_Ext As String, _
                              ByRef s_FFF_ As String) As String
        '
        Dim s_YYMM, s_FFF, s_Temp, s_File, s_File_TXT As String
        Dim a_InpTmp() As String
        Dim i As Integer
        Dim flag As Boolean = False

        ' Reads the period and form code from inside a text attachment. The attachment is saved to
        ' the TEMP directory, or to the current directory if none is configured. The first line
        ' containing "!" is taken, and its space-separated words give the result.
        s_File = o_Att.FileName.ToString.ToUpper
        s_Temp = F_Dir(STAT.g_A_CNF, "TEMP")
        s_YYMM = ""
        a_InpTmp = Nothing
        s_File_TXT = ""
        s_FFF = ""
        If s_Temp.Length = 0 Then
            s_Temp = Directory.GetCurrentDirectory
        End If
        '
        If s_File.Length > 4 _
        AndAlso (s_File.Substring(s_File.Length - 4) = ".TXT" Or s_Ext.Length = 0) Then
            ' Any failure while saving or reading is swallowed, which leaves s_FFF empty, so the
            ' function returns an empty string and s_FFF_ keeps whatever the caller passed in.
            Try
                ' Only the bare file name is kept, and any file left from an earlier run is
                ' deleted first, so SaveAsFile writes a fresh copy.
                s_File = s_Temp & "\" & Path.GetFileName(s_File)
                If File.Exists(s_File) Then
                    Try
                        File.Delete(s_File)
                    Catch ex As Exception
                        '
                    End Try
                End If
                o_Att.SaveAsFile(s_File)
                a_InpTmp = File.ReadAllLines(s_File)
                '
                If a_InpTmp.Length > 0 Then
                    For i = 0 To a_InpTmp.Length - 1
                        s_File_TXT = a_InpTmp(i)
                        ' Only the first line containing "!" is used; later marked lines are
                        ' ignored.
                        If s_File_TXT.IndexOf("!") >= 0 Then
                            s_FFF = a_InpTmp(i)
                            Exit For
                        End If
                    Next i
                End If
            Catch ex As Exception
                '
            End Try
            '
            s_FFF = s_FFF.Trim
            ' Example: the line "A ! 101 08 09 X" splits into six words. The third- and
            ' second-from-last words give s_YYMM "0809", and word index 2 gives s_FFF_ "101".
            ' Consecutive spaces produce empty words that still count toward the length.
            If s_FFF.Split(" "c).Length >= 3 Then
                a_InpTmp = s_FFF.Split(" "c)
                s_YYMM = a_InpTmp(a_InpTmp.Length - 3) & a_InpTmp(a_InpTmp.Length - 2)
                s_FFF_ = a_InpTmp(2)
            End If
            '
        End If
        '
        Return s_YYMM
        '
    End Function

    '--------------------------------------------------------------------------------
    ' Функция  .. V_Attachments
    '--------------------------------------------------------------------------------
    ' Назначение  : Обработка вложений письма
    '
    ' Входные переменные  : o_Node - ссылка на узел письма
    '                       o_Item - ссылка на письмо в ящике
    '
    ' Выходные переменные : ИСТИНА - ошибка при выполнении, иначе ЛОЖЬ
    '--------------------------------------------------------------------------------
    Private Function V_Attachments(ByRef o_Node As TreeNode, ByRef o_Item As Object) As Boolean
        '
        Dim flag, flag_Error As Boolean
        Dim i As Integer
        Dim o_Att As Object = Nothing
        Dim s_Att, s_Att_Z, s_Att_New As String
        Dim s_Code As String = ""
        Dim s_Form As String = ""
        Dim s_DDN, s_YYMM, s_YYMM_FFF_, s_YYMM_File As String
        '
        flag = False
        flag_Error = False
        s_Att_Z = ""
        '
        s_YYMM = Text_YYYY.Text.Substring(2, 2) & N_Char(Text_MM.Text)
        ' Outlook collections are 1-based. Every attachment name, of any type, is added to the
        ' list appended to the mail node text, but only Type 1 attachments (by-value files) are
        ' saved.
        For i = 1 To o_Item.Attachments.Count
            o_Att = o_Item.Attachments.Item(i)
            s_Att = o_Att.FileName.ToLower
            If i = 1 Then
                s_Att_Z = " (ФАЙЛЫ: " & s_Att
            Else
                s_Att_Z = s_Att_Z & ", " & s_Att
            End If
            If o_Att.Type = 1 Then
                ' Resetting here means a branch that cannot build a name leaves s_Att_New empty,
                ' and Node_Mod then does nothing for this attachment.
                s_Att_New = ""
                s_DDN = s_Att.ToUpper
                s_Code = F_Str(s_Att, "_", s_Form)
                ' A numeric first part before the underscore is treated as the unit code without a
                ' separate form code. File_New then adds an extension based on the original file
                ' type.
                If IsNumeric(s_Code) Then
                    '
                    '=================== Без указания кода формы
                    '
                    If s_Form.IndexOf("_") > 0 Then
                        '
                        ' Есть еще ПДС и год
                        '
                        s_Form = F_Str(s_Form, "_", s_YYMM)
                        ' The name is built only when the second part is exactly three digits and
                        ' the result from NN is numeric; otherwise the attachment is skipped.
                        If s_Form.Length = 3 And IsNumeric(s_Form) Then
                            s_YYMM = NN(s_YYMM, s_Att)
                            If IsNumeric(s_YYMM) Then
                                s_Att_New = s_Code & "_" & s_Form & "_" & s_YYMM
                            End If
                        Else
                            s_Att_New = ""
                        End If
                    Else
                        '
                        ' Есть только ПДС
                        '
                        s_Form = NN(s_Form, s_Att)
                        If s_Form.Length = 3 And IsNumeric(s_Form) Then
                            s_YYMM_FFF_ = ""
                            ' Passing ".TXT" means the attachment's contents are read only if its
                            ' name ends in .TXT. When a period is found there, it replaces s_YYMM,
                            ' and a form code found there also replaces s_Form.
                            s_YYMM_File = F_s_YYMM(o_Att, ".TXT", s_YYMM_FFF_)
                            If s_YYMM_File.Length > 0 Then
                                If s_YYMM_FFF_.Length > 0 Then
                                    s_Att_New = s_Code & "_" & s_YYMM_FFF_ & "_" & s_YYMM_File & ".TXT"
                                Else
                                    s_Att_New = s_Code & "_" & s_Form & "_" & s_YYMM_File & ".TXT"
                                End If
                            Else
                                s_Att_New = s_Code & "_" & s_Form & "_" & s_YYMM
                            End If
                        Else
                            s_Att_New = ""
                        End If
                    End If
                    ' File_New receives the upper-case original name. It may append .RAR, .ZIP,
                    ' .XLS or .TXT, or clear the name for any other extension. Names that already
                    ' end in .TXT are returned unchanged.
                    If s_Att_New.Length > 0 Then
                        File_New(s_DDN, s_Att_New)
                    End If
                Else
                    '
                    '=================== С указанием кода формы
                    '
                    s_Code = NN(s_Att, s_Form)
                    If s_Code.Length > 0 Then
                        s_Form = s_Form.Substring(1)
                        If IsNumeric(s_Form) Then
                            s_YYMM_FFF_ = ""
                            ' An empty extension makes F_s_YYMM read the attachment whatever its
                            ' name ends with, as long as the name is longer than four characters.
                            s_YYMM_File = F_s_YYMM(o_Att, "", s_YYMM_FFF_)
                            If s_YYMM_File.Length > 0 Then
                                ' A three-character form gives code_form_period. Any other length
                                ' keeps the form and inserts the form code found in the file as an
                                ' extra part, when one was found.
                                If s_Form.Length = 3 Then
                                    If s_YYMM_FFF_.Length > 0 Then
                                        s_Att_New = s_Code & "_" & s_YYMM_FFF_ & "_" & s_YYMM_File & ".TXT"
                                    Else
                                        s_Att_New = s_Code & "_" & s_Form & "_" & s_YYMM_File & ".TXT"
                                    End If
                                Else
                                    If s_YYMM_FFF_.Length > 0 Then
                                        s_Att_New = s_Code & "_" & s_Form & "_" & s_YYMM_FFF_ & "_" & s_YYMM_File & ".TXT"
                                    Else
                                        s_Att_New = s_Code & "_" & s_Form & "_" & s_YYMM_File & ".TXT"
                                    End If
                                End If
                            Else
                                ' If no period is found in the file, the name is just
                                ' code_form.TXT, with no period at all.
                                s_Att_New = s_Code & "_" & s_Form & ".TXT"
                            End If
                        Else
                            flag = True
                        End If
                    Else
                        flag = True
                    End If
                End If
                ' After one failed save, flag_Error stays True. Node_Mod is then not called for
                ' any later attachment of this mail, so those are neither saved nor listed.
                If flag_Error = True Then
                    flag = True
                Else
                    flag_Error = Node_Mod(o_Att, o_Node, s_DDN, s_Att_New)
                    If flag_Error = True Then
                        flag = True
                    End If
                End If
            End If
        Next i
        '
        s_Att_Z = s_Att_Z & ")"
        ' The list opened at the first attachment is closed here. For a mail with no attachments,
        ' s_Att_Z is still empty and only ")" is appended.
        o_Node.Text = o_Node.Text & s_Att_Z
        '
        Return flag
        '
    End Function

    '--------------------------------------------------------------------------------
    ' Функция  .. File_New
    '--------------------------------------------------------------------------------
    ' Назначение  : Новое имя файла для Мейл!!!
    '               
    '
    ' Входные переменные  : s_File - имя вложения
    '                       s_File_New - новое имя файла
    '
    ' Выходные переменные : ИСТИНА - ошибка при выполнении, иначе ЛОЖЬ
    '--------------------------------------------------------------------------------
    Private Function File_New(ByVal s_File As String, ByRef s_File_New As String) As Boolean
        '
        Dim flag As Boolean = False
        Dim s_ext As String
        '
        If s_File.IndexOf(".") > 0 Then
            ' The last four characters are taken as the extension. For example, "123_101.ZIP"
            ' gives ".ZIP", and a name with no dot after position 0 gets "". The check is
            ' case-sensitive, so the caller passes an upper-case name.
            s_ext = s_File.Substring(s_File.Length - 4)
        Else
            s_ext = ""
        End If
        '
        If s_ext = ".RAR" Then
            s_File_New = s_File_New & ".RAR"
        ElseIf s_ext = ".ZIP" Then
            s_File_New = s_File_New & ".ZIP"
        ElseIf s_ext = ".XLS" Then
            s_File_New = s_File_New & ".XLS"
        ElseIf s_ext.Length = 0 Then
            s_File_New = s_File_New & ".TXT"
        ElseIf s_ext <> ".TXT" Then
            ' Any other extension clears the new name, so Node_Mod skips the attachment. Whatever
            ' the extension, the return value is False.
            s_File_New = ""
        End If
        '
        Return flag
        '
    End Function

    '--------------------------------------------------------------------------------
    ' Функция  .. Node_Mod
    '--------------------------------------------------------------------------------
    ' Назначение  : Добавление узла в дерево при ошибке сохранения файла или его переименовании
    '               
    '
    ' Входные переменные  : o_Att - ссылка на вложение
    '                       s_File - старое имя
    '                       s_File_New - новое имя
    '                       o_Node - ссылка на узел
    '
    ' Выходные переменные : ИСТИНА - ошибка при выполнении, иначе ЛОЖЬ
    '--------------------------------------------------------------------------------
    Private Function Node_Mod(ByVal o_Att As Object, ByRef o_Node As TreeNode, ByVal s_File As String, _
                              ByVal s_File_New As String) As Boolean
        '
        Dim flag As Boolean = False
        Dim i As Integer
        Dim news As String
        Dim o_Node_Error As TreeNode
        '
        news = Now.ToString
        ' An empty new name means nothing is saved and no child node is added, and the result is
        ' False.
        If s_File_New.Length > 0 Then
            ' The current time is inserted before the extension, with ":" and "\" replaced, so
            ' repeated imports get distinct names. For example, "123_101_0809.TXT" becomes
            ' "123_101_0809 [ <time> ].TXT"; a name with no dot gets " [ <time> ].TXT" appended.
            news = news.Replace(":", "_")
            news = news.Replace("\", "_")
            i = s_File_New.LastIndexOf(".")
            If i >= 0 Then
                s_File_New = s_File_New.Substring(0, i) & " [ " & news & " ]." & s_File_New.Substring(i + 1)
            Else
                s_File_New = s_File_New & " [ " & news & " ].TXT"
            End If
            Try
                ' The full path of the target must start with g_Dir plus a separator; otherwise
                ' the IOException is raised and treated like a failed save. This keeps every
                ' written file directly under g_Dir.
                If Not Path.GetFullPath(g_Dir & "\" & s_File_New).StartsWith( _
                        Path.GetFullPath(g_Dir).TrimEnd("\"c, "/"c) & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) Then
                    Throw New IOException(s_File_New)
                End If
                o_Att.SaveAsFile(g_Dir & "\" & s_File_New)
            Catch ex As Exception
                MsgBox(s_File, MsgBoxStyle.Critical, "Ошибка при копировании в папку загрузки данных !!!")
                flag = True
            End Try
            ' The green node's text, " - cкопирован как " followed by the new name, is what
            ' Mail__LOAD parses later, so the two strings must stay identical character for
            ' character.
            If flag = True Then
                o_Node_Error = New TreeNode
                o_Node_Error.Text = s_File & " - ошибка копирования !!!"
                o_Node_Error.ForeColor = Color.Red
                o_Node.Nodes.Add(o_Node_Error)
            Else
                o_Node_Error = New TreeNode
                o_Node_Error.Text = s_File & " - cкопирован как " & s_File_New
                o_Node_Error.ForeColor = Color.Green
                o_Node.Nodes.Add(o_Node_Error)
            End If
        End If
        '
        Return flag
        '
    End Function

    '--------------------------------------------------------------------------------
    ' Функция  .. Button_Start_Click
    '--------------------------------------------------------------------------------
    ' Назначение  : Щелчек по старт обработки данных
    '
    ' Входные переменные  : 
    '
    ' Выходные переменные : нет
    '--------------------------------------------------------------------------------
    Private Sub Button_Start_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Start.Click
        '
        Dim flag, flag_Save As Boolean
        Dim a_Tmp() As String = Nothing
        Dim o_Item, o_ItemIN, o_ItemOUT, o_Items As Object
        Dim n_Count, i As Integer
        Dim s_Text As String
        Dim o_Node As TreeNode
        Dim s_File_SLOG As String
        '
        flag = False
        flag_Save = False
        o_Item = Nothing
        o_ItemIN = Nothing
        o_ItemOUT = Nothing
        ' The log file name is fetched before either pass; the same name goes to every Mail__LOAD
        ' call and to View_File_SLOG at the end.
        s_File_SLOG = F_File_SLOG()
        Tree_View.Nodes.Clear()
        '
        o_ItemIN = o_NameSpace.GetDefaultFolder(6) ' входящие
        o_ItemOUT = o_NameSpace.GetDefaultFolder(3) ' удаленные
        '
        n_Count = o_ItemIN.Items.Count
        '
        Progress_Bar.Minimum = 0
        Progress_Bar.Maximum = n_Count
        o_Items = o_ItemIN.Items
        '
        For i = 1 To n_Count Step 1
            '
            o_Item = o_Items.Item(i)
            s_Text = Me_Text(o_Item)
            o_Node = New TreeNode
            o_Node.Text = s_Text
            Tree_View.Nodes.Add(o_Node)
            If o_Item.Attachments.Count > 0 Then
                flag = V_Attachments(o_Node, o_Item)
                If flag = True Then
                    o_Node.ForeColor = Color.Red
                Else
                    o_Node.ForeColor = Color.Green
                    ' The mail object is stored on the node only when every saved attachment
                    ' succeeded, and the second pass uses the Tag to choose which mails to
                    ' process.
                    o_Node.Tag = o_Item
                End If
            End If
            '
            Progress_Bar.Value = i
        Next i
        Progress_Bar.Value = 0
        Tree_View.ExpandAll()
        Tree_View.Refresh()
        '
        '
        n_Count = Tree_View.Nodes.Count
        Progress_Bar.Minimum = 0
        Progress_Bar.Maximum = n_Count
        ' Loading into the data store and showing the log happen only if either MAIL_LOAD or
        ' MAIL_OUT is present for STAT_WIN in the configuration.
        If In_A_Cnf(STAT.g_A_CNF, "MAIL_LOAD", "STAT_WIN") = True _
        Or In_A_Cnf(STAT.g_A_CNF, "MAIL_OUT", "STAT_WIN") = True Then
            flag_Save = True
        End If
        '
        For i = 0 To n_Count - 1
            o_Node = Tree_View.Nodes.Item(i)
            s_Text = o_Node.Text
            Me.Text = s_Text
            ' A mail needs both an error-free Tag and at least one child node. Mails without
            ' attachments, or with only non-file attachments, stay in the Inbox.
            If o_Node.Nodes.Count > 0 And Not IsNothing(o_Node.Tag) Then
                o_Item = o_Node.Tag
                '
                If flag_Save = True Then
                    Mail__LOAD(o_Item, o_Node, s_File_SLOG)
                End If
                Try
                    ' The mail is moved after the optional loading and even when loading reports
                    ' problems. Only a failed Move leaves it in the Inbox.
                    o_Item.Move(o_ItemOUT)
                    o_Node.Text = "УДАЛЕН !!! " & o_Node.Text
                    o_Node.ForeColor = Color.Green
                Catch ex As Exception
                    MsgBox(o_Item.Subject, MsgBoxStyle.Critical, "Ошибка при переносе сообщения в папку УДАЛЕННЫЕ !!!")
                    o_Node.Text = "Ошибка при удалении !!! " & o_Node.Text
                    o_Node.ForeColor = Color.Red
                End Try
            End If
            Progress_Bar.Value = i
        Next i
        Progress_Bar.Value = 0
        Tree_View.Refresh()
        '
        If flag_Save = True Then
            View_File_SLOG(s_File_SLOG)
        End If
        '
    End Sub

    '--------------------------------------------------------------------------------
    ' Функция  .. Mail__LOAD
    '--------------------------------------------------------------------------------
    ' Назначение  : Сохранение из почты
    '
    ' Входные переменные  : o_Mail_Item - ссылка на письмо
    '                       o_Node - ссылка на каталог в Trea_View
    '                       s_File_SLOG - файл протокола
    ' Выходные переменные : True - ошибка, иначе false
    '--------------------------------------------------------------------------------
    Private Function Mail__LOAD(ByVal o_Mail_Item As Object, ByRef o_Node As TreeNode, _
                                ByVal s_File_SLOG As String) As Boolean

        Dim flag As Boolean = False
        Dim i As Integer
        Dim o_Node_File As TreeNode
        Dim ss, s_File_New, s_Ext, s_FilePath, s_Mail As String
        '
        s_Mail = o_Mail_Item.SenderEmailAddress
        For i = 0 To o_Node.Nodes.Count - 1
            o_Node_File = o_Node.Nodes.Item(i)
            ss = o_Node_File.Text
            s_File_New = ""
            ' The text after the " - cкопирован как " marker is the saved name, including the
            ' timestamp suffix added by Node_Mod.
            ss = F_Str(ss, " - cкопирован как ", s_File_New)
            '
            ' Существует ли такой файл !!!
            '
            If s_File_New.Length > 0 Then
                ' Files whose unit, form or date do not pass Is_TRUE_PAR are not loaded or
                ' archived; the reason is prefixed to the child node's text.
                If Is_TRUE_PAR(s_File_New, o_Node_File) = True Then
                    s_Ext = s_File_New.Substring(s_File_New.LastIndexOf(".") + 1).ToUpper
                    s_FilePath = F_Dir(STAT.g_A_CNF, "IMPORT") & "\" & s_File_New
                    '
                    ' XLS файлы
                    '
                    If s_Ext = "XLS" Then
                        ' The extension is compared in upper case. Only XLS and TXT files go to a
                        ' loader, but the archive step below runs for any validated file.
                        Stat_LoadDD.XLS_Load(s_Mail, s_FilePath, a_Form, STAT.g_A_CNF, STAT.g_Excel, s_File_SLOG)
                        '
                        ' TXT файлы
                        '
                    ElseIf s_Ext = "TXT" Then
                        Stat_LoadDD.TXT_Load(s_Mail, s_FilePath, a_Form, STAT.g_A_CNF, o_Node_File, s_File_SLOG)
                    End If
                    ' flag becomes True as soon as XLS_Archive reports an error, and after that no
                    ' later file of this mail is archived. The caller does not read the return
                    ' value.
                    If flag = False Then
                        Stat_LoadDD.Check_Box.Checked = True
                        flag = Stat_LoadDD.XLS_Archive(s_FilePath, STAT.g_A_CNF, o_Node_File)
                    End If
                End If
            End If
        Next i
        '
        Return flag
        '
    End Function

    '--------------------------------------------------------------------------------
    ' Функция  .. Is_TRUE_PAR
    '--------------------------------------------------------------------------------
    ' Назначение  : Проверка кода подразделения, кода формы, даты 
    '
    ' Входные переменные  : ss - строка ДДМММ.FFF_YYMM_II
    '                       o_Node - ссылка на каталог в Trea_View 
    '
    '
    ' Выходные переменные : True - без ошибок, false - ошибка
    '--------------------------------------------------------------------------------
    Private Function Is_TRUE_PAR(ByVal ss As String, ByRef o_Node As TreeNode) As Boolean
        '
        Dim flag As Boolean = False
        Dim i As Integer
        Dim ss_ddmmm As String
        Dim ss_FFF, ss_YR, ss_MM, ss_Spase As String
        Dim s_YYMM As String = ""
        '
        ss_Spase = ""
        ' Checks a saved name shaped like unit_form_YYMM... step by step. The first failing check
        ' prefixes a specific error to the node text. The result is True when every check passes.
        i = ss.IndexOf("_")
        If i >= 0 Then
            ss_ddmmm = F_Str(ss, "_", ss_Spase)
            ' The unit part is accepted when A_Scan returns zero or more for it against
            ' STAT.g_A_Reg; the same test is applied below to the form part against STAT.g_A_Form.
            If A_Scan(STAT.g_A_Reg, ss_ddmmm) >= 0 Then
                ss_ddmmm = Val(ss_ddmmm)
                i = ss_Spase.IndexOf("_")
                ss = ss_Spase
                ss_FFF = F_Str(ss, "_", ss_Spase)
                ss_FFF = ss_FFF.Trim
                If A_Scan(STAT.g_A_Form, ss_FFF) >= 0 Then
                    ' The first four characters of the rest give the date. For example, "0809 [
                    ' ... ].TXT" gives year "2008" and month "09", which must equal Text_YYYY and
                    ' the N_Char form of Text_MM.
                    ss_Spase = Mid(ss_Spase, 1, 4)
                    ss_YR = "20" & ss_Spase.Substring(0, 2)
                    ss_MM = ss_Spase.Substring(2, 2)
                    If IsNumeric(ss_MM) And IsNumeric(Text_MM.Text) Then
                        s_YYMM = N_Char(Text_MM.Text)
                        If ss_YR = Text_YYYY.Text And ss_MM = s_YYMM Then
                            '
                            ' Нет ошибки
                            '
                        Else
                            o_Node.Text = "ОШИБКА !!! Недопустимое значение даты !!! " _
                                        & o_Node.Text
                            flag = True
                        End If
                    Else
                        o_Node.Text = "ОШИБКА !!! Недопустимое значение даты !!! " _
                                    & o_Node.Text
                        flag = True
                    End If
                Else
                    o_Node.Text = "ОШИБКА !!! Недопустимое значение кода формы !!! " _
                                & o_Node.Text
                    flag = True
                End If
            Else
                o_Node.Text = "ОШИБКА !!! Недопустимое значение кода региона !!! " _
                            & o_Node.Text
                flag = True
            End If
        Else
            o_Node.Text = "ОШИБКА !!! Не выделен код подразделения !!! " & o_Node.Text
            flag = True
        End If
        '
        Return Not flag
        '
    End Function

    Private Function F_() As Boolean
        ' Always returns False.
        Dim flag As Boolean = False

        Return flag
    End Function
End Class
