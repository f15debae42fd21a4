' Turns the text formulas of a data-matrix load into values and checks them. Mod_Formul walks a
' formula whose cell references are written as entry number\row\column. It checks each reference
' against the entries in a_Sel, swaps in the cell value taken from a_DD or read from another data
' file, and records a readable label for it. F_Str_Alt fills a_Str_Alt with an entry's alternate
' row and column labels from a .ALT file, which Mod_Formul uses for those labels, and
' Script_Eval_Log evaluates a logical formula through STAT.g_Excel. ERR_Param_Load checks a data
' file's header line, Vinos_GR rewrites a section label as a row or column note, and every Boolean
' result here is an error flag where True means failure.
Partial Public Class Stat_LoadDD
    Inherits Form

    '**** LOAD SCRIPT
    Private Function Script_Eval_Log(ByRef s_Formul As String, ByRef b_True As Boolean, ByVal a_DD() As Object) As Boolean
        ' Returns True on error; b_True is set only when the result is TRUE or FALSE, so for any
        ' other result the caller's value stays as it was.
        Dim b_Err As Boolean
        Dim s_Evl As String

        Script_Eval_Log = False

        ' An error from V_IF skips both the summation step and the evaluation.
        b_Err = STAT_Calc.V_IF(s_Formul)

        If Not b_Err Then
            ' Formulas with SUMM_S( or SUMM_G( go through Mod_Formul_Summ with a_DD first, and its
            ' error flag stops the evaluation.
            If s_Formul.IndexOf("SUMM_S(") >= 0 Or s_Formul.IndexOf("SUMM_G(") >= 0 Then
                b_Err = Mod_Formul_Summ(s_Formul, a_DD)
            End If
            If Not b_Err Then
                ' The evaluation result is compared as text, ignoring case, to TRUE and FALSE.
                s_Evl = STAT.g_Excel.Evaluate(s_Formul)
                If s_Evl.ToUpper = "TRUE" Or s_Evl.ToUpper = "FALSE" Then
                    If s_Evl.ToUpper = "TRUE" Then
                        b_True = True
                    Else
                        b_True = False
                    End If
                ElseIf s_Evl = "-2146826281" Or s_Evl = "-2146826273" Then
                    MsgBox(s_Formul, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Ошибка вычисления !!!")
                    b_Err = True
                End If
            End If
        End If

        Script_Eval_Log = b_Err

    End Function
    ''' <summary>
    ''' Checks the header line s_Txt of data file s_File and returns False only when every part
    ''' matches; each failing check shows its own message and returns True. Tokens are split off
    ''' from the left with F_Str, which hands back the text before the first space and leaves the
    ''' rest in s1.
    ''' </summary>
    Private Function ERR_Param_Load(ByVal s_File As String, _
                                    ByVal s_Txt As String, _
                                    ByVal s_Cod As String, _
                                    ByVal s_FFF As String, _
                                    ByVal s_YYMM As String) As Boolean

        Dim s1, str As String
        Dim p As Integer
        Dim s_Message As String

        ' Starts as failed, so each Exit Function below reports an error; only the last line
        ' clears it.
        ERR_Param_Load = True

        s_Message = "Ошибка в заголовке матрицы данных !!!" & vbCrLf & vbCrLf & s_File
        s1 = ""

        ' The first token is skipped and only the remainder is kept.
        str = STAT_Cod.F_Str(s_Txt, " ", s1) : s1 = s1.Trim ''STAT
        If s1.Length = 0 Then
            MsgBox(s_Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "! " & s_Txt)
            Exit Function
        End If
        ' The second token must equal the form code s_FFF.
        str = s1 : str = STAT_Cod.F_Str(str, " ", s1)
        If str <> s_FFF Then
            MsgBox("Ошибка в коде формы матрицы данных !!!" & vbCrLf & vbCrLf & s_File, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "! " & s_Txt)
            Exit Function
        End If

        s1 = s1.Trim ''STAT
        If s1.Length = 0 Then
            MsgBox(s_Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "! " & s_Txt)
            Exit Function
        End If
        ' The third token is skipped as well; what is left must hold the period and the code
        ' separated by a space.
        str = s1 : str = STAT_Cod.F_Str(str, " ", s1) : s1 = s1.Trim ''STAT
        If s1.Length = 0 Then
            MsgBox(s_Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "! " & s_Txt)
            Exit Function
        End If

        ' The last space separates the code from the period text in front of it.
        p = s1.LastIndexOf(" ")
        If p = -1 Then
            MsgBox(s_Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "! " & s_Txt)
            Exit Function
        End If

        str = s1.Substring(p).Trim
        If Not IsNumeric(str) Then
            MsgBox("Нечисловой код подразделения матрицы данных !!!" & vbCrLf & vbCrLf & s_File, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "! " & s_Txt)
            Exit Function
        End If
        ' CInt drops leading zeros before the string compare, so "007" becomes "7" and s_Cod must
        ' match that form.
        str = CInt(str)
        If str <> s_Cod Then
            MsgBox("Ошибка в коде подразделения матрицы данных !!!" & vbCrLf & vbCrLf & s_File, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "! " & s_Txt)
            Exit Function
        End If

        str = s1.Substring(0, p).Trim
        ' The period must read as the first two and last two characters of s_YYMM with a space
        ' between, so "2405" expects "24 05"; an s_YYMM shorter than two characters raises an
        ' exception here.
        If str <> s_YYMM.Substring(0, 2) & " " & s_YYMM.Substring(s_YYMM.Length - 2, 2) Then
            MsgBox("Ошибка в отчетном периоде подразделения матрицы данных !!!" & vbCrLf & vbCrLf & s_File, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "! " & s_Txt)
            Exit Function
        End If

        ERR_Param_Load = False

    End Function
    ''' <summary>
    ''' Rewrites a section label as "строка N : ..." when its parts all name the same number after
    ''' "стр.", otherwise tries "графа N : ..." with "гр."; when neither fits, it returns the text
    ''' with only the section prefix removed.
    ''' </summary>
    Private Function Vinos_GR(ByVal s1 As String, ByVal i_RR As Integer) As String
        Dim b_Err As Boolean
        Dim ii As Integer
        Dim s_File As String
        Dim s_P15, s_P16, s_NN As String
        Dim aa() As String

        b_Err = False
        ii = 0
        s_File = "" : s_P15 = "" : s_P16 = "" : s_NN = "" : aa = Nothing

        ' РАЗДЕЛ is shortened to Р. so the prefix for section i_RR, such as "Р.3:", can be removed
        ' as one string.
        s1 = s1.Replace("РАЗДЕЛ ", "Р.")
        s1 = s1.Replace("Р." & i_RR & ":", "")

        b_Err = Vinos_GR_(aa, s1, "стр.", s_NN) ''VINOS
        If b_Err Then
            ' aa is reset because the failed split left it filled.
            b_Err = False : aa = Nothing
            b_Err = Vinos_GR_(aa, s1, "гр.", s_NN) ''VINOS
            If Not b_Err Then
                s1 = "графа " & s_NN & " : "
                ' The loop starts at 0, so the text before the first marker stays in front of the
                ' rewritten parts.
                For ii = 0 To aa.Length - 1
                    s1 &= aa(ii)
                Next ii
            End If
        Else
            s1 = "строка " & s_NN & " : "
            For ii = 0 To aa.Length - 1
                s1 &= aa(ii)
            Next ii
        End If

        Return s1

    End Function

    ''' <summary>
    ''' Splits s1 at marker ss and returns False only if the marker appears at least twice and every
    ''' piece after the first yields the number NN_ takes from aa(1), which goes to s_NN; each
    ''' checked piece is then replaced by s_Line. With fewer than three pieces or a differing number
    ''' it returns True, and pieces before the mismatch are already replaced.
    ''' </summary>
    Private Function Vinos_GR_(ByRef aa() As String, ByRef s1 As String, ByVal ss As String, ByRef s_NN As String) As Boolean
        Dim b_Err As Boolean
        Dim ii As Integer
        Dim s_Line As String

        b_Err = False
        s_Line = ""
        STAT_Cod.Txt_Split(aa, s1, ss) ''VINOS
        If aa.Length > 2 Then
            ss = aa(1) : s_NN = STAT_Cod.NN_(ss) ''VINOS
            For ii = 1 To aa.Length - 1
                ss = aa(ii) : ss = STAT_Cod.NN(ss, s_Line) ''VINOS
                If ss <> s_NN Then
                    b_Err = True : Exit For
                Else
                    aa(ii) = s_Line
                End If
            Next ii
        Else
            b_Err = True
        End If

        Return b_Err

    End Function

    ''' <summary>
    ''' Adds to a_Str_Alt one entry {section a_Sel(0), row labels, column labels} read from the .ALT
    ''' file of the entry's form and base period; when no base period is found or the file is
    ''' missing, nothing is added. It always returns False.
    ''' </summary>
    Private Function F_Str_Alt(ByVal a_Sel() As Object, ByRef a_Str_Alt() As Object) As Boolean
        Dim b_Err As Boolean
        Dim jj As Integer
        Dim a_Temp() As String, a_Str() As String, a_10() As Object
        Dim s1, s_Form, s_RR, s_Zag, s_Per, s_PP, s_File, s_MM_PP, s_YY_PP, s_YYYY_PP As String
        Dim b_Find As Boolean

        b_Err = False
        jj = 0
        s1 = "" : s_Form = "" : s_RR = "" : s_Zag = "" : s_Per = "" : s_PP = "" : s_File = "" : s_MM_PP = "" : s_YY_PP = "" : s_YYYY_PP = ""
        b_Find = True
        a_Temp = Nothing : a_Str = Nothing : a_10 = Nothing
        ReDim a_10(2)

        s_RR = a_Sel(0) : s_Zag = a_Sel(5) : s_Form = "" : s_Per = s_Zag : s_MM_PP = "" : s_YY_PP = "" : s_YYYY_PP = ""
        ' s_Per is characters 3 and 4 of the heading a_Sel(5) when it is longer than four
        ' characters, otherwise the whole heading.
        If s_Zag.Length > 4 Then
            s_Per = s_Zag.Substring(3, 2)
        End If
        ' The form is the one of the entry's data folder (a_Sel(2) ends in DAT_YYMM.FFF), the
        ' period the one set on STAT (STAT_VV copies it), so loading works without STAT_VV.
        s_Form = Microsoft.VisualBasic.Right(CStr(a_Sel(2)), 3)
        s_YY_PP = STAT.Text_YYYY.Text.Trim
        s_MM_PP = STAT_Cod.N_Char(CInt(STAT.Text_MM.Text))
        ' Found_BasePer gives the base period as year and month in s_YYYY_PP, which sets the
        ' folder and file name: base 202405, form 123 and s_Per 01 give
        ' g_Dir_Form\2024_05.123\123_2405.01.ALT.
        b_Find = STAT_Cod.Found_BasePer(STAT.g_A_Form, s_YY_PP, s_MM_PP, s_Form, s_YYYY_PP)
        If b_Find Then
            s_YY_PP = s_YYYY_PP.Substring(0, 4)
            s_MM_PP = s_YYYY_PP.Substring(4)
            s_File = STAT.g_Dir_Form & "\" & s_YY_PP & "_" & s_MM_PP & "." & s_Form & "\" & s_Form & "_" & s_YYYY_PP.Substring(2) & "." & s_Per & ".ALT"
            If System.IO.File.Exists(s_File) Then
                s1 = System.IO.File.ReadAllText(s_File)
                STAT_Cod.Txt_Split(a_Temp, s1, vbCrLf)
                If a_Temp.Length > 0 Then
                    s1 = a_Temp(0)
                    ' The first line holds the column labels, split at spaces.
                    STAT_Cod.Txt_Split(a_Str, s1, " ")
                    ' Each later line moves up one slot, so a_Temp(k) holds the label of row k+1;
                    ' a blank line becomes its own line number, so that row keeps its number.
                    For jj = 1 To a_Temp.Length - 1
                        s1 = a_Temp(jj).Trim
                        If s1.Length = 0 Then
                            s1 = jj
                        End If
                        a_Temp(jj - 1) = s1
                    Next jj
                    ' After the loop jj equals the array length, so this clears the last slot that
                    ' the shift left behind.
                    a_Temp(jj - 1) = ""
                    a_10(0) = s_RR : a_10(1) = a_Temp : a_10(2) = a_Str
                    STAT_Cod.A_AddOO(a_Str_Alt, a_10)
                End If
            End If
        End If

        Return b_Err

    End Function

    '**** LOAD FORMUL
    Public Function Mod_Formul(ByVal a_Str_Alt As Object, ByRef s_Formul As String, ByRef s_Info As String, ByRef a_Inf() As Object, ByRef a_Cnf() As Object, ByRef a_Form() As Object, ByRef a_DD() As Object, _
                               ByVal s_Cod As String, ByVal s_YYMM As String, ByVal a_Sel() As Object, ByVal s_File_SLOG As String, ByVal i_RR As Integer) As Boolean
        ' Replaces each reference in s_Formul with its cell value and, on success, appends
        ' {readable text, text with values} to a_Inf. Three strings grow together: s_Inf1 becomes
        ' the new formula, s_Pref_Info shows each reference as entry label with стр. and гр.
        ' numbers, and s_Pref_DD shows the value. On any error a_Inf is left unchanged.
        Dim ii, i_Err As Integer
        Dim b_Err As Boolean
        Dim s_DD, s_NN, s_MM, s_Inf1, s_Pref_Info, s_Pref_DD As String
        Dim a_Str() As String, a_Temp() As Object = Nothing
        '*************LINK NEW
        Dim s_Temp_NEW As String = ""
        Dim s_Site_NEW As String = ""
        Dim s_Graf_NEW As String
        Dim s_Path_NEW As String
        Dim s_File_NEW As String
        Dim s_RR_NEW As String = ""
        '*************LINK NEW

        s_Inf1 = "" : s_Pref_Info = "" : s_Pref_DD = "" : s_RR_NEW = ""

        ' Each pass consumes one reference from the front of s_Formul; text after the last
        ' reference is copied as it is.
        Do
            '*************LINK NEW
            ii = s_Formul.IndexOf("\")
            '*************LINK NEW

            If ii = -1 Then
                s_Inf1 &= s_Formul
                s_Pref_Info &= s_Formul
                s_Pref_DD &= s_Formul
                Exit Do
            Else
                '*************LINK NEW
                s_Temp_NEW = STAT_Cod.F_Str(s_Formul, "\", s_Formul)
                s_NN = STAT_Cod.NN_Back(s_Temp_NEW)

                If s_NN.Length = 0 Then
                    MsgBox("Раздел " & i_RR & " : " & s_Info, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Ошибка при выделении ссылки на формо-раздел-дату !!!")
                    b_Err = True : Exit Do
                End If

                If STAT_Cod.Is_Digit(s_NN) Then
                    ' The entry number must be found in a_Sel; its index picks the entry whose
                    ' allowed numbers and data source are used.
                    ii = STAT_Cod.A_Scan(a_Sel, s_NN)

                    If ii = -1 Then
                        MsgBox("Раздел " & i_RR & " : " & s_Info, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Недопустимое значение ссылки на формо-раздел-дату !!!")
                        b_Err = True : Exit Do
                    End If


                    s_Temp_NEW = s_Temp_NEW.Substring(0, s_Temp_NEW.Length - s_NN.Length)
                    s_Inf1 &= s_Temp_NEW
                    s_Pref_Info &= s_Temp_NEW
                    s_Pref_DD &= s_Temp_NEW

                    ' The row number runs up to the next backslash.
                    s_Site_NEW = STAT_Cod.F_Str(s_Formul, "\", s_Formul)
                    If s_Site_NEW.Length > 0 And STAT_Cod.Is_Digit(s_Site_NEW) Then
                        a_Temp = a_Sel(ii)
                        s_MM = a_Temp(STAT_Cod.i_LINK_POZBASEPER) : s_RR_NEW = STAT_Cod.N_Char(i_RR)
                        ' a_Temp(1)(0) lists the row numbers the entry allows and a_Temp(1)(1) the
                        ' column numbers.
                        a_Str = a_Temp(1)(0)
                        If STAT_Cod.A_ScanS(a_Str, s_Site_NEW) = -1 Then
                            MsgBox("Раздел " & s_RR_NEW & " (" & a_Temp(4) & ") : " & s_Info & " >>> " & s_Site_NEW, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Недопустимое значение номера строки !!!")
                            b_Err = True : Exit Do
                        End If

                        s_Graf_NEW = STAT_Cod.NN(s_Formul, s_Formul)
                        If s_Graf_NEW.Length > 0 And STAT_Cod.Is_Digit(s_Graf_NEW) Then
                            a_Str = a_Temp(1)(1)
                            i_Err = STAT_Cod.A_ScanS(a_Str, s_Graf_NEW)

                            If i_Err = -1 Then
                                MsgBox("Раздел " & s_RR_NEW & " : " & s_Info & " >>> " & s_Graf_NEW, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Недопустимое значение номера графы !!!")
                                b_Err = True : Exit Do
                            Else

                                s_DD = ""

                                ' An entry whose a_Temp(5) is nine characters long reads from the
                                ' matrix already loaded at zero-based row and column, so row 3,
                                ' column 4 reads a_DD(2)(3); other entries read the cell from file
                                ' a_Temp(2)\s_Cod.a_Temp(5) through DD_Read.
                                If a_Temp(5).ToString.Length = 9 Then
                                    s_DD = a_DD(CInt(s_Site_NEW - 1))(CInt(s_Graf_NEW - 1))
                                Else
                                    s_Path_NEW = a_Temp(2)
                                    s_File_NEW = s_Path_NEW & "\" & s_Cod & "." & a_Temp(5)
                                    If System.IO.File.Exists(s_File_NEW) Then
                                        b_Err = DD_Read(s_DD, s_File_NEW, a_Temp(1), s_Site_NEW, s_Graf_NEW)
                                        If b_Err Then Exit Do
                                    Else
                                        ' When that file is missing, the loop stops without an
                                        ' error and s_Inf1 is emptied, so s_Formul comes back
                                        ' empty.
                                        s_Inf1 = "" : Exit Do
                                    End If
                                End If
                                s_Inf1 &= s_DD

                                s_Pref_Info &= a_Temp(4)
                                If a_Temp(4).ToString.Length > 0 Then
                                    s_Pref_Info &= ":"
                                End If
                                ' If F_Str_Alt loaded labels for this entry, the row and column
                                ' shown in s_Pref_Info are replaced by them; an index outside the
                                ' list or an empty label keeps the number.
                                ii = STAT_Cod.A_Scan(a_Str_Alt, s_NN)
                                If ii >= 0 Then
                                    a_Str = a_Str_Alt(ii)(1)
                                    s_Temp_NEW = ""
                                    Try
                                        s_Temp_NEW = a_Str(CInt(s_Site_NEW) - 1)
                                    Catch ex As Exception

                                    End Try

                                    If s_Temp_NEW.Length > 0 Then
                                        s_Site_NEW = s_Temp_NEW
                                    End If

                                    a_Str = a_Str_Alt(ii)(2)
                                    s_Temp_NEW = ""
                                    Try
                                        s_Temp_NEW = a_Str(CInt(s_Graf_NEW) - 1)
                                    Catch ex As Exception

                                    End Try

                                    If s_Temp_NEW.Length > 0 Then
                                        s_Graf_NEW = s_Temp_NEW
                                    End If
                                End If

                                ' For label L and row 3, column 4 this adds "L:стр.3 гр.4" to the
                                ' readable text.
                                s_Pref_Info = s_Pref_Info & "стр." & s_Site_NEW & " гр." & s_Graf_NEW
                                s_Pref_DD &= s_DD
                            End If
                        Else
                            MsgBox(s_Info & " >>> " & s_Graf_NEW, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Нечисловое значение номера графы !!!")
                            b_Err = True : Exit Do
                        End If
                    Else
                        MsgBox(s_Info & " >>> " & s_Site_NEW, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Нечисловое значение номера строки !!!")
                        b_Err = True : Exit Do
                    End If
                Else
                    MsgBox("Раздел " & s_RR_NEW & " : " & s_Info, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Нечисловое значение ссылки на формо-раздел-дату !!!")
                    b_Err = True : Exit Do
                End If

            End If
        Loop

        If Not b_Err Then
            ' s_Formul now holds the formula with values in place of references.
            s_Formul = s_Inf1
            a_Str = {s_Pref_Info, s_Pref_DD}
            STAT_Cod.A_AddOS(a_Inf, a_Str)
        End If

        Return b_Err

    End Function

    ''' <summary>
    ''' Empty check that always returns False.
    ''' </summary>
    Private Function F_() As Boolean
        Dim b_Err As Boolean

        b_Err = False


        Return b_Err

    End Function

End Class
