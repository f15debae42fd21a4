''' <summary>
''' Lists the import text files for the reporting period. When one is chosen with Enter or a
''' double-click, it converts the file into per-section data files and shows what was written as a
''' tree. Imp_All_Period hands the chosen file to F_TREE_OLD, which cleans the text and passes it to
''' F_TREE_Add; that splits it at each "! 0000" header and sends each block to ADD_Reg,
''' ADD_FFF_RR_YYMM or ADD_FFF_RR, which all write through Write_DAT and add nodes labelled by unit,
''' period, form and section. Tree_View is shared: Load fills it with file names, and the selected
''' name must be read before F_TREE_OLD clears it for the result tree. With b_DIAG set, Load also
''' checks each name against the period chosen on STAT, and F_TREE_OLD runs Log_PERIOD1, which
''' checks the unit's reports for that period form by form through TXT_Load_.
''' </summary>
Public Class Stat_Imp_All_Period
    ''' <summary>
    ''' Public switch, False by default. When True, Load validates each file name against the period
    ''' on STAT, and F_TREE_OLD follows the tree build with the Log_PERIOD1 check. Load reads it
    ''' only once, so it must be set before the form loads to affect the list.
    ''' </summary>
    Public b_DIAG As Boolean = False
    ''' <summary>
    ''' This field is separate from the locals named s_NN. Load and Imp_All_Period (for the opened
    ''' file) fill it through NN, and F_TREE_OLD later passes it to Log_PERIOD1.
    ''' </summary>
    Dim s_NN As String = ""

    ''' <summary>
    ''' Fills Tree_View with the import file names, each as a top-level node whose text
    ''' Imp_All_Period later turns back into a path. Names without "_", or with "_" only as the
    ''' first character, are skipped, since IndexOf must be greater than zero. The archive check box
    ''' is set from the configuration only when at least one *.TXT file exists.
    ''' </summary>
    Private Sub Stat_Imp_All_Period_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '---------------------------------------------------
        ' ! локальные переменные
        Dim A_FileNames() As String, s_NN_Ins As String = ""
        Dim i As Integer
        Dim C_YYYY, C_MM As String
        Dim C_FILES As String
        Dim s_NN As String = ""

        C_YYYY = ""
        C_MM = ""

        C_FILES = F_Dir(STAT.g_A_CNF, "IMPORT")

        A_FileNames = System.IO.Directory.GetFiles(C_FILES, "*.TXT")

        Tree_View.Nodes.Clear()

        If A_FileNames.Length > 0 Then
            ' GetFiles returns full paths, but all share the IMPORT folder, so sorting them orders
            ' the list by file name.
            Array.Sort(A_FileNames)
            For i = 0 To A_FileNames.Length - 1
                s_NN = A_FileNames(i)

                ' Keeps only the part after the last "\" or "/", e.g. "C:\IMP\0015_2403.TXT"
                ' becomes "0015_2403.TXT".
                s_NN = s_NN.Substring(s_NN.LastIndexOfAny("\/".ToCharArray) + 1)
                ' добавление 1 файла
                If s_NN.IndexOf("_") > 0 Then
                    If b_DIAG Then
                        ' The field is set here, not the local. After the loop it holds the value
                        ' for the last listed file; Imp_All_Period sets it for the opened one.
                        Me.s_NN = NN(s_NN, s_NN_Ins)
                        If IsNumeric(Me.s_NN) Then
                            ' When the NN result is numeric but s_NN_Ins has six characters or
                            ' fewer, the file is not listed at all, not even with a warning.
                            If s_NN_Ins.Length > 6 Then
                                ' Characters 1 to 4 are taken as the year and 5 to 6 as the month.
                                ' For s_NN_Ins = "_202403X" this gives "2024" and "03", which must
                                ' equal the year text on STAT and N_Char of its month number.
                                C_YYYY = s_NN_Ins.Substring(1, 4)
                                C_MM = s_NN_Ins.Substring(5, 2)
                                If C_YYYY = STAT.Text_YYYY.Text And C_MM = N_Char(CInt(STAT.Text_MM.Text)) Then
                                    Tree_View.Nodes.Add(s_NN)
                                Else
                                    ' The prefixed text no longer equals the file name, so the
                                    ' path Imp_All_Period builds from this node includes the
                                    ' warning text.
                                    s_NN = "!!! недопустимое значение отчетного периода - " + s_NN
                                    Tree_View.Nodes.Add(s_NN)
                                End If
                            End If
                        Else
                            s_NN = "!!! нечисловое значение кода подразделения - " + s_NN
                            Tree_View.Nodes.Add(s_NN)
                        End If
                    Else
                        ' Without b_DIAG every name with "_" past its first character is listed
                        ' unchecked.
                        Tree_View.Nodes.Add(s_NN)
                    End If
                End If
            Next
            ' Archiving is preset when In_A_Cnf reports either the ARCHIVE or the АРХИВ key for
            ' STAT_WIN. Imp_All_Period reads the box when a file is chosen, so the user can still
            ' change it first.
            If (In_A_Cnf(STAT.g_A_CNF, "ARCHIVE", "STAT_WIN")) Or (In_A_Cnf(STAT.g_A_CNF, "АРХИВ", "STAT_WIN")) Then
                Check_Box.Checked = True
            Else
                Check_Box.Checked = False
            End If
        End If
    End Sub

	Private Sub Tree_View_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Tree_View.KeyPress
		' Enter on the list imports the selected file, the same as a double-click.
		If e.KeyChar = ControlChars.Cr Then
			Imp_All_Period()
		End If
	End Sub
	Private Sub Tree_View_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles Tree_View.NodeMouseDoubleClick
		Imp_All_Period()
	End Sub
    ''' <summary>
    ''' Builds a new top-level branch for a unit not yet in the tree. It writes the block's data
    ''' file, then nests section under form under period under unit and adds that as a root node.
    ''' a_Par holds form, section, year, month and unit in positions 0 to 4, the order of the "!
    ''' 0000" header it rewrites. Returns True if Write_DAT failed.
    ''' </summary>
    Private Function ADD_Reg(ByVal a_Par() As String, ByVal aaa() As String) As Boolean
        ' вх: 
        ' о	a_Par - 
        ' - Форма
        ' - Раздел
        ' - Год
        ' - Месяц
        ' - Подразделение
        ' о	aaa - строки форм, кроме 1 строки

        Dim Result As Boolean = False

        Dim nn_Node_Span, nn_Node_Form, nn_Node_YYMM, nn_Node_NN As System.Windows.Forms.TreeNode

        Dim s_DIR_DAT, s_Form, s_YYMM, s_NN As String
        Dim s_Razd, C_YY, C_MM As String

        Dim ss, s_File As String

        ' For a_Par = {"101","02","24","03","0015"} the folder is <DAT>\DAT_2403.101, the file is
        ' 0015.02 and the first line is "! 0000 101 02 24 03 0015".
        s_Form = a_Par(0)
        s_Razd = a_Par(1)
        C_YY = a_Par(2)
        C_MM = a_Par(3)
        s_NN = a_Par(4)
        ' каталог выходного формата
        s_DIR_DAT = F_Dir(STAT.g_A_CNF, "DAT") + "\DAT_" + C_YY + C_MM + "." + s_Form
        ' файл выходного формата
        s_File = s_DIR_DAT + "\" + s_NN + "." + s_Razd
        ' формирование 1 строки
        ss = "! 0000 " + s_Form + " " + s_Razd + " " + C_YY + " " + C_MM + " " + s_NN + vbCrLf
        s_YYMM = ""

        nn_Node_Span = Nothing
        nn_Node_YYMM = Nothing
        nn_Node_Form = Nothing
        nn_Node_NN = Nothing

        ' запись нового файла выходного формата
        Result = Write_DAT(ss, s_DIR_DAT, s_File, aaa)
        ' новый раздел - 1 Оператор
        nn_Node_NN = New System.Windows.Forms.TreeNode
        ' The file is written before any node exists, so a failed write still gets a node, marked
        ' with the error text so the user sees which section was not saved.
        If Result Then
            nn_Node_NN.Text = "раздел " + s_Razd + " - ошибка записи !!!"
        Else
            nn_Node_NN.Text = "раздел " + s_Razd
        End If

        ' новая форма - 1 Оператор
        nn_Node_Form = New System.Windows.Forms.TreeNode
        nn_Node_Form.Text = "Форма " + s_Form
        nn_Node_Form.Nodes.Add(nn_Node_NN)

        ' новый отчетный период - 1 Оператор
        nn_Node_YYMM = New System.Windows.Forms.TreeNode
        nn_Node_YYMM.Text = "Отчетный период - " + C_YY + C_MM
        nn_Node_YYMM.Nodes.Add(nn_Node_Form)

        ' новое подразделение - 1 Оператор
        nn_Node_Span = New System.Windows.Forms.TreeNode
        ' The root text is the unit from position 4. F_TREE_Add finds existing units by comparing
        ' root texts with that same field, so the two must stay in step.
        nn_Node_Span.Text = s_NN
        nn_Node_Span.Nodes.Add(nn_Node_YYMM)

        Tree_View.Nodes.Add(nn_Node_Span)

        ADD_Reg = Result

    End Function

    '---------------------------------------------------
    Private Function ADD_FFF_RR_YYMM(ByVal a_Par() As String, ByVal aaa() As String, ByRef o_Node As System.Windows.Forms.TreeNode) As Boolean
        ' вх: 
        ' о	a_Par - 
        ' - Форма
        ' - Раздел
        ' - Год
        ' - Месяц
        ' - Подразделение
        ' о	aaa - строки форм, кроме 1 строки
        ' вых:
        ' о	o_Node - набор вложенных объектов для ATRIX-объекта

        Dim Result As Boolean = False

        ' Adds a block under an existing unit node o_Node. If a child for the block's period
        ' exists, the work goes to ADD_FFF_RR; otherwise the data file is written here and a new
        ' period branch holding the form and section is appended. o_Node needs at least one child,
        ' since the period node is read after the search; branches from ADD_Reg always have one.
        ' In the existing-period case the result of ADD_FFF_RR is not kept, so the function
        ' returns False.
        Dim i As Integer
        Dim nn_Node_YYMM, nn_Node_Form, nn_Node_NN As System.Windows.Forms.TreeNode

        Dim s_DIR_DAT, s_Form, s_NN As String
        Dim s_Razd, C_YY, C_MM As String

        Dim ss, s_File As String

        s_Form = a_Par(0)
        s_Razd = a_Par(1)
        C_YY = a_Par(2)
        C_MM = a_Par(3)
        s_NN = a_Par(4)
        ' формирование 1 строки
        ss = "! 0000 " + s_Form + " " + s_Razd + " " + C_YY + " " + C_MM + " " + s_NN + vbCrLf
        ' каталог выходного формата
        s_DIR_DAT = F_Dir(STAT.g_A_CNF, "DAT") + "\DAT_" + C_YY + C_MM + "." + s_Form
        ' файл выходного формата
        s_File = s_DIR_DAT + "\" + s_NN + "." + s_Razd

        nn_Node_YYMM = Nothing
        nn_Node_Form = Nothing
        nn_Node_NN = Nothing

        ' If no child matches, the loop ends with nn_Node_YYMM on the last child, which is why the
        ' label is compared again below.
        For i = 0 To o_Node.Nodes.Count - 1
            nn_Node_YYMM = o_Node.Nodes(i)
            ' условие выхода из цикла
            If nn_Node_YYMM.Text = "Отчетный период - " + C_YY + C_MM Then
                Exit For
            End If
        Next

        ' условие добавления
        If nn_Node_YYMM.Text = "Отчетный период - " + C_YY + C_MM Then
            ' добавление раздела в поддерево
            ADD_FFF_RR(a_Par, aaa, o_Node, nn_Node_YYMM)
        Else
            ' запись нового файла выходного формата
            Result = Write_DAT(ss, s_DIR_DAT, s_File, aaa)
            ' новый раздел - 1 Оператор
            nn_Node_NN = New System.Windows.Forms.TreeNode
            If Result Then
                nn_Node_NN.Text = "раздел " + s_Razd + " - ошибка записи !!!"
            Else
                nn_Node_NN.Text = "раздел " + s_Razd
            End If

            ' новая форма - 1 Оператор
            nn_Node_Form = New System.Windows.Forms.TreeNode
            nn_Node_Form.Text = "Форма " + s_Form
            nn_Node_Form.Nodes.Add(nn_Node_NN)

            ' новый отчетный период - 1 Оператор
            nn_Node_YYMM = New System.Windows.Forms.TreeNode
            nn_Node_YYMM.Text = "Отчетный период - " + C_YY + C_MM
            nn_Node_YYMM.Nodes.Add(nn_Node_Form)
            o_Node.Nodes.Add(nn_Node_YYMM)
        End If

        ADD_FFF_RR_YYMM = Result
    End Function
    '---------------------------------------------------
    Private Function ADD_FFF_RR(ByVal a_Par() As String, ByVal aaa() As String, ByRef o_Node As System.Windows.Forms.TreeNode, ByRef o_Node_YYMM As System.Windows.Forms.TreeNode) As Boolean
        ' вх: 
        ' о	a_Par - 
        ' - Форма
        ' - Раздел
        ' - Год
        ' - Месяц
        ' - Подразделение
        ' о	aaa - строки форм, кроме 1 строки
        ' вых:
        ' о	o_Node - набор вложенных объектов для ATRIX-объекта

        Dim Result As Boolean = False

        ' Adds a section under an existing period node. It searches the node's children for the
        ' block's form and writes the data file in both cases. The section then goes under the
        ' found form or under a new form node. Returns True if Write_DAT failed; o_Node_YYMM must
        ' have at least one child.
        Dim i As Integer
        Dim nn_Node_Form, nn_Node_NN, nn_Node_Form_New As System.Windows.Forms.TreeNode

        Dim s_DIR_DAT, s_Form, s_NN As String
        Dim s_Razd, C_YY, C_MM As String

        Dim ss, s_File As String

        s_Form = a_Par(0)
        s_Razd = a_Par(1)
        C_YY = a_Par(2)
        C_MM = a_Par(3)
        s_NN = a_Par(4)
        ' формирование 1 строки
        ss = "! 0000 " + s_Form + " " + s_Razd + " " + C_YY + " " + C_MM + " " + s_NN + vbCrLf
        ' каталог выходного формата
        s_DIR_DAT = F_Dir(STAT.g_A_CNF, "DAT") + "\DAT_" + C_YY + C_MM + "." + s_Form
        ' файл выходного формата
        s_File = s_DIR_DAT + "\" + s_NN + "." + s_Razd

        nn_Node_Form = Nothing
        nn_Node_NN = Nothing
        nn_Node_Form_New = Nothing

        ' When nothing matches, nn_Node_Form ends on the last child, so the label test after the
        ' write decides the branch.
        For i = 0 To o_Node_YYMM.Nodes.Count - 1
            nn_Node_Form = o_Node_YYMM.Nodes(i)
            ' условие выхода из цикла
            If nn_Node_Form.Text = "Форма " + s_Form Then
                Exit For
            End If
        Next

        ' запись нового файла выходного формата
        Result = Write_DAT(ss, s_DIR_DAT, s_File, aaa)

        ' условие добавления
        If nn_Node_Form.Text = "Форма " + s_Form Then
            ' добавление раздела в поддерево
            ' новый раздел - 1 Оператор
            nn_Node_NN = New System.Windows.Forms.TreeNode
            If Result Then
                nn_Node_NN.Text = "раздел " + s_Razd + " - ошибка записи !!!"
            Else
                nn_Node_NN.Text = "раздел " + s_Razd
            End If
            nn_Node_Form.Nodes.Add(nn_Node_NN)
        Else
            ' новый раздел - 1 Оператор
            nn_Node_NN = New System.Windows.Forms.TreeNode
            If Result Then
                nn_Node_NN.Text = "раздел " + s_Razd + " - ошибка записи !!!"
            Else
                nn_Node_NN.Text = "раздел " + s_Razd
            End If

            ' новая форма - 1 Оператор
            nn_Node_Form_New = New System.Windows.Forms.TreeNode
            nn_Node_Form_New.Text = "Форма " + s_Form
            nn_Node_Form_New.Nodes.Add(nn_Node_NN)
            o_Node_YYMM.Nodes.Add(nn_Node_Form_New)
        End If

        ADD_FFF_RR = Result
    End Function
    '---------------------------------------------------
    Private Function Write_DAT(ByVal ss As String, ByVal s_DIR_DAT As String, ByVal s_File As String, ByVal aaa() As String) As Boolean

        ' Builds the data file text from the header line ss plus the block's data rows and writes
        ' it, creating the folder first if needed. Returns True if either step fails, and nothing
        ' is written when the folder could not be made. WriteAllText replaces an existing file of
        ' the same name.
        Dim Result As Boolean = False
        Dim s As String = ""
        Dim b As Char = Nothing
        Dim i As Integer
        Dim ex1 As Exception, ex2 As Exception

        '--------------------------------------					
        For i = 1 To aaa.Length - 1
            ' Starts at index 1 because aaa(0) is the block's own header, already rebuilt in ss.
            ' For aaa = {"hdr", " 12 5 7", "итого", "", "3 4"} only "12 5 7" and "3 4" pass the
            ' IsNumeric test on the first character, and each is added with CrLf.
            s = aaa(i).ToString.Trim
            If s.Length > 0 Then
                b = s.Substring(0, 1)
                If IsNumeric(b) Then
                    ss = ss + s + vbCrLf
                End If
            End If

        Next
        ' запись нового файла выходного формата
        If Not System.IO.Directory.Exists(s_DIR_DAT) Then
            Try
                System.IO.Directory.CreateDirectory(s_DIR_DAT)
            Catch ex1
                Result = True
            End Try
        End If
        ' если не было ошибки
        If Not Result Then
            Try
                ' Uses the same Encoding.Default that this form uses when reading import files.
                System.IO.File.WriteAllText(s_File, ss, System.Text.Encoding.Default)
            Catch ex2
                Result = True
            End Try
        End If

        Return Result
    End Function
    '---------------------------------------------------
    Private Function F_TREE_Add(ByVal ss As String, ByVal o_Node As System.Windows.Forms.TreeNode) As Boolean
        ' вх:			ss			- строка
        ' вх:			o_Node		- объект Atrix
        ' вых:			= true		- ошибка
        '	    		= false		- нет

        ' ! локальные переменные
        Dim a_14() As String
        ' Splits cleaned import text at each "! 0000" marker and files every valid block into the
        ' tree and a data file. A block is used only if it has a line break, more than one line,
        ' and a first line of exactly five space-separated digit fields; other blocks are skipped
        ' silently. Result is never set, so the function returns False, and o_Node serves only as
        ' a loop variable.
        Dim aaa() As String
        Dim Result As Boolean = False
        Dim ss_File As String, s_FORM, s_Razd, s_YY, s_MM, s_NN As String
        Dim s As String = ""

        Dim aaaR() As String
        Dim i, ii_Nod As Integer

        s_FORM = ""
        s_YY = ""
        s_MM = ""
        s_NN = ""
        s_Razd = ""

        ' каталог входного формата
        ss_File = F_Dir(STAT.g_A_CNF, "DAT")

        a_14 = Nothing
        aaaR = Nothing
        aaa = Nothing

        ' разбивка по <! 0000>
        Txt_Split(aaaR, ss, "! 0000")

        Progress_Bar.Minimum = 0
        ' The bar runs from 0 to the number of pieces. Value is set to each index before that
        ' piece is processed and is reset to 0 at the end.
        Progress_Bar.Maximum = aaaR.Length
        For i = 0 To aaaR.Length - 1
            Progress_Bar.Value = i
            ss = aaaR(i)
            If ss.IndexOf(vbCrLf) >= 0 Then
                aaa = Nothing
                Txt_Split(aaa, ss, vbCrLf)
                If aaa.Length > 1 Then
                    ss = aaa(0)
                    ss = ss.Trim
                    ' Splits on single spaces, so a doubled space adds an empty field and the
                    ' count of five is not met.
                    a_14 = ss.Split(" "c)
                    If a_14.Length = 5 Then
                        s_FORM = a_14(0)
                        s_YY = a_14(1)
                        s_MM = a_14(2)
                        s_NN = a_14(3)
                        s_Razd = a_14(4)
                        If Is_Digit(s_FORM) And Is_Digit(s_YY) And Is_Digit(s_MM) And Is_Digit(s_NN) And Is_Digit(s_Razd) Then

                            ' With no root nodes the search below would leave o_Node unset, so the
                            ' first block always starts a new unit branch.
                            If Tree_View.Nodes.Count = 0 Then
                                ADD_Reg(a_14, aaa)
                            Else
                                For ii_Nod = 0 To Tree_View.Nodes.Count - 1
                                    o_Node = Tree_View.Nodes.Item(ii_Nod)
                                    ' Roots are matched on field 4, the text ADD_Reg gave them. A
                                    ' loop with no match leaves o_Node on the last root, hence the
                                    ' second test.
                                    If o_Node.Text = s_Razd Then
                                        Exit For
                                    End If
                                Next
                                If o_Node.Text = s_Razd Then
                                    ADD_FFF_RR_YYMM(a_14, aaa, o_Node)
                                Else
                                    ADD_Reg(a_14, aaa)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next

        Progress_Bar.Value = 0

        F_TREE_Add = Result
    End Function
    '---------------------------------------------------
    Private Function Add_TXT(ByVal s_BUFF As String,
                             ByRef s_Txt As String,
                             ByVal i_BUFF As Integer,
                             ByVal i_Count As Integer) As Boolean

        ' вх:			s_BUFF		- строка
        ' вых:			= true		- ошибка
        '	    		= false		- нет

        ' ! локальные переменные
        Dim Result As Boolean = False, C_START As Char

        ' Appends one line to s_Txt when its first character passes IsNumeric, and advances the
        ' progress bar. s_BUFF must not be empty, since Substring(0, 1) would throw; F_TREE_New
        ' passes only non-empty trimmed lines. Once s_Txt is longer than i_BUFF, each further
        ' appended line adds one to the bar until it reaches i_Count. Always returns False.
        C_START = s_BUFF.Substring(0, 1)
        If IsNumeric(C_START) Then
            s_Txt = s_Txt + s_BUFF + vbCrLf

            If s_Txt.Length > i_BUFF Then
                If Progress_Bar.Value < i_Count Then
                    Progress_Bar.Value += 1
                End If
            End If
        End If
        Return Result
    End Function

    '---------------------------------------------------
    Private Function F_TREE_New(ByVal s_File As String,
                                ByVal o_Node As System.Windows.Forms.TreeNode,
                                ByVal i_BUFF As Integer) As Boolean
        ' вх:			s_File		- файл
        ' вх:			o_Node		- объект Atrix
        ' вых:			= true		- ошибка
        '	    		= false		- нет

        ' ! локальные переменные
        Dim Result As Boolean = False
        ' Reads the file line by line and groups lines into blocks at each "! 0000" line, handing
        ' every finished block to F_TREE_Add; i_BUFF only shapes the progress bar. OK is True
        ' while lines after a marker are being gathered.
        Dim OK As Boolean = False
        ' индекс начальных строк
        Dim i_Str0 As Integer
        Dim i_Count As Integer = 0
        Dim i_StrCount As Integer = 0
        Dim Reader As System.IO.StreamReader
        Dim ss, S_Buff, S_Buff0, ss_File, ss_Txt As String

        i_Str0 = 0

        ss = System.IO.File.ReadAllText(s_File, System.Text.Encoding.Default)

        ' For a 2500-character file and i_BUFF = 1000, i_Count = Int(2.5) + 1 = 3, and the bar
        ' maximum becomes 4.
        i_Count = Int(ss.Length / i_BUFF) + 1

        S_Buff = ""
        S_Buff0 = ""
        ss_File = ""
        ss_Txt = ""

        Reader = New System.IO.StreamReader(s_File, System.Text.Encoding.Default)
        ' проверка наличия признака начала матрицы
        If ss.IndexOf("! 0000") >= 0 Then
            ' Reached only when the whole text holds a marker; a file without one leaves the tree
            ' untouched and only shows the message.
            Tree_View.Nodes.Clear()
            ' строки начала матрицы
            Progress_Bar.Minimum = 0
            Progress_Bar.Maximum = i_Count + 1
            Progress_Bar.Value = 0

            Do
                ' читаем 1 строку
                S_Buff = Reader.ReadLine
                ' удаление лишнего
                S_Buff = S_Buff.Replace(";", "")
                Del_All(S_Buff)
                S_Buff = S_Buff.Trim
                If S_Buff.Length > 0 Then
                    ' проверка на начало <! 0000>
                    i_Str0 = S_Buff.IndexOf("! 0000")
                    If i_Str0 >= 0 Then
                        ' On the first marker only OK is set, and S_Buff0 stays empty. On a later
                        ' marker the gathered text is sent with S_Buff0 as its header, and the
                        ' current marker line becomes the header for the next block.
                        If OK Then
                            F_TREE_Add(S_Buff0 + vbCrLf + ss_Txt, o_Node)
                            OK = False
                            S_Buff0 = S_Buff
                            ss_Txt = ""
                        Else
                            OK = True
                        End If
                    Else
                        If OK Then
                            Add_TXT(S_Buff, ss_Txt, i_BUFF, i_Count)
                        Else
                            ' With OK False, one line is collected if nothing is pending. The next
                            ' line then sends S_Buff0 with that text, and the line that triggered
                            ' the send is not kept.
                            If ss_Txt.Length = 0 Then
                                Add_TXT(S_Buff, ss_Txt, i_BUFF, i_Count)
                            Else
                                F_TREE_Add(S_Buff0 + vbCrLf + ss_Txt, o_Node)
                                OK = False
                                ss_Txt = ""
                            End If
                        End If
                    End If
                End If

                ' The end test comes after processing, so the last line is handled; text still in
                ' ss_Txt when the stream ends is not passed to F_TREE_Add.
                If Reader.EndOfStream Then
                    Exit Do
                End If
            Loop
        Else
            MsgBox("Не найдет признак начала матрицы !!!", MsgBoxStyle.Critical, "! 0000")
        End If
        Reader.Close()
        Reader = Nothing

        Return Result

    End Function
    '---------------------------------------------------
    Private Function Log_PERIOD1(ByRef s_Cod As String, s_File_SLOG As String) As Boolean
        ' Runs the logical check for one unit's reports in the period selected on STAT. It goes
        ' through the DAT_<YYMM> folders for that period in name order. For each form where the
        ' unit has a file, it copies the file to a TEMP text file and loads it through TXT_Load_.
        ' The first failure stops the loop; the log s_File_SLOG is shown either way, and the
        ' caption changed to show progress is restored.
        Dim Result As Boolean = False
        Dim k As Integer = 0
        Dim Form_yymm As String
        Dim YY_MM As String
        Dim Dir_TEMP As String
        Dim aaaL_d() As String
        Dim DIR_FORM() As String
        Dim REQ_FORM_log() As Object
        Dim s_NN_YYMM As String
        Dim C_MM, C_YY As String
        Dim s_Form_kod As String
        Dim s_FILE_TEMP As String, aa As String

        '--------------------------------------						
        C_YY = STAT.Text_YYYY.Text
        ' Keeps the last two digits of the year, so "2024" gives "24", which joins with the month
        ' for the folder pattern.
        YY_MM = C_YY.Substring(2)
        C_MM = N_Char(CInt(STAT.Text_MM.Text))

        Form_yymm = ""
        s_NN_YYMM = ""
        s_Form_kod = ""
        s_FILE_TEMP = ""
        ' все Оператора для формы
        aa = Text
        Dir_TEMP = F_Dir_From_Cnf(STAT.g_A_CNF, "TEMP")

        ' ищем по категориям отчетный период ПЕРВОЙ отчетности 2-го Подразделения
        DIR_FORM = System.IO.Directory.GetDirectories(STAT.g_Dir_Dat, "DAT_" + YY_MM + C_MM + ".???")
        ' здесь "DAT_" + YYMM - ПЕРВАЯ отчетность 2-го (и т.д.) подразделения
        aaaL_d = Nothing
        REQ_FORM_log = Nothing
        Stat_Log.F_A_Form_Log(REQ_FORM_log, STAT.g_A_CNF)

        ' сортировка по возрастанию наименований
        Array.Sort(DIR_FORM)

        For k = 0 To DIR_FORM.Length - 1
            s_Form_kod = CStr(F_Str(Form_yymm, "-", s_NN_YYMM).trim)
            Form_yymm = DIR_FORM(k)
            ' Folders for which NN_Back returns an empty string are skipped.
            s_Form_kod = NN_Back(Form_yymm)
            ' проверка на отчетный период
            If s_Form_kod.Length > 0 Then
                ' имя текущего подразделения
                Me.Text = "Логический контроль - " + s_Form_kod
                ' поиск файла первичной отчетности в каждом подразделении
                aaaL_d = System.IO.Directory.GetFiles(Form_yymm, s_Cod + ".??")
                ' проверка наличия файла первичной отчетности в анализимом Отчетном периоде
                If aaaL_d.Length > 0 Then
                    ' With s_Cod "0015", form "101" and period "2403", the TEMP file is
                    ' <TEMP>\0015_101_2403.TXT.
                    s_FILE_TEMP = Dir_TEMP + "\" + s_Cod + "_" + s_Form_kod + "_" + YY_MM + C_MM + ".TXT"
                    ' запись 1 DAT_YYMM \ FORM.NN - файла в TEMP
                    Result = Stat_Log_PERIOD.Write_TEMP(Form_yymm, s_Cod, s_FILE_TEMP)
                    ' чтение из TEMP логического контроля
                    If Not Result Then
                        Result = TXT_Load_("", s_FILE_TEMP, REQ_FORM_log, STAT.g_A_CNF, s_Cod, s_Form_kod, YY_MM + C_MM, s_File_SLOG)
                    End If
                End If
            End If
            ' True marks an error, so the first failing form ends the loop.
            If Result Then
                Exit For
            End If
        Next k
        ' отображение
        View_File_SLOG(s_File_SLOG)
        Me.Text = aa
        Return Result
    End Function
    '---------------------------------------------------
    Private Function TXT_Load_(ByVal s_Mail_Adr As String, s_File As String, ByRef a_Form() As Object, ByRef a_Cnf() As Object, ByVal s_Cod As String, s_FFF As String, s_YYMM As String, s_File_SLOG As String) As Boolean
        ' Loads one TEMP text file for form s_FFF and unit s_Cod through Stat_LoadDD, logging the
        ' checks to s_File_SLOG. Each step runs only if the one before returned False: confirm the
        ' form is catalogued for the period, read the file into aa, optionally decode each row,
        ' check with XLS_V_DD, then write with XLS_Write_DD. Returns True on the first failure; an
        ' uncatalogued form also shows a message.
        Dim i As Integer
        Dim C_YY As String
        Dim aa() As Object, a_Dec() As Object = Nothing, a_Arh_form() As Object, a_REQ_FORM() As Object
        Dim a_Check() As Boolean
        Dim Result, Result_Form As Boolean
        Dim ss_File, s_Dir_Form As String
        Dim b_CREATE As Boolean

        ' здесь C_YY - год ОП ввода
        C_YY = IIf(s_YYMM > "50", "19" + s_YYMM.Substring(0, 2), "20" + s_YYMM.Substring(0, 2))

        ' The century is chosen by string comparison of the whole YYMM: "2403" sorts before "50",
        ' giving "2024", while "9912" sorts after it, giving "1999".
        ss_File = ""

        ' проверка на наличие форм в отчетном периоде ввода
        Result_Form = Found_BasePer(a_Form, C_YY, s_YYMM.Substring(2), s_FFF, ss_File)
        ' The month passed to Found_BasePer is the last two characters, e.g. "03" from "2403".
        If Result_Form Then
            ' новый каталог форм
            s_Dir_Form = F_Dir(a_Cnf, "FORM")
            s_Dir_Form = s_Dir_Form + "\" + ss_File.Substring(0, 4) + "_" + ss_File.Substring(ss_File.Length - 2, 2) + "." + s_FFF
            aa = Nothing
            ' чтение из вх. файла
            Result = Stat_LoadDD.Txt_F_DD(s_File, aa, s_Cod, s_FFF, s_YYMM)
            ' проверка прочтения
            If Not Result Then
                a_Check = Nothing
                a_Arh_form = Nothing
                a_REQ_FORM = Nothing
                ' установка признака ГОП
                b_CREATE = False
                ' декодиров
                If In_A_Cnf(STAT.g_A_CNF, "V_DEC", "STAT_WIN") Then
                    ' раздекодирование строки ДД
                    For i = 0 To aa.GetUpperBound(0)
                        ' Decoding runs only when V_DEC is set for STAT_WIN; rows are numbered
                        ' from one.
                        a_Dec = Nothing
                        Stat_LoadDD.F__A_Dec(aa(i), a_Dec, i + 1, s_FFF, ss_File)
                    Next
                End If
                ' ввод строки доп.дан.в ДД
                ' лог.контроль
                Result = Stat_LoadDD.XLS_V_DD(s_Mail_Adr, a_Cnf, a_Form, aa, s_FFF, ss_File, s_Cod, s_YYMM,
                                  a_Check, b_CREATE, a_Arh_form, a_REQ_FORM, s_File_SLOG)

                ' проверка прочтения
                If Not Result Then
                    ' запись обновлённой ст. ДД
                    Result = Stat_LoadDD.XLS_Write_DD(a_Cnf, aa, s_Cod, s_FFF, s_YYMM.Substring(0, 2), s_YYMM.Substring(s_YYMM.Length - 2, 2), a_Check)
                End If
            End If
        Else
            MsgBox("Форма не каталогизирована для данного отчетного периода !!!", MsgBoxStyle.Critical, s_FFF)
            Result = True
        End If
        TXT_Load_ = Result

    End Function
    '---------------------------------------------------
    Private Function F_TREE_OLD(ByVal s_File As String,
                                ByVal o_Node As System.Windows.Forms.TreeNode) As Boolean
        ' вх:			s_File		- файл
        ' вых:			= true		- ошибка
        '	    		= false		- нет

        ' ! локальные переменные
        Dim Result As Boolean = False
        ' Reads the whole import file, removes every ";" and runs Del_All before looking for the
        ' marker. Without "! 0000" nothing happens and False is returned. The diagnostic run uses
        ' the s_NN field, which Imp_All_Period sets just before this call, and its result is the
        ' only value returned.
        Dim s_File_SLOG As String
        Dim ss As String = System.IO.File.ReadAllText(s_File, System.Text.Encoding.Default)

        s_File_SLOG = ""
        ss = ss.Replace(";", "")
        Del_All(ss)
        If ss.IndexOf("! 0000") >= 0 Then
            Tree_View.Nodes.Clear()

            F_TREE_Add(ss, o_Node)
            If b_DIAG Then

                s_File_SLOG = F_File_SLOG()

                Result = Log_PERIOD1(s_NN, s_File_SLOG)

            End If
        End If

        F_TREE_OLD = Result
    End Function
    '---------------------------------------------------
    Private Function Imp_All_Period() As Boolean
        ' вых:			= true		- ошибка
        '	    		= false		- нет
        ' ! локальные переменные
        Dim Result As Boolean = False
        ' Imports the file named by the selected node from IMPORT, rebuilds the tree from it and
        ' optionally archives it. Returns True only when deleting an old archive copy or moving
        ' the file fails. With no selection nothing is done.
        Dim i_Count As Integer = 0
        Dim i_NN As Integer = 9999
        Dim ii_Nod As Integer = 0
        Dim o_Node As System.Windows.Forms.TreeNode
        Dim s_FileName, s_FileName_Archive As String
        Dim s As String = ""

        If Tree_View.SelectedNode Is Nothing Then
            Return Result
        End If

        ' выбираемый файл
        s_FileName = "" + Tree_View.SelectedNode.Text
        ' архивный файл
        s_FileName_Archive = F_Dir(STAT.g_A_CNF, "IMPORT") + "\ARCHIVE\" + s_FileName.Substring(s_FileName.LastIndexOf("\") + 1)

        ' s_FileName_Archive, built above, keeps only the text after the last "\" of the node
        ' text; Load lists bare names, so this is normally the whole text.
        o_Node = Nothing
        ' полное имя файла импорта
        If s_FileName.Length > 0 Then
            ' The selected name is taken before F_TREE_OLD clears Tree_View. After that the file
            ' list is gone and the tree shows the import result.
            s_FileName = F_Dir(STAT.g_A_CNF, "IMPORT") + "\" + s_FileName
            If System.IO.File.Exists(s_FileName) Then
                s = System.IO.File.ReadAllText(s_FileName, System.Text.Encoding.Default)
                ' The unit whose reports the diagnostic reload checks is the one of this file.
                s_NN = NN(Tree_View.SelectedNode.Text, "")

                ' добавление файла в Дерево
                F_TREE_OLD(s_FileName, o_Node)
                ' Archiving runs whatever F_TREE_OLD returned, into IMPORT\ARCHIVE (made if missing).
                If Check_Box.Checked Then
                    System.IO.Directory.CreateDirectory(F_Dir(STAT.g_A_CNF, "IMPORT") + "\ARCHIVE")
                    ' An older copy is deleted first because File.Move fails when the destination
                    ' exists. If the deletion fails, the move is skipped.
                    If System.IO.File.Exists(s_FileName_Archive) Then
                        Try
                            System.IO.File.Delete(s_FileName_Archive)
                        Catch ex As Exception
                            MsgBox(ex.Message, MsgBoxStyle.Critical, s_FileName_Archive)
                            Result = True
                        End Try
                    End If
                    If Not Result Then
                        Try
                            ' F_TREE_OLD has already read the file in full, so moving it here does
                            ' not affect the tree just built.
                            System.IO.File.Move(s_FileName, s_FileName_Archive)
                        Catch ex As Exception
                            MsgBox(ex.Message, MsgBoxStyle.Critical, s_FileName_Archive)
                            Result = True
                        End Try
                    End If
                End If
            End If
            ' Sorting and expanding also run when the file was not found, in which case the tree
            ' still holds the file list.
            Tree_View.Sort()
            Tree_View.ExpandAll()
        End If

        Imp_All_Period = Result
    End Function
    '---------------------------------------------------
    Private Function F_() As Boolean
        ' вых:			= true		- ошибка
        '	    		= false		- нет

        ' ! локальные переменные
        Dim Result As Boolean = False

        '--------------------------------------					

        F_ = Result

    End Function
    '---------------------------------------------------
End Class
