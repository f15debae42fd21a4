' Stand-in for Microsoft Word (ProgId Word.Application), a host program that is not rebuilt:
' only the members the program calls. A document is its file's text (a .DOC template here is a
' text file): Find/Replace act on that text, a table is a run of lines holding tabs (one row a
' line, cells split by tabs), the selection is a stretch of that text, and Save writes it back.
<ComVisible(True), ProgId("Word.Application")>
Public Class WordApplication
    Public Property Visible As Boolean
    Public ReadOnly Property Documents As New WordDocuments

    Public Sub Quit()
        Visible = False
    End Sub
End Class

Public Class WordDocuments
    Public Function Open(ByVal FileName As Object) As WordDocument
        Return New WordDocument(CStr(FileName))
    End Function
End Class

Public Class WordDocument
    Public ReadOnly FullName As String
    Public Text As String
    Private ReadOnly Bom() As Byte
    Friend Shared Clipboard As String = ""
    Private ReadOnly Win As WordWindow

    Public Sub New(ByVal s_Path As String)
        FullName = s_Path
        Dim a() As Byte = File.ReadAllBytes(s_Path)
        Dim pre() As Byte = System.Text.Encoding.Default.GetPreamble()
        Bom = If(pre.Length > 0 AndAlso a.Take(pre.Length).SequenceEqual(pre), pre, New Byte() {})
        Text = System.Text.Encoding.Default.GetString(a, Bom.Length, a.Length - Bom.Length)
        Win = New WordWindow(Me)
    End Sub

    ''' <summary>The whole text (a new range each time, as in Word).</summary>
    Public ReadOnly Property Range As WordRange
        Get
            Return New WordRange(Me, 0, -1)
        End Get
    End Property

    Public ReadOnly Property Tables As WordTables
        Get
            Return New WordTables(Me)
        End Get
    End Property

    Public ReadOnly Property Windows As WordWindows
        Get
            Return New WordWindows(Win)
        End Get
    End Property

    Public Sub Save()
        ' Written back as read: in the system code page, with a byte-order mark only if it had one.
        File.WriteAllBytes(FullName, Bom.Concat(System.Text.Encoding.Default.GetBytes(Text)).ToArray())
    End Sub

    ''' <summary>Start and end (with its line break) of each line of the text.</summary>
    Friend Function Lines() As List(Of Integer())
        Dim a As New List(Of Integer())
        Dim p As Integer = 0
        Do While p < Text.Length
            Dim e As Integer = Text.IndexOf(vbLf, p)
            e = If(e < 0, Text.Length, e + 1)
            a.Add({p, e})
            p = e
        Loop
        Return a
    End Function

    ''' <summary>Each table: the lines of one run of consecutive lines that hold a tab.</summary>
    Friend Function TableRows() As List(Of List(Of Integer()))
        Dim a As New List(Of List(Of Integer()))
        Dim run As List(Of Integer()) = Nothing
        For Each l In Lines()
            If Text.Substring(l(0), l(1) - l(0)).Contains(vbTab) Then
                If run Is Nothing Then run = New List(Of Integer()) : a.Add(run)
                run.Add(l)
            Else
                run = Nothing
            End If
        Next
        Return a
    End Function
End Class

''' <summary>A stretch of the text; End -1 means up to the end of the text, whatever it becomes.</summary>
Public Class WordRange
    Friend ReadOnly Doc As WordDocument
    Public Start As Integer
    Public [End] As Integer

    Friend Sub New(ByVal o_Doc As WordDocument, ByVal i_Start As Integer, ByVal i_End As Integer)
        Doc = o_Doc : Start = i_Start : [End] = i_End
    End Sub

    Friend ReadOnly Property Last As Integer
        Get
            Return If([End] < 0, Doc.Text.Length, [End])
        End Get
    End Property

    Public Property Text As String
        Get
            Return Doc.Text.Substring(Start, Last - Start)
        End Get
        Set(ByVal value As String)
            Dim i_Last As Integer = Last
            Doc.Text = Doc.Text.Substring(0, Start) & value & Doc.Text.Substring(i_Last)
            If [End] >= 0 Then [End] = Start + value.Length
        End Set
    End Property

    Public ReadOnly Property Find As WordFind
        Get
            Return New WordFind(Me)
        End Get
    End Property
End Class

Public Class WordFind
    Private ReadOnly Rng As WordRange
    Public Property Text As String = ""
    Public ReadOnly Property Replacement As New WordReplacement

    Friend Sub New(ByVal o_Rng As WordRange)
        Rng = o_Rng
    End Sub

    Public Sub ClearFormatting()
    End Sub

    ''' <summary>Replace 2 (wdReplaceAll) replaces every match in the range, 1 the first, 0 none;
    ''' matching ignores case, as Word's default. True when the text was found.</summary>
    Public Function Execute(Optional ByVal Replace As Integer = 0) As Boolean
        Dim b_Found As Boolean = False
        If String.IsNullOrEmpty(Text) Then Return False
        Dim p As Integer = Rng.Start
        Do
            Dim i As Integer = Rng.Doc.Text.IndexOf(Text, p, Rng.Last - p, StringComparison.OrdinalIgnoreCase)
            If i < 0 Then Exit Do
            b_Found = True
            If Replace = 0 Then Exit Do
            Rng.Doc.Text = Rng.Doc.Text.Substring(0, i) & Replacement.Text & Rng.Doc.Text.Substring(i + Text.Length)
            If Rng.End >= 0 Then Rng.End += Replacement.Text.Length - Text.Length
            p = i + Replacement.Text.Length
        Loop While Replace = 2
        Return b_Found
    End Function
End Class

Public Class WordReplacement
    Private s_Text As String = ""

    ''' <summary>Nothing (a VB String can be Nothing) is the empty text.</summary>
    Public Property Text As String
        Get
            Return s_Text
        End Get
        Set(ByVal value As String)
            s_Text = If(value, "")
        End Set
    End Property

    Public Sub ClearFormatting()
    End Sub
End Class

Public Class WordTables
    Private ReadOnly Doc As WordDocument

    Friend Sub New(ByVal o_Doc As WordDocument)
        Doc = o_Doc
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Doc.TableRows().Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As WordTable
        Get
            If Index < 1 OrElse Index > Count Then Throw New ArgumentOutOfRangeException("Index")
            Return New WordTable(Doc, Index)
        End Get
    End Property
End Class

''' <summary>The Index-th table, found again in the text on each use (rows come and go).</summary>
Public Class WordTable
    Private ReadOnly Doc As WordDocument
    Private ReadOnly Index As Integer

    Friend Sub New(ByVal o_Doc As WordDocument, ByVal i_Index As Integer)
        Doc = o_Doc : Index = i_Index
    End Sub

    Public ReadOnly Property Rows As WordRows
        Get
            Return New WordRows(Doc, Doc.TableRows()(Index - 1))
        End Get
    End Property
End Class

Public Class WordRows
    Private ReadOnly Doc As WordDocument
    Private ReadOnly Lines As List(Of Integer())

    Friend Sub New(ByVal o_Doc As WordDocument, ByVal a_Lines As List(Of Integer()))
        Doc = o_Doc : Lines = a_Lines
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Lines.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As WordRow
        Get
            If Index < 1 OrElse Index > Lines.Count Then Throw New ArgumentOutOfRangeException("Index")
            Return New WordRow(Doc, Lines(Index - 1)(0), Lines(Index - 1)(1))
        End Get
    End Property
End Class

''' <summary>A row: one line, its line break included.</summary>
Public Class WordRow
    Private ReadOnly Doc As WordDocument
    Private ReadOnly Start, Last As Integer

    Friend Sub New(ByVal o_Doc As WordDocument, ByVal i_Start As Integer, ByVal i_Last As Integer)
        Doc = o_Doc : Start = i_Start : Last = i_Last
    End Sub

    Public ReadOnly Property Cells As WordCells
        Get
            Return New WordCells(Doc.Text.Substring(Start, Last - Start).TrimEnd(vbCr(0), vbLf(0)).Split(vbTab(0)))
        End Get
    End Property

    Public Sub [Select]()
        Dim o_Sel As WordSelection = Doc.Windows(1).Selection
        o_Sel.Start = Start : o_Sel.End = Last
    End Sub
End Class

Public Class WordCells
    Private ReadOnly Texts() As String

    Friend Sub New(ByVal a_Texts() As String)
        Texts = a_Texts
    End Sub

    ''' <summary>A cell's range text ends with Word's end-of-cell mark (Chr 13, Chr 7).</summary>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As WordCell
        Get
            Return New WordCell With {.Range = New WordCellRange With {.Text = Texts(Index - 1) & vbCr & ChrW(7)}}
        End Get
    End Property
End Class

Public Class WordCell
    Public Property Range As WordCellRange
End Class

Public Class WordCellRange
    Public Property Text As String
End Class

Public Class WordWindows
    Private ReadOnly Win As WordWindow

    Friend Sub New(ByVal o_Win As WordWindow)
        Win = o_Win
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As WordWindow
        Get
            If Index <> 1 Then Throw New ArgumentOutOfRangeException("Index")
            Return Win
        End Get
    End Property
End Class

Public Class WordWindow
    Public ReadOnly Property Selection As WordSelection

    Friend Sub New(ByVal o_Doc As WordDocument)
        Selection = New WordSelection(o_Doc)
    End Sub
End Class

''' <summary>The one selection of a window: a range that Copy/Cut/Paste and MoveDown work on.</summary>
Public Class WordSelection
    Inherits WordRange

    Friend Sub New(ByVal o_Doc As WordDocument)
        MyBase.New(o_Doc, 0, 0)
    End Sub

    Public Sub Copy()
        WordDocument.Clipboard = Text
    End Sub

    Public Sub Cut()
        Copy()
        Text = ""
    End Sub

    ''' <summary>Replaces the selection with the copied text and leaves the cursor after it.</summary>
    Public Sub Paste()
        Text = WordDocument.Clipboard
        Start = [End]
    End Sub

    ''' <summary>Unit 5 (wdLine): the cursor goes to the start of the line Count lines below the
    ''' selection's last line (or to the end of the text).</summary>
    Public Sub MoveDown(Optional ByVal Unit As Integer = 5, Optional ByVal Count As Integer = 1)
        Dim p As Integer = If([End] > Start, [End] - 1, Start)
        For i As Integer = 1 To Count
            Dim e As Integer = Doc.Text.IndexOf(vbLf, p)
            p = If(e < 0, Doc.Text.Length, e + 1)
        Next
        Start = p : [End] = p
    End Sub
End Class
