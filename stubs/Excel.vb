' Stand-in for Microsoft Excel (ProgId Excel.Application), a host program that is not rebuilt:
' only the members the program calls. Evaluate computes the formulas the program builds; .xls
' workbooks are read and written through NPOI. An .HTM is opened only for showing: its path is kept.
<ComVisible(True), ProgId("Excel.Application")>
Public Class ExcelApplication
    ''' <summary>
    ''' Setting Visible shows no window here, whereas Excel shows or hides its main window.
    ''' </summary>
    Public Property Visible As Boolean
    Public ReadOnly Property Workbooks As New ExcelWorkbooks(Me)
    Friend p_Active As ExcelWorkbook

    Public ReadOnly Property ActiveWorkbook As ExcelWorkbook
        Get
            Return p_Active
        End Get
    End Property

    ''' <summary>
    ''' The open workbooks are dropped without saving or asking, whereas Excel asks about unsaved
    ''' changes unless its alerts are turned off.
    ''' </summary>
    Public Sub Quit()
        Workbooks.List.Clear()
        p_Active = Nothing
    End Sub

    ' Excel's error values as Evaluate hands them back: #DIV/0! and #VALUE!.
    Private Const ErrDiv0 As Integer = -2146826281
    Private Const ErrValue As Integer = -2146826273

    Private s_Expr As String
    Private i_Pos As Integer

    Private Class EvalError
        Inherits Exception
        Public Code As Integer
        Public Sub New(ByVal c As Integer)
            Code = c
        End Sub
    End Class

    ' Numbers (decimal point or comma), + - * /, parentheses, unary signs, = <> < > <= >=,
    ' infix AND / OR. A Double for arithmetic, a Boolean for comparisons and AND / OR.
    Public Function Evaluate(ByVal s As String) As Object
        ' A cell reference, defined name, function call or quoted text in s gives #VALUE! here,
        ' whereas Excel's Evaluate works these out.
        s_Expr = s.Replace(" ", "").ToUpperInvariant()
        i_Pos = 0
        Try
            Dim v As Object = E_Or()
            If i_Pos < s_Expr.Length Then Return ErrValue
            Return v
        Catch ex As EvalError
            Return ex.Code
        End Try
    End Function

    Private Function Ahead(ByVal t As String) As Boolean
        If String.CompareOrdinal(s_Expr, i_Pos, t, 0, t.Length) = 0 Then
            i_Pos += t.Length
            Return True
        End If
        Return False
    End Function

    Private Shared Function ToBool(ByVal v As Object) As Boolean
        If TypeOf v Is Boolean Then Return CBool(v)
        Return CDbl(v) <> 0
    End Function

    Private Shared Function ToNum(ByVal v As Object) As Double
        If TypeOf v Is Boolean Then Return If(CBool(v), 1.0, 0.0)
        Return CDbl(v)
    End Function

    Private Function E_Or() As Object
        Dim v As Object = E_And()
        While Ahead("OR")
            Dim r As Object = E_And()
            v = ToBool(v) Or ToBool(r)
        End While
        Return v
    End Function

    Private Function E_And() As Object
        Dim v As Object = E_Cmp()
        While Ahead("AND")
            Dim r As Object = E_Cmp()
            v = ToBool(v) And ToBool(r)
        End While
        Return v
    End Function

    Private Function E_Cmp() As Object
        Dim v As Object = E_Add()
        Do
            Dim op As String = Nothing
            For Each t As String In {"<>", "<=", ">=", "=", "<", ">"}
                If Ahead(t) Then op = t : Exit For
            Next
            If op Is Nothing Then Return v
            Dim a As Double = ToNum(v), b As Double = ToNum(E_Add())
            Select Case op
                Case "<>" : v = a <> b
                Case "<=" : v = a <= b
                Case ">=" : v = a >= b
                Case "=" : v = a = b
                Case "<" : v = a < b
                Case Else : v = a > b
            End Select
        Loop
    End Function

    Private Function E_Add() As Object
        Dim v As Object = E_Mul()
        Do
            If Ahead("+") Then
                v = ToNum(v) + ToNum(E_Mul())
            ElseIf Ahead("-") Then
                v = ToNum(v) - ToNum(E_Mul())
            Else
                Return v
            End If
        Loop
    End Function

    Private Function E_Mul() As Object
        Dim v As Object = E_Unary()
        Do
            If Ahead("*") Then
                v = ToNum(v) * ToNum(E_Unary())
            ElseIf Ahead("/") Then
                Dim d As Double = ToNum(E_Unary())
                If d = 0 Then Throw New EvalError(ErrDiv0)
                v = ToNum(v) / d
            Else
                Return v
            End If
        Loop
    End Function

    Private Function E_Unary() As Object
        If Ahead("+") Then Return ToNum(E_Unary())
        If Ahead("-") Then Return -ToNum(E_Unary())
        If Ahead("(") Then
            Dim v As Object = E_Or()
            If Not Ahead(")") Then Throw New EvalError(ErrValue)
            Return v
        End If
        Dim i0 As Integer = i_Pos
        While i_Pos < s_Expr.Length AndAlso (Char.IsDigit(s_Expr(i_Pos)) OrElse s_Expr(i_Pos) = "."c OrElse s_Expr(i_Pos) = ","c)
            i_Pos += 1
        End While
        Dim n As Double
        If i_Pos = i0 OrElse Not Double.TryParse(s_Expr.Substring(i0, i_Pos - i0).Replace(",", "."), Globalization.NumberStyles.AllowDecimalPoint, Globalization.CultureInfo.InvariantCulture, n) Then
            Throw New EvalError(ErrValue)
        End If
        Return n
    End Function
End Class

Public Class ExcelWorkbooks
    Friend ReadOnly App As ExcelApplication
    Friend ReadOnly List As New List(Of ExcelWorkbook)

    Friend Sub New(ByVal o As ExcelApplication)
        App = o
    End Sub

    Public Function Open(ByVal Filename As String) As ExcelWorkbook
        Dim wb As New ExcelWorkbook(Me, Filename)
        List.Add(wb)
        App.p_Active = wb
        Return wb
    End Function
End Class

Public Class ExcelWorkbook
    Friend ReadOnly Owner As ExcelWorkbooks
    Friend ReadOnly FullName As String
    Friend ReadOnly Book As HSSFWorkbook
    ' Styles of other workbooks, cloned into this one by Copy.
    Friend ReadOnly Styles As New Dictionary(Of ICellStyle, ICellStyle)

    Friend Sub New(ByVal o As ExcelWorkbooks, ByVal s_Path As String)
        Owner = o
        FullName = s_Path
        Using fs As New FileStream(s_Path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            If Not s_Path.ToUpperInvariant().EndsWith(".HTM") Then Book = New HSSFWorkbook(fs)
        End Using
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return FullName.Substring(FullName.LastIndexOfAny("\/".ToCharArray) + 1)
        End Get
    End Property

    Public ReadOnly Property Worksheets As ExcelSheets
        Get
            Return New ExcelSheets(Me)
        End Get
    End Property

    Public ReadOnly Property Sheets As ExcelSheets
        Get
            Return New ExcelSheets(Me)
        End Get
    End Property

    Public Sub Save()
        SaveCopyAs(FullName)
    End Sub

    Public Sub SaveCopyAs(ByVal Filename As String)
        Try
            HSSFFormulaEvaluator.EvaluateAllFormulaCells(Book)
        Catch ex As Exception
        End Try
        Book.ForceFormulaRecalculation = True
        Using fs As New FileStream(Filename, FileMode.Create, FileAccess.Write)
            Book.Write(fs)
        End Using
    End Sub

    ''' <summary>
    ''' Changes made since the last Save are dropped without asking, and no SaveChanges argument is
    ''' taken, whereas Excel asks whether to save them.
    ''' </summary>
    Public Sub Close()
        Owner.List.Remove(Me)
        If Owner.App.p_Active Is Me Then Owner.App.p_Active = Owner.List.LastOrDefault()
    End Sub

    Friend Function StyleFrom(ByVal st As ICellStyle, ByVal src As ExcelWorkbook) As ICellStyle
        If src Is Me Then Return st
        If Not Styles.ContainsKey(st) Then
            Styles(st) = Book.CreateCellStyle()
            Styles(st).CloneStyleFrom(st)
        End If
        Return Styles(st)
    End Function
End Class

Public Class ExcelSheets
    Friend ReadOnly Wb As ExcelWorkbook

    Friend Sub New(ByVal o As ExcelWorkbook)
        Wb = o
    End Sub

    ''' <summary>
    ''' This stub takes only a 1-based number, whereas Excel's Sheets and Worksheets also take a
    ''' sheet name.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As ExcelWorksheet
        Get
            Return New ExcelWorksheet(Wb, Wb.Book.GetSheetAt(Index - 1))
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return Wb.Book.NumberOfSheets
        End Get
    End Property
