''' <summary>
''' Shows the stored files for one form section chosen in STAT_FFF's tree view. On load it takes the
''' form, section and period from the selected node and builds a base path under STAT.g_Dir_Form. It
''' sets the caption from an optional .STR file and then hands the base path to Load_Ctrls.
''' Load_Ctrls fills text boxes from sibling files with .LOG, .LOG+, .CALC, .CALC+ and .OLD
''' extensions, and hides each box whose file is absent. For .ZERO and .DEC files it reads the grid
''' size again from the selected node's text, rebuilds Data_ZERO or Data_DEC through the Ini_Data_
''' functions, and then marks cells one character at a time through the Colors_ functions.
''' </summary>
Public Class Form_RR
    ''' <summary>
    ''' Form code, section code and period, kept for the life of the form; they are passed to
    ''' STAT_Cod.TreeViewNodeMouseDoubleClick in Load and then feed the path and the default
    ''' caption.
    ''' </summary>
    Dim s_FFF As String = ""
    Dim s_RR As String = ""
    Dim s_YYYYMM As String = ""

    Private Sub Form_RR_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim b_Error As Boolean = False
        Dim s_Dir As String = ""
        Dim s_File_Rab As String = ""
        Dim s_File_Rab_STR As String = ""
        Dim s_Str_ As String = ""
        Dim s_ As String = ""

        ' Root folder for all form files; two levels are appended to it below.
        s_Dir = STAT.g_Dir_Form

        '-1- Определяем s_FFF, s_RR, s_YYYYMM
        b_Error = STAT_Cod.TreeViewNodeMouseDoubleClick(STAT_FFF.Tree_View.SelectedNode, s_FFF, s_RR, s_YYYYMM)

        ' A True result from the node lookup skips everything, which leaves the caption and all
        ' controls as designed. Otherwise, with s_YYYYMM "123456", s_FFF "F1" and s_RR "R2", the
        ' base becomes g_Dir_Form\1234_56.F1\F1_3456.R2, and .STR is appended for the caption
        ' file. s_YYYYMM needs at least four characters or Substring throws.
        If b_Error = False Then
            '0-0- Загружаем форму, таблицы (без данных)

            '1- Определяем М_ГГГГММ
            s_Dir = s_Dir + "\" + s_YYYYMM.Substring(0, 4) + "_" + s_YYYYMM.Substring(4) + "." + s_FFF

            '2- Определяем М_ФФФ
            s_Dir = s_Dir + "\" + s_FFF + "_" + s_YYYYMM.Substring(2) + "." + s_RR

            '3- Откючаем файл s_File_Rab и смотрим есть ли комментарий в % файл .STR 

            '3-0- Определяем переменные
            s_File_Rab = s_Dir + ".STR"

            '3-1- Проверяем наличие файла s_File_Rab
            If System.IO.File.Exists(s_File_Rab) = True Then
                ' The .STR text is trimmed and upper-cased, so a caption taken from it appears in
                ' capitals; if the file is missing, s_Str_ stays empty and the default caption is
                ' used.
                s_Str_ = System.IO.File.ReadAllText(s_File_Rab, System.Text.Encoding.Default).Trim.ToUpper & vbCrLf
                s_Str_ = F_Str(s_Str_, vbCrLf, s_).ToString.Trim
            End If

            '3-2- Определяем строку заголовка
            If s_Str_.Length() > 2 Then
                ' Only text longer than two characters that starts with // becomes the caption,
                ' slashes included; for example //X is used as is, while // alone or any other
                ' text gives the default caption.
                If s_Str_.Substring(0, 2) = "//" Then
                    Me.Text = s_Str_
                Else
                    Me.Text = "ФОРМА " + s_FFF + " РАЗДЕЛ " + s_RR
                End If
            Else
                Me.Text = "ФОРМА " + s_FFF + " РАЗДЕЛ " + s_RR
            End If

            '-2- Загружаем данные в таблицу
            Load_Ctrls(s_Dir)
        End If
    End Sub

    ''' <summary>
    ''' Marks Data_ZERO from a .ZERO file: line i maps to grid row i and character j to column j.
    ''' Each 0 or - becomes a red cell holding X, and other characters leave their cell untouched.
    ''' Lines past the last row and characters past the last column are ignored. b_Error is never
    ''' set, so the result is always False.
    ''' </summary>
    Private Function Colors_Zero(s_File As String) As Boolean
        Dim s_Line_TEXT() As String = Nothing
        Dim b_Error As Boolean
        Dim s_Str_ As String = ""
        Dim c_Line_Str As Char
        Dim i_COL_Str As Integer
        Dim i_COL As Integer
        Dim i_ROW As Integer = 0
        Dim i_ As Integer
        Dim j_ As Integer

        '1- Чтение файла и помещение его в ARRAY
        s_Line_TEXT = IO.File.ReadAllLines(s_File, System.Text.Encoding.Default)

        '2- Защита от пустого файла
        If s_Line_TEXT.Length = 0 Then
            'Пустой файл -> Убираем цвет
            With Data_ZERO
                ' An empty file only resets colours on the existing cells; their values are kept.
                For i_ = 0 To .RowCount - 1
                    For j_ = 0 To .ColumnCount - 1
                        'Color
                        .Rows(i_).Cells(j_).Style.BackColor = Color.White
                        .Rows(i_).Cells(j_).Style.ForeColor = Color.Black
                    Next
                Next
            End With
        Else
            'Не пустой файл -> Отмечаем нулевые линии

            'Определяем размеры сетки
            With Data_ZERO
                ' Despite the names, i_COL_Str holds the column count and i_COL the row count.
                i_COL_Str = .ColumnCount
                i_COL = .RowCount
            End With

            'Цикл по исходному массиву
            For i_ = 0 To s_Line_TEXT.GetUpperBound(0)
                'Отмечаем линию
                If i_ROW < i_COL Then
                    '1- Определяем СТРОКУ
                    s_Str_ = s_Line_TEXT(i_)

                    ' An empty line marks nothing but still uses up one grid row, because i_ROW
                    ' advances for every line.
                    If s_Str_.Length > 0 Then
                        '2- Цикл по символам
                        For j_ = 0 To s_Str_.Length - 1
                            '2-1- Очередной символ
                            c_Line_Str = s_Str_.Substring(j_, 1)

                            '2-2- Проверка выхода за занчения
                            If j_ >= i_COL_Str Then
                                Exit For
                            End If

                            '2-3- Перекраска
                            If c_Line_Str = "0" Or c_Line_Str = "-" Then
                                'Color
                                With Data_ZERO.Rows(i_ROW)
                                    .Cells(j_).Style.BackColor = Color.Red
                                    .Cells(j_).Style.ForeColor = Color.Black
                                    .Cells(j_).Value = "X"
                                End With
                            End If

                        Next j_
                    End If
                End If
                ' i_ROW keeps advancing after the rows run out, so every later line fails the row
                ' check.
                i_ROW += 1
            Next i_
        End If

        'Exit from Program!
        Return b_Error
    End Function

    ''' <summary>
    ''' Reads the grid size from the selected node's text. The text is passed through F_Str with )
    ''' and trimmed, and NN_Back gives the first number; the text is then passed through F_Str with
    ''' , and NN_Back gives the second. If either is not numeric, the grid is not rebuilt and True
    ''' is returned, a result Load_Ctrls ignores.
    ''' </summary>
    Private Function Load_Zero(s_File As String) As Boolean
        Dim b_Error As Boolean = False
        Dim s_Str_ As String = ""
        Dim s_Gr_ As String = ""
        Dim s_ As String = ""
        Dim i_Str_ As String = ""
        Dim i_Gr As String = ""

        '1- Определяем s_Str_
        s_Str_ = STAT_FFF.Tree_View.SelectedNode.Text
        s_Str_ = F_Str(s_Str_, ")", s_).ToString.Trim

        '2- Определяем строку_из_TEXT и столбец_из_TEXT
        '2-1- Строка
        i_Str_ = NN_Back(s_Str_)
        '2-2- Столбец
        s_Str_ = F_Str(s_Str_, ",", s_).ToString.Trim
        i_Gr = NN_Back(s_Str_)

        ' The strings convert implicitly to Integer in the call below. i_Gr binds to the parameter
        ' i_Str (rows) and i_Str_ to the parameter i_Gr (columns), so the first number read
        ' becomes the column count.
        If IsNumeric(i_Gr) = True And IsNumeric(i_Str_) = True Then
            '4- Формируем таблицу
            Ini_Data_Zero(Data_ZERO, i_Gr, i_Str_)

            '5- Расставляем цвета!
            Colors_Zero(s_File)
        Else
            '3- Защита от плохого файла ошибка
            b_Error = True
        End If

        Return b_Error
    End Function

    ''' <summary>
    ''' Rebuilds Data_Grid with i_Gr columns headed гр.1, гр.2 and so on, and i_Str rows headed 1, 2
    ''' and so on; for example, i_Str 2 and i_Gr 3 give a 2 by 3 grid of blank, uncoloured cells
    ''' ready for Colors_Zero. The flag is never set, so it returns False.
    ''' </summary>
    Private Function Ini_Data_Zero(ByRef Data_Grid As DataGridView, ByVal i_Str As Integer, ByVal i_Gr As Integer) As Boolean
        '
        ' Таблица нулевых
        '
        ' Назначение : Формируем таблица
        '
        Dim b_Error As Boolean
        Dim Data_Col As DataGridViewTextBoxColumn
        Dim Data_Str As DataGridViewRow
        Dim i_Gr_ As Integer = 0
        Dim s_ As String = ""

        'Define GRID
        With Data_Grid
            ' The grid is hidden while it is rebuilt; setting ColumnCount to 0 drops the previous
            ' columns, so a reload does not stack new ones beside them.
            .Visible = False
            .RowCount = 1
            .ColumnCount = 0
            .Refresh()

            'Define COLUMNS
            For i_Gr_ = 0 To i_Gr - 1
                Data_Col = New DataGridViewTextBoxColumn
                Data_Col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                Data_Col.SortMode = DataGridViewColumnSortMode.NotSortable
                ' Narrow, unsortable columns suit cells that the Colors_ functions fill with a
                ' single character.
                Data_Col.Width = 33
                Data_Col.HeaderText = "гр." & (i_Gr_ + 1)
                .Columns.Add(Data_Col)
            Next

            .Visible = True
            .Focus()

            'ROWS
            For i_Gr_ = 0 To i_Str - 1
                Data_Str = New DataGridViewRow()
                ' Row headers are 1-based, like the гр. column headers.
                Data_Str.HeaderCell.Value = CStr(i_Gr_ + 1)
                .Rows.Add(Data_Str)
            Next

            .Visible = True


        End With

        Return b_Error
    End Function

    ''' <summary>
    ''' s_File_ is the base path without extension. Each companion file is found by appending its
    ''' extension, and its box shows the whole file in the system default encoding or is hidden when
    ''' the file is absent. A grid is hidden only when its file is missing; when the file exists,
    ''' the grid becomes visible once its Ini_Data_ function runs. The function always returns
    ''' False.
    ''' </summary>
    Private Function Load_Ctrls(s_File_ As String) As Boolean
        Dim b_Error As Boolean = False
        Dim s_File As String = s_File_
        Dim s_Text As String = ""

        '0-1- Log
        s_File = s_File_ & ".LOG"
        If System.IO.File.Exists(s_File) = True Then
            s_Text = System.IO.File.ReadAllText(s_File, System.Text.Encoding.Default)
            Text_LOG.Text = s_Text
            Text_LOG.Visible = True
        Else
            Text_LOG.Visible = False
        End If

        '0-2- Log+
        s_File = s_File_ & ".LOG+"
        If System.IO.File.Exists(s_File) = True Then
            s_Text = System.IO.File.ReadAllText(s_File, System.Text.Encoding.Default)
            Text_LOG_Plus.Text = s_Text
            Text_LOG_Plus.Visible = True
        Else
            Text_LOG_Plus.Visible = False
        End If

        '0-3- CALC
        s_File = s_File_ & ".CALC"
        If System.IO.File.Exists(s_File) = True Then
            s_Text = System.IO.File.ReadAllText(s_File, System.Text.Encoding.Default)
            Text_CALC.Text = s_Text
            Text_CALC.Visible = True
        Else
            Text_CALC.Visible = False
        End If

        '0-4- CALC+
        s_File = s_File_ & ".CALC+"
        If System.IO.File.Exists(s_File) = True Then
            s_Text = System.IO.File.ReadAllText(s_File, System.Text.Encoding.Default)
            ' The .CALC+ text goes to Text_CALC1.
            Text_CALC1.Text = s_Text
            Text_CALC1.Visible = True
        Else
            Text_CALC1.Visible = False
        End If


        '0-?- OLD
        s_File = s_File_ & ".OLD"
        If System.IO.File.Exists(s_File) = True Then
            s_Text = System.IO.File.ReadAllText(s_File, System.Text.Encoding.Default)
            Text_OLD.Text = s_Text
            Text_OLD.Visible = True
        Else
            Text_OLD.Visible = False
        End If

        '1-1- ZERO
        s_File = s_File_ & ".ZERO"
        ' Both grids also depend on the selected tree node, which Load_Zero and Load_DEC read
        ' again.
        If System.IO.File.Exists(s_File) = True Then
            'Загружаем нулевые
            Load_Zero(s_File)
        Else
            Data_ZERO.Visible = False
        End If

        '2-2- DEC
        s_File = s_File_ & ".DEC"
        If System.IO.File.Exists(s_File) = True Then
            'Загружаем десятичные
            Load_DEC(s_File)
        Else
            Data_DEC.Visible = False
        End If


        Return b_Error
    End Function

    ''' <summary>
    ''' Parses the node text and passes the arguments in the same order as Load_Zero, but builds
    ''' Data_DEC and hands the file to Colors_DEC.
    ''' </summary>
    Private Function Load_DEC(s_File As String) As Boolean
        Dim b_Error As Boolean = False
        Dim s_Str_ As String = ""
        Dim s_Gr_ As String = ""
        Dim s_ As String = ""
        Dim i_Str_ As String = ""
        Dim i_Gr As String = ""

        '1- Определяем s_Str_
        s_Str_ = STAT_FFF.Tree_View.SelectedNode.Text
        s_Str_ = F_Str(s_Str_, ")", s_).ToString.Trim

        '2- Определяем строку_из_TEXT и столбец_из_TEXT
        '2-1- Строка
        i_Str_ = NN_Back(s_Str_)
        '2-2- Столбец
        s_Str_ = F_Str(s_Str_, ",", s_).ToString.Trim
        i_Gr = NN_Back(s_Str_)

        If IsNumeric(i_Gr) = True And IsNumeric(i_Str_) = True Then
            '4- Формируем таблицу
            Ini_Data_DEC(Data_DEC, i_Gr, i_Str_)

            '5- Расставляем цвета!
            Colors_DEC(s_File)
        Else
            '3- Защита от плохого файла ошибка
            b_Error = True
        End If

        Return b_Error
    End Function
    ''' <summary>
    ''' Builds Data_DEC exactly as Ini_Data_Zero builds its grid, with the same reset, widths and
    ''' headers, before Colors_DEC fills it; it returns False.
    ''' </summary>
    Private Function Ini_Data_DEC(ByRef Data_Grid As DataGridView, ByVal i_Str As Integer, ByVal i_Gr As Integer) As Boolean
        '
        ' Таблица десятичных
        '
        ' Назначение : Формируем таблица
        '
        Dim b_Error As Boolean
        Dim Data_Col As DataGridViewTextBoxColumn
        Dim Data_Str As DataGridViewRow
        Dim i_Gr_ As Integer = 0
        Dim s_ As String = ""

        'Define GRID
        With Data_Grid
            .Visible = False
            .RowCount = 1
            .ColumnCount = 0
            .Refresh()

            'Define COLUMNS
            For i_Gr_ = 0 To i_Gr - 1
                Data_Col = New DataGridViewTextBoxColumn
                Data_Col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                Data_Col.SortMode = DataGridViewColumnSortMode.NotSortable
                Data_Col.Width = 33
                Data_Col.HeaderText = "гр." & (i_Gr_ + 1)
                .Columns.Add(Data_Col)
            Next

            .Visible = True
            .Focus()

            'ROWS
            For i_Gr_ = 0 To i_Str - 1
                Data_Str = New DataGridViewRow()
                Data_Str.HeaderCell.Value = CStr(i_Gr_ + 1)
                .Rows.Add(Data_Str)
            Next

            .Visible = True


        End With

        Return b_Error
    End Function

    ''' <summary>
    ''' Walks .DEC lines with the same row and column mapping and bounds as Colors_Zero. It marks
    ''' each character that IsNumeric accepts, such as a digit, as a blue cell with yellow text that
    ''' shows the character itself.
    ''' </summary>
    Private Function Colors_DEC(s_File As String) As Boolean
        Dim s_Line_TEXT() As String = Nothing
        Dim b_Error As Boolean
        Dim s_Str_ As String = ""
        Dim c_Line_Str As Char
        Dim i_COL_Str As Integer
        Dim i_COL As Integer
        Dim i_ROW As Integer = 0
        Dim i_ As Integer
        Dim j_ As Integer

        '1- Чтение файла и помещение его в ARRAY
        s_Line_TEXT = IO.File.ReadAllLines(s_File, System.Text.Encoding.Default)

        '2- Защита от пустого файла
        If s_Line_TEXT.Length = 0 Then
            'Пустой файл -> Убираем цвет
            With Data_DEC
                ' For an empty file, colours are reset and values kept, as in Colors_Zero.
                For i_ = 0 To .RowCount - 1
                    For j_ = 0 To .ColumnCount - 1
                        'Color
                        .Rows(i_).Cells(j_).Style.BackColor = Color.White
                        .Rows(i_).Cells(j_).Style.ForeColor = Color.Black
                    Next
                Next
            End With
        Else
            'Не пустой файл -> Отмечаем десятичные позиции

            'Определяем размеры сетки
            With Data_DEC
                i_COL_Str = .ColumnCount
                i_COL = .RowCount
            End With

            'Цикл по исходному массиву
            For i_ = 0 To s_Line_TEXT.GetUpperBound(0)
                'Отмечаем линию
                If i_ROW < i_COL Then
                    '1- Определяем СТРОКУ
                    s_Str_ = s_Line_TEXT(i_)

                    If s_Str_.Length > 0 Then
                        '2- Цикл по символам
                        For j_ = 0 To s_Str_.Length - 1
                            '2-1- Очередной символ
                            c_Line_Str = s_Str_.Substring(j_, 1)

                            '2-2- Проверка выхода за занчения
                            If j_ >= i_COL_Str Then
                                Exit For
                            End If

                            '2-3- Перекраска
                            If IsNumeric(c_Line_Str) Then
                                'Color
                                With Data_DEC.Rows(i_ROW)
                                    .Cells(j_).Style.BackColor = Color.Blue
                                    .Cells(j_).Style.ForeColor = Color.Yellow
                                    .Cells(j_).Value = c_Line_Str
                                End With
                            End If

                        Next j_
                    End If
                End If
                i_ROW += 1
            Next i_
        End If

        'Exit from Program!
        Return b_Error
    End Function

    ''' <summary>
    ''' Does no work and always returns False; nothing in this class calls it.
    ''' </summary>
    Private Function F_() As Boolean
        Dim b_Error As Boolean = False


        Return b_Error
    End Function

End Class
