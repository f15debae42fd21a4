Imports System.Threading
Imports WindowsApplication1

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program's own code the way it starts: in a copy of the shipped configuration, on a
''' thread of its own (so every test gets new default instances of the forms), with message boxes
''' recorded and closed, and modal dialogs handed to the test when they show.
''' </summary>
Public Module TestEnv
    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly Handlers As New Dictionary(Of String, Action(Of Form))

    Public Function RepoDir() As String
        Dim d As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(d, "config", "STAT_WIN.INI"))
            d = Path.GetDirectoryName(d.TrimEnd("/"c))
        Loop
        Return d
    End Function

    ''' <summary>Copies config/ into a new folder and makes it current; with a test data set, the shipped
    ''' data (DAT) give way to tests/data/&lt;name&gt;, copied over the rest.</summary>
    Public Function Prepare(Optional data As String = Nothing) As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "stat-" & Guid.NewGuid().ToString("N"))
        CopyTree(Path.Combine(RepoDir(), "config"), dir)
        If data IsNot Nothing Then Directory.Delete(Path.Combine(dir, "DAT"), True) : CopyTree(Path.Combine(RepoDir(), "tests", "data", data), dir)
        Directory.SetCurrentDirectory(dir)
        Messages.Clear() : Handlers.Clear()
        Return dir
    End Function

    Public Sub CopyTree(src As String, dst As String)
        Directory.CreateDirectory(dst)
        For Each f In Directory.GetFiles(src)
            File.Copy(f, Path.Combine(dst, Path.GetFileName(f)), True)
        Next
        For Each d In Directory.GetDirectories(src)
            CopyTree(d, Path.Combine(dst, Path.GetFileName(d)))
        Next
    End Sub

    ''' <summary>When a form whose type name is given shows, the action gets it (it should close it).</summary>
    Public Sub OnShown(typeName As String, action As Action(Of Form))
        Handlers(typeName) = action
    End Sub

    ''' <summary>Runs body on a new STA thread whose timer closes message boxes and serves OnShown.</summary>
    Public Sub RunUi(body As Action)
        Dim failure As Exception = Nothing
        Dim t As New Thread(Sub()
                                Dim timer As New System.Windows.Forms.Timer With {.Interval = 100}
                                AddHandler timer.Tick, AddressOf Tick
                                timer.Start()
                                AddHandler Application.ThreadException, Sub(s, e) failure = e.Exception
                                Try
                                    body()
                                Catch ex As Exception
                                    failure = ex
                                Finally
                                    timer.Stop()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                        f.Dispose()
                                    Next
                                End Try
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        t.Join()
        If failure IsNot Nothing Then Throw New Exception(failure.Message & " " & String.Join(" | ", Messages), failure)
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f.GetType().Name = "MessageBoxForm" Then
                Dim field = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                Messages.Add(f.Text & ": " & If(field Is Nothing, "", CStr(field.GetValue(f))))
                f.Close()
            ElseIf f.Visible AndAlso Handlers.ContainsKey(f.GetType().Name) Then
                Dim h = Handlers(f.GetType().Name)
                Handlers.Remove(f.GetType().Name)
                h(f)
            End If
        Next
    End Sub

    ''' <summary>The main window as My.MyApplication opens it: shown, so that STAT_Load runs.</summary>
    Public Function StartStat() As STAT
        Dim main As STAT = WindowsApplication1.My.MyProject.Forms.STAT
        main.Show()
        Application.DoEvents()
        Return main
    End Function

    Public Function ReadText(path As String) As String
        Return File.ReadAllText(path, System.Text.Encoding.Default)
    End Function
End Module

''' <summary>Helpers for the load/import tests: private handlers of the dialogs called by name.</summary>
Public Module TestCalls
    ''' <summary>What the action given to WhenShown threw (the dialog's loop would swallow it).</summary>
    Public Failure As Exception
    ''' <summary>Calls a method of obj that is not public (an event handler, Load_File...).</summary>
    Public Function CallPrivate(obj As Object, name As String, ParamArray args() As Object) As Object
        Dim m = obj.GetType().GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
        Return m.Invoke(obj, args)
    End Function

    ''' <summary>Like OnShown, but runs action once the dialog's message loop has started (so that
    ''' the message boxes it raises are closed as they come), then closes the dialog.</summary>
    Public Sub WhenShown(typeName As String, action As Action(Of Form))
        Failure = Nothing
        TestEnv.OnShown(typeName, Sub(f) f.BeginInvoke(Sub()
                                                           Try
                                                               action(f)
                                                           Catch ex As Exception
                                                               Failure = ex
                                                           Finally
                                                               f.Close()
                                                           End Try
                                                       End Sub))
    End Sub
End Module

''' <summary>Helpers for the data-entry tests (tests/EntryTests.vb).</summary>
Public Module EntryEnv
    ''' <summary>Types text into a grid cell the way the user does: begin edit, text, end edit.</summary>
    Public Sub TypeCell(grid As DataGridView, row As Integer, col As Integer, text As String)
        grid.CurrentCell = grid.Rows(row).Cells(col)
        grid.BeginEdit(True)
        grid.EditingControl.Text = text
        grid.EndEdit()
    End Sub
End Module
