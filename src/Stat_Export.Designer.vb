<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Stat_Export
    Inherits System.Windows.Forms.Form

    'Форма переопределяет метод Dispose для очистки списка компонентов.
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
        Me.Button_REG = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Tree_View
        '
        Me.Tree_View.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Tree_View.Location = New System.Drawing.Point(1, 25)
        Me.Tree_View.Name = "Tree_View"
        Me.Tree_View.Size = New System.Drawing.Size(927, 378)
        Me.Tree_View.TabIndex = 0
        '
        'Button_ALL
        '
        Me.Button_ALL.Location = New System.Drawing.Point(1, 1)
        Me.Button_ALL.Name = "Button_ALL"
        Me.Button_ALL.Size = New System.Drawing.Size(179, 21)
        Me.Button_ALL.TabIndex = 1
        Me.Button_ALL.Text = "Выгрузить все"
        Me.Button_ALL.UseVisualStyleBackColor = True
        Me.Button_ALL.Visible = False
        '
        'Button_REG
        '
        Me.Button_REG.Location = New System.Drawing.Point(585, 1)
        Me.Button_REG.Name = "Button_REG"
        Me.Button_REG.Size = New System.Drawing.Size(343, 21)
        Me.Button_REG.TabIndex = 2
        Me.Button_REG.Text = "Выгрузить все для подразделения за все отчетные периоды"
        Me.Button_REG.UseVisualStyleBackColor = True
        Me.Button_REG.Visible = False
        '
        'Stat_Export
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(928, 401)
        Me.Controls.Add(Me.Button_REG)
        Me.Controls.Add(Me.Button_ALL)
        Me.Controls.Add(Me.Tree_View)
        Me.Name = "Stat_Export"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Экспорт данных."
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Tree_View As System.Windows.Forms.TreeView
    Friend WithEvents Button_ALL As System.Windows.Forms.Button
    Friend WithEvents Button_REG As System.Windows.Forms.Button
End Class
