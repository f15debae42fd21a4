Imports WindowsApplication1

''' <summary>Почта, Проверить почту (STAT_mail) on tests/data/mail: two inbox mails, unit 1's report
''' as 1_001_2412.TXT from center@, units 2 and 3 as 2.001 and 3_001.txt from north@ (their period
''' read from the "!" line), and a LOG rule of section 01 (SUMM_S) that unit 3 breaks.</summary>
Public Class MailTests
    ''' <summary>Adds the keys to [STAT_WIN], starts STAT and clicks Старт in Проверить почту; returns
    ''' the texts of its tree (mails and their files).</summary>
    Private Shared Function CheckMail(dir As String, keys As String) As List(Of String)
        Dim ini = Path.Combine(dir, "STAT_WIN.INI")
        File.WriteAllText(ini, File.ReadAllText(ini).Replace("[STAT_WIN]", "[STAT_WIN]" & vbCrLf & keys))
        Dim texts As New List(Of String)
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          TestCalls.WhenShown("STAT_mail", Sub(f)
                                                               Dim m = CType(f, STAT_mail)
                                                               m.Button_Start.PerformClick()
                                                               For Each n As TreeNode In m.Tree_View.Nodes
                                                                   texts.Add(n.Text)
                                                                   texts.AddRange(n.Nodes.Cast(Of TreeNode)().Select(Function(c) c.Text))
                                                               Next
                                                           End Sub)
                          main.Menu_Mail.PerformClick()
                      End Sub)
        If TestCalls.Failure IsNot Nothing Then Throw New Exception(TestCalls.Failure.Message & " | " & String.Join(" | ", TestEnv.Messages), TestCalls.Failure)
        Return texts
    End Function

    <Fact>
    Public Sub InboxReportsAreSavedLoadedAndTheirMailsMoved()
        Dim dir = TestEnv.Prepare("mail")
        Dim texts = CheckMail(dir, "MAIL_IN" & vbCrLf & "MAIL_OUT")
        Dim dat = Path.Combine(dir, "DAT", "DAT_2412.001")
        Assert.Equal("PR_++" & vbCrLf & "! 0000 001 01 24 12 1" & vbCrLf & "1 10 20 30" & vbCrLf & "2 1 2 3" & vbCrLf & "3 11 22 33" & vbCrLf, TestEnv.ReadText(Path.Combine(dat, "1.01")))
        Assert.StartsWith("PR_++" & vbCrLf & "! 0000 001 01 24 12 2", TestEnv.ReadText(Path.Combine(dat, "2.01")))
        Assert.StartsWith("PR_??" & vbCrLf & "! 0000 001 01 24 12 3", TestEnv.ReadText(Path.Combine(dat, "3.01")))
        Assert.StartsWith("PR_??" & vbCrLf & "! 0000 001 02 24 12 3" & vbCrLf & "1 6 7", TestEnv.ReadText(Path.Combine(dat, "3.02")))
        ' Saved under the standard names (the timestamp is dropped when archived) and archived.
        Assert.Empty(Directory.GetFiles(Path.Combine(dir, "IMPORT")))
        Assert.Equal({"1_001_2412.TXT", "2_001_2412.TXT", "3_001_2412.TXT"},
                     Directory.GetFiles(Path.Combine(dir, "IMPORT", "ARCHIVE", "2412", "001")).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        Assert.Contains(texts, Function(t) t.StartsWith("перемещен в архив - 2.001 - cкопирован как 2_001_2412 ["))
        ' Both mails moved to deleted items; unit 3's protocol mailed back to its sender.
        Assert.Empty(Directory.GetDirectories(Path.Combine(dir, "MAIL", "INBOX")))
        Assert.True(File.Exists(Path.Combine(dir, "MAIL", "DELETED", "2", "3_001.txt")))
        Assert.True(File.Exists(Path.Combine(dir, "MAIL", "DELETED", "1", "1_001_2412.TXT")))
        Dim sent = TestEnv.ReadText(Path.Combine(Directory.GetDirectories(Path.Combine(dir, "MAIL", "SENT")).Single(), "MAIL.TXT"))
        Assert.StartsWith("Subject: 3_001_2412 - протокол ошибок" & vbCrLf & "To: north@example.org" & vbCrLf, sent)
        Assert.Contains("6 <> 9", sent)
        Assert.Empty(TestEnv.Messages)
    End Sub

    <Fact>
    Public Sub ReportsOfAnotherPeriodAreSavedButNotLoaded()
        ' The window is on May 2024 (MM=5): a name without period takes it (as 2405), while the
        ' reports whose "!" line says 24 12 are rejected; the mail is moved all the same.
        Dim dir = TestEnv.Prepare("mail")
        Directory.Delete(Path.Combine(dir, "MAIL", "INBOX", "1"), True)
        File.WriteAllText(Path.Combine(dir, "MAIL", "INBOX", "2", "1_001.rar"), "RAR")
        File.WriteAllText(Path.Combine(dir, "MAIL", "INBOX", "2", "4_001.txt"), "Добрый день!" & vbCrLf)
        Dim ini = Path.Combine(dir, "STAT_WIN.INI")
        File.WriteAllText(ini, File.ReadAllText(ini).Replace("MM=12", "MM=5"))
        Dim texts = CheckMail(dir, "MAIL_IN" & vbCrLf & "MAIL_LOAD" & vbCrLf & "SUPER_LOG")
        Assert.Contains(texts, Function(t) t.StartsWith("ОШИБКА !!! Недопустимое значение даты !!! 3_001.TXT - cкопирован как 3_001_2412 ["))
        ' A letter whose "!" line is no header takes the window's period, as a name without one.
        Assert.Contains(texts, Function(t) t.StartsWith("ОШИБКА !!! Недопустимое значение кода региона !!! 4_001.TXT - cкопирован как 4_001_2405 ["))
        Assert.Equal(2, Directory.GetFiles(Path.Combine(dir, "IMPORT"), "?_001_2412 [*].TXT").Length)
        Assert.False(Directory.Exists(Path.Combine(dir, "DAT", "DAT_2412.001")))
        Assert.True(File.Exists(Path.Combine(dir, "IMPORT", "ARCHIVE", "2405", "001", "1_001_2405.RAR")))
        Assert.True(Directory.Exists(Path.Combine(dir, "MAIL", "DELETED", "2")))
        ' Nothing loaded: the summary protocol is empty.
        Assert.Equal({"OK !!!: НЕТ ОШИБОК !!!"}, TestEnv.Messages)
    End Sub

    ''' <summary>Outlook gone after the start: Старт stays disabled.</summary>
    <Fact>
    Public Sub OutlookGoneAfterStartLeavesStartDisabled()
        Dim ini = Path.Combine(TestEnv.Prepare("mail"), "STAT_WIN.INI")
        File.WriteAllText(ini, File.ReadAllText(ini).Replace("[STAT_WIN]", "[STAT_WIN]" & vbCrLf & "MAIL_IN"))
        Dim enabled = True
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          main.g_Mail = Nothing
                          TestCalls.WhenShown("STAT_mail", Sub(f) Return)
                          main.Menu_Mail.PerformClick()
                          enabled = WindowsApplication1.My.MyProject.Forms.STAT_mail.Button_Start.Enabled
                      End Sub)
        Assert.False(enabled)
        Assert.Contains(TestEnv.Messages, Function(m) m.EndsWith("Ошибка при запуске MS Outlook"))
    End Sub
End Class
