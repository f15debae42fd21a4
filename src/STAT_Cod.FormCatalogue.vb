' Builds the catalogue of statistical report forms and the tools around it. It fills a TreeView
' with subfolders and .PSP/.LINK files, coloured by their companion files. It creates .HTM and
' .XLS documents from templates by replacing the row-name placeholder. It reads form code and
' period from DAT_ folder names, and builds the in-memory form list (passed in as a_Form) from
' YYYY_MM.FFF directories and their descriptor .TXT files. It also runs the percentage comparison
' over the checked subdivisions in STAT_VV. The Boolean-returning routines that report problems
' return True on failure, usually after showing a message box, so callers stop at the first True.
Imports System.IO
Imports System.Text

Partial Module STAT_Cod

    '-----------------------------------------------------------------------------------

    '-----------------------------------------------------------------------------------

    '-----------------------------------------------------------------------------------

    Private Function Scan_Folder1(ByVal s_Dir As String, ByRef o_Node As TreeNode) As Boolean

        Scan_Folder1 = False
        Dim i_Poz As Integer
        Dim o_Node_Empty, o_Node_Scan As TreeNode
        Dim ss, z_Ext, s_Find, s_Node_Scan As String

        ' Each subfolder becomes a " >> name" node unless Node_Exist finds its path already under
        ' o_Node, so rescanning the same folder adds no duplicates.
        For Each s_Find In Directory.GetDirectories(s_Dir)

            ' Both separators are searched, so paths with "\" or "/" give the last segment; Mid is
            ' 1-based, hence i_Poz + 2 to skip the separator itself.
            i_Poz = s_Find.LastIndexOfAny("\/".ToCharArray)
            s_Node_Scan = Mid(s_Find, i_Poz + 2)

            If Not IsNothing(o_Node) Then

                If Not Node_Exist(o_Node, s_Find) Then

                    o_Node_Scan = New TreeNode
                    o_Node_Scan.Text = " >> " + s_Node_Scan

                    ' The blank child node gives the folder node an expand glyph before its
                    ' contents are read; its tag is the folder path with "-" appended, which keeps
                    ' it distinct from the real folder node's tag.
                    o_Node_Empty = New TreeNode
                    o_Node_Empty.Text = " "
                    o_Node_Empty.Tag = s_Find + "-"
                    o_Node_Scan.Nodes.Add(o_Node_Empty)

                    o_Node_Scan.Tag = s_Find
                    o_Node.Nodes.Add(o_Node_Scan)

                End If

            End If

        Next

        For Each ss In Directory.GetFiles(s_Dir)
            ' Mid is 1-based while i_Poz is 0-based, so Mid(ss, i_Poz + 1) starts at the dot: for
            ' "a.psp", i_Poz is 1 and z_Ext becomes ".PSP" after upper-casing.
            i_Poz = ss.LastIndexOf(".")
            If i_Poz >= 0 Then
                z_Ext = Mid(ss, i_Poz + 1)
                z_Ext = z_Ext.ToUpper
                ' Only .PSP and .LINK files are listed; matching is case-insensitive because z_Ext
                ' was upper-cased.
                If z_Ext = ".PSP" Or z_Ext = ".LINK" Then
                    o_Node_Add(o_Node, ss, i_Poz, z_Ext)
                End If
            End If
        Next


    End Function
    '-----------------------------------------------------------------------------------
    Private Function o_Node_Add(ByRef o_Node As TreeNode, ByVal s_File As String, ByVal i_Poz As Integer, ByVal s_Ext As String) As Boolean
        Dim o_Node_Scan As TreeNode
        Dim s_Scan_File, s_Print As String
        Dim i As Integer

        ' For "C:\D\Form1.PSP", s_Scan_File is "C:\D\Form1" (path without extension), used below
        ' to look for companion files, and s_Print ends as "Form1".
        s_Scan_File = s_File.Substring(0, i_Poz)
        i = s_File.LastIndexOfAny("\/".ToCharArray)
        s_Print = Mid(s_File, i + 2)
        ' Drops the extension: ".PSP" or ".LINK".
        s_Print = Mid(s_Print, 1, s_Print.Length - s_Ext.Length)

        If Not IsNothing(o_Node) Then
            If Not Node_Exist(o_Node, s_File) Then
                o_Node_Scan = New TreeNode
                o_Node_Scan.Text = s_Print
                o_Node_Scan.Tag = s_File
                ' The colour is chosen by the first rule that holds: .LINK is red; otherwise a
                ' companion .XLS gives blue, else .DOC gives medium violet red, else .HTM gives
                ' green; with none of them the default colour stays.
                If s_Ext = ".LINK" Then
                    o_Node_Scan.ForeColor = Drawing.Color.Red
                ElseIf System.IO.File.Exists(s_Scan_File + ".XLS") Then
                    o_Node_Scan.ForeColor = Drawing.Color.Blue
                ElseIf System.IO.File.Exists(s_Scan_File + ".DOC") Then
                    o_Node_Scan.ForeColor = Drawing.Color.MediumVioletRed
                ElseIf System.IO.File.Exists(s_Scan_File + ".HTM") Then
                    o_Node_Scan.ForeColor = Drawing.Color.Green
                End If
                o_Node.Nodes.Add(o_Node_Scan)
            End If
        End If

    End Function
    '-----------------------------------------------------------------------------------
    Public Function V_Found_(ByVal a_CNF As Object(), ByVal ss As String) As Boolean
        Dim a As String() = Nothing
        Dim i_Poz As Integer
        Dim i As Integer

        V_Found_ = False
        ' Each a_CNF entry is an array whose element 1 holds a String array; the search stops at
        ' the first entry where Poz_Scan_Near returns a non-negative position.
        For i = 0 To a_CNF.GetUpperBound(0)
            a = a_CNF(i)(1)
            i_Poz = Poz_Scan_Near(a, ss)
            If i_Poz >= 0 Then
                V_Found_ = True
                Exit For
            End If
        Next

    End Function
    '-----------------------------------------------------------------------------------

    Private Function Gen_HTM(ByVal s_Dir As String, ByVal ss As String, ByVal s_TXT_HTM As String) As Boolean

        Dim s_HTM_File, s_FFF_Per_Name, s_FFF As String

        Gen_HTM = False
        s_FFF_Per_Name = ""
        s_FFF = ""

        ' A name starting with a digit is passed through F_Str with a space separator to obtain
        ' the text put into the template; other names are used whole.
        If IsNumeric(ss.Substring(0, 1)) Then
            F_Str(ss, " ", s_FFF_Per_Name)
        Else
            s_FFF_Per_Name = ss
        End If

        ' Only the placeholder token is replaced; the rest of s_TXT_HTM is written unchanged to
        ' <s_Dir>\<ss>.HTM in the system default encoding.
        s_FFF = s_TXT_HTM.Replace("наименование_строки", s_FFF_Per_Name)

        s_HTM_File = s_Dir + "\" + ss + ".HTM"

        Try
            File.WriteAllText(s_HTM_File, s_FFF, Encoding.Default)
        Catch ex As Exception
            ' True signals failure to the caller; the message box shows the target path and the
            ' exception text.
            Gen_HTM = True
            MsgBox(s_HTM_File, MsgBoxStyle.Critical, ex.Message)
        End Try

    End Function
    '-----------------------------------------------------------------------------------
    Private Function Gen_XLS(ByVal s_File As String, ByVal o_Excel As Object, ByVal s_Dir As String, ByVal ss As String, ByVal s_TXT_HTM As String) As Boolean

        Dim s_XLS_File, s_Name, ss_ As String
        Dim vvv, xlSheet, o_Range As Object

        Gen_XLS = False
        s_Name = ""
        ss_ = ""

        vvv = Nothing
        xlSheet = Nothing
        o_Range = Nothing

        If IsNumeric(ss.Substring(0, 1)) Then
            F_Str(ss, " ", s_Name)
        Else
            s_Name = ss
        End If

        ' The target workbook is named after ss, while the template is the sibling of s_File with
        ' its last four characters replaced, e.g. "X.PSP" gives "X.XLS".
        s_XLS_File = s_Dir + "\" + ss + ".XLS"

        s_File = s_File.Substring(0, s_File.Length - 4) + ".XLS"

        Try
            ' Overwrite is allowed, so regenerating replaces an existing workbook; a failed copy
            ' sets the error flag and skips all Excel work.
            File.Copy(s_File, s_XLS_File, True)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Ошибка при копировании шаблона !!!")
            Gen_XLS = True
        End Try

        If Not Gen_XLS Then

            If System.IO.File.Exists(s_XLS_File) Then
                ' Open_XLS returns True on failure and otherwise fills vvv with the workbook and
                ' xlSheet with the sheet edited below.
                Gen_XLS = Open_XLS(s_XLS_File, o_Excel, vvv, xlSheet)
            Else
                Gen_XLS = True
            End If

            If Not Gen_XLS Then

                With xlSheet
                    ' The placeholder is replaced across the sheet's used range only, with the
                    ' same name text that Gen_HTM derives.
                    o_Range = .UsedRange
                    XLS_Replace(o_Range, "наименование_строки", s_Name)
                End With

                If Not IsNothing(vvv) Then
                    ' The workbook is saved and closed here so the copied file holds the
                    ' substitution; the references are cleared afterwards.
                    vvv.save()
                    vvv.close()
                    vvv = Nothing
                    xlSheet = Nothing
                    o_Range = Nothing
                End If

            End If

        End If


    End Function

    '-----------------------------------------------------------------------------------
    Public Function NN(ByVal ss As String, ByRef s_Right As String) As String

        NN = ""
        Dim ss_ As Char
        Dim i As Integer

        ' Collects the leading digits: for "12AB" it returns "12" and sets s_Right to "AB"; when
        ' ss starts with a non-digit, it returns "" and leaves s_Right as it was.
        For i = 1 To ss.Length
            ss_ = CType(Mid(ss, i, 1), Char)
            If Not IsNumeric(ss_) Then
                Exit For
            End If
            NN &= ss_
            ' When every character is a digit, s_Right becomes "" because Mid past the end is not
            ' taken.
            If i = ss.Length Then
                s_Right = ""
            Else
                s_Right = Mid(ss, i + 1)
            End If

        Next

    End Function
    '-----------------------------------------------------------------------------------
    Public Function NN_(ByVal ss As String) As String

        NN_ = ""
        Dim ss_ As Char
        Dim i As Integer

        ' Same leading-digit scan as NN without reporting the remainder: "305XY" gives "305", "X1"
        ' gives "".
        For i = 1 To ss.Length
            ss_ = CType(Mid(ss, i, 1), Char)
            If Not IsNumeric(ss_) Then
                Exit For
            End If
            NN_ &= ss_
        Next

    End Function
    '-----------------------------------------------------------------------------------
    Public Function NN_Back(ByVal ss As String) As String
        Dim ss_ As Char
        Dim i As Integer
        Dim s_Name As String = ""
        NN_Back = ""

        ' Walks from the last character backwards, prepending digits until the first non-digit:
        ' "AB12" gives "12".
        For i = ss.Length - 1 To 0 Step -1
            ss_ = CType(ss.Substring(i, 1), Char)
            If Not IsNumeric(ss_) Then
                Exit For
            End If
            s_Name = ss_ & s_Name
        Next

        Return s_Name
    End Function
    '-----------------------------------------------------------------------------------
    Public Function NN_Back_(ByRef ss As String) As String
        Dim ss_ As Char
        Dim i As Integer

        NN_Back_ = ""

        ' Same trailing-digit scan as NN_Back, but ss is also cut back to the part before those
        ' digits.
        For i = ss.Length - 1 To 0 Step -1
            ss_ = CType(ss.Substring(i, 1), Char)
            If Not IsNumeric(ss_) Then
                Exit For
            End If
            NN_Back_ = ss_ & NN_Back_
        Next

        ' After the loop, i is the index of the first non-digit from the right, so "AB12" leaves
        ' ss as "AB"; an all-digit or empty ss leaves i at -1 and ss becomes "".
        ss = ss.Substring(0, i + 1)

    End Function
    '-----------------------------------------------------------------------------------
    Private Function V_Old_Period(ByRef s_TXT As String, ByVal a_Form As Object()) As Boolean
        Dim a As String()
        Dim i As Integer

        V_Old_Period = False
        i = 0
        a = Nothing

        ' The text is split into lines, adjusted by STAT_Z.V_Old against the form array, then
        ' reassembled by STAT_Z.Mod_PASP_ and handed back through the ByRef s_TXT.
        Txt_Split(a, s_TXT, vbCrLf)

        STAT_Z.V_Old(a, a_Form)
        s_TXT = STAT_Z.Mod_PASP_(a)

    End Function
    '-----------------------------------------------------------------------------------
    Public Function FFF_Name(ByRef s_Dir As String, ByRef s_FFF As String, ByRef s_YYYY_MM As String) As Boolean
        Dim s_M As String
        Dim i As Integer

        FFF_Name = False

        ' Only the last path segment is examined, upper-cased, and it must look like
        ' "DAT_YYMM.FFF", exactly 12 characters.
        s_M = s_Dir.Substring(s_Dir.LastIndexOfAny("\/".ToCharArray) + 1).ToUpper

        If s_M.Length = 12 Then
            If s_M.Substring(0, 4) = "DAT_" Then

                ' Despite its name, s_YYYY holds four digits: two of year and two of month, e.g.
                ' "9803" in "DAT_9803.012".
                Dim s_YYYY As String = s_M.Substring(4, 4)
                s_FFF = s_M.Substring(9, 3)

                If s_M.Length = 12 And s_M.Substring(0, 4).ToUpper = "DAT_" _
                And Is_Digit(s_YYYY) And s_M.Substring(8, 1) = "." _
                And Is_Digit(s_FFF) Then

                    ' The comparison is between strings: "9803" > "50" gives "1998 03", while
                    ' "2405" gives "2024 05".
                    If s_YYYY > "50" Then
                        s_YYYY_MM = "19" + s_YYYY.Substring(0, 2) + " " + s_YYYY.Substring(2, 2)
                    Else
                        s_YYYY_MM = "20" + s_YYYY.Substring(0, 2) + " " + s_YYYY.Substring(2, 2)
                    End If

                    ' The form code must exist in STAT.g_A_Form; its name is then appended, e.g.
                    ' "012 - <name>", otherwise the call reports failure.
                    i = A_Scan(STAT.g_A_Form, s_FFF)
                    If i >= 0 Then
                        Dim s_Name As String = STAT.g_A_Form(i)(STAT.i_FORM_NAME)
                        s_FFF += " - " + s_Name
                    Else
                        FFF_Name = True
                    End If
                Else
                    FFF_Name = True
                End If
            End If
        Else
            FFF_Name = True
        End If


    End Function
    '-----------------------------------------------------------------------------------
    Public Function Menu_DELPodr(ByVal s_YY As String, ByVal s_MM As String) As Boolean

        Dim a_Dir As String()
        Dim i As Integer

        Menu_DELPodr = False
        i = 0

        ' Matches period folders such as "DAT_2305.012" for every form code of that year and
        ' month.
        a_Dir = Directory.GetDirectories(STAT.g_Dir_Dat, "DAT_" & s_YY & s_MM & ".???")

        Dim s_YYYY_MM As String = ""
        Dim s_FFF As String = ""

        ' The full-deletion right is checked first, so a user holding both DEL_PODR and DEL_0PODR
        ' gets the full delete button; DEL_0PODR alone opens only the zero-report deletion.
        If In_A_Cnf(STAT.g_A_CNF, "DEL_PODR", "STAT_WIN") Then
            ' The flag is set before the dialog opens, together with the button layout, so
            ' Stat_Export shows a deletion action instead of its normal export buttons.
            STAT.g_b_Exp_Per = True
            Stat_Export.Button_REG.Visible = False
            Stat_Export.Button_ALL.Text = "УДАЛИТЬ"
            Stat_Export.Button_ALL.Visible = True
            Stat_Export.ShowDialog()
        ElseIf STAT.b_0_Podr And In_A_Cnf(STAT.g_A_CNF, "DEL_0PODR", "STAT_WIN") Then
            STAT.g_b_Exp_Per = True
            Stat_Export.Button_REG.Visible = False
            Stat_Export.Button_ALL.Text = "УДАЛИТЬ ПОДРАЗДЕЛЕНИЯ С НУЛЕВЫМИ ОТЧЕТАМИ"
            Stat_Export.Button_ALL.Visible = True
            Stat_Export.ShowDialog()
        Else
            ' Without either right, the menu item is disabled so the user is not offered it again.
            STAT.Menu_Уд_Подр.Enabled = False
            MsgBox("У Вас нет прав для удаления !!!", MsgBoxStyle.Critical, "???")
        End If

    End Function
    '---------------------------------------------------------------------
    Public Function F_A_Form(ByVal a_Cnf As Object(), ByRef a_Form As Object(), ByVal s_Dir As String) As Boolean

        F_A_Form = False

        Dim ss, sss, s_Report_Cnf, s_FFF As String
        Dim i, ii As Integer
        Dim a_Form_CNF, a_Cnf_List As String()

        a_Cnf_List = Nothing
        a_Form_CNF = Nothing

        ' The "FORM" parameter, when present, restricts which form codes are catalogued; when
        ' absent, every matching folder is taken.
        Parameter_A_Cnf(a_Cnf, a_Form_CNF, "FORM")

        If System.IO.Directory.Exists(s_Dir) Then
            For Each ss In Directory.GetDirectories(s_Dir)
                i = ss.LastIndexOfAny("\/".ToCharArray)
                sss = Mid(ss, i + 2)
                ' Folder names must be "YYYY_MM.FFF", 11 characters, e.g. "2023_05.012": year
                ' "2023", month "05", code "012", with "_" at position 5 and "." at position 8.
                If sss.Length = 11 Then
                    Dim s_YYYY As String = Left(sss, 4)
                    Dim s_MM As String = Mid(sss, 6, 2)
                    s_FFF = Right(sss, 3)
                    If IsNumeric(s_FFF) And IsNumeric(s_YYYY) And IsNumeric(s_MM) _
                    And Mid(sss, 5, 1) = "_" And Mid(sss, 8, 1) = "." Then

                        If IsNothing(a_Form_CNF) Then
                            F_A_Form = F_A_Form_(a_Form, sss, ss)
                        Else
                            If A_ScanS(a_Form_CNF, s_FFF) >= 0 Then
                                F_A_Form = F_A_Form_(a_Form, sss, ss)
                            End If
                        End If

                    End If
                End If

                ' The first folder that fails stops the scan, leaving a_Form with only the forms
                ' added so far.
                If F_A_Form Then
                    Exit For
                End If

            Next

            ' Nothing added at all is an error; when a restriction list exists, its codes are
            ' shown so the user can see why nothing matched.
            If IsNothing(a_Form) Then

                If IsNothing(a_Form_CNF) Then
                    MsgBox("ОШИБКА !!!", MsgBoxStyle.Critical, "Классификатор форм не сформирован !!!")
                Else
                    s_Report_Cnf = "В системе задано ограничение по формам :" + vbCrLf + vbCrLf
                    For ii = 0 To a_Form_CNF.GetUpperBound(0)
                        s_Report_Cnf &= a_Form_CNF(ii) + vbCrLf
                    Next
                    MsgBox(s_Report_Cnf, MsgBoxStyle.Critical, "Классификатор форм не сформирован !!!")
                End If

                F_A_Form = True
            End If
        Else
            MsgBox("Не найден директорий !!!", MsgBoxStyle.Critical, s_Dir)
            F_A_Form = True
        End If

    End Function
    '---------------------------------------------------------------------

    Private Function F_A_Form_(ByRef a_Form As Object(), ByVal s_Txt As String, ByVal s_Dir As String) As Boolean

        Dim a_Form_Add As Object()
        Dim i_Period As Integer
        Dim a_RR As Object()
        Dim s_Name As String = ""
        Dim s_FFF As String
        a_RR = Nothing

        Dim s_YYYY As String = Left(s_Txt, 4)
        Dim s_MM As String = Mid(s_Txt, 6, 2)
        s_FFF = Right(s_Txt, 3)

        Dim s_Period As String
        ' For folder "2023_05.012" the descriptor is "012_2305.TXT" inside that folder.
        Dim s_Name_File As String = s_FFF + "_" + Mid(s_YYYY, 3, 2) + s_MM + ".TXT"
        Dim s_FIle As String = s_Dir + "\" + s_Name_File

        If System.IO.File.Exists(s_FIle) Then

            Dim ss As String = System.IO.File.ReadAllText(s_FIle, Encoding.Default).Trim

            ' An empty or whitespace-only descriptor is rejected, because the form name and
            ' periodicity come from it.
            If ss.Length = 0 Then
                F_A_Form_ = True
                MsgBox("Ошибка !!! " + vbCrLf + "Файл " + s_Name_File + vbCrLf + "не содержит информации о наименовании и периодичности формы !!!", MsgBoxStyle.Critical, s_FIle)
                Exit Function
            End If

            F_A_Form_ = F_A_Form_1(ss, s_Name, i_Period)

            If Not F_A_Form_ Then

                If s_Name.Length = 0 Then
                    ' A descriptor whose first line is blank gets the fallback name "FORMA
                    ' <code>".
                    s_Name = "FORMA " + s_FFF
                End If

                F_A_Form_ = F_A_RR(a_RR, s_Txt, s_Dir)

                If Not F_A_Form_ Then
                    ' The entry is sized by i_FORM_RR, so that index must be the highest slot; it
                    ' holds code, base period ("202305"), name, periodicity and the row array from
                    ' F_A_RR.
                    ReDim a_Form_Add(i_FORM_RR)

                    a_Form_Add(i_FORM_COD) = s_FFF

                    s_Period = s_YYYY + s_MM
                    a_Form_Add(i_FORM_BASE_PER) = s_Period

                    a_Form_Add(i_FORM_NAME) = s_Name

                    a_Form_Add(i_FORM_PERIOD) = i_Period

                    a_Form_Add(i_FORM_RR) = a_RR

                    A_AddOO(a_Form, a_Form_Add)

                End If

            End If

        Else
            F_A_Form_ = True
            MsgBox("Отсутствует файл : " + vbCrLf + s_FIle, MsgBoxStyle.Critical, "Ошибка !!! ")
        End If


    End Function
    '---------------------------------------------------------------------

    Private Function F_A_Form_1(ByVal ss As String, ByRef s_Name As String, ByRef i_Period As Integer) As Boolean
        Dim i As Integer
        Dim sss, s_Right_ As String
        Dim a As String()

        s_Right_ = ""

        ' After upper-casing, the text is split on CR only; the first piece, trimmed, is the form
        ' name, and a one-line descriptor gets a periodicity of 12.
        ss = ss.ToUpper

        a = ss.Split(vbCr)

        s_Name = a(0).Trim

        If a.GetUpperBound(0) = 0 Then
            i_Period = 12
        Else
            sss = ss.ToUpper

            i = ss.IndexOf("N_PERIOD")

            If i = 0 Then
                i_Period = 12
            Else
                ' The text after the N_PERIOD key is cut at the next CRLF by F_Str; when that cut
                ' yields nothing, the whole remainder is tested instead, and any non-numeric value
                ' falls back to 12.
                sss = F_Str(ss, "N_PERIOD", s_Right_)
                If sss.Length = 0 Then
                    i_Period = 12
                Else
                    sss = F_Str(s_Right_, vbCrLf, ss)
                    If sss.Length = 0 Then
                        If IsNumeric(s_Right_) Then
                            i_Period = Val(s_Right_)
                        Else
                            i_Period = 12
                        End If
                    Else
                        If IsNumeric(sss) Then i_Period = Val(sss) Else i_Period = 12
                    End If
                End If
                sss = sss
            End If

        End If

    End Function
    '---------------------------------------------------------------------
    Public Function F_Percent() As Boolean
        Dim a_RR As Object()
        Dim b_Found As Boolean

        F_Percent = False
        b_Found = False
        Dim ss As String = ""
        Dim s_File, s_HTM_File, s_FFF, s_Form, s_Tempoper As String

        Dim s_YYYY As String
        Dim s_YY As String

        Dim s_MM As String

        s_FFF = ""
        s_Tempoper = ""

        s_Form = STAT_VV.Text

        ' The report file lives in the current working directory and is deleted first, so a stale
        ' report is not opened after a run that writes nothing.
        s_HTM_File = System.IO.Directory.GetCurrentDirectory() + "\View_Percent.HTM"

        a_RR = Nothing

        If System.IO.File.Exists(s_HTM_File) Then
            Try
                System.IO.File.Delete(s_HTM_File)
            Catch ex As Exception
                MsgBox(s_HTM_File, MsgBoxStyle.Critical, "Ошибка при удалении файла !!!")
            End Try
        End If

        ss = ""
        ' The form code is the part of the combo text before "-", matching the "code - name"
        ' format produced by FFF_Name.
        s_FFF = F_Str(STAT_VV.Combo_FFF.Text.Trim, "-", ss).ToString.Trim

        s_YYYY = STAT_VV.Txt_YYYY.Text.Trim

        ' Only the last two digits of the year are kept: "2023" gives "23", giving a data path
        ' like "<g_Dir_Dat>\DAT_2305.012".
        s_YY = s_YYYY.Substring(2)

        s_MM = N_Char(STAT_VV.Txt_MM.Text)

        ' Found_BasePer fills s_Tempoper with the base period under which the form is catalogued
        ' for that date; an empty result means the form has no catalogue entry for it.
        Found_BasePer(STAT.g_A_Form, s_YYYY, s_MM, s_FFF, s_Tempoper)

        If s_Tempoper.Length = 0 Then
            MsgBox("Форма некаталогизирована для данного отчетного периода !!!", MsgBoxStyle.Critical)
            F_Percent = True
            Exit Function
        End If

        F_A_RR_Summ(STAT.g_A_Form, a_RR, s_FFF, s_Tempoper)

        s_File = STAT.g_Dir_Dat + "\DAT_" + s_YY + s_MM + "." + s_FFF

        If STAT_VV.Data_Grid.Visible Then

            ' F_Percent_Scan1 sets b_Found when at least one subdivision is selected; the
            ' comparison runs only then and only if the first scan reported no error.
            F_Percent = F_Percent_Scan1(b_Found, s_Form)
            If b_Found Then
                If Not F_Percent Then
                    F_Percent = F_Percent_Scan2(s_Form, a_RR, s_File, s_HTM_File)
                End If
            Else
                MsgBox("Не выбрано ни одно подразделение !!!", MsgBoxStyle.Critical)
            End If

        Else
            MsgBox("Не выбрана форма !!!", MsgBoxStyle.Critical)
        End If

        MsgBox("OK !!!", MsgBoxStyle.Information)

    End Function
    '-----------------------------------------------------------------------------------
    Private Function F_Percent_Scan2(ByVal s_Inf As String _
        , ByVal a_RR As Object() _
        , ByVal s_Dir As String _
        , ByVal s_File As String _
        ) As Boolean
        Dim i_Proc, i As Integer
        Dim b_Check As Boolean
        Dim sss As String = ""
        Dim s_Name_RR_Proc As String = ""
        Dim s_Tempoper As String = ""
        ' The sums array is taken from STAT.g_a_Summ.
        Dim a_Summ As Object() = STAT.g_a_Summ
        Dim a_RR_Summ As Object() = Nothing

        F_Percent_Scan2 = False
        b_Check = False
        ' The percentage defaults to 11 and must pass Is_Digit before any row is processed.
        sss = InputBox("Введите значение процента", "", "11")

        If Is_Digit(sss) Then

            i_Proc = CType(sss, Integer)

            For i = 0 To STAT_VV.Data_Grid.Rows.Count - 1
                ' Column 0 is the selection checkbox; the row header holds the subdivision
                ' identifier used to look up its sums.
                If CBool(STAT_VV.Data_Grid.Rows(i).Cells(0).Value) Then

                    s_Name_RR_Proc = STAT_VV.Data_Grid.Rows(i).HeaderCell.Value

                    ' Steps run in order for each selected row: F_Cod_Summ, then V_DD_Summ, then
                    ' Percent_Compare, each stopping the loop on failure; a row whose lookup gives
                    ' no s_Tempoper skips all three steps.
                    F_Percent_Scan2 = F_Cod_Summ(s_Dir, a_RR, a_Summ, s_Name_RR_Proc, s_Tempoper)
                    If s_Tempoper.Length > 0 Then
                        If F_Percent_Scan2 Then Exit For

                        F_Percent_Scan2 = V_DD_Summ(s_Dir, a_RR, s_Tempoper)
                        If F_Percent_Scan2 Then Exit For

                        F_Percent_Scan2 = Percent_Compare(b_Check, i_Proc _
                                , s_Dir _
                                , a_RR _
                                , s_Tempoper _
                                , s_Name_RR_Proc _
                                , s_File _
                                , CStr(STAT_VV.Data_Grid.Rows(i).Cells(1).Value) _
                                )
                        If F_Percent_Scan2 Then Exit For

                    End If

                    ' The window title shows the row being processed as progress and is restored
                    ' to s_Inf after the loop.
                    STAT_VV.Text = STAT_VV.Data_Grid.Rows(i).Cells(1).Value

                End If

                If F_Percent_Scan2 Then Exit For

            Next

            STAT_VV.Text = s_Inf

            ' The report is opened only when Percent_Compare set b_Check, meaning something was
            ' written to the file.
            If b_Check Then
                IE_Navigate(s_File)
            End If

        End If

    End Function
    '---------------------------------------------------------------------
    Public Function A_Scan(ByRef aa As Object(), ByVal sss As String) As Integer
        Dim i As Integer
        Dim a As Object()

        A_Scan = -1

        If Not IsNothing(aa) Then
            For i = 0 To aa.GetUpperBound(0)
                ' Entries that are not arrays are skipped; the match is on element 0, trimmed and
                ' case-insensitive, and the first match wins, -1 otherwise.
                If IsArray(aa(i)) Then
                    a = aa(i)
                    If a(0).ToString.ToUpper.Trim = sss.ToUpper.Trim Then
                        A_Scan = i
                        Exit For
                    End If
                End If
            Next
        End If

    End Function
    '---------------------------------------------------------------------
    Public Function A_Scan_not_calc(ByRef aa As Object(), ByVal sss As String) As Integer
        Dim i As Integer

        A_Scan_not_calc = -1

        If Not IsNothing(aa) Then
            For i = 0 To aa.GetUpperBound(0)
                ' Elements are compared directly with late-bound "=", without trimming or case
                ' folding, and the first equal element's index is returned, -1 otherwise.
                If aa(i) = sss Then
                    A_Scan_not_calc = i
                    Exit For
                End If
            Next
        End If

    End Function
    '---------------------------------------------------------------------
End Module
