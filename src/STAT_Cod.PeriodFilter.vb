' Responds to a selection in the STAT tree and supports it with period checks, passport generation
' and text helpers. A selected folder is reloaded only when its *.PERIOD, *.START and *.STOP
' marker files admit the month and year typed on the form. A selected file goes down one of
' several paths: generate passports from a template, list region codes in the combo box, or list
' the SHIF classifier files named in the configuration. Other helpers decide whether a form is due
' in a given month from its N_PERIOD line, load the region classifier, and split text into arrays.
' All of these share state through fields of the STAT form, such as the configuration, form
' catalogue, month/year boxes, combo box and g_Shif.
Partial Module STAT_Cod

    ''' <summary>
    ''' Returns False on every path except the last branch, where it returns whatever
    ''' Parameter_A_Cnf returns; the caller only gets True when reading the STAT_WIN parameters
    ''' reports True.
    ''' </summary>
    Public Function TreeView_AfterSelect() As Boolean
        '==================================================================
        Dim S_Path As String
        Dim a_Reg() As Object = STAT.g_A_Reg
        Dim i As Integer
        Dim s_Name_Form As String

        Dim s_Form As String
        Dim s_Node As String
        Dim s_Data As String
        Dim s_Str As String
        Dim s_Shif As String

        Dim Node As TreeNode

        TreeView_AfterSelect = False

        STAT.Text_MM.BackColor = Color.White
        STAT.Text_YYYY.BackColor = Color.White

        ' The node's FullPath is turned into a disk path: " >> " separators become "\", doubled
        ' backslashes are collapsed, and the first character is dropped. For example "\ >> C: >>
        ' DATA" becomes "\\C:\DATA", then "\C:\DATA", then "C:\DATA".
        S_Path = STAT.Tree_View.SelectedNode.FullPath
        S_Path = S_Path.Replace(" >> ", "\")
        S_Path = S_Path.Replace("\\", "\")
        S_Path = Mid(S_Path, 2)
        STAT.Combo_Box.Visible = False

        ' A folder's children are always cleared first, so a folder whose period rules reject the
        ' typed month ends up with no child nodes at all.
        If System.IO.Directory.Exists(S_Path) Then
            Node = STAT.Tree_View.SelectedNode
            Node.Nodes.Clear()

            If In_Diap_Per(S_Path) Then
                STAT.Combo_Box.Visible = False
                Scan_Folder1(S_Path, Node)
            End If
        Else
            STAT.Combo_Box.Items.Clear()
            ' The node Tag holds the full file name, which Gen_Pasp later parses by name pattern.
            s_Node = STAT.Tree_View.SelectedNode.Tag

            V_All_Fix(s_Node, S_Path)

            ' Gen_Pasp returns True as soon as the file name matches the code_period.section
            ' pattern, even when it then reports an error. In that case none of the branches below
            ' run.
            If Gen_Pasp(STAT.g_A_CNF, s_Node, STAT.g_A_Form) Then
                ' проверяется в GEN_PASP
            ElseIf S_Path.IndexOf(vbCrLf & "STR") > 0 Then
                ' From here on S_Path is handled as multi-line text rather than a path; the whole
                ' text is kept for V_SHIF before S_Path is reused.
                s_Shif = S_Path ' первая строка текста
                s_Form = ""
                ' F_Str returns the text before the delimiter and puts what follows it in its
                ' third argument. The text before "COD"+CRLF is thrown away here, and the next
                ' line then takes the code from the line that follows.
                s_Data = F_Str(S_Path, "COD" & vbCrLf, s_Form) ' № раздела
                s_Data = F_Str(s_Form, vbCrLf, S_Path) ' s_Form - остаток строки, s_Path - текст ф.1 раздела

                ' A code of "0" means "use the first region of the global classifier".
                If s_Data = "0" Then
                    s_Data = STAT.g_A_Reg(0)(0)
                End If

                ' a_Reg starts as a reference to STAT.g_A_Reg (set at its declaration) and is
                ' handed to V_SHIF together with the upper-cased text before it is listed.
                V_SHIF(s_Shif.ToUpper, a_Reg)
                s_Form = ""

                ' Every region becomes a "code - name" item. Only the item whose code equals
                ' s_Data is preselected and stored in g_Cod_Reg; if none match, the combo text is
                ' left empty and g_Cod_Reg keeps its old value.
                For i = 0 To a_Reg.GetUpperBound(0)
                    S_Path = a_Reg(i)(0) & " - " & a_Reg(i)(1)
                    If a_Reg(i)(0) = s_Data Then
                        STAT.g_Cod_Reg = s_Data
                        s_Form = S_Path
                    End If

                    STAT.Combo_Box.Items.Add(S_Path)

                Next

                STAT.Combo_Box.Text = s_Form
                STAT.Combo_Box.Visible = True
                STAT.Tree_View.Focus()

            ElseIf S_Path.IndexOf(vbCrLf & "DAT") = 0 Then
                ' Reached only when the text begins with CRLF+"DAT" (index exactly 0) and the STR
                ' test above failed; the STR test needs its match after position 0.
                MsgBox("Не определен вид запроса !!!", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
                STAT.Combo_Box.Visible = False

            ElseIf S_Path.IndexOf("SHIF") <> -1 Then
                STAT.Combo_Box.Visible = False
            Else
                ' Any other file resets the classifier choice to the default SHIF.TXT before the
                ' configured alternatives are collected.
                STAT.Combo_Box.Text = ""
                STAT.g_Shif = "SHIF.TXT"

                Dim a_IPS() As String = Nothing
                TreeView_AfterSelect = Parameter_A_Cnf(STAT.g_A_CNF, a_IPS, "STAT_WIN")
                If TreeView_AfterSelect Then
                    STAT.Combo_Box.Visible = False
                Else
                    s_Form = ""
                    For i = 0 To a_IPS.GetUpperBound(0)
                        S_Path = a_IPS(i).ToUpper
                        ' Only entries longer than four characters that start with "SHIF" are
                        ' used. The part before "//" is the classifier file name and the remainder
                        ' becomes the visible label. For example "SHIF2020 // REGIONS" gives
                        ' s_Shif "SHIF2020".
                        If S_Path.Length > 4 AndAlso S_Path.Substring(0, 4) = "SHIF" Then
                            s_Shif = F_Str(S_Path, "//", S_Path).ToString.Trim.ToUpper


                            If s_Shif.Length > 0 Then
                                ' The classifier folder is resolved with the same rule as
                                ' F__A_Reg: the SHIF setting from the configuration, or else the
                                ' current directory plus \SHIF.
                                s_Str = F_Dir(STAT.g_A_CNF, "SHIF").Trim
                                If s_Str.Length = 0 Then
                                    s_Str = IO.Directory.GetCurrentDirectory & "\SHIF"
                                End If

                                If IO.Directory.Exists(s_Str) Then
                                    ' A name without ".TXT" gets it appended, so "SHIF2020" is
                                    ' looked up as "SHIF2020.TXT".
                                    If s_Shif.IndexOf(".TXT") = -1 Then
                                        s_Shif = s_Shif & ".TXT"
                                    End If

                                    s_Name_Form = s_Str & "\" & s_Shif
                                    If IO.File.Exists(s_Name_Form) Then
                                        S_Path = S_Path & " (" & s_Shif.ToLower & ")"

                                        STAT.Combo_Box.Items.Add(S_Path)
                                        ' Each added item also becomes the combo text, so the last
                                        ' existing file found stays selected.
                                        STAT.Combo_Box.Text = S_Path
                                    End If
                                End If
                            End If
                        End If

                    Next

                    If STAT.Combo_Box.Text.Trim.Length = 0 Then
                        STAT.g_Shif = "SHIF.TXT"
                        STAT.Combo_Box.Visible = False
                    Else
                        ' With a single candidate there is nothing to choose, so the combo stays
                        ' hidden and g_Shif keeps the default set above.
                        If STAT.Combo_Box.Items.Count = 1 Then
                            STAT.Combo_Box.Visible = False
                        Else
                            ' g_Shif takes the name from the last SHIF entry scanned; this matches
                            ' the combo text when that entry's file exists.
                            STAT.g_Shif = s_Shif

                            STAT.Combo_Box.Visible = True
                            STAT.Tree_View.Focus()
                        End If
                    End If
                End If

            End If
        End If

    End Function


    ''' <summary>
    ''' Appends ii by growing the array one slot at a time, creating a one-element array when aa is
    ''' Nothing. ReDim Preserve copies the array on every call.
    ''' </summary>
    Public Function A_Add_Int(ByRef aa() As Integer, ii As Integer) As Boolean
        '==================================================================
        If IsNothing(aa) Then
            ReDim aa(0)
        Else
            ReDim Preserve aa(aa.GetUpperBound(0) + 1)
        End If
        aa(aa.GetUpperBound(0)) = ii

    End Function

    ''' <summary>
    ''' True only when In_Period accepts the typed month and the typed year+month is not before the
    ''' *.START name and not after the *.STOP name. Only the first marker file of each kind is used,
    ''' and each name is cut at its first dot.
    ''' </summary>
    Private Function In_Diap_Per(s_Dir As String) As Boolean
        '================================================================
        Dim s_Path() As String
        Dim s_FName As String
        Dim s_Parm As String
        Dim s_YYMM As String

        In_Diap_Per = True

        If In_Period(s_Dir) Then
            s_Path = IO.Directory.GetFiles(s_Dir, "*.START")
            ' CInt throws if the month box is not numeric.
            s_YYMM = STAT.Text_YYYY.Text & N_Char(CInt(STAT.Text_MM.Text))

            If s_Path.Length > 0 Then
                s_FName = s_Path(0)
                s_Parm = s_FName.Substring(s_FName.LastIndexOfAny("\/".ToCharArray) + 1)
                s_Parm = s_Parm.Substring(0, s_Parm.IndexOf("."))

                ' This is a string comparison, so the order depends on both values having the same
                ' width. For example "202103" > "202102" rejects February.
                If s_Parm > s_YYMM Then
                    In_Diap_Per = False
                End If
            End If

            If In_Diap_Per Then
                s_Path = IO.Directory.GetFiles(s_Dir, "*.STOP")

                If s_Path.Length > 0 Then
                    s_FName = s_Path(0)
                    s_Parm = s_FName.Substring(s_FName.LastIndexOfAny("\/".ToCharArray) + 1)
                    s_Parm = s_Parm.Substring(0, s_Parm.IndexOf("."))

                    If s_Parm < s_YYMM Then
                        In_Diap_Per = False
                    End If
                End If
            End If
        Else
            In_Diap_Per = False
        End If

    End Function

    ''' <summary>
    ''' With no *.PERIOD file any month is accepted. Otherwise the marker's name lists the allowed
    ''' months, and the typed month must fall in them.
    ''' </summary>
    Private Function In_Period(s_Dir As String) As Boolean
        '===========================================
        Dim s_Path() As String
        Dim s_FName As String
        Dim s_Parm As String
        Dim a_Diaps() As String

        Dim i_MM As Integer

        In_Period = True

        a_Diaps = Nothing

        s_Path = IO.Directory.GetFiles(s_Dir, "*.PERIOD")

        If s_Path.Length > 0 Then
            i_MM = CInt(STAT.Text_MM.Text)

            s_FName = s_Path(0)
            s_Parm = s_FName.Substring(s_FName.LastIndexOfAny("\/".ToCharArray) + 1)
            ' The name is cut at its last dot, unlike the START/STOP names, so only the extension
            ' is removed.
            s_Parm = s_Parm.Substring(0, s_Parm.LastIndexOf("."))
            ' Commas and spaces are normalised to commas before parsing. For example "1, 4 7"
            ' becomes "1  4 7", then "1 4 7", then "1,4,7". The double-space replace is a single
            ' pass, so longer runs of spaces can leave empty items.
            s_Parm = s_Parm.Replace(",", " ")
            s_Parm = s_Parm.Replace("  ", " ")
            s_Parm = s_Parm.Replace(" ", ",")
            a_Diaps = Nothing

            F_A_Diap(s_Parm, a_Diaps)
            V_A_Diap(a_Diaps)

            If Not (In_Diap_Cod_(i_MM, a_Diaps)) Then
                In_Period = False
            End If

        End If

    End Function

    ''' <summary>
    ''' Appends the pieces of s_Txt split on ss to aa, keeping what aa already holds. Each piece
    ''' before a separator is trimmed and added even when empty, while the final remainder is added
    ''' untrimmed and only if non-empty. For example "a ,b," gives "a" and "b". A Nothing text
    ''' leaves aa unchanged.
    ''' </summary>
    Public Function Txt_Split(ByRef aa() As String, s_Txt As String, ss As String) As Boolean
        '===========================================================================
        Dim i_Poz As Integer
        Dim s_Item As String

        If Not IsNothing(s_Txt) Then
            Do While True
                i_Poz = s_Txt.IndexOf(ss)

                If i_Poz = -1 Then
                    If s_Txt.Length > 0 Then
                        A_AddS(aa, s_Txt)
                    End If
                    Exit Do

                Else
                    s_Item = F_Str(s_Txt, ss, s_Txt)
                    s_Item = s_Item.Trim
                    A_AddS(aa, s_Item)
                End If
            Loop
        End If

    End Function

    ''' <summary>
    ''' Same splitting as Txt_Split, but the pieces before each separator are not trimmed, so
    ''' surrounding spaces survive.
    ''' </summary>
    Public Function Txt_Split_(ByRef aa() As String, s_Txt As String, ss As String) As Boolean
        '===========================================================================
        Dim i_Poz As Integer
        Dim s_Item As String

        If Not IsNothing(s_Txt) Then
            Do While True
                i_Poz = s_Txt.IndexOf(ss)

                If i_Poz = -1 Then
                    If s_Txt.Length > 0 Then
                        A_AddS(aa, s_Txt)
                    End If
                    Exit Do

                Else
                    s_Item = F_Str(s_Txt, ss, s_Txt)
                    s_Item = s_Item
                    A_AddS(aa, s_Item)
                End If
            Loop
        End If

    End Function

    ''' <summary>
    ''' Returns True on failure: the folder cannot be created, or SHIF.TXT is missing. Otherwise it
    ''' returns what F_A_Reg returns. On success the folder is recorded in g_Dir_Shif.
    ''' </summary>
    Public Function F__A_Reg(ByRef a_Reg() As Object, ByRef a_Cnf() As Object) As Boolean
        '==================================================================
        Dim s_Dir As String
        Dim s_File As String = ""
        Dim a_Path() As String = Nothing


        s_Dir = F_Dir(a_Cnf, "SHIF").Trim

        If s_Dir.Length = 0 Then
            s_Dir = IO.Directory.GetCurrentDirectory & "\SHIF"
        End If


        If Not (IO.Directory.Exists(s_Dir)) Then
            Try
                ' A failed create is reported and flagged. The Exists check below then skips
                ' loading, so the True result stands.
                IO.Directory.CreateDirectory(s_Dir)

            Catch ex As Exception
                MsgBox(s_Dir, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Ошибка при создании директория !!!")
                F__A_Reg = True

            End Try

        End If


        If IO.Directory.Exists(s_Dir) Then
            s_File = s_Dir & "\" & "SHIF.TXT"
            STAT.g_Dir_Shif = s_Dir
            If IO.File.Exists(s_File) Then
                F__A_Reg = F_A_Reg(a_Reg, s_File)

            Else
                MsgBox("ОШИБКА !!! Отсутствует файл " & vbCrLf & s_File, MsgBoxStyle.Critical, "Классификатор регионов не сформирован.")
                F__A_Reg = True
            End If

            s_File = s_Dir & "\" & "CORR_COD.TXT"
            If IO.File.Exists(s_File) Then
                ' This only ever enables the change-code menu; it is never disabled here.
                STAT.Menu_ChangeCod.Enabled = True
            End If

            ' "????_??" matches subfolders named with four characters, an underscore and two
            ' characters, such as "2020_01". When there are none, the past-years menu is disabled.
            a_Path = IO.Directory.GetDirectories(s_Dir, "????_??")

            If a_Path.Length = 0 Then
                STAT.Menu_Классификатор_ПрошлыеГоды.Enabled = False
            End If

        End If

    End Function

    ''' <summary>
    ''' Looks for a *.STOP marker in the form folder, built from the base period as YYYY_MM.code.
    ''' For example code "12" and period "202101" give "\2021_01.12". The result is False only when
    ''' the marker's name is six digits and sorts before the typed year+month; otherwise it is True.
    ''' GetFiles throws if the folder is missing.
    ''' </summary>
    Public Function Is_Not_Stop(s_FFF As String, s_BASE_PER As String) As Boolean
        '==================================================================
        Dim s_Dir As String
        Dim s_Lab() As String
        Dim s_Path As String
        Dim s_YYMM As String

        s_Dir = STAT.g_Dir_Form + "\" & s_BASE_PER.Substring(0, 4) + "_" & s_BASE_PER.Substring(4, 2) & "." & s_FFF

        s_Path = s_Dir
        s_Lab = IO.Directory.GetFiles(s_Path, "*.STOP")

        If s_Lab.Length > 0 Then
            s_Path = s_Lab(0)
            s_Path = s_Path.Substring(s_Path.LastIndexOfAny("\/".ToCharArray) + 1)
            s_Path = s_Path.Substring(0, s_Path.IndexOf("."))

            If IsNumeric(s_Path) And s_Path.Length = 6 Then
                s_YYMM = STAT.Text_YYYY.Text & N_Char(CInt(STAT.Text_MM.Text))

                If s_Path < s_YYMM Then
                    Is_Not_Stop = True
                End If
            End If
        End If

        Return Not (Is_Not_Stop)

    End Function

    ''' <summary>
    ''' Adds "code - name" to aa when the form is due in month i_MM, reading N_PERIOD from the
    ''' passport file. For example "12" with "202101" reads "\2021_01.12\12_2101.TXT".
    ''' </summary>
    Public Function In_Period_VV(ByRef aa() As String, s_FFF As String, s_Base_PER As String, _
                              i_MM As Integer, s_Name As String) As Boolean
        '==============================================================================
        Dim n_PERIOD As Boolean
        Dim i_Period As Integer = 0

        Dim s_Dir_Form As String
        Dim s_Form As String
        Dim s_Pasp As String
        Dim s_Rest As String


        In_Period_VV = False
        n_PERIOD = False
        s_Dir_Form = STAT.g_Dir_Form + "\" & s_Base_PER.Substring(0, 4) + "_" & s_Base_PER.Substring(4) & "." & s_FFF
        s_Pasp = s_Dir_Form & "\" & s_FFF & "_" & s_Base_PER.Substring(2) & ".TXT"


        ' Appending CRLF lets the line split below find an end even when N_PERIOD is on the last
        ' line.
        s_Form = IO.File.ReadAllText(s_Pasp, System.Text.Encoding.Default).Trim & vbCrLf
        s_Rest = ""
        Dim a_Reg() As Object = Nothing

        s_Form = s_Form.ToUpper

        F_Str(s_Form, "N_PERIOD", s_Rest)
        s_Form = F_Str(s_Rest, vbCrLf, s_Rest)

        s_Form = s_Form.Trim

        If IsNumeric(s_Form) Then
            i_Period = CInt(s_Form)

            ' A month of 0 adds the form whatever its period value is.
            If i_MM = 0 Then
                Add_Form(aa, s_FFF, s_Name)

            ElseIf i_Period = 12 Then
                Add_Form(aa, s_FFF, s_Name)

            ElseIf i_Period = 1 Then
                If i_MM = 12 Then
                    Add_Form(aa, s_FFF, s_Name)
                End If

            ElseIf i_Period = 2 Then
                If i_MM = 6 Or i_MM = 12 Then
                    Add_Form(aa, s_FFF, s_Name)

                End If

            ElseIf i_Period = 4 Then
                If i_MM = 3 Or i_MM = 6 Or i_MM = 9 Or i_MM = 12 Then
                    Add_Form(aa, s_FFF, s_Name)

                End If

            End If

        Else
            ' A non-numeric value is parsed as a month list, in the same way as *.PERIOD names.
            n_PERIOD = False
            a_Reg = Nothing
            F_A_Diap(s_Form, a_Reg)
            V_A_Diap(a_Reg)

            If In_Diap_Cod_(i_MM, a_Reg) Then
                n_PERIOD = True
            End If

            If n_PERIOD Then
                Add_Form(aa, s_FFF, s_Name)
            End If

        End If


    End Function

    ''' <summary>
    ''' Skips duplicates: an entry is added only when Poz_Scan_Near returns -1 for the code.
    ''' </summary>
    Public Function Add_Form(ByRef aa() As String, s_FFF As String, s_Name As String) As Boolean
        '=============================================================================
        If Poz_Scan_Near(aa, s_FFF) = -1 Then
            A_AddS(aa, s_FFF & " - " & s_Name)
        End If
    End Function

    ''' <summary>
    ''' Scans every row without stopping, so the last row matching both code and base period wins;
    ''' if nothing matches, a_RR is left unchanged.
    ''' </summary>
    Public Function VV_A_RR(ByRef a_RR As Object, a_Form() As Object, s_FFF As String, s_BasePer As String) As Boolean
        '=========================================================================================================================

        For i = 0 To a_Form.GetUpperBound(0)
            If a_Form(i)(STAT.i_FORM_COD) = s_FFF And a_Form(i)(STAT.i_FORM_BASE_PER) = s_BasePer Then
                a_RR = a_Form(i)(STAT.i_FORM_RR)
            End If
        Next
    End Function

    ''' <summary>
    ''' Builds a label from aa(ii + i_Cols). Text that does not start with a digit gets the prefix
    ''' "ii+1 - ", and when ii exceeds i_Max the label is just ii+1. For example, with ii=2 and
    ''' i_Cols=3, "Total" gives "3 - Total", "7 rows" stays "7 rows", and empty text gives "3 - ".
    ''' </summary>
    Public Function F_s_Txt_OPS(aa() As String, ii As Integer, i_Max As Integer, i_Cols As Integer) As String
        '================================================================================
        Dim b_Return As Boolean = False
        Dim c_Return As Char = ""

        F_s_Txt_OPS = ""
        c_Return = ""
        If ii <= i_Max Then
            F_s_Txt_OPS = aa(ii + i_Cols).Trim
            If F_s_Txt_OPS.Length > 0 Then
                c_Return = F_s_Txt_OPS.Substring(0, 1)

            Else
                c_Return = ""
            End If

            If IsNumeric(c_Return) Then
                F_s_Txt_OPS = F_s_Txt_OPS
            Else
                F_s_Txt_OPS = (ii + 1).ToString & " - " & F_s_Txt_OPS
            End If
        Else
            F_s_Txt_OPS = (ii + 1).ToString
        End If

    End Function

    ''' <summary>
    ''' Returns the index of the first entry whose upper-cased text starts with s_Par, or -1. s_Par
    ''' itself is not upper-cased, so callers must pass it in upper case. For example, with {"12 -
    ''' A","15 - B"} and "15" it returns 1.
    ''' </summary>
    Public Function A_Scan_Near_(ByRef aa() As String, s_Par As String) As Integer
        '=========================================================================
        Dim i As Integer
        Dim s_Item As String

        A_Scan_Near_ = -1
        For i = 0 To aa.GetUpperBound(0)
            s_Item = aa(i).ToUpper
            If s_Par.Length <= s_Item.Length And Left(s_Item, s_Par.Length) = s_Par Then
                A_Scan_Near_ = i
                Exit For
            End If
        Next i

    End Function

    ''' <summary>
    ''' Parses names shaped like code_YYMM.NN.ext. For example "12_2103.02.TXT" gives code "12",
    ''' period "2103" and section "02". The other checks run only after this whole pattern matches.
    ''' </summary>
    Public Function Gen_Pasp(a_CNF As Object(), s_File As String, a_Form As Object()) As Boolean
        '==================================================================
        Dim s_Data As String
        Dim s_FFF As String
        Dim s_Path As String

        Dim s_BasePer As String
        Dim s_Pasp As String = ""

        Dim i As Integer

        Dim a_Form_Row As Object() = Nothing

        s_Data = s_File.Substring(s_File.LastIndexOfAny("\/".ToCharArray) + 1)
        s_FFF = F_Str(s_Data, "_", s_Data)

        If s_FFF.Length > 0 Then
            s_FFF = s_FFF.Trim
        End If

        If IsNumeric(s_FFF) Then
            s_BasePer = F_Str(s_Data, ".", s_Data)

            If s_BasePer.Length > 0 Then
                s_BasePer = s_BasePer.Trim
            End If

            If IsNumeric(s_BasePer) AndAlso s_BasePer.Length = 4 Then

                ' A textual compare picks the century: "9912" becomes "199912" and "2103" becomes
                ' "202103".
                If s_BasePer > "5000" Then
                    s_BasePer = "19" & s_BasePer
                Else
                    s_BasePer = "20" & s_BasePer
                End If

                s_Path = F_Str(s_Data, ".", s_Data)
                If s_Path.Length = 2 AndAlso IsNumeric(s_Path) Then
                    Gen_Pasp = True

                    For i = 0 To a_Form.GetUpperBound(0)
                        s_Pasp = a_Form(i)(STAT.i_FORM_BASE_PER)

                        If s_FFF = a_Form(i)(STAT.i_FORM_COD) And s_BasePer = s_Pasp Then
                            a_Form_Row = a_Form(i)(STAT.i_FORM_RR)
                            Exit For
                        End If
                    Next

                    If IsNothing(a_Form_Row) Then
                        MsgBox("Форма " & s_FFF & " некаталогизирована для указанного периода !!!", _
                               MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, s_BasePer)

                    ElseIf Val(s_Path) > a_Form_Row.GetUpperBound(0) + 1 Then
                        MsgBox("Номер раздела превышает допустимое значение !!!", _
                               MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, (a_Form_Row.GetUpperBound(0) + 1).ToString)

                    Else
                        ' The template sits beside the file with the last four characters swapped,
                        ' which assumes a three-letter extension.
                        s_Pasp = s_File.Substring(0, s_File.Length - 4) & ".HTM"
                        s_Data = s_File.Substring(0, s_File.Length - 4) & ".XLS"
                        If IO.File.Exists(s_Pasp) Or IO.File.Exists(s_Data) Then
                            Gen_Pasp_(a_CNF, s_File, a_Form, s_FFF, s_BasePer, CInt(Val(s_Path)))
                        Else
                            MsgBox(s_Pasp, MsgBoxStyle.Critical, "Отсутствует шаблон документа !!!")
                        End If
                    End If
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Relies on Gen_Pasp having confirmed that a catalogue row exists and that i_RR lies within
    ''' it; otherwise a_Form_Row would be Nothing or the index would fail.
    ''' </summary>
    Private Function Gen_Pasp_(a_CNF As Object(), s_File As String, a_Form As Object(), s_FFF As String, s_BasePer As String, i_RR As Integer) As Boolean
        '==================================================================================================================
        Dim s_Pasp_Dir As String
        Dim s_Pasp_Txt_Dir As String
        Dim s_Work As String

        Dim a_Form_Row As Object() = Nothing

        Dim s_Form As String
        Dim s_Pasp As String
        Dim s_Exel As String

        Dim i As Integer
        Dim i_Right As Integer
        Dim i_Col As Integer

        Dim n_Error As Boolean = False

        Dim Node As TreeNode


        '**********************************************
        s_Pasp_Txt_Dir = F_Dir(a_CNF, "FORM") & "\" & s_BasePer.Substring(0, 4) & "_" & s_BasePer.Substring(4) & "." & s_FFF & "\" & s_FFF & "_" & _
                         s_BasePer.Substring(2) & "." & N_Char(i_RR) & ".TXT"

        If IO.File.Exists(s_Pasp_Txt_Dir) Then
            For i = 0 To a_Form.GetUpperBound(0)
                If s_FFF = a_Form(i)(STAT.i_FORM_COD) And s_BasePer = a_Form(i)(STAT.i_FORM_BASE_PER) Then
                    a_Form_Row = a_Form(i)(STAT.i_FORM_RR)
                    Exit For
                End If
            Next

            ' The 1-based section selects row i_RR-1, whose columns 1 and 2 supply the values
            ' passed on as i_Right and i_Col.
            i_Right = a_Form_Row(i_RR - 1)(1)
            i_Col = a_Form_Row(i_RR - 1)(2)

            s_Work = IO.File.ReadAllText(s_Pasp_Txt_Dir, System.Text.Encoding.Default)

            Del_All(s_Work)
            Dim a_Txt As String() = Nothing
            Txt_Split(a_Txt, s_Work, vbCrLf)


            '*******************************************

            s_Form = IO.File.ReadAllText(s_File, System.Text.Encoding.Default)

            s_Pasp_Dir = s_File.Substring(0, s_File.LastIndexOfAny("\/".ToCharArray))

            ' Generation needs the "\?\" marker after the first character of the source text.
            ' Without it the error flag is set and no message is shown.
            If s_Form.IndexOf("\?\") > 0 Then
                '********************************************
                s_Pasp = s_File.Substring(0, s_File.Length - 4) & ".HTM"
                s_Exel = s_File.Substring(0, s_File.Length - 4) & ".XLS"

                If IO.File.Exists(s_Pasp) Or IO.File.Exists(s_Exel) Then

                    ' The HTM template takes precedence when both templates exist.
                    If IO.File.Exists(s_Pasp) Then
                        n_Error = Gen_HTM_XLS(s_File, a_Txt, s_Pasp_Dir, s_Pasp, s_Form, _
                                          i_Right, i_Col)
                    Else
                        n_Error = Gen_HTM_XLS(s_File, a_Txt, s_Pasp_Dir, s_Exel, s_Form, _
                                          i_Right, i_Col)
                    End If
                End If
            Else
                n_Error = True
            End If

        Else
            MsgBox(s_Pasp_Txt_Dir, MsgBoxStyle.Critical, "Отсутствует файл описателей !!!")
            n_Error = True

        End If

        '***********
        If Not (n_Error) Then
            MsgBox("Генерация паспортов счета завершена !!!", MsgBoxStyle.Information)
            ' On success the parent folder (from the parent node's Tag) is rescanned so the newly
            ' generated files appear in the tree.
            s_Pasp_Dir = STAT.Tree_View.SelectedNode.Parent.Tag
            Node = STAT.Tree_View.SelectedNode.Parent
            Node.Nodes.Clear()
            Scan_Folder1(s_Pasp_Dir, Node)
        End If

    End Function


End Module
