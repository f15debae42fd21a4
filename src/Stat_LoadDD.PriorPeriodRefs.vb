' Rewrites formula text so that references marked OLD(...) read an earlier reporting period and
' references marked OST(...) read the previous year's December period, and registers the data each
' reference needs. Podst_Old and Podst_Ost are the entry points. Each validates the period typed
' on the STAT form with V_MM_YYYY and locates the form's base period and the earlier period. When
' a matching .OLD mapping file exists, each rewrites the formula lines through F_s_TXT_new or
' F_s_TXT_Ost. Both then append one selector record to the caller's a_Sel array through
' A_Sel_AddOld or A_Sel_AddOst. Those record builders either reuse in-memory data for the current
' period or load it from the DAT directory.
Partial Class Stat_LoadDD
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds one selector record for an earlier period and appends it to a_Sel. The row layout
    ''' comes from a_Form, and the data comes from a_DD when the request is the current period, form
    ''' and row, or otherwise from a DAT file. Returns the Stat_Log.F_A_DD result, or False when no
    ''' file was read.
    ''' </summary>
    Private Function A_Sel_AddOld(ByVal s_Cod As String, ByVal s_FFF As String, ByVal s_RR As String, ByVal s_YYMM As String, ByVal s_Sel As String, ByRef a_Sel As Object(), ByRef a_DD As Object(),
                                  ByRef a_Cnf As Object(), ByRef a_Form As Object(), ByVal s_FFF_I As String, ByVal s_RR_I As String, ByVal s_YYMM_I As String, ByVal s_Comment As String, ByVal s_Base_Per As String) As Boolean

        Dim a_Row As String() = Nothing
        Dim a_F1() As Object = Nothing
        Dim a_F2() As String = Nothing
        Dim a_Sel_Dim() As Object = Nothing
        Dim Err_Dim As Boolean
        Dim i As Integer

        Dim Dir_DAT_O, Dir_DAT_FFF_I, Dir_DAT_FFF_YYMM_I, Dir_Comment, s_Sel_I, YYYY, YYYY_Full, MM As String
        Dir_Comment = ""
        s_Sel_I = s_Sel
        ' MM and the two-digit YYYY come from the STAT form's text boxes, so this record builder
        ' depends on the form's current period and not only on its arguments.
        MM = STAT_Cod.N_Char(My.Forms.STAT.Text_MM.Text.Trim)
        YYYY = STAT_Cod.N_Char_(My.Forms.STAT.Text_YYYY.Text.Trim, 4).Substring(2)

        a_F1 = Nothing
        a_Sel_Dim = Nothing
        ' The first entry whose form code and base period both match wins; its row list replaces
        ' a_F1.
        For i = 0 To a_Form.GetUpperBound(0)
            If (a_Form(i)(My.Forms.STAT.i_FORM_COD) = s_FFF_I) And (a_Form(i)(My.Forms.STAT.i_FORM_BASE_PER) = s_Base_Per) Then
                a_F1 = a_Form(i)(My.Forms.STAT.i_FORM_RR)
                Exit For
            End If
        Next

        a_F2 = Nothing
        a_Row = Nothing
        For i = 0 To a_F1.GetUpperBound(0)
            ' The row code matches by text or by whole-number value, so "5" and "05" select the
            ' same row; the length test keeps Int away from an empty code.
            If (a_F1(i)(0) = s_RR_I) OrElse ((s_RR_I.Length > 0) AndAlso (Int(a_F1(i)(0)) = Int(s_RR_I))) Then
                a_Row = a_F1(i)(1)
                a_F2 = a_F1(i)(2)
                Exit For
            End If
        Next

        ' a_F1 is reused as a fresh two-part layout: the matched row entry first, then its a_F2
        ' part, which is the order F_A_DD receives.
        a_F1 = Nothing
        STAT_Cod.A_AddOS(a_F1, a_Row)
        STAT_Cod.A_AddOS(a_F1, a_F2)

        If s_YYMM_I.Substring(0, 2) > "50" Then
            YYYY_Full = "19" + YYYY
        Else
            YYYY_Full = "20" + YYYY
        End If

        Dim a_DD_I As Object()
        a_DD_I = Nothing
        ' Joining Substring(0, 2) and Substring(2) reproduces the whole s_YYMM_I, giving the
        ' folder DAT_<YYMM>.<FFF> under the configured DAT directory.
        Dir_DAT_O = STAT_Cod.F_Dir(a_Cnf, "DAT") + "\DAT_" + s_YYMM_I.Substring(0, 2) + s_YYMM_I.Substring(2) + "." + s_FFF_I
        Dir_DAT_FFF_YYMM_I = Dir_DAT_O + "\" + s_Cod + "." + s_RR_I

        Dir_Comment = ""
        ' Current period, form and row: the in-memory block is reused, indexed by row number minus
        ' one (row "03" reads a_DD(2)), and no file is opened.
        If (s_YYMM_I = YYYY + MM) And (s_FFF = s_FFF_I) And (s_RR = s_RR_I) Then
            Dir_Comment = s_FFF + s_RR + YYYY + MM
            a_DD_I = a_DD(CInt(s_RR) - 1)
        Else
            ' With no requested row code, the caller's own row code names the file and becomes the
            ' record comment.
            If (s_RR_I.Length = 0) Then
                Dir_Comment = s_RR
                Dir_DAT_FFF_YYMM_I = Dir_DAT_O + "\" + s_Cod + "." + s_RR
            Else
                Dir_Comment = s_RR_I
            End If
            ' A missing file leaves a_DD_I as Nothing and Err_Dim False; the record is still
            ' appended.
            If System.IO.File.Exists(Dir_DAT_FFF_YYMM_I) Then
                Err_Dim = Stat_Log.F_A_DD(Dir_DAT_FFF_YYMM_I, a_F1, a_DD_I)
            End If
        End If

        ' Record layout: selector code, row layout, data folder, data block, caller comment, row
        ' or period comment.
        a_Sel_Dim = New Object() {s_Sel_I, a_F1, Dir_DAT_O, a_DD_I, s_Comment, Dir_Comment}
        STAT_Cod.A_AddOO(a_Sel, a_Sel_Dim)

        Return Err_Dim
    End Function

    ''' <summary>
    ''' Validates the reporting month and year and splits the referenced code into its first three
    ''' characters (s_FFF) and the rest (s_RR), for example "ABC05" gives "ABC" and "05". Returns
    ''' True on any error, after showing a message box for each problem.
    ''' </summary>
    Private Function V_MM_YYYY(ByVal s_MM As String, ByVal s_YYYY As String, ByRef s_FFFRR As String, ByRef s_FFF As String, ByRef s_RR As String) As Boolean
        Dim Err_Form As Boolean = False

        If IsNumeric(s_MM) Then
            ' s_MM is ByVal, so this normalized month stays local; Podst_Old applies N_Char again
            ' to its own copy.
            s_MM = STAT_Cod.N_Char(s_MM)
        Else
            MsgBox("Нечисловое значение месяца отчетного периода !!!", MsgBoxStyle.Critical, "ОШИБКА !!!")
            Err_Form = True
        End If

        If Not IsNumeric(s_YYYY) Then
            MsgBox("Нечисловое значение года отчетного периода !!!", MsgBoxStyle.Critical, "ОШИБКА !!!")
            Err_Form = True
        Else
            ' The year must be exactly four characters, because callers take Substring(2) of it
            ' for the two-digit year.
            If s_YYYY.Length <> 4 Then
                MsgBox("Длина года отчетного периода должна быть равна 4 !!!", MsgBoxStyle.Critical, "ОШИБКА !!!")
                Err_Form = True
            End If
        End If

        ' The trim reaches the caller through ByRef. The split below needs at least three
        ' characters and runs only when month and year are valid.
        s_FFFRR = s_FFFRR.Trim
        If Not Err_Form Then
            s_FFF = s_FFFRR.Substring(0, 3)
            s_RR = s_FFFRR.Substring(3)
        End If

        Return Err_Form

    End Function

    ''' <summary>
    ''' Rewrites every OLD(...) line of s_TXT against the rows of the .OLD file in a_OLD. The result
    ''' keeps one output line per input line, and lines without OLD( come back empty.
    ''' </summary>
    Private Function F_s_TXT_new(ByVal s_TXT As String, ByVal s_FFFRR As String, ByVal a_OLD As String()) As String
        Dim a_Txt_Row, a_OLD_TXT As String()
        Dim FN_Form As Boolean = False
        Dim s_TXT_new, s_Row_I, s_TXT_Row, s_TXT_Row_Id, s_Id, sTmp, s_OLD_Dat, s_OLD_Dat_Str, s_OLD_NN, s_OLD_Base, s_Dat_New As String
        Dim s_Old_NN_New, s_Old_Str_NN_New As String
        Dim s_FFFRR_New As String
        s_TXT_new = ""
        s_Row_I = ""
        s_TXT_Row = ""
        Dim s_OLD_Dat_Comment As String = ""
        Dim s_OLD_Str As String = ""
        Dim s_OLD_Str_NN As String = ""
        Dim s_OLD_Str_NN0 As String = ""
        Dim s_OLD_Str_NN1 As String = ""
        Dim s_Str_Base As String = ""
        s_OLD_Dat = ""
        s_OLD_Dat_Str = ""
        s_Id = ""
        s_OLD_NN = ""
        s_OLD_Base = ""
        a_Txt_Row = Nothing
        a_OLD_TXT = Nothing

        STAT_Cod.Txt_Split(a_Txt_Row, s_TXT, vbCrLf)

        For i As Integer = 0 To a_Txt_Row.Length - 1
            s_Row_I = ""
            s_TXT_Row = ""
            s_OLD_Str = a_Txt_Row(i)
            ' The prefix returned by F_Str is kept. Its ByRef remainder, trimmed and cleared of
            ' ')', holds the backslash-separated reference chain.
            If s_OLD_Str.IndexOf("OLD(") >= 0 Then
                s_Row_I = STAT_Cod.F_Str(s_OLD_Str, "OLD(", s_OLD_Str_NN)
                s_OLD_Str_NN = s_OLD_Str_NN.Trim
                s_OLD_Str_NN = s_OLD_Str_NN.Replace(")", "")

                a_OLD_TXT = s_OLD_Str_NN.Split(Chr(92))

                ' The chain is read in steps: token j is a reference, token j+1 its companion, and
                ' token j+2 is passed to NN. NN's second output is written back into that slot, so
                ' the loop's next j starts on it.
                For j As Integer = 0 To a_OLD_TXT.Length - 1
                    s_OLD_Dat = a_OLD_TXT(j)
                    ' An empty token ends the chain, so a trailing backslash does not produce an
                    ' extra step.
                    If s_OLD_Dat.Length = 0 Then Exit For
                    s_OLD_NN = STAT_Cod.NN_Back_(s_OLD_Dat)

                    ' Set once per call and never cleared, so every fallback below uses the first
                    ' reference seen in the whole text.
                    If s_OLD_Dat_Comment.Length = 0 Then s_OLD_Dat_Comment = s_OLD_Dat

                    ' A reference whose NN_Back_ value equals the target code is replaced by the
                    ' formula that Found_Formul finds in the .OLD rows.
                    If s_OLD_NN = s_FFFRR Then
                        j = j + 1
                        s_OLD_Dat_Str = ""
                        s_OLD_Str = a_OLD_TXT(j + 1)
                        s_OLD_NN = STAT_Cod.NN(s_OLD_Str, s_OLD_Base)
                        a_OLD_TXT(j + 1) = s_OLD_Base
                        FN_Form = My.Forms.STAT_Z.Found_Formul(a_OLD, s_OLD_Dat_Str, a_OLD_TXT(j), s_OLD_NN)
                        If FN_Form Then
                            s_TXT_Row = s_TXT_Row + s_OLD_Dat + s_OLD_Dat_Str
                        Else
                            ' If no formula is found, the line collapses to the first reference
                            ' followed by "0", and the rest of the chain is dropped.
                            s_TXT_Row = s_OLD_Dat_Comment + "0"
                            Exit For
                        End If
                    Else
                        j = j + 1
                        ' When only one token remains after the companion, the last three tokens
                        ' are copied unchanged and the chain ends; otherwise the next token is
                        ' split and the walk continues.
                        If j = a_OLD_TXT.Length - 2 Then
                            s_TXT_Row = s_TXT_Row + s_OLD_Dat + s_OLD_NN + Chr(92) + a_OLD_TXT(j) + Chr(92) + a_OLD_TXT(j + 1)
                            Exit For
                        Else
                            s_OLD_Str = a_OLD_TXT(j + 1)
                            s_OLD_Str_NN1 = STAT_Cod.NN(s_OLD_Str, s_OLD_Base)
                            s_TXT_Row = s_TXT_Row + s_OLD_Dat + s_OLD_NN + Chr(92) + a_OLD_TXT(j) + Chr(92) + s_OLD_Str_NN1
                            a_OLD_TXT(j + 1) = s_OLD_Base
                        End If
                    End If
                Next

                ' The prefix and the rebuilt chain are joined, and vbCrLf restores the line break
                ' consumed by Txt_Split.
                s_TXT_new = s_TXT_new + s_Row_I + s_TXT_Row + vbCrLf
            Else
                s_TXT_new = s_TXT_new + vbCrLf
            End If

        Next

        Return s_TXT_new

    End Function

    ''' <summary>
    ''' Handles the first OLD( reference in s_TXT. The text after the marker, up to the first
    ''' backslash, is the referenced code. Returns True when the period is invalid, otherwise the
    ''' result of A_Sel_AddOld, or False when no base period is found.
    ''' </summary>
    Private Function Podst_Old(ByVal s_Cod As String, ByRef s_TXT As String, ByVal a_Form As Object(), ByRef a_Sel As Object()) As Boolean
        Dim a_Dir As Object()
        Dim a_Row As String()
        Dim FN_Form, FF_Found, FN_Found As Boolean
        FN_Form = False
        FF_Found = False
        FN_Found = False

        Dim i_Period_Form, i_Period_Form_Tec, i_Period_Form_Proh, i_Form As Integer
        i_Period_Form = 0
        i_Form = 0
        i_Period_Form_Tec = 0
        i_Period_Form_Proh = 0

        Dim s_TXT_Row, s_Sel_Form, s_OLD_str, s_OLD_str_FFF, s_OLD_str_FFFRR, s_File_OLD, s_Comment,
                        s_MM, s_MM_Base, s_YYYY, s_YYMM_Form, s_YYMM_Proh_Form, s_FFF, s_RR, s_TXT_Row_form_old As String
        s_OLD_str_FFFRR = ""
        s_TXT_Row = ""
        s_OLD_str = STAT_Cod.F_Str(s_TXT, "OLD(", s_OLD_str_FFFRR)
        ' s_OLD_str_FFFRR is both the input and the ByRef output of F_Str here, so after this call
        ' it holds only what follows the first backslash.
        s_OLD_str_FFF = STAT_Cod.F_Str(s_OLD_str_FFFRR, Chr(92), s_OLD_str_FFFRR)
        s_Sel_Form = ""

        s_MM = My.Forms.STAT.Text_MM.Text
        s_YYYY = My.Forms.STAT.Text_YYYY.Text
        s_MM_Base = ""
        s_YYMM_Form = ""
        s_FFF = ""
        s_RR = ""
        s_YYMM_Proh_Form = ""
        s_File_OLD = ""
        s_Comment = ""
        a_Dir = Nothing
        a_Row = Nothing

        FN_Form = V_MM_YYYY(s_MM, s_YYYY, s_OLD_str_FFF, s_FFF, s_RR)
        ' Needed because V_MM_YYYY normalizes only its own ByVal copy of the month.
        s_MM = STAT_Cod.N_Char(s_MM)

        If Not FN_Form Then
            FF_Found = STAT_Cod.Found_BasePer(a_Form, s_YYYY, s_MM, s_FFF, s_YYMM_Form)

            If FF_Found Then
                i_Period_Form = F_i_Period(a_Form, s_FFF, s_YYMM_Form, i_Form)
                ' The earlier period is the current YYYYMM value minus the offset from F_i_Period;
                ' with offset 1, YYYY03 becomes YYYY02. Changed_Form fills the earlier period, its
                ' base month and the comment.
                FN_Found = Changed_Form(a_Form, s_FFF, s_YYMM_Form, CInt(s_YYYY + s_MM) - i_Form, s_YYMM_Proh_Form, s_MM_Base, s_Comment)
                ' The mapping file is looked up flat first (FFF_YYMM.RR.OLD from a YYYYMM base
                ' period), then in the subfolder YYYY_MM.FFF.
                s_File_OLD = My.Forms.STAT.g_Dir_Form + "\" + s_FFF + "_" + s_YYMM_Form.Substring(2) + "." + s_RR + ".OLD"
                If Not System.IO.File.Exists(s_File_OLD) Then
                    s_File_OLD = My.Forms.STAT.g_Dir_Form + "\" + s_YYMM_Form.Substring(0, 4) + "_" + s_YYMM_Form.Substring(4, 2) + "." + s_FFF + "\" + s_FFF + "_" + s_YYMM_Form.Substring(2) + "." + s_RR + ".OLD"
                End If
                s_MM_Base = STAT_Cod.N_Char(s_MM_Base)
                If (System.IO.File.Exists(s_File_OLD)) And (FN_Found) Then
                    ' The .OLD text is read in the system default encoding, cleaned with Del_All_,
                    ' stripped of spaces and upper-cased. It ends with vbCrLf so Txt_Split yields
                    ' the final row.
                    s_TXT_Row_form_old = System.IO.File.ReadAllText(s_File_OLD, System.Text.Encoding.Default)
                    STAT_Cod.Del_All_(s_TXT_Row_form_old)
                    s_TXT_Row_form_old = s_TXT_Row_form_old.Replace(" ", "").ToUpper & vbCrLf
                    STAT_Cod.Txt_Split(a_Row, s_TXT_Row_form_old, vbCrLf)
                    ' The new selector code is the form code plus 100 minus the row number: row
                    ' "05" gives 95 after N_Char. It keeps the earlier-period entry apart from the
                    ' form's own rows.
                    s_Sel_Form = s_FFF + STAT_Cod.N_Char(100 - CInt(s_RR))

                    FN_Form = A_Sel_AddOld(s_Cod, s_FFF, s_RR, s_YYYY.Substring(2) + s_MM, s_Sel_Form, a_Sel, a_Dir,
                                       My.Forms.STAT.g_A_CNF, a_Form, s_FFF, s_RR, s_YYMM_Proh_Form.Substring(2) + s_MM_Base, s_OLD_str_FFF + "_ПР_ОТЧ_ПЕР", s_Comment)

                    ' The first line of s_TXT is kept and the rewritten lines follow.
                    ' s_TXT_Row_form_old is reused as F_Str's output after a_Row already holds its
                    ' rows.
                    s_TXT_Row = STAT_Cod.F_Str(s_TXT, vbCrLf, s_TXT_Row_form_old) & vbCrLf & F_s_TXT_new(s_TXT, s_OLD_str_FFF, a_Row)
                    ' Every remaining mention of the original code now points at the new selector
                    ' entry.
                    s_TXT_Row = s_TXT_Row.Replace(s_OLD_str_FFF, s_Sel_Form)
                    s_TXT = s_TXT_Row
                Else
                    ' No mapping file, or no changed form: the markers are removed, and the
                    ' original code itself is registered as the earlier period's selector. Replace
                    ' removes every ')' in the text, not only the marker's.
                    s_TXT = s_TXT.Replace("OLD(", "")
                    s_TXT = s_TXT.Replace(")", "")
                    FN_Form = A_Sel_AddOld(s_Cod, s_FFF, s_RR, s_YYYY.Substring(2) + s_MM, s_OLD_str_FFF, a_Sel, a_Dir,
                                           My.Forms.STAT.g_A_CNF, a_Form, s_FFF, s_RR, s_YYMM_Proh_Form.Substring(2) + s_MM_Base, s_OLD_str_FFF + "_ПР_ОТЧ_ПЕР", s_Comment)
                End If
            End If

        End If

        Return FN_Form

    End Function

