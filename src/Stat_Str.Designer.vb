<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Stat_Str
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Label_RR = New System.Windows.Forms.Label()
        Me.Label_Str = New System.Windows.Forms.Label()
        Me.Button_Save = New System.Windows.Forms.Button()
        Me.Button_Zero = New System.Windows.Forms.Button()
        Me.Button_Exit = New System.Windows.Forms.Button()
        Me.Data_Grid = New System.Windows.Forms.DataGridView()
        Me.Button_Exp = New System.Windows.Forms.Button()
        CType(Me.Data_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label_RR
        '
        Me.Label_RR.AutoSize = True
        Me.Label_RR.Location = New System.Drawing.Point(0, 0)
        Me.Label_RR.Name = "Label_RR"
        Me.Label_RR.Size = New System.Drawing.Size(39, 13)
        Me.Label_RR.TabIndex = 0
        Me.Label_RR.Text = "Label1"
        '
        'Label_Str
        '
        Me.Label_Str.AutoSize = True
        Me.Label_Str.Location = New System.Drawing.Point(0, 21)
        Me.Label_Str.Name = "Label_Str"
        Me.Label_Str.Size = New System.Drawing.Size(52, 13)
        Me.Label_Str.TabIndex = 1
        Me.Label_Str.Text = "Label_Str"
        '
        'Button_Save
        '
        Me.Button_Save.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Save.Location = New System.Drawing.Point(577, 11)
        Me.Button_Save.Name = "Button_Save"
        Me.Button_Save.Size = New System.Drawing.Size(75, 23)
        Me.Button_Save.TabIndex = 2
        Me.Button_Save.Text = "Сохранить"
        Me.Button_Save.UseVisualStyleBackColor = True
        '
        'Button_Zero
        '
        Me.Button_Zero.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Zero.Location = New System.Drawing.Point(658, 12)
        Me.Button_Zero.Name = "Button_Zero"
        Me.Button_Zero.Size = New System.Drawing.Size(75, 23)
        Me.Button_Zero.TabIndex = 3
        Me.Button_Zero.Text = "Обнулить"
        Me.Button_Zero.UseVisualStyleBackColor = True
        '
        'Button_Exit
        '
        Me.Button_Exit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Exit.Location = New System.Drawing.Point(739, 12)
        Me.Button_Exit.Name = "Button_Exit"
        Me.Button_Exit.Size = New System.Drawing.Size(138, 23)
        Me.Button_Exit.TabIndex = 4
        Me.Button_Exit.Text = "Выйти без сохранения"
        Me.Button_Exit.UseVisualStyleBackColor = True
        '
        'Data_Grid
        '
        Me.Data_Grid.AllowUserToAddRows = False
        Me.Data_Grid.AllowUserToDeleteRows = False
        Me.Data_Grid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Data_Grid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.Data_Grid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Data_Grid.DefaultCellStyle = DataGridViewCellStyle1
        Me.Data_Grid.Location = New System.Drawing.Point(0, 37)
        Me.Data_Grid.Name = "Data_Grid"
        Me.Data_Grid.RowHeadersWidth = 66
        Me.Data_Grid.Size = New System.Drawing.Size(885, 509)
        Me.Data_Grid.TabIndex = 5
        '
        'Button_Exp
        '
        Me.Button_Exp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Exp.Location = New System.Drawing.Point(496, 11)
        Me.Button_Exp.Name = "Button_Exp"
        Me.Button_Exp.Size = New System.Drawing.Size(75, 23)
        Me.Button_Exp.TabIndex = 6
        Me.Button_Exp.Text = "ЭКСПОРТ"
        Me.Button_Exp.UseVisualStyleBackColor = True
        '
        'Stat_Str
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(886, 546)
        Me.Controls.Add(Me.Button_Exp)
        Me.Controls.Add(Me.Data_Grid)
        Me.Controls.Add(Me.Button_Exit)
        Me.Controls.Add(Me.Button_Zero)
        Me.Controls.Add(Me.Button_Save)
        Me.Controls.Add(Me.Label_Str)
        Me.Controls.Add(Me.Label_RR)
        Me.Name = "Stat_Str"
        Me.Text = "Построчный ввод."
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.Data_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label_RR As System.Windows.Forms.Label
    Friend WithEvents Label_Str As System.Windows.Forms.Label
    Friend WithEvents Button_Save As System.Windows.Forms.Button
    Friend WithEvents Button_Zero As System.Windows.Forms.Button
    Friend WithEvents Button_Exit As System.Windows.Forms.Button
    Friend WithEvents Data_Grid As System.Windows.Forms.DataGridView
    Friend WithEvents Button_Exp As System.Windows.Forms.Button
End Class
