<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Stat_Import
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
        Me.List_Box = New System.Windows.Forms.ListBox()
        Me.Progress_Bar = New System.Windows.Forms.ProgressBar()
        Me.SuspendLayout()
        '
        'List_Box
        '
        Me.List_Box.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.List_Box.FormattingEnabled = True
        Me.List_Box.Location = New System.Drawing.Point(0, 0)
        Me.List_Box.Name = "List_Box"
        Me.List_Box.Size = New System.Drawing.Size(905, 407)
        Me.List_Box.TabIndex = 0
        '
        'Progress_Bar
        '
        Me.Progress_Bar.Location = New System.Drawing.Point(0, 411)
        Me.Progress_Bar.Name = "Progress_Bar"
        Me.Progress_Bar.Size = New System.Drawing.Size(905, 11)
        Me.Progress_Bar.TabIndex = 1
        '
        'Stat_Import
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(905, 423)
        Me.Controls.Add(Me.Progress_Bar)
        Me.Controls.Add(Me.List_Box)
        Me.Name = "Stat_Import"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Импорт из текстовых файлов."
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents List_Box As System.Windows.Forms.ListBox
    Friend WithEvents Progress_Bar As System.Windows.Forms.ProgressBar
End Class
