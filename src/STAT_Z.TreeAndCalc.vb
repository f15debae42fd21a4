' Shows the forms available for the selected month as tree nodes with one child per section, and
' starts the calculation of a passport written as 1.PSP after deleting the 1.XLS named from that
' path.
Partial Public Class STAT_Z
    Private Function F_Tree_FFF(ByRef a_menu() As Object) As Boolean
        Dim aa() As Object
        Dim s As String
        Dim ii As Integer
        If IsNothing(a_menu) Then Exit Function
        For i As Integer = 0 To a_menu.GetUpperBound(0)
            s = a_menu(i)(0)
            Dim Node As TreeNode = Tree_View.Nodes.Add( _
            s & " ( настройки для формы : " & a_menu(i)(1) & " ) - " & a_menu(i)(3))
            Node.Tag = s
            aa = a_menu(i)(2)
            ' Children are tagged with code plus section number, e.g. "0012", which
            ' Tree_View_NodeMouseDoubleClick splits after the third character; the label pads the
            ' number to two characters.
            For j As Integer = 1 To (aa.GetUpperBound(0) + 1)
                Dim new_node As New System.Windows.Forms.TreeNode()
                Dim ss As String = " " & j
                ss = ss.Substring(ss.Length - 2, 2)
                new_node.Text = "Раздел " & ss
                new_node.Tag = s & j
                Node.Nodes.Add(new_node)
            Next
        Next
        Tree_View.Sort()


    End Function


    Public Function Calc_Pasp(ByRef a_Form() As Object, ByRef a_Cnf() As Object, _
    ByVal s_File As String, ByVal s_YYYY As String, ByVal s_MM As String) As Boolean
        Dim b As Boolean = False
        Dim ss As String
        Dim s_Path As String = ""
        ss = F_Str(s_File, "\1.PSP", s_Path) & "\1.XLS"
        If IO.File.Exists(ss) Then
            Try
                ' A failed delete returns True before any calculation runs.
                IO.File.Delete(ss)
            Catch ex As Exception
                MsgBox(ss, MsgBoxStyle.Critical, "Ошибка при удалении файла  !!!")
                Calc_Pasp = True
                Exit Function
            End Try
        End If

        Calc_Pasp = STAT_Calc.Calc(b, s_File, g_a_Cnf, g_a_Form, g_A_Reg)
    End Function
End Class
