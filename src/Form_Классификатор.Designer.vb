<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_Классификатор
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_Классификатор))
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.menu_SHIF = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Сохранить = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Перенести = New System.Windows.Forms.ToolStripMenuItem()
        Me.Image_List = New System.Windows.Forms.ImageList(Me.components)
        Me.Data_Grid = New System.Windows.Forms.DataGridView()
        Me.Column1 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.NN = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cod = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.наименование = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Data_SHIF = New System.Windows.Forms.DataGridView()
        Me.Column2 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Combo_Box = New System.Windows.Forms.ComboBox()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.Data_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Data_SHIF, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menu_SHIF, Me.mnu_Сохранить, Me.mnu_Перенести})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(768, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'menu_SHIF
        '
        Me.menu_SHIF.Name = "menu_SHIF"
        Me.menu_SHIF.Size = New System.Drawing.Size(68, 20)
        Me.menu_SHIF.Text = "<Новый>"
        '
        'mnu_Сохранить
        '
        Me.mnu_Сохранить.Enabled = False
        Me.mnu_Сохранить.Name = "mnu_Сохранить"
        Me.mnu_Сохранить.Size = New System.Drawing.Size(74, 20)
        Me.mnu_Сохранить.Text = "Сохранить"
        '
        'mnu_Перенести
        '
        Me.mnu_Перенести.Enabled = False
        Me.mnu_Перенести.Name = "mnu_Перенести"
        Me.mnu_Перенести.Size = New System.Drawing.Size(73, 20)
        Me.mnu_Перенести.Text = "Перенести"
        '
        'Image_List
        '
        Me.Image_List.ImageStream = CType(resources.GetObject("Image_List.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.Image_List.TransparentColor = System.Drawing.Color.Transparent
        Me.Image_List.Images.SetKeyName(0, "Save.ico")
        '
        'Data_Grid
        '
        Me.Data_Grid.AllowUserToOrderColumns = True
        Me.Data_Grid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Data_Grid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Data_Grid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.NN, Me.cod, Me.наименование})
        Me.Data_Grid.Location = New System.Drawing.Point(398, 28)
        Me.Data_Grid.Name = "Data_Grid"
        Me.Data_Grid.Size = New System.Drawing.Size(370, 454)
        Me.Data_Grid.TabIndex = 2
        Me.Data_Grid.Visible = False
        '
        'Column1
        '
        Me.Column1.HeaderText = "+"
        Me.Column1.Name = "Column1"
        Me.Column1.Width = 22
        '
        'NN
        '
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.BottomCenter
        Me.NN.DefaultCellStyle = DataGridViewCellStyle13
        Me.NN.HeaderText = "NN"
        Me.NN.Name = "NN"
        Me.NN.Width = 33
        '
        'cod
        '
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.cod.DefaultCellStyle = DataGridViewCellStyle14
        Me.cod.HeaderText = "Код"
        Me.cod.Name = "cod"
        Me.cod.ReadOnly = True
        Me.cod.Width = 55
        '
        'наименование
        '
        Me.наименование.HeaderText = "наименование"
        Me.наименование.Name = "наименование"
        Me.наименование.ReadOnly = True
        Me.наименование.Width = 333
        '
        'Data_SHIF
        '
        Me.Data_SHIF.AllowUserToAddRows = False
        Me.Data_SHIF.AllowUserToDeleteRows = False
        Me.Data_SHIF.AllowUserToOrderColumns = True
        Me.Data_SHIF.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Data_SHIF.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Data_SHIF.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column2, Me.Column3, Me.Column4})
        Me.Data_SHIF.Location = New System.Drawing.Point(0, 28)
        Me.Data_SHIF.Name = "Data_SHIF"
        Me.Data_SHIF.Size = New System.Drawing.Size(392, 454)
        Me.Data_SHIF.TabIndex = 3
        '
        'Column2
        '
        Me.Column2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.Column2.HeaderText = "+"
        Me.Column2.Name = "Column2"
        Me.Column2.Width = 19
        '
        'Column3
        '
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.Column3.DefaultCellStyle = DataGridViewCellStyle15
        Me.Column3.HeaderText = "Код"
        Me.Column3.Name = "Column3"
        Me.Column3.ReadOnly = True
        Me.Column3.Width = 55
        '
        'Column4
        '
        Me.Column4.HeaderText = "наименование"
        Me.Column4.Name = "Column4"
        Me.Column4.ReadOnly = True
        Me.Column4.Width = 333
        '
        'Combo_Box
        '
        Me.Combo_Box.FormattingEnabled = True
        Me.Combo_Box.Location = New System.Drawing.Point(398, 3)
        Me.Combo_Box.Name = "Combo_Box"
        Me.Combo_Box.Size = New System.Drawing.Size(370, 21)
        Me.Combo_Box.TabIndex = 4
        '
        'Form_Классификатор
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(768, 478)
        Me.Controls.Add(Me.Combo_Box)
        Me.Controls.Add(Me.Data_SHIF)
        Me.Controls.Add(Me.Data_Grid)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Form_Классификатор"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Классификатор"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.Data_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Data_SHIF, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents menu_SHIF As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Image_List As System.Windows.Forms.ImageList
    Friend WithEvents Data_Grid As System.Windows.Forms.DataGridView
    Friend WithEvents Data_SHIF As System.Windows.Forms.DataGridView
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents NN As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cod As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents наименование As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Combo_Box As System.Windows.Forms.ComboBox
    Friend WithEvents mnu_Сохранить As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Перенести As System.Windows.Forms.ToolStripMenuItem
End Class
