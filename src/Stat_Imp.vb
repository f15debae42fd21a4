' Builds a tree of importable forms, reports and tables from STAT.g_a_Imp and writes a chosen
' node's data matrices as text files under STAT.g_Dir_Dat. Load fills Tree_View and tags every
' node with its top-level entry name. Enter or double-click passes the selected node to
' Import_Node. Import_Node builds a period folder from STAT.Text_YYYY and STAT.Text_MM, then hands
' each table list to DD_Write_Imp. DD_Write_Imp renumbers the rows, fills gaps with zero rows and
' writes one file per table.
Imports System.IO

Public Class Stat_Imp

    ''' <summary>
    ''' Each g_a_Imp entry is read as (name, payload). For names accepted by Is_Digit, the payload
    ''' is a list whose items start with a report code. For other names, the payload is a plain
    ''' string array of table names.
    ''' </summary>
    Private Sub Stat_Imp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim aaa() = STAT.g_a_Imp
        Dim aP() = STAT.g_a_Perecod  'таблица перекодировки
        Dim aRRRR() As String = Nothing
        Dim a_FFFF() = Nothing
        Dim aTTTT() As String = Nothing
        Dim i_RRRR As Integer
        Dim s_FFF As String = ""

        If IsNothing(aaa) = False Then
            With Tree_View
                .Nodes.Clear()
                For i = 0 To aaa.GetUpperBound(0)
                    Dim s_Name As String = aaa(i)(0)
                    s_FFF = s_Name
                    ' The title is looked up in g_A_Form. All parentheses are removed from it, so
                    ' the only "(" in any node text is the one added around a report code, which
                    ' Import_Node relies on.
                    i_RRRR = A_Scan(STAT.g_A_Form, s_Name)
                    Dim s_Text As String
                    If i_RRRR >= 0 Then
                        s_Text = s_Name & " - " & STAT.g_A_Form(i_RRRR)(STAT.i_FORM_NAME)
                        s_Text = s_Text.Replace("(", "")
                        s_Text = s_Text.Replace(")", "")
                    Else
                        s_Text = s_Name
                    End If
                    Dim Node_A = .Nodes.Add(s_Name, s_Text)
                    Node_A.Tag = s_Name
                    Node_A.Expand()
                    ' Child nodes here are reports. Several tables can share a report code, so
                    ' aTTTT keeps only distinct texts. For example, codes A, A, B give 2 reports
                    ' and 3 tables in the counts appended below.
                    If Is_Digit(s_Name) Then
                        a_FFFF = aaa(i)(1)
                        aTTTT = Nothing
                        For ii = 0 To a_FFFF.GetUpperBound(0)
                            'новая проверка на отчет
                            s_Text = a_FFFF(ii)(0)
                            i_RRRR = A_Scan(STAT.g_A_Reg, s_Text)
                            If i_RRRR >= 0 Then
                                ' A code found in g_A_Reg shows as "Title ( code )". An unknown
                                ' code shows as "code ( code )".
                                s_Text = CStr(STAT.g_A_Reg(i_RRRR)(1)).Replace("(", "").Replace(")", "") & " ( " & s_Text & " )"
                            Else
                                s_Text = s_Text & " ( " & s_Text & " )"
                            End If

                            If A_ScanS(aTTTT, s_Text) = -1 Then
                                A_AddS(aTTTT, s_Text)
                                Dim Node_B = New TreeNode
                                Node_B.Text = s_Text
                                Node_B.Tag = s_Name
                                Node_A.Nodes.Add(Node_B)
                            End If
                        Next
                        'отчеты
                        Node_A.Text = Node_A.Text & " < отчетов - " & (aTTTT.GetUpperBound(0) + 1) & ", таблиц - " & (a_FFFF.GetUpperBound(0) + 1) & " >"


                        ' The marker is added when the entry name appears in any recoding table's
                        ' name list. Its square brackets add no "(" to the text.
                        If V_PereCod(aP, s_FFF) Then
                            Node_A.Text = Node_A.Text & " [ ПРИМЕНЕНА ТАБЛИЦА ПЕРЕКОДИРОВКИ ]"
                        End If
                    Else
                        ' Non-report entries get one plain child per table name. Every child
                        ' carries the parent's name as Tag.
                        aRRRR = aaa(i)(1)
                        'таблицы
                        For ii = 0 To aRRRR.GetUpperBound(0)
                            Dim Node_B = New TreeNode
                            Node_B.Text = aRRRR(ii)
                            Node_B.Tag = s_Name
                            Node_A.Nodes.Add(Node_B)
                        Next
                    End If
                Next
                ' Sorting happens only after all nodes and counts are added, so the display order
                ' is alphabetical by node text rather than by g_a_Imp order.
                .Sort()
            End With
        End If
    End Sub

    ''' <summary>
    ''' Scans only the first element (the name list) of each recoding entry. The second element is
    ''' read but not used. Returns False when the table is Nothing or no list contains s_FFF.
    ''' </summary>
    Private Function V_PereCod(ByVal a_Perecod() As Object, ByVal s_FFF As String) As Boolean
        Dim aRRRR() As String
        Dim aTTTT() As Object
        Dim L_Return As Boolean = False
        Dim i_RRRR As Integer

        If IsNothing(a_Perecod) = False Then
            For i = 0 To a_Perecod.GetUpperBound(0)
                aTTTT = a_Perecod(i)(1)
                aRRRR = a_Perecod(i)(0)
                'проверка таблици
                i_RRRR = A_ScanS(aRRRR, s_FFF)
                If i_RRRR >= 0 Then
                    L_Return = True
                    Exit For
                End If
            Next
        End If

        Return L_Return
    End Function

    Private Sub Tree_View_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Tree_View.KeyPress
        ' Enter imports the selected node, the same as a double-click.
        If e.KeyChar = vbCr Then
            Me.Import_Node(Tree_View.SelectedNode)
        End If
    End Sub

    ''' <summary>
    ''' Returns True when any step reported an error. Every failure is also shown in a message box.
    ''' </summary>
    Private Function Import_Node(ByRef o_Node As TreeNode) As Boolean
        Dim L_Error As Boolean
        Dim s_Name As String
        Dim aaa() As Object
        Dim aa() As Object
        Dim aTTT() As Object
        Dim [iS] As Integer
        Dim s_FFF As String
        Dim s_DirName As String

        With o_Node
            'проверка
            s_FFF = .Tag

            ' Only nodes whose Tag begins with a digit may be imported. All others are refused
            ' with a message.
            If IsNumeric(s_FFF.Substring(0, 1)) Then
                'открываем
                s_Name = STAT.Text_MM.Text.Trim
                ' The month is left-padded to two digits, and the last two year digits go in
                ' front. For example, year "2023" and month "5" give "005", then "05", then
                ' "2305". The folder becomes DAT_2305.<tag>.
                s_Name = "00" & s_Name
                s_Name = STAT.Text_YYYY.Text.Substring(2, 2) & s_Name.Substring(s_Name.Length - 2)
                s_DirName = STAT.g_Dir_Dat & "\DAT_" & s_Name & "." & s_FFF
                'проверка формы или отчета
                aaa = STAT.g_a_Imp
                ' aa holds the payload of the tagged entry: the report list for digit entries.
                ' Each item's (1) is a list of (table name, data text) pairs.
                [iS] = STAT_Cod.A_Scan1(aaa, s_FFF)
                aa = aaa([iS])(1)
                If Directory.Exists(s_DirName) = False Then
                    Try
                        Directory.CreateDirectory(s_DirName)
                    Catch ex As Exception
                        MsgBox("Ошибка при создании директория !!!", _
                                            MsgBoxStyle.Critical, _
                                            s_DirName)
                        L_Error = True
                    End Try
                End If
                'чтение отчетов
                s_FFF = .Text.Trim
                ' A "(" in the text marks a report child. Top nodes never contain one, because
                ' titles were stripped of parentheses at load time.
                [iS] = s_FFF.IndexOf("(")
                If [iS] >= 0 Then
                    'это отчет
                    s_Name = F_Str(s_FFF, "(", s_FFF)
                    ' After F_Str, the last character (the closing parenthesis) is dropped and the
                    ' rest is trimmed. The resulting string is looked up in aa and also used as
                    ' the file name prefix.
                    s_Name = s_FFF.Substring(0, s_FFF.Length - 1).Trim
                    [iS] = A_Scan1(aa, s_Name)  'чтение для софта по старому
                    aTTT = aa([iS])(1)
                    L_Error = DD_Write_Imp(aTTT, s_DirName & "\" & s_Name)
                    If L_Error = False Then
                        MsgBox("Отчет записан !!!", MsgBoxStyle.Information, Nothing)
                    End If
                Else
                    'это форма
                    If L_Error = False Then
                        ' In the form branch, every report in aa is written in turn. The loop
                        ' stops at the first failure, and the progress bar tracks the report
                        ' index.
                        Progress_Bar.Minimum = 0
                        Progress_Bar.Maximum = aa.GetUpperBound(0)
                        Progress_Bar.Value = 0

                        For ii = 0 To aa.GetUpperBound(0)
                            aTTT = aa(ii)(1)
                            L_Error = DD_Write_Imp(aTTT, s_DirName & "\" & aa(ii)(0))
                            If L_Error = True Then Exit For

                            Progress_Bar.Value = ii
                        Next
                        Progress_Bar.Value = 0
                        If L_Error = False Then MsgBox("Записано таблиц - " & (aa.GetUpperBound(0) + 1), MsgBoxStyle.Information, Nothing)
                    End If
                End If
            Else
                MsgBox("Загрузка запрещена !!!", MsgBoxStyle.Critical, Nothing)
            End If
        End With

        Return L_Error
    End Function

    ''' <summary>
    ''' s_Dir is a folder path plus a file prefix. Each table goes to s_Dir.&lt;table name&gt;.
    ''' Returns True on the first failure. L_Error is never reset, so no later table in the call is
    ''' written after a failure.
    ''' </summary>
    Private Function DD_Write_Imp(ByVal aaa() As Object, ByVal s_Dir As String) As Boolean
        Dim L_Error As Boolean
        Dim s_DirFile As String
        Dim s_FilePath As String
        Dim s_Name As String
        Dim asss() As String
        Dim a() As String = Nothing
        Dim a_L() As String
        Dim s_L As String
        Dim i_End As Integer = 0   'последняя строка
        Dim ii_0 As Integer = 0    'пропуск в перевместной нумерации
        Dim [iS] As Integer
        Dim sPR As String
        Dim io As Integer

        ' Buffers are erased for each table, so rows and the zero-row template never leak from one
        ' table to the next.
        For i = 0 To aaa.GetUpperBound(0)
            Erase asss
            Erase a
            Erase a_L
            s_L = ""
            i_End = 0
            ii_0 = 0
            s_Name = aaa(i)(0) 'имя таблицы
            s_DirFile = aaa(i)(1)  'инормация данных
            s_FilePath = s_Dir & "." & s_Name
            'проверка на последнюю строку
            STAT_Cod.Txt_Split(asss, s_DirFile, vbNewLine)

            ' Scans backwards for the last line whose first token is numeric. Without a numbered
            ' row, i_End stays 0 and the table is rejected.
            For ii = (asss.GetUpperBound(0)) To 0 Step -1
                s_Name = asss(ii)
                sPR = F_Str(s_Name, " ", s_Name)
                If IsNumeric(sPR) Then
                    i_End = CInt(sPR)
                    Exit For
                End If
            Next

            If i_End = 0 Then
                MsgBox(s_DirFile, _
                    MsgBoxStyle.Critical, _
                    "ОШИБКА !!! Не выделена последняя строка в матрице данных !!!")
                L_Error = True
                Exit For
            Else
                For ii = 0 To asss.GetUpperBound(0)
                    'строка
                    s_Name = asss(ii)
                    sPR = F_Str(s_Name, " ", s_Name)
                    If IsNumeric(sPR) Then
                        ' The zero-row template is built once per table from the first numbered
                        ' row. It has one " 0" for each space-separated piece of that row's
                        ' remainder.
                        If s_L.Length = 0 Then
                            a_L = s_Name.Split(" ")
                            For io = 0 To a_L.GetUpperBound(0)
                                s_L = s_L & " 0"
                            Next
                        End If
                        ' ii_0 is the row number expected next. Missing numbers are filled with
                        ' zero rows. For example, with ii_0 = 3 and row 5, rows "3 0 0…" and "4 0
                        ' 0…" are added, then row 5, and ii_0 becomes 5.
                        ii_0 += 1
                        Dim ii_2 = CInt(sPR)
                        If ii_0 < ii_2 Then
                            For io = ii_0 To ii_2 - 1
                                AAdd_S(a, CStr(io) & s_L)
                            Next
                            AAdd_S(a, CStr(ii_2) & " " & s_Name)

                            ii_0 = ii_2
                        ElseIf ii_0 = ii_2 Then
                            ' An expected row arriving while nothing has been collected means no
                            ' "!" header line came before it.
                            If IsNothing(a) Then
                                MsgBox(s_DirFile, _
                                    MsgBoxStyle.Critical, _
                                    "ОШИБКА !!! Не выделен заголовок в матрице данных !!!")
                                L_Error = True
                                Exit For
                            End If

                            AAdd_S(a, CStr(ii_0) & " " & s_Name)
                        Else
                            ' A row number below the expected one (a repeat or a step back) stops
                            ' the table with an error.
                            MsgBox(s_DirFile, _
                                    MsgBoxStyle.Critical, _
                                    "Повторное использование номера строки - " & CStr(ii_0) & " !!!")
                            L_Error = True
                            Exit For
                        End If
                    ElseIf sPR = "!" Then
                        ' A header line starting with "!" is kept whole, with a "PR_--" line
                        ' placed before it. Lines that neither start with a number nor with "!"
                        ' are dropped.
                        Dim s_PR As String = "PR_--" & vbCrLf & asss(ii)
                        AAdd_S(a, s_PR)
                    End If
                Next

                If L_Error = False Then
                    s_DirFile = ""
                    ' The collected lines are joined with CRLF and written in the system's default
                    ' ANSI code page. Any existing file is replaced.
                    For [iS] = 0 To a.GetUpperBound(0)
                        s_DirFile = s_DirFile & a([iS]) & vbCrLf
                    Next

                    Try
                        'ЗАПИСЬ ИНФОРМАЦИИ В ФАЙЛ !!!
                        File.WriteAllText(s_FilePath, s_DirFile, System.Text.Encoding.Default)
                    Catch ex As Exception
                        MsgBox("Ошибка при записи информации в файл !!!" & vbCrLf & vbCrLf & s_FilePath, _
                                            MsgBoxStyle.Critical, _
                                            ex.Message)
                        L_Error = True
                        Exit For
                    End Try
                End If
            End If
        Next

        Return L_Error
    End Function

    ''' <summary>
    ''' A double-click imports the same way as pressing Enter.
    ''' </summary>
    Private Sub Tree_View_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles Tree_View.NodeMouseDoubleClick
        Me.Import_Node(Tree_View.SelectedNode)
    End Sub

End Class
