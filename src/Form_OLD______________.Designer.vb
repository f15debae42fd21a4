<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_OLD_Классификатор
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Combo_Box = New System.Windows.Forms.ComboBox()
        Me.Data_Grid = New System.Windows.Forms.DataGridView()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.cod = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.name_reg = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.Data_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Combo_Box
        '
        Me.Combo_Box.FormattingEnabled = True
        Me.Combo_Box.Location = New System.Drawing.Point(0, 0)
        Me.Combo_Box.Name = "Combo_Box"
        Me.Combo_Box.Size = New System.Drawing.Size(140, 21)
        Me.Combo_Box.TabIndex = 0
        '
        'Data_Grid
        '
        Me.Data_Grid.AllowUserToAddRows = False
        Me.Data_Grid.AllowUserToDeleteRows = False
        Me.Data_Grid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Data_Grid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Data_Grid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.cod, Me.name_reg})
        Me.Data_Grid.Location = New System.Drawing.Point(0, 27)
        Me.Data_Grid.Name = "Data_Grid"
        Me.Data_Grid.ReadOnly = True
        Me.Data_Grid.Size = New System.Drawing.Size(643, 512)
        Me.Data_Grid.TabIndex = 1
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(484, 0)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(159, 26)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "Алгоритм суммирования"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'cod
        '
        Me.cod.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.cod.DefaultCellStyle = DataGridViewCellStyle1
        Me.cod.HeaderText = "КОД"
        Me.cod.Name = "cod"
        Me.cod.ReadOnly = True
        Me.cod.Width = 56
        '
        'name_reg
        '
        Me.name_reg.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.name_reg.HeaderText = "НАИМЕНОВАНИЕ"
        Me.name_reg.Name = "name_reg"
        Me.name_reg.ReadOnly = True
        Me.name_reg.Width = 124
        '
        'Form_OLD_Классификатор
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(643, 539)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Data_Grid)
        Me.Controls.Add(Me.Combo_Box)
        Me.Name = "Form_OLD_Классификатор"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Классификаторы прошлых лет"
        CType(Me.Data_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Combo_Box As System.Windows.Forms.ComboBox
    Friend WithEvents Data_Grid As System.Windows.Forms.DataGridView
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents cod As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents name_reg As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
