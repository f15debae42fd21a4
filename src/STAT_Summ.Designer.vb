<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class STAT_Summ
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
        Me.Button_Summ = New System.Windows.Forms.Button()
        Me.Button_Alg = New System.Windows.Forms.Button()
        Me.Tree_View = New System.Windows.Forms.TreeView()
        Me.Check_Box = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'Button_Summ
        '
        Me.Button_Summ.Location = New System.Drawing.Point(0, 0)
        Me.Button_Summ.Name = "Button_Summ"
        Me.Button_Summ.Size = New System.Drawing.Size(154, 23)
        Me.Button_Summ.TabIndex = 0
        Me.Button_Summ.Text = "Суммировать"
        Me.Button_Summ.UseVisualStyleBackColor = True
        '
        'Button_Alg
        '
        Me.Button_Alg.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Alg.Location = New System.Drawing.Point(413, 0)
        Me.Button_Alg.Name = "Button_Alg"
        Me.Button_Alg.Size = New System.Drawing.Size(265, 23)
        Me.Button_Alg.TabIndex = 1
        Me.Button_Alg.Text = "Алгоритм суммирования"
        Me.Button_Alg.UseVisualStyleBackColor = True
        '
        'Tree_View
        '
        Me.Tree_View.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Tree_View.Location = New System.Drawing.Point(0, 27)
        Me.Tree_View.Name = "Tree_View"
        Me.Tree_View.Size = New System.Drawing.Size(678, 380)
        Me.Tree_View.TabIndex = 2
        '
        'Check_Box
        '
        Me.Check_Box.AutoSize = True
        Me.Check_Box.Location = New System.Drawing.Point(160, 4)
        Me.Check_Box.Name = "Check_Box"
        Me.Check_Box.Size = New System.Drawing.Size(85, 17)
        Me.Check_Box.TabIndex = 3
        Me.Check_Box.Text = "- глобально"
        Me.Check_Box.UseVisualStyleBackColor = True
        '
        'STAT_Summ
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(678, 407)
        Me.Controls.Add(Me.Check_Box)
        Me.Controls.Add(Me.Tree_View)
        Me.Controls.Add(Me.Button_Alg)
        Me.Controls.Add(Me.Button_Summ)
        Me.Name = "STAT_Summ"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Суммирование данных отчетного периода."
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button_Summ As System.Windows.Forms.Button
    Friend WithEvents Button_Alg As System.Windows.Forms.Button
    Friend WithEvents Tree_View As System.Windows.Forms.TreeView
    Friend WithEvents Check_Box As System.Windows.Forms.CheckBox
End Class
