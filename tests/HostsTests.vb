Imports WindowsApplication1

''' <summary>The mail (Outlook stand-in): a MAIL_ key enables Почта, and with MAIL_IN alone Проверить
''' почту saves the inbox attachments into IMPORT and moves the mails. The query pages (IE) and the
''' .DOC templates (Word) are tested with their jobs in CalcTests and ReportsTests.</summary>
Public Class HostsTests
    <Fact>
    Public Sub MailKeyEnablesMailAndInboxAttachmentsGoToImport()
        Dim dir = TestEnv.Prepare("hosts")
        Dim ini = Path.Combine(dir, "STAT_WIN.INI")
        File.WriteAllText(ini, File.ReadAllText(ini).Replace("MM=12", "MM=12" & vbCrLf & "MAIL_IN"))
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          Assert.True(main.Menu_Mail.Enabled)
                          TestEnv.OnShown("STAT_mail", Sub(f)
                                                           f.BeginInvoke(Sub()
                                                                             CType(f, STAT_mail).Button_Start.PerformClick()
                                                                             f.Close()
                                                                         End Sub)
                                                       End Sub)
                          main.Menu_Mail.PerformClick()
                          Dim saved = Directory.GetFiles(Path.Combine(dir, "IMPORT"), "1_001_2412 [*].TXT")
                          Assert.Single(saved)
                          Assert.Equal(File.ReadAllText(Path.Combine(dir, "DAT", "DAT_2412.001", "1.01")), File.ReadAllText(saved(0)))
                          Assert.Empty(Directory.GetDirectories(Path.Combine(dir, "MAIL", "INBOX")))
                          Assert.True(File.Exists(Path.Combine(dir, "MAIL", "DELETED", "1", "1_001_2412.TXT")))
                      End Sub)
    End Sub
End Class
