<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Stat_Imp_All_Period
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
        Me.Progress_Bar = New System.Windows.Forms.ProgressBar()
        Me.Check_Box = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'Tree_View
        '
        Me.Tree_View.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Tree_View.Location = New System.Drawing.Point(1, 25)
        Me.Tree_View.Name = "Tree_View"
        Me.Tree_View.Size = New System.Drawing.Size(719, 334)
        Me.Tree_View.TabIndex = 0
        '
        'Progress_Bar
        '
        Me.Progress_Bar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Progress_Bar.Location = New System.Drawing.Point(62, 12)
        Me.Progress_Bar.Name = "Progress_Bar"
        Me.Progress_Bar.Size = New System.Drawing.Size(656, 11)
        Me.Progress_Bar.TabIndex = 1
        '
        'Check_Box
        '
        Me.Check_Box.AutoSize = True
        Me.Check_Box.Location = New System.Drawing.Point(1, 8)
        Me.Check_Box.Name = "Check_Box"
        Me.Check_Box.Size = New System.Drawing.Size(55, 17)
        Me.Check_Box.TabIndex = 2
        Me.Check_Box.Text = "архив"
        Me.Check_Box.UseVisualStyleBackColor = True
        '
        'Stat_Imp_All_Period
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(720, 359)
        Me.Controls.Add(Me.Check_Box)
        Me.Controls.Add(Me.Progress_Bar)
        Me.Controls.Add(Me.Tree_View)
        Me.Name = "Stat_Imp_All_Period"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Загрузка данных из текстового файла."
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Tree_View As System.Windows.Forms.TreeView
    Friend WithEvents Progress_Bar As System.Windows.Forms.ProgressBar
    Friend WithEvents Check_Box As System.Windows.Forms.CheckBox
End Class
