<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Stat_Log_PERIOD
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
        Me.Tree_View = New System.Windows.Forms.TreeView()
        Me.Button_ALL = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Tree_View
        '
        Me.Tree_View.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Tree_View.Location = New System.Drawing.Point(0, 37)
        Me.Tree_View.Name = "Tree_View"
        Me.Tree_View.Size = New System.Drawing.Size(885, 332)
        Me.Tree_View.TabIndex = 0
        '
        'Button_ALL
        '
        Me.Button_ALL.Location = New System.Drawing.Point(0, 8)
        Me.Button_ALL.Name = "Button_ALL"
        Me.Button_ALL.Size = New System.Drawing.Size(114, 23)
        Me.Button_ALL.TabIndex = 1
        Me.Button_ALL.Text = "Проверить все"
        Me.Button_ALL.UseVisualStyleBackColor = True
        '
        'Stat_Log_PERIOD
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(885, 369)
        Me.Controls.Add(Me.Button_ALL)
        Me.Controls.Add(Me.Tree_View)
        Me.Name = "Stat_Log_PERIOD"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Проверка логики импортированных отчетов за отчетный период"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Tree_View As System.Windows.Forms.TreeView
    Friend WithEvents Button_ALL As System.Windows.Forms.Button
End Class