End Class

Public Class ExcelWorksheet
    Friend ReadOnly Wb As ExcelWorkbook
    Friend ReadOnly Sh As ISheet

    Friend Sub New(ByVal o As ExcelWorkbook, ByVal s As ISheet)
        Wb = o
        Sh = s
    End Sub

    Public Property Name As String
        Get
            Return Sh.SheetName
        End Get
        Set(ByVal value As String)
            Wb.Book.SetSheetName(Wb.Book.GetSheetIndex(Sh), value)
        End Set
    End Property

    Public Sub Activate()
        Wb.Book.SetActiveSheet(Wb.Book.GetSheetIndex(Sh))
    End Sub

    Public Sub Protect(ByVal Password As String)
        Sh.ProtectSheet(Password)
    End Sub

    ' Copies the sheet right after the sheet given, in that sheet's workbook.
    Public Sub Copy(ByVal After As ExcelWorksheet)
        Dim dst As HSSFWorkbook = After.Wb.Book
        Dim s As String = Sh.SheetName
        If dst Is Wb.Book Then
            s = dst.CloneSheet(dst.GetSheetIndex(Sh)).SheetName
        Else
            Dim n As Integer = 1
            While dst.GetSheet(s) IsNot Nothing
                n += 1
                s = Sh.SheetName & " (" & n & ")"
            End While
            DirectCast(Sh, HSSFSheet).CopyTo(dst, s, True, True)
        End If
        dst.SetSheetOrder(s, dst.GetSheetIndex(After.Sh) + 1)
    End Sub

    ' From the first to the last row and column holding cells.
    Public ReadOnly Property UsedRange As ExcelRange
        Get
            Dim c1 As Integer = Integer.MaxValue, c2 As Integer = -1
            For r As Integer = Sh.FirstRowNum To Sh.LastRowNum
                Dim row As IRow = Sh.GetRow(r)
                If row IsNot Nothing AndAlso row.LastCellNum > 0 Then
                    c1 = Math.Min(c1, row.FirstCellNum)
                    c2 = Math.Max(c2, row.LastCellNum - 1)
                End If
            Next
            If c2 < 0 Then Return New ExcelRange(Me, 0, 0, 0, 0)
            Return New ExcelRange(Me, Sh.FirstRowNum, c1, Sh.LastRowNum, c2)
        End Get
    End Property

    ' Range("B7"), Range("A1:C3") or Range("A1", "C3").
    Public Function Range(ByVal Cell1 As String, Optional ByVal Cell2 As String = Nothing) As ExcelRange
        ' Only A1-style cells with up to two column letters are taken here. A defined name, a
        ' three-letter column or a whole-column reference such as "A:A" throws ArgumentException,
        ' unlike Excel.
        If Cell2 Is Nothing AndAlso Cell1.Contains(":") Then
            Cell2 = Cell1.Substring(Cell1.IndexOf(":") + 1)
            Cell1 = Cell1.Substring(0, Cell1.IndexOf(":"))
        End If
        Dim a As CellReference = Ref(Cell1), b As CellReference = Ref(If(Cell2, Cell1))
        Return New ExcelRange(Me, Math.Min(a.Row, b.Row), Math.Min(a.Col, b.Col), Math.Max(a.Row, b.Row), Math.Max(a.Col, b.Col))
    End Function

    Private Shared Function Ref(ByVal s As String) As CellReference
        If Not Text.RegularExpressions.Regex.IsMatch(s.Trim(), "^\$?[A-Za-z]{1,2}\$?[0-9]{1,5}$") Then
            Throw New ArgumentException("Недопустимая ссылка на ячейку: " & s)
        End If
        Return New CellReference(s.Trim().ToUpperInvariant())
    End Function

    Friend Function Cell(ByVal r As Integer, ByVal c As Integer, ByVal b_Create As Boolean) As ICell
        Dim row As IRow = Sh.GetRow(r)
        If row Is Nothing Then
            If Not b_Create Then Return Nothing
            row = Sh.CreateRow(r)
        End If
        Dim cl As ICell = row.GetCell(c)
        If cl Is Nothing AndAlso b_Create Then cl = row.CreateCell(c)
        Return cl
    End Function
