' Main window of a statistics application: its public fields hold the directories, configuration
' arrays, selected region, g_Shif, period flags and the Excel and Outlook automation objects that
' other forms and STAT_Cod routines use, and its handlers pass menu and tree events to STAT_Cod,
' STAT_Calc or modal dialogs. On load it creates Excel, runs STAT_Cod.Form_ARM_Load and then reads
' g_A_CNF to decide whether Outlook and the summation menu are available. Tree nodes carry a path
' in Tag: directory nodes go through STAT_Cod, and other nodes are computed by STAT_Calc.Pasp_Calc
' on their text. The month and year boxes give a YYMM key. That key picks the DAT_YYMM.xxx folders
' to archive, or to compare file by file with the newest archived copy, and any differences are
' shown as an HTML page in Internet Explorer.
Option Explicit On
Imports System.IO
Public Class STAT
    ''' <summary>
    ''' Set to False by Menu_Уд_Подр_Click and to True by Menu_УдалениеПодр0_Click just before each
    ''' calls STAT_Cod.Menu_DELPodr; it is the only thing that differs between those two calls.
    ''' </summary>
    Public b_0_Podr As Boolean = False
    ''' <summary>
    ''' Menu_Exp_Period_Click sets g_b_Exp_Per to True and Menu_Export_Click sets it to False before
    ''' opening the same Stat_Export dialog; g_b_Otch_Per is switched the same way by the two report
    ''' menus before STAT_Otchet opens.
    ''' </summary>
    Public g_b_Exp_Per, g_b_Otch_Per As Boolean  '-признак запуска экспорта (загрузки) данных за отчетный период-1
    ''' <summary>
    ''' g_Ext is set to ".TXT", ".XLS" or "XLS" before Stat_LoadDD opens; g_Shif is filled from
    ''' Combo_Box when its text has no region number.
    ''' </summary>
    Public g_Dir_ARM, g_Dir, g_Dir_Shif, g_Dir_Form, g_Dir_Dat, g_File, g_Ext, g_NameMap, g_Shif As String
    Public g_s_Perep As String = "***"  '-строка подстановки для переадресации в сообщениях об ошибках
    ''' <summary>
    ''' Combo_Box_SelectedIndexChanged fills it with CInt, so the combo text it is taken from must
    ''' be numeric or that handler throws.
    ''' </summary>
    Public g_Cod_Reg As Integer '-номер выбранного региона
    ''' <summary>
    ''' g_A_CNF is the table searched by Parameter_From_Cnf and In_A_Cnf; STAT_Load treats
    ''' g_a_Summ(0)(0)(1) as a string array; g_a_Dat is cleared before STAT_Otchet.F_Otchet__ and is
    ''' tested for Nothing afterwards.
    ''' </summary>
    Public g_a_DD(), g_A_CNF(), g_A_Form(), g_A_Reg(), g_a_Dat() As Object, g_a_Imp(), g_a_Perecod(), g_a_Summ() As Object
    Public Dir_Shif_OLD As String = ""
    Public i_FORM_COD, i_FORM_BASE_PER, i_FORM_NAME, i_FORM_PERIOD, i_FORM_RR As Integer '-номера колонок реестра форм в таблице (CBS) 1-05-10-17-16  
    Public i_DirArm, i_DirFORM, i_DirSHIF, i_DirDAT, i_DirMAP, i_Dir As Integer '-номера строк в таблицах DIR_OM и CNF
    ''' <summary>
    ''' True for Menu_FormCod and Menu_Form, False for Menu_FormData; all three open the same
    ''' STAT_FFF dialog.
    ''' </summary>
    Public b_FormCod As Boolean
    ''' <summary>
    ''' Created in STAT_Load; if CreateObject fails the Catch only shows a message, so the field
    ''' stays Nothing.
    ''' </summary>
    Public g_Excel As Object

    Public g_Mail As Object = Nothing  '==Для работы с почтой
    Public g_ As Object = Nothing

    ''' <summary>
    ''' Passed to STAT_Cod.Form_ARM_Load in STAT_Load and not read anywhere else in this class.
    ''' </summary>
    Private bb_ERR As Boolean

    ''' <summary>
    ''' Only drops this form's references to the Excel and Outlook objects; no Quit call is made on
    ''' either.
    ''' </summary>
    Private Sub STAT_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Not (IsNothing(g_Excel)) Then g_Excel = Nothing   'Косметическая уборка
        If Not (IsNothing(g_Mail)) Then g_Mail = Nothing   'Косметическая уборка
        Dim s_ As Boolean = False
    End Sub

    ''' <summary>
    ''' The order matters: Excel is created first, and the config lookups that follow read g_A_CNF
    ''' only after STAT_Cod.Form_ARM_Load has run.
    ''' </summary>
    Private Sub STAT_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Dim s_ As String = ""
        Dim s_Mail As String = ""
        Dim o_Dispatch_mail As Object = Nothing, a_input() As String, a_IP_Reg() As Object, b_ As Boolean
        Dim a_Summ() As Object = Nothing : a_input = Nothing : a_IP_Reg = Nothing
        Try
            g_Excel = CreateObject("Excel.Application")
        Catch ex As Exception
            MsgBox("Ошибка при открытии Excel !!!", MsgBoxStyle.Critical, "ОШИБКА !!!")
        End Try

        b_ = STAT_Cod.Form_ARM_Load(bb_ERR)
        ' Any non-empty MAIL_ value under STAT_WIN turns on the Outlook attempt; an empty or
        ' missing value leaves g_Mail Nothing.
        s_Mail = STAT_Cod.Parameter_From_Cnf(g_A_CNF, "MAIL_", "STAT_WIN").Trim
        If s_Mail.Length > 0 Then
            Try
                ' Menu_Mail is enabled only if both Outlook and its MAPI namespace are obtained
                ' without an exception; a failure is swallowed and the menu keeps its designer
                ' state.
                g_Mail = CreateObject("Outlook.Application")
                o_Dispatch_mail = g_Mail.GetNamespace("MAPI")
                Menu_Mail.Enabled = True
            Catch ex As Exception

            End Try
        End If

        ' The summation menu stays enabled only when V_Not_Summ is false, g_a_Summ exists and its
        ' first entry lists more than one input.
        If STAT_VV.V_Not_Summ(g_A_CNF) Then
            Menu_Summ.Enabled = False
        ElseIf IsNothing(g_a_Summ) Then
            Menu_Summ.Enabled = False
        Else
            a_Summ = g_a_Summ(0)
            a_input = a_Summ(0)(1)
            ' Worked case: an input array of {"A"} has Length 1 and disables Menu_Summ, while
            ' {"A","B"} leaves it enabled.
            If a_input.Length = 1 Then Menu_Summ.Enabled = False
        End If

        b_ = STAT_Cod.In_A_Cnf(g_A_CNF, "TERMINAL", "STAT_WIN")
        b_ = b_ Or STAT_Cod.In_A_Cnf(g_A_CNF, "ТЕРМИНАЛ", "STAT_WIN")

    End Sub

    ''' <summary>
    ''' Shows a message and refocuses the box but never sets e.Cancel. Other handlers still run CInt
    ''' on Text_MM.Text and assume the value is numeric.
    ''' </summary>
    Private Sub Text_MM_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Text_MM.Validating
        If IsNumeric(Text_MM.Text) = False Then
            MsgBox("Нечисловое значение месяца !!!", MsgBoxStyle.Critical, "ОШИБКА !!!") : Text_MM.Focus()
        ElseIf Text_MM.Text.Length > 2 Then
            MsgBox("Длина номера месяца больше 2 !!!", MsgBoxStyle.Critical, "ОШИБКА !!!") : Text_MM.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the month check; Substring(2) elsewhere expects a four-digit year, e.g.
    ''' "2015" gives "15".
    ''' </summary>
    Private Sub Text_YYYY_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Text_YYYY.Validating
        If IsNumeric(Text_YYYY.Text) = False Then
            MsgBox("Нечисловое значение года !!!", MsgBoxStyle.Critical, "ОШИБКА !!!") : Text_YYYY.Focus()
        ElseIf Text_YYYY.Text.Length > 4 Then
            MsgBox("Длина года больше 4 !!!", MsgBoxStyle.Critical, "ОШИБКА !!!") : Text_YYYY.Focus()
        End If
    End Sub

    Private Sub Tree_View_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Tree_View.KeyPress
        ' Enter (character 13) on a selected node does the same as Menu_Calc: computes the query
        ' named by the node text.
        If e.KeyChar = ChrW(13) AndAlso IsNothing(Tree_View.SelectedNode) = False Then
            STAT_Calc.Pasp_Calc(Tree_View.SelectedNode.Text)
        End If
    End Sub


    Private Sub Tree_View_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles Tree_View.AfterSelect
        STAT_Cod.TreeView_AfterSelect()
    End Sub

    ''' <summary>
    ''' Every expansion goes through STAT_Cod.Tree_Expand, which is why the Reorg and Copy handlers
    ''' collapse nodes first.
    ''' </summary>
    Private Sub Tree_View_BeforeExpand(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles Tree_View.BeforeExpand
        STAT_Cod.Tree_Expand(e.Node)
    End Sub


    Private Sub Menu_Exit_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Exit.Click
        Close()
    End Sub

    Private Sub Menu_Del_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Del.Click
        STAT_Cod.MenuDel()
    End Sub

    Private Sub Menu_Paket_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Paket.Click
        STAT_Cod.MenuPaket()
    End Sub

    Private Sub Menu_Calc_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Calc.Click
        ' Without a selected node there is no query text to compute, so the user is told and
        ' nothing runs.
        If IsNothing(Tree_View.SelectedNode) = True Then MsgBox("Не выделен запрос !!!", MsgBoxStyle.Information) : Exit Sub
        STAT_Calc.Pasp_Calc(Tree_View.SelectedNode.Text)
    End Sub

    Private Sub Menu_App_Click(sender As System.Object, e As System.EventArgs) Handles Menu_App.Click
        STAT_Cod.MenuApp()
    End Sub


    Private Sub Menu_Export_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Export.Click
        ' Clearing g_b_Exp_Per makes Stat_Export open in its plain mode; Menu_Exp_Period_Click
        ' opens it with the flag set.
        g_b_Exp_Per = False : Stat_Export.ShowDialog()
    End Sub

    Private Sub Menu_Summ_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Summ.Click
        STAT_Summ.ShowDialog()
    End Sub

    Private Sub Menu_ChangeCod_Click(sender As System.Object, e As System.EventArgs) Handles Menu_ChangeCod.Click
        STAT_ChCod.ShowDialog()
    End Sub

    Private Sub Menu_MMYYYY_Click(sender As System.Object, e As System.EventArgs) Handles Menu_MMYYYY.Click
        STAT_Period.ShowDialog()
    End Sub

    Private Sub Menu_FormCod_Click(sender As System.Object, e As System.EventArgs) Handles Menu_FormCod.Click
        b_FormCod = True : STAT_FFF.ShowDialog()
    End Sub

    Private Sub Menu_FormData_Click(sender As System.Object, e As System.EventArgs) Handles Menu_FormData.Click
        b_FormCod = False : STAT_FFF.ShowDialog()
    End Sub

    Private Sub Menu_FormAdd_Click(sender As System.Object, e As System.EventArgs) Handles Menu_FormAdd.Click
        STAT_FormAdd.ShowDialog()
    End Sub

    Private Sub Menu_Format_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Format.Click
        STAT_Format.ShowDialog()
    End Sub

    Private Sub Menu_Rename_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Rename.Click
        STAT_Cod.MenuRename()
    End Sub

    Private Sub Menu_Razdel_APP_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Razdel_APP.Click
        STAT_Cod.MenuRazdel()
    End Sub


    Private Sub Menu_Razdel_Ren_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Razdel_Ren.Click
        STAT_Cod.MenuRazdel_Ren()
    End Sub

    Private Sub Menu_Razdel_Del_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Razdel_Del.Click
        STAT_Cod.MenuRazdel_Del()
    End Sub


    Private Sub Menu_Edit_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Edit.Click
        STAT_Cod.MenuEdit()
    End Sub

    Private Sub Menu_Import_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Import.Click
        Stat_Import.ShowDialog()
    End Sub

    Private Sub Menu_Load_TXT_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Load_TXT.Click
        g_Ext = ".TXT" : Stat_LoadDD.ShowDialog()
    End Sub

    Private Sub Menu_ZaposInter_Click(sender As System.Object, e As System.EventArgs) Handles Menu_ZaposInter.Click
        STAT_Z.ShowDialog()
    End Sub

    Private Sub Menu_VV_Click(sender As System.Object, e As System.EventArgs) Handles Menu_VV.Click

    End Sub

    ''' <summary>
    ''' Chooses between two meanings of the combo text. If STAT_Cod.F_Str finds no region part
    ''' before " -", the text is stored as g_Shif. Otherwise that part becomes g_Cod_Reg. Either way
    ''' the selected query is recomputed.
    ''' </summary>
    Private Sub Combo_Box_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Combo_Box.SelectedIndexChanged
        Dim s_Str, s, s_s As String
        s = Combo_Box.Text : s_Str = STAT_Cod.F_Str(s, " -", s)
        If s_Str.Length = 0 Then
            ' Recalculation happens only while the combo is visible, and it uses
            ' Tree_View.SelectedNode, which must then be non-null.
            If Combo_Box.Visible = True Then
                ' The last character of s is dropped before trimming and upper-casing, e.g. a text
                ' ending in ")" loses that bracket; the earlier F_Str result is overwritten
                ' immediately.
                s_s = STAT_Cod.F_Str(s, "(", s) : s_s = s.Substring(0, s.Length - 1) : s_s = s_s.Trim.ToUpper : g_Shif = s_s
                STAT_Calc.Pasp_Calc(Tree_View.SelectedNode.Text)
            End If
        Else
            If Combo_Box.Visible = True Then
                g_Cod_Reg = CInt(s_Str)
                STAT_Calc.Pasp_Calc(Tree_View.SelectedNode.Text)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Collapses the selected directory node, or the parent of a selected file node, before the
    ''' dialog opens. When the user expands it again, BeforeExpand calls Tree_Expand and rebuilds
    ''' the listing after any changes.
    ''' </summary>
    Private Sub Menu_Reorg_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Reorg.Click
        Dim oNode_P, oNode As System.Windows.Forms.TreeNode, sDir As String
        oNode = Tree_View.SelectedNode
        If IsNothing(oNode) = False Then
            sDir = oNode.Tag
            If Directory.Exists(sDir) Then
                oNode.Collapse()
            ElseIf IsNothing(oNode.Parent) = False Then
                oNode_P = oNode.Parent : sDir = oNode_P.Tag : oNode_P.Collapse()
            End If
        End If
        Stat_Reorg.ShowDialog()
    End Sub

    ''' <summary>
    ''' Same collapse step as Menu_Reorg_Click, so the tree is rebuilt on the next expand after
    ''' Stat_Copy finishes.
    ''' </summary>
    Private Sub Menu_Copy_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Copy.Click
        Dim oNode_P, oNode As System.Windows.Forms.TreeNode, sDir As String
        oNode = Tree_View.SelectedNode
        If IsNothing(oNode) = False Then
            sDir = oNode.Tag
            If Directory.Exists(sDir) Then
                oNode.Collapse()
            ElseIf IsNothing(oNode.Parent) = False Then
                oNode_P = oNode.Parent : sDir = oNode_P.Tag : oNode_P.Collapse()
            End If
        End If
        Stat_Copy.ShowDialog()

    End Sub

    Private Sub Menu_Update_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Update.Click
        Stat_Update.ShowDialog()
    End Sub

    Private Sub Menu_Mail_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Mail.Click
        STAT_mail.ShowDialog()
    End Sub

    Private Sub Menu_Exp_Period_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Exp_Period.Click
        g_b_Exp_Per = True
        Stat_Export.ShowDialog()
    End Sub

    ''' <summary>
    ''' Hides the period buttons, clears g_a_Dat and asks F_Otchet__ to fill it; if it is still
    ''' Nothing the dialog is not opened.
    ''' </summary>
    Private Sub Menu_Otch_Click1(sender As System.Object, e As System.EventArgs) Handles Menu_Otch.Click
        STAT_Otchet.Button_FFF_YYMM.Visible = False : STAT_Otchet.Button_YYMM.Visible = False
        g_b_Otch_Per = False
        g_a_Dat = Nothing
        STAT_Otchet.F_Otchet__(g_a_Dat, g_A_Form, g_A_CNF)
        If IsNothing(g_a_Dat) Then
            MsgBox("Нет данных !!!", MsgBoxStyle.Information) : Exit Sub
        End If
        STAT_Otchet.ShowDialog()
    End Sub

    ''' <summary>
    ''' Shows the period buttons and opens STAT_Otchet without prefilling g_a_Dat, unlike
    ''' Menu_Otch_Click1.
    ''' </summary>
    Private Sub Menu_OtchPer_Click(sender As System.Object, e As System.EventArgs) Handles Menu_OtchPer.Click
        STAT_Otchet.Button_FFF_YYMM.Visible = True : STAT_Otchet.Button_YYMM.Visible = True
        g_b_Otch_Per = True
        STAT_Otchet.ShowDialog()
    End Sub

    Private Sub Menu_Imp_All_Period_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Imp_All_Period.Click
        ' Resets b_DIAG, which Menu_Load_allTXT_Click may have left True, because both menus share
        ' the same dialog instance.
        Stat_Imp_All_Period.b_DIAG = False
        Stat_Imp_All_Period.ShowDialog()
    End Sub


    Private Sub Menu_EditDoc_Click(sender As System.Object, e As System.EventArgs) Handles Menu_EditDoc.Click
        Dim S_Fname As String
        Dim co_Excel As Object = Nothing, wDoc As Object = Nothing
        ' Both the node and its Tag are needed, since the document path comes from Tag.
        If IsNothing(Tree_View.SelectedNode) OrElse IsNothing(Tree_View.SelectedNode.Tag) Then MsgBox("Не выделен запрос !!!", MsgBoxStyle.Information) : Exit Sub
        S_Fname = Tree_View.SelectedNode.Tag : co_Excel = Nothing : wDoc = Nothing
        ' Removes the last four characters, i.e. a dot and a three-letter extension, e.g.
        ' "C:\Q\R1.TXT" becomes "C:\Q\R1"; a shorter Tag makes Substring throw.
        S_Fname = S_Fname.Substring(0, S_Fname.Length - 4)
        ' Prefers a .DOC file in Word. Otherwise a visible Excel opens the .XLS or the .HTM file;
        ' if neither exists, Excel stays open and empty.
        If File.Exists(S_Fname & ".DOC") Then
            wDoc = CreateObject("Word.Application") : wDoc.visible = True
            wDoc.Documents.Open(S_Fname & ".DOC")
        Else
            co_Excel = CreateObject("Excel.Application") : co_Excel.visible = True
            If File.Exists(S_Fname & ".XLS") Then
                co_Excel.Workbooks.Open(S_Fname & ".XLS")
            ElseIf File.Exists(S_Fname & ".HTM") Then
                co_Excel.Workbooks.Open(S_Fname & ".HTM")
            End If
        End If
    End Sub


    Private Sub Tree_View_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Tree_View.DoubleClick
        Tree__Click()
    End Sub

    ''' <summary>
    ''' Always returns False. Directory.Exists is false for a missing or null Tag, so such nodes
    ''' fall through to Pasp_Calc on the node text.
    ''' </summary>
    Private Function Tree__Click() As Boolean
        Dim Tree_Show As Boolean = False
        Dim oNode As System.Windows.Forms.TreeNode, sDir As String
        oNode = Tree_View.SelectedNode
        If IsNothing(oNode) = True Then Return Tree_Show
        sDir = Tree_View.SelectedNode.Tag
        If Directory.Exists(sDir) Then STAT_Cod.TreeView_AfterSelect() : Return Tree_Show
        STAT_Calc.Pasp_Calc(Tree_View.SelectedNode.Text)
        Return Tree_Show
    End Function


    Private Sub Menu_Form_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Form.Click
        b_FormCod = True : STAT_FFF.ShowDialog()
    End Sub


    Private Sub Menu_LOG_PERIOD_Click(sender As System.Object, e As System.EventArgs) Handles Menu_LOG_PERIOD.Click
        Stat_Log_PERIOD.ShowDialog()
    End Sub

    Private Sub Menu_Уд_Подр_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Уд_Подр.Click
        Dim sMM_, sYY_ As String
        ' Builds the period arguments, e.g. month "3" through STAT_Cod.N_Char and year "2015" cut
        ' to "15".
        sMM_ = STAT_Cod.N_Char(CInt(Text_MM.Text)) : sYY_ = Text_YYYY.Text.Substring(2)
        b_0_Podr = False
        STAT_Cod.Menu_DELPodr(sYY_, sMM_)
    End Sub

    Private Sub Menu_УдалениеПодр0_Click(sender As System.Object, e As System.EventArgs) Handles Menu_УдалениеПодр0.Click
        Dim sMM_, sYY_ As String
        sMM_ = STAT_Cod.N_Char(CInt(Text_MM.Text)) : sYY_ = Text_YYYY.Text.Substring(2)
        b_0_Podr = True
        STAT_Cod.Menu_DELPodr(sYY_, sMM_)
    End Sub

    Private Sub Menu_Load_1_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Load_1.Click
        g_Ext = ".TXT" : Stat_LoadDD.ShowDialog()
    End Sub

    Private Sub Menu_Load_allTXT_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Load_allTXT.Click
        ' b_DIAG is set True here; Menu_Imp_All_Period_Click sets it back.
        Stat_Imp_All_Period.b_DIAG = True
        Stat_Imp_All_Period.ShowDialog()
    End Sub

    ''' <summary>
    ''' Collects the data folders of the chosen period under g_Dir_Dat and passes them to
    ''' STAT_Cod.DDD_Archive; if none match, only a message is shown.
    ''' </summary>
    Private Sub Menu_Архивировать_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Архивировать.Click
        Dim a_Dir() As String = Nothing
        Call V_Dir_Dat(a_Dir, g_Dir_Dat)
        If IsNothing(a_Dir) Then MsgBox(g_Dir_Dat, MsgBoxStyle.Information, "Нет данных !!!") : Exit Sub
        STAT_Cod.DDD_Archive(a_Dir)
    End Sub

    ''' <summary>
    ''' Returns False on every path; the result is a_Dir, which gets each subfolder of s_Dir_Dat
    ''' whose upper-cased name has the period key between "DAT_" and ".". If nothing matches, a_Dir
    ''' keeps what the caller passed in, Nothing in every caller here.
    ''' </summary>
    Private Function V_Dir_Dat(ByRef a_Dir() As String, s_Dir_Dat As String) As Boolean
        Dim b_Err As Boolean = False, i_ As Integer = 0, sYYMM_, a_DAT_() As String, s_Arro As String = "", s_Arro_ As String = ""
        ' Period key: "2015" & N_Char(3) gives "201503" if N_Char pads to two digits, and
        ' Substring(2) cuts it to "1503".
        sYYMM_ = Text_YYYY.Text & STAT_Cod.N_Char(CInt(Text_MM.Text)) : a_DAT_ = Nothing
        sYYMM_ = sYYMM_.Substring(2)
        a_DAT_ = Directory.GetDirectories(s_Dir_Dat)
        ' An empty s_Dir_Dat shows a message and returns before a_Dir is touched.
        If a_DAT_.Length = 0 Then MsgBox(s_Dir_Dat, MsgBoxStyle.Information, "Нет данных !!!") : Return b_Err
        Array.Sort(a_DAT_)
        For i_ = 0 To a_DAT_.Length - 1
            s_Arro = a_DAT_(i_).ToUpper : s_Arro = STAT_Cod.F_Str(s_Arro, "DAT_", s_Arro_) : s_Arro = STAT_Cod.F_Str(s_Arro_, ".", s_Arro_)
            If s_Arro = sYYMM_ Then STAT_Cod.A_AddS(a_Dir, a_DAT_(i_).ToUpper)
        Next
        Return b_Err
    End Function

    ''' <summary>
    ''' Finds the highest numeric suffix among archive folder paths, taking the text after the last
    ''' "-" of entries for which F_Str reports a "(" part. Candidates are sorted as strings and the
    ''' last one is formatted with N_Char_ to three characters. With no candidate the result is
    ''' "000".
    ''' </summary>
    Private Function V_SSS_Max(aa() As String) As String
        Dim b_Err As Boolean = False, s, s_ As String, a_SSS_() As String, i_ As Integer
        a_SSS_ = Nothing
        For i_ = 0 To aa.Length - 1
            s = aa(i_) : s_ = "" : s = STAT_Cod.F_Str(s, "(", s_)
            If s_.Length > 0 Then
                ' With no "-" at all, LastIndexOf returns -1 and the whole remaining string is
                ' tested with IsNumeric.
                s_ = s.Substring(s.LastIndexOf("-") + 1) : s_ = s_.Trim
                If s_.Length > 0 Then
                    If IsNumeric(s_) Then
                        STAT_Cod.A_AddS(a_SSS_, s_)
                    End If
                End If
            End If
        Next
        If IsNothing(a_SSS_) Then
            s_ = "000"
        Else
            If a_SSS_.Length > 1 Then Array.Sort(a_SSS_)
            s_ = a_SSS_(a_SSS_.Length - 1) : s_ = STAT_Cod.N_Char_(CInt(s_), 3)
        End If
        Return s_
    End Function

    ''' <summary>
    ''' Narrows a list of archive folders to one folder per data code: the copy with the highest
    ''' suffix. Codes are taken from names matching the period key and de-duplicated. For each code,
    ''' V_SSS_Max picks the top suffix and a second search fetches that folder. a_Dir_Arch is then
    ''' replaced with the result, or Nothing.
    ''' </summary>
    Private Function V_Dir_Arch(ByRef a_Dir_Arch() As String, s_Dir_Arch As String) As Boolean
        Dim b_Err As Boolean = False, i_ As Integer = 0, i__ As Integer = 0, sYYMM_, a_DAT_(), a_SSS_(), a_() As String, s_Arro As String = "", s_Arro_ As String = ""
        sYYMM_ = Text_YYYY.Text & STAT_Cod.N_Char(CInt(Text_MM.Text)) : a_DAT_ = Nothing : a_SSS_ = Nothing : a_ = Nothing
        sYYMM_ = sYYMM_.Substring(2)
        For i_ = 0 To a_Dir_Arch.Length - 1
            s_Arro = a_Dir_Arch(i_).ToUpper : s_Arro = STAT_Cod.F_Str(s_Arro, "DAT_", s_Arro_) : s_Arro = STAT_Cod.F_Str(s_Arro_, ".", s_Arro_)
            If s_Arro = sYYMM_ Then
                ' Keeps the code up to the first space, e.g. "001 - 002 (x)" yields "001", so
                ' copies of the same code collapse into one entry.
                s_Arro = STAT_Cod.F_Str(s_Arro_, " ", s_Arro_)
                If IsNothing(a_) = True Then
                    STAT_Cod.A_AddS(a_, s_Arro)
                Else
                    If STAT_Cod.A_ScanS(a_, s_Arro) = -1 Then
                        STAT_Cod.A_AddS(a_, s_Arro)
                    End If
                End If
            End If
        Next
        If IsNothing(a_) = True Then
            ' With no matching code the message is shown and a_Dir_Arch is returned unchanged.
            MsgBox("Нет архивных данных !!!", MsgBoxStyle.Information, "Для данного отчетного периода.") : Return b_Err
        End If
        Array.Sort(a_)
        For i_ = 0 To a_.Length - 1
            a_DAT_ = Directory.GetDirectories(s_Dir_Arch, "DAT_" & sYYMM_ & "." & a_(i_) & "*")
            If a_DAT_.Length > 0 Then
                s_Arro = V_SSS_Max(a_DAT_)
                ' "000" means no numbered copy was found for this code, so the code adds nothing.
                If s_Arro > "000" Then
                    ' Worked case: folders "DAT_1503.001 - 001 (x)" and "DAT_1503.001 - 002 (x)"
                    ' give max "002", and this search returns only the second, which is kept.
                    a_DAT_ = Directory.GetDirectories(s_Dir_Arch, "DAT_" & sYYMM_ & "." & a_(i_) & " - " & s_Arro & "*")
                    If a_DAT_.Length > 0 Then
                        STAT_Cod.A_AddS(a_SSS_, a_DAT_(0))
                    End If
                End If
            End If
        Next
        If IsNothing(a_SSS_) Then
            a_Dir_Arch = Nothing
        Else
            a_Dir_Arch = a_SSS_
        End If
        Return b_Err
    End Function

    ''' <summary>
    ''' Writes the collected differences as an HTML page and opens it in Internet Explorer. Returns
    ''' True only when starting the browser fails. Returns False when the empty file cannot be
    ''' created beforehand, when the page is written and shown, and when the final write fails after
    ''' its message.
    ''' </summary>
    Private Function View_Compare_PER(aa() As String, a_Reg() As Object) As Boolean
        ' The file name carries the F_Now stamp and is written into the current directory, so each
        ' comparison gets its own page.
        Dim b_Err As Boolean = False, i_ As Integer, s As String = "", s_HTM As String = IO.Directory.GetCurrentDirectory & "\" & "V_ARCHIVE-" & STAT_Calc.F_Now() & ".HTM"
        Dim oBrowserApp As Object
        Try
            ' Writing an empty file first checks that the location is writable before any HTML is
            ' built.
            System.IO.File.WriteAllText(s_HTM, "", System.Text.Encoding.Default)
        Catch ex As Exception
            Return False
        End Try
        If Not (File.Exists(s_HTM)) Then Return False
        ' The page declares windows-1251 while Encoding.Default writes with the system ANSI code
        ' page.
        Dim s_0 As String = s : Dim sHtmlPage As String = "<html>" & "<head>" & "<meta http-equiv='Content-Language' content='ru'>" & "<meta http-equiv='Content-Type' content='text/html; charset=windows-1251'>" & "<meta name='GENERATOR' content='Microsoft FrontPage 4.0'>" & "<meta name='ProgId' content='FrontPage.Editor.Document'>" & "<title>СРАВНЕНИЕ ДАННЫХ С АРХИВОМ.</title>" & "</head>" & "<body>" & "<div align='left'>" & "<table border='1' cellspacing='1'>"
        For i_ = 0 To aa.GetUpperBound(0)
            ' Each difference line gets a closing row and table tag; STAT_VV.ADD_Compare then
            ' appends its own markup for aa(i_) to the same string.
            sHtmlPage &= "<tr>" & "<td>" & s_0 & "</td></tr></table>" : STAT_VV.ADD_Compare(aa(i_), sHtmlPage)
        Next
        sHtmlPage &= "</table>" & "</div>" & "</body></html>"
        Try
            System.IO.File.WriteAllText(s_HTM, sHtmlPage, System.Text.Encoding.Default)
            Try
                oBrowserApp = CreateObject("InternetExplorer.application")
                If Not oBrowserApp.Visible = True Then oBrowserApp.Visible = True
                oBrowserApp.navigate(s_HTM)
            Catch ex As Exception
                b_Err = True
                MsgBox("Ошибка при запуске InternetExplorer !!!", MsgBoxStyle.Critical, ex.Message) : Exit Try
            End Try
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Ошибка записи в файл !!!")
        End Try
        Return b_Err
    End Function

    Private Sub Menu_Load_XLS_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Load_XLS.Click
        g_Ext = ".XLS" : Stat_LoadDD.ShowDialog()
    End Sub

    Private Sub СгруппироватьПоПодразделениямToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles Menu_СгруппироватьПоПодразделениям.Click
        ' Differs from the ".XLS" set by Menu_Load_XLS_Click only by the missing dot; the value of
        ' g_Ext is all that sets this item apart from that one when Stat_LoadDD opens.
        g_Ext = "XLS" : Stat_LoadDD.ShowDialog()
    End Sub

    Private Sub Menu_Классификатор_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Классификатор.Click
        Form_Классификатор.ShowDialog()

    End Sub

    Private Sub Menu_Классификатор_Редактировать_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Классификатор_Редактировать.Click
        Form_Классификатор.ShowDialog()
    End Sub

    Private Sub Menu_Классификатор_ПрошлыеГоды_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Классификатор_ПрошлыеГоды.Click
        Form_OLD_Классификатор.ShowDialog()
    End Sub

    Private Sub menu_ФормированиеСумматоров_Click(sender As System.Object, e As System.EventArgs) Handles menu_ФормированиеСумматоров.Click
        Form_SUMM.ShowDialog()
    End Sub

    Private Sub ПоОднойГрафеДляВсехПодразделенийToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ПоОднойГрафеДляВсехПодразделенийToolStripMenuItem.Click
        Form_vv_1_gr.ShowDialog()
    End Sub

    ''' <summary>
    ''' Compares the live data of the chosen period with its newest archived copy. Live folders must
    ''' exist, and the archive root comes from F_Dir_ARCHIVE. V_Dir_Dat and then V_Dir_Arch reduce
    ''' the archive list to one folder per code. Each archived file that has a live counterpart is
    ''' passed to STAT_VV.F_Compare, which collects differences into aa.
    ''' </summary>
    Private Sub Menu_Сравнение_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Сравнение.Click
        Dim a_Dir() As String = Nothing, aa() As String = Nothing, a_Dat() As String = Nothing, b_Err As Boolean = False, i_ As Integer = 0, j_ As Integer = 0
        Dim sLoc_Dir_Dat As String = g_Dir_Dat
        Dim loc_Dir_Arch_Arch As String = STAT_Cod.F_Dir_ARCHIVE(sLoc_Dir_Dat, b_Err)
        Dim s_, sLoc_File, sLoc_DAT, s_0, sTXT, s_LocServer As String
        s_ = "" : sLoc_DAT = "" : s_0 = Me.Text : sLoc_File = "" : sTXT = "" : aa = Nothing : a_Dat = Nothing : a_Dir = Nothing
        Call V_Dir_Dat(a_Dir, g_Dir_Dat) : If IsNothing(a_Dir) = True Then MsgBox(g_Dir_Dat, MsgBoxStyle.Information, "Нет данных !!!") : Exit Sub
        Call V_Dir_Dat(a_Dat, loc_Dir_Arch_Arch) : If IsNothing(a_Dat) = True Then MsgBox(loc_Dir_Arch_Arch, MsgBoxStyle.Information, "Нет архивных данных !!!") : Exit Sub
        Call V_Dir_Arch(a_Dat, loc_Dir_Arch_Arch) : If IsNothing(a_Dat) = True Then MsgBox(loc_Dir_Arch_Arch, MsgBoxStyle.Information, "Нет архивных данных !!!") : Exit Sub
        Array.Sort(a_Dat)
        For i_ = 0 To a_Dat.Length - 1
            ' The form caption shows the archive folder being processed and is restored from s_0
            ' when the loop ends.
            s_ = a_Dat(i_) : Me.Text = s_.Substring(s_.LastIndexOfAny("\/".ToCharArray) + 1)
            ' Only files whose extension is exactly two characters are compared.
            Dim a_File() As String = Directory.GetFiles(s_, "*.??")
            If a_File.Length > 0 Then
                Array.Sort(a_File)
                For j_ = 0 To a_File.Length - 1
                    s_ = a_Dat(i_) : sTXT = a_File(j_)
                    s_LocServer = s_.Replace("ARCH\", "")
                    ' Maps the archive folder back to the live one. "ARCH\" is removed, then 13
                    ' characters are kept from "\DAT" (or "/DAT", as Mono lists it): "\DAT_" (5) + YYMM
                    ' (4) + "." (1) + a 3-character code (3), e.g. "\DAT_1503.001". g_Dir_Dat is joined
                    ' directly in front, so it must not end with a backslash.
                    s_LocServer = g_Dir_Dat & s_LocServer.Substring(s_LocServer.Replace("/", "\").LastIndexOf("\DAT"), 13)
                    s_ = sTXT.Substring(sTXT.LastIndexOfAny("\/".ToCharArray) + 1)
                    sLoc_File = s_LocServer & "\" & s_
                    If File.Exists(sLoc_File) Then
                        ' The data code is the last three characters of the live folder, e.g.
                        ' "...\DAT_1503.001" gives "001".
                        sLoc_DAT = s_LocServer.Substring(s_LocServer.Length - 3)
                        b_Err = STAT_VV.F_Compare(aa, sTXT, sLoc_File, s_, sLoc_DAT)
                        ' Exit For leaves only the file loop; the outer loop goes on with the next
                        ' archive folder.
                        If b_Err = True Then Exit For
                    End If
                Next
            End If
        Next
        Me.Text = s_0
        ' No collected difference means the archive matches, so the HTML page is skipped.
        If IsNothing(aa) = True Then
            MsgBox("Сравнение с архивом завершено !!!", MsgBoxStyle.Information, "Расхождений не найдено !!!") : Exit Sub
        End If
        View_Compare_PER(aa, g_A_Reg)
    End Sub

    Private Sub menu_ВВОД_ДАННЫХ_Click(sender As System.Object, e As System.EventArgs) Handles menu_ВВОД_ДАННЫХ.Click
        STAT_VV.ShowDialog()
    End Sub

    Private Function F_() As Boolean
        Dim b_ As Boolean = False
        Return b_
    End Function

End Class
