' Scans the import folder for the reporting period, groups the files found into a tree by form
' code, and also holds helpers that build, check and write report data files. On Load, the
' configuration and the year and month fields of the main STAT form drive the scan. Each file name
' is split into a department code, a three-digit form code and a four-character period. Valid
' files become child nodes under their form, and each rejected file is passed to TreeView_Err with
' a message. File nodes keep the full path in Tag, which Load_NodeAll and the double-click handler
' rely on, and Write_DD_All and XLS_Write_DD put their output under DAT_<period>.<form> folders.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Stat_LoadDD
    Inherits System.Windows.Forms.Form

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Root nodes are forms and their children are files, each file node with its full path in Tag;
    ''' Load refills the tree from scratch every time the form loads.
    ''' </summary>
    Friend WithEvents Tree_View As System.Windows.Forms.TreeView
    Friend WithEvents Progress_Bar As System.Windows.Forms.ProgressBar
    Friend WithEvents Check_Box As System.Windows.Forms.CheckBox
    Friend WithEvents Button1 As System.Windows.Forms.Button

    ''' <summary>
    ''' Глобальный список выбраных форм
    ''' объявляется в Stat_LoadDD
    ''' заполняется в F_A_Form_Log класса Stat_Log
    ''' </summary>
    Public g_a_Form() As Object
    Public a_Equal() As Object = Nothing
    Public a_Equal_I() As String = Nothing
    Public g_File As String
    Public a_NotNum() As String = Nothing
    ''' <summary>
    ''' Load sets this to True when the STAT_WIN section of the configuration contains XLS_VALUE;
    ''' Load never sets it back to False.
    ''' </summary>
    Private b_Value As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes the base Dispose run even if disposing the component container throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Tree_View = New System.Windows.Forms.TreeView()
        Me.Progress_Bar = New System.Windows.Forms.ProgressBar()
        Me.Check_Box = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Tree_View
        '
        Me.Tree_View.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Tree_View.Location = New System.Drawing.Point(0, 31)
        Me.Tree_View.Name = "Tree_View"
        Me.Tree_View.Size = New System.Drawing.Size(655, 352)
        Me.Tree_View.TabIndex = 0
        '
        'Progress_Bar
        '
        Me.Progress_Bar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Progress_Bar.Location = New System.Drawing.Point(0, 384)
        Me.Progress_Bar.Name = "Progress_Bar"
        Me.Progress_Bar.Size = New System.Drawing.Size(655, 9)
        Me.Progress_Bar.TabIndex = 1
        '
        'Check_Box
        '
        Me.Check_Box.AutoSize = True
        Me.Check_Box.Location = New System.Drawing.Point(8, 12)
        Me.Check_Box.Name = "Check_Box"
        Me.Check_Box.Size = New System.Drawing.Size(135, 17)
        Me.Check_Box.TabIndex = 2
        Me.Check_Box.Text = "Переместить в архив"
        Me.Check_Box.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(149, 6)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(84, 23)
        Me.Button1.TabIndex = 3
        Me.Button1.Text = "Переместить"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Stat_LoadDD
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(655, 400)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Check_Box)
        Me.Controls.Add(Me.Progress_Bar)
        Me.Controls.Add(Me.Tree_View)
        Me.Name = "Stat_LoadDD"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Загрузка документов для заданного отчетного периода."
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    ''' <summary>
    ''' Only the exact extension "XLS" is handed off to F_Tree_Podr; any other extension is parsed
    ''' here. If the folder holds no matching files, the tree stays empty and the archive checkbox
    ''' keeps its designer state.
    ''' </summary>
    Private Sub STAT_LoadDD_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ''' <summary>
        ''' процедура отображения в дереве структуры папок subdir и файлов по соответствующей маске
        ''' выбор подразделение из m_Podr_View формируется в A_AddOO
        '''                      форма из m_Form_View формируется в F_A_Form_Log
        '''                      файл не обрабатываеться (будет доопределено)
        ''' </summary>
        ''' <remarks></remarks>
        Dim a_Files_Podr() As String
        Dim a_Strings_File_Podr() As String = Nothing
        Dim a_Files_Form() As Object = Nothing
        Dim a_Files_Form_1() As String = Nothing
        Dim oaPodr As Object() = Nothing

        Dim a_Podr() As Object = Nothing
        Dim s_Cod As String = ""
        Dim s_Cod_Podr As String = ""
        Dim s_Cod_Form As String = ""
        Dim s_Cod_Form_2 As String
        Dim s_Txt_Form As String
        Dim s_Node_Form As System.Windows.Forms.TreeNode = Nothing
        Dim s_Name As String
        Dim s_Name_Form As String
        Dim s_Name_File As String
        Dim s_Dir As String
        Dim s_JJMM As String
        Dim s_Ext As String
        Dim a_String_File() As String
        Dim s_String_File As String
        Dim i, j As Integer
        '--
        If STAT_Cod.In_A_Cnf(STAT.g_A_CNF, "XLS_VALUE", "STAT_WIN") = True Then
            b_Value = True
        End If

        Me.Tree_View.Nodes.Clear()

        '-- формируем глобальный массив форм номер и название
        '--------------------------------------------------------------------------------------------------------------------------------------
        g_a_Form = Nothing
        ' g_a_Form is reset to Nothing first, so F_A_Form_Log fills it through its ByRef argument
        ' from an empty start.
        Stat_Log.F_A_Form_Log(g_a_Form, STAT.g_A_CNF)

        '-- отчетный период
        '----------------------------------------------------------------------------------
        s_JJMM = STAT.Text_YYYY.Text.Substring(2, 2) & STAT_Cod.N_Char(STAT.Text_MM.Text)

        '-- входной директорий
        '----------------------------------------------------------------------------------------------------------
        s_Dir = STAT_Cod.F_Dir(STAT.g_A_CNF, "IMPORT")
        ' The window title shows the scanned folder; Load_NodeAll relies on the title to show
        ' progress and restores it afterwards.
        Me.Text = s_Dir

        '-- маска выбора файлов
        '----------------------------------------------------------------------------------------------------------
        s_Ext = STAT.g_Ext

        ' The comparison is case-sensitive, so "xls" takes the file-scanning branch with the mask
        ' "*xls".
        If s_Ext = "XLS" Then
            s_Ext = ".XLS"

            '-- ищем директории подразделения
            '----------------------------------------------------------------------------------------------------------
            Call F_Tree_Podr(s_Dir, s_Ext.ToUpper, s_JJMM)
        Else

            '-- ищем файлы
            '----------------------------------------------------------------------------------------------------------
            a_Files_Podr = IO.Directory.GetFiles(s_Dir, "*" & s_Ext)

            ' With no matching files nothing below runs, so the tree stays cleared.
            If a_Files_Podr.Length > 0 Then

                '-- формируем список подразделений
                '--------------------------------------------------------------------------------------------------------------------------------------
                a_Strings_File_Podr = STAT.g_A_CNF(0)(1)
                ' Walks the first configuration list and stops at the first entry whose code
                ' before "-" is numeric; s_Cod_Podr keeps that entry's text as returned by F_Str.
                For i = 0 To a_Strings_File_Podr.GetUpperBound(0)
                    s_Cod_Podr = a_Strings_File_Podr(i)
                    s_Cod = STAT_Cod.F_Str(s_Cod_Podr, "-", s_Cod_Podr).ToString.Trim
                    If s_Cod.Length > 0 Then
                        If IsNumeric(s_Cod) = True Then
                            Exit For
                        End If
                    End If
                Next i

                ' A non-empty code becomes the single pair (code, text) in a_Podr, so only that
                ' department is accepted; an empty code falls back to the whole g_A_Reg list.
                If s_Cod.Length > 0 Then
                    oaPodr = New Object(1) {}
                    oaPodr(0) = s_Cod
                    oaPodr(1) = s_Cod_Podr
                    Call STAT_Cod.A_AddOO(a_Podr, oaPodr)
                Else
                    a_Podr = STAT.g_A_Reg
                End If

                Me.Tree_View.Nodes.Clear()

                a_Files_Form_1 = Nothing
                a_Files_Form = Nothing
                '-- цикл для дирректории подразделения
                '------------------------------------------------------------------------------------------------------------------------------
                For i = 0 To a_Files_Podr.GetUpperBound(0)
                    s_Name = a_Files_Podr(i)
                    ' Keeps only the file name after the last "\" or "/", so the folder path does
                    ' not take part in parsing.
                    s_Name_Form = s_Name.Substring(s_Name.LastIndexOfAny("\/".ToCharArray) + 1)
                    s_Name_File = s_Name_Form
                    '-- ищем Код подразделения
                    s_Cod = STAT_Cod.F_Str(s_Name_Form, "_", s_Name_Form).ToString.Trim
                    ' The first "_"-separated field of the name must be a numeric department code;
                    ' every failing file is still shown, as an error node.
                    If s_Cod.Length = 0 Then
                        '-- ОШИБКА: Код подразделения не выделен !!!
                        s_String_File = "!!! Не выделен код подразделения !!! " & s_Name_File
                        Call TreeView_Err(s_String_File, a_Files_Podr(i), True)
                    Else
                        If IsNumeric(s_Cod) = True Then
                            ' Val normalises the code before the lookup, e.g. "007" becomes "7",
                            ' so leading zeros in file names do not stop a match.
                            s_Cod = Val(s_Cod)
                            ' A_Scan returns -1 when the code is not among the departments
                            ' collected above; otherwise a_Podr(j)(1) supplies the department text
                            ' shown in the tree.
                            j = STAT_Cod.A_Scan(a_Podr, s_Cod)
                            If j = -1 Then
                                '-- ОШИБКА: Не определен в списке CNF !!!
                                s_String_File = "!!! Недопустимое значение кода подразделения !!! " & s_Name_File
                                Call TreeView_Err(s_String_File, a_Files_Podr(i), True)
                            Else
                                '-- ищем Код подразделения
                                s_Cod_Podr = a_Podr(j)(1)

                                '-- код формы
                                s_Cod_Form = STAT_Cod.F_Str(s_Name_Form, "_", s_Name_Form).ToString.Trim
                                ' The next "_"-separated field is taken as the form code and must
                                ' be exactly three characters long and numeric.
                                If s_Cod_Form.Length <> 3 Then
                                    '-- ОШИБКА: Код не полный !!!
                                    s_String_File = "!!! Не выделен код подразделения, код формы и отчетный период !!! " & s_Name_File
                                    Call TreeView_Err(s_String_File, a_Files_Podr(i), True)
                                Else
                                    If IsNumeric(s_Cod_Form) = True Then
                                        '--отчетн период
                                        s_Cod_Form_2 = s_Name_Form.Substring(0, 4)
                                        ' The first four characters left in the name must be
                                        ' numeric and equal s_JJMM: the third and fourth
                                        ' characters of the year field (e.g. "2024" gives "24")
                                        ' followed by N_Char of the month field.
                                        If IsNumeric(s_Cod_Form_2) = True Then
                                            '--проверка на совпадение
                                            If s_JJMM = s_Cod_Form_2 Then
                                                ' Each accepted file is stored as (form code,
                                                ' department text, full path), the layout
                                                ' TreeView_Add reads by index.
                                                a_String_File = Nothing
                                                Call STAT_Cod.A_AddS(a_String_File, s_Cod_Form)
                                                Call STAT_Cod.A_AddS(a_String_File, s_Cod_Podr)
                                                Call STAT_Cod.A_AddS(a_String_File, a_Files_Podr(i))
                                                Call STAT_Cod.A_AddOO(a_Files_Form, a_String_File)

                                                ' a_Files_Form_1 collects each form code once, so
                                                ' each form gets one root node however many
                                                ' departments sent it.
                                                If STAT_Cod.A_ScanS(a_Files_Form_1, s_Cod_Form) = -1 Then
                                                    Call STAT_Cod.A_AddS(a_Files_Form_1, s_Cod_Form)
                                                End If

                                            Else
                                                '-- ОШИБКА: отчетный период не совпадает !!!
                                                s_String_File = "!!! Недопустимое значение отчетного периода !!! " & s_Name_File
                                                ' A period mismatch is the only rejection passed
                                                ' False as the last argument; every other error
                                                ' passes True.
                                                Call TreeView_Err(s_String_File, a_Files_Podr(i), False)
                                            End If
                                        Else
                                            '-- ОШИБКА: отчетный период не выделен !!!
                                            s_String_File = "!!! Не выделен отчетный период !!! " & s_Name_File
                                            Call TreeView_Err(s_String_File, a_Files_Podr(i), True)
                                        End If
                                    Else
                                        '-- ОШИБКА: код формы не выделен !!!
                                        s_String_File = "!!! Не выделен код формы !!! " & s_Name_File
                                        Call TreeView_Err(s_String_File, a_Files_Podr(i), True)
                                    End If
                                End If
                            End If
                        Else
                            '-- ОШИБКА: Код подразделения не выделен !!!
                            s_String_File = "!!! Не выделен код подразделения !!! " & s_Name_File
                            Call TreeView_Err(s_String_File, a_Files_Podr(i), True)
                        End If
                    End If
                Next i

                ' a_Files_Form_1 gets an entry whenever a_Files_Form does, so its loop is safe
                ' here; the whole tree is sorted once it is built.
                If IsNothing(a_Files_Form) = False Then
                    '-- фиксируем найденные формы
                    '----------------------------------------------------------------------------------------------------------
                    For i = 0 To a_Files_Form_1.GetUpperBound(0)
                        s_Cod_Form = a_Files_Form_1(i)

                        '-- ищем номер формы
                        '----------------------------------------------------------------------------------------------------------
                        j = STAT_Cod.A_Scan1(STAT.g_A_Form, s_Cod_Form)
                        s_Txt_Form = s_Cod_Form
                        ' A code that is not found in g_A_Form still gets a node, showing just the
                        ' three digits.
                        If j >= 0 Then
                            s_Txt_Form = s_Txt_Form & " - " & STAT.g_A_Form(j)(STAT.i_FORM_NAME)
                        End If

                        '-- определяем элемент формы 
                        s_Node_Form = New System.Windows.Forms.TreeNode
                        s_Node_Form.Text = s_Txt_Form
                        ' Form nodes carry their display text in Tag, while file nodes carry a
                        ' path, so code reading Tag must tell the two levels apart.
                        s_Node_Form.Tag = s_Txt_Form
                        Me.Tree_View.Nodes.Add(s_Node_Form)

                        '-- дополняем элементы подразделениями
                        For j = 0 To a_Files_Form.GetUpperBound(0)
                            If (s_Cod_Form = a_Files_Form(j)(0)) Then
                                Call TreeView_Add(s_Node_Form, a_Files_Form(j))
                            End If
                        Next j
                    Next i

                    '-- сортировка дерева
                    '----------------------------------------------------------------------------------------------------------
                    Me.Tree_View.Sort()

                End If

                ' Or evaluates both lookups; either the English or the Russian key in STAT_WIN
                ' ticks the archive checkbox.
                If STAT_Cod.In_A_Cnf(STAT.g_A_CNF, "ARCHIVE", "STAT_WIN") Or _
                    STAT_Cod.In_A_Cnf(STAT.g_A_CNF, "АРХИВ", "STAT_WIN") Then
                    Me.Check_Box.Checked = True
                Else
                    Me.Check_Box.Checked = False
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Loads every file under one form node in turn, all writing to one shared SLOG file that is
    ''' opened for viewing once the loop ends.
    ''' </summary>
    Private Function Load_NodeAll(ByVal a_Form() As Object, ByRef o_Node As System.Windows.Forms.TreeNode) As Boolean
        Dim b_Err As Boolean
        Dim o_Node_File As System.Windows.Forms.TreeNode
        ' The SLOG file name is obtained once, so the messages from every file in the loop collect
        ' in a single log.
        Dim s_File_SLOG As String = STAT_Cod.F_File_SLOG()
        Dim s_Text As String = Me.Text

        For Each o_Node_File In o_Node.Nodes
            ' The title shows the node being loaded as a progress indicator; the original title is
            ' saved above and restored after the loop.
            Me.Text = o_Node_File.Text
            Call Load_Node(a_Form, o_Node_File, s_File_SLOG)
        Next

        o_Node.Expand()
        Me.Text = s_Text
        Call STAT_Cod.View_File_SLOG(s_File_SLOG)
        Return b_Err
    End Function

    ''' <summary>
    ''' Adds one file node under a form node, labelled "department - file name", using the record
    ''' layout (form code, department text, full path).
    ''' </summary>
    Private Function TreeView_Add(ByRef o_Node As System.Windows.Forms.TreeNode, ByVal aa() As String) As Boolean
        Dim b_Err As Boolean
        Dim o_Node_Podr As New System.Windows.Forms.TreeNode
        Dim s_Name As String
        Dim s_File As String = aa(2)

        s_Name = s_File.Substring(s_File.LastIndexOfAny("\/".ToCharArray) + 1)
        o_Node_Podr.Text = aa(1) & " - " & s_Name
        ' The full path in Tag is what later loading uses to open the file; the visible text alone
        ' has no folder.
        o_Node_Podr.Tag = aa(2)
        o_Node.Nodes.Add(o_Node_Podr)
        Return b_Err
    End Function

    ''' <summary>
    ''' Double-clicking any node delegates to Load_File.
    ''' </summary>
    Private Sub Tree_View_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tree_View.DoubleClick
        Call Load_File()
    End Sub

    ''' <summary>
    ''' Writes each page of a_DD as its own text file &lt;Cod&gt;.&lt;Nom&gt;, where Nom is N_Char
    ''' of the 1-based page number, into DAT_&lt;YYMM&gt;.&lt;FFF&gt; under g_Dir_Dat. Returns True
    ''' if any write fails.
    ''' </summary>
    Private Function Write_DD_All(ByVal a_DD() As Object, ByVal s_FFF As String, ByVal s_YYMM As String, ByVal s_Cod As String) As Boolean
        Dim a_Page() As Object
        Dim a_Row() As Object
        Dim b_Err As Boolean
        Dim i, j, k As Integer
        Dim s_Dir, s_File, s_Nom, s_Txt, s_Line As String

        For i = 0 To a_DD.GetUpperBound(0)
            a_Page = a_DD(i)
            s_Nom = STAT_Cod.N_Char(i + 1)
            ' The header packs form, page, period and code, e.g. FFF "123", YYMM "2403" and Cod
            ' "5" give "! 0000 123 <Nom> 24 03 5".
            s_Txt = "! 0000 " & s_FFF & " " & s_Nom & " " & s_YYMM.Substring(0, 2) & " " & s_YYMM.Substring(s_YYMM.Length - 2, 2) & " " & s_Cod & vbCrLf
            For j = 0 To a_Page.GetUpperBound(0)
                a_Row = a_Page(j)
                ' Each row line starts with its 1-based row number followed by the cells separated
                ' by single spaces.
                s_Line = CStr(j + 1)
                For k = 0 To a_Row.GetUpperBound(0)
                    s_Line = s_Line & " " & a_Row(k)
                Next k
                s_Txt = s_Txt & s_Line & vbCrLf
            Next j

            ' Every page goes to the same folder; the existence check repeats on each pass, so
            ' creation is only attempted while the folder is missing.
            s_Dir = STAT.g_Dir_Dat & "\DAT_" & s_YYMM & "." & s_FFF
            If Not IO.Directory.Exists(s_Dir) Then
                Try
                    IO.Directory.CreateDirectory(s_Dir)
                Catch ex As Exception
                    MsgBox("Ошибка при создании директория !!!", MsgBoxStyle.Critical, s_Dir)
                    b_Err = True
                    Exit For
                End Try
            End If

            s_File = s_Dir & "\" & s_Cod & "." & s_Nom
            Try
                ' The data being replaced go to ARCHIVE first: this file is only the interim copy the
                ' logic control reads, and XLS_V_DD removes it before XLS_Write_DD writes the marked one.
                If IO.File.Exists(s_File) Then IO.Directory.CreateDirectory(s_Dir & "\ARCHIVE") : IO.File.Move(s_File, s_Dir & "\ARCHIVE\" & s_Cod & "." & s_Nom & " - " & Now.ToString.Replace(":", "_"))
                ' Encoding.Default writes in the system's ANSI code page on .NET Framework, so
                ' readers of these files must decode with the same code page.
                IO.File.WriteAllText(s_File, s_Txt, System.Text.Encoding.Default)
            Catch ex As Exception
                MsgBox("Ошибка записи данных в файл !!!", MsgBoxStyle.Critical, s_File)
                b_Err = True
                Exit For
            End Try
        Next i

        ' After a failure, every <Cod>.<Nom> file for all pages of a_DD is deleted, including
        ' pages the loop never reached; archived copies are kept.
        If b_Err Then
            For i = 0 To a_DD.GetUpperBound(0)
                s_Nom = STAT_Cod.N_Char(i + 1)
                s_File = STAT.g_Dir_Dat & "\DAT_" & s_YYMM & "." & s_FFF & "\" & s_Cod & "." & s_Nom
                If IO.File.Exists(s_File) Then
                    Try
                        IO.File.Delete(s_File)
                    Catch ex As Exception
                        ' The first file that cannot be deleted ends the cleanup, so later pages
                        ' may remain on disk.
                        Exit For
                    End Try
                End If
            Next i
        End If

        Return b_Err
    End Function

    ''' <summary>
    ''' For each text in a_Txt that starts with "//", runs Podst_S once for every line starting with
    ''' "S", then once for every line starting with "G". The first error from Podst_S stops all
    ''' processing and is returned.
    ''' </summary>
    Private Function Podst_SG(ByRef a_Txt() As String) As Boolean
        Dim a_Str() As String
        Dim b_Err As Boolean
        Dim i, k As Integer
        Dim s_Txt, s_Str As String

        For i = 0 To a_Txt.GetUpperBound(0)
            s_Txt = a_Txt(i)
            If s_Txt.StartsWith("//") Then
                a_Str = Nothing
                Call STAT_Cod.Txt_Split(a_Str, s_Txt, vbCrLf)
                For k = 0 To a_Str.GetUpperBound(0)
                    s_Str = a_Str(k)
                    If s_Str.Length > 0 AndAlso s_Str.Substring(0, 1) = "S" Then
                        b_Err = Podst_S(a_Txt, i, a_Str, "S")
                        If b_Err Then
                            Exit For
                        End If
                    End If
                Next k
                If b_Err Then
                    Exit For
                End If

                ' The text is read again from a_Txt(i) so the G pass sees whatever the S pass left
                ' there through the ByRef array.
                s_Txt = a_Txt(i)
                a_Str = Nothing
                Call STAT_Cod.Txt_Split(a_Str, s_Txt, vbCrLf)
                For k = 0 To a_Str.GetUpperBound(0)
                    s_Str = a_Str(k)
                    If s_Str.Length > 0 AndAlso s_Str.Substring(0, 1) = "G" Then
                        b_Err = Podst_S(a_Txt, i, a_Str, "G")
                        If b_Err Then
                            Exit For
                        End If
                    End If
                Next k
                If b_Err Then
                    Exit For
                End If
            End If
        Next i

        Return b_Err
    End Function

    ''' <summary>
    ''' Inserts ss at index i_Poz and shifts later items up one, e.g. ("a","b") with i_Poz 1 gives
    ''' ("a",ss,"b"). i_Poz must be zero or more.
    ''' </summary>
    Public Function A_Ins(ByRef aa() As String, ByVal ss As String, ByVal i_Poz As Integer) As Boolean
        Dim b_Err As Boolean
        Dim i As Integer

        ' An array that is Nothing becomes one slot, which is filled only when i_Poz is 0.
        If IsNothing(aa) Then
            ReDim aa(0)
        ElseIf i_Poz <= aa.GetUpperBound(0) Then
            ReDim Preserve aa(aa.GetUpperBound(0) + 1)
            For i = aa.GetUpperBound(0) To i_Poz + 1 Step -1
                aa(i) = aa(i - 1)
            Next i
        End If

        ' An index past the end changes nothing, e.g. ("a","b") with i_Poz 2 stays ("a","b"); the
        ' item is not appended.
        If i_Poz <= aa.GetUpperBound(0) Then
            aa(i_Poz) = ss
        End If

        Return b_Err
    End Function

    ''' <summary>
    ''' Collects the conversion files for form FFF from the folder
    ''' &lt;s_Dir_Form&gt;\&lt;YYYY&gt;_&lt;MM&gt;.&lt;FFF&gt;, trying the pattern FFF_CNV.* first
    ''' and then FFF*.CNV.
    ''' </summary>
    Public Function F_A_FilesCnv(ByRef a_Files() As String, ByVal s_Dir_Form As String, ByVal a_Cnf() As Object, ByVal s_FFF As String, ByVal s_BasePer As String) As Boolean
        Dim b_Err As Boolean
        Dim s_Dir As String

        ' s_BasePer gives its first four and its last two characters, e.g. "202403" gives
        ' "2024_03"; a missing folder makes Directory.GetFiles throw DirectoryNotFoundException.
        s_Dir = s_Dir_Form & "\" & s_BasePer.Substring(0, 4) & "_" & s_BasePer.Substring(s_BasePer.Length - 2, 2) & "." & s_FFF
        a_Files = IO.Directory.GetFiles(s_Dir, s_FFF & "_CNV.*")
        ' The result is True only when the files came from the second pattern; when neither
        ' pattern matches, a message is shown, a_Files is empty and the result stays False.
        If a_Files.Length = 0 Then
            a_Files = IO.Directory.GetFiles(s_Dir, s_FFF & "*.CNV")
            If a_Files.Length = 0 Then
                MsgBox("Нет файлов " & s_FFF & "_CNV.* !!!", MsgBoxStyle.Critical, s_Dir)
            Else
                b_Err = True
            End If
        End If

        Return b_Err
    End Function

    ''' <summary>
    ''' Builds a_Cnv by passing each conversion file to XLS_A_Cnv in turn, stopping at the first
    ''' file that reports an error.
    ''' </summary>
    Public Function F_A_Cnv(ByRef a_Files() As String, ByRef a_Cnv() As Object, ByVal b_New As Boolean) As Boolean
        ' Sorting the names first makes the order in which files add to a_Cnv follow the file
        ' names, not the order Directory.GetFiles returns.
        Array.Sort(a_Files)
        Dim b_Err As Boolean
        Dim i As Integer

        For i = 0 To a_Files.GetUpperBound(0)
            b_Err = XLS_A_Cnv(a_Cnv, a_Files(i), b_New)
            If b_Err Then
                Exit For
            End If
        Next i

        Return b_Err
    End Function

    ''' <summary>
    ''' Checks that the active workbook of the late-bound Excel object has every sheet that a_Cnv
    ''' refers to, stopping at the first missing one.
    ''' </summary>
    Public Function XLS_V_Lists(ByRef a_Cnv() As Object, ByRef o_Excel As Object) As Boolean
        Dim b_Err As Boolean
        Dim i_List, i As Integer
        Dim o_Book As Object = Nothing
        Dim o_Sheet As Object = Nothing

        o_Book = o_Excel.ActiveWorkbook
        For i = 0 To a_Cnv.GetUpperBound(0)
            ' The first item of each a_Cnv entry is taken as an Integer, so Worksheets.Item looks
            ' the sheet up by its 1-based position.
            i_List = a_Cnv(i)(0)
            Try
                ' The sheet is fetched only to test that it exists; Worksheets.Item throws for a
                ' missing index, and the Catch turns that into the message.
                o_Sheet = o_Book.Worksheets.Item(i_List)
            Catch ex As Exception
                MsgBox("В рабочей книге отсутствует лист " & i_List.ToString, MsgBoxStyle.Critical, o_Book.Name)
                b_Err = True
                Exit For
            End Try
        Next i

        Return b_Err
    End Function

    ''' <summary>
    ''' Makes sure both the DAT folder from the configuration and its
    ''' DAT_&lt;YY&gt;&lt;MM&gt;.&lt;FFF&gt; subfolder exist, then delegates the writing to
    ''' XLS_Write_DD_ with that subfolder.
    ''' </summary>
    Public Function XLS_Write_DD(ByRef a_Cnf() As Object, ByRef a_DD() As Object, ByVal s_Cod As String, ByVal s_FFF As String, ByVal s_YY As String, ByVal s_MM As String, ByVal a_True() As Boolean) As Boolean
        Dim b_Err As Boolean
        Dim s_Dir As String = STAT_Cod.F_Dir(a_Cnf, "DAT")

        If Not IO.Directory.Exists(s_Dir) Then
            Try
                IO.Directory.CreateDirectory(s_Dir)
            Catch ex As Exception
                MsgBox("Ошибка при создании директория !!!", MsgBoxStyle.Critical, s_Dir)
            End Try
        End If

        ' A directory that cannot be created shows a message and sets the result to True.
        If IO.Directory.Exists(s_Dir) Then
            ' The subfolder name joins the two-character year and month, e.g. "24" and "03" with
            ' form "123" give DAT_2403.123, the same pattern Write_DD_All uses.
            s_Dir = s_Dir & "\DAT_" & s_YY & s_MM & "." & s_FFF
            If Not IO.Directory.Exists(s_Dir) Then
                Try
                    IO.Directory.CreateDirectory(s_Dir)
                Catch ex As Exception
                    MsgBox("Ошибка при создании директория !!!", MsgBoxStyle.Critical, s_Dir)
                End Try
            End If

            If IO.Directory.Exists(s_Dir) Then
                ' The result of XLS_Write_DD_ is returned as is; failing to create either folder
                ' instead shows two messages, one from the Catch and one here.
                b_Err = XLS_Write_DD_(a_DD, s_Cod, s_FFF, s_YY, s_MM, s_Dir, a_True)
            Else
                MsgBox("Не найден директорий !!!", MsgBoxStyle.Critical, s_Dir)
                b_Err = True
            End If
        Else
            MsgBox("Не найден директорий !!!", MsgBoxStyle.Critical, s_Dir)
            b_Err = True
        End If

        Return b_Err
    End Function
End Class