End Class

' A rectangle of cells (0-based bounds). Kind says what Count, Item and For Each walk: cells
' (row by row), rows or columns.
Public Class ExcelRange
    Implements IEnumerable
    Friend ReadOnly Ws As ExcelWorksheet
    Friend ReadOnly R1, C1, R2, C2 As Integer
    Friend ReadOnly Kind As String

    Friend Sub New(ByVal o As ExcelWorksheet, ByVal r_1 As Integer, ByVal c_1 As Integer, ByVal r_2 As Integer, ByVal c_2 As Integer, Optional ByVal s_Kind As String = "Cells")
        Ws = o : R1 = r_1 : C1 = c_1 : R2 = r_2 : C2 = c_2 : Kind = s_Kind
    End Sub

    Public ReadOnly Property Rows As ExcelRange
        Get
            Return New ExcelRange(Ws, R1, C1, R2, C2, "Rows")
        End Get
    End Property

    Public ReadOnly Property Columns As ExcelRange
        Get
            Return New ExcelRange(Ws, R1, C1, R2, C2, "Columns")
        End Get
    End Property

    Public ReadOnly Property Cells As ExcelRange
        Get
            Return New ExcelRange(Ws, R1, C1, R2, C2)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Select Case Kind
                Case "Rows" : Return R2 - R1 + 1
                Case "Columns" : Return C2 - C1 + 1
                Case Else : Return (R2 - R1 + 1) * (C2 - C1 + 1)
            End Select
        End Get
    End Property

    ' Cells(i) counts along the rows, past the range's end as Excel does; Cells(i, j) is row i, column j.
    Default Public ReadOnly Property Item(ByVal RowIndex As Integer, Optional ByVal ColumnIndex As Object = Nothing) As ExcelRange
        Get
            Dim r As Integer, c As Integer
            If ColumnIndex IsNot Nothing Then
                r = R1 + RowIndex - 1 : c = C1 + CInt(ColumnIndex) - 1
            ElseIf Kind = "Rows" Then
                Return New ExcelRange(Ws, R1 + RowIndex - 1, C1, R1 + RowIndex - 1, C2)
            ElseIf Kind = "Columns" Then
                Return New ExcelRange(Ws, R1, C1 + RowIndex - 1, R2, C1 + RowIndex - 1)
            Else
                r = R1 + (RowIndex - 1) \ (C2 - C1 + 1) : c = C1 + (RowIndex - 1) Mod (C2 - C1 + 1)
            End If
            Return New ExcelRange(Ws, r, c, r, c)
        End Get
    End Property

    Public Iterator Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        For i As Integer = 1 To Count
            Yield Item(i)
        Next
    End Function

    ' One cell: its value (Nothing when empty); more: a 1-based two-dimensional array.
    Public Property Value As Object
        Get
            If R1 = R2 AndAlso C1 = C2 Then Return Get_(Ws.Cell(R1, C1, False))
            Dim a As Array = Array.CreateInstance(GetType(Object), {R2 - R1 + 1, C2 - C1 + 1}, {1, 1})
            For r As Integer = R1 To R2
                For c As Integer = C1 To C2
                    a.SetValue(Get_(Ws.Cell(r, c, False)), r - R1 + 1, c - C1 + 1)
                Next
            Next
            Return a
        End Get
        Set(ByVal v As Object)
            ' Every cell gets the whole value v, whereas Excel spreads a two-dimensional array
            ' over the range's cells.
            For r As Integer = R1 To R2
                For c As Integer = C1 To C2
                    Put(Ws.Cell(r, c, True), v)
                Next
            Next
        End Set
    End Property

    ' The first cell as shown, in its number format.
    Public ReadOnly Property Text As String
        Get
            Dim cl As ICell = Ws.Cell(R1, C1, False)
            If cl Is Nothing Then Return ""
            Return New DataFormatter(CultureInfo.CurrentCulture).FormatCellValue(cl, Ws.Wb.Book.GetCreationHelper().CreateFormulaEvaluator())
        End Get
    End Property

    Private Shared Function Get_(ByVal cl As ICell) As Object
        If cl Is Nothing Then Return Nothing
        Dim t As CellType = cl.CellType
        If t = CellType.Formula Then t = cl.CachedFormulaResultType
        Select Case t
            ' A date-formatted cell comes back as its Double here, whereas Excel's Value gives a
            ' Date.
            Case CellType.Numeric : Return cl.NumericCellValue
            ' An empty string, for example a formula result of "", comes back as Nothing here,
            ' whereas Excel gives "".
            Case CellType.String : Return If(cl.StringCellValue = "", Nothing, cl.StringCellValue)
            Case CellType.Boolean : Return cl.BooleanCellValue
            Case CellType.Error : Return -2146828288 + 2000 + cl.ErrorCellValue
            Case Else : Return Nothing
        End Select
    End Function

    ' As Excel takes a value: "" empties the cell, text that reads as a number becomes a number.
    Private Shared Sub Put(ByVal cl As ICell, ByVal v As Object)
        Dim d As Double
        cl.SetBlank()
        If v Is Nothing OrElse (TypeOf v Is String AndAlso CStr(v) = "") Then
        ElseIf TypeOf v Is Boolean Then
            cl.SetCellValue(CBool(v))
        ElseIf TypeOf v Is String AndAlso Not Double.TryParse(CStr(v), NumberStyles.Number, CultureInfo.CurrentCulture, d) Then
            cl.SetCellValue(CStr(v))
        Else
            cl.SetCellValue(CDbl(v))
        End If
    End Sub

    ' Values, formulas (their relative references moved along) and formats, from the top left of
    ' Destination on; merged areas inside the range go along.
    Public Sub Copy(ByVal Destination As ExcelRange)
        Dim dst As ExcelWorksheet = Destination.Ws
        Dim dr As Integer = Destination.R1 - R1, dc As Integer = Destination.C1 - C1
        For r As Integer = R1 To R2
            For c As Integer = C1 To C2
                Dim a As ICell = Ws.Cell(r, c, False)
                If a Is Nothing Then
                    Dim b0 As ICell = dst.Cell(r + dr, c + dc, False)
                    If b0 IsNot Nothing Then b0.Row.RemoveCell(b0)
                    Continue For
                End If
                Dim b As ICell = dst.Cell(r + dr, c + dc, True)
                b.SetBlank()
                b.CellStyle = dst.Wb.StyleFrom(a.CellStyle, Ws.Wb)
                Dim t As CellType = a.CellType
                ' When copying into another workbook, the formula's cached result is written as a
                ' plain value, whereas Excel keeps the formula.
                If t = CellType.Formula AndAlso dst.Wb IsNot Ws.Wb Then t = a.CachedFormulaResultType
                Select Case t
                    Case CellType.Formula : b.SetCellFormula(Shifted(a.CellFormula, dr, dc))
                    Case CellType.Numeric : b.SetCellValue(a.NumericCellValue)
                    Case CellType.String : b.SetCellValue(a.StringCellValue)
                    Case CellType.Boolean : b.SetCellValue(a.BooleanCellValue)
                    Case CellType.Error : b.SetCellErrorValue(a.ErrorCellValue)
                End Select
            Next
        Next
        For Each m As CellRangeAddress In Ws.Sh.MergedRegions.ToList()
            If m.FirstRow >= R1 AndAlso m.LastRow <= R2 AndAlso m.FirstColumn >= C1 AndAlso m.LastColumn <= C2 Then
                Dim n As New CellRangeAddress(m.FirstRow + dr, m.LastRow + dr, m.FirstColumn + dc, m.LastColumn + dc)
                For i As Integer = dst.Sh.NumMergedRegions - 1 To 0 Step -1
                    If dst.Sh.GetMergedRegion(i).Intersects(n) Then dst.Sh.RemoveMergedRegion(i)
                Next
                dst.Sh.AddMergedRegion(n)
            End If
        Next
    End Sub

    Private Function Shifted(ByVal f As String, ByVal dr As Integer, ByVal dc As Integer) As String
        Dim book As HSSFWorkbook = Ws.Wb.Book
        Dim a As Ptg() = HSSFFormulaParser.Parse(f, book, FormulaType.Cell, book.GetSheetIndex(Ws.Sh))
        For Each p As Ptg In a
            If TypeOf p Is RefPtgBase Then
                Dim q As RefPtgBase = DirectCast(p, RefPtgBase)
                If q.IsRowRelative Then q.Row += dr
                If q.IsColRelative Then q.Column += dc
            ElseIf TypeOf p Is AreaPtgBase Then
                Dim q As AreaPtgBase = DirectCast(p, AreaPtgBase)
                If q.IsFirstRowRelative Then q.FirstRow += dr
                If q.IsLastRowRelative Then q.LastRow += dr
                If q.IsFirstColRelative Then q.FirstColumn += dc
                If q.IsLastColRelative Then q.LastColumn += dc
            End If
        Next
        Return HSSFFormulaParser.ToFormulaString(book, a)
    End Function

    ' Contents and formats go; merged areas inside the range are undone.
    Public Sub Clear()
        For r As Integer = R1 To R2
            For c As Integer = C1 To C2
                Dim cl As ICell = Ws.Cell(r, c, False)
                If cl IsNot Nothing Then cl.Row.RemoveCell(cl)
            Next
        Next
        For i As Integer = Ws.Sh.NumMergedRegions - 1 To 0 Step -1
            Dim m As CellRangeAddress = Ws.Sh.GetMergedRegion(i)
            If m.FirstRow >= R1 AndAlso m.LastRow <= R2 AndAlso m.FirstColumn >= C1 AndAlso m.LastColumn <= C2 Then Ws.Sh.RemoveMergedRegion(i)
        Next
    End Sub

    ' The first cell whose text holds What (any case), or Nothing.
    Public Function Find(ByVal What As String) As ExcelRange
        ' The search runs from the top-left cell, row by row, and matches only text values, never
        ' numbers or booleans. Excel's Find starts after the top-left cell and also matches
        ' formulas.
        For Each o As ExcelRange In Cells
            Dim v As Object = o.Value
            If TypeOf v Is String AndAlso CStr(v).IndexOf(What, StringComparison.OrdinalIgnoreCase) >= 0 Then Return o
        Next
        Return Nothing
    End Function

    ' Replaces What (any case) inside the text of every cell.
    Public Function Replace(ByVal What As String, ByVal Replacement As String) As Boolean
        For Each o As ExcelRange In Cells
            Dim v As Object = o.Value
            ' Cells holding formulas are skipped, and the result is always True, whereas Excel's
            ' Replace also changes text inside formulas.
            If TypeOf v Is String AndAlso Ws.Cell(o.R1, o.C1, False).CellType = CellType.String AndAlso CStr(v).IndexOf(What, StringComparison.OrdinalIgnoreCase) >= 0 Then
                o.Value = Strings.Replace(CStr(v), What, Replacement, Compare:=CompareMethod.Text)
            End If
        Next
        Return True
    End Function

    Public ReadOnly Property Borders As ExcelBorders
        Get
            Return New ExcelBorders(Me)
        End Get
    End Property

    Public WriteOnly Property Locked As Boolean
        Set(ByVal v As Boolean)
            Style(CellUtil.LOCKED, v)
        End Set
    End Property

    Friend Sub Style(ByVal s_Prop As String, ByVal v As Object)
        For r As Integer = R1 To R2
            For c As Integer = C1 To C2
                CellUtil.SetCellStyleProperty(Ws.Cell(r, c, True), s_Prop, v)
            Next
        Next
    End Sub
End Class

Public Class ExcelBorders
    Private ReadOnly Rng As ExcelRange

    Friend Sub New(ByVal o As ExcelRange)
        Rng = o
    End Sub

    ' 1 (xlContinuous) draws thin lines on every side of each cell; any other value removes them.
    Public WriteOnly Property LineStyle As Integer
        Set(ByVal v As Integer)
            For Each s As String In {CellUtil.BORDER_TOP, CellUtil.BORDER_BOTTOM, CellUtil.BORDER_LEFT, CellUtil.BORDER_RIGHT}
                Rng.Style(s, If(v = 1, BorderStyle.Thin, BorderStyle.None))
            Next
        End Set
    End Property
End Class
