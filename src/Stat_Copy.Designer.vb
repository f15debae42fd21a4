<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Stat_Copy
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
        Me.Button_Copy = New System.Windows.Forms.Button()
        Me.Check_Box = New System.Windows.Forms.CheckBox()
        Me.Text_Box = New System.Windows.Forms.TextBox()
        Me.List_Box = New System.Windows.Forms.ListBox()
        Me.Tree_View = New System.Windows.Forms.TreeView()
        Me.SuspendLayout()
        '
        'Button_Copy
        '
        Me.Button_Copy.Location = New System.Drawing.Point(0, 0)
        Me.Button_Copy.Name = "Button_Copy"
        Me.Button_Copy.Size = New System.Drawing.Size(144, 23)
        Me.Button_Copy.TabIndex = 0
        Me.Button_Copy.Text = "Копировать (перенести)"
        Me.Button_Copy.UseVisualStyleBackColor = True
        '
        'Check_Box
        '
        Me.Check_Box.AutoSize = True
        Me.Check_Box.Location = New System.Drawing.Point(150, 6)
        Me.Check_Box.Name = "Check_Box"
        Me.Check_Box.Size = New System.Drawing.Size(79, 17)
        Me.Check_Box.TabIndex = 1
        Me.Check_Box.Text = "перенести"
        Me.Check_Box.UseVisualStyleBackColor = True
        '
        'Text_Box
        '
        Me.Text_Box.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Text_Box.Location = New System.Drawing.Point(235, 4)
        Me.Text_Box.Name = "Text_Box"
        Me.Text_Box.Size = New System.Drawing.Size(655, 20)
        Me.Text_Box.TabIndex = 2
        '
        'List_Box
        '
        Me.List_Box.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.List_Box.FormattingEnabled = True
        Me.List_Box.Location = New System.Drawing.Point(0, 26)
        Me.List_Box.Name = "List_Box"
        Me.List_Box.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.List_Box.Size = New System.Drawing.Size(335, 485)
        Me.List_Box.Sorted = True
        Me.List_Box.TabIndex = 3
        '
        'Tree_View
        '
        Me.Tree_View.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Tree_View.Location = New System.Drawing.Point(341, 26)
        Me.Tree_View.Name = "Tree_View"
        Me.Tree_View.Size = New System.Drawing.Size(549, 485)
        Me.Tree_View.TabIndex = 4
        '
        'Stat_Copy
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(890, 514)
        Me.Controls.Add(Me.Tree_View)
        Me.Controls.Add(Me.List_Box)
        Me.Controls.Add(Me.Text_Box)
        Me.Controls.Add(Me.Check_Box)
        Me.Controls.Add(Me.Button_Copy)
        Me.Name = "Stat_Copy"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Копирование (перенос) запросов."
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button_Copy As System.Windows.Forms.Button
    Friend WithEvents Check_Box As System.Windows.Forms.CheckBox
    Friend WithEvents Text_Box As System.Windows.Forms.TextBox
    Friend WithEvents List_Box As System.Windows.Forms.ListBox
    Friend WithEvents Tree_View As System.Windows.Forms.TreeView
End Class