#Region "ОСТ ОТЧ ПЕР ПРОШЛОГО ГОДА !!!"

    ''' <summary>
    ''' Same lookup and loading as A_Sel_AddOld, used for the previous year's December data.
    ''' </summary>
    Private Function A_Sel_AddOst(ByVal s_Cod As String, ByVal s_FFF As String, ByVal s_RR As String, ByVal s_YYMM As String, ByVal s_Sel As String, ByRef a_Sel As Object(), ByRef a_DD As Object(),
                                  ByRef a_Cnf As Object(), ByRef a_Form As Object(), ByVal s_FFF_I As String, ByVal s_RR_I As String, ByVal s_YYMM_I As String, ByVal s_Comment As String, ByVal s_Base_Per As String) As Boolean

        Dim a_Row As String() = Nothing
        Dim a_F1() As Object = Nothing
        Dim a_F2() As String = Nothing
        Dim a_Sel_Dim() As Object = Nothing
        Dim Err_Dim As Boolean
        Dim i As Integer

        Dim Dir_DAT_O, Dir_DAT_FFF_I, Dir_DAT_FFF_YYMM_I, Dir_Comment, s_Sel_I, YYYY, YYYY_Full, MM As String
        Dir_Comment = ""
        s_Sel_I = s_Sel
        MM = STAT_Cod.N_Char(My.Forms.STAT.Text_MM.Text.Trim)
        YYYY = STAT_Cod.N_Char_(My.Forms.STAT.Text_YYYY.Text.Trim, 4).Substring(2)

        a_F1 = Nothing
        a_Sel_Dim = Nothing
        For i = 0 To a_Form.GetUpperBound(0)
            If (a_Form(i)(My.Forms.STAT.i_FORM_COD) = s_FFF_I) And (a_Form(i)(My.Forms.STAT.i_FORM_BASE_PER) = s_Base_Per) Then
                a_F1 = a_Form(i)(My.Forms.STAT.i_FORM_RR)
                Exit For
            End If
        Next

        a_F2 = Nothing
        a_Row = Nothing
        For i = 0 To a_F1.GetUpperBound(0)
            If (a_F1(i)(0) = s_RR_I) OrElse ((s_RR_I.Length > 0) AndAlso (Int(a_F1(i)(0)) = Int(s_RR_I))) Then
                a_Row = a_F1(i)(1)
                a_F2 = a_F1(i)(2)
                Exit For
            End If
        Next

        a_F1 = Nothing
        STAT_Cod.A_AddOS(a_F1, a_Row)
        STAT_Cod.A_AddOS(a_F1, a_F2)

        If s_YYMM_I.Substring(0, 2) > "50" Then
            YYYY_Full = "19" + YYYY
        Else
            YYYY_Full = "20" + YYYY
        End If

        Dim a_DD_I As Object()
        a_DD_I = Nothing
        Dir_DAT_O = STAT_Cod.F_Dir(a_Cnf, "DAT") + "\DAT_" + s_YYMM_I.Substring(0, 2) + s_YYMM_I.Substring(2) + "." + s_FFF_I
        Dir_DAT_FFF_YYMM_I = Dir_DAT_O + "\" + s_Cod + "." + s_RR_I

        Dir_Comment = ""
        If (s_YYMM_I = YYYY + MM) And (s_FFF = s_FFF_I) And (s_RR = s_RR_I) Then
            Dir_Comment = s_FFF + s_RR + YYYY + MM
            a_DD_I = a_DD(CInt(s_RR) - 1)
        Else
            If (s_RR_I.Length = 0) Then
                Dir_Comment = s_RR
                Dir_DAT_FFF_YYMM_I = Dir_DAT_O + "\" + s_Cod + "." + s_RR
            Else
                Dir_Comment = s_RR_I
            End If
            If System.IO.File.Exists(Dir_DAT_FFF_YYMM_I) Then
                Err_Dim = Stat_Log.F_A_DD(Dir_DAT_FFF_YYMM_I, a_F1, a_DD_I)
            End If
        End If

        ' The record's last element is always the requested row code, whichever branch above ran.
        Dir_Comment = s_RR_I
        a_Sel_Dim = New Object() {s_Sel_I, a_F1, Dir_DAT_O, a_DD_I, s_Comment, Dir_Comment}
        STAT_Cod.A_AddOO(a_Sel, a_Sel_Dim)

        Return Err_Dim
    End Function

    ''' <summary>
    ''' Same chain rewrite as F_s_TXT_new for OST( lines. When a formula is found, it also returns
    ''' through s_FFFRR_New the part of that formula that F_Str yields for the backslash; otherwise
    ''' the caller's value is left as it was.
    ''' </summary>
    Private Function F_s_TXT_Ost(ByVal s_TXT As String, ByVal s_FFFRR As String, ByVal a_OLD As String(), ByRef s_FFFRR_New As String) As String
        Dim a_Txt_Row, a_OLD_TXT As String()
        Dim FN_Form As Boolean = False
        Dim s_TXT_new, s_Row_I, s_TXT_Row, s_TXT_Row_Id, s_Id, sTmp, s_OLD_Dat, s_OLD_Dat_Str, s_OLD_NN, s_OLD_Base, s_Dat_New As String
        Dim s_Old_NN_New, s_Old_Str_NN_New As String

        s_TXT_new = ""
        s_Row_I = ""
        s_TXT_Row = ""
        Dim s_OLD_Dat_Comment As String = ""
        Dim s_OLD_Str As String = ""
        Dim s_OLD_Str_NN As String = ""
        Dim s_OLD_Str_NN0 As String = ""
        Dim s_OLD_Str_NN1 As String = ""
        Dim s_Str_Base As String = ""
        s_OLD_Dat = ""
        s_OLD_Dat_Str = ""
        s_Id = ""
        s_OLD_NN = ""
        s_OLD_Base = ""
        a_Txt_Row = Nothing
        a_OLD_TXT = Nothing

        STAT_Cod.Txt_Split(a_Txt_Row, s_TXT, vbCrLf)

        For i As Integer = 0 To a_Txt_Row.Length - 1
            s_Row_I = ""
            s_TXT_Row = ""
            s_OLD_Str = a_Txt_Row(i)
            If s_OLD_Str.IndexOf("OST(") >= 0 Then
                s_Row_I = STAT_Cod.F_Str(s_OLD_Str, "OST(", s_OLD_Str_NN)
                s_OLD_Str_NN = s_OLD_Str_NN.Trim
                s_OLD_Str_NN = s_OLD_Str_NN.Replace(")", "")

                a_OLD_TXT = s_OLD_Str_NN.Split(Chr(92))

                For j As Integer = 0 To a_OLD_TXT.Length - 1
                    s_OLD_Dat = a_OLD_TXT(j)
                    If s_OLD_Dat.Length = 0 Then Exit For
                    s_OLD_NN = STAT_Cod.NN_Back_(s_OLD_Dat)

                    If s_OLD_Dat_Comment.Length = 0 Then s_OLD_Dat_Comment = s_OLD_Dat

                    If s_OLD_NN = s_FFFRR Then
                        j = j + 1
                        s_OLD_Dat_Str = ""
                        s_OLD_Str = a_OLD_TXT(j + 1)
                        s_OLD_NN = STAT_Cod.NN(s_OLD_Str, s_OLD_Base)
                        a_OLD_TXT(j + 1) = s_OLD_Base
                        FN_Form = My.Forms.STAT_Z.Found_Formul(a_OLD, s_OLD_Dat_Str, a_OLD_TXT(j), s_OLD_NN)
                        If FN_Form Then
                            ' s_OLD_Str_NN serves only as F_Str's scratch output here; the line's
                            ' chain was already split into a_OLD_TXT.
                            s_FFFRR_New = STAT_Cod.F_Str(s_OLD_Dat_Str, Chr(92), s_OLD_Str_NN)
                            s_TXT_Row = s_TXT_Row + s_OLD_Dat + s_OLD_Dat_Str
                        Else
                            s_TXT_Row = s_OLD_Dat_Comment + "0"
                            Exit For
                        End If
                    Else
                        j = j + 1
                        If j = a_OLD_TXT.Length - 2 Then
                            s_TXT_Row = s_TXT_Row + s_OLD_Dat + s_OLD_NN + Chr(92) + a_OLD_TXT(j) + Chr(92) + a_OLD_TXT(j + 1)
                            Exit For
                        Else
                            s_OLD_Str = a_OLD_TXT(j + 1)
                            s_OLD_Str_NN1 = STAT_Cod.NN(s_OLD_Str, s_OLD_Base)
                            s_TXT_Row = s_TXT_Row + s_OLD_Dat + s_OLD_NN + Chr(92) + a_OLD_TXT(j) + Chr(92) + s_OLD_Str_NN1
                            a_OLD_TXT(j + 1) = s_OLD_Base
                        End If
                    End If
                Next

                s_TXT_new = s_TXT_new + s_Row_I + s_TXT_Row + vbCrLf
            Else
                s_TXT_new = s_TXT_new + vbCrLf
            End If

        Next

        Return s_TXT_new

    End Function

    ''' <summary>
    ''' Handles the first OST( reference in s_TXT, targeting December of the year before the entered
    ''' one. The selector and rewriting depend on which code the .OLD mapping returns for the
    ''' reference.
    ''' </summary>
    Private Function Podst_Ost(ByVal s_Cod As String, ByRef s_TXT As String, ByVal a_Form As Object(), ByRef a_Sel As Object()) As Boolean
        Dim a_Dir As Object()
        Dim a_Row As String()
        Dim FN_Form, FF_Found, FN_Found As Boolean
        FN_Form = False
        FF_Found = False
        FN_Found = False

        Dim i_Period_Form, i_Period_Form_Tec, i_Period_Form_Proh, i_Form As Integer
        i_Period_Form = 0
        i_Form = 0
        i_Period_Form_Tec = 0
        i_Period_Form_Proh = 0

        Dim s_TXT_Row, s_OLD_str, s_OLD_str_FFF, s_OLD_str_FFFRR, s_File_OLD,
                        s_MM, s_MM_Base, s_YYYY, s_YYMM_Form, s_YYMM_Proh_Form, s_YYMM_Form_Proh, s_YYMM_Form_Proh_Base,
                        s_FFF, s_RR, s_OLD_str_FFF_Future, s_TXT_Row_form_old As String
        s_OLD_str_FFFRR = ""
        s_TXT_Row = ""
        s_OLD_str = STAT_Cod.F_Str(s_TXT, "OST(", s_OLD_str_FFFRR)
        s_OLD_str_FFF = STAT_Cod.F_Str(s_OLD_str_FFFRR, Chr(92), s_OLD_str_FFFRR)

        s_OLD_str_FFF_Future = ""
        s_YYMM_Form_Proh_Base = ""
        ' The month is normalized here, before validation, because V_MM_YYYY cannot pass its
        ' normalized copy back.
        s_MM = STAT_Cod.N_Char(My.Forms.STAT.Text_MM.Text)
        s_YYYY = My.Forms.STAT.Text_YYYY.Text
        s_YYMM_Form = ""
        s_YYMM_Form_Proh = ""
        s_FFF = ""
        s_RR = ""
        s_YYMM_Proh_Form = ""
        s_MM_Base = ""
        s_File_OLD = ""
        a_Dir = Nothing
        a_Row = Nothing

        FN_Form = V_MM_YYYY(s_MM, s_YYYY, s_OLD_str_FFF, s_FFF, s_RR)

        If Not FN_Form Then

            FF_Found = STAT_Cod.Found_BasePer(a_Form, s_YYYY, s_MM, s_FFF, s_YYMM_Form)

            If FF_Found Then
                i_Period_Form = F_i_Period(a_Form, s_FFF, s_YYMM_Form, i_Form)
                ' The target period is built as text, so year Y gives (Y−1)12, for example
                ' "2023"&"12" for an entered year 2024.
                FN_Found = Changed_Form(a_Form, s_FFF, s_YYMM_Form, CInt(CStr(CInt(s_YYYY) - 1) & "12"), s_YYMM_Proh_Form, s_MM_Base, s_YYMM_Form_Proh)
                s_File_OLD = My.Forms.STAT.g_Dir_Form + "\" + s_FFF + "_" + s_YYMM_Form.Substring(2) + "." + s_RR + ".OLD"
                If Not System.IO.File.Exists(s_File_OLD) Then
                    s_File_OLD = My.Forms.STAT.g_Dir_Form + "\" + s_YYMM_Form.Substring(0, 4) + "_" + s_YYMM_Form.Substring(4, 2) + "." + s_FFF + "\" + s_FFF + "_" + s_YYMM_Form.Substring(2) + "." + s_RR + ".OLD"
                End If
                If (System.IO.File.Exists(s_File_OLD)) And (FN_Found) Then
                    s_TXT_Row_form_old = System.IO.File.ReadAllText(s_File_OLD, System.Text.Encoding.Default)
                    STAT_Cod.Del_All_(s_TXT_Row_form_old)
                    s_TXT_Row_form_old = s_TXT_Row_form_old.Replace(" ", "").ToUpper & vbCrLf
                    STAT_Cod.Txt_Split(a_Row, s_TXT_Row_form_old, vbCrLf)

                    s_TXT_Row = STAT_Cod.F_Str(s_TXT, vbCrLf, s_TXT_Row_form_old) & vbCrLf & F_s_TXT_Ost(s_TXT, s_OLD_str_FFF, a_Row, s_OLD_str_FFF_Future)
                    ' The mapped code equals the original: it is registered directly, and the text
                    ' replacement leaves it unchanged.
                    If s_OLD_str_FFF = s_OLD_str_FFF_Future Then
                        FN_Form = A_Sel_AddOst(s_Cod, s_FFF, s_RR, s_YYYY.Substring(2) + s_MM, s_OLD_str_FFF_Future, a_Sel, a_Dir,
                                               My.Forms.STAT.g_A_CNF, a_Form, s_FFF, s_RR, s_YYMM_Proh_Form.Substring(2) + s_MM_Base,
                                          "остаток_ПР_ГОДА", s_YYMM_Form_Proh)
                        s_TXT_Row = s_TXT_Row.Replace(s_OLD_str_FFF, s_OLD_str_FFF_Future)
                        s_TXT = s_TXT_Row
                    ElseIf s_OLD_str_FFF_Future.Length > 0 Then
                        FF_Found = STAT_Cod.Found_BasePer(a_Form, CStr(CInt(s_YYYY) - 1), "12", s_OLD_str_FFF_Future.Substring(0, 3), s_YYMM_Form_Proh)
                        If FF_Found Then
                            ' Unlike Podst_Old, the number 100 minus the row comes first and the
                            ' form code second, for example row "05" of form ABC gives 95 after
                            ' N_Char followed by ABC.
                            s_YYMM_Form_Proh_Base = STAT_Cod.N_Char(100 - CInt(s_OLD_str_FFF_Future.Substring(3))) + s_OLD_str_FFF_Future.Substring(0, 3)
                            FN_Form = A_Sel_AddOst(s_Cod, s_OLD_str_FFF_Future.Substring(0, 3), s_OLD_str_FFF_Future.Substring(3),
                                                   s_YYYY.Substring(2) + s_MM, s_YYMM_Form_Proh_Base, a_Sel, a_Dir,
                                                   My.Forms.STAT.g_A_CNF, a_Form, s_OLD_str_FFF_Future.Substring(0, 3), s_OLD_str_FFF_Future.Substring(3),
                                                   s_YYMM_Proh_Form.Substring(2) + s_MM_Base,
                                              "остаток_ПР_ГОДА", s_YYMM_Form_Proh)
                            ' Mentions of the mapped code inserted from the .OLD file are swapped
                            ' for the new selector code.
                            s_TXT_Row = s_TXT_Row.Replace(s_OLD_str_FFF_Future, s_YYMM_Form_Proh_Base)
                            s_TXT = s_TXT_Row
                        End If
                    End If
                Else
                    ' As in Podst_Old, the markers are stripped and the original code is
                    ' registered under the previous-year comment.
                    s_TXT = s_TXT.Replace("OST(", "")
                    s_TXT = s_TXT.Replace(")", "")
                    FN_Form = A_Sel_AddOst(s_Cod, s_FFF, s_RR, s_YYYY.Substring(2) + s_MM, s_OLD_str_FFF, a_Sel, a_Dir,
                                           My.Forms.STAT.g_A_CNF, a_Form, s_FFF, s_RR, s_YYMM_Proh_Form.Substring(2) + s_MM_Base,
                                           "остаток_ПР_ГОДА", s_YYMM_Form_Proh)
                End If
            End If

        End If

        ' FN_Form keeps the validation result unless one of the A_Sel_AddOst calls replaced it.
        Return FN_Form

    End Function

#End Region

End Class
