''' <summary>
''' Lets the user pick a classifier folder under the configured SHIF directory and shows that
''' folder's region list in a grid. On load, the form lists subfolders whose names are two numeric
''' parts joined by an underscore and fills the combo box with them. Choosing an entry, including
''' the automatic first choice, reads that folder's SHIF.TXT, and Data_Grid_LOAD checks each row's
''' code against SHIF.COD in the same folder. While a folder is loaded its path is kept in the
''' shared STAT.Dir_Shif_OLD, and it is cleared when the form closes.
''' </summary>
Public Class Form_OLD_Классификатор
    Private Sub Form_OLD_Классификатор_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Clears the folder recorded by Combo_Box_TextChanged so that no stale selection remains
        ' once the form is gone.
        STAT.Dir_Shif_OLD = ""
    End Sub

    Private Sub Form_OLD_Классификатор_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim B_Error As Boolean = False

        Dim i As Integer = 0
        Dim A_Dir() As String
        Dim s_Dir_GOD As String = F_Dir(STAT.g_A_CNF, "SHIF").Trim
        Dim God As String = ""
        Dim s_Dir_MES As String = ""

        ' The wildcard only pre-filters names shaped like 1234_05; the numeric check below drops
        ' names such as abcd_xy that still fit the pattern.
        A_Dir = System.IO.Directory.GetDirectories(s_Dir_GOD, "????_??")
        If A_Dir.Length > 0 Then
            ' Sorting sets the combo box order, and so which folder is selected by default.
            Array.Sort(A_Dir)
            For i = 0 To A_Dir.Length - 1
                ' Only the last path segment is kept, and either slash counts as a separator.
                ' F_Str is given the underscore and returns the first part, placing the second in
                ' s_Dir_MES.
                God = A_Dir(i).Substring(A_Dir(i).LastIndexOfAny("\/".ToCharArray) + 1)
                God = F_Str(God, "_", s_Dir_MES)
                If IsNumeric(God) And IsNumeric(s_Dir_MES) Then
                    Combo_Box.Items.Add(God & "_" & s_Dir_MES)
                End If
            Next
        End If
        If Combo_Box.Items.Count = 0 Then
            Data_Grid.Visible = False
        Else
            ' Assigning Text raises Combo_Box_TextChanged, which loads the first folder's grid
            ' without any user action.
            Combo_Box.Text = Combo_Box.Items(0)
        End If

    End Sub

    Private Sub Combo_Box_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Combo_Box.TextChanged
        Dim B_Error As Boolean = False
        Dim S_God As String = Combo_Box.Text.Trim
        Dim s_Dir_shif As String = ""
        Dim s_Dir_MES As String = ""
        Dim s_File_Shif As String = ""
        Dim A_Reg() As Object = Nothing
        Dim A_File() As String = Nothing
        ' Text is accepted only in the exact seven-character form, e.g. 1234_05, with the
        ' underscore at index 4; any other text just hides the grid.
        If S_God.Length = 7 And S_God.IndexOf("_") = 4 Then
            S_God = F_Str(S_God, "_", s_Dir_MES)
            If IsNumeric(S_God) And IsNumeric(s_Dir_MES) Then
                s_Dir_shif = F_Dir(STAT.g_A_CNF, "SHIF").Trim & "\" & S_God & "_" & s_Dir_MES
                s_File_Shif = s_Dir_shif & "\" & "SHIF.TXT"
                If System.IO.File.Exists(s_File_Shif) Then
                    ' F_A_Reg fills A_Reg from SHIF.TXT and returns True on failure. In that case
                    ' the grid is hidden and the recorded folder is left unchanged.
                    B_Error = F_A_Reg(A_Reg, s_File_Shif)
                    If B_Error Then
                        Data_Grid.Visible = False
                    Else
                        ' The caption is set to this SHIF.TXT path and the grid loads at once.
                        Me.Text = s_File_Shif
                        If Me.Text = s_File_Shif Then
                            Data_Grid.Visible = True
                            ' The folder is recorded only after its SHIF.TXT has been read without
                            ' error.
                            STAT.Dir_Shif_OLD = s_Dir_shif
                            A_File = System.IO.Directory.GetFiles(s_Dir_shif, "SUMM*.TXT")
                            ' The summation button is enabled only when a SUMM*.TXT file exists in
                            ' the folder.
                            If A_File.Length = 0 Then
                                Button1.Enabled = False
                            Else
                                Button1.Enabled = True
                            End If
                            Data_Grid_LOAD(s_Dir_shif, A_Reg)
                        Else
                            Me.Text = s_File_Shif
                            Data_Grid.Visible = False
                        End If
                    End If
                Else
                    ' The missing file's full path is shown as the message text.
                    MsgBox(s_File_Shif, MsgBoxStyle.Critical, "НЕТ ФАЙЛА !!!")
                    Data_Grid.Visible = False
                End If
            End If
        Else
            Data_Grid.Visible = False
        End If
    End Sub
    Private Function Data_Grid_LOAD(ByVal s_Dir As String, ByVal a_Reg As Object()) As Boolean
        Dim B_Error As Boolean = False

        Dim zz, N_Reg As Integer
        Dim S_File_COD As String
        Dim s_Cod As String = ""
        Dim s_Key As String = ""
        Dim s_Name_Reg As String = ""
        Dim s_Name_Reg_COD As String = ""
        Dim A_COD() As String = Nothing
        Dim A_Cod_Reg() As String = Nothing
        N_Reg = -1
        S_File_COD = s_Dir & "\SHIF.COD"
        ' A_Cod_Reg can stay Nothing; rows then show their raw codes with no colouring.
        STAT_Calc.F_a_OLD_COD(A_Cod_Reg, S_File_COD)

        'Заполняем DataGrid наименованиями
        Data_Grid.Rows.Clear()
        For zz = 0 To a_Reg.GetUpperBound(0)
            Data_Grid.Rows.Add()
            s_Cod = a_Reg(zz)(0)

            If Not IsNothing(A_Cod_Reg) Then
                ' The key is the code followed by a space, the same separator F_Str splits the
                ' found entry on below.
                N_Reg = STAT_Cod.A_Scan_Near(A_Cod_Reg, s_Cod & " ")
                'Определяем Код региона есть в COD регионов
                If N_Reg >= 0 Then
                    s_Name_Reg_COD = STAT_Cod.F_Str(A_Cod_Reg(N_Reg), " ", s_Name_Reg)
                    'Если не тождественны наименования дорог
                    If s_Name_Reg_COD = s_Name_Reg Then
                        s_Cod = s_Name_Reg_COD
                    Else
                        ' When the names differ, both are shown, e.g. "Name (Other)", and because
                        ' s_Cod no longer equals s_Name_Reg_COD, the row is coloured red below.
                        s_Cod = s_Name_Reg_COD & " " & "(" & s_Name_Reg & ")"
                    End If
                End If
            End If

            Data_Grid.Rows(zz).Cells(0).Value = s_Cod

            If N_Reg >= 0 Then

                ' Green marks a code whose two names agree, red marks a disagreement, and gray
                ' (below) marks a code that SHIF.COD does not contain.
                If s_Cod = s_Name_Reg_COD Then
                    Data_Grid.Rows(zz).Cells(0).Style.ForeColor = Color.White
                    Data_Grid.Rows(zz).Cells(0).Style.BackColor = Color.Green
                    Data_Grid.Rows(zz).Cells(1).Style.ForeColor = Color.White
                    Data_Grid.Rows(zz).Cells(1).Style.BackColor = Color.Green
                Else
                    Data_Grid.Rows(zz).Cells(0).Style.ForeColor = Color.Red
                    Data_Grid.Rows(zz).Cells(1).Style.ForeColor = Color.Red
                End If
            ElseIf Not IsNothing(A_Cod_Reg) Then
                Data_Grid.Rows(zz).Cells(0).Style.ForeColor = Color.White
                Data_Grid.Rows(zz).Cells(0).Style.BackColor = Color.Gray
            End If
            ' Column 1 takes the second element of the SHIF.TXT record unchanged.
            Data_Grid.Rows(zz).Cells(1).Value = a_Reg(zz)(1)
        Next

        Return B_Error
    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Opens STAT_Alg modally, so this form waits until that dialog closes.
        STAT_Alg.ShowDialog()
    End Sub

    Private Function F_() As Boolean
        Dim B_Error As Boolean = False
        Return B_Error
    End Function
End Class
