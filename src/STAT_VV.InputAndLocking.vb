' Handles this form's input and data-file actions: it checks the year, month, section and row
' fields, rebuilds the form list whenever the period changes, checks and re-sums stored section
' data, and sets or clears read-only protection on the files behind checked grid rows. Data files
' live under STAT.g_Dir_Dat in a period folder named "DAT_" plus the period and "." plus the form
' code. Inside that folder each file is named after a grid row header, and its extension is n_Char
' of the section number. Grid column 0 holds the row check mark and column 1 carries the row's
' protection colour. Columns 2 and up map to sections 1 and up, so that column index minus one is
' the section.
Imports System.IO

Partial Public Class STAT_VV
    Inherits System.Windows.Forms.Form

#Region "Переменные:"

#End Region 'Переменные:

    ''' <summary>
    ''' Accepts only a numeric, four-character year. On failure it shows a message and puts focus
    ''' back in the year box.
    ''' </summary>
    Private Sub Txt_YYYY_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Txt_YYYY.Validating

        If IsNumeric(Txt_YYYY.Text) = False Then
            MsgBox("Нечисловое значение года !!!", MsgBoxStyle.Critical)
            Txt_YYYY.Focus()
        ElseIf Txt_YYYY.Text.Length <> 4 Then
            MsgBox("Длина года должна быть равной 4 !!!", MsgBoxStyle.Critical)
            Txt_YYYY.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Tries sections 1 to i_RR in turn, handing each file to Load_DD_Log together with the section
    ''' index, and stops at the first section for which Load_DD_Log returns True. The result is the
    ''' value from the last call made. With i_RR below 1 the loop never runs and the function
    ''' returns False.
    ''' </summary>
    Public Function F_A_DD(ByVal a_RR() As Object, ByRef a_DD() As Object, _
                           ByVal s_FFF As String, ByVal i_RR As Integer, _
                           ByVal s_YYMM As String, ByVal s_Cod As String) As Boolean


        Dim Dir_Arx As String
        Dim s_File As String

        For I = 1 To i_RR

            Dir_Arx = STAT.g_Dir_Dat & "\DAT_" & s_YYMM & "." & s_FFF
            ' The path is g_Dir_Dat\DAT_<s_YYMM>.<s_FFF>\<s_Cod>.<n_Char(I)>, so only the
            ' extension changes from one section to the next.
            s_File = Dir_Arx & "\" & s_Cod & "." & n_Char(I)
            F_A_DD = Load_DD_Log(a_DD, s_File, a_RR, I)

            If F_A_DD = True Then Exit For

        Next

    End Function

    ''' <summary>
    ''' A new month makes the current form choice and grid stale, so both are cleared before the
    ''' form list is rebuilt for the new period.
    ''' </summary>
    Private Sub Txt_MM_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Txt_MM.TextChanged

        Combo_FFF.Text = ""
        Data_Grid.Visible = False
        ' Prefixing "0" keeps CInt from failing on an empty box ("" becomes "0", which gives 0),
        ' and "7" becomes "07", which gives 7.
        F_ComboFFF(STAT.g_A_Form, Txt_YYYY.Text, n_Char(CInt("0" & Txt_MM.Text)))

    End Sub

    ''' <summary>
    ''' Does the same reset as the month handler, because the form list depends on both year and
    ''' month.
    ''' </summary>
    Private Sub Txt_YYYY_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Txt_YYYY.TextChanged

        Combo_FFF.Text = ""
        Data_Grid.Visible = False
        F_ComboFFF(STAT.g_A_Form, Txt_YYYY.Text, n_Char(CInt("0" & Txt_MM.Text)))

    End Sub

    ''' <summary>
    ''' Enter opens the entry dialog for the current row, and Space toggles that row's check mark,
    ''' so the grid can be driven without a mouse.
    ''' </summary>
    Private Sub Data_Grid_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Data_Grid.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Suppressing the key stops the grid from also moving down to the next row on Enter.
            e.SuppressKeyPress = True
            ' Concatenating with "" turns a Nothing header value into an empty string, so rows
            ' without a header code never open the dialog.
            Dim s_DD As String = "" & Data_Grid.CurrentRow.HeaderCell.Value
            If s_DD.Length > 0 Then
                STAT_VVOD.ShowDialog()
            End If

        ElseIf e.KeyCode = Keys.Space Then
            Data_Grid.Rows(Data_Grid.CurrentRow.Index).Cells(0).Value = Not Data_Grid.Rows(Data_Grid.CurrentRow.Index).Cells(0).Value
        End If
    End Sub

    ''' <summary>
    ''' Re-sums every row listed in a_Summ. a_Summ is jagged: one entry per section, each holding
    ''' rows whose element 0 is the row code and element 1 is a String array of items. Any True
    ''' result from Summ_VV_I or Write_Summ stops all processing, and that value is returned.
    ''' </summary>
    Private Function Summ_VV_(ByVal a_Summ() As Object, ByVal a_RR() As Object, _
                              ByVal s_Dir As String, ByVal s_FFF As String, _
                              ByVal b_SummAll As Boolean) As Boolean

        Dim a_Items() As String
        Dim a_DD() As Object
        Dim a_Files() As String
        Dim a_RazdelRows() As Object

        Dim i_RR As Integer
        Dim I As Integer
        Dim iFiles As Integer
        Dim iRazdel As Integer
        Dim iRow As Integer
        Dim s_RR_ As String
        Dim s_Text_ As String


        Dim b_End As Boolean = False
        Dim b_Chartless As Boolean = False

        If b_SummAll = True Then
            s_Text_ = ""
        Else
            s_Text_ = Me.Text
        End If

        If Directory.Exists(s_Dir) = True Then

            'Удаляем старое суммирование:       
            b_End = STAT_Summ.Del_Summ(a_Summ, s_Dir)
            'получим список всех файлов в каталоге выследний символ из двух:
            a_Files = Directory.GetFiles(s_Dir, "*.??")

            If a_Files.Length = 0 Then
                MsgBox("НЕТ ДАННЫХ !!!", MsgBoxStyle.Critical, s_Dir)
            Else

                ' Sorting gives a stable file order, and iFiles walks that order with one step per
                ' summed row across all sections.
                Array.Sort(a_Files)
                iFiles = 1
                For iRazdel = 0 To a_Summ.GetUpperBound(0)
                    a_RazdelRows = a_Summ(iRazdel)
                    For iRow = 0 To a_RazdelRows.GetUpperBound(0)
                        b_Chartless = False
                        a_DD = Nothing
                        ' a_DD is rebuilt for every row with one slot per entry in a_RR, so no
                        ' totals carry over from one row to the next.
                        i_RR = a_RR.GetUpperBound(0) + 1
                        STAT_Summ.Ini_A_DD(a_DD, a_RR, i_RR)
                        s_RR_ = CStr(a_RazdelRows(iRow)(0))
                        a_Items = CType(a_RazdelRows(iRow)(1), String())

                        b_End = Summ_VV_I(iFiles, s_RR_, s_Dir, a_Items, a_DD, b_Chartless)

                        If b_End = True Then
                            Exit For
                        Else
                            ' A sum is written only when Summ_VV_I has set b_Chartless to True for
                            ' this row.
                            If b_Chartless = True Then
                                'Сумма:
                                For I = 0 To i_RR - 1
                                    b_End = STAT_Summ.Write_Summ(a_DD, s_Dir, s_FFF, s_RR_, i_RR)
                                    If b_End = True Then Exit For
                                Next
                                If b_End = True Then Exit For
                            End If
                        End If
                        iFiles += 1
                    Next
                    If b_End = True Then
                        Exit For
                    End If
                Next

            End If

            ' The completion message appears only for a single, uninterrupted run, so a bulk run
            ' does not stop on every folder.
            If b_SummAll = False Then
                If b_End = False Then
                    MsgBox("Суммирование завершено !!!", MsgBoxStyle.Information)
                End If
            End If

        End If

        Me.Text = s_Text_

        Return b_End

    End Function

    ''' <summary>
    ''' Builds an HTML report in s_Txt with one table row per section, comparing the freshly
    ''' computed a_DD with the sums stored in s_Dir\&lt;s_Summ&gt;.&lt;n_Char(section)&gt;. It
    ''' returns True only if Add_DD reports an error, and reporting stops there.
    ''' </summary>
    Private Function Write_V_Summ(ByVal a_DD() As Object, ByRef s_Txt As String, _
                                  ByVal s_Dir As String, ByVal s_FFF As String, _
                                  ByVal s_Summ As String, ByVal i_RR As Integer) As Boolean

        Dim a_Summ(,) As Object

        Dim b_Chartless As Boolean
        Dim b_Error As Boolean
        Dim iRazd As Integer
        Dim iRows As Integer
        Dim iCols As Integer
        Dim s_File As String
        Dim s_Razmer As String
        Dim s_Cod As String

        For iRazd = 0 To i_RR - 1

            s_File = s_Dir & "\" & s_Summ & "." & n_Char(iRazd + 1)
            s_Razmer = "Раздел " & n_Char(iRazd + 1)
            s_Txt &= "<tr><td>" & s_Razmer

            If File.Exists(s_File) = True Then

                iRows = CType(a_DD(iRazd).GetUpperBound(0), Integer)
                iCols = CType(a_DD(iRazd).GetUpperBound(1), Integer)
                ' The comparison buffer takes the same bounds as the computed section, so cell (r,
                ' c) of one lines up with cell (r, c) of the other.
                ReDim a_Summ(iRows, iCols)

                If iRazd <= a_DD.GetUpperBound(0) Then

                    'Чтение суммированных данных:
                    b_Error = STAT_Summ.Add_DD(a_Summ, s_File, s_Summ, iRazd + 1)

                    If b_Error = True Then
                        Exit For
                    Else
                        b_Chartless = True
                        For iRows = 0 To a_Summ.GetUpperBound(0)
                            For iCols = 0 To a_Summ.GetUpperBound(1)

                                ' Cells that match become "+". Cells that differ become "computed
                                ' / stored"; for example 15 computed against 12 stored gives "15 /
                                ' 12". b_Chartless stays True only if every cell matches.
                                If a_Summ(iRows, iCols) = a_DD(iRazd)(iRows, iCols) Then
                                    a_Summ(iRows, iCols) = "+"
                                Else
                                    a_Summ(iRows, iCols) = a_DD(iRazd)(iRows, iCols) & " / " & a_Summ(iRows, iCols)
                                    b_Chartless = False
                                End If

                            Next
                        Next
                    End If

                End If

                If b_Chartless = True Then
                    s_Txt &= " - просуммированное значение идентично записанному в базе</td></tr>"
                Else
                    ' A mismatch adds a grid under the section label: the header row reads "№\№"
                    ' then 1..n, and each data row begins with its 1-based row number.
                    s_Txt &= " !!! неверная сумма (просуммированное значение / записанное в базе)"
                    s_Cod = "<table border='1' cellspacing='1'>"
                    s_Cod &= "<tr>"
                    For iCols = 0 To a_Summ.GetUpperBound(1) + 1
                        If iCols = 0 Then
                            s_Cod &= "<td>№\№</td>"
                        Else
                            s_Cod &= "<td>" & CStr(iCols) & "</td>"
                        End If
                    Next
                    s_Cod &= "</tr>"
                    For iRows = 0 To a_Summ.GetUpperBound(0)
                        s_Cod &= "<tr>"
                        s_Cod &= "<td>" & CStr(iRows + 1) & "</td>"
                        For iCols = 0 To a_Summ.GetUpperBound(1)
                            s_Cod &= "<td>" & a_Summ(iRows, iCols) & "</td>"
                        Next
                        s_Cod &= "</tr>"
                    Next
                    s_Cod &= "</table>"
                    s_Txt &= s_Cod & "</td></tr>"

                End If

            Else
                ' A section with no sum file is reported as not summed, and the following sections
                ' are still checked.
                s_Txt &= " - НЕ ПРОСУММИРОВАН !!!</td></tr>"
            End If

            If (b_Error = True) Then
                Exit For
            End If

        Next

        Write_V_Summ = b_Error

    End Function

    Private Sub Menu_Arch_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) Handles Menu_Arch.Click

        Me.DD_Archive()

    End Sub

    Private Sub Menu_Arch_V_Click(ByVal sender As System.Object, _
                                  ByVal e As System.EventArgs) Handles Menu_Arch_V.Click

        Me.DD_V_Archive()

    End Sub

    ''' <summary>
    ''' Switches the form into section/row entry mode: the grid is hidden, the section and row
    ''' fields are shown, and menus that act on the grid are disabled until Menu_VV_Click restores
    ''' them.
    ''' </summary>
    Private Sub Menu_VVOD_Str_Click(ByVal sender As System.Object, _
                                    ByVal e As System.EventArgs) Handles Menu_VVOD_Str.Click

        Data_Grid.Visible = False
        Label_RR.Visible = True
        Txt_RR.Visible = True
        Label_Str.Visible = True
        Txt_Str.Visible = True
        Button_Str.Visible = True

        Menu_Log.Enabled = False
        Menu_S.Enabled = False
        Menu_A.Enabled = False
        Menu_Del.Enabled = False
        Menu_TYPE.Enabled = False
        Menu_RW.Enabled = False
        Menu_Exp.Enabled = False

        Combo_FFF.Focus()

    End Sub

    ''' <summary>
    ''' The chosen form must exactly match an item in the list, and the section must be numeric. The
    ''' form code is then taken from the combo text, the period's base is found, that form's section
    ''' list a_RR is loaded, and the number is looked up in it.
    ''' </summary>
    Private Sub Txt_RR_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Txt_RR.Validating

        Dim a_RR() As Object
        Dim i_Scan As Integer

        Dim s_Base As String = ""
        Dim s_FFF As String
        Dim s_Form As String
        Dim s_MM As String
        Dim s_Stat_YY As String
        Dim s_YY As String
        Dim s_YYYY As String

        s_Form = Combo_FFF.Text
        i_Scan = Combo_FFF.FindStringExact(s_Form)

        If i_Scan = -1 Then

            MsgBox("Выберите форму !!!", MsgBoxStyle.Critical)
            Combo_FFF.Focus()

        Else

            If IsNumeric(Txt_RR.Text.Trim) = False Then

                MsgBox("Номер раздела должен быть числом !!!", MsgBoxStyle.Critical)
                Txt_RR.Focus()

            Else

                s_FFF = F_Str(s_Form, "-", s_Form).ToString.Trim
                s_Stat_YY = s_Form.Trim
                s_YYYY = Txt_YYYY.Text
                ' Takes the last two digits of the four-digit year, for example "2024" gives "24".
                s_YY = s_YYYY.Substring(2, 2)
                s_MM = n_Char(CInt(Txt_MM.Text))
                Found_BasePer(STAT.g_A_Form, s_YYYY, s_MM, s_FFF, s_Base)
                VV_A_RR(a_RR, STAT.g_A_Form, s_FFF, s_Base)
                ' Converting through CInt then CStr normalises the input, so "03" is looked up as
                ' "3".
                i_Scan = A_Scan1(a_RR, CStr(CInt(Txt_RR.Text)))

                If i_Scan = -1 Then

                    MsgBox("Недопустимое значение номера раздела !!!", MsgBoxStyle.Critical, _
                           "Максимальное значение = " & a_RR.GetUpperBound(0) + 1)
                    Txt_RR.Focus()

                Else

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Runs the same form and section checks as Txt_RR_Validating, then limits the row number to
    ''' the row count that a_RR stores at element 1 of the matching section.
    ''' </summary>
    Private Sub Txt_Str_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Txt_Str.Validating

        Dim a_RR() As Object
        Dim i_Rows As Integer
        Dim i_Scan As Integer

        Dim s_Base As String = ""
        Dim s_FFF As String
        Dim s_Form As String
        Dim s_MM As String
        Dim s_Stat_YY As String
        Dim s_YY As String
        Dim s_YYYY As String

        s_Form = Combo_FFF.Text
        i_Scan = Combo_FFF.FindStringExact(s_Form)

        If i_Scan = -1 Then

            MsgBox("Выберите форму !!!", MsgBoxStyle.Critical)
            Combo_FFF.Focus()

        Else

            If IsNumeric(Txt_Str.Text.Trim) = False Then

                MsgBox("Номер строки должен быть числом !!!", MsgBoxStyle.Critical)

            Else

                If Txt_RR.Text.Length = 0 Then

                    MsgBox("Не введен номер раздела !!!", MsgBoxStyle.Critical)
                    Txt_RR.Focus()

                Else

                    s_FFF = F_Str(s_Form, "-", s_Form).ToString.Trim
                    s_Stat_YY = s_Form.Trim
                    s_YYYY = Txt_YYYY.Text
                    s_YY = s_YYYY.Substring(2, 2)
                    s_MM = n_Char(CInt(Txt_MM.Text))
                    Found_BasePer(STAT.g_A_Form, s_YYYY, s_MM, s_FFF, s_Base)
                    VV_A_RR(a_RR, STAT.g_A_Form, s_FFF, s_Base)
                    i_Scan = A_Scan1(a_RR, CStr(CInt(Txt_RR.Text)))


                    If i_Scan = -1 Then

                        MsgBox("Не введен номер раздела !!!", MsgBoxStyle.Critical)
                        Txt_RR.Focus()

                    Else

                        i_Rows = CInt(a_RR(i_Scan)(1))

                        ' For example, if the section has 12 rows, entering 15 is rejected with a
                        ' maximum of 12.
                        If CInt(Txt_Str.Text) > i_Rows Then
                            MsgBox("Недопустимое значение номера строки !!!", MsgBoxStyle.Critical, _
                                   "Максимальное значение = " & i_Rows)
                            Txt_Str.Focus()
                        End If

                    End If

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Before closing, the grid is hidden and the form choice is cleared.
    ''' </summary>
    Private Sub Menu_Exit_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) Handles Menu_Exit.Click

        Data_Grid.Visible = False
        Combo_FFF.Text = ""
        Me.Close()

    End Sub

    ''' <summary>
    ''' Calls Load_FFF for the currently chosen form, with b_Grid_1 set to True.
    ''' </summary>
    Private Sub Menu_TypeAbsent_Click(ByVal sender As System.Object, _
                                      ByVal e As System.EventArgs) Handles Menu_TypeAbsent.Click

        Dim b_Grid_1 As Boolean = True
        Load_FFF(Combo_FFF.Text, b_Grid_1)

    End Sub

    ''' <summary>
    ''' Lets through only key codes 48–57 (the top-row digit keys), Left, Right and Backspace.
    ''' Numpad digits and Delete are suppressed as well.
    ''' </summary>
    Private Sub Txt_MM_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Txt_MM.KeyDown
        If e.KeyCode < 48 Or e.KeyCode > 57 Then
            If e.KeyCode <> Keys.Left And e.KeyCode <> Keys.Right And e.KeyCode <> Keys.Back Then
                e.SuppressKeyPress = True
            End If
        End If
    End Sub

    Private Sub Txt_YYYY_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Txt_YYYY.KeyDown
        If e.KeyCode < 48 Or e.KeyCode > 57 Then
            If e.KeyCode <> Keys.Left And e.KeyCode <> Keys.Right And e.KeyCode <> Keys.Back Then
                e.SuppressKeyPress = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Protects the files of every checked row: each existing, writable section file is set
    ''' read-only and its cell turns red. Rows whose column 1 is already red are skipped. The first
    ''' failure shows the exception and stops the whole operation.
    ''' </summary>
    Private Sub Menu_ReadOnly_Click(ByVal sender As System.Object, _
                                    ByVal e As System.EventArgs) Handles Menu_ReadOnly.Click

        Dim b_Error As Boolean
        Dim i_Count As Integer
        Dim i_CountTable As Integer
        Dim iCol As Integer
        Dim iRow As Integer
        Dim s_Base As String = ""
        Dim S_Dat As String = ""
        Dim s_FFF As String
        Dim s_RR As String
        Dim s_StatYY As String
        Dim s_YY As String
        Dim s_YYYY As String
        Dim s_MM As String

        b_Error = False
        i_Count = 0
        i_CountTable = 0

        ' The form code comes from the combo text, and the period folder is built from the
        ' two-digit year followed by n_Char of the month.
        s_FFF = F_Str(Combo_FFF.Text, "-", s_Base).ToString.Trim
        s_StatYY = s_Base.Trim
        s_YYYY = (Txt_YYYY.Text) : s_YY = s_YYYY.Substring(2, 2)
        s_MM = n_Char(CInt(Txt_MM.Text))
        Found_BasePer(STAT.g_A_Form, s_YYYY, s_MM, s_FFF, S_Dat)

        With Data_Grid

            For iRow = 0 To .RowCount - 1

                If .Rows(iRow).Cells(1).Style.BackColor = Color.Red Then
                ElseIf CBool(.Rows(iRow).Cells(0).Value) = True Then

                    For iCol = 2 To .ColumnCount - 1
                        s_RR = STAT.g_Dir_Dat & "\DAT_" & s_YY & s_MM & "." & s_FFF & _
                                        "\" & .Rows(iRow).HeaderCell.Value & "." & n_Char(iCol - 1)
                        If File.Exists(s_RR) = True Then
                            ' Files that are already read-only are neither changed nor counted.
                            If (File.GetAttributes(s_RR) And FileAttributes.ReadOnly) Then
                            Else
                                i_CountTable += 1
                                Try
                                    ' SetAttributes with ReadOnly replaces all of the file's
                                    ' attributes with ReadOnly alone.
                                    File.SetAttributes(s_RR, FileAttributes.ReadOnly)
                                    .Rows(iRow).Cells(iCol).Style.BackColor = Color.Red
                                Catch ex As Exception
                                    MsgBox(ex.Message, MsgBoxStyle.Critical, s_RR)
                                    b_Error = True
                                    Exit For
                                End Try
                            End If
                        End If
                        If b_Error = True Then Exit For
                    Next
                    ' A second pass counts the row as one report if any of its files is read-only
                    ' now, including files that were protected before this click.
                    For iCol = 2 To .ColumnCount - 1
                        s_RR = STAT.g_Dir_Dat & "\DAT_" & s_YY & s_MM & "." & s_FFF & _
                                        "\" & .Rows(iRow).HeaderCell.Value & "." & n_Char(iCol - 1)
                        If File.Exists(s_RR) = True Then
                            If (File.GetAttributes(s_RR) And FileAttributes.ReadOnly) Then
                                i_Count += 1
                                Exit For
                            Else
                            End If
                        End If
                    Next
                End If
                If b_Error = True Then Exit For

            Next

        End With

        If b_Error = False Then
            ' The "tables" count covers only files changed by this click, so a selection that was
            ' already fully protected gives the "nothing marked" message.
            If i_CountTable = 0 Then
                MsgBox("Не помечена ни одна запись !!!", MsgBoxStyle.Critical)
            Else
                Dim s_MSG As String
                s_MSG = "Защита установлена !!!"
                s_MSG &= vbCrLf & vbCrLf & "Количество отчетов = " & CStr(i_Count)
                MsgBox(s_MSG, MsgBoxStyle.Information, "Количество таблиц = " & CStr(i_CountTable))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Removes protection from the files of every checked row. Each read-only file is reset to
    ''' Normal, and both its cell and the row's column 1 turn gray on white. Because column 1 is no
    ''' longer red, Menu_ReadOnly_Click will process the row again. There is no skip on column 1
    ''' colour here.
    ''' </summary>
    Private Sub Menu_Write_Click(ByVal sender As System.Object, _
                                 ByVal e As System.EventArgs) Handles Menu_Write.Click

        Dim b_Error As Boolean
        Dim i_Count As Integer
        Dim i_CountTable As Integer
        Dim iCol As Integer
        Dim iRow As Integer
        Dim s_Base As String = ""
        Dim S_Dat As String = ""
        Dim s_FFF As String
        Dim s_RR As String
        Dim s_StatYY As String
        Dim s_YY As String
        Dim s_YYYY As String
        Dim s_MM As String

        b_Error = False
        i_Count = 0
        i_CountTable = 0

        s_FFF = F_Str(Combo_FFF.Text, "-", s_Base).ToString.Trim
        s_StatYY = s_Base.Trim
        s_YYYY = (Txt_YYYY.Text) : s_YY = s_YYYY.Substring(2, 2)
        s_MM = n_Char(CInt(Txt_MM.Text))
        Found_BasePer(STAT.g_A_Form, s_YYYY, s_MM, s_FFF, S_Dat)

        With Data_Grid

            For iRow = 0 To .RowCount - 1

                If CBool(.Rows(iRow).Cells(0).Value) = True Then

                    For iCol = 2 To .ColumnCount - 1
                        s_RR = STAT.g_Dir_Dat & "\DAT_" & s_YY & s_MM & "." & s_FFF & _
                                        "\" & .Rows(iRow).HeaderCell.Value & "." & n_Char(iCol - 1)
                        If File.Exists(s_RR) = True Then
                            If (File.GetAttributes(s_RR) And FileAttributes.ReadOnly) Then
                                i_CountTable += 1
                                Try
                                    File.SetAttributes(s_RR, FileAttributes.Normal)
                                    .Rows(iRow).Cells(iCol).Style.BackColor = Color.Gray
                                    .Rows(iRow).Cells(iCol).Style.ForeColor = Color.White
                                    .Rows(iRow).Cells(1).Style.BackColor = Color.Gray
                                    .Rows(iRow).Cells(1).Style.ForeColor = Color.White
                                Catch ex As Exception
                                    MsgBox(ex.Message, MsgBoxStyle.Critical, s_RR)
                                    b_Error = True
                                    Exit For
                                End Try
                            Else
                            End If
                        End If
                        If b_Error = True Then Exit For
                    Next
                    If b_Error = True Then Exit For
                    ' A row counts as one report if at least one of its existing files is writable
                    ' after the pass.
                    For iCol = 2 To .ColumnCount - 1
                        s_RR = STAT.g_Dir_Dat & "\DAT_" & s_YY & s_MM & "." & s_FFF & _
                                        "\" & .Rows(iRow).HeaderCell.Value & "." & n_Char(iCol - 1)
                        If File.Exists(s_RR) = True Then
                            If (File.GetAttributes(s_RR) And FileAttributes.ReadOnly) Then
                            Else
                                i_Count += 1
                                Exit For
                            End If
                        End If
                    Next
                End If

            Next

        End With

        If b_Error = False Then
            If i_CountTable = 0 Then
                MsgBox("Не помечена ни одна запись !!!", MsgBoxStyle.Critical)
            Else
                Dim s_MSG As String
                s_MSG = "Защита снята !!!"
                s_MSG &= vbCrLf & vbCrLf & "Количество отчетов = " & CStr(i_Count)
                MsgBox(s_MSG, MsgBoxStyle.Information, "Количество таблиц = " & CStr(i_CountTable))
            End If
        End If

    End Sub

    ''' <summary>
    ''' A click on a check cell toggles that row. A click on the check column header (row index -1)
    ''' toggles all rows through F_Checked.
    ''' </summary>
    Private Sub Data_Grid_CellMouseClick(ByVal sender As System.Object, _
                                         ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles Data_Grid.CellMouseClick

        Dim iColumn As Integer = e.ColumnIndex
        Dim iRow As Integer = e.RowIndex

        If iColumn = 0 And iRow >= 0 Then
            Data_Grid.Rows(iRow).Cells(0).Value = Not Data_Grid.Rows(iRow).Cells(0).Value
        ElseIf iColumn = 0 And iRow = -1 Then
            F_Checked()
        End If

    End Sub

    ''' <summary>
    ''' The new state is the inverse of the first row's check mark. For example, if row 0 is
    ''' checked, every row that has data becomes unchecked. Rows with no data in columns 2 and up
    ''' are left as they are. At least one grid row must exist.
    ''' </summary>
    Private Function F_Checked() As Boolean

        Dim i_Row As Integer
        Dim b_Checked As Boolean = True

        If CBool(Data_Grid.Rows(0).Cells(0).Value) Then b_Checked = False
        For i_Row = 0 To Data_Grid.Rows.Count - 1
            If DD_Present(i_Row) = True Then Data_Grid.Rows(i_Row).Cells(0).Value = b_Checked
        Next

    End Function

    ''' <summary>
    ''' Joins the cell values from column 2 onward and returns True once the joined text is
    ''' non-blank. A row whose cells are all empty or Nothing returns False.
    ''' </summary>
    Private Function DD_Present(ByVal i_Row As Integer) As Boolean

        Dim s_DD As String = ""
        Dim i_DD As Integer

        For i_DD = 2 To Data_Grid.ColumnCount - 1
            s_DD &= Data_Grid.Rows(i_Row).Cells(i_DD).Value
            If s_DD.Trim.Length > 0 Then DD_Present = True
        Next

    End Function

    ''' <summary>
    ''' Leaves section/row entry mode and restores the menus according to state. With no form
    ''' chosen, focus goes to the form list. With a visible grid, the sum config is reloaded and the
    ''' grid gets focus. Otherwise the form choice is reset.
    ''' </summary>
    Private Sub Menu_VV_Click(ByVal sender As System.Object, _
                              ByVal e As System.EventArgs) Handles Menu_VV.Click

        ' The grid is hidden only when leaving entry mode, so a grid that is already showing stays
        ' visible.
        If Button_Str.Visible = True Then Data_Grid.Visible = False
        Label_RR.Visible = False
        Txt_RR.Visible = False
        Label_Str.Visible = False
        Txt_Str.Visible = False
        Button_Str.Visible = False

        If Combo_FFF.Text.Length = 0 Then

            Menu_Log.Enabled = False
            Menu_S.Enabled = False
            Menu_A.Enabled = False
            Combo_FFF.Focus()

        ElseIf Data_Grid.Visible = True Then

            Menu_Log.Enabled = True
            Menu_A.Enabled = True
            V_A_Summ(STAT.g_A_CNF)
            Data_Grid.Focus()

        Else

            Combo_FFF.Text = ""
            Menu_A.Enabled = False
            Menu_Log.Enabled = False
            Combo_FFF.Focus()

            ' When the list holds a single form, that form is selected automatically instead of
            ' waiting for the user to pick it.
            If Combo_FFF.Items.Count = 1 Then
                V_A_Summ(STAT.g_A_CNF)
                Combo_FFF.Text = CStr(Combo_FFF.Items(0))
                Data_Grid.Focus()
            End If

        End If

    End Sub

End Class
