' Stand-in for Microsoft Excel (ProgId Excel.Application), a host program that is not rebuilt:
' only the members the program calls. Evaluate computes the formulas the program builds.
<ComVisible(True), ProgId("Excel.Application")>
Public Class ExcelApplication
    Public Property Visible As Boolean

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
