<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Stat_Update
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
        Me.Combo_Box = New System.Windows.Forms.ComboBox()
        Me.Tree_View = New System.Windows.Forms.TreeView()
        Me.SuspendLayout()
        '
        'Combo_Box
        '
        Me.Combo_Box.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Combo_Box.FormattingEnabled = True
        Me.Combo_Box.Location = New System.Drawing.Point(0, 0)
        Me.Combo_Box.Name = "Combo_Box"
        Me.Combo_Box.Size = New System.Drawing.Size(632, 21)
        Me.Combo_Box.TabIndex = 0
        '
        'Tree_View
        '
        Me.Tree_View.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Tree_View.Location = New System.Drawing.Point(0, 27)
        Me.Tree_View.Name = "Tree_View"
        Me.Tree_View.Size = New System.Drawing.Size(632, 365)
        Me.Tree_View.TabIndex = 1
        '
        'Stat_Update
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(633, 392)
        Me.Controls.Add(Me.Tree_View)
        Me.Controls.Add(Me.Combo_Box)
        Me.Name = "Stat_Update"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Установка обновлений настроек форм."
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Combo_Box As System.Windows.Forms.ComboBox
    Friend WithEvents Tree_View As System.Windows.Forms.TreeView
End Class
