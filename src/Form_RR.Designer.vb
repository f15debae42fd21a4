<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_RR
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
        Me.Tab_Control = New System.Windows.Forms.TabControl()
        Me.Tab_Page1 = New System.Windows.Forms.TabPage()
        Me.Text_LOG = New System.Windows.Forms.TextBox()
        Me.Tab_Page2 = New System.Windows.Forms.TabPage()
        Me.Text_LOG_Plus = New System.Windows.Forms.TextBox()
        Me.Tab_Page3 = New System.Windows.Forms.TabPage()
        Me.Text_CALC = New System.Windows.Forms.TextBox()
        Me.Tab_Page4 = New System.Windows.Forms.TabPage()
        Me.Text_CALC1 = New System.Windows.Forms.TextBox()
        Me.Tab_Page5 = New System.Windows.Forms.TabPage()
        Me.Data_ZERO = New System.Windows.Forms.DataGridView()
        Me.Tab_Page6 = New System.Windows.Forms.TabPage()
        Me.Tab_Page7 = New System.Windows.Forms.TabPage()
        Me.Data_DEC = New System.Windows.Forms.DataGridView()
        Me.Text_OLD = New System.Windows.Forms.TextBox()
        Me.Tab_Control.SuspendLayout()
        Me.Tab_Page1.SuspendLayout()
        Me.Tab_Page2.SuspendLayout()
        Me.Tab_Page3.SuspendLayout()
        Me.Tab_Page4.SuspendLayout()
        Me.Tab_Page5.SuspendLayout()
        CType(Me.Data_ZERO, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tab_Page6.SuspendLayout()
        Me.Tab_Page7.SuspendLayout()
        CType(Me.Data_DEC, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Tab_Control
        '
        Me.Tab_Control.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Tab_Control.Controls.Add(Me.Tab_Page1)
        Me.Tab_Control.Controls.Add(Me.Tab_Page2)
        Me.Tab_Control.Controls.Add(Me.Tab_Page3)
        Me.Tab_Control.Controls.Add(Me.Tab_Page4)
        Me.Tab_Control.Controls.Add(Me.Tab_Page5)
        Me.Tab_Control.Controls.Add(Me.Tab_Page6)
        Me.Tab_Control.Controls.Add(Me.Tab_Page7)
        Me.Tab_Control.Location = New System.Drawing.Point(0, 15)
        Me.Tab_Control.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.Tab_Control.Name = "Tab_Control"
        Me.Tab_Control.SelectedIndex = 0
        Me.Tab_Control.Size = New System.Drawing.Size(1982, 1004)
        Me.Tab_Control.TabIndex = 0
        '
        'Tab_Page1
        '
        Me.Tab_Page1.Controls.Add(Me.Text_LOG)
        Me.Tab_Page1.Location = New System.Drawing.Point(4, 34)
        Me.Tab_Page1.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.Tab_Page1.Name = "Tab_Page1"
        Me.Tab_Page1.Padding = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.Tab_Page1.Size = New System.Drawing.Size(1974, 966)
        Me.Tab_Page1.TabIndex = 0
        Me.Tab_Page1.Text = "Логика"
        Me.Tab_Page1.UseVisualStyleBackColor = True
        '
        'Text_LOG
        '
        Me.Text_LOG.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Text_LOG.Location = New System.Drawing.Point(6, 6)
        Me.Text_LOG.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.Text_LOG.Multiline = True
        Me.Text_LOG.Name = "Text_LOG"
        Me.Text_LOG.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.Text_LOG.Size = New System.Drawing.Size(1959, 951)
        Me.Text_LOG.TabIndex = 0
        '
        'Tab_Page2
        '
        Me.Tab_Page2.Controls.Add(Me.Text_LOG_Plus)
        Me.Tab_Page2.Location = New System.Drawing.Point(4, 34)
        Me.Tab_Page2.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.Tab_Page2.Name = "Tab_Page2"
        Me.Tab_Page2.Padding = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.Tab_Page2.Size = New System.Drawing.Size(1974, 966)
        Me.Tab_Page2.TabIndex = 1
        Me.Tab_Page2.Text = "Доп. логика"
        Me.Tab_Page2.UseVisualStyleBackColor = True
        '
        'Text_LOG_Plus
        '
        Me.Text_LOG_Plus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Text_LOG_Plus.Location = New System.Drawing.Point(6, 6)
        Me.Text_LOG_Plus.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.Text_LOG_Plus.Multiline = True
        Me.Text_LOG_Plus.Name = "Text_LOG_Plus"
        Me.Text_LOG_Plus.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.Text_LOG_Plus.Size = New System.Drawing.Size(1959, 951)
        Me.Text_LOG_Plus.TabIndex = 0
        '
        'Tab_Page3
        '
        Me.Tab_Page3.Controls.Add(Me.Text_CALC)
        Me.Tab_Page3.Location = New System.Drawing.Point(4, 34)
        Me.Tab_Page3.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.Tab_Page3.Name = "Tab_Page3"
        Me.Tab_Page3.Padding = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.Tab_Page3.Size = New System.Drawing.Size(1974, 966)
        Me.Tab_Page3.TabIndex = 2
        Me.Tab_Page3.Text = "Расчет данных"
        Me.Tab_Page3.UseVisualStyleBackColor = True
        '
        'Text_CALC
        '
        Me.Text_CALC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Text_CALC.Location = New System.Drawing.Point(6, 6)
        Me.Text_CALC.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.Text_CALC.Multiline = True
        Me.Text_CALC.Name = "Text_CALC"
        Me.Text_CALC.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.Text_CALC.Size = New System.Drawing.Size(1959, 951)
        Me.Text_CALC.TabIndex = 0
        '
        'Tab_Page4
        '
        Me.Tab_Page4.Controls.Add(Me.Text_CALC1)
        Me.Tab_Page4.Location = New System.Drawing.Point(4, 34)
        Me.Tab_Page4.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.Tab_Page4.Name = "Tab_Page4"
        Me.Tab_Page4.Padding = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.Tab_Page4.Size = New System.Drawing.Size(1974, 966)
        Me.Tab_Page4.TabIndex = 3
        Me.Tab_Page4.Text = "Расчет однократный"
        Me.Tab_Page4.UseVisualStyleBackColor = True
        '
        'Text_CALC1
        '
        Me.Text_CALC1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Text_CALC1.Location = New System.Drawing.Point(6, 6)
        Me.Text_CALC1.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.Text_CALC1.Multiline = True
        Me.Text_CALC1.Name = "Text_CALC1"
        Me.Text_CALC1.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.Text_CALC1.Size = New System.Drawing.Size(1960, 952)
        Me.Text_CALC1.TabIndex = 0
        '
        'Tab_Page5
        '
        Me.Tab_Page5.Controls.Add(Me.Data_ZERO)
        Me.Tab_Page5.Location = New System.Drawing.Point(4, 34)
        Me.Tab_Page5.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.Tab_Page5.Name = "Tab_Page5"
        Me.Tab_Page5.Padding = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.Tab_Page5.Size = New System.Drawing.Size(1974, 966)
        Me.Tab_Page5.TabIndex = 4
        Me.Tab_Page5.Text = "Нулевые данные"
        Me.Tab_Page5.UseVisualStyleBackColor = True
        '
        'Data_ZERO
        '
        Me.Data_ZERO.AllowUserToAddRows = False
        Me.Data_ZERO.AllowUserToDeleteRows = False
        Me.Data_ZERO.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Data_ZERO.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.Data_ZERO.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.Data_ZERO.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Data_ZERO.Location = New System.Drawing.Point(6, 6)
        Me.Data_ZERO.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.Data_ZERO.Name = "Data_ZERO"
        Me.Data_ZERO.ReadOnly = True
        Me.Data_ZERO.RowHeadersWidth = 55
        Me.Data_ZERO.Size = New System.Drawing.Size(1960, 950)
        Me.Data_ZERO.TabIndex = 0
        '
        'Tab_Page6
        '
        Me.Tab_Page6.Controls.Add(Me.Data_DEC)
        Me.Tab_Page6.Location = New System.Drawing.Point(4, 34)
        Me.Tab_Page6.Name = "Tab_Page6"
        Me.Tab_Page6.Padding = New System.Windows.Forms.Padding(3)
        Me.Tab_Page6.Size = New System.Drawing.Size(1974, 966)
        Me.Tab_Page6.TabIndex = 5
        Me.Tab_Page6.Text = "Десятичные"
        Me.Tab_Page6.UseVisualStyleBackColor = True
        '
        'Tab_Page7
        '
        Me.Tab_Page7.Controls.Add(Me.Text_OLD)
        Me.Tab_Page7.Location = New System.Drawing.Point(4, 34)
        Me.Tab_Page7.Name = "Tab_Page7"
        Me.Tab_Page7.Size = New System.Drawing.Size(1974, 966)
        Me.Tab_Page7.TabIndex = 6
        Me.Tab_Page7.Text = "Сопоставимость показателей"
        Me.Tab_Page7.UseVisualStyleBackColor = True
        '
        'Data_DEC
        '
        Me.Data_DEC.AllowUserToAddRows = False
        Me.Data_DEC.AllowUserToDeleteRows = False
        Me.Data_DEC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Data_DEC.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Data_DEC.Location = New System.Drawing.Point(8, 6)
        Me.Data_DEC.Name = "Data_DEC"
        Me.Data_DEC.ReadOnly = True
        Me.Data_DEC.RowTemplate.Height = 33
        Me.Data_DEC.Size = New System.Drawing.Size(1958, 952)
        Me.Data_DEC.TabIndex = 0
        '
        'Text_OLD
        '
        Me.Text_OLD.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Text_OLD.Location = New System.Drawing.Point(8, 3)
        Me.Text_OLD.Multiline = True
        Me.Text_OLD.Name = "Text_OLD"
        Me.Text_OLD.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.Text_OLD.Size = New System.Drawing.Size(1958, 955)
        Me.Text_OLD.TabIndex = 0
        '
        'Form_RR
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(12.0!, 25.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1982, 1027)
        Me.Controls.Add(Me.Tab_Control)
        Me.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.Name = "Form_RR"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Form_RR"
        Me.Tab_Control.ResumeLayout(False)
        Me.Tab_Page1.ResumeLayout(False)
        Me.Tab_Page1.PerformLayout()
        Me.Tab_Page2.ResumeLayout(False)
        Me.Tab_Page2.PerformLayout()
        Me.Tab_Page3.ResumeLayout(False)
        Me.Tab_Page3.PerformLayout()
        Me.Tab_Page4.ResumeLayout(False)
        Me.Tab_Page4.PerformLayout()
        Me.Tab_Page5.ResumeLayout(False)
        CType(Me.Data_ZERO, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Tab_Page6.ResumeLayout(False)
        Me.Tab_Page7.ResumeLayout(False)
        Me.Tab_Page7.PerformLayout()
        CType(Me.Data_DEC, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Tab_Control As System.Windows.Forms.TabControl
    Friend WithEvents Tab_Page1 As System.Windows.Forms.TabPage
    Friend WithEvents Tab_Page2 As System.Windows.Forms.TabPage
    Friend WithEvents Tab_Page3 As System.Windows.Forms.TabPage
    Friend WithEvents Tab_Page4 As System.Windows.Forms.TabPage
    Friend WithEvents Tab_Page5 As System.Windows.Forms.TabPage
    Friend WithEvents Text_LOG As System.Windows.Forms.TextBox
    Friend WithEvents Data_ZERO As System.Windows.Forms.DataGridView
    Friend WithEvents Text_LOG_Plus As System.Windows.Forms.TextBox
    Friend WithEvents Text_CALC As System.Windows.Forms.TextBox
    Friend WithEvents Text_CALC1 As System.Windows.Forms.TextBox
    Friend WithEvents Tab_Page6 As System.Windows.Forms.TabPage
    Friend WithEvents Tab_Page7 As System.Windows.Forms.TabPage
    Friend WithEvents Data_DEC As System.Windows.Forms.DataGridView
    Friend WithEvents Text_OLD As System.Windows.Forms.TextBox
End Class
