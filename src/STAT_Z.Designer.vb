<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class STAT_Z
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Menu_Strip = New System.Windows.Forms.MenuStrip()
        Me.Menu_Formul = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Formul_Pok = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Formul_APPG = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Formul_TMP = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Formul_UDVES = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Formul_Rang = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Formul_Index = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Formul_Calc = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Formul_CalcName = New System.Windows.Forms.ToolStripTextBox()
        Me.Menu_Formul_CalcFormul = New System.Windows.Forms.ToolStripTextBox()
        Me.Menu_Formul_CalcDec = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Formul_CalcAdd = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Formul_CalcSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Formul_CalcDel = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Forms = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_TypeZ = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Reg = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Unique = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Exit = New System.Windows.Forms.ToolStripMenuItem()
        Me.Text_MM = New System.Windows.Forms.TextBox()
        Me.Text_YYYY = New System.Windows.Forms.TextBox()
        Me.Lbl = New System.Windows.Forms.Label()
        Me.Tree_View = New System.Windows.Forms.TreeView()
        Me.List_Box = New System.Windows.Forms.ListBox()
        Me.Numeric_UpDown = New System.Windows.Forms.NumericUpDown()
        Me.Combo_Reg = New System.Windows.Forms.ComboBox()
        Me.Label_Unique = New System.Windows.Forms.Label()
        Me.Combo_RegBase = New System.Windows.Forms.ComboBox()
        Me.Btn_Save = New System.Windows.Forms.Button()
        Me.Btn_Calc = New System.Windows.Forms.Button()
        Me.Data_GridView = New System.Windows.Forms.DataGridView()
        Me.col1 = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.Combo_Shif = New System.Windows.Forms.ComboBox()
        Me.Check_Box = New System.Windows.Forms.CheckBox()
        Me.Menu_Strip.SuspendLayout()
        CType(Me.Numeric_UpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Data_GridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Menu_Strip
        '
        Me.Menu_Strip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Formul, Me.Menu_Forms, Me.Menu_TypeZ, Me.Menu_Exit})
        Me.Menu_Strip.Location = New System.Drawing.Point(0, 0)
        Me.Menu_Strip.Name = "Menu_Strip"
        Me.Menu_Strip.Size = New System.Drawing.Size(997, 24)
        Me.Menu_Strip.TabIndex = 0
        Me.Menu_Strip.Text = "Menu_Strip"
        '
        'Menu_Formul
        '
        Me.Menu_Formul.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Formul_Pok, Me.Menu_Formul_APPG, Me.Menu_Formul_TMP, Me.Menu_Formul_UDVES, Me.Menu_Formul_Rang, Me.Menu_Formul_Index, Me.ToolStripSeparator1, Me.Menu_Formul_Calc})
        Me.Menu_Formul.Name = "Menu_Formul"
        Me.Menu_Formul.Size = New System.Drawing.Size(138, 20)
        Me.Menu_Formul.Text = "Стандартные формулы"
        '
        'Menu_Formul_Pok
        '
        Me.Menu_Formul_Pok.Checked = True
        Me.Menu_Formul_Pok.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Menu_Formul_Pok.Name = "Menu_Formul_Pok"
        Me.Menu_Formul_Pok.Size = New System.Drawing.Size(255, 22)
        Me.Menu_Formul_Pok.Text = "Показатель статистической формы"
        '
        'Menu_Formul_APPG
        '
        Me.Menu_Formul_APPG.Name = "Menu_Formul_APPG"
        Me.Menu_Formul_APPG.Size = New System.Drawing.Size(255, 22)
        Me.Menu_Formul_APPG.Text = "Показатель АППГ"
        '
        'Menu_Formul_TMP
        '
        Me.Menu_Formul_TMP.Name = "Menu_Formul_TMP"
        Me.Menu_Formul_TMP.Size = New System.Drawing.Size(255, 22)
        Me.Menu_Formul_TMP.Text = "Темпы прироста (%)"
        '
        'Menu_Formul_UDVES
        '
        Me.Menu_Formul_UDVES.Name = "Menu_Formul_UDVES"
        Me.Menu_Formul_UDVES.Size = New System.Drawing.Size(255, 22)
        Me.Menu_Formul_UDVES.Text = "Удельный вес к графе (%)"
        '
        'Menu_Formul_Rang
        '
        Me.Menu_Formul_Rang.Name = "Menu_Formul_Rang"
        Me.Menu_Formul_Rang.Size = New System.Drawing.Size(255, 22)
        Me.Menu_Formul_Rang.Text = "Ранг графы"
        '
        'Menu_Formul_Index
        '
        Me.Menu_Formul_Index.Name = "Menu_Formul_Index"
        Me.Menu_Formul_Index.Size = New System.Drawing.Size(255, 22)
        Me.Menu_Formul_Index.Text = "Индекс графы"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(252, 6)
        '
        'Menu_Formul_Calc
        '
        Me.Menu_Formul_Calc.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Formul_CalcName, Me.Menu_Formul_CalcFormul, Me.Menu_Formul_CalcDec, Me.ToolStripSeparator2, Me.Menu_Formul_CalcAdd, Me.Menu_Formul_CalcSave, Me.Menu_Formul_CalcDel})
        Me.Menu_Formul_Calc.Name = "Menu_Formul_Calc"
        Me.Menu_Formul_Calc.Size = New System.Drawing.Size(255, 22)
        Me.Menu_Formul_Calc.Text = "Расчетный показатель"
        '
        'Menu_Formul_CalcName
        '
        Me.Menu_Formul_CalcName.Name = "Menu_Formul_CalcName"
        Me.Menu_Formul_CalcName.Size = New System.Drawing.Size(255, 21)
        Me.Menu_Formul_CalcName.Text = "наименование"
        '
        'Menu_Formul_CalcFormul
        '
        Me.Menu_Formul_CalcFormul.Name = "Menu_Formul_CalcFormul"
        Me.Menu_Formul_CalcFormul.Size = New System.Drawing.Size(315, 21)
        Me.Menu_Formul_CalcFormul.Text = "формула"
        '
        'Menu_Formul_CalcDec
        '
        Me.Menu_Formul_CalcDec.Name = "Menu_Formul_CalcDec"
        Me.Menu_Formul_CalcDec.Size = New System.Drawing.Size(195, 21)
        Me.Menu_Formul_CalcDec.Text = "точность вычисления"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(372, 6)
        '
        'Menu_Formul_CalcAdd
        '
        Me.Menu_Formul_CalcAdd.Name = "Menu_Formul_CalcAdd"
        Me.Menu_Formul_CalcAdd.Size = New System.Drawing.Size(375, 22)
        Me.Menu_Formul_CalcAdd.Text = "Добавить в шаблон"
        '
        'Menu_Formul_CalcSave
        '
        Me.Menu_Formul_CalcSave.Name = "Menu_Formul_CalcSave"
        Me.Menu_Formul_CalcSave.Size = New System.Drawing.Size(375, 22)
        Me.Menu_Formul_CalcSave.Text = "Перезаписать"
        '
        'Menu_Formul_CalcDel
        '
        Me.Menu_Formul_CalcDel.Name = "Menu_Formul_CalcDel"
        Me.Menu_Formul_CalcDel.Size = New System.Drawing.Size(375, 22)
        Me.Menu_Formul_CalcDel.Text = "Удалить"
        '
        'Menu_Forms
        '
        Me.Menu_Forms.Name = "Menu_Forms"
        Me.Menu_Forms.Size = New System.Drawing.Size(53, 20)
        Me.Menu_Forms.Text = "Формы"
        '
        'Menu_TypeZ
        '
        Me.Menu_TypeZ.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Reg, Me.Menu_Unique})
        Me.Menu_TypeZ.Name = "Menu_TypeZ"
        Me.Menu_TypeZ.Size = New System.Drawing.Size(80, 20)
        Me.Menu_TypeZ.Text = "Тип запроса"
        '
        'Menu_Reg
        '
        Me.Menu_Reg.Checked = True
        Me.Menu_Reg.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Menu_Reg.Name = "Menu_Reg"
        Me.Menu_Reg.Size = New System.Drawing.Size(255, 22)
        Me.Menu_Reg.Text = "В разрезе регионов"
        '
        'Menu_Unique
        '
        Me.Menu_Unique.Name = "Menu_Unique"
        Me.Menu_Unique.Size = New System.Drawing.Size(255, 22)
        Me.Menu_Unique.Text = "Таблица с произвольной боковиной"
        '
        'Menu_Exit
        '
        Me.Menu_Exit.Name = "Menu_Exit"
        Me.Menu_Exit.Size = New System.Drawing.Size(55, 20)
        Me.Menu_Exit.Text = "ВЫХОД"
        '
        'Text_MM
        '
        Me.Text_MM.Enabled = False
        Me.Text_MM.Location = New System.Drawing.Point(12, 27)
        Me.Text_MM.Name = "Text_MM"
        Me.Text_MM.Size = New System.Drawing.Size(28, 20)
        Me.Text_MM.TabIndex = 1
        '
        'Text_YYYY
        '
        Me.Text_YYYY.Enabled = False
        Me.Text_YYYY.Location = New System.Drawing.Point(46, 27)
        Me.Text_YYYY.Name = "Text_YYYY"
        Me.Text_YYYY.Size = New System.Drawing.Size(59, 20)
        Me.Text_YYYY.TabIndex = 2
        '
        'Lbl
        '
        Me.Lbl.AutoSize = True
        Me.Lbl.Location = New System.Drawing.Point(111, 30)
        Me.Lbl.Name = "Lbl"
        Me.Lbl.Size = New System.Drawing.Size(10, 13)
        Me.Lbl.TabIndex = 3
        Me.Lbl.Text = "-"
        '
        'Tree_View
        '
        Me.Tree_View.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Tree_View.Location = New System.Drawing.Point(0, 53)
        Me.Tree_View.Name = "Tree_View"
        Me.Tree_View.Size = New System.Drawing.Size(511, 491)
        Me.Tree_View.TabIndex = 4
        '
        'List_Box
        '
        Me.List_Box.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.List_Box.FormattingEnabled = True
        Me.List_Box.Location = New System.Drawing.Point(518, 86)
        Me.List_Box.Name = "List_Box"
        Me.List_Box.Size = New System.Drawing.Size(479, 459)
        Me.List_Box.TabIndex = 5
        '
        'Numeric_UpDown
        '
        Me.Numeric_UpDown.Location = New System.Drawing.Point(250, 27)
        Me.Numeric_UpDown.Name = "Numeric_UpDown"
        Me.Numeric_UpDown.Size = New System.Drawing.Size(38, 20)
        Me.Numeric_UpDown.TabIndex = 6
        Me.Numeric_UpDown.Visible = False
        '
        'Combo_Reg
        '
        Me.Combo_Reg.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Combo_Reg.FormattingEnabled = True
        Me.Combo_Reg.Location = New System.Drawing.Point(517, 56)
        Me.Combo_Reg.Name = "Combo_Reg"
        Me.Combo_Reg.Size = New System.Drawing.Size(210, 21)
        Me.Combo_Reg.TabIndex = 7
        Me.Combo_Reg.Visible = False
        '
        'Label_Unique
        '
        Me.Label_Unique.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label_Unique.AutoSize = True
        Me.Label_Unique.Location = New System.Drawing.Point(730, 59)
        Me.Label_Unique.Name = "Label_Unique"
        Me.Label_Unique.Size = New System.Drawing.Size(54, 13)
        Me.Label_Unique.TabIndex = 8
        Me.Label_Unique.Text = "сравнить"
        Me.Label_Unique.Visible = False
        '
        'Combo_RegBase
        '
        Me.Combo_RegBase.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Combo_RegBase.FormattingEnabled = True
        Me.Combo_RegBase.Location = New System.Drawing.Point(786, 56)
        Me.Combo_RegBase.Name = "Combo_RegBase"
        Me.Combo_RegBase.Size = New System.Drawing.Size(210, 21)
        Me.Combo_RegBase.TabIndex = 9
        Me.Combo_RegBase.Visible = False
        '
        'Btn_Save
        '
        Me.Btn_Save.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Btn_Save.Enabled = False
        Me.Btn_Save.Location = New System.Drawing.Point(517, 27)
        Me.Btn_Save.Name = "Btn_Save"
        Me.Btn_Save.Size = New System.Drawing.Size(210, 23)
        Me.Btn_Save.TabIndex = 10
        Me.Btn_Save.Text = "Сохранить"
        Me.Btn_Save.UseVisualStyleBackColor = True
        '
        'Btn_Calc
        '
        Me.Btn_Calc.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Btn_Calc.Enabled = False
        Me.Btn_Calc.Location = New System.Drawing.Point(775, 27)
        Me.Btn_Calc.Name = "Btn_Calc"
        Me.Btn_Calc.Size = New System.Drawing.Size(210, 23)
        Me.Btn_Calc.TabIndex = 11
        Me.Btn_Calc.Text = "Выполнить"
        Me.Btn_Calc.UseVisualStyleBackColor = True
        '
        'Data_GridView
        '
        Me.Data_GridView.AllowUserToAddRows = False
        Me.Data_GridView.AllowUserToDeleteRows = False
        Me.Data_GridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Data_GridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.col1})
        Me.Data_GridView.Location = New System.Drawing.Point(0, 53)
        Me.Data_GridView.Name = "Data_GridView"
        Me.Data_GridView.RowHeadersWidth = 77
        Me.Data_GridView.Size = New System.Drawing.Size(240, 150)
        Me.Data_GridView.TabIndex = 12
        Me.Data_GridView.Visible = False
        '
        'col1
        '
        Me.col1.HeaderText = "Column1"
        Me.col1.Name = "col1"
        '
        'Combo_Shif
        '
        Me.Combo_Shif.FormattingEnabled = True
        Me.Combo_Shif.Location = New System.Drawing.Point(301, 27)
        Me.Combo_Shif.Name = "Combo_Shif"
        Me.Combo_Shif.Size = New System.Drawing.Size(210, 21)
        Me.Combo_Shif.TabIndex = 13
        Me.Combo_Shif.Visible = False
        '
        'Check_Box
        '
        Me.Check_Box.AutoSize = True
        Me.Check_Box.Location = New System.Drawing.Point(114, 31)
        Me.Check_Box.Name = "Check_Box"
        Me.Check_Box.Size = New System.Drawing.Size(153, 17)
        Me.Check_Box.TabIndex = 14
        Me.Check_Box.Text = "использовать описатели"
        Me.Check_Box.UseVisualStyleBackColor = True
        '
        'STAT_Z
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(997, 544)
        Me.Controls.Add(Me.Check_Box)
        Me.Controls.Add(Me.Combo_Shif)
        Me.Controls.Add(Me.Data_GridView)
        Me.Controls.Add(Me.Btn_Calc)
        Me.Controls.Add(Me.Btn_Save)
        Me.Controls.Add(Me.Combo_RegBase)
        Me.Controls.Add(Me.Label_Unique)
        Me.Controls.Add(Me.Combo_Reg)
        Me.Controls.Add(Me.Numeric_UpDown)
        Me.Controls.Add(Me.List_Box)
        Me.Controls.Add(Me.Tree_View)
        Me.Controls.Add(Me.Lbl)
        Me.Controls.Add(Me.Text_YYYY)
        Me.Controls.Add(Me.Text_MM)
        Me.Controls.Add(Me.Menu_Strip)
        Me.MainMenuStrip = Me.Menu_Strip
        Me.Name = "STAT_Z"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Интерактивный запрос."
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.Menu_Strip.ResumeLayout(False)
        Me.Menu_Strip.PerformLayout()
        CType(Me.Numeric_UpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Data_GridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Menu_Strip As System.Windows.Forms.MenuStrip
    Friend WithEvents Menu_Formul As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Formul_Pok As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Formul_APPG As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Formul_TMP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Formul_UDVES As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Formul_Rang As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Formul_Index As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Formul_Calc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Forms As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_TypeZ As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Exit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Formul_CalcAdd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Formul_CalcSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Formul_CalcDel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Reg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Unique As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Text_MM As System.Windows.Forms.TextBox
    Friend WithEvents Text_YYYY As System.Windows.Forms.TextBox
    Friend WithEvents Lbl As System.Windows.Forms.Label
    Friend WithEvents Tree_View As System.Windows.Forms.TreeView
    Friend WithEvents List_Box As System.Windows.Forms.ListBox
    Friend WithEvents Numeric_UpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents Combo_Reg As System.Windows.Forms.ComboBox
    Friend WithEvents Label_Unique As System.Windows.Forms.Label
    Friend WithEvents Combo_RegBase As System.Windows.Forms.ComboBox
    Friend WithEvents Btn_Save As System.Windows.Forms.Button
    Friend WithEvents Btn_Calc As System.Windows.Forms.Button
    Friend WithEvents Menu_Formul_CalcDec As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents Data_GridView As System.Windows.Forms.DataGridView
    Friend WithEvents col1 As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents Menu_Formul_CalcName As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents Menu_Formul_CalcFormul As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents Combo_Shif As System.Windows.Forms.ComboBox
    Friend WithEvents Check_Box As System.Windows.Forms.CheckBox
End Class
