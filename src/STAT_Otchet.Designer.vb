<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class STAT_Otchet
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
        Me.Button_FFF_YYMM = New System.Windows.Forms.Button()
        Me.Button_YYMM = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Tree_View
        '
        Me.Tree_View.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.Tree_View.Location = New System.Drawing.Point(0, 36)
        Me.Tree_View.Name = "Tree_View"
        Me.Tree_View.Size = New System.Drawing.Size(635, 265)
        Me.Tree_View.TabIndex = 0
        '
        'Progress_Bar
        '
        Me.Progress_Bar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Progress_Bar.Location = New System.Drawing.Point(0, 307)
        Me.Progress_Bar.Name = "Progress_Bar"
        Me.Progress_Bar.Size = New System.Drawing.Size(635, 9)
        Me.Progress_Bar.TabIndex = 1
        '
        'Button_FFF_YYMM
        '
        Me.Button_FFF_YYMM.Location = New System.Drawing.Point(0, 7)
        Me.Button_FFF_YYMM.Name = "Button_FFF_YYMM"
        Me.Button_FFF_YYMM.Size = New System.Drawing.Size(130, 23)
        Me.Button_FFF_YYMM.TabIndex = 2
        Me.Button_FFF_YYMM.Text = "Все отчеты по форме"
        Me.Button_FFF_YYMM.UseVisualStyleBackColor = True
        '
        'Button_YYMM
        '
        Me.Button_YYMM.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_YYMM.Location = New System.Drawing.Point(457, 7)
        Me.Button_YYMM.Name = "Button_YYMM"
        Me.Button_YYMM.Size = New System.Drawing.Size(178, 23)
        Me.Button_YYMM.TabIndex = 3
        Me.Button_YYMM.Text = "Все отчеты за отчетный период"
        Me.Button_YYMM.UseVisualStyleBackColor = True
        '
        'STAT_Otchet
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(635, 318)
        Me.Controls.Add(Me.Button_YYMM)
        Me.Controls.Add(Me.Button_FFF_YYMM)
        Me.Controls.Add(Me.Progress_Bar)
        Me.Controls.Add(Me.Tree_View)
        Me.Name = "STAT_Otchet"
        Me.Text = "Отчеты."
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Tree_View As System.Windows.Forms.TreeView
    Friend WithEvents Progress_Bar As System.Windows.Forms.ProgressBar
    Friend WithEvents Button_FFF_YYMM As System.Windows.Forms.Button
    Friend WithEvents Button_YYMM As System.Windows.Forms.Button
End Class
