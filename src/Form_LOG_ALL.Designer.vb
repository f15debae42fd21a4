<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_LOG_ALL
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
        Me.Button_LOG_ALL = New System.Windows.Forms.Button()
        Me.Button_EXIT = New System.Windows.Forms.Button()
        Me.Data_Grid = New System.Windows.Forms.DataGridView()
        Me.Combo_Box = New System.Windows.Forms.ComboBox()
        CType(Me.Data_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Button_LOG_ALL
        '
        Me.Button_LOG_ALL.Location = New System.Drawing.Point(0, 0)
        Me.Button_LOG_ALL.Name = "Button_LOG_ALL"
        Me.Button_LOG_ALL.Size = New System.Drawing.Size(105, 23)
        Me.Button_LOG_ALL.TabIndex = 0
        Me.Button_LOG_ALL.Text = "Проверить все"
        Me.Button_LOG_ALL.UseVisualStyleBackColor = True
        '
        'Button_EXIT
        '
        Me.Button_EXIT.Location = New System.Drawing.Point(791, 0)
        Me.Button_EXIT.Name = "Button_EXIT"
        Me.Button_EXIT.Size = New System.Drawing.Size(105, 23)
        Me.Button_EXIT.TabIndex = 1
        Me.Button_EXIT.Text = "ВЫХОД"
        Me.Button_EXIT.UseVisualStyleBackColor = True
        '
        'Data_Grid
        '
        Me.Data_Grid.AllowUserToAddRows = False
        Me.Data_Grid.AllowUserToDeleteRows = False
        Me.Data_Grid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Data_Grid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Data_Grid.Location = New System.Drawing.Point(0, 29)
        Me.Data_Grid.Name = "Data_Grid"
        Me.Data_Grid.ReadOnly = True
        Me.Data_Grid.Size = New System.Drawing.Size(896, 59)
        Me.Data_Grid.TabIndex = 2
        '
        'Combo_Box
        '
        Me.Combo_Box.Enabled = False
        Me.Combo_Box.FormattingEnabled = True
        Me.Combo_Box.Location = New System.Drawing.Point(111, 0)
        Me.Combo_Box.Name = "Combo_Box"
        Me.Combo_Box.Size = New System.Drawing.Size(674, 21)
        Me.Combo_Box.TabIndex = 3
        '
        'Form_LOG_ALL
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(897, 89)
        Me.Controls.Add(Me.Combo_Box)
        Me.Controls.Add(Me.Data_Grid)
        Me.Controls.Add(Me.Button_EXIT)
        Me.Controls.Add(Me.Button_LOG_ALL)
        Me.Name = "Form_LOG_ALL"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Проверка логики по всем формам для выбранного подразделения."
        CType(Me.Data_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Button_LOG_ALL As System.Windows.Forms.Button
    Friend WithEvents Button_EXIT As System.Windows.Forms.Button
    Friend WithEvents Data_Grid As System.Windows.Forms.DataGridView
    Friend WithEvents Combo_Box As System.Windows.Forms.ComboBox
End Class
