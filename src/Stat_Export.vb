''' <summary>
''' Builds a tree of the data folders under STAT.g_Dir_Dat for the year and month typed on STAT, and
''' then writes report files to text files in the EXPORT folder or deletes them, based on the node
''' the user picks. Load picks one of three layouts. With STAT.b_0_Podr it lists the month's folders
''' for removing zero reports. With STAT.g_b_Exp_Per it lists units from STAT.g_A_Reg, each with one
''' child per month folder that holds their files. Otherwise it makes one node per folder, and
''' Tree_View_AfterSelect fills in that node's report children. Enter and double click send the
''' selected node to DEL_PODR0, DEL_PODR or Export_DD, chosen by b_0_Podr and the Button_ALL
''' caption; Button_ALL writes the whole period or deletes the selection, and Button_REG gathers one
''' unit's files from every month folder. The form caption serves as progress text during long loops
''' and is put back afterwards, and every file is read and written in the system default encoding.
''' </summary>
Public Class Stat_Export

    ''' <summary>
    ''' Load sets the buttons only in the period branch, so hiding them here makes a later showing
    ''' of this form start with both hidden; the delete mode set by Menu_DELPodr ends here too, so
    ''' a later Экспорт данных opens in export mode.
    ''' </summary>
    Private Sub Stat_Export_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Button_ALL.Visible = False
        Button_REG.Visible = False
        ' Restoring this caption matters beyond the title, because Load, Button_ALL_Click and the
        ' Enter and double-click handlers all read the text of Button_ALL to tell delete mode from
        ' export mode.
        Button_ALL.Text = "Выгрузить все" : Text = "Экспорт данных." : STAT.b_0_Podr = False

    End Sub

    ''' <summary>
    ''' Fills Tree_View from the subfolders of STAT.g_Dir_Dat. STAT.b_0_Podr is tested before
    ''' STAT.g_b_Exp_Per, so the zero-report layout wins when both are set.
    ''' </summary>
    Private Sub Stat_Export_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim A_Dir() As String
        Dim A_Ts() As String
        Dim b_Err As Boolean = False
        Dim ii, j, i_OTY, v As Integer
        Dim T_Node, o_T As TreeNode
        Dim s_FFF, s_Prod As String
        Dim ss_Nm As String = ""
        Dim ss_Name As String
        Dim s_Podr As String = ""
        Dim s_YY As String = ""
        Dim s_MM As String
        Dim s_YYYYMM As String

        ' Only the year goes into s_YYYYMM. Substring(2, 2) below takes its last two digits, so
        ' "2015" gives "15", and a year shorter than four characters makes that call throw.
        s_YYYYMM = STAT.Text_YYYY.Text.Trim
        ' Val tolerates surrounding spaces, so "8" and " 8" give the same month number before CInt
        ' and N_Char turn it into folder-name text.
        s_MM = N_Char(CInt(Val(STAT.Text_MM.Text.Trim)))

        '----------------------------------------------------------------- 04/08/2015

        A_Ts = Nothing

        ' A caption beginning with УДАЛИТЬ marks delete mode. Here it only changes the window
        ' title, and b_0_Podr chooses between the wording for removing zero reports and for
        ' removing a unit.
        ss_Name = Button_ALL.Text
        If ss_Name.IndexOf("УДАЛИТЬ") = 0 Then
            If STAT.b_0_Podr Then
                Text = "Удаление подразделений с нулевыми отчетами."
            Else
                Text = "Удаление подразделения."
            End If
        End If

        s_Prod = STAT.g_Dir_Dat

        ' Only direct subfolders are listed. When there are none, the method returns before the
        ' tree is cleared and before any button is shown or hidden.
        A_Dir = System.IO.Directory.GetDirectories(s_Prod)

        If A_Dir.Length = 0 Then
            MsgBox("Нет данных !!!", MsgBoxStyle.Information, s_Prod)
            Exit Sub
        End If

        With Tree_View


            .Nodes.Clear()

            ' Zero-report layout: a node is added for each folder whose FFF_Name result in ss_Nm
            ' equals the typed year, a space and N_Char of the month, so only folders of the
            ' chosen period appear.
            If STAT.b_0_Podr Then
                For i_OTY = 0 To A_Dir.GetUpperBound(0)
                    s_Prod = A_Dir(i_OTY)
                    b_Err = FFF_Name(s_Prod, s_Podr, ss_Nm)
                    If ss_Nm = STAT.Text_YYYY.Text & " " & N_Char(STAT.Text_MM.Text) Then
                        s_YY = ss_Nm & " " & s_Podr
                        ' Substring(7) cuts the period off the front. With year "2015" and a
                        ' two-character month, "2015 08 " has its last space at index 7, so the
                        ' node text is that space followed by s_Podr.
                        s_YY = s_YY.Substring(7)
                        ' Key and Tag are the full folder path; DEL_PODR0 takes the Tag as the
                        ' folder to scan.
                        o_T = .Nodes.Add(s_Prod, s_YY)
                        o_T.Tag = s_Prod
                    End If
                Next i_OTY
                .Sort()
            Else
                If STAT.g_b_Exp_Per Then

                    ' GetUpperBound(0) > 0 needs at least two entries in STAT.g_A_Reg. With a
                    ' single entry the upper bound is 0 and the Else branch only hides Button_ALL.
                    If STAT.g_A_Reg.GetUpperBound(0) > 0 Then

                        ' Lists the folders of this month with the pattern DAT_, two-digit year,
                        ' month, a dot and a short suffix, for example DAT_1508.001 and
                        ' DAT_1508.002 for August 2015. Each suffix becomes a child node below.
                        A_Dir = System.IO.Directory.GetDirectories(s_Prod, "DAT_" & s_YYYYMM.Substring(2, 2) & s_MM & ".???")

                        If A_Dir.Length = 0 Then

                            ' With no folder for the month both buttons are hidden, and the tree
                            ' stays empty since it was cleared above.
                            Button_ALL.Visible = False
                            Button_REG.Visible = False

                        Else

                            Button_ALL.Visible = True

                            ' Here the caption must equal УДАЛИТЬ exactly, the same test the Enter
                            ' and double-click handlers use, so Button_REG stays hidden whenever
                            ' those handlers would delete.
                            If Button_ALL.Text = "УДАЛИТЬ" Then
                                Button_REG.Visible = False
                            Else
                                Button_REG.Visible = True
                            End If

                            ' Each STAT.g_A_Reg entry is a candidate top node, with element 0 as
                            ' the code and element 1 as the name. The text "name [code]" is what
                            ' Export_DD, DEL_PODR, Write_Period and Button_REG_Click later cut the
                            ' code back out of, taking what lies between "[" and the closing "]".
                            For j = 0 To STAT.g_A_Reg.GetUpperBound(0)

                                ss_Name = STAT.g_A_Reg(j)(1) & " [" & STAT.g_A_Reg(j)(0) & "]"
                                ' Assigning to an Integer converts the code, so a code stored as
                                ' "0123" searches for files matching 123.??.
                                i_OTY = STAT.g_A_Reg(j)(0)
                                T_Node = New TreeNode

                                For v = 0 To A_Dir.GetUpperBound(0)
                                    s_Prod = A_Dir(v)

                                    A_Ts = System.IO.Directory.GetFiles(s_Prod, i_OTY.ToString & ".??")

                                    ' The first folder that holds files for this code also gives
                                    ' the parent its text. Both branches then add a child whose
                                    ' text is s_YY after the FFF_Name call; s_YY starts as the
                                    ' folder suffix after the last dot. A unit with files in
                                    ' DAT_1508.001 and DAT_1508.003 thus gets two children.
                                    If A_Ts.Length > 0 Then
                                        If T_Node.Text.Length = 0 Then
                                            T_Node.Text = ss_Name
                                            ss_Nm = ""
                                            s_YY = s_Prod.Substring(s_Prod.LastIndexOf(".") + 1)
                                            b_Err = FFF_Name(s_Prod, s_YY, ss_Nm)
                                            o_T = New TreeNode
                                            o_T.Text = s_YY
                                            T_Node.Nodes.Add(o_T)
                                        Else
                                            ss_Nm = ""
                                            s_YY = s_Prod.Substring(s_Prod.LastIndexOf(".") + 1)
                                            b_Err = FFF_Name(s_Prod, s_YY, ss_Nm)
                                            o_T = New TreeNode
                                            o_T.Text = s_YY
                                            T_Node.Nodes.Add(o_T)
                                        End If
                                    End If
                                Next v

                                ' A parent is attached only once a file is found, so units with no
                                ' reports this month never reach the tree.
                                If T_Node.Text.Length > 0 Then
                                    Tree_View.Nodes.Add(T_Node)
                                End If

                            Next j
                            ' Every unit may lack files even when month folders exist; then both
                            ' buttons are hidden again.
                            If Tree_View.Nodes.Count = 0 Then
                                Button_ALL.Visible = False
                                Button_REG.Visible = False
                            Else
                                .Sort()
                            End If

                        End If

                    Else

                        ' Only Button_ALL is hidden here; Button_REG keeps whatever state it
                        ' already had.
                        Button_ALL.Visible = False

                    End If

                Else
                    ' Folder layout: every subfolder, of any period, for which FFF_Name returns
                    ' False gets a node whose text is ss_Nm, a space and s_Podr. Export_DD later
                    ' names its output from the first 11 characters of this text, and Export_Reg
                    ' parses the text into year, month and form parts. Tree_View_AfterSelect adds
                    ' the children on selection.
                    For i_OTY = 0 To A_Dir.GetUpperBound(0)
                        s_Prod = A_Dir(i_OTY)
                        b_Err = FFF_Name(s_Prod, s_Podr, ss_Nm)
                        If Not b_Err Then
                            o_T = .Nodes.Add(s_Prod, ss_Nm & " " & s_Podr)
                            o_T.Tag = s_Prod
                        End If
                    Next i_OTY
                    .Sort()
                End If
            End If


        End With

    End Sub

    ''' <summary>
    ''' Lists the distinct report names of a selected folder node as its children. It is skipped
    ''' while Button_ALL is visible.
    ''' </summary>
    Private Sub Tree_View_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles Tree_View.AfterSelect
        Dim A_Files() As String
        Dim A_FFF() As String = Nothing
        Dim A_REG()
        Dim b_Err As Boolean = False
        Dim yes As Boolean
        Dim j, i_OTY As Integer
        Dim T_Node, o_T As TreeNode
        Dim ss_Nm, ss_Prod, ss_Name As String

        With Tree_View
            If Button_ALL.Visible Then
            Else
                T_Node = .SelectedNode
                ' Only folder nodes pass Directory.Exists. Period-layout nodes have no Tag, and a
                ' report child's Tag is the folder plus a name without extension, so selecting
                ' either leaves the tree unchanged.
                ss_Prod = T_Node.Tag
                If System.IO.Directory.Exists(ss_Prod) Then
                    ' Old children are cleared so that selecting the same folder again rebuilds
                    ' them instead of adding duplicates.
                    T_Node.Nodes.Clear()
                    A_Files = System.IO.Directory.GetFiles(ss_Prod)
                    ' An empty folder gets a single "Нет данных" child with no Tag.
                    If A_Files.Length = 0 Then
                        o_T = New TreeNode
                        o_T.Text = "Нет данных"
                        T_Node.Nodes.Add(o_T)
                    Else
                        A_REG = STAT.g_A_Reg
                        For i_OTY = 0 To A_Files.GetUpperBound(0)

                            ' Path and extension are stripped, so "...\DAT_1508.001\123.01"
                            ' becomes "123", and 123.01, 123.02 and 123.03 all map to one child
                            ' node.
                            ss_Name = A_Files(i_OTY)
                            j = ss_Name.LastIndexOf(".")
                            If j >= 0 Then
                                ss_Name = ss_Name.Substring(0, j)
                                j = ss_Name.LastIndexOfAny("\/".ToCharArray)
                                ss_Name = ss_Name.Substring(j + 1)
                                ' yes ends False only for a name not yet in A_FFF. The first name
                                ' needs its own branch because A_FFF starts as Nothing.
                                yes = True
                                If IsNothing(A_FFF) Then
                                    A_AddS(A_FFF, ss_Name)
                                    yes = False
                                ElseIf A_ScanS(A_FFF, ss_Name) = -1 Then
                                    A_AddS(A_FFF, ss_Name)
                                    yes = False
                                End If

                                If Not yes Then
                                    ' A name found in STAT.g_A_Reg is shown as "registered name (
                                    ' 123 )", and Export_Reg later takes the text between the last
                                    ' "(" and the final character back out as the code. A name not
                                    ' found is shown bare.
                                    j = A_Scan1(A_REG, ss_Name)
                                    If j = -1 Then
                                        ss_Nm = ss_Name
                                    Else
                                        ss_Nm = A_REG(j)(1)
                                        ss_Nm = ss_Nm & " ( " & ss_Name & " )"
                                    End If
                                    o_T = New TreeNode
                                    o_T.Text = ss_Nm
                                    ' Tag holds the folder and report name without extension.
                                    ' Export_Reg_ later appends each index to it.
                                    o_T.Tag = ss_Prod & "\" & ss_Name
                                    T_Node.Nodes.Add(o_T)
                                End If
                            End If
                        Next i_OTY
                    End If
                End If
            End If
        End With


    End Sub

    ''' <summary>
    ''' Turns a folder node's text and a report child's text into the arguments of Export_Reg_, and
    ''' returns that method's text. s_YYYYMMFFF is the parent's text as Load built it. It goes to
    ''' F_Str three times with a space separator, as both source and third argument, and the three
    ''' results are used as year, month and form part. When the third result is empty, the value
    ''' then held in s_YYYYMMFFF serves as the form part.
    ''' </summary>
    Private Function Export_Reg(ByVal ss As String, ByVal s_Name As String, _
             ByVal s_YYYYMMFFF As String, ByVal b_Inf As Boolean, _
                      ByVal i_Tchk_Zpt As Integer) As String

        Dim ss_Nm As String
        Dim ss_FFF As String
        Dim ss_Reg As String
        Dim ss_Yy As String
        Dim ss_Mm As String
        Dim ss_Rez As String
        Dim jj As Integer

        ss_Reg = F_Str(s_YYYYMMFFF, " ", s_YYYYMMFFF)
        ' Characters 2 and 3 of the year part are kept, so "2015" gives "15", matching the DAT_
        ' folder names.
        ss_Yy = ss_Reg.Substring(2, 2)
        ss_Mm = F_Str(s_YYYYMMFFF, " ", s_YYYYMMFFF)
        ss_FFF = F_Str(s_YYYYMMFFF, " ", s_YYYYMMFFF)

        If ss_FFF.Length = 0 Then
            ss_Reg = s_YYYYMMFFF
        Else
            ss_Reg = ss_FFF
        End If

        ' The code comes from the last bracket pair. For "Name ( 0123 )", the text after "(" is "
        ' 0123 )", Trim gives "0123 )", cutting the last character gives "0123 ", and the final
        ' Trim gives "0123". A child without "(" passes its whole text on.
        jj = s_Name.LastIndexOf("(")

        If jj = -1 Then
            ss_Nm = s_Name
        Else
            s_Name = s_Name.Substring(jj + 1)
            s_Name = s_Name.Trim
            s_Name = s_Name.Substring(0, s_Name.Length - 1)
            ss_Nm = s_Name.Trim
            ' In semicolon format (i_Tchk_Zpt = 1), a code shorter than four characters is given
            ' to N_Char_ with width 4. This applies only to codes taken from brackets.
            If i_Tchk_Zpt = 1 And ss_Nm.Length < 4 Then
                ss_Nm = N_Char_(ss_Nm, 4)
            End If
        End If

        ' ss is the report child's Tag, which is the folder path plus the report name without
        ' extension.
        ss_Rez = Export_Reg_(ss, ss_Reg, ss_Yy, ss_Mm, ss_Nm, b_Inf, i_Tchk_Zpt)

        Return ss_Rez

    End Function

    ''' <summary>
    ''' Collects the numbered files of one report into export text. For i from 1 to 99 it reads ss,
    ''' a dot and N_Char(i) wherever that file exists, keeps the text up to its last digit, and
    ''' optionally adds semicolons. It then puts a header line "! 0000 form index yy mm code" before
    ''' the first line that starts with a digit. It returns the joined text, or an empty string when
    ''' no file was used or writing failed; with b_Inf it also writes the text to its own file.
    ''' </summary>
    Public Function Export_Reg_(ByVal ss As String, ByVal s_FFF As String, ByVal s_YY As String, _
          ByVal s_MM As String, ByVal s_Cod As String, ByVal b_Inf As Boolean, _
                      ByVal i_Tchk_Zpt As Integer) As String

        Dim i As Integer = 1
        Dim j As Integer = 0
        Dim k As Integer = 1
        Dim ss_Ch As Char = ""
        Dim ss_Mm As String
        Dim ss_Nm As String
        Dim ss_Nm_inf As String
        Dim ss_Prod As String
        Dim ss_In As String
        Dim ss_Reg As String = ""
        Dim b_Fill As Boolean

        ' Indexes run from 1 to 99 inclusive. Missing indexes are skipped, so gaps in the
        ' numbering are allowed.
        i = 1
        Do

            ss_Mm = N_Char(i)
            j = ss.LastIndexOfAny("\/".ToCharArray)
            ss_In = ss.Substring(j + 1)

            ' The report name is the last path segment as written: for "...\DAT_1508.001\0123" and
            ' i = 3 the file read is "...\DAT_1508.001\0123." followed by N_Char(3).
            ss_Prod = ss.Substring(0, j) & "\" & ss_In & "." & ss_Mm

            If System.IO.File.Exists(ss_Prod) Then

                ss_Nm = System.IO.File.ReadAllText(ss_Prod, System.Text.Encoding.Default).Trim

                If ss_Nm.Length > 0 Then

                    ' Scans back from the end to the last character IsNumeric accepts and cuts
                    ' everything after it, so "1 10 20", vbCrLf, "***" keeps "1 10 20". Text with
                    ' no digit at all leaves k at -1, so ss_Nm becomes just vbCrLf and the file
                    ' adds nothing.
                    k = ss_Nm.Length - 1

                    Do While k >= 0

                        ss_Ch = ss_Nm.Substring(k, 1)

                        If IsNumeric(ss_Ch) Then
                            Exit Do
                        End If

                        k = k - 1

                    Loop

                    ss_Nm = ss_Nm.Substring(0, k + 1) & vbCrLf

                    ' Semicolon format is applied only to text that has no ";" yet. Each line end
                    ' becomes ";" plus vbCrLf. Then, where a line starts with a digit from 1 to 9
                    ' followed by a space, that digit is replaced: vbCrLf & "5 " becomes vbCrLf &
                    ' N_Char(5) & " ".
                    If i_Tchk_Zpt = 1 AndAlso ss_Nm.IndexOf(";") = -1 Then
                        ss_Nm = ss_Nm.Replace(vbCrLf, ";" & vbCrLf)
                        For j = 1 To 9
                            ss_Nm = ss_Nm.Replace(vbCrLf & j & " ", vbCrLf & N_Char(j) & " ")
                        Next j

                    End If

                    b_Fill = False
                    ' F_Str takes lines off the front until one trims to text starting with a
                    ' digit. That line is put back behind the header, followed by what F_Str left
                    ' in ss_Nm, so earlier lines such as titles are dropped. A line that trims to
                    ' empty ends the search with b_Fill False, and the file contributes nothing.
                    Do
                        ss_In = F_Str(ss_Nm, vbCrLf, ss_Nm)
                        ss_In = ss_In.Trim
                        If ss_In.Length = 0 Then
                            Exit Do
                        Else
                            If IsNumeric(ss_In.Substring(0, 1)) Then
                                ' For form "001", index 3, year "15", month "08" and code "0123",
                                ' the header is "! 0000 001 " & N_Char(3) & " 15 08 0123". In
                                ' semicolon format a ";" follows it.
                                ss_Nm_inf = "! 0000 " & s_FFF & " " & N_Char(i) & " " & s_YY & " " & _
                                      s_MM & " " & s_Cod
                                If i_Tchk_Zpt = 1 Then
                                    ss_Nm = ss_Nm_inf & ";" & vbCrLf & ss_In & vbCrLf & ss_Nm
                                Else
                                    ss_Nm = ss_Nm_inf & vbCrLf & ss_In & vbCrLf & ss_Nm
                                End If
                                b_Fill = True
                                Exit Do
                            End If
                        End If
                    Loop

                    ' Each file that was used is followed by an extra vbCrLf in the joined text.
                    If b_Fill Then
                        ss_Reg = ss_Reg & ss_Nm & vbCrLf
                    End If

                End If
            End If

            i = i + 1

        Loop While i < 100

        ' ss_Reg grows only through b_Fill, so the marker is present exactly when some file was
        ' used.
        If ss_Reg.IndexOf("! 0000") >= 0 Then

            If b_Inf Then
                ' The name is code_form_yymm.TXT, for example "0123_001_1508.TXT". It goes in the
                ' EXPORT folder, or in the current directory when F_Dir returns an empty string.
                ss_In = s_Cod & "_" & s_FFF & "_" & s_YY & s_MM & ".TXT"
                ss_Prod = F_Dir(STAT.g_A_CNF, "EXPORT")
                If ss_Prod.Length > 0 Then
                    ss_In = ss_Prod & "\" & ss_In
                End If
                Try
                    System.IO.File.WriteAllText(ss_In, ss_Reg, System.Text.Encoding.Default)
                    If b_Inf Then MsgBox(ss_In, MsgBoxStyle.Information, "Экспорт данных завершен !!!")
                Catch ex As Exception
                    MsgBox(ss_In, MsgBoxStyle.Critical, "Ошибка при экспорте данных !!!")
                    ' A failed write returns an empty string, which Export_DD treats as an error.
                    ss_Reg = ""
                End Try
            End If

        Else
            ss_Reg = ""
        End If

        Return ss_Reg

    End Function

    ''' <summary>
    ''' Exports the selected node and returns True when an error stopped it. In the period layout, a
    ''' unit node joins all its files from every month folder into one file, and a child node
    ''' exports its one folder through Export_Reg_. In the folder layout, a folder node exports all
    ''' its report children into one file, and a report node exports itself through Export_Reg.
    ''' </summary>
    Private Function Export_DD(ByVal o_Node As TreeNode) As Boolean
        Dim A_Files() As String
        Dim A_REG() As String = Nothing
        Dim b_Inf As Boolean
        Dim i, j, k As Integer
        Dim o_T As TreeNode
        Dim ss_Nm, ss_MM, s_YY As String
        Dim ss_Pod As String = ""
        Dim s_MM As String
        Dim s_YYYY As String
        Dim ss_YY, ss_Out, ss_Cod As String

        Export_DD = False

        s_YYYY = STAT.Text_YYYY.Text.Trim
        s_MM = N_Char(CInt(Val(STAT.Text_MM.Text.Trim)))
        ' ss_MM first holds the EXPORT folder. Below it is reused for the data folder and then for
        ' each month folder.
        ss_MM = F_Dir(STAT.g_A_CNF, "EXPORT")

        ' For example "201508.TXT". In the unit branch it is prefixed with the export folder and
        ' the code, ending in 0123_201508.TXT.
        ss_Nm = s_YYYY & s_MM & ".TXT"

        A_Files = Nothing
        A_REG = Nothing

        ' k stays 0 unless this configuration check passes and the question is asked. MsgBox then
        ' returns 1 for OK and 2 for Cancel, and only 1 switches Export_Reg and Export_Reg_ to
        ' semicolon format.
        If In_A_Cnf(STAT.g_A_CNF, ";", "STAT_WIN") Then
            k = MsgBox("Записать в конце строки точку-запятую?", MsgBoxStyle.OkCancel, "Уточните формат записи !!!")
        End If


        If STAT.g_b_Exp_Per Then

            ss_Pod = o_Node.Text
            i = ss_Pod.LastIndexOf("[")

            ' i > 0 means the text holds "[" after a name, as unit nodes do. Children have no "["
            ' and take the Else branch.
            If i > 0 Then

                ss_Out = ""
                ' Splits at "[" and then at "]" to get the code between them.
                ss_YY = F_Str(ss_Pod, "[", ss_Out)
                ss_Cod = F_Str(ss_Out, "]", ss_Pod)

                ss_Cod = ss_Cod.Trim
                If ss_Cod.Length > 0 Then

                    ' УДАЛЕНИЕ '

                    ss_Nm = ss_MM & "\" & ss_Cod & "_" & ss_Nm
                    ' The loop below appends to this file, so a file from an earlier run is
                    ' removed first. If removal fails, the message appears and appending starts
                    ' from the old contents.
                    If System.IO.File.Exists(ss_Nm) Then
                        Try
                            System.IO.File.Delete(ss_Nm)
                        Catch ex As Exception
                            MsgBox(ex.Message & vbCrLf & vbCrLf & _
                                        "Ошибка при удалении предшествующей версии файла !!!", _
                                                  MsgBoxStyle.Critical)
                        End Try
                    End If

                    ' УДАЛЕНИЕ '
                    ss_MM = STAT.g_Dir_Dat
                    A_Files = System.IO.Directory.GetDirectories(ss_MM, "DAT_" & s_YYYY.Substring(2, 2) & s_MM & ".???")

                    For i = 0 To A_Files.Length - 1
                        ss_MM = A_Files(i)
                        A_REG = System.IO.Directory.GetFiles(ss_MM, CInt(ss_Cod) & ".??")
                        If A_REG.Length > 0 Then
                            For j = 0 To A_REG.Length - 1
                                ss_Pod = A_REG(j)
                                ' Each report file is read whole and added after a vbCrLf. The
                                ' output file is reread and rewritten in full for every report
                                ' file, and the first one creates it.
                                ss_YY = System.IO.File.ReadAllText(ss_Pod, System.Text.Encoding.Default)
                                If System.IO.File.Exists(ss_Nm) Then
                                    ss_Pod = System.IO.File.ReadAllText(ss_Nm, System.Text.Encoding.Default)
                                    Try
                                        System.IO.File.WriteAllText(ss_Nm, ss_Pod & vbCrLf & ss_YY, System.Text.Encoding.Default)
                                    Catch ex As Exception
                                        MsgBox(ss_Nm, MsgBoxStyle.Critical, "Ошибка при записи в файл !!!")
                                        Export_DD = True
                                        ' Exit For leaves only the file loop; the check after it
                                        ' leaves the folder loop as well.
                                        Exit For
                                    End Try
                                Else
                                    Try
                                        If System.IO.File.Exists(ss_Nm) Then
                                            System.IO.File.Delete(ss_Nm)
                                        End If
                                        System.IO.File.WriteAllText(ss_Nm, ss_YY, System.Text.Encoding.Default)
                                    Catch ex As Exception
                                        MsgBox(ss_Nm, MsgBoxStyle.Critical, "Ошибка при записи в файл !!!")
                                        Export_DD = True
                                        Exit For
                                    End Try
                                End If
                            Next j
                        End If
                        If Export_DD Then
                            Exit For
                        End If
                    Next i
                End If

                If Not Export_DD Then
                    ' This message also appears when the brackets held no code. Nothing was
                    ' written then, and ss_Nm is only the bare file name.
                    MsgBox(ss_Nm, MsgBoxStyle.Information, "Информация выгружена !!!")
                End If

            Else
                ' A child's text up to any "-" is the folder suffix, so "001 - ..." gives "001".
                ss_Pod = ""
                If o_Node.Text.IndexOf("-") > 0 Then
                    s_YY = F_Str(o_Node.Text, "-", ss_Pod)
                    s_YY = s_YY.Trim
                Else
                    s_YY = o_Node.Text
                End If
                If s_YY.Length > 0 Then

                    ' The parent unit node supplies the code between its brackets.
                    ss_Pod = o_Node.Parent.Text
                    i = ss_Pod.LastIndexOf("[")
                    If i > 0 Then
                        ss_Out = ""
                        ss_YY = F_Str(ss_Pod, "[", ss_Out)
                        ss_Cod = F_Str(ss_Out, "]", ss_Pod)
                        ss_Cod = ss_Cod.Trim
                        If ss_Cod.Length > 0 Then
                            ' Rebuilds the report path, for example g_Dir_Dat\DAT_1508.001\0123,
                            ' as the ss argument of Export_Reg_, which names the files by the last
                            ' segment.
                            ss_Pod = STAT.g_Dir_Dat & "\" & "DAT_" & s_YYYY.Substring(2, 2) & s_MM & "." & _
                                     s_YY & "\" & ss_Cod
                            b_Inf = True

                            ' b_Inf True makes Export_Reg_ write its own file and report it; the
                            ' returned text is not used here.
                            Export_Reg_(ss_Pod, s_YY, s_YYYY.Substring(2, 2), s_MM, ss_Cod, b_Inf, k)

                        End If
                    End If

                End If

            End If


        Else

            ' --- выгружаем по подразделение (все периоды) а б конкретный период ! ---


            If System.IO.Directory.Exists(o_Node.Tag) Then

                ' Expanding shows the children that Tree_View_AfterSelect added when the node was
                ' selected; j counts them.
                o_Node.Expand()
                j = o_Node.Nodes.Count
                b_Inf = False
                ' The caption is saved, shows each report while it is exported, and is restored
                ' after the loop.
                ss_YY = Text
                ss_Out = ""
                For i = 0 To j - 1

                    o_T = o_Node.Nodes(i)
                    Text = o_T.Text
                    ' b_Inf is False, so each report only returns text, and the single file is
                    ' written below. The "Нет данных" node of an empty folder gives no text.
                    ss_Pod = If(IsNothing(o_T.Tag), "", Export_Reg(o_T.Tag, o_T.Text, o_Node.Text, b_Inf, k))

                    ' A single report yielding no text stops the whole export with a message, and
                    ' no file is written.
                    If ss_Pod.Length = 0 Then
                        MsgBox(o_T.Text, MsgBoxStyle.Critical, "Ошибка при экспорте данных !!!")
                        Export_DD = True
                        Exit For
                    Else
                        ss_Out = ss_Out & ss_Pod & vbCrLf
                    End If

                Next i
                If Not Export_DD Then
                    ss_Nm = o_Node.Text
                    ' The output is named from the first 11 characters of the folder node's text,
                    ' so that text must have at least 11 characters.
                    ss_Nm = ss_Nm.Substring(0, 11) & ".TXT"

                    ss_MM = F_Dir(STAT.g_A_CNF, "EXPORT")
                    If ss_MM.Length > 0 Then
                        ss_Nm = ss_MM & "\" & ss_Nm
                    End If
                    Try
                        ' An earlier file of the same name is removed before the single write.
                        If System.IO.File.Exists(ss_Nm) Then System.IO.File.Delete(ss_Nm)
                        System.IO.File.WriteAllText(ss_Nm, ss_Out, System.Text.Encoding.Default)
                        MsgBox(ss_Nm, MsgBoxStyle.Information, "Экспорт данных завершен !!!")
                    Catch ex As Exception
                        MsgBox(ss_Nm, MsgBoxStyle.Critical, "Ошибка при экспорте данных !!!")
                        ss_Out = ""
                    End Try
                End If
                Text = ss_YY

            ElseIf Not IsNothing(o_Node.Tag) Then

                b_Inf = True
                ' A report node is exported alone to its own file. The parent text supplies the
                ' year, month and form parts. The "Нет данных" node of an empty folder has no Tag.
                Export_Reg(o_Node.Tag, o_Node.Text, o_Node.Parent.Text, b_Inf, k)

            End If

            ' --- выгружаем по подразделение (все периоды) а б конкретный период ! ---

        End If

    End Function

    ''' <summary>
    ''' For the selected unit node, joins every file named by the code in brackets from each
    ''' DAT_????.??? folder under the folder F_Dir returns for DAT. The result is written to
    ''' code.TXT in the EXPORT folder. Folders and files are sorted first, so the output follows
    ''' name order. Each file is followed by vbCrLf, and no header lines are added, unlike in
    ''' Export_Reg_.
    ''' </summary>
    Private Sub Button_REG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_REG.Click
        Dim A_Dir() As String
        Dim A_Files() As String = Nothing
        Dim b_Err As Boolean = False
        Dim i, j As Integer
        Dim s_FFF, s_YY, s_MM, ss_Nm, ss_FFF, ss_Prod, ss_Dir As String
        Dim ss_OUT As String = ""
        Dim ss_FF As String

        ss_Dir = F_Dir(STAT.g_A_CNF, "DAT")

        ss_Prod = F_Dir(STAT.g_A_CNF, "EXPORT")

        s_YY = STAT.Text_YYYY.Text.Trim
        s_MM = N_Char(CInt(Val(STAT.Text_MM.Text.Trim)))

        ss_FFF = s_YY & "_" & s_MM & ".TXT"
        ' The caption is saved, shows each folder name during the loop, and is restored at the
        ' end.
        ss_FF = Text

        A_Dir = System.IO.Directory.GetDirectories(ss_Dir, "DAT_????.???")
        A_Files = Nothing

        If Not IsNothing(Tree_View.SelectedNode) Then
            ss_Nm = Tree_View.SelectedNode.Text
            ' From "Name [0123]", the text after the last "[" is "0123]", and cutting the last
            ' character leaves "0123". The code is used as written in the file pattern.
            s_FFF = ss_Nm.Substring(ss_Nm.LastIndexOf("[") + 1).Trim
            s_FFF = s_FFF.Substring(0, s_FFF.Length - 1)
            If A_Dir.Length > 0 Then

                Array.Sort(A_Dir)

                For i = 0 To A_Dir.Length - 1
                    ss_Dir = A_Dir(i)
                    Text = ss_Dir.Substring(ss_Dir.LastIndexOf("\") + 1)
                    A_Files = System.IO.Directory.GetFiles(ss_Dir, s_FFF & ".??")
                    If A_Files.Length > 0 Then
                        Array.Sort(A_Files)
                        For j = 0 To A_Files.Length - 1
                            ss_Dir = A_Files(j)
                            ss_OUT = ss_OUT & System.IO.File.ReadAllText(ss_Dir, System.Text.Encoding.Default) & vbCrLf
                        Next j
                    End If
                Next i
                ' Empty output means no file matched the code in any folder.
                If ss_OUT.Length > 0 Then
                    Try
                        ss_FFF = ss_Prod & "\" & s_FFF & ".TXT"
                        If System.IO.File.Exists(ss_FFF) Then
                            System.IO.File.Delete(ss_FFF)
                        End If
                        System.IO.File.WriteAllText(ss_FFF, ss_OUT, System.Text.Encoding.Default)
                        MsgBox("Данные выгружены в файл !!!!", MsgBoxStyle.OkOnly, s_FFF & ".TXT")
                    Catch ex As Exception
                        MsgBox("ОШИБКА ЗАПИСИ В ФАЙЛ !!!", MsgBoxStyle.Critical, s_FFF & ".TXT")
                    End Try
                Else
                    MsgBox("Нет данных !!!!", MsgBoxStyle.Information)
                End If
            Else
                MsgBox("Нет данных !!!!", MsgBoxStyle.Information)
            End If
        Else
            MsgBox("Выделите подразделение !!!!", MsgBoxStyle.Information)
        End If

        Text = ss_FF

    End Sub

    ''' <summary>
    ''' Deletes report files in the period layout and removes the matching nodes. A unit node "name
    ''' [code]" has its code's files deleted from the folder of every child, then loses its children
    ''' and itself. A child node has only its own folder's files deleted. Returns True when a
    ''' deletion failed, and False with a message when nothing is selected.
    ''' </summary>
    Private Function DEL_PODR(ByVal o_Node As TreeNode) As Boolean
        Dim b_Err As Boolean = False
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim ss_FFF As String = ""
        Dim ss_MM_XX As String = ""
        Dim ss_Pod As String = ""
        Dim T_NODE As TreeNode = Nothing

        If IsNothing(o_Node) Then
            MsgBox("Выделите подразделение или форму !!!", MsgBoxStyle.Critical, "Ошибка !!!")
            Return b_Err
        End If

        ss_FFF = o_Node.Text
        ' j > 0 marks a unit node; a child's text has no "[".
        j = ss_FFF.IndexOf("[")
        If j > 0 Then

            ' УДАЛЯЕМ ПОД-РАЗДЕЛЕНИЕ


            F_Str(ss_FFF, "[", ss_FFF)
            ' ss_FFF ends up as the code between the brackets.
            ss_FFF = F_Str(ss_FFF, "]", ss_Pod)
            ' The numeric check lets DEL_PODR_FFF pass the code to CInt.
            If IsNumeric(ss_FFF) Then

                For i = 0 To o_Node.Nodes.Count - 1
                    ' Stops at the first child whose deletion fails. Files already deleted in
                    ' earlier folders stay deleted, while the tree keeps all its nodes.
                    b_Err = DEL_PODR_FFF(o_Node.Nodes(i), ss_FFF)
                    If b_Err Then
                        Exit For
                    End If
                Next i

                If Not b_Err Then

                    ' Runs from the last child down, because each Remove shifts the indexes of the
                    ' children after it.
                    For i = o_Node.Nodes.Count - 1 To 0 Step -1
                        o_Node.Nodes(i).Text = "!!! Удалено !!! " & o_Node.Nodes(i).Text
                        o_Node.Nodes(i).Remove()
                    Next i
                    o_Node.Remove()
                    MsgBox("Отчеты подразделения удалены !!!", MsgBoxStyle.Critical, "OK !!!")

                End If

            Else
                MsgBox("Не выделен код подразделения !!!", MsgBoxStyle.Critical, "ОШИБКА !!!")

            End If

        Else

            ' УДАЛЯЕМ ОТЧЕТ

            ss_MM_XX = F_Str(ss_FFF, "-", ss_Pod).trim
            ' Only a child whose text up to "-" is a number is handled; anything else is ignored
            ' without a message.
            If IsNumeric(ss_MM_XX) Then
                T_NODE = o_Node.Parent
                If Not IsNothing(T_NODE) Then
                    ss_FFF = T_NODE.Text
                    F_Str(ss_FFF, "[", ss_FFF)
                    ss_FFF = F_Str(ss_FFF, "]", ss_Pod)
                    If IsNumeric(ss_FFF) Then
                        b_Err = DEL_PODR_FFF(o_Node, ss_FFF)
                        If Not b_Err Then
                            ' The node is removed when deletion succeeded, and also when no files
                            ' were found, since DEL_PODR_FFF returns False then.
                            o_Node.Remove()
                        End If
                    Else
                        MsgBox("Не выделен код подразделения !!!", MsgBoxStyle.Critical, "ОШИБКА !!!")
                    End If
                End If
            End If


        End If

        Return b_Err

    End Function

    ''' <summary>
    ''' Deletes the code's files in one month folder, whose suffix is the node text up to any "-".
    ''' Returns True at the first file that cannot be deleted, leaving the later files in place.
    ''' When no files are found it shows a message and returns False.
    ''' </summary>
    Private Function DEL_PODR_FFF(ByRef oo_Node As TreeNode, ByVal s_COD As String) As Boolean

        Dim i As Integer = 0
        Dim A_Files() As String
        Dim b_Err = False
        Dim ss_Prod As String
        Dim ss_MM, ss_YY, ss_YYYY As String
        Dim ss_FFFF As String = ""
        Dim ss_Pod As String = ""
        Dim ss_Reg As String

        ' --- УДАЛЯЕМ ОДИН ОТЧЕТ ПОДРАЗДЕЛЕНИЕ --- 09122014 ----------------
        ss_MM = N_Char(STAT.Text_MM.Text)
        ' Substring(2) keeps everything after the first two characters, so only a four-character
        ' year gives the two digits used in folder names: "2015" gives "15".
        ss_YYYY = STAT.Text_YYYY.Text.Substring(2)
        ss_YY = ""
        ss_Reg = F_Str(oo_Node.Text, "-", ss_YY).trim
        ' For suffix "001" this is g_Dir_Dat\DAT_1508.001.
        ss_Prod = STAT.g_Dir_Dat & "\" & "DAT_" & ss_YYYY & ss_MM & "." & ss_Reg

        ss_FFFF = ""

        ' The code is matched in its integer form, as in Stat_Export_Load.
        A_Files = System.IO.Directory.GetFiles(ss_Prod, CInt(s_COD) & ".??")

        If A_Files.Length = 0 Then

            MsgBox("Нет файлов !!!", MsgBoxStyle.Critical, "!!!")

        Else

            For i = 0 To A_Files.Length - 1
                ss_FFFF = A_Files(i)
                Try
                    System.IO.File.Delete(ss_FFFF)
                Catch ex As Exception
                    b_Err = True
                    Exit For
                End Try
            Next i
            If b_Err Then
                MsgBox("Ошибка при удалении !!!", MsgBoxStyle.Critical, "!!!")
            End If

        End If


        Return b_Err

    End Function

    ''' <summary>
    ''' In the zero-report layout, finds and deletes reports of the selected folder whose values are
    ''' all zero. Report numbers come from file names through NN_, and each distinct numeric one is
    ''' kept once. All files of a number are read, and the report counts as zero when no line led by
    ''' a number carries a non-zero number after it. Deleted reports are listed at the end by their
    ''' Name_Reg names. b_Err is reset for each zero report, so the return value reflects only the
    ''' last one.
    ''' </summary>
    Private Function DEL_PODR0(ByVal o_Node As TreeNode) As Boolean
        Dim b_Err As Boolean = False
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim k As Integer = 0
        Dim ss_Mm As String
        Dim i_Znach As Integer = 0
        Dim ss_FFFF As String
        Dim ss_FF As String = ""
        Dim ss_Reg As String = ""
        Dim ss_Name_Reg As String = ""
        Dim A_Files() As String
        Dim A_Line() As String = Nothing
        Dim A_NNN() As String = Nothing
        Dim A_Znach() As String = Nothing
        Dim z As Double
        Dim b_Zero As Boolean = False
        Dim ss_In As String = ""
        Dim A_REG()
        Dim A_RX() As String

        ' The Tag is the folder path that Load stored on zero-layout nodes.
        ss_FFFF = o_Node.Tag

        A_Files = System.IO.Directory.GetFiles(ss_FFFF, "*.??")
        A_NNN = Nothing
        A_RX = Nothing
        A_Znach = Nothing

        A_RX = Nothing
        A_REG = STAT.g_A_Reg
        ss_Name_Reg = ""
        ss_Mm = ""

        If A_Files.Length = 0 Then

            MsgBox(ss_FFFF, MsgBoxStyle.Critical, "Нет файлов !!!")

        Else


            ' Sorting makes A_NNN keep the numbers in file name order, which is also the order of
            ' the final list.
            Array.Sort(A_Files)

            For i = 0 To A_Files.Length - 1
                ss_FF = A_Files(i)
                ss_FF = ss_FF.Substring(ss_FF.LastIndexOfAny("\/".ToCharArray) + 1)
                ss_In = NN_(ss_FF)
                If IsNumeric(ss_In) Then
                    If IsNothing(A_NNN) Then
                        A_AddS(A_NNN, ss_In)
                    Else
                        ' Array.IndexOf keeps each report number once, however many indexed files
                        ' it has.
                        j = Array.IndexOf(A_NNN, ss_In)
                        If j = -1 Then
                            A_AddS(A_NNN, ss_In)
                        End If
                    End If
                End If
            Next i

            If Not IsNothing(A_NNN) Then
                ' The caption is saved, shows each report's name while it is checked, and is
                ' restored after the loop.
                ss_Name_Reg = Me.Text
                For i = 0 To A_NNN.Length - 1

                    ss_FF = A_NNN(i)
                    ss_Mm = ss_FF
                    ss_Reg = Name_Reg(A_REG, ss_FF)

                    Me.Text = ss_Reg

                    A_Files = System.IO.Directory.GetFiles(ss_FFFF, ss_FF & ".??")
                    Array.Sort(A_Files)

                    ' A report starts as zero; the first non-zero value clears b_Zero and leaves
                    ' all three loops.
                    b_Zero = True

                    For j = 0 To A_Files.Length - 1
                        A_Line = System.IO.File.ReadAllLines(A_Files(j), System.Text.Encoding.Default)
                        If A_Line.Length > 0 Then
                            For k = 0 To A_Line.Length - 1
                                ss_In = A_Line(k).Trim
                                ' Splitting on single spaces gives empty tokens where spaces
                                ' repeat, and IsNumeric rejects them. The first token must be a
                                ' number, such as a row number, and only the tokens after it are
                                ' tested. "12 0 0 0" stays zero, "12 0 5 0" does not, and a
                                ' heading line is ignored.
                                A_RX = ss_In.Split(" ")
                                ss_FF = A_RX(0)
                                If IsNumeric(ss_FF) Then
                                    For i_Znach = 1 To A_RX.Length - 1
                                        ss_FF = A_RX(i_Znach)
                                        If IsNumeric(ss_FF) Then
                                            z = CDbl(ss_FF)
                                            If z <> 0 Then
                                                b_Zero = False
                                                Exit For
                                            End If
                                        End If
                                    Next i_Znach
                                End If
                                If Not b_Zero Then
                                    Exit For
                                End If
                            Next k
                        End If
                        If Not b_Zero Then
                            Exit For
                        End If
                    Next j

                    If b_Zero Then

                        '--- ОТЧЕТ НУЛЕВОЙ --- 

                        b_Err = False

                        ' ss_Mm keeps the report number, since ss_FF was overwritten by the
                        ' tokens.
                        A_Files = System.IO.Directory.GetFiles(ss_FFFF, ss_Mm & ".??")

                        For j = 0 To A_Files.Length - 1

                            Try
                                System.IO.File.Delete(A_Files(j))

                            Catch ex As Exception
                                ' The first file that cannot be deleted ends this report's
                                ' deletion and keeps the report off the list; the scan continues
                                ' with the next report.
                                b_Err = True
                                MsgBox(A_Files(j), MsgBoxStyle.Critical, "Ошибка при удалении !!!")
                                Exit For
                            End Try

                        Next j

                        If Not b_Err Then
                            A_AddS(A_Znach, ss_Reg)
                        End If

                    End If
                Next i

                Me.Text = ss_Name_Reg

                ' An empty list means no report was zero or every deletion failed.
                If IsNothing(A_Znach) Then

                    MsgBox("Не найдено отчетов для одаления !!!", MsgBoxStyle.Information, Nothing)

                Else

                    ss_Name_Reg = "УДАЛЕНЫ НУЛЕВЫЕ ОТЧЕТЫ :" & vbCrLf & vbCrLf
                    For i = 0 To A_Znach.Length - 1
                        ss_Name_Reg = ss_Name_Reg & A_Znach(i) & vbCrLf
                    Next i

                    MsgBox(ss_Name_Reg, MsgBoxStyle.Information, "ОК !!!")

                End If

            End If

        End If

        Return b_Err

    End Function

    ''' <summary>
    ''' Enter acts on the selected node. Zero-report mode deletes zero reports, a caption of exactly
    ''' УДАЛИТЬ deletes, and any other caption exports. The returned flags are ignored.
    ''' </summary>
    Private Sub Tree_View_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Tree_View.KeyPress
        If e.KeyChar = Chr(13) Then

            If STAT.b_0_Podr Then
                DEL_PODR0(Tree_View.SelectedNode)

            Else

                If Button_ALL.Text = "УДАЛИТЬ" Then
                    DEL_PODR(Tree_View.SelectedNode)
                Else
                    Export_DD(Tree_View.SelectedNode)
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Uses the same routing as Enter. A caption that only begins with УДАЛИТЬ exports here, while
    ''' Button_ALL_Click treats it as delete mode.
    ''' </summary>
    Private Sub Tree_View_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Tree_View.MouseDoubleClick


        If STAT.b_0_Podr Then

            DEL_PODR0(Tree_View.SelectedNode)

        Else

            If Button_ALL.Text = "УДАЛИТЬ" Then
                DEL_PODR(Tree_View.SelectedNode)
            Else
                Export_DD(Tree_View.SelectedNode)
            End If

        End If

    End Sub

    ''' <summary>
    ''' In delete mode, deletes through the selected node; otherwise writes the whole period. An
    ''' empty tree only hides the button.
    ''' </summary>
    Private Sub Button_ALL_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_ALL.Click

        Dim A_Files() As String
        Dim b_Err As Boolean = False
        Dim T_NODE As TreeNode
        Dim ss_Nm, ss_Prod, ss_YY, ss_R, ss_MM, ss_YYYY As String

        ss_Nm = Button_ALL.Text

        ss_Prod = F_Dir(STAT.g_A_CNF, "EXPORT")

        ss_YYYY = STAT.Text_YYYY.Text.Trim
        ss_MM = N_Char(CInt(Val(STAT.Text_MM.Text.Trim)))

        ss_YY = ss_YYYY & "_" & ss_MM & ".TXT"

        ss_R = Text

        A_Files = Nothing

        If Tree_View.Nodes.Count > 0 Then

            ' Delete mode is recognised here by the caption beginning with УДАЛИТЬ.
            If ss_Nm.IndexOf("УДАЛИТЬ") = 0 Then

                If STAT.b_0_Podr Then
                    DEL_PODR0(Tree_View.SelectedNode)
                Else

                    T_NODE = Tree_View.SelectedNode
                    ' DEL_PODR shows its own message for an empty selection; this check shows one
                    ' before any call is made.
                    If IsNothing(T_NODE) Then
                        MsgBox("Выделите подразделение или форму !!!!", MsgBoxStyle.Information)
                    Else
                        DEL_PODR(Tree_View.SelectedNode)
                    End If

                End If

            Else

                ' Write_Period closes the form on success; its result is not checked here.
                Write_Period()

            End If

        Else
            Button_ALL.Visible = False

        End If

    End Sub

    ''' <summary>
    ''' Writes the reports of every unit and every month folder in the tree to one file,
    ''' YYYY_MM.TXT, and closes the form when all went well. It relies on the period layout, where
    ''' unit nodes carry "[code]" and children carry the folder suffix. Returns True when the old
    ''' file could not be removed or a write failed.
    ''' </summary>
    Private Function Write_Period() As Boolean

        Dim b_Err As Boolean = False
        Dim T_Node, O_node As TreeNode
        Dim ss_Nm, ss_Txt, ss_Prod, ss_YY, ss_R, ss_MM, ss_YYYY As String
        Dim i As Integer
        Dim A_Files() As String
        Dim s_YY As String = ""
        Dim s_YYYYYX As String = ""

        ss_Nm = Button_ALL.Text

        ss_Prod = F_Dir(STAT.g_A_CNF, "EXPORT")

        ss_YYYY = STAT.Text_YYYY.Text.Trim
        ss_MM = N_Char(CInt(Val(STAT.Text_MM.Text.Trim)))

        ' For example "2015_08.TXT", placed in the EXPORT folder when F_Dir returns one.
        ss_YY = ss_YYYY & "_" & ss_MM & ".TXT"

        ss_R = Text

        A_Files = Nothing

        If ss_Prod.Length > 0 Then
            ss_YY = ss_Prod & "\" & ss_YY
        End If
        ' The StreamWriter below opens in append mode, so an old file is removed first; if that
        ' fails, nothing is written.
        If System.IO.File.Exists(ss_YY) Then
            Try
                System.IO.File.Delete(ss_YY)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, "Ошибка при удалении файла !!!")
                b_Err = True
            End Try
        End If

        If Not b_Err Then
            Dim S_file As New System.IO.StreamWriter(ss_YY, True, System.Text.Encoding.Default)
            ' This is a common prefix such as g_Dir_Dat\DAT_1508., to which each child's suffix is
            ' added.
            ss_Prod = STAT.g_Dir_Dat & "\" & "DAT_" & ss_YYYY.Substring(2, 2) & ss_MM & "."

            For Each T_Node In Tree_View.Nodes

                ss_Nm = T_Node.Text
                ' The caption shows the unit being written and is restored after the loops.
                Text = ss_Nm
                ' "Name [0123]" gives "0123]" here and "0123" on the next line.
                ss_Nm = ss_Nm.Substring(ss_Nm.LastIndexOf("[") + 1).Trim
                ss_Nm = ss_Nm.Substring(0, ss_Nm.Length - 1)

                For Each O_node In T_Node.Nodes

                    s_YY = O_node.Text
                    ' A child's text up to any "-" is the folder suffix.
                    i = s_YY.IndexOf("-")

                    If i >= 0 Then
                        s_YY = s_YY.Substring(0, i).Trim
                    End If

                    ' ss_Nm is the bracket text as written; the files are named by the integer form
                    ' of the code, as Load found them.
                    A_Files = System.IO.Directory.GetFiles(ss_Prod & s_YY, CInt(ss_Nm) & ".??")

                    If A_Files.Length > 0 Then

                        ' Sorted so that the code's indexed files go out in name order.
                        Array.Sort(A_Files)

                        For i = 0 To A_Files.Length - 1

                            s_YY = A_Files(i)

                            ss_Txt = System.IO.File.ReadAllText(s_YY, System.Text.Encoding.Default)

                            Try

                                ' Each file is preceded by vbCrLf, so the output starts with a
                                ' line break and a line break separates the files.
                                S_file.Write(vbCrLf & ss_Txt)

                            Catch ex As Exception
                                MsgBox(ss_YY, MsgBoxStyle.Critical, "Ошибка при записи в файл !!!")
                                b_Err = True

                                ' The exits cascade through the file, folder and unit loops.
                                Exit For
                            End Try

                        Next i

                        If b_Err Then Exit For

                    End If


                Next O_node

                If b_Err Then Exit For

            Next T_Node

            Text = ss_R

            ' The writer is closed on both outcomes, so output written before an error stays in
            ' the file.
            S_file.Close()
            S_file = Nothing

            If Not b_Err Then
                MsgBox(ss_YY, MsgBoxStyle.Information, "Информация выгружена !!!")
                ' Closing runs FormClosing, which hides the buttons and resets the captions and
                ' the mode.
                Me.Close()
            End If

        End If

        Return b_Err

    End Function

    Private Function F_() As Boolean
        Dim yes As Boolean = False


        Return yes
    End Function

End Class
