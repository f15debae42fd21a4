<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Stat_Reorg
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
        Me.Button_Move = New System.Windows.Forms.Button()
        Me.Button_Save = New System.Windows.Forms.Button()
        Me.List_Left = New System.Windows.Forms.ListBox()
        Me.List_Right = New System.Windows.Forms.ListBox()
        Me.SuspendLayout()
        '
        'Button_Move
        '
        Me.Button_Move.Location = New System.Drawing.Point(0, 0)
        Me.Button_Move.Name = "Button_Move"
        Me.Button_Move.Size = New System.Drawing.Size(34, 23)
        Me.Button_Move.TabIndex = 0
        Me.Button_Move.Text = ">>>"
        Me.Button_Move.UseVisualStyleBackColor = True
        '
        'Button_Save
        '
        Me.Button_Save.Enabled = False
        Me.Button_Save.Location = New System.Drawing.Point(81, 0)
        Me.Button_Save.Name = "Button_Save"
        Me.Button_Save.Size = New System.Drawing.Size(87, 23)
        Me.Button_Save.TabIndex = 1
        Me.Button_Save.Text = "СОХРАНИТЬ"
        Me.Button_Save.UseVisualStyleBackColor = True
        '
        'List_Left
        '
        Me.List_Left.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.List_Left.FormattingEnabled = True
        Me.List_Left.Location = New System.Drawing.Point(0, 29)
        Me.List_Left.Name = "List_Left"
        Me.List_Left.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.List_Left.Size = New System.Drawing.Size(383, 485)
        Me.List_Left.Sorted = True
        Me.List_Left.TabIndex = 2
        '
        'List_Right
        '
        Me.List_Right.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.List_Right.FormattingEnabled = True
        Me.List_Right.Location = New System.Drawing.Point(522, 29)
        Me.List_Right.Name = "List_Right"
        Me.List_Right.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.List_Right.Size = New System.Drawing.Size(383, 485)
        Me.List_Right.Sorted = True
        Me.List_Right.TabIndex = 3
        '
        'Stat_Reorg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(917, 514)
        Me.Controls.Add(Me.List_Right)
        Me.Controls.Add(Me.List_Left)
        Me.Controls.Add(Me.Button_Save)
        Me.Controls.Add(Me.Button_Move)
        Me.Name = "Stat_Reorg"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Реорганизация списка запросов."
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Button_Move As System.Windows.Forms.Button
    Friend WithEvents Button_Save As System.Windows.Forms.Button
    Friend WithEvents List_Left As System.Windows.Forms.ListBox
    Friend WithEvents List_Right As System.Windows.Forms.ListBox
End Class
