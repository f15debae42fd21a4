<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_SUMM
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.menu_Добавить = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Группу = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Подразделения = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Сохранить = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Выход = New System.Windows.Forms.ToolStripMenuItem()
        Me.Tree_View = New System.Windows.Forms.TreeView()
        Me.Data_Grid = New System.Windows.Forms.DataGridView()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.Data_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menu_Добавить, Me.menu_Сохранить, Me.menu_Выход})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(987, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'menu_Добавить
        '
        Me.menu_Добавить.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menu_Группу, Me.menu_Подразделения})
        Me.menu_Добавить.Name = "menu_Добавить"
        Me.menu_Добавить.Size = New System.Drawing.Size(69, 20)
        Me.menu_Добавить.Text = "Добавить"
        '
        'menu_Группу
        '
        Me.menu_Группу.Name = "menu_Группу"
        Me.menu_Группу.Size = New System.Drawing.Size(154, 22)
        Me.menu_Группу.Text = "Группу"
        '
        'menu_Подразделения
        '
        Me.menu_Подразделения.Name = "menu_Подразделения"
        Me.menu_Подразделения.Size = New System.Drawing.Size(154, 22)
        Me.menu_Подразделения.Text = "Подразделения"
        '
        'menu_Сохранить
        '
        Me.menu_Сохранить.Enabled = False
        Me.menu_Сохранить.Name = "menu_Сохранить"
        Me.menu_Сохранить.Size = New System.Drawing.Size(74, 20)
        Me.menu_Сохранить.Text = "Сохранить"
        '
        'menu_Выход
        '
        Me.menu_Выход.Name = "menu_Выход"
        Me.menu_Выход.Size = New System.Drawing.Size(52, 20)
        Me.menu_Выход.Text = "Выход"
        '
        'Tree_View
        '
        Me.Tree_View.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Tree_View.Location = New System.Drawing.Point(0, 27)
        Me.Tree_View.Name = "Tree_View"
        Me.Tree_View.Size = New System.Drawing.Size(519, 441)
        Me.Tree_View.TabIndex = 1
        '
        'Data_Grid
        '
        Me.Data_Grid.AllowUserToAddRows = False
        Me.Data_Grid.AllowUserToDeleteRows = False
        Me.Data_Grid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Data_Grid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.Data_Grid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Data_Grid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column3, Me.Column4, Me.Column1})
        Me.Data_Grid.Location = New System.Drawing.Point(525, 27)
        Me.Data_Grid.Name = "Data_Grid"
        Me.Data_Grid.ReadOnly = True
        Me.Data_Grid.Size = New System.Drawing.Size(462, 441)
        Me.Data_Grid.TabIndex = 2
        '
        'Column3
        '
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.Column3.DefaultCellStyle = DataGridViewCellStyle8
        Me.Column3.HeaderText = "КОД"
        Me.Column3.Name = "Column3"
        Me.Column3.ReadOnly = True
        Me.Column3.Width = 56
        '
        'Column4
        '
        Me.Column4.HeaderText = "НАИМЕНОВАНИЕ"
        Me.Column4.Name = "Column4"
        Me.Column4.ReadOnly = True
        Me.Column4.Width = 124
        '
        'Column1
        '
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.Column1.DefaultCellStyle = DataGridViewCellStyle9
        Me.Column1.HeaderText = "+"
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        Me.Column1.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Column1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column1.Width = 19
        '
        'Form_SUMM
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(987, 468)
        Me.Controls.Add(Me.Data_Grid)
        Me.Controls.Add(Me.Tree_View)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Form_SUMM"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Form_SUMM"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.Data_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents menu_Добавить As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Группу As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Подразделения As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Сохранить As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Выход As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Tree_View As System.Windows.Forms.TreeView
    Friend WithEvents Data_Grid As System.Windows.Forms.DataGridView
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
