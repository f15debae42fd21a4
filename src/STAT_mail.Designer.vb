<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class STAT_mail
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Button_Start = New System.Windows.Forms.Button
        Me.Text_YYYY = New System.Windows.Forms.TextBox
        Me.Text_MM = New System.Windows.Forms.TextBox
        Me.Progress_Bar = New System.Windows.Forms.ProgressBar
        Me.Tree_View = New System.Windows.Forms.TreeView
        Me.SuspendLayout()
        '
        'Button_Start
        '
        Me.Button_Start.Location = New System.Drawing.Point(0, 0)
        Me.Button_Start.Name = "Button_Start"
        Me.Button_Start.Size = New System.Drawing.Size(157, 23)
        Me.Button_Start.TabIndex = 0
        Me.Button_Start.Text = "Проверить почту"
        Me.Button_Start.UseVisualStyleBackColor = True
        '
        'Text_YYYY
        '
        Me.Text_YYYY.Location = New System.Drawing.Point(163, 3)
        Me.Text_YYYY.Name = "Text_YYYY"
        Me.Text_YYYY.Size = New System.Drawing.Size(57, 20)
        Me.Text_YYYY.TabIndex = 1
        '
        'Text_MM
        '
        Me.Text_MM.Location = New System.Drawing.Point(226, 3)
        Me.Text_MM.Name = "Text_MM"
        Me.Text_MM.Size = New System.Drawing.Size(23, 20)
        Me.Text_MM.TabIndex = 2
        '
        'Progress_Bar
        '
        Me.Progress_Bar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Progress_Bar.Location = New System.Drawing.Point(0, 29)
        Me.Progress_Bar.Name = "Progress_Bar"
        Me.Progress_Bar.Size = New System.Drawing.Size(750, 7)
        Me.Progress_Bar.TabIndex = 3
        '
        'Tree_View
        '
        Me.Tree_View.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Tree_View.Location = New System.Drawing.Point(0, 39)
        Me.Tree_View.Name = "Tree_View"
        Me.Tree_View.Size = New System.Drawing.Size(750, 480)
        Me.Tree_View.TabIndex = 4
        '
        'STAT_mail
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(752, 518)
        Me.Controls.Add(Me.Tree_View)
        Me.Controls.Add(Me.Progress_Bar)
        Me.Controls.Add(Me.Text_MM)
        Me.Controls.Add(Me.Text_YYYY)
        Me.Controls.Add(Me.Button_Start)
        Me.Name = "STAT_MAIL"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "STAT_MAIL"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button_Start As System.Windows.Forms.Button
    Friend WithEvents Text_YYYY As System.Windows.Forms.TextBox
    Friend WithEvents Text_MM As System.Windows.Forms.TextBox
    Friend WithEvents Progress_Bar As System.Windows.Forms.ProgressBar
    Friend WithEvents Tree_View As System.Windows.Forms.TreeView
End Class
