''' <summary>
''' Lets the user edit the reporting month and year copied from the STAT form, and saves them when
''' the dialog closes. On close, both values are checked with IsValidMonth and IsValidYear. If both
''' pass, STAT_WIN.INI is read into sections and rebuilt as text, with the MM= and YYYY= items of
''' the STAT_WIN section replaced. The text is written back to the file and the values are copied
''' back into STAT. The Validating handlers only warn about non-numeric or over-long input while the
''' user edits; the range checks happen on close.
''' </summary>
Public Class STAT_Period

    ''' <summary>
    ''' Selecting the whole month text makes the user's first keystroke replace the current month.
    ''' </summary>
    Private Sub STAT_Period_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Text_YYYY.Text = STAT.Text_YYYY.Text
        With Text_MM
            .Text = STAT.Text_MM.Text
            .SelectionStart = 0
            .SelectionLength = .Text.Length
        End With

    End Sub

    Private Sub STAT_Period_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' The path is built from the process working directory, so the file read and written
        ' depends on where the program was started.
        Dim s_Name_File As String = System.IO.Directory.GetCurrentDirectory + "\STAT_WIN.INI"
        Dim a_Sec() As String = Nothing
        Dim a_Sect() As Object = Nothing

        ' A_From_File fills a_Sec and A_Cnf_Add groups it into a_Sect; the loop below reads each
        ' entry as (0) the section name and (1) its array of item lines.
        STAT_Cod.A_From_File(a_Sec, s_Name_File)
        STAT_Cod.A_Cnf_Add(a_Sect, a_Sec)

        Dim s_MM As String = Text_MM.Text
        Dim s_YYYY As String = Text_YYYY.Text

        ' The file is rewritten only when both values pass; otherwise nothing is written and STAT
        ' keeps its old month and year.
        If IsValidMonth(s_MM) And IsValidYear(s_YYYY) Then

            Dim s_cnf As String = ""
            Dim intUb_Sect As Integer
            Dim intUb_Item As Integer
            Dim i_Sect As Integer
            Dim i_Item As Integer

            intUb_Sect = a_Sect.GetUpperBound(0)

            For i_Sect = 0 To intUb_Sect

                Dim s_Section As String
                s_Section = CType(a_Sect(i_Sect)(0), String)
                s_Section = s_Section.Trim

                If s_Section = "STAT_WIN" Then

                    s_Section = "[" + s_Section + "]"
                    s_cnf += s_Section + vbCrLf

                    a_Sec = a_Sect(i_Sect)(1)
                    intUb_Item = a_Sec.GetUpperBound(0)

                    For i_Item = 0 To intUb_Item

                        Dim s_String As String
                        s_String = a_Sec(i_Item)
                        ' Any item containing "MM=" anywhere is replaced whole, so "MM=3" becomes
                        ' "MM= 07" for a month of "07"; a "YYYY=" item does not contain "MM=", so
                        ' the two checks never hit the same line.
                        If s_String.LastIndexOf("MM=") >= 0 Then s_String = "MM= " + Text_MM.Text
                        If s_String.LastIndexOf("YYYY=") >= 0 Then s_String = "YYYY= " + Text_YYYY.Text

                        s_cnf += " " + s_String + vbCrLf

                    Next

                Else

                    ' A section with an empty name gets no brackets, so an empty line is written
                    ' before its items.
                    If s_Section.Length > 0 Then s_Section = "[" + s_Section + "]"
                    s_cnf += s_Section + vbCrLf

                    a_Sec = a_Sect(i_Sect)(1)
                    intUb_Item = a_Sec.GetUpperBound(0)

                    For i_Item = 0 To intUb_Item
                        Dim s_String As String
                        s_String = a_Sec(i_Item)
                        s_cnf += " " + s_String + vbCrLf
                    Next

                End If

            Next

            Try
                System.IO.File.WriteAllText(s_Name_File, s_cnf, System.Text.Encoding.Default)
            Catch exErr As Exception
                MsgBox("Ошибка при записи в файл STAT_WIN.INI !!!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, s_Name_File)
            End Try

            ' STAT is updated even when the write fails, so the form and the INI file can then
            ' disagree.
            STAT.Text_MM.Text = Text_MM.Text
            STAT.Text_YYYY.Text = Text_YYYY.Text

        Else

            ' Only one message is shown: if the month is valid the year is reported, otherwise the
            ' month is reported, even when both are bad.
            If IsValidMonth(s_MM) Then
                MsgBox("Нечисловое значение года !!!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "ОШИБКА !!!")
            Else
                MsgBox("Нечисловое значение месяца !!!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "ОШИБКА !!!")
            End If

        End If

    End Sub

    ''' <summary>
    ''' "07" passes as 7, while "7.5", "0" and "13" fail.
    ''' </summary>
    Private Function IsValidMonth(ByVal s As String) As Boolean
        If Not IsNumeric(s) Then Return False
        Dim d As Double = CDbl(s)
        Return d = Math.Floor(d) AndAlso d >= 1 AndAlso d <= 12
    End Function

    Private Function IsValidYear(ByVal s As String) As Boolean
        ' The year must be exactly four characters after trimming, numeric, integral and not
        ' negative: "2024" passes, "24" fails on length, "12.5" fails on Floor and "-123" fails on
        ' the sign.
        If Not IsNumeric(s) OrElse s.Trim.Length <> 4 Then Return False
        Dim d As Double = CDbl(s)
        Return d = Math.Floor(d) AndAlso d >= 0
    End Function

    ''' <summary>
    ''' This only warns and refocuses on non-numeric text or more than two characters; it does not
    ''' set e.Cancel.
    ''' </summary>
    Private Sub Text_MM_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Text_MM.Validating

        If Not IsNumeric(Text_MM.Text) Then
            MsgBox("Нечисловое значение месяца !!!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "ОШИБКА !!!")
            Text_MM.Focus()
        Else
            If Text_MM.Text.Length > 2 Then
                MsgBox("Длина номера месяца больше 2 !!!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "ОШИБКА !!!")
                Text_MM.Focus()
            End If
        End If

    End Sub

    ''' <summary>
    ''' The year has the same check as the month, but with a limit of four characters.
    ''' </summary>
    Private Sub Text_YYYY_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Text_YYYY.Validating

        If Not IsNumeric(Text_YYYY.Text) Then
            MsgBox("Нечисловое значение года !!!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "ОШИБКА !!!")
            Text_YYYY.Focus()
        Else
            If Text_YYYY.Text.Length > 4 Then
                MsgBox("Длина года больше 4 !!!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "ОШИБКА !!!")
                Text_YYYY.Focus()
            End If
        End If

    End Sub
End Class
