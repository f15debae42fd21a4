Imports WindowsApplication1

Public Class StartTests
    <Fact>
    Public Sub MainWindowLoadsShippedConfiguration()
        ' Prepare is called without a data set, so the values asserted below come from the
        ' configuration copied out of config/.
        TestEnv.Prepare()
        TestEnv.RunUi(Sub()
                          ' StartStat shows the default STAT instance and pumps messages once, so
                          ' STAT_Load has already run when the asserts read the fields.
                          Dim main = TestEnv.StartStat()
                          Assert.Equal("12", main.Text_MM.Text)
                          Assert.Equal("2024", main.Text_YYYY.Text)
                          Assert.True(main.Text_MM.Enabled)
                          Assert.Equal(5, main.g_A_Reg.Length)
                          Assert.Equal("001", main.g_A_Form(0)(main.i_FORM_COD))
                          ' CType fails the test if the row entry of the first form is not an
                          ' Object() array; the array must hold exactly two entries.
                          Assert.Equal(2, CType(main.g_A_Form(0)(main.i_FORM_RR), Object()).Length)
                          Assert.Equal(" >> .\PASP", main.Tree_View.Nodes(0).Text)
                          Assert.Contains(main.Tree_View.Nodes(0).Nodes.Cast(Of TreeNode)(), Function(n) n.Text = "Численность")
                          Assert.NotNull(main.g_Excel)
                      End Sub)
    End Sub

    <Fact>
    Public Sub MissingUnitListStopsTheStart()
        Dim dir = TestEnv.Prepare()
        ' Only the temporary copy loses SHIF.TXT; the repository's config/ stays whole for the
        ' other tests.
        File.Delete(Path.Combine(dir, "SHIF", "SHIF.TXT"))
        TestEnv.RunUi(Sub()
                          Dim main = TestEnv.StartStat()
                          Assert.False(main.Text_MM.Enabled)
                          Assert.False(main.Text_YYYY.Enabled)
                          ' The RunUi timer closes the message box and records its title and text
                          ' in Messages, so the load reaches this check instead of waiting on the
                          ' box.
                          Assert.Contains(TestEnv.Messages, Function(m) m.Contains("Классификатор регионов не сформирован"))
                      End Sub)
    End Sub
End Class
