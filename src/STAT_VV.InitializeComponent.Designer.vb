Partial Class STAT_VV
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.Menu_VV = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Log = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Log_Vib = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Exp = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Otchet = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_EXCEL = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_HTM = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_WORD = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_S = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Summ = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_SummV = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_A = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Arch = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Arch_V = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.menu_Восстановление = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_TYPE = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_TypeAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_TypeAbsent = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_RW = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_ReadOnly = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Write = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Del = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Удалить = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_УдалениеАрх = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Print = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_V_Dec = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_ПроцентВГруппе = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Spr_YYYYMM = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_VVOD_Str = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_ExpPodrALL = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_LOG_ALL = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Exit = New System.Windows.Forms.ToolStripMenuItem()
        Me.Txt_MM = New System.Windows.Forms.TextBox()
        Me.Txt_YYYY = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Combo_FFF = New System.Windows.Forms.ComboBox()
        Me.Label_RR = New System.Windows.Forms.Label()
        Me.Txt_RR = New System.Windows.Forms.TextBox()
        Me.Label_Str = New System.Windows.Forms.Label()
        Me.Txt_Str = New System.Windows.Forms.TextBox()
        Me.Button_Str = New System.Windows.Forms.Button()
        Me.Data_Grid = New System.Windows.Forms.DataGridView()
        Me.Progress_Bar = New System.Windows.Forms.ProgressBar()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.Data_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_VV, Me.Menu_Spr_YYYYMM, Me.Menu_VVOD_Str, Me.Menu_ExpPodrALL, Me.Menu_LOG_ALL, Me.Menu_Exit})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Padding = New System.Windows.Forms.Padding(8, 2, 0, 2)
        Me.MenuStrip1.Size = New System.Drawing.Size(1339, 28)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'Menu_VV
        '
        Me.Menu_VV.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Log, Me.Menu_Log_Vib, Me.Menu_Exp, Me.Menu_Otchet, Me.Menu_S, Me.Menu_A, Me.Menu_TYPE, Me.Menu_RW, Me.ToolStripSeparator1, Me.Menu_Del, Me.ToolStripSeparator2, Me.Menu_Print, Me.Menu_V_Dec, Me.menu_ПроцентВГруппе})
        Me.Menu_VV.Name = "Menu_VV"
        Me.Menu_VV.Size = New System.Drawing.Size(75, 24)
        Me.Menu_VV.Text = "СЕРВИС"
        '
        'Menu_Log
        '
        Me.Menu_Log.Name = "Menu_Log"
        Me.Menu_Log.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.L), System.Windows.Forms.Keys)
        Me.Menu_Log.Size = New System.Drawing.Size(336, 24)
        Me.Menu_Log.Text = "Логический контроль"
        '
        'Menu_Log_Vib
        '
        Me.Menu_Log_Vib.Name = "Menu_Log_Vib"
        Me.Menu_Log_Vib.Size = New System.Drawing.Size(336, 24)
        Me.Menu_Log_Vib.Text = "Выборочный логический контроль"
        '
        'Menu_Exp
        '
        Me.Menu_Exp.Name = "Menu_Exp"
        Me.Menu_Exp.Size = New System.Drawing.Size(336, 24)
        Me.Menu_Exp.Text = "Экспорт"
        '
        'Menu_Otchet
        '
        Me.Menu_Otchet.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menu_EXCEL, Me.menu_HTM, Me.Menu_WORD})
        Me.Menu_Otchet.Name = "Menu_Otchet"
        Me.Menu_Otchet.Size = New System.Drawing.Size(336, 24)
        Me.Menu_Otchet.Text = "Отчет"
        '
        'menu_EXCEL
        '
        Me.menu_EXCEL.Enabled = False
        Me.menu_EXCEL.Name = "menu_EXCEL"
        Me.menu_EXCEL.Size = New System.Drawing.Size(175, 24)
        Me.menu_EXCEL.Text = "В файл EXCEL"
        '
        'menu_HTM
        '
        Me.menu_HTM.Enabled = False
        Me.menu_HTM.Name = "menu_HTM"
        Me.menu_HTM.Size = New System.Drawing.Size(175, 24)
        Me.menu_HTM.Text = "В файлы HTM"
        '
        'Menu_WORD
        '
        Me.Menu_WORD.Name = "Menu_WORD"
        Me.Menu_WORD.Size = New System.Drawing.Size(175, 24)
        Me.Menu_WORD.Text = "В файл WORD"
        '
        'Menu_S
        '
        Me.Menu_S.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Summ, Me.Menu_SummV})
        Me.Menu_S.Name = "Menu_S"
        Me.Menu_S.Size = New System.Drawing.Size(336, 24)
        Me.Menu_S.Text = "Суммирование"
        '
        'Menu_Summ
        '
        Me.Menu_Summ.Name = "Menu_Summ"
        Me.Menu_Summ.Size = New System.Drawing.Size(187, 24)
        Me.Menu_Summ.Text = "Суммировать"
        '
        'Menu_SummV
        '
        Me.Menu_SummV.Name = "Menu_SummV"
        Me.Menu_SummV.Size = New System.Drawing.Size(187, 24)
        Me.Menu_SummV.Text = "Проверка сумм"
        '
        'Menu_A
        '
        Me.Menu_A.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Arch, Me.Menu_Arch_V, Me.ToolStripSeparator3, Me.menu_Восстановление})
        Me.Menu_A.Name = "Menu_A"
        Me.Menu_A.Size = New System.Drawing.Size(336, 24)
        Me.Menu_A.Text = "Архивация"
        '
        'Menu_Arch
        '
        Me.Menu_Arch.Name = "Menu_Arch"
        Me.Menu_Arch.Size = New System.Drawing.Size(401, 24)
        Me.Menu_Arch.Text = "Архивировать информацию"
        '
        'Menu_Arch_V
        '
        Me.Menu_Arch_V.Name = "Menu_Arch_V"
        Me.Menu_Arch_V.Size = New System.Drawing.Size(401, 24)
        Me.Menu_Arch_V.Text = "Сравнение с архивом"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(398, 6)
        '
        'menu_Восстановление
        '
        Me.menu_Восстановление.Name = "menu_Восстановление"
        Me.menu_Восстановление.Size = New System.Drawing.Size(401, 24)
        Me.menu_Восстановление.Text = "Восстановление предшествующего состояния"
        '
        'Menu_TYPE
        '
        Me.Menu_TYPE.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_TypeAll, Me.Menu_TypeAbsent})
        Me.Menu_TYPE.Name = "Menu_TYPE"
        Me.Menu_TYPE.Size = New System.Drawing.Size(336, 24)
        Me.Menu_TYPE.Text = "Тип справки"
        '
        'Menu_TypeAll
        '
        Me.Menu_TypeAll.Name = "Menu_TypeAll"
        Me.Menu_TypeAll.Size = New System.Drawing.Size(184, 24)
        Me.Menu_TypeAll.Text = "Полная"
        '
        'Menu_TypeAbsent
        '
        Me.Menu_TypeAbsent.Name = "Menu_TypeAbsent"
        Me.Menu_TypeAbsent.Size = New System.Drawing.Size(184, 24)
        Me.Menu_TypeAbsent.Text = "Отсутствующие"
        '
        'Menu_RW
        '
        Me.Menu_RW.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_ReadOnly, Me.Menu_Write})
        Me.Menu_RW.Name = "Menu_RW"
        Me.Menu_RW.Size = New System.Drawing.Size(336, 24)
        Me.Menu_RW.Text = "Защита данных"
        '
        'Menu_ReadOnly
        '
        Me.Menu_ReadOnly.Name = "Menu_ReadOnly"
        Me.Menu_ReadOnly.Size = New System.Drawing.Size(171, 24)
        Me.Menu_ReadOnly.Text = "Установить"
        '
        'Menu_Write
        '
        Me.Menu_Write.Name = "Menu_Write"
        Me.Menu_Write.Size = New System.Drawing.Size(171, 24)
        Me.Menu_Write.Text = "Снять защиту"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(333, 6)
        '
        'Menu_Del
        '
        Me.Menu_Del.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menu_Удалить, Me.menu_УдалениеАрх})
        Me.Menu_Del.Name = "Menu_Del"
        Me.Menu_Del.Size = New System.Drawing.Size(336, 24)
        Me.Menu_Del.Text = "Удаление"
        '
        'menu_Удалить
        '
        Me.menu_Удалить.Name = "menu_Удалить"
        Me.menu_Удалить.Size = New System.Drawing.Size(281, 24)
        Me.menu_Удалить.Text = "Удалить помеченные записи"
        '
        'menu_УдалениеАрх
        '
        Me.menu_УдалениеАрх.Name = "menu_УдалениеАрх"
        Me.menu_УдалениеАрх.Size = New System.Drawing.Size(281, 24)
        Me.menu_УдалениеАрх.Text = "Удаление архивных папок"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(333, 6)
        '
        'Menu_Print
        '
        Me.Menu_Print.Enabled = False
        Me.Menu_Print.Name = "Menu_Print"
        Me.Menu_Print.Size = New System.Drawing.Size(336, 24)
        Me.Menu_Print.Text = "Печать справки"
        '
        'Menu_V_Dec
        '
        Me.Menu_V_Dec.Name = "Menu_V_Dec"
        Me.Menu_V_Dec.Size = New System.Drawing.Size(336, 24)
        Me.Menu_V_Dec.Text = "Контроль нецелочисленных  данных"
        '
        'menu_ПроцентВГруппе
        '
        Me.menu_ПроцентВГруппе.Name = "menu_ПроцентВГруппе"
        Me.menu_ПроцентВГруппе.Size = New System.Drawing.Size(336, 24)
        Me.menu_ПроцентВГруппе.Text = "Процент в группе"
        '
        'Menu_Spr_YYYYMM
        '
        Me.Menu_Spr_YYYYMM.Enabled = False
        Me.Menu_Spr_YYYYMM.Name = "Menu_Spr_YYYYMM"
        Me.Menu_Spr_YYYYMM.Size = New System.Drawing.Size(79, 24)
        Me.Menu_Spr_YYYYMM.Text = "Справка"
        '
        'Menu_VVOD_Str
        '
        Me.Menu_VVOD_Str.Name = "Menu_VVOD_Str"
        Me.Menu_VVOD_Str.Size = New System.Drawing.Size(146, 24)
        Me.Menu_VVOD_Str.Text = "Построчный ввод"
        '
        'Menu_ExpPodrALL
        '
        Me.Menu_ExpPodrALL.Name = "Menu_ExpPodrALL"
        Me.Menu_ExpPodrALL.Size = New System.Drawing.Size(271, 24)
        Me.Menu_ExpPodrALL.Text = "Экспорт ВСЕХ форм подразделения"
        '
        'Menu_LOG_ALL
        '
        Me.Menu_LOG_ALL.Name = "Menu_LOG_ALL"
        Me.Menu_LOG_ALL.Size = New System.Drawing.Size(192, 24)
        Me.Menu_LOG_ALL.Text = "Логика по всем формам"
        '
        'Menu_Exit
        '
        Me.Menu_Exit.Name = "Menu_Exit"
        Me.Menu_Exit.Size = New System.Drawing.Size(72, 24)
        Me.Menu_Exit.Text = "ВЫХОД"
        '
        'Txt_MM
        '
        Me.Txt_MM.Enabled = False
        Me.Txt_MM.Location = New System.Drawing.Point(16, 33)
        Me.Txt_MM.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Txt_MM.Name = "Txt_MM"
        Me.Txt_MM.Size = New System.Drawing.Size(29, 22)
        Me.Txt_MM.TabIndex = 1
        '
        'Txt_YYYY
        '
        Me.Txt_YYYY.Enabled = False
        Me.Txt_YYYY.Location = New System.Drawing.Point(55, 33)
        Me.Txt_YYYY.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Txt_YYYY.Name = "Txt_YYYY"
        Me.Txt_YYYY.Size = New System.Drawing.Size(73, 22)
        Me.Txt_YYYY.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(137, 37)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(58, 17)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Форма:"
        '
        'Combo_FFF
        '
        Me.Combo_FFF.DropDownHeight = 555
        Me.Combo_FFF.FormattingEnabled = True
        Me.Combo_FFF.IntegralHeight = False
        Me.Combo_FFF.Location = New System.Drawing.Point(208, 33)
        Me.Combo_FFF.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Combo_FFF.Name = "Combo_FFF"
        Me.Combo_FFF.Size = New System.Drawing.Size(708, 24)
        Me.Combo_FFF.TabIndex = 4
        '
        'Label_RR
        '
        Me.Label_RR.AutoSize = True
        Me.Label_RR.Location = New System.Drawing.Point(925, 37)
        Me.Label_RR.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_RR.Name = "Label_RR"
        Me.Label_RR.Size = New System.Drawing.Size(59, 17)
        Me.Label_RR.TabIndex = 5
        Me.Label_RR.Text = "раздел:"
        Me.Label_RR.Visible = False
        '
        'Txt_RR
        '
        Me.Txt_RR.Location = New System.Drawing.Point(995, 33)
        Me.Txt_RR.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Txt_RR.Name = "Txt_RR"
        Me.Txt_RR.Size = New System.Drawing.Size(29, 22)
        Me.Txt_RR.TabIndex = 6
        Me.Txt_RR.Visible = False
        '
        'Label_Str
        '
        Me.Label_Str.AutoSize = True
        Me.Label_Str.Location = New System.Drawing.Point(1033, 37)
        Me.Label_Str.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_Str.Name = "Label_Str"
        Me.Label_Str.Size = New System.Drawing.Size(57, 17)
        Me.Label_Str.TabIndex = 7
        Me.Label_Str.Text = "строка:"
        Me.Label_Str.Visible = False
        '
        'Txt_Str
        '
        Me.Txt_Str.Location = New System.Drawing.Point(1101, 33)
        Me.Txt_Str.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Txt_Str.Name = "Txt_Str"
        Me.Txt_Str.Size = New System.Drawing.Size(29, 22)
        Me.Txt_Str.TabIndex = 8
        Me.Txt_Str.Visible = False
        '
        'Button_Str
        '
        Me.Button_Str.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Str.Location = New System.Drawing.Point(1223, 34)
        Me.Button_Str.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Button_Str.Name = "Button_Str"
        Me.Button_Str.Size = New System.Drawing.Size(112, 27)
        Me.Button_Str.TabIndex = 9
        Me.Button_Str.Text = "Загрузить"
        Me.Button_Str.UseVisualStyleBackColor = True
        Me.Button_Str.Visible = False
        '
        'Data_Grid
        '
        Me.Data_Grid.AllowUserToAddRows = False
        Me.Data_Grid.AllowUserToDeleteRows = False
        Me.Data_Grid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Data_Grid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Data_Grid.DefaultCellStyle = DataGridViewCellStyle2
        Me.Data_Grid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.Data_Grid.Location = New System.Drawing.Point(0, 84)
        Me.Data_Grid.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Data_Grid.Name = "Data_Grid"
        Me.Data_Grid.RowHeadersWidth = 77
        Me.Data_Grid.Size = New System.Drawing.Size(1339, 482)
        Me.Data_Grid.TabIndex = 10
        '
        'Progress_Bar
        '
        Me.Progress_Bar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Progress_Bar.Location = New System.Drawing.Point(0, 65)
        Me.Progress_Bar.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Progress_Bar.Name = "Progress_Bar"
        Me.Progress_Bar.Size = New System.Drawing.Size(1339, 11)
        Me.Progress_Bar.TabIndex = 11
        '
        'STAT_VV
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1339, 566)
        Me.Controls.Add(Me.Progress_Bar)
        Me.Controls.Add(Me.Data_Grid)
        Me.Controls.Add(Me.Button_Str)
        Me.Controls.Add(Me.Txt_Str)
        Me.Controls.Add(Me.Label_Str)
        Me.Controls.Add(Me.Txt_RR)
        Me.Controls.Add(Me.Label_RR)
        Me.Controls.Add(Me.Combo_FFF)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Txt_YYYY)
        Me.Controls.Add(Me.Txt_MM)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Name = "STAT_VV"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Администратор базы данных."
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.Data_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
