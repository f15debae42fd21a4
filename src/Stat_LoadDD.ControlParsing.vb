' Part of a form that moves statistical data between worksheets, plain-text data files and a
' logic-control checker. XLS_Write_DD_ writes one text file per section of a nested array and
' first moves any older copy into an ARCHIVE subfolder. XLS_A_Cnv and Add_A_IdGr load groups of
' cell references and read those cells. DD_Read picks one value back out of a written file.
' V_SG_Diap, XLS_F_Log, Log_Left_Right, Mod_S_Log and Podst_Summ_ check control blocks and break
' formulas into parts. Most functions show a message box and return True on error and False
' otherwise, so callers stop at the first True.
Partial Public Class Stat_LoadDD
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' a_DD holds one element per section, each an array of rows, each row an array of cell values.
    ''' When a_True is given, it needs at least as many entries as a_DD. Returns True only when a
    ''' file write fails, and it then stops before the remaining sections.
    ''' </summary>
    Private Function XLS_Write_DD_(ByRef a_DD() As Object, ByVal s_Cod As String, ByVal s_FFF As String, ByVal s_YY As String, ByVal s_MM As String, ByVal s_Dir As String, ByVal a_True() As Boolean) As Boolean

        Dim i As Integer : Dim a() As Object : Dim j As Integer : Dim b() As Object : Dim d As Double : Dim v As Double : Dim n As String
        For i = 0 To a_DD.GetUpperBound(0)
            a = a_DD(i) : If IsNothing(a_True) = True Then : n = "PR_!!" : ElseIf a_True(i) = True Then : n = "PR_++" : Else : n = "PR_??" : End If
            d = 0
            ' Header line built from the form code, the section letter from N_Char(i + 1), the
            ' year, the month and s_Cod. The marker line is put in front of it once the sum is
            ' known.
            Dim s_T As String = "! 0000 " & s_FFF & " " & STAT_Cod.N_Char(i + 1) & " " & s_YY & " " & s_MM & " " & s_Cod & vbCrLf : Dim s_C As String
            For j = 0 To a.GetUpperBound(0)
                ' Each row line starts with its 1-based number, which is converted implicitly from
                ' j + 1 to a string.
                b = a(j) : s_C = j + 1
                For k As Integer = 0 To b.GetUpperBound(0)
                    ' A value that cannot be converted to Double adds 0 to the sum but is still
                    ' written as text. For example, row {"5","x"} gives the line "1 5 x" and adds
                    ' 5 to d.
                    Try : v = b(k) : Catch ex As Exception : v = 0 : End Try : s_C = s_C & " " & b(k) : d = d + v
                Next
                s_C = s_C & vbCrLf : s_T = s_T & s_C
            Next : If d = 0 Then : If n = "PR_++" Then : n = "PR_+0" : ElseIf n = "PR_!!" Then : n = "PR_!0" : Else : n = "PR_?0" : End If
            End If : s_T = n & vbCrLf & s_T : Dim s_File As String = s_Dir & "\" & s_Cod & "." & STAT_Cod.N_Char(i + 1) : Dim s_ARC_D As String = s_Dir & "\ARCHIVE" : Dim s_ARC_P As String
            If System.IO.Directory.Exists(s_ARC_D) = False Then : Try : System.IO.Directory.CreateDirectory(s_ARC_D) : Catch ex As Exception
                    MsgBox("Ошибка при создании архивного директория !!!", MsgBoxStyle.Information, s_ARC_D)
                End Try : End If
            ' Colons are replaced because Windows file names cannot contain them. The archive name
            ' is the data file name plus the current date and time in the form's culture.
            If System.IO.Directory.Exists(s_ARC_D) = True Then : If System.IO.File.Exists(s_File) = True Then : s_C = Now : s_C = s_C.Replace(":", "-") : s_ARC_P = Now.ToString : s_ARC_P = s_ARC_P.Replace(":", "_")
                    s_ARC_P = s_ARC_D & "\" & s_Cod & "." & STAT_Cod.N_Char(i + 1) & " - " & s_ARC_P
                    ' If the move fails, a message is shown and the loop goes on. The WriteAllText
                    ' below then overwrites the old file in place.
                    Try : System.IO.File.Move(s_File, s_ARC_P) : Catch ex As Exception : MsgBox(s_ARC_P, MsgBoxStyle.Information, "Ошибка при переносе файла " & s_Cod & "." & STAT_Cod.N_Char(i + 1) & " в архив !!!") : End Try : End If
            End If
            ' Files are written in the system ANSI code page (Encoding.Default).
            Try : System.IO.File.WriteAllText(s_File, s_T, System.Text.Encoding.Default)
            Catch ex As Exception : MsgBox("Ошибка при записи данных !!!", MsgBoxStyle.Critical, s_File) : XLS_Write_DD_ = True : Exit For : End Try
        Next
    End Function

    ''' <summary>
    ''' Appends one entry {sheet number, list of groups} to a_Cnv. Each group is a run of non-blank
    ''' lines, and each line is an array of space-separated cell references.
    ''' </summary>
    Private Function XLS_A_Cnv(ByRef a_Cnv() As Object, ByVal s_File As String, ByVal b_New As Boolean) As Boolean

        Dim i As Integer : Dim j As Integer : Dim s As Integer = s_File.LastIndexOf(".") : Dim S_Name As String
        If b_New = True Then : s = s_File.LastIndexOf(".")
            ' With b_New the sheet number is the single character before the last dot, so
            ' "form3.txt" gives "3". Otherwise it is everything after the last dot, so "form.12"
            ' gives "12".
            If s = -1 Then : MsgBox("Не выделен номер листа !!!", MsgBoxStyle.Critical, s_File) : XLS_A_Cnv = True : Else : S_Name = s_File.Substring(0, s) : S_Name = S_Name.Substring(s - 1) : End If : Else : S_Name = s_File.Substring(s + 1)
        End If
        If XLS_A_Cnv = False AndAlso IsNumeric(S_Name) = False Then : MsgBox("Нечисловое значение номера листа !!!", MsgBoxStyle.Critical, s_File) : XLS_A_Cnv = True : End If
        If XLS_A_Cnv = False Then
            ' The text is upper-cased and gets a trailing CRLF so the last group ends like the
            ' others. Leading characters are dropped until the first letter, and the error is
            ' raised if none is left.
            Dim n As Integer : n = S_Name : S_Name = System.IO.File.ReadAllText(s_File, System.Text.Encoding.Default).Trim.ToUpper() & vbCrLf : S_Name = STAT_Cod.Del_All_(S_Name) : Dim b_Start As Char
            While True : If S_Name.Length = 0 Then : MsgBox("Нет ссылок на ячейки !!!", MsgBoxStyle.Critical, s_File) : XLS_A_Cnv = True : Exit Function : End If
                b_Start = S_Name.Substring(0, 1) : If Char.IsLetter(b_Start) = True Then : Exit While : Else : S_Name = S_Name.Substring(1) : End If : End While
            Dim a_S() As String = Nothing : Call STAT_Cod.Txt_Split(a_S, S_Name, vbCrLf) : Dim a_Cnv_() As String : Dim a_Lst() As Object = Nothing : Dim a_Txt() As Object = Nothing : Dim a_T() As String
            For j = 0 To a_S.GetUpperBound(0)
                ' A blank line closes the current group. Each line in a group must hold as many
                ' references as the group's first line, a_Txt(0).
                S_Name = a_S(j).Trim : If S_Name.Length = 0 Then : Call STAT_Cod.A_AddOO(a_Lst, a_Txt) : a_Txt = Nothing : Else : a_T = S_Name.Split(" ") : i = a_T.GetUpperBound(0) : Call STAT_Cod.A_AddOO(a_Txt, a_T) : a_Cnv_ = a_Txt(0)
                    If a_Cnv_.GetUpperBound(0) <> i Then
                        MsgBox("ОШИБКА ! Переменное число ссылок на ячейки.", MsgBoxStyle.Critical, S_Name & " - " & s_File) : XLS_A_Cnv = True : Exit For
                    End If
                End If
            Next
            ' Runs after the loop whether it ended normally or on a count mismatch, so a_Cnv gains
            ' the entry in both cases. Only the return value tells the two apart.
            Call STAT_Cod.A_AddOO(a_Lst, a_Txt) : a_Txt = New Object() {n, a_Lst} : Call STAT_Cod.A_AddOO(a_Cnv, a_Txt)
        End If
    End Function

    ''' <summary>
    ''' Reads the trimmed display text of each referenced cell through late binding and appends it
    ''' to a_Id. On an invalid reference it stops, so a_Id keeps only the values read before that
    ''' reference.
    ''' </summary>
    Private Function Add_A_IdGr(ByVal o_Sheet As Object, ByRef a_Cnv() As String, ByRef a_Id() As String) As Boolean

        Dim i As Integer : Dim S_Name As String : Dim s_C As String
        For i = 0 To a_Cnv.GetUpperBound(0)
            S_Name = "" : s_C = a_Cnv(i) : Try : S_Name = o_Sheet.Range(s_C).Text : If IsNothing(S_Name) = True Then : S_Name = "" : Else : S_Name = S_Name.Trim : End If
            Catch ex As Exception : MsgBox("Недопустимое значение ссылки на ячейку !!!", MsgBoxStyle.Critical, s_C) : Add_A_IdGr = True : Exit For
            End Try : Call STAT_Cod.AAdd_S(a_Id, S_Name)
        Next
    End Function

    ''' <summary>
    ''' Looks up the value at row s_Str and column s_Gr in a data file. a_SG(0) is the row catalogue
    ''' and a_SG(1) the column catalogue, which set the allowed row number and the required token
    ''' count.
    ''' </summary>
    Private Function DD_Read(ByRef s_DD As String, ByVal s_File As String, ByVal a_SG() As Object, ByVal s_Str As String, ByVal s_Gr As String) As Boolean

        Dim s_Txt As String : s_Txt = System.IO.File.ReadAllText(s_File).Trim : If s_Txt.Length = 0 Then : MsgBox("Разрушен файл данных !!!", MsgBoxStyle.Critical, s_File) : DD_Read = True : Exit Function
        End If : Dim a_S() As String = a_SG(0) : Dim a_G() As String = a_SG(1) : s_Txt = STAT_Cod.Del_All(s_Txt) & vbCr : Dim s_L() As String = Nothing : Call STAT_Cod.Txt_Split(s_L, s_Txt, vbCrLf) : Dim a_DD() As String : Dim i As Integer
        For i = 0 To s_L.GetUpperBound(0)
            ' Only lines starting with a digit are data rows, so the marker and the "!" header
            ' line are skipped. The first token is the row number.
            s_Txt = s_L(i).Trim : If IsNumeric(s_Txt.Substring(0, 1)) = True Then : a_DD = s_Txt.Split(" ") : If CInt(a_DD(0)) > a_S.GetUpperBound(0) + 1 Then
                    MsgBox("Количество строк в матрице данных больше каталогизированного значения !!!" & vbCrLf & vbCrLf & s_File, MsgBoxStyle.Critical, a_DD(0) & " > " & CStr(a_S.GetUpperBound(0)) + 1) : DD_Read = True : Exit For
                End If : If a_DD.GetUpperBound(0) = a_G.GetUpperBound(0) + 1 Then : If a_DD(0) = s_Str Then : s_DD = a_DD(s_Gr) : End If
                Else
                    MsgBox("Количество граф в матрице данных не совпадает с каталогизированным значением !!!" & vbCrLf & vbCrLf & s_File, MsgBoxStyle.Critical, a_DD.GetUpperBound(0) & " <> " & CStr(a_G.GetUpperBound(0)) + 1) : DD_Read = True : Exit For
                End If
            End If
        Next : If DD_Read = False Then : If s_DD.Length = 0 Then : s_DD = "0" : End If : End If
    End Function

    ''' <summary>
    ''' Adds a red node whose Tag is the file path. The result is never assigned, so it always
    ''' returns False. s_Txt must have at least three characters.
    ''' </summary>
    Private Function TreeView_Err(ByVal s_Txt As String, ByVal s_File As String, ByVal b_Ren As Boolean) As Boolean

        Dim i As Integer : Dim Tr As New TreeNode : Tr.Text = s_Txt : Tr.Tag = s_File : Tr.ForeColor = Color.Red : Tree_View.Nodes.Add(Tr)
        ' For text that begins with "!!!", F_Str is applied repeatedly until no "!!!" is left. The
        ' last piece taken out is then rejoined with the remainder around " !!! " to form the new
        ' file name. The node keeps the original text.
        If s_Txt.Substring(0, 3) = "!!!" Then : While True : Dim S_Name As String : S_Name = STAT_Cod.F_Str(s_Txt, "!!!", s_Txt) : s_Txt = s_Txt.Trim : i = s_Txt.IndexOf("!!!")
                If i = -1 Then : s_Txt = S_Name & " !!! " & s_Txt : Exit While
                End If
            End While
            ' The file is renamed within its own folder by copy-with-overwrite followed by delete.
            ' The Tag is updated only if both steps succeed.
            If b_Ren = True Then : Dim s_Dir As String = s_File.Substring(0, s_File.LastIndexOfAny("\/".ToCharArray)) : Dim s_F As String = s_Dir & "\" & s_Txt : Try : System.IO.File.Copy(s_File, s_F, True) : System.IO.File.Delete(s_File) : Tr.Tag = s_F
                Catch ex As Exception : MsgBox("Ошибка при переименовании файла !!!", MsgBoxStyle.Critical, s_File) : End Try
            End If
        End If
    End Function

    Private Function Summ_G(ByVal a_DD() As Object, ByVal i1 As Integer, ByVal i2 As Integer, ByVal i_Str As Integer) As String

        ' Adds the cells in columns i1..i2 of row i_Str, all 1-based. It builds "a+b" and passes
        ' it to Script_Summ once per extra column. For example, i1=2 and i2=4 give two calls. When
        ' i1 = i2, the raw cell text is returned unchanged.
        Dim i As Integer : Summ_G = a_DD(i_Str - 1)(i1 - 1) : For i = i1 + 1 To i2 : Summ_G = Script_Summ(Summ_G & "+" & a_DD(i_Str - 1)(i - 1)) : Summ_G = Summ_G : Next
    End Function

    Private Function V_SG_Diap(ByVal a_Txt() As String, ByVal a_DD() As Object, ByVal i_RR As Integer) As Boolean

        Dim i As Integer : Dim j As Integer : Dim s_T As String : Dim s_H As String : Dim Sr() As String = Nothing : Dim b_S As Boolean : Dim b_G As Boolean
        For i = 0 To a_Txt.GetUpperBound(0)
            ' Only blocks starting with "//" are checked. Lines beginning with "S" go to V_S_Diap,
            ' lines beginning with "G" go to V_G_Diap with the first row, and the first True stops
            ' everything.
            s_T = a_Txt(i) : If s_T.StartsWith("//") Then
                Sr = Nothing : Call STAT_Cod.Txt_Split(Sr, s_T, vbCrLf) : b_S = False : b_G = False
                For j = 0 To Sr.GetUpperBound(0)
                    s_H = Sr(j)
                    If s_H.Substring(0, 1) = "S" Then : b_S = True : V_SG_Diap = V_S_Diap(s_H, a_DD, i_RR)
                        If V_SG_Diap = False Then : Continue For : Else : Exit For
                        End If
                    ElseIf s_H.Substring(0, 1) = "G" Then : b_G = True : V_SG_Diap = V_G_Diap(s_H, a_DD(0), i_RR)
                        If V_SG_Diap = True Then : Exit For
                        End If
                    End If
                Next : If V_SG_Diap = True Then : Exit For
                End If
                ' A block always starts with "//", so a "\S\" or "\G" reference can never sit at
                ' index 0, and "> 0" catches every occurrence.
                If b_S = False And s_T.IndexOf("\S\") > 0 Then : MsgBox("В блоке логического контроля есть ссылка на диапазон строк, но сам диапазон не задан !!!" & vbCrLf & vbCrLf & a_Txt(i), MsgBoxStyle.Critical, "Раздел " & i_RR) : V_SG_Diap = True : Exit For
                End If
                If b_G = False And s_T.IndexOf("\G") > 0 Then : MsgBox("В блоке логического контроля есть ссылка на диапазон граф, но сам диапазон не задан !!!" & vbCrLf & vbCrLf & a_Txt(i), MsgBoxStyle.Critical, "Раздел " & i_RR) : V_SG_Diap = True : Exit For
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Runs the control lines of block a_Txt(i_Txt) against section i_RR, which is 1-based
    ''' (a_DD(i_RR - 1)). Lines of three characters or fewer are ignored. A "//" line is stored in
    ''' s_Cnt and passed along with every later check.
    ''' </summary>
    Private Function XLS_F_Log(ByVal a_Str_Alt As Object, ByRef a_Info() As Object, ByVal a_Txt() As String, ByVal i_Txt As Integer, ByVal i_RR As Integer, ByVal s_File As String, ByRef a_Cnf() As Object, ByRef a_Form() As Object, ByRef a_DD() As Object, ByVal s_FFF As String, ByVal s_BasePer As String, ByVal s_Cod As String, ByVal s_YYMM As String, ByVal a_Sel() As Object, ByVal s_File_SLOG As String) As Boolean

        Dim i As Integer : Dim s_T As String : Dim s_Txt As String = a_Txt(i_Txt) : Dim s_L() As String = Nothing : Call STAT_Cod.Txt_Split(s_L, s_Txt, vbCrLf)
        Dim s_Cnt As String : s_Cnt = "" : Dim s_If As String : Dim s_Then As String
        For i = 0 To s_L.GetUpperBound(0)
            s_Txt = s_L(i).Trim
            If s_Txt.Length > 3 Then
                If s_Txt.Substring(0, 2) <> "//" Then
                    ' The check is case-sensitive, so only upper-case IF…THEN lines are split into
                    ' a condition and a consequence.
                    If s_Txt.Substring(0, 2) = "IF" And s_Txt.IndexOf("THEN") > 0 Then
                        s_If = "" : s_Then = "" : s_If = s_Txt.Substring(2).Trim : s_If = STAT_Cod.F_Str(s_If, "THEN", s_Then) : s_Then = s_Then.Trim
                        Dim b_Err As Boolean = False
                        XLS_F_Log = XLS_F_Log_IF(a_Str_Alt, b_Err, s_Cnt, s_If, a_Cnf, a_Form, a_DD(i_RR - 1), s_Cod, s_YYMM, a_Sel, s_File_SLOG, i_RR)
                        If XLS_F_Log = False Then
                            ' The THEN part is evaluated only when the IF evaluation set b_Err. A
                            ' record is added only when the THEN evaluation leaves b_Err False.
                            If b_Err = True Then
                                b_Err = False : XLS_F_Log = XLS_F_Log_IF(a_Str_Alt, b_Err, s_Cnt, s_Then, a_Cnf, a_Form, a_DD(i_RR - 1), s_Cod, s_YYMM, a_Sel, s_File_SLOG, i_RR)
                                If b_Err = False Then
                                    XLS_F_Log = XLS_IF_Log_Add(a_Str_Alt, a_Info, s_Cnt, s_If, s_Then, a_Cnf, a_Form, a_DD(i_RR - 1), s_Cod, s_YYMM, a_Sel, s_File_SLOG, i_RR)
                                End If
                            End If
                        End If

                    Else
                        XLS_F_Log = XLS_F_Log_(a_Str_Alt, a_Info, s_Cnt, s_Txt, a_Cnf, a_Form, a_DD(i_RR - 1), s_Cod, s_YYMM, a_Sel, s_File_SLOG, i_RR)
                    End If
                    If XLS_F_Log = True Then : Exit For : End If
                Else : s_Cnt = s_Txt
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Splits s_Log at the first character found in a_Sign, and a two-character sign wins over one.
    ''' With "&lt;", "=" and "&lt;=" in a_Sign, "A&lt;=B" gives "A", "&lt;=" and "B". s_Left is
    ''' appended to, so it should come in empty. Without any sign the function returns False and
    ''' leaves s_Sign and s_Right unchanged.
    ''' </summary>
    Private Function Log_Left_Right(ByVal a_Sign() As String, ByVal s_Log As String, ByRef s_Left As String, ByRef s_Sign As String, ByRef s_Right As String) As Boolean

        Dim i As Integer : Dim k As Integer : Dim n As Integer : Dim s_S As Char : Dim s_T As String : Dim s_L As String : s_T = s_Log
        For i = 0 To s_Log.Length - 1
            s_S = s_Log.Substring(i, 1) : k = STAT_Cod.A_ScanS(a_Sign, s_S)
            If k = -1 Then : s_Left = s_Left & s_S
            Else
                ' A sign as the last character leaves no right side, so it is reported as an
                ' error.
                If i = s_Log.Length - 1 Then
                    MsgBox(s_T, MsgBoxStyle.Critical, "Ошибка в формуле !!!") : Log_Left_Right = True : Exit For
                Else
                    s_L = s_S & s_Log.Substring(i + 1, 1) : k = STAT_Cod.A_ScanS(a_Sign, s_L)
                    If k = -1 Then : s_Sign = s_S : n = i + 1 : Else : s_Sign = s_L : n = i + 2 : End If : s_Right = s_Log.Substring(n) : Exit For
                End If
            End If
        Next
    End Function

    Private Function Mod_S_Log(ByVal a_Str_Alt As Object, ByRef a_Inf() As Object, ByRef s_Left As String, ByRef s_Sign As String, ByRef s_Right As String, ByRef a_Cnf() As Object, ByRef a_Form() As Object, ByRef a_DD() As Object, ByVal s_Cod As String, ByVal s_YYMM As String, ByVal a_Sel() As Object, ByVal s_File_SLOG As String, ByVal i_RR As Integer) As Boolean

        Dim s_T As String = s_Left & s_Sign & s_Right
        ' Both sides are always substituted, so a_Inf holds one entry per side even when the
        ' left side has no reference (a SUMM_S( / SUMM_G( call, a number).
        If s_Left.Length > 0 Then : Mod_S_Log = Mod_Formul(a_Str_Alt, s_Left, s_T, a_Inf, a_Cnf, a_Form, a_DD, s_Cod, s_YYMM, a_Sel, s_File_SLOG, i_RR)
        End If
        ' The right side is substituted only when the left side is non-empty and its substitution
        ' returned False.
        If Mod_S_Log = False And s_Left.Length > 0 Then : Mod_S_Log = Mod_Formul(a_Str_Alt, s_Right, s_T, a_Inf, a_Cnf, a_Form, a_DD, s_Cod, s_YYMM, a_Sel, s_File_SLOG, i_RR)
        End If
    End Function

    ''' <summary>
    ''' Replaces every s_Par(i,n,x) in s_Txt with Summ_S or Summ_G over positions i..n and copies
    ''' the text in between. For example, "A+SUMM_G(2,4,5)" becomes "A+" followed by the sum of
    ''' columns 2–4 of row 5.
    ''' </summary>
    Private Function Podst_Summ_(ByRef s_Txt As String, ByVal a_DD() As Object, ByVal s_Par As String, ByVal s_Sel As String) As Boolean

        Dim i As Integer : Dim j As Integer : Dim n As Integer : Dim s_V As String : Dim s_S As String : Dim s_T As String = s_Txt : Dim s_R As String = "" : s_Par = s_Par & "("
        While True
            j = s_Txt.IndexOf(s_Par)
            If j = -1 Then : s_R = s_R & s_Txt : Exit While
            End If : s_V = STAT_Cod.F_Str(s_Txt, s_Par, s_Txt) : s_R = s_R & s_V
            ' When no comma follows the macro name, nothing is added, and the loop searches the
            ' remaining text again.
            If s_Txt.IndexOf(",") >= 0 Then
                s_V = STAT_Cod.F_Str(s_Txt, ",", s_Txt)
                If IsNumeric(s_V) = True Then
                    s_S = STAT_Cod.F_Str(s_Txt, ",", s_Txt)
                    If IsNumeric(s_S) = True Then
                        i = CInt(s_V) : n = CInt(s_S)
                        ' The first bound must be positive and strictly below the second, so a
                        ' one-cell range such as (3,3) is rejected.
                        If i > 0 And i < n Then
                            If s_Txt.IndexOf(")") >= 0 Then
                                s_V = STAT_Cod.F_Str(s_Txt, ")", s_Txt)
                                If s_Par = "SUMM_S(" Then
                                    If n > a_DD.GetUpperBound(0) + 1 Then : MsgBox("Номер строки превышает допустимое значение !!!" & vbCrLf & vbCrLf & n & " > " & a_DD.GetUpperBound(0) + 1, MsgBoxStyle.Critical, s_T) : Podst_Summ_ = True : Exit While
                                    End If : s_R = s_R & Summ_S(a_DD, i, n, s_V) & "+"
                                Else
                                    If n > a_DD(0).GetUpperBound(0) + 1 Then : MsgBox("Номер графы превышает допустимое значение !!!" & vbCrLf & vbCrLf & n & " > " & a_DD(0).GetUpperBound(0) + 1, MsgBoxStyle.Critical, s_T) : Podst_Summ_ = True : Exit While
                                    End If : s_R = s_R & Summ_G(a_DD, i, n, s_V) & "+"
                                End If : s_R = s_R.Substring(0, s_R.Length - 1)
                            Else : MsgBox("Ошибка в описании макроподстановки диапазона !!!", MsgBoxStyle.Critical, s_T) : Podst_Summ_ = True : Exit While
                            End If
                        Else : MsgBox("Ошибка в диапазоне !!!", MsgBoxStyle.Critical, s_T) : Podst_Summ_ = True : Exit While
                        End If
                    Else : MsgBox("Нечисловое значение второго параметра в диапазоне !!!", MsgBoxStyle.Critical, s_T) : Podst_Summ_ = True : Exit While
                    End If
                Else : MsgBox("Нечисловое значение первого параметра в диапазоне !!!", MsgBoxStyle.Critical, s_T) : Podst_Summ_ = True : Exit While
                End If
            End If
        End While
        ' This also runs after an error exit. s_Txt then holds only the part built so far, and the
        ' True result marks it as incomplete.
        s_Txt = s_R
    End Function

End Class
