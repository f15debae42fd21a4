' A data-entry window for one cell of the STAT_VV grid. On load it reads the current row, column,
' month and year from STAT_VV, derives a section number and a version key, sets the title, and has
' Load_DD fill Data_DD. It then sets the movement direction from a marker file and sets b_Save. On
' closing it derives the same section again and saves through MenuSaveClick when allowed. Closing
' only works as intended after Load has run, because Load is what sets b_Save.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class STAT_VVOD
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Unlike the other flags, this one is Public so outside code can set it. It defaults to False.
    ''' </summary>
    Public g_Retro As Boolean = False         ' - Ретроверсия !!!
    Dim g_Edit As Boolean = False             ' - Режим редактирвания
    ''' <summary>
    ''' Only the last step of Load sets this True. FormClosing saves only while both this flag and
    ''' Menu_ExitWrite.Enabled are True, so a Load that throws partway through never leads to a save
    ''' on close.
    ''' </summary>
    Dim b_Save As Boolean = False             ' - Сохранение
    Dim g_CurrentCell As Int32 = -1
    Dim g_a_DD As Object() = Nothing          ' - Значения по ДД
    Dim g_a_Dec As Object() = Nothing         ' - Значения по унифицированной форме
    Dim g_a_Calc As Object() = Nothing        ' - Расчетные значения
    Dim g_a_N_Str As String() = Nothing       ' - Наименования строк
    ''' <summary>
    ''' Load sets this to the year text followed by N_Char of the month number.
    ''' </summary>
    Dim g_YYYYMM As String = ""               ' - Дата версии (YYYY+MM)
    Dim N_LINK As Int32 = 0                   ' - Ссылки на формат 0.0 таблицы [3]
    Dim N_LINK_FFF As Int32 = 1
    Dim N_LINK_RR As Int32 = 2
    Dim N_LINK_YEAR As Int32 = 3
    '_ Месяц с/без запретом корректировки
    Dim N_LINK_MOUNTH As Int32 = 4
    '_ Расчет погашенных стажировок - только для декабря
    Dim N_POZ_BASE_PER As Int32 = 5
    '_ Расчет эфф искл фикс пенс по ПЛАТ рессорам - только для декабря
    Dim N_LINK_FIX As Int32 = 6
    ''' <summary>
    ''' These are fixed positions 0 to 8 in a DD table row. Changing one value without the others
    ''' makes the positions collide or leave gaps.
    ''' </summary>
    Dim N_DD_LEFT As Int32 = 0                ' - Наименования строк для таблицы DD
    Dim N_DD_FFF As Int32 = 1
    Dim N_DD_RR As Int32 = 2
    Dim N_DD_YEAR As Int32 = 3
    Dim N_DD_MOUNTH As Int32 = 4
    Dim N_DD_COD As Int32 = 5
    Dim N_DD_STR As Int32 = 6
    Dim N_DD_GR As Int32 = 7
    Dim N_DD_ELEMENT As Int32 = 8

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base Dispose run even if disposing the component container
        ' throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.Menu_Save = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Move = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_MoveRight = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_MoveDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Zero = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_VArch = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Print = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Exit = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_ExitWrite = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Exit_NotWrite = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_TestDD = New System.Windows.Forms.ToolStripMenuItem()
        Me.Data_DD = New System.Windows.Forms.DataGridView()
        Me.Menu_VArch1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_VArch2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.Data_DD, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Save, Me.Menu_Move, Me.Menu_Zero, Me.Menu_VArch, Me.Menu_Print, Me.Menu_Exit})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(886, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'Menu_Save
        '
        Me.Menu_Save.Name = "Menu_Save"
        Me.Menu_Save.Size = New System.Drawing.Size(74, 20)
        Me.Menu_Save.Text = "Сохранить"
        '
        'Menu_Move
        '
        Me.Menu_Move.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_MoveRight, Me.Menu_MoveDown})
        Me.Menu_Move.Name = "Menu_Move"
        Me.Menu_Move.Size = New System.Drawing.Size(89, 20)
        Me.Menu_Move.Text = "Перемещение"
        '
        'Menu_MoveRight
        '
        Me.Menu_MoveRight.Name = "Menu_MoveRight"
        Me.Menu_MoveRight.Size = New System.Drawing.Size(130, 22)
        Me.Menu_MoveRight.Text = "по строкам"
        '
        'Menu_MoveDown
        '
        Me.Menu_MoveDown.Checked = True
        Me.Menu_MoveDown.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Menu_MoveDown.Name = "Menu_MoveDown"
        Me.Menu_MoveDown.Size = New System.Drawing.Size(130, 22)
        Me.Menu_MoveDown.Text = "по графам"
        '
        'Menu_Zero
        '
        Me.Menu_Zero.Name = "Menu_Zero"
        Me.Menu_Zero.Size = New System.Drawing.Size(69, 20)
        Me.Menu_Zero.Text = "Обнулить"
        '
        'Menu_VArch
        '
        Me.Menu_VArch.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_VArch1, Me.Menu_VArch2})
        Me.Menu_VArch.Name = "Menu_VArch"
        Me.Menu_VArch.Size = New System.Drawing.Size(50, 20)
        Me.Menu_VArch.Text = "Архив"
        '
        'Menu_Print
        '
        Me.Menu_Print.Name = "Menu_Print"
        Me.Menu_Print.Size = New System.Drawing.Size(56, 20)
        Me.Menu_Print.Text = "Печать"
        '
        'Menu_Exit
        '
        Me.Menu_Exit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_ExitWrite, Me.ToolStripSeparator1, Me.Menu_Exit_NotWrite, Me.ToolStripSeparator2, Me.Menu_TestDD})
        Me.Menu_Exit.Name = "Menu_Exit"
        Me.Menu_Exit.Size = New System.Drawing.Size(52, 20)
        Me.Menu_Exit.Text = "Выход"
        '
        'Menu_ExitWrite
        '
        Me.Menu_ExitWrite.Name = "Menu_ExitWrite"
        Me.Menu_ExitWrite.Size = New System.Drawing.Size(192, 22)
        Me.Menu_ExitWrite.Text = "Сохранить и выйти"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(189, 6)
        '
        'Menu_Exit_NotWrite
        '
        Me.Menu_Exit_NotWrite.Name = "Menu_Exit_NotWrite"
        Me.Menu_Exit_NotWrite.Size = New System.Drawing.Size(192, 22)
        Me.Menu_Exit_NotWrite.Text = "Выход без сохранения"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(189, 6)
        '
        'Menu_TestDD
        '
        Me.Menu_TestDD.Name = "Menu_TestDD"
        Me.Menu_TestDD.Size = New System.Drawing.Size(192, 22)
        Me.Menu_TestDD.Text = "Проверка тест-данных"
        '
        'Data_DD
        '
        Me.Data_DD.AllowUserToAddRows = False
        Me.Data_DD.AllowUserToDeleteRows = False
        Me.Data_DD.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Data_DD.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Data_DD.DefaultCellStyle = DataGridViewCellStyle2
        Me.Data_DD.Location = New System.Drawing.Point(0, 27)
        Me.Data_DD.Name = "Data_DD"
        Me.Data_DD.RowHeadersWidth = 55
        Me.Data_DD.Size = New System.Drawing.Size(886, 426)
        Me.Data_DD.TabIndex = 1
        '
        'Menu_VArch1
        '
        Me.Menu_VArch1.Name = "Menu_VArch1"
        Me.Menu_VArch1.Size = New System.Drawing.Size(240, 22)
        Me.Menu_VArch1.Text = "Сравнение текущего  состояния"
        '
        'Menu_VArch2
        '
        Me.Menu_VArch2.Name = "Menu_VArch2"
        Me.Menu_VArch2.Size = New System.Drawing.Size(240, 22)
        Me.Menu_VArch2.Text = "Сравнение версий"
        '
        'STAT_VVOD
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(886, 453)
        Me.Controls.Add(Me.Data_DD)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "STAT_VVOD"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Ввод данных."
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.Data_DD, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents Menu_Save As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Move As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_MoveRight As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_MoveDown As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Zero As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Print As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Exit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_ExitWrite As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Exit_NotWrite As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_TestDD As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Data_DD As System.Windows.Forms.DataGridView
    Friend WithEvents Menu_VArch As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_VArch1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_VArch2 As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Reads everything from the state of STAT_VV at the moment of opening, so STAT_VV must have a
    ''' current row and current cell. A month text that is not numeric makes CInt throw before
    ''' anything is loaded.
    ''' </summary>
    Private Sub STAT_VVOD_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' - Инициализация процедуры начальные покзатели
        Dim Err1 As Boolean, G_I_Str As Int32
        Dim G_I_Gr As Int32
        Dim G_D_Gr As String, G_D_Str As String
        Dim G_Card As String

        ' - Заголовк формы
        G_Card = STAT_Cod.N_Char(CInt(STAT_VV.Txt_MM.Text))
        '_ Версия форм в ЯЧЕЙКЕ
        g_YYYYMM = STAT_VV.Txt_YYYY.Text + G_Card
        '_ Номер строки
        G_D_Gr = CStr(STAT_VV.Data_Grid.CurrentRow.HeaderCell.Value)
        '_ Номер строки
        G_D_Str = CStr(STAT_VV.Data_Grid.CurrentRow.Cells(1).Value)
        '_ Номер графы
        G_I_Str = STAT_VV.Data_Grid.CurrentCell.ColumnIndex
        ' Columns 0 and 1 map to section 1, and later columns map to their index minus 1. So
        ' columns 0, 1 and 2 all give section 1, and column 5 gives section 4.
        If G_I_Str < 2 Then
            G_I_Gr = 1
        Else
            G_I_Gr = G_I_Str - 1
        End If
        ' The title shows the form name, section, month, year, the text of cell 1 and the row
        ' header in parentheses.
        Me.Text = STAT_VV.Combo_FFF.Text + ", раздел " + CType(G_I_Gr, String) + " [ " + STAT_VV.Txt_MM.Text + " " _
                 + STAT_VV.Txt_YYYY.Text + " ] - " + CType(G_D_Str, String) + " ( " + G_D_Gr + " )"

        ' - Расчеты
        Err1 = Load_DD(STAT.g_A_Form, STAT_VV.Combo_FFF.Text, G_I_Gr, STAT_VV.Txt_YYYY.Text, G_Card, G_D_Gr)

        '_____ Направление перехода
        G_Card = STAT_Cod.F_Dir(STAT.g_A_CNF, "EXPORT") + "\KEY_DOWN"
        ' Only whether the file exists matters, and its contents are never read. If it exists,
        ' movement goes down the column. If it is missing, movement goes along the row.
        If System.IO.File.Exists(G_Card) Then
            '_ Перемещение по графе
            Me.Menu_MoveDown.Checked = True
            Me.Menu_MoveRight.Checked = False
        Else
            Me.Menu_MoveDown.Checked = False
            Me.Menu_MoveRight.Checked = True
        End If
        ' The menu caption names whichever direction ended up checked.
        If Me.Menu_MoveRight.Checked Then
            Me.Menu_Move.Text = "Перемещение " + Me.Menu_MoveRight.Text
        Else
            Me.Menu_Move.Text = "Перемещение " + Me.Menu_MoveDown.Text
        End If

        '_____ Готовность к записи СОХРАНИТЬ
        Me.b_Save = True


    End Sub

    ''' <summary>
    ''' Saves when allowed, then removes this cell's lock file. A failed save cancels the close and
    ''' keeps the lock.
    ''' </summary>
    Private Sub STAT_VVOD_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Dim G_Card As String
        Dim G_Que As Boolean, Err1 As Boolean
        Dim G_Pap As String, G_D_Str As String, G_I_Str As Int32
        Dim G_I_Gr As Int32
        Dim G_VV As String

        '____ Номер форма
        G_VV = ""
        ' G_Pap is the trimmed result of F_Str applied to the form name with "-". It becomes the
        ' folder suffix of the lock path.
        G_Pap = STAT_Cod.F_Str(STAT_VV.Combo_FFF.Text, "-", G_VV).ToString.Trim
        '_ Месяц таблицы
        G_Card = STAT_Cod.N_Char(CInt(STAT_VV.Txt_MM.Text))
        '_ Номер строки
        G_D_Str = CStr(STAT_VV.Data_Grid.CurrentRow.HeaderCell.Value)
        '_ Номер графы
        G_I_Str = STAT_VV.Data_Grid.CurrentCell.ColumnIndex
        ' This must stay identical to the mapping in Load, or the lock name will not match the
        ' section that was opened.
        If G_I_Str < 2 Then
            G_I_Gr = 1
        Else
            G_I_Gr = G_I_Str - 1
        End If

        '____ Удаление файла блокировки
        G_Card = STAT.g_Dir_Dat + "\DAT_" + STAT_VV.Txt_YYYY.Text.Substring(2, 2) + G_Card + "." + G_Pap + "\" + G_D_Str _
                    + "." + STAT_Cod.N_Char(G_I_Gr) + ".LOCK"
        ' The lock path uses the last two digits of the year, so 2024 gives 24. A year text
        ' shorter than four characters throws here.

        '___ Проверка начальных условий
        G_Que = False
        ' Err1 starts as the default False. When no save runs, it stays False and the close goes
        ' ahead.
        If Me.Menu_ExitWrite.Enabled Then
            If Me.b_Save Then
                MenuSaveClick(sender, e, G_Que, Err1, Me.g_a_Dec)
            End If
        End If

        ' Cancelling here keeps the window open and leaves the lock file untouched, so the user
        ' can fix the data and try again.
        If Err1 Then
            e.Cancel = True
            Exit Sub
        End If

        ' The lock is removed only once the window closes. A read-only grid leaves the lock file
        ' in place.
        If Not Data_DD.ReadOnly Then
            ' If the lock file is already gone, the delete is simply skipped.
            If System.IO.File.Exists(G_Card) Then
                Try
                    System.IO.File.Delete(G_Card)
                Catch ex As Exception
                    ' A failed delete is only reported. The window still closes and the lock file
                    ' stays.
                    MsgBox(ex.Message, MsgBoxStyle.Critical, "Ошибка при удалении файла блокировки !!!")
                End Try
            End If
        End If

    End Sub

End Class
