Imports WindowsApplication1

''' <summary>The jobs that end in a host program: a query result shown as a page or written into
''' a .DOC template (Word), a form's report written into its .DOC template, and the mail (Outlook).</summary>
Public Class HostsTests
    <Fact>
    Public Sub QueryResultIsWrittenIntoItsDocTemplateOrShownAsAPage()
        Dim dir = TestEnv.Prepare("hosts")
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          Dim root As TreeNode = main.Tree_View.Nodes(0)
                          root.Expand()
                          main.Tree_View.SelectedNode = root.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "Итоги")
                          STAT_Calc.Pasp_Calc(main.Tree_View.SelectedNode.Text)
                          Dim doc = TestEnv.ReadText(Path.Combine(dir, "EXPORT", "Итоги.DOC"))
                          Assert.StartsWith("Итоги за декабрь 2024" & vbCrLf & "Код" & vbTab & "Показатель 1" & vbTab & "Показатель 2" & vbCrLf &
                                            "Центральный район" & vbTab & "110" & vbTab & "55" & vbCrLf &
                                            "Северный район" & vbTab & "120" & vbTab & "55" & vbCrLf, doc)
                          Assert.EndsWith(vbCrLf & "Конец" & vbCrLf, doc)
                          Assert.DoesNotContain("1\1\", doc)
                          Assert.Contains("1\1\0", TestEnv.ReadText(Path.Combine(dir, "PASP", "Итоги.DOC")))

                          File.Delete(Path.Combine(dir, "PASP", "Итоги.DOC"))
                          STAT_Calc.Pasp_Calc(main.Tree_View.SelectedNode.Text)
                          Assert.Equal(".\EXPORT\1.HTM", Stubs.InternetExplorer.LastPage)
                          Assert.Contains(">120<", TestEnv.ReadText(Path.Combine(dir, "EXPORT", "1.HTM")).Replace(" ", ""))
                          Assert.Empty(TestEnv.Messages)
                      End Sub)
    End Sub

    <Fact>
    Public Sub UnitReportIsWrittenIntoTheFormDocTemplate()
        Dim dir = TestEnv.Prepare("hosts")
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          TestEnv.OnShown("STAT_Otchet", Sub(f)
                                                             f.BeginInvoke(Sub()
                                                                               Dim o = CType(f, STAT_Otchet)
                                                                               o.Tree_View.SelectedNode = o.Tree_View.Nodes(0).Nodes(0)
                                                                               o.Tree_View.SelectedNode = o.Tree_View.SelectedNode.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "Северный район")
                                                                               o.F_Otchet(o.Tree_View.SelectedNode.Tag)
                                                                               f.Close()
                                                                           End Sub)
                                                         End Sub)
                          main.Menu_Otch.PerformClick()
                          Assert.Equal("Форма 001 за декабрь 2024" & vbCrLf &
                                       "Раздел 1, строка 1, графа 1:120" & vbCrLf &
                                       "Раздел 1, строка 3, графа 2:8" & vbCrLf &
                                       "Раздел 2, строка 2, графа 2:7" & vbCrLf,
                                       TestEnv.ReadText(Path.Combine(dir, "EXPORT", "2_001_2412.DOC")))
                      End Sub)
    End Sub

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
