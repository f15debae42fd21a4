<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_vv_1_gr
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
        Me.Combo_FFF = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Text_RR = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Text_GR = New System.Windows.Forms.TextBox()
        Me.Button_Load = New System.Windows.Forms.Button()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.menu_ВыходБезСохранения = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_СохранитьИВыйти = New System.Windows.Forms.ToolStripMenuItem()
        Me.Progress_Bar = New System.Windows.Forms.ProgressBar()
        Me.Data_Grid = New System.Windows.Forms.DataGridView()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.Data_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Combo_FFF
        '
        Me.Combo_FFF.FormattingEnabled = True
        Me.Combo_FFF.Location = New System.Drawing.Point(0, 27)
        Me.Combo_FFF.Name = "Combo_FFF"
        Me.Combo_FFF.Size = New System.Drawing.Size(497, 21)
        Me.Combo_FFF.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(503, 30)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(43, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "раздел"
        '
        'Text_RR
        '
        Me.Text_RR.Location = New System.Drawing.Point(552, 27)
        Me.Text_RR.Name = "Text_RR"
        Me.Text_RR.Size = New System.Drawing.Size(27, 20)
        Me.Text_RR.TabIndex = 2
        Me.Text_RR.Text = "1"
        Me.Text_RR.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(585, 30)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(38, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "графа"
        '
        'Text_GR
        '
        Me.Text_GR.Location = New System.Drawing.Point(629, 27)
        Me.Text_GR.Name = "Text_GR"
        Me.Text_GR.Size = New System.Drawing.Size(27, 20)
        Me.Text_GR.TabIndex = 4
        Me.Text_GR.Text = "1"
        Me.Text_GR.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Button_Load
        '
        Me.Button_Load.Location = New System.Drawing.Point(798, 27)
        Me.Button_Load.Name = "Button_Load"
        Me.Button_Load.Size = New System.Drawing.Size(87, 23)
        Me.Button_Load.TabIndex = 5
        Me.Button_Load.Text = "ЗАГРУЗИТЬ"
        Me.Button_Load.UseVisualStyleBackColor = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menu_ВыходБезСохранения, Me.menu_СохранитьИВыйти})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(885, 24)
        Me.MenuStrip1.TabIndex = 6
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'menu_ВыходБезСохранения
        '
        Me.menu_ВыходБезСохранения.Name = "menu_ВыходБезСохранения"
        Me.menu_ВыходБезСохранения.Size = New System.Drawing.Size(134, 20)
        Me.menu_ВыходБезСохранения.Text = "Выход без сохранения"
        '
        'menu_СохранитьИВыйти
        '
        Me.menu_СохранитьИВыйти.Name = "menu_СохранитьИВыйти"
        Me.menu_СохранитьИВыйти.Size = New System.Drawing.Size(118, 20)
        Me.menu_СохранитьИВыйти.Text = "Сохранить и выйти"
        '
        'Progress_Bar
        '
        Me.Progress_Bar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Progress_Bar.Location = New System.Drawing.Point(0, 54)
        Me.Progress_Bar.Name = "Progress_Bar"
        Me.Progress_Bar.Size = New System.Drawing.Size(885, 16)
        Me.Progress_Bar.TabIndex = 7
        '
        'Data_Grid
        '
        Me.Data_Grid.AllowUserToAddRows = False
        Me.Data_Grid.AllowUserToDeleteRows = False
        Me.Data_Grid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Data_Grid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Data_Grid.Location = New System.Drawing.Point(0, 75)
        Me.Data_Grid.Name = "Data_Grid"
        Me.Data_Grid.RowHeadersWidth = 55
        Me.Data_Grid.Size = New System.Drawing.Size(885, 408)
        Me.Data_Grid.TabIndex = 8
        Me.Data_Grid.Visible = False
        '
        'Form_vv_1_gr
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(885, 483)
        Me.Controls.Add(Me.Data_Grid)
        Me.Controls.Add(Me.Progress_Bar)
        Me.Controls.Add(Me.Button_Load)
        Me.Controls.Add(Me.Text_GR)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Text_RR)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Combo_FFF)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Form_vv_1_gr"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Ввод данных по одной графе для всех подразделений"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.Data_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Combo_FFF As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Text_RR As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Text_GR As System.Windows.Forms.TextBox
    Friend WithEvents Button_Load As System.Windows.Forms.Button
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents menu_ВыходБезСохранения As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_СохранитьИВыйти As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Progress_Bar As System.Windows.Forms.ProgressBar
    Friend WithEvents Data_Grid As System.Windows.Forms.DataGridView
End Class
