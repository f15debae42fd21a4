<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class STAT_VV
    Inherits System.Windows.Forms.Form

    Public aa_Summ() As Object = Nothing
    Private g_vv_a_REG() As Object = Nothing

    Public Sub New()
        InitializeComponent()
    End Sub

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
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents Menu_VV As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Log As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_S As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Summ As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_SummV As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_A As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Arch As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Arch_V As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_TYPE As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_TypeAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_TypeAbsent As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_RW As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_ReadOnly As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Write As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Del As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_VVOD_Str As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Exit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Exp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Txt_MM As System.Windows.Forms.TextBox
    Friend WithEvents Txt_YYYY As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Combo_FFF As System.Windows.Forms.ComboBox
    Friend WithEvents Label_RR As System.Windows.Forms.Label
    Friend WithEvents Txt_RR As System.Windows.Forms.TextBox
    Friend WithEvents Label_Str As System.Windows.Forms.Label
    Friend WithEvents Txt_Str As System.Windows.Forms.TextBox
    Friend WithEvents Button_Str As System.Windows.Forms.Button
    Friend WithEvents Data_Grid As System.Windows.Forms.DataGridView
    Friend WithEvents Progress_Bar As System.Windows.Forms.ProgressBar
    Friend WithEvents Menu_Otchet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_Print As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Spr_YYYYMM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_EXCEL As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_HTM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_V_Dec As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_ПроцентВГруппе As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Удалить As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_УдалениеАрх As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_WORD As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_ExpPodrALL As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Log_Vib As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Восстановление As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_LOG_ALL As System.Windows.Forms.ToolStripMenuItem
End Class
