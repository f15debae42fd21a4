''' <summary>
''' Edits subset lists drawn from a master list. SHIF.TXT in the configured SHIF directory fills
''' Data_SHIF, and every other SHIF*.TXT file there is a subset whose middle part is offered in
''' Combo_Box. Choosing a subset loads it into Data_Grid and inverts the colours of the master rows
''' it contains. Row-header double-clicks, or column-0 checks followed by mnu_Перенести, move
''' entries between the two grids. mnu_Сохранить.Enabled doubles as the unsaved-changes flag: edits
''' set it, a successful save clears it, and closing, switching subsets or creating one is refused
''' while it is set. The caption holds the path that mnu_Сохранить writes to.
''' </summary>
Public Class Form_Классификатор

    ''' <summary>
    ''' Filled in Load with one F_A_Reg_ call per master line. Its upper bound bounds the
    ''' colour-reset loops, and the index A_Scan returns on it is used directly as a Data_SHIF row
    ''' index, so its order must follow the grid's rows.
    ''' </summary>
    Private a_Reg() = Nothing

    Private Sub Form_Классификатор_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The warning shows the caption, which is the path of the subset being edited, and setting
        ' e.Cancel keeps the form open.
        If mnu_Сохранить.Enabled Then
            MsgBox(Me.Text, MsgBoxStyle.Critical, "НЕ СОХРАНЕНО !!!")
            e.Cancel = True
        End If
    End Sub

    Private Sub Form_Классификатор_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer = 0
        Dim j As Integer = 0

        Dim sValue As String = ""
        Dim sIni As String = ""
        Dim sS As String = ""
        Dim sN As String = ""
        Dim sDirs As String = ""
        Dim sFilePath As String = ""
        Dim aFiles() As String

        sDirs = F_Dir(STAT.g_A_CNF, "SHIF")
        sFilePath = sDirs & "\SHIF.TXT"
        ' The pattern also matches the master SHIF.TXT itself.
        aFiles = System.IO.Directory.GetFiles(sDirs, "SHIF*.TXT")

        mnu_Перенести.Enabled = False
        mnu_Сохранить.Enabled = False

        Data_Grid.Rows.Clear()

        ' The master list is filled whenever a SHIF*.TXT file exists. Index 0 after sorting, the
        ' master file, is never offered in the combo.
        If aFiles.Length > 0 Then
            Array.Sort(aFiles)
            ' For example, with SHIF.TXT, SHIFA.TXT and SHIFB.TXT sorted in that order, the loop
            ' handles only SHIFA and SHIFB.
            For i = 1 To aFiles.Length - 1
                sValue = aFiles(i).ToUpper
                ' The substring starts at the last separator, so C:\cfg\SHIFA.TXT becomes
                ' \SHIFA.TXT. Upper-casing lets "SHIF" be found whatever case the file name has.
                sValue = sValue.Substring(sValue.LastIndexOfAny("\/".ToCharArray))
                F_Str(sValue, "SHIF", sValue)
                sValue = F_Str(sValue, ".", sIni)
                ' Each combo entry must be the text between "SHIF" and the extension, because
                ' Combo_Box_TextChanged rebuilds the path as SHIF<entry>.TXT.
                If sValue.Length > 0 Then
                    Combo_Box.Items.Add(sValue)
                End If
            Next

            sFilePath = F_Dir(STAT.g_A_CNF, "SHIF") & "\SHIF.TXT"
            ' The text is trimmed, upper-cased and given a trailing CRLF, so the last line ends
            ' with the same delimiter that Txt_Split splits on.
            sValue = System.IO.File.ReadAllText(sFilePath, System.Text.Encoding.Default).Trim.ToUpper & vbCrLf
            sValue = Del_All(sValue)
            ' aFiles is reused as the output array for the master lines.
            aFiles = Nothing
            Txt_Split(aFiles, sValue, vbCrLf)
            For i = 0 To aFiles.Length - 1
                sValue = aFiles(i)
                F_A_Reg_(a_Reg, sValue)
                sS = F_Str(sValue, " ", sN)
                sS = sS.Trim
                ' A line whose first value trims to empty adds no row. j counts only the rows
                ' added, so it addresses the row just added.
                If sS.Length > 0 Then
                    Data_SHIF.Rows.Add()
                    Data_SHIF.Rows(j).Cells(1).Value = sS
                    Data_SHIF.Rows(j).Cells(2).Value = sN
                    j = j + 1
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Appends the double-clicked master entry to the open subset, but only while a subset is
    ''' shown.
    ''' </summary>
    Private Sub Data_SHIF_RowHeaderMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles Data_SHIF.RowHeaderMouseDoubleClick
        Dim i As Integer = 0
        ' Rows(j - 1) is the row just added, which implies Count includes the new-entry row that
        ' Rows.Add inserts in front of. For example, with three entries plus that row, j is 4, the
        ' entry lands at index 3 and is numbered N_Char(4).
        Dim j As Integer = Data_Grid.Rows.Count
        Dim k As Integer = e.RowIndex
        Dim sS As String = CStr(Data_SHIF.Rows(k).Cells(1).Value)
        Dim sN As String = CStr(Data_SHIF.Rows(k).Cells(2).Value)
        If Data_Grid.Visible Then
            Data_Grid.Rows.Add()
            Data_Grid.Rows(j - 1).Cells(1).Value = N_Char(j)
            Data_Grid.Rows(j - 1).Cells(2).Value = sS
            Data_Grid.Rows(j - 1).Cells(3).Value = sN
            For i = 0 To Data_SHIF.Rows(k).Cells.Count - 1
                ' Inverted colours mark master rows that are in the subset. The removal paths set
                ' them back to black on white.
                Data_SHIF.Rows(k).Cells(i).Style.ForeColor = Drawing.Color.White
                Data_SHIF.Rows(k).Cells(i).Style.BackColor = Drawing.Color.Black
            Next
            mnu_Сохранить.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Removes a subset entry and restores the colours of its master row.
    ''' </summary>
    Private Sub Data_Grid_RowHeaderMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles Data_Grid.RowHeaderMouseDoubleClick
        Dim ix As Integer
        Dim k As Integer = e.RowIndex
        Dim i As Integer = 0
        ' The row for a new entry holds nothing to remove.
        If Data_Grid.Rows(k).IsNewRow Then Exit Sub
        Dim sS As String = CStr(Data_Grid.Rows(k).Cells(2).Value)
        ' A negative result means the entry has no master row, which is the case
        ' Combo_Box_TextChanged colours red, so no colours are reset.
        ix = A_Scan(a_Reg, sS)
        Dim sN As String = CStr(Data_Grid.Rows(k).Cells(3).Value)
        If ix >= 0 Then
            For i = 0 To Data_SHIF.Rows(ix).Cells.Count - 1
                Data_SHIF.Rows(ix).Cells(i).Style.ForeColor = Drawing.Color.Black
                Data_SHIF.Rows(ix).Cells(i).Style.BackColor = Drawing.Color.White
            Next
        End If
        If Data_Grid.Rows.Count > 1 Then Data_Grid.Rows.Remove(Data_Grid.Rows(k))
        mnu_Сохранить.Enabled = True
    End Sub

    ''' <summary>
    ''' Checking column 0 here clears every check in Data_SHIF, so checks live in only one grid at a
    ''' time. mnu_Перенести uses this to decide which way to move entries.
    ''' </summary>
    Private Sub Data_Grid_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles Data_Grid.CellMouseClick
        Dim k As Integer = e.ColumnIndex
        Dim sS As String = ""
        Dim i As Integer = 0
        If k = 0 Then
            For i = 0 To Data_SHIF.Rows.Count - 1
                Data_SHIF.Rows(i).Cells(0).Value = Nothing
            Next
            mnu_Перенести.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' The mirror of Data_Grid_CellMouseClick. It acts only while a subset is shown.
    ''' </summary>
    Private Sub Data_SHIF_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles Data_SHIF.CellMouseClick
        Dim k As Integer = e.ColumnIndex
        Dim sS As String = ""
        Dim i As Integer = 0
        If Data_Grid.Visible Then
            If k = 0 Then
                For i = 0 To Data_Grid.Rows.Count - 1
                    Data_Grid.Rows(i).Cells(0).Value = Nothing
                Next
                mnu_Перенести.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on every text change, including typing and the Text = "" resets in the save and
    ''' new-subset handlers. Those resets stop at the length check.
    ''' </summary>
    Private Sub Combo_Box_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Combo_Box.TextChanged
        Dim i As Integer = 0
        Dim n As Integer = 0
        Dim j As Integer = 0
        Dim k As Integer = 0
        Dim sN As String = ""
        Dim sS As String = ""
        Dim sValue As String = ""
        Dim sFilePath As String = ""
        Dim aFiles() As String = Nothing

        sValue = ""
        sN = ""
        sS = ""

        sFilePath = F_Dir(STAT.g_A_CNF, "SHIF") & "\SHIF"
        aFiles = Nothing
        sValue = Combo_Box.Text.Trim
        If sValue.Length > 0 Then
            ' For example, the entry A gives <dir>\SHIFA.TXT. Text that names no existing file,
            ' such as a partly typed name, does nothing.
            sFilePath = sFilePath & sValue & ".TXT"
            If System.IO.File.Exists(sFilePath) Then
                ' Switching to another subset is refused while changes are unsaved, as in menu_SHIF.
                If mnu_Сохранить.Enabled Then
                    MsgBox(Me.Text, MsgBoxStyle.Critical, "НЕ СОХРАНЕНО !!!")
                    Exit Sub
                End If
                ' The caption is the target path that mnu_Сохранить writes to.
                Me.Text = sFilePath
                ' Every master row is reset before the new subset's rows are marked, so marks from
                ' the previous subset don't linger.
                For i = 0 To a_Reg.GetUpperBound(0)
                    For j = 0 To Data_SHIF.Rows(i).Cells.Count - 1
                        Data_SHIF.Rows(i).Cells(j).Style.ForeColor = Drawing.Color.Black
                        Data_SHIF.Rows(i).Cells(j).Style.BackColor = Drawing.Color.White
                    Next
                Next
                sValue = System.IO.File.ReadAllText(sFilePath, System.Text.Encoding.Default).Trim.ToUpper & vbCrLf
                sValue = Del_All(sValue)
                Txt_Split(aFiles, sValue, vbCrLf)
                Data_Grid.Rows.Clear()
                Data_Grid.Visible = True
                If Not IsNothing(aFiles) Then
                    For i = 0 To aFiles.Length - 1
                        sS = F_Str(aFiles(i), " ", sN)
                        sS = sS.Trim
                        If sS.Length > 0 Then
                            Data_Grid.Rows.Add()
                            ' Numbering follows the added rows from 1, so skipped empty lines
                            ' leave no gaps.
                            Data_Grid.Rows(n).Cells(1).Value = N_Char(n + 1)
                            Data_Grid.Rows(n).Cells(2).Value = sS
                            Data_Grid.Rows(n).Cells(3).Value = sN
                            sValue = sS & " " & sN
                            j = A_Scan(a_Reg, sS)
                            ' Entries whose first value is not found in a_Reg get red text in
                            ' Data_Grid instead of marking a master row.
                            If j >= 0 Then
                                For k = 0 To Data_SHIF.Rows(j).Cells.Count - 1
                                    Data_SHIF.Rows(j).Cells(k).Style.ForeColor = Drawing.Color.White
                                    Data_SHIF.Rows(j).Cells(k).Style.BackColor = Drawing.Color.Black
                                Next
                            Else
                                For k = 0 To Data_Grid.Rows(n).Cells.Count - 1
                                    Data_Grid.Rows(n).Cells(k).Style.ForeColor = Drawing.Color.Red
                                Next
                            End If
                            n = n + 1
                        End If
                    Next
                End If
            End If
        End If

    End Sub

    Private Sub mnu_Сохранить_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Сохранить.Click

        Dim i As Integer = 0
        Dim sSave As String = Me.Text
        Dim sValue As String = ""

        ' Nothing is written unless a subset is open, and the caption then holds its path.
        If Data_Grid.Visible Then

            ' Recreates the file if it has vanished since it was opened. A failure here is
            ' reported, and the main write below is still tried.
            If Not System.IO.File.Exists(sSave) Then
                Try
                    System.IO.File.WriteAllText(sSave, "")
                Catch ex As Exception
                    MsgBox(sSave & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Ошибка записи !!!")
                End Try
            End If

            For i = 0 To Data_Grid.Rows.Count - 1
                ' Each row becomes "column2 column3" on its own line, the layout that Load and
                ' Combo_Box_TextChanged split on the space.
                sValue = sValue & Data_Grid.Rows(i).Cells(2).Value & " " & Data_Grid.Rows(i).Cells(3).Value & vbCrLf
            Next
            Try
                System.IO.File.WriteAllText(sSave, sValue, System.Text.Encoding.Default)
                ' The flags are cleared only after a successful write. On failure mnu_Сохранить
                ' stays enabled, so closing and switching remain blocked.
                mnu_Сохранить.Enabled = False
                mnu_Перенести.Enabled = False

                Data_Grid.Rows.Clear()
                Data_Grid.Visible = False
                ' Setting Text to "" fires Combo_Box_TextChanged, which ignores empty text. The
                ' caption is then reset to a plain title rather than a path.
                Combo_Box.Text = ""

                MsgBox("OK !!!", MsgBoxStyle.Information, "СОХРАНЕНО !!!")
                Me.Text = "Классификатор"
            Catch ex As Exception
                MsgBox(sSave & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Ошибка записи !!!")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Moves checked entries. If any master row is checked, those rows are appended to the subset.
    ''' Only when none are checked are the checked subset rows removed.
    ''' </summary>
    Private Sub mnu_Перенести_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Перенести.Click
        Dim bIf As Boolean = False
        Dim bF As Boolean = False

        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim k As Integer = 0
        Dim [iS] As Integer = 1
        Dim n As Integer = 0
        Dim sS As String = CStr(Data_SHIF.Rows(i).Cells(1).Value)
        Dim sN As String = CStr(Data_SHIF.Rows(i).Cells(2).Value)
        Dim aAddS() As String = Nothing
        Dim drGrid As DataGridViewRow = Nothing

        If Data_Grid.Visible Then
            With Data_SHIF
                ' j is the index where the first Add lands, just before the new-entry row, and k
                ' counts the rows added so far.
                j = Data_Grid.Rows.Count - 1
                For i = 0 To .Rows.Count - 1
                    If CBool(.Rows(i).Cells(0).Value) Then
                        bIf = True
                        sS = CStr(.Rows(i).Cells(1).Value)
                        sN = CStr(.Rows(i).Cells(2).Value)
                        Data_Grid.Rows.Add()
                        ' Numbering continues from the row above, whose number cell is converted
                        ' back with CInt. For example, if it reads 5, the new row gets N_Char(6).
                        ' With an empty subset j + k is 0 and numbering starts at 1.
                        If j + k > 0 Then
                            [iS] = CInt(Data_Grid.Rows(j + k - 1).Cells(1).Value) + 1
                        End If
                        Data_Grid.Rows(j + k).Cells(1).Value = N_Char([iS])
                        Data_Grid.Rows(j + k).Cells(2).Value = sS
                        Data_Grid.Rows(j + k).Cells(3).Value = sN
                        For n = 0 To Data_SHIF.Rows(i).Cells.Count - 1
                            .Rows(i).Cells(n).Style.ForeColor = Drawing.Color.White
                            .Rows(i).Cells(n).Style.BackColor = Drawing.Color.Black
                        Next
                        k = k + 1
                        mnu_Сохранить.Enabled = True
                    End If
                Next
            End With
            ' bIf being set means the checks were in Data_SHIF, so removal is skipped.
            If Not bIf Then
                With Data_Grid
                    For i = 0 To .Rows.Count - 1
                        If CBool(.Rows(i).Cells(0).Value) Then
                            bF = True
                            ' aAddS collects the first values of the checked rows. Removal and
                            ' un-marking both match on these values, so every subset row sharing a
                            ' checked value is removed.
                            A_AddS(aAddS, CStr(.Rows(i).Cells(2).Value))
                        End If
                    Next
                    If bF Then
                        ' The loop walks backwards so that removing a row doesn't shift the
                        ' indexes still to be visited.
                        For i = .Rows.Count - 1 To 0 Step -1
                            sS = CStr(.Rows(i).Cells(2).Value)
                            If A_ScanS(aAddS, sS) >= 0 Then
                                drGrid = .Rows(i)
                                .Rows.Remove(drGrid)
                            End If
                        Next
                        For i = 0 To Data_SHIF.Rows.Count - 1
                            sS = CStr(Data_SHIF.Rows(i).Cells(1).Value)
                            If A_ScanS(aAddS, sS) >= 0 Then
                                For n = 0 To Data_SHIF.Rows(i).Cells.Count - 1
                                    Data_SHIF.Rows(i).Cells(n).Style.ForeColor = Drawing.Color.Black
                                    Data_SHIF.Rows(i).Cells(n).Style.BackColor = Drawing.Color.White
                                Next
                            End If
                        Next
                        mnu_Перенести.Enabled = False
                        mnu_Сохранить.Enabled = True
                    Else
                        ' Shown when no row in either grid is checked.
                        MsgBox("Не помечена ни одна запись !!!", MsgBoxStyle.Critical, "ВНИМАНИЕ !!!")
                    End If
                End With
            End If
        End If

    End Sub

    ''' <summary>
    ''' Creates a new empty subset file named SHIF&lt;identifier&gt;.TXT and opens it for editing.
    ''' </summary>
    Private Sub menu_SHIF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_SHIF.Click
        Dim i As Integer = 0
        Dim sFilePath As String = ""
        Dim aFiles() As String = Nothing
        Dim sIdent As String = ""

        sFilePath = F_Dir(STAT.g_A_CNF, "SHIF") & "\SHIF"

        If mnu_Сохранить.Enabled Then
            MsgBox(Me.Text, MsgBoxStyle.Critical, "НЕ СОХРАНЕНО !!!")
        Else
            sIdent = InputBox("Введите идентификатор : ").Trim
            If sIdent.Length > 0 Then
                Data_Grid.Visible = False
                Combo_Box.Text = ""
                ' The grid is hidden and the master checks and colours are reset before the name
                ' is checked. So an existing name still leaves no subset open.
                Clear_SHIF()
                sFilePath = sFilePath & sIdent & ".TXT"
                If System.IO.File.Exists(sFilePath) Then
                    MsgBox(sFilePath, MsgBoxStyle.Critical, "Файл существует !!!")
                Else
                    Try
                        System.IO.File.WriteAllText(sFilePath, "")
                        Data_Grid.Rows.Clear()
                        Data_Grid.Visible = True
                        Me.Text = sFilePath
                        mnu_Перенести.Enabled = False
                        ' The empty file is already on disk, so nothing counts as unsaved until an
                        ' entry is added.
                        mnu_Сохранить.Enabled = False
                    Catch ex As Exception
                        MsgBox(sFilePath & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Ошибка записи !!!")
                    End Try
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Clears the column-0 check and restores black-on-white on the master rows covered by a_Reg,
    ''' then enables mnu_Перенести. It returns bF, which stays False.
    ''' </summary>
    Private Function Clear_SHIF() As Boolean
        Dim bF As Boolean = False
        Dim i As Integer = 0
        Dim j As Integer = 0

        With Data_SHIF
            For i = 0 To Me.a_Reg.GetUpperBound(0)
                For j = 0 To Data_SHIF.Rows(i).Cells.Count - 1
                    .Rows(i).Cells(0).Value = Nothing
                    .Rows(i).Cells(j).Style.ForeColor = Drawing.Color.Black
                    .Rows(i).Cells(j).Style.BackColor = Drawing.Color.White
                Next
            Next
        End With
        mnu_Перенести.Enabled = True

        Return bF
    End Function

    Private Function F_() As Boolean
        Dim bF As Boolean = False
        Return bF
    End Function

End Class
