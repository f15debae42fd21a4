''' <summary>
''' Lets the user choose, from a checked list of regions, which regional data files get the values
''' shown in the main entry grid. On load it fills a_RR through VV_A_RR and lists every STAT.g_A_Reg
''' entry as checked. The button handler pairs grid column i with list item and region i, creates a
''' zero-filled file for any checked region whose file is missing, then reads it and has Mod_DD
''' write that column into each line. The form closes only if every write succeeded.
''' </summary>
Public Class Form_CheckList
    Private a_RR() = Nothing
    Private Sub Form_CheckList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i_0, s_Reg, s_FFF As Integer
        Dim s, s_C, s_1, s_0 As String
        Dim s_Reg_Form As String = ""

        s_0 = F_Str(Form_vv_1_gr.Combo_FFF.Text, "-", s_Reg_Form).ToString.Trim
        VV_A_RR(a_RR, STAT.g_A_Form, s_0, Form_vv_1_gr.s_BasePer)

        '  Cмотрим сколько строк в таблице

        Checked_List.Items.Clear()
        ' List item i mirrors region i of STAT.g_A_Reg, so the button handler can read check state
        ' by the same index.
        For i_0 = 0 To STAT.g_A_Reg.GetUpperBound(0)
            Checked_List.Items.Add(STAT.g_A_Reg(i_0)(1))
            Checked_List.SetItemCheckState(i_0, CheckState.Checked)
        Next
    End Sub

    ''' <summary>
    ''' aa holds the file's lines; each grid row i writes its column-i_Reg value into
    ''' space-separated field i_NN of the line A_Scan_Near_ finds for the key "i+1 ", then all lines
    ''' are rewritten. Returns True only on write failure.
    ''' </summary>
    Private Function Mod_DD(ByVal s_File As String, ByVal aa() As String, ByVal i_NN As Integer, i_Reg As Integer) As Boolean
        Dim b As Boolean = False
        Dim i, i_Max, j, j_Max, Len_0, Len_0_S, i_0, Len_M, N_Near As Integer
        Dim i_Reg_ As Integer = 0
        Dim s, sa, sr, s_RR, s_Name As String
        Dim s_Month As String = ""
        Dim sa_Val_S() As String = Nothing


        s_Name = ""
        s = ""
        sa = ""
        sr = ""
        s_RR = ""
        sa_Val_S = Nothing

        With Form_vv_1_gr.Data_Grid
            For i = 0 To .Rows.Count - 1
                s_RR = .Rows(i).Cells(i_Reg).Value
                ' Empty or non-numeric cells are stored as 0, so every field stays a number.
                If Not IsNumeric(s_RR) Then s_RR = "0"
                sr = i + 1
                N_Near = A_Scan_Near_(aa, sr & " ")
                If N_Near > 0 Then

                    sr = aa(N_Near)
                    sa_Val_S = sr.Split(" ")
                    ' Example: "3 0 0 0" with i_NN = 2 and cell 15 becomes "3 0 15 0"; an i_NN
                    ' past the last field leaves the line unchanged.
                    If i_NN <= sa_Val_S.Length - 1 Then
                        sa_Val_S(i_NN) = s_RR
                        sr = sa_Val_S(0)
                        For i_0 = 1 To sa_Val_S.Length - 1
                            sr = sr & " " & sa_Val_S(i_0)
                        Next i_0
                        aa(N_Near) = sr
                    End If

                End If
            Next

        End With

        '  Надо записать строку 
        sr = ""
        ' Every line, the last included, ends with CrLf.
        For i = 0 To aa.Length - 1
            sr = sr & aa(i) & vbCrLf
        Next

        Try
            IO.File.WriteAllText(s_File, sr, System.Text.Encoding.Default)
        Catch ex As Exception
            s_Name = ex.Message
            MsgBox(s_File & vbCrLf & vbCrLf & s_Name, MsgBoxStyle.Critical, "Ошибка при записи данных !!!")
            b = True
        End Try

        Return b
    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim a_Reg() As Integer
        Dim s_File() As String
        Dim i_0, i_Reg, Kol_Reg, Gr As Integer
        Dim b As Boolean = False
        Dim i_Reg_ As Integer = 0
        Dim s, s_FFF, sr, s_RR, s_MM, s_YY, s_1 As String
        Dim sr_File, A_Val_S As String
        Dim v_Reg As DataGridViewRow
        Dim s_C As String = ""
        Dim b_Err As Boolean = False

        ' CInt throws if these boxes are not numeric.
        Kol_Reg = CInt(Form_vv_1_gr.Text_RR.Text)
        i_0 = 0
        Gr = CInt(Form_vv_1_gr.Text_GR.Text)
        s_FFF = F_Str(Form_vv_1_gr.Combo_FFF.Text, "-", s_C).ToString.Trim
        s_RR = STAT.g_A_Reg(i_Reg_)(0)
        s_YY = STAT.Text_YYYY.Text
        s_1 = s_YY.Substring(2, 2)
        s_MM = N_Char(STAT.Text_MM.Text)
        sr_File = STAT.g_Dir_Dat & "\DAT_" & s_1 & s_MM & "." & s_FFF & "\" & s_RR & "." & N_Char(Kol_Reg)

        A_Val_S = ""
        s_File = Nothing
        v_Reg = Nothing
        ' Entry Kol_Reg - 1 of a_RR gives the day and interval counts used to build a missing
        ' file.
        a_Reg = a_RR(CInt(Form_vv_1_gr.Text_RR.Text) - 1)

        '  Заполняем прогрессбар
        Form_vv_1_gr.Progress_Bar.Minimum = 0
        Form_vv_1_gr.Progress_Bar.Maximum = Form_vv_1_gr.Data_Grid.ColumnCount

        ' Column order must match STAT.g_A_Reg, since column i_Reg is written to the file of
        ' region i_Reg.
        For i_Reg = 0 To Form_vv_1_gr.Data_Grid.ColumnCount - 1
            Form_vv_1_gr.Progress_Bar.Value = i_Reg
            If Checked_List.GetItemCheckState(i_Reg) = CheckState.Checked Then
                s_RR = STAT.g_A_Reg(i_Reg)(0)
                sr_File = STAT.g_Dir_Dat & "\DAT_" & s_1 & s_MM & "." & s_FFF & "\" & s_RR & "." & N_Char(Kol_Reg)
                b = False
                ' b is True only if creating the missing file failed, which skips this region.
                If Not IO.File.Exists(sr_File) Then b = Write_0(a_Reg, sr_File, s_FFF, N_Char(Kol_Reg), s_1, s_MM, s_RR)
                If b = False Then
                    A_Val_S = IO.File.ReadAllText(sr_File, System.Text.Encoding.Default)
                    If A_Val_S.Length > 0 Then
                        A_Val_S = A_Val_S & vbCrLf
                        Del_All(A_Val_S)
                        s_File = Nothing
                        Txt_Split(s_File, A_Val_S, vbCrLf)
                        If s_File.Length > 0 Then
                            ' A failed write sets b_Err, but the loop still goes on to the
                            ' remaining regions.
                            If Mod_DD(sr_File, s_File, Gr, i_Reg) Then b_Err = True
                        End If
                    End If
                End If
            End If
        Next i_Reg
        Form_vv_1_gr.Progress_Bar.Value = 0

        ' After any failure the form stays open.
        If Not b_Err Then Me.Close()


    End Sub

    ''' <summary>
    ''' With a_RRR(1) = 2 and a_RRR(2) = 3 the rows after the two header lines are "1 0 0 0" and "2
    ''' 0 0 0". Returns True if the write fails.
    ''' </summary>
    Private Function Write_0(ByVal a_RRR() As Integer, ByVal s_File As String, ByVal s_FFF As String, ByVal s_RR As String, ByVal s_YY As String, ByVal s_MM As String, ByVal s_Cod As String) As Boolean
        Dim b As Boolean = False
        Dim i_Dey_All As Integer = a_RRR(1)
        Dim Interv As Integer = a_RRR(2)
        Dim i_0, j_0 As Integer
        Dim s_Head_Mass, s_Full_Row, s_No_Zero, s_Err As String

        ' The status line comes first, as STAT_VVOD writes it, so STAT_VV shows "?" for the new file.
        s_Head_Mass = "PR_? " & vbCrLf & "! 0000 " & s_FFF & " " & s_RR & " " & s_YY & " " & s_MM & " " & s_Cod & vbCrLf
        s_Full_Row = ""
        For i_0 = 1 To i_Dey_All
            s_Full_Row = i_0
            For j_0 = 1 To Interv
                s_Full_Row = s_Full_Row & " " & "0"
            Next j_0
            s_Head_Mass = s_Head_Mass & s_Full_Row & vbCrLf
        Next

        Try
            IO.File.WriteAllText(s_File, s_Head_Mass, System.Text.Encoding.Default)
        Catch ex As Exception
            MsgBox(s_File & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Ошибка при записи нулевых данных !!!")
            b = True
        End Try
        Return b
    End Function

    ''' <summary>
    ''' Returns False in every case.
    ''' </summary>
    Private Function F_() As Boolean
        Dim b As Boolean = False
        Return b
    End Function
End Class
