<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class STAT_VArch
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
        Me.Combo_Box = New System.Windows.Forms.ComboBox
        Me.DataGrid_View = New System.Windows.Forms.DataGridView
        Me.Label1 = New System.Windows.Forms.Label
        CType(Me.DataGrid_View, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Combo_Box
        '
        Me.Combo_Box.FormattingEnabled = True
        Me.Combo_Box.Location = New System.Drawing.Point(0, 0)
        Me.Combo_Box.Name = "Combo_Box"
        Me.Combo_Box.Size = New System.Drawing.Size(235, 21)
        Me.Combo_Box.TabIndex = 0
        '
        'DataGrid_View
        '
        Me.DataGrid_View.AllowUserToAddRows = False
        Me.DataGrid_View.AllowUserToDeleteRows = False
        Me.DataGrid_View.AllowUserToResizeColumns = False
        Me.DataGrid_View.AllowUserToResizeRows = False
        Me.DataGrid_View.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGrid_View.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGrid_View.Location = New System.Drawing.Point(0, 27)
        Me.DataGrid_View.Name = "DataGrid_View"
        Me.DataGrid_View.Size = New System.Drawing.Size(881, 516)
        Me.DataGrid_View.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(241, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(10, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "-"
        '
        'STAT_VArch
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(881, 541)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.DataGrid_View)
        Me.Controls.Add(Me.Combo_Box)
        Me.Name = "STAT_VArch"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Сравнение с архивом."
        CType(Me.DataGrid_View, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Combo_Box As System.Windows.Forms.ComboBox
    Friend WithEvents DataGrid_View As System.Windows.Forms.DataGridView
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
