''' <summary>
''' Fills a grid from the shared Stat_LoadDD.a_Equal data when the form loads, and uses
''' Stat_LoadDD.g_File as the window title. Each entry of a_Equal becomes a block of rows. The block
''' starts with a black label row headed by the matching a_Equal_I value, followed by one row per
''' string array in that entry.
''' </summary>
Public Class Stat_NotEqual

    Private Sub Stat_NotEqual_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        Dim myRow As Object()
        Dim myColumns As String()

        Dim maxline As Integer
        Dim numlist As Integer
        Dim numline As Integer
        Dim namecolumn As Integer

        Dim myColumn As DataGridViewTextBoxColumn
        Dim myDataRow As DataGridViewRow

        Dim myItem As String

        Me.Text = Stat_LoadDD.g_File

        Dim i As String

        With Data_Grid

            .RowCount = 0
            .ColumnCount = 0

            ' Finds the widest first array across all entries, less two, so the grid gets enough
            ' columns for any entry. Example: arrays of length 5 and 3 give maxline 3. maxline
            ' starts at zero, so the grid always gets at least one column.
            For numlist = 0 To Stat_LoadDD.a_Equal.GetUpperBound(0)
                myRow = Stat_LoadDD.a_Equal(numlist)
                myColumns = myRow(0)

                If maxline < myColumns.Length - 2 Then
                    maxline = myColumns.Length - 2
                End If

            Next

            ' Creates maxline + 1 columns, which is one fewer than the longest array, since
            ' element 0 of each array becomes a row header.
            For numlist = 0 To maxline

                myColumn = New DataGridViewTextBoxColumn()
                .Columns.Add(myColumn)

            Next

            For numlist = 0 To Stat_LoadDD.a_Equal.GetUpperBound(0)

                myRow = Stat_LoadDD.a_Equal(numlist)
                myColumns = myRow(0)

                myDataRow = New DataGridViewRow()
                i = Stat_LoadDD.a_Equal_I(numlist)
                myDataRow.HeaderCell.Value = "раздел " & i
                .Rows.Add(myDataRow)

                myDataRow = .Rows(.Rows.Count - 1)
                For numline = 0 To maxline
                    myDataRow.Cells(numline).Style.BackColor = Color.Black
                    ' Only the first Length - 1 cells get a numbered label. With a first array of
                    ' length 3, cells 0 and 1 are labelled 1 and 2, and the rest stay black and
                    ' blank.
                    If numline <= myColumns.GetUpperBound(0) - 1 Then
                        myDataRow.Cells(numline).Style.ForeColor = Color.White
                        myDataRow.Cells(numline).Value = "гр." & numline + 1
                    End If
                Next

                ' The width of the entry's first array decides which cells get data in every row
                ' of this block.
                For namecolumn = 0 To myRow.GetUpperBound(0)
                    myDataRow = New DataGridViewRow()
                    myDataRow.HeaderCell.Value = myRow(namecolumn)(0)
                    .Rows.Add(myDataRow)

                    myDataRow = .Rows(.Rows.Count - 1)

                    For numline = 1 To maxline + 1
                        If numline > myColumns.GetUpperBound(0) Then
                            myDataRow.Cells(numline - 1).Style.BackColor = Color.Black
                        Else
                            ' Element 0 of each array is its header, so data starts at element 1
                            ' and is shifted one cell left.
                            myItem = myRow(namecolumn)(numline)
                            myDataRow.Cells(numline - 1).Value = myItem
                        End If
                    Next
                Next

            Next

        End With

    End Sub

End Class
