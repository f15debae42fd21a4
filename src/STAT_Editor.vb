' Shows the text file named by STAT.g_File in an editable text box, with the path as the window
' title, and writes the edited text back on request. The save buttons stay hidden until the first
' edit after loading. From then on, Button_Save.Enabled serves as the unsaved-changes flag that
' FormClosing checks, so each way out either saves, clears that flag, or sets b_Exit to close
' without the check.
Option Explicit On
Option Infer Off
Option Strict On


Public Class STAT_Editor
    ''' <summary>
    ''' True only while Load fills the text box, so the TextChanged raised by that assignment does
    ''' not count as an edit.
    ''' </summary>
    Private b_First As Boolean


    Private Sub STAT_Editor_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Text_Box.Focus()
    End Sub

    ''' <summary>
    ''' Set by the Escape key so the form closes without the unsaved-changes check.
    ''' </summary>
    Private b_Exit As Boolean
    Private Sub STAT_Editor_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Closing is cancelled only when the text changed and was not saved; the save-and-exit and
        ' exit buttons clear Button_Save.Enabled before closing, and Escape sets b_Exit.
        If Not b_Exit AndAlso Button_Save.Enabled Then
            MsgBox("Техт паспорта счета изменен !!!", MsgBoxStyle.Critical, "Сохраните или выйдите без сохранения.")
            e.Cancel = True
        End If
    End Sub

    Private Sub STAT_Editor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim s_File As String

        b_Exit = False
        s_File = STAT.g_File
        'Вывод имени файла в заголовок формы 
        Me.Text = s_File

        '*** Считываем файл
        With Text_Box
            b_First = True
            ' Read with Encoding.Default, the same encoding both save handlers write with.
            .Text = System.IO.File.ReadAllText(s_File, System.Text.Encoding.Default)
            .SelectionStart = 0
            .SelectionLength = 0
            .Focus()
            b_First = False
        End With
        Button_Save.Visible = False
        Button_Save_Exit.Visible = False
    End Sub

    Private Sub Text_Box_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Text_Box.TextChanged
        If Not b_First Then
            Button_Save.Enabled = True
            Button_Save.Visible = True
            Button_Save_Exit.Enabled = True
            Button_Save_Exit.Visible = True
        End If
    End Sub

    Private Sub Button_Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Save.Click
        Dim s_File As String
        Dim b_Else As Boolean

        ' The path is read back from the window title set in Load. Changing Me.Text changes where
        ' the file is written.
        ' Lines typed under Mono end in LF alone; the query readers split on CR LF.
        s_File = Me.Text
        Try
            ' Two passes give every line a single CR LF: a CR LF b LF c first becomes a LF b LF c,
            ' then a CR LF b CR LF c, whereas one Replace(vbLf, vbCrLf) would turn the existing CR
            ' LF into CR CR LF.
            System.IO.File.WriteAllText(s_File, Text_Box.Text.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf), System.Text.Encoding.Default)
        Catch ex As Exception
            b_Else = True
            MsgBox("Ошибка при записи в файл !!!", MsgBoxStyle.Critical, s_File)
        End Try
        ' After a failed write the buttons stay enabled, so closing is still blocked.
        If Not b_Else Then
            Button_Save.Enabled = False
            Button_Save_Exit.Enabled = False
        End If
    End Sub

    Private Sub Button_Save_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Save_Exit.Click
        Dim s_File As String
        Dim b_Else As Boolean

        s_File = Me.Text
        Try
            System.IO.File.WriteAllText(s_File, Text_Box.Text.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf), System.Text.Encoding.Default)
        Catch ex As Exception
            b_Else = True
            MsgBox("Ошибка при записи в файл !!!", MsgBoxStyle.Critical, s_File)
        End Try
        If Not b_Else Then
            ' Only Button_Save.Enabled has to be cleared here, because FormClosing tests that
            ' button alone.
            Button_Save.Enabled = False
            Me.Close()
        End If

    End Sub

    Private Sub Button_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Exit.Click
        Button_Save.Enabled = False
        Me.Close()
    End Sub

    Private Sub Text_Box_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text_Box.KeyPress
        If e.KeyChar = Chr(27) Then
            b_Exit = True
            Me.Close()
        End If
    End Sub

End Class
