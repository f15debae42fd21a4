<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class STAT_Editor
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
        Me.Button_Exit = New System.Windows.Forms.Button()
        Me.Button_Save = New System.Windows.Forms.Button()
        Me.Button_Save_Exit = New System.Windows.Forms.Button()
        Me.Text_Box = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'Button_Exit
        '
        Me.Button_Exit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Exit.Location = New System.Drawing.Point(434, 3)
        Me.Button_Exit.Name = "Button_Exit"
        Me.Button_Exit.Size = New System.Drawing.Size(153, 23)
        Me.Button_Exit.TabIndex = 0
        Me.Button_Exit.Text = "Выход без сохранения"
        Me.Button_Exit.UseVisualStyleBackColor = True
        '
        'Button_Save
        '
        Me.Button_Save.Enabled = False
        Me.Button_Save.Location = New System.Drawing.Point(4, 3)
        Me.Button_Save.Name = "Button_Save"
        Me.Button_Save.Size = New System.Drawing.Size(153, 23)
        Me.Button_Save.TabIndex = 1
        Me.Button_Save.Text = "Сохранить"
        Me.Button_Save.UseVisualStyleBackColor = True
        Me.Button_Save.Visible = False
        '
        'Button_Save_Exit
        '
        Me.Button_Save_Exit.Enabled = False
        Me.Button_Save_Exit.Location = New System.Drawing.Point(163, 3)
        Me.Button_Save_Exit.Name = "Button_Save_Exit"
        Me.Button_Save_Exit.Size = New System.Drawing.Size(153, 23)
        Me.Button_Save_Exit.TabIndex = 2
        Me.Button_Save_Exit.Text = "Сохранить и выйти"
        Me.Button_Save_Exit.UseVisualStyleBackColor = True
        Me.Button_Save_Exit.Visible = False
        '
        'Text_Box
        '
        Me.Text_Box.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Text_Box.Location = New System.Drawing.Point(4, 32)
        Me.Text_Box.Multiline = True
        Me.Text_Box.Name = "Text_Box"
        Me.Text_Box.Size = New System.Drawing.Size(584, 348)
        Me.Text_Box.TabIndex = 3
        '
        'STAT_Editor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(592, 383)
        Me.Controls.Add(Me.Text_Box)
        Me.Controls.Add(Me.Button_Save_Exit)
        Me.Controls.Add(Me.Button_Save)
        Me.Controls.Add(Me.Button_Exit)
        Me.Name = "STAT_Editor"
        Me.Text = "Редактирование (просмотр) паспорта счета."
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button_Exit As System.Windows.Forms.Button
    Friend WithEvents Button_Save As System.Windows.Forms.Button
    Friend WithEvents Button_Save_Exit As System.Windows.Forms.Button
    Friend WithEvents Text_Box As System.Windows.Forms.TextBox
End Class
