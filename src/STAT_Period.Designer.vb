<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class STAT_Period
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Text_MM = New System.Windows.Forms.TextBox()
        Me.Text_YYYY = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(202, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(103, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "ALT-F4 - ЗАКРЫТЬ"
        '
        'Text_MM
        '
        Me.Text_MM.Location = New System.Drawing.Point(9, 6)
        Me.Text_MM.Name = "Text_MM"
        Me.Text_MM.Size = New System.Drawing.Size(23, 20)
        Me.Text_MM.TabIndex = 1
        '
        'Text_YYYY
        '
        Me.Text_YYYY.Location = New System.Drawing.Point(38, 6)
        Me.Text_YYYY.Name = "Text_YYYY"
        Me.Text_YYYY.Size = New System.Drawing.Size(50, 20)
        Me.Text_YYYY.TabIndex = 2
        '
        'STAT_Period
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(307, 30)
        Me.Controls.Add(Me.Text_YYYY)
        Me.Controls.Add(Me.Text_MM)
        Me.Controls.Add(Me.Label1)
        Me.Name = "STAT_Period"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Отчетный период"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Text_MM As System.Windows.Forms.TextBox
    Friend WithEvents Text_YYYY As System.Windows.Forms.TextBox
End Class
