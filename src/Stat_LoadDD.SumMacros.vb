' Loads statistical data from Excel worksheets into the in-memory table a_DD and checks it. It
' substitutes SUMM_S/SUMM_G sum macros in text lines and formulas, checking each sum range against
' the row and column counts of a_DD, and it groups failed logical checks by text in a_Info. It
' also compares loaded sections with data files saved earlier and moves processed workbooks into
' an ARCHIVE folder tree. XLS_F_DD fills a_DD one section at a time and gathers reports of
' non-numeric cells in the form-level list a_NotNum. Is_Absent finds existing saved files and
' passes their path prefix to Is_Equal, which fills a_Equal and a_Equal_I for the Stat_NotEqual
' dialog. Most functions return True on error.
Imports System.IO
Imports System.Text
Partial Public Class Stat_LoadDD
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rewrites, in place in a_Txt, every comment line ("//") that mentions SUMM_S or SUMM_G, one
    ''' CrLf-separated piece at a time through Podst_Summ_. Returns True at the first failing piece;
    ''' lines already rewritten stay rewritten.
    ''' </summary>
    Private Function Podst_Summ(ByRef a_Txt() As String, a_DD() As Object, ByRef a_Sel() As Object) As Boolean
        Dim b_Err As Boolean = False
        Dim a_Str() As String, a_Det() As Object, i_S As Integer, i_N As Integer
        Dim s_Summ As String = ""
        ' The sum label comes from element 0 of the first selection entry whose element 5 has
        ' exactly nine characters; if none matches, an empty label is passed on.
        For i_S = 0 To a_Sel.GetUpperBound(0)
            a_Det = a_Sel(i_S) : If a_Det(5).ToString.Length = 9 Then s_Summ = CStr(a_Det(0)) : Exit For
        Next i_S
        Dim s_Line As String, s_Str As String
        For i_S = 0 To a_Txt.GetUpperBound(0)
            s_Line = a_Txt(i_S)
            If s_Line.StartsWith("//") Then
                If (s_Line.IndexOf("SUMM_S") >= 0 Or s_Line.IndexOf("SUMM_G") >= 0) Then
                    a_Str = Nothing : Txt_Split(a_Str, s_Line, vbCrLf)
                    For i_N = 0 To a_Str.GetUpperBound(0)
                        s_Str = a_Str(i_N)
                        ' A piece that contains both tags is handled only as SUMM_S, because that
                        ' branch is tested first.
                        If s_Str.IndexOf("SUMM_S") >= 0 Then
                            b_Err = Podst_Summ_(s_Str, a_DD, "SUMM_S", s_Summ)
                            If b_Err Then Exit For
                        ElseIf s_Str.IndexOf("SUMM_G") >= 0 Then
                            b_Err = Podst_Summ_(s_Str, a_DD, "SUMM_G", s_Summ)
                            If b_Err Then Exit For
                        End If
                        ' The piece is stored back so that any change Podst_Summ_ makes to s_Str
                        ' ends up in the rebuilt line.
                        a_Str(i_N) = s_Str
                    Next i_N
                    If b_Err Then Exit For
                    ' Every piece, the last one too, is followed by CrLf, so the rebuilt line
                    ' always ends with a line break.
                    s_Line = "" : For i_N = 0 To a_Str.GetUpperBound(0) : s_Line = s_Line & a_Str(i_N) & vbCrLf : Next i_N
                    a_Txt(i_S) = s_Line
                End If
            End If
        Next i_S
        Podst_Summ = b_Err
    End Function
    ''' <summary>
    ''' Expands only one kind of macro per call: if the formula holds "SUMM_S(", any "SUMM_G(" is
    ''' left for a later call. With neither present it returns False and leaves the formula
    ''' unchanged.
    ''' </summary>
    Public Function Mod_Formul_Summ(ByRef s_Formul As String, a_DD() As Object) As Boolean
        Dim b_Err As Boolean = False
        If s_Formul.IndexOf("SUMM_S(") >= 0 Then
            b_Err = Mod_Formul_Summ_(s_Formul, a_DD, "SUMM_S(")
        ElseIf s_Formul.IndexOf("SUMM_G(") >= 0 Then
            b_Err = Mod_Formul_Summ_(s_Formul, a_DD, "SUMM_G(")
        End If
        Mod_Formul_Summ = b_Err
    End Function
    ''' <summary>
    ''' Checks a row-wise sum range before Summ_S replaces s_Formul with the computed sum. The range
    ''' i1..i2 is checked against the row count of a_DD, and the column number i_NN against the
    ''' width of row 0. With 10 rows, i1 may be 1..9 but i2 may be 1..10, because the start test is
    ''' "&gt;=" and the end test is "&gt;". Each failure shows a critical message captioned with the
    ''' original formula and returns True, leaving s_Formul unchanged.
    ''' </summary>
    Private Function Summ_Diap_S(ByRef s_Formul As String, i1 As Integer, i2 As Integer, _
                                ByVal i_NN As Integer, s_PR As String, a_DD() As Object) As Boolean
        Dim b_Err As Boolean = False
        Dim i_N As Integer = a_DD.Length()
        Dim i_C As Integer = 0
        Dim a_Str() As Object = a_DD(0)
        i_C = a_Str.Length()
        If i1 = 0 Then
            ' "Стартовая позиция суммарного диапазона = 0"
            MsgBox("Стартовая позиция суммарного диапазона = 0 !!!", MsgBoxStyle.Critical, s_Formul) : b_Err = True
        ElseIf i1 >= i_N Then
            ' "Стартовая позиция суммарного диапазона >= количеству строк"
            MsgBox("Стартовая позиция суммарного диапазона >= количеству строк !!!", _
                   MsgBoxStyle.Critical, s_Formul) : b_Err = True
        ElseIf i2 = 0 Then
            ' "Конечная позиция суммарного диапазона = 0"
            MsgBox("Конечная позиция суммарного диапазона = 0 !!!", MsgBoxStyle.Critical, s_Formul) : b_Err = True
        ElseIf i2 > i_N Then
            ' "Конечная позиция суммарного диапазона > количества строк"
            MsgBox("Конечная позиция суммарного диапазона > количества строк !!!", MsgBoxStyle.Critical, s_Formul) : b_Err = True
        ElseIf i_NN > i_C Then
            ' "Номер графы больше допустимого значения"
            MsgBox("Номер графы больше допустимого значения !!!", _
                   MsgBoxStyle.Critical, s_Formul) : b_Err = True
        Else
            s_Formul = Summ_S(a_DD, i1, i2, i_NN)
        End If
        Summ_Diap_S = b_Err
    End Function
    ''' <summary>
    ''' Column-wise twin of Summ_Diap_S, with the roles swapped: i1..i2 are checked against the
    ''' column count (the length of row 0) and i_NN against the row count. Summ_G then replaces
    ''' s_Formul.
    ''' </summary>
    Private Function Summ_Diap_G(ByRef s_Formul As String, i1 As Integer, i2 As Integer, _
                                   ByVal i_NN As Integer, s_PR As String, a_DD() As Object) As Boolean
        Dim b_Err As Boolean = False
        Dim i_N As Integer = a_DD.Length()
        Dim i_C As Integer = 0
        Dim a_Str() As Object = a_DD(0)
        i_C = a_Str.Length()
        If i1 = 0 Then
            ' "Стартовая позиция суммарного диапазона = 0"
            MsgBox("Стартовая позиция суммарного диапазона = 0 !!!", MsgBoxStyle.Critical, s_Formul) : b_Err = True
        ElseIf i1 >= i_C Then
            ' "Стартовая позиция суммарного диапазона >= количеству граф"
            MsgBox("Стартовая позиция суммарного диапазона >= количеству граф !!!", _
                   MsgBoxStyle.Critical, s_Formul) : b_Err = True
        ElseIf i2 = 0 Then
            ' "Конечная позиция суммарного диапазона = 0"
            MsgBox("Конечная позиция суммарного диапазона = 0 !!!", MsgBoxStyle.Critical, s_Formul) : b_Err = True
        ElseIf i2 > i_C Then
            ' "Конечная позиция суммарного диапазона > количества граф"
            MsgBox("Конечная позиция суммарного диапазона > количества граф !!!", MsgBoxStyle.Critical, s_Formul) : b_Err = True
        ElseIf i_NN > i_N Then
            ' "Номер строки больше допустимого значения"
            MsgBox("Номер строки больше допустимого значения !!!", _
                   MsgBoxStyle.Critical, s_Formul) : b_Err = True
        Else
            s_Formul = Summ_G(a_DD, i1, i2, i_NN)
        End If
        Summ_Diap_G = b_Err
    End Function
    ''' <summary>
    ''' Evaluates one logical check s_Log and records it only when the evaluated condition comes out
    ''' False. Log_Left_Right splits the check into left part, operator text and result using the
    ''' operator list a_Zn. Mod_S_Log then fills a_Log_, whose two entries each hold two forms of an
    ''' operand, and Script_Eval_Log evaluates the rebuilt expression. Failures are grouped under
    ''' s_Txt in a_Info as {text, list of lines}.
    ''' </summary>
    Private Function XLS_F_Log_(ByVal a_Str_Alt As Object, ByRef a_Info() As Object, ByVal s_Txt As String, _
                                ByVal s_Log As String, _
                                ByRef a_Cnf() As Object, ByRef a_Form() As Object, ByRef a_DD() As Object, _
                                ByVal s_Cod As String, ByVal s_YYMM As String, _
                            ByVal a_Sel() As Object, ByVal s_File_SLOG As String, i_RR As Integer) As Boolean
        Dim a_Log_(), a_Info_() As Object, c_Err_ As Boolean, s_Tail As String = ""
        Dim a_Zn() As String = {"=", ">", "<", "<>", "#", ">=", "<="}, i_Pos As Integer
        Dim s_Left As String = "", s_Right As String = "", s_Res As String = "", s_Curr As String = ""
        ReDim a_Info_(1) : Dim a_OrB() As String = Nothing
        c_Err_ = Log_Left_Right(a_Zn, s_Log, s_Left, s_Right, s_Res)
        If Not c_Err_ Then
            a_Log_ = Nothing
            c_Err_ = Mod_S_Log(a_Str_Alt, a_Log_, s_Left, s_Right, s_Res, a_Cnf, a_Form, a_DD, s_Cod, s_YYMM, a_Sel, s_File_SLOG, i_RR)
            ' Nothing is recorded when the left part or the result is empty; the return value is
            ' then just the flag from Mod_S_Log.
            If s_Left.Length > 0 And s_Res.Length > 0 Then
                If Not c_Err_ Then
                    s_Right = s_Right.Trim()
                    Dim b_E As Boolean = False, s_Log_ As String = s_Left & s_Right & s_Res
                    c_Err_ = Script_Eval_Log(s_Log_, b_E, a_DD)
                    If Not c_Err_ Then
                        If Not b_E Then
                            ' A_Scan returning -1 means this text has no entry yet, so a new
                            ' {s_Txt, lines} pair is built in a_Info_; otherwise the existing
                            ' pair's line list is extended.
                            i_Pos = A_Scan(a_Info, s_Txt)
                            If i_Pos = -1 Then
                                a_Info_(0) = s_Txt
                                ' The first recorded line pairs element 0 of each operand around
                                ' the operator text, passed through Vinos_GR with the section
                                ' number i_RR.
                                s_Curr = Vinos_GR(CStr(a_Log_(0)(0) & Sign_(a_Zn, s_Right) & a_Log_(1)(0)), i_RR)
                                A_AddS(a_OrB, s_Curr)
                                s_Left = F_Str(s_Log_, s_Right, s_Tail)
                                s_Curr = CStr(s_Left & Sign_(a_Zn, s_Right) & a_Log_(1)(1))
                                ' If the second line still holds a sum macro, it is not added
                                ' itself: s_Res is re-derived with F_Str from the expression and
                                ' handed to Add_Res.
                                If s_Curr.IndexOf("SUMM_S(") >= 0 Or s_Curr.IndexOf("SUMM_G(") >= 0 Then
                                    F_Str(s_Log_, s_Right, s_Res)
                                    c_Err_ = Add_Res(a_OrB, a_Zn, s_Txt, s_Left, s_Right, s_Res)
                                Else
                                    A_AddS(a_OrB, CStr(s_Curr)) : c_Err_ = Add_Res(a_OrB, a_Zn, s_Txt, s_Left, s_Right, s_Res)
                                End If
                                If Not c_Err_ Then
                                    a_Info_(1) = a_OrB
                                    ' A new entry is appended to a_Info only when Add_Res
                                    ' succeeded; on error a_Info is left as it was.
                                    A_AddOO(a_Info, a_Info_)
                                End If
                            Else
                                ' This branch builds its second line from element 1 of both
                                ' operands, whereas the new-entry branch uses the left part cut
                                ' out of the expression by F_Str.
                                a_Info_ = a_Info(i_Pos) : a_OrB = a_Info_(1)
                                s_Curr = Vinos_GR(CStr(a_Log_(0)(0) & Sign_(a_Zn, s_Right) & a_Log_(1)(0)), i_RR)
                                A_AddS(a_OrB, s_Curr)
                                s_Curr = CStr(a_Log_(0)(1) & Sign_(a_Zn, s_Right) & a_Log_(1)(1))
                                If s_Curr.IndexOf("SUMM_S(") >= 0 Or s_Curr.IndexOf("SUMM_G(") >= 0 Then
                                    F_Str(s_Log_, s_Right, s_Res)
                                    c_Err_ = Add_Res(a_OrB, a_Zn, s_Txt, s_Left, s_Right, s_Res)
                                Else
                                    A_AddS(a_OrB, CStr(s_Curr)) : c_Err_ = Add_Res(a_OrB, a_Zn, s_Txt, s_Left, s_Right, s_Res)
                                End If
                                If Not c_Err_ Then
                                    a_Info_(1) = a_OrB
                                    ' The extended line list is put back into the entry, and the
                                    ' entry back into a_Info at the same position.
                                    a_Info(i_Pos) = a_Info_
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        XLS_F_Log_ = c_Err_
    End Function
    ''' <summary>
    ''' Reads every configured worksheet into a_DD, appending one section per part. a_Cnv(u)(0) is
    ''' the worksheet index and a_Cnv(u)(1) the list of parts; each part is a list of row
    ''' descriptors. i_RR numbers sections from 1 across all sheets, and that number is used in the
    ''' caption and in non-numeric reports.
    ''' </summary>
    Private Function XLS_F_DD(ByRef a_Id_Str() As Object, ByRef a_Id_Gr() As Object, _
                             ByRef a_Cnv() As Object, ByRef o_Excel As Object, ByRef a_DD() As Object, _
                             ByVal b_New As Boolean) As Boolean
        Dim i_S As Integer, i_R As Integer, i_SS As Integer, i_SR As Integer, u As Integer, a_Item() As String
        Dim s_Folder As String = "", A As Object = Nothing, R As Object = Nothing
        Dim b_Err As Boolean, a_DD_() As Object, i_RR As Integer, a_Sel() As Object, a_Part() As Object
        Dim a_Str() As Object, a_Row() As Object, a_Str_() As String, i_Count As Integer, i_Beg As Integer
        ' The list of non-numeric reports is reset and seeded with the form caption minus its last
        ' four characters, so it holds one entry even when every cell is numeric; the check at the
        ' end relies on that.
        a_NotNum = Nothing : s_Folder = Me.Text() : A_AddS(a_NotNum, s_Folder.Substring(0, s_Folder.Length() - 4))
        A = o_Excel.ActiveWorkbook()
        With Progress_Bar
            .Minimum = 0 : .Maximum = 999 : s_Folder = Me.Text()
            i_RR = 1
            For u = 0 To a_Cnv.GetUpperBound(0)
                i_S = a_Cnv(u)(0)
                R = A.Worksheets.Item(i_S) : R.Activate()
                a_Part = a_Cnv(u)(1)
                For i_SS = 0 To a_Part.GetUpperBound(0)
                    a_Str_ = Nothing : a_Item = Nothing : a_DD_ = Nothing
                    a_Sel = a_Part(i_SS)
                    ' When b_New is set, element 0 of each part is turned into a column identifier
                    ' through Add_A_IdGr, and i_Beg becomes 1. From then on the first element of
                    ' every row descriptor is skipped. When b_New is False, i_Beg stays 0 and
                    ' whole rows are copied.
                    If b_New Then
                        i_Beg = 1
                        b_Err = Me.Add_A_IdGr(R, a_Sel(0), a_Item) : AAdd_OS(a_Id_Gr, a_Item)
                    End If
                    If Not b_Err Then
                        For i_R = i_Beg To a_Sel.GetUpperBound(0)
                            a_Str = a_Sel(i_R) : b_Err = Me.XLS_A_DDI(R, a_Str, b_New, a_Str_, i_RR, a_NotNum, a_DD_)
                            If b_Err Then Exit For
                            ' Copies the row from i_Beg onward: a descriptor of 5 elements with
                            ' i_Beg = 1 yields a 4-element row taken from indices 1..4.
                            a_Row = Nothing : ReDim a_Row(a_Str.GetUpperBound(0) - i_Beg)
                            For i_SR = i_Beg To a_Str.GetUpperBound(0) : a_Row(i_SR - i_Beg) = a_Str(i_SR) : Next i_SR
                            ' The progress bar runs 0..999 and stops moving once 999 rows have
                            ' been counted; it is not rescaled to the real row count.
                            A_AddOO(a_DD_, a_Row) : i_Count += 1 : If i_Count < .Maximum Then .Value = i_Count
                            If b_Err Then Exit For
                        Next i_R
                        If b_Err Then Exit For
                        ' A section is appended, with its row identifiers, only after all of its
                        ' rows have been read without error; a failing part leaves a_DD holding
                        ' only the earlier sections.
                        A_AddOO(a_DD, a_DD_) : AAdd_OS(a_Id_Str, a_Str_) : Me.Text = "РАЗДЕЛ " & CStr(i_RR) : i_RR += 1
                    End If
                Next i_SS
                If b_Err Then Exit For
            Next u
            .Value = 0 : Me.Text = s_Folder
        End With
        ' With V_DIGIT enabled, the report is shown only if more than the seeded caption entry was
        ' gathered, i.e. at least one non-numeric cell was found.
        If In_A_Cnf(STAT.g_A_CNF, "V_DIGIT", "STAT_WIN") Then
            If a_NotNum.Length > 1 Then
                s_Folder = "" : For u = 0 To a_NotNum.GetUpperBound(0) : s_Folder = s_Folder & vbCrLf & a_NotNum(u) : Next u
                MsgBox(s_Folder, MsgBoxStyle.Critical, "НЕЧИСЛОВЫЕ ДАННЫЕ !!!")
            End If
        Else
            In_A_Cnf(STAT.g_A_CNF, "NOT_V_DIGIT", "STAT_WIN")
        End If
        XLS_F_DD = b_Err
    End Function
    ''' <summary>
    ''' Compares a newly loaded text file (s_File) with saved files whose paths start with ss_File.
    ''' Returns True only when no part showed a difference and no saved file was missing. Parts that
    ''' do differ are stored in the form fields a_Equal (rows with cells either cleared when equal
    ''' or written as "new / old") and a_Equal_I (their names), then shown in Stat_NotEqual.
    ''' </summary>
    Private Function Is_Equal(ByVal s_Txt As String, ByVal s_File As String, ByVal ss_File As String) As Boolean
        Dim c_Err As Boolean = False
        Dim a_Str() As Object, a_Txt_T() As String, a_Txt_R() As String, a_Part() As String, a_Txt() As String
        Dim dd_ As String, b_Err As Boolean, s_File_R As String, s_Num As String
        Dim i_R As Integer, i_RR As Integer, i_S As Integer
        Dim i_No As Integer, i_Pos As Integer, s_PN As String
        b_Err = False : a_Str = Nothing : a_Txt_R = Nothing : a_Txt_T = Nothing : a_Part = Nothing
        a_Txt = Nothing : a_Equal = Nothing : a_Equal_I = Nothing : g_File = s_Txt
        Try
            dd_ = File.ReadAllText(s_File, Encoding.Default())
        Catch ex As Exception
            ' Exit Function returns False here, because the result variable has not been assigned
            ' yet.
            MsgBox(s_File, MsgBoxStyle.Critical, "Файл занят другим приложением !!!") : b_Err = True : Exit Function
        End Try
        ' Both files get the same normalisation: Del_All_, removal of ";", and dropping of a "0"
        ' directly after a line break, so that their lines can be compared token by token.
        dd_ = Del_All_(dd_) : dd_ = dd_.Replace(";", "") : dd_ = dd_.Replace(vbCrLf & "0", vbCrLf)
        a_Part = dd_.Split("!"c)
        If a_Part.Length > 0 Then
            For i_R = 0 To a_Part.GetUpperBound(0) : dd_ = a_Part(i_R)
                If dd_.IndexOf(vbCrLf) > 0 Then
                    Txt_Split(a_Txt, dd_, vbCrLf) : If a_Txt.Length() > 1 Then
                        s_PN = ""
                        For i_S = 0 To a_Txt.GetUpperBound(0) : dd_ = a_Txt(i_S).Trim()
                            If dd_.Length > 0 Then
                                i_Pos = dd_.IndexOf(" ")
                                If i_Pos > 0 Then
                                    s_Num = dd_.Substring(0, i_Pos)
                                    If IsNumeric(s_Num) Then
                                        ' A "0000" line opens a part: three F_Str calls derive the
                                        ' name s_PN, which is appended to ss_File to find the
                                        ' saved file. b_Err is set True as "equal so far"; any
                                        ' differing cell later resets it.
                                        If s_Num = "0000" Then
                                            F_Str(dd_, " ", s_Num) : F_Str(s_Num, " ", s_Num) : s_PN = F_Str(s_Num, " ", s_Num) : s_File = ss_File & s_PN : s_Txt = ""
                                            If File.Exists(s_File) Then
                                                s_Txt = File.ReadAllText(s_File, Encoding.Default())
                                                s_Txt = Del_All_(s_Txt) : s_Txt = s_Txt.Replace(";", "") : s_Txt = s_Txt.Replace(vbCrLf & "0", vbCrLf)
                                                s_Txt = s_Txt.Trim() & vbCrLf
                                                a_Str = Nothing : a_Txt_R = Nothing : Txt_Split(a_Txt_R, s_Txt, vbCrLf)
                                                For i_RR = 0 To a_Txt_R.GetUpperBound(0)
                                                    s_Txt = a_Txt_R(i_RR) : s_Txt = s_Txt.Trim()
                                                    If s_Txt.IndexOf(" ") > 0 Then
                                                        s_File_R = NN_(s_Txt)
                                                        If IsNumeric(s_File_R) Then
                                                            i_No = CInt(s_File_R)
                                                            ' Only saved lines numbered 1 up to one less than
                                                            ' the file's line count are kept. Later lookups use
                                                            ' a_Str(i_No - 1), so the saved rows are taken to be
                                                            ' numbered consecutively from 1 in file order.
                                                            If i_No > 0 And i_No < a_Txt_R.Length() Then
                                                                a_Txt_T = s_Txt.Split(" "c) : A_AddOO(a_Str, a_Txt_T)
                                                            End If
                                                        End If
                                                    End If
                                                Next i_RR
                                            Else
                                                ' A missing saved file marks the whole comparison as
                                                ' failed and stops reading this part.
                                                c_Err = True : Exit For
                                            End If
                                            b_Err = True
                                        ElseIf s_PN.Length > 0 Then
                                            ' Fields are compared from index 1 because index 0 is
                                            ' the row number. For example, new "3 10 20" against
                                            ' saved "3 10 25" leaves the row as {"3", "", "20 /
                                            ' 25"}.
                                            i_No = CInt(s_Num) : If i_No <= a_Str.Length() Then
                                                a_Txt_T = dd_.Split(" "c)
                                                For i_RR = 1 To a_Txt_T.GetUpperBound(0)
                                                    If a_Txt_T(i_RR) = a_Str(i_No - 1)(i_RR) Then
                                                        a_Str(i_No - 1)(i_RR) = ""
                                                    Else
                                                        a_Str(i_No - 1)(i_RR) = a_Txt_T(i_RR) & " / " & a_Str(i_No - 1)(i_RR) : b_Err = False
                                                    End If
                                                Next i_RR
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next i_S
                        If Not b_Err Then
                            AAdd_S(a_Equal_I, s_PN) : A_AddOO(a_Equal, a_Str)
                        End If
                    End If
                End If
            Next i_R
        Else
            c_Err = True
        End If
        ' a_Equal holds only parts that differed. If any exist, the dialog is shown and the
        ' function returns False; otherwise both fields are cleared.
        If Not IsNothing(a_Equal) Then
            b_Err = False : Stat_NotEqual.ShowDialog()
        Else
            a_Equal = Nothing : a_Equal_I = Nothing
        End If
        Is_Equal = b_Err And Not c_Err
    End Function
    ''' <summary>
    ''' Returns True when the data may be written: either the V_ABSENT check is off, no file
    ''' &lt;Cod&gt;.&lt;N_Char(1..99)&gt; exists under DAT_&lt;YYMM&gt;.&lt;FFF&gt;, or the user
    ''' confirms overwriting.
    ''' </summary>
    Private Function Is_Absent(ByVal s_Cod As String, ByVal s_FFF As String, ByVal s_YYMM As String, ByRef o_Node As TreeNode) As Boolean
        Dim c_Res As Boolean = False, s_Path As String, i_Step As Integer = 1
        If In_A_Cnf(STAT.g_A_CNF, "V_ABSENT", "STAT_WIN") Then
            s_Path = STAT.g_Dir_Dat & "\DAT_" & s_YYMM & "." & s_FFF
            If Directory.Exists(s_Path) Then
                ' The path prefix "...\Cod." built here is also passed to Is_Equal as ss_File,
                ' where the part name found in the new data completes the file name.
                s_Path = s_Path & "\" & s_Cod & "."
                For i_Step = 1 To 99
                    If File.Exists(s_Path & N_Char(i_Step)) Then
                        c_Res = True : Exit For
                    End If
                Next i_Step
            End If
            If c_Res Then
                ' Identical data keeps c_Res True, so the function returns False and the node is
                ' relabelled; differing data asks the user, and OK flips the result to True.
                If Is_Equal(o_Node.Text(), o_Node.Tag(), s_Path) Then
                    o_Node.Text() = "Данные идентичны существующим : " & o_Node.Text()
                Else
                    i_Step = MsgBox("Данные существуют !!!", MsgBoxStyle.OkCancel, "ПЕРЕЗАПИСАТЬ?")
                    If i_Step = vbOK Then c_Res = False
                End If
            End If
        End If
        Is_Absent = Not c_Res
    End Function
    ''' <summary>
    ''' Normalises one cell value into a numeric string: empty becomes "0", spaces and tabs are
    ''' removed, and "." becomes ",". For example, "1 234.5" becomes "1234,5".
    ''' </summary>
    Private Function XLS_DD(ss As String, i_RR As Integer, ByRef a_NotNum() As String, i_Str As Integer, i_Gr As Integer) As String
        Dim S As String = ss
        If ss.Length() = 0 Then ss = "0"
        ss = ss.Replace(" ", "") : ss = ss.Replace(vbTab, "") : ss = ss.Replace(".", ",")
        If Not Is_Digit(ss) Then
            ' A non-numeric value returns "0". It adds the section heading once, then a line with
            ' the 1-based row (i_Str + 1), the column as given, and the original unaltered text.
            ss = "РАЗДЕЛ " & CStr(i_RR) : If Array.IndexOf(a_NotNum, ss) = -1 Then A_AddS(a_NotNum, ss)
            A_AddS(a_NotNum, "строка " & CStr(i_Str + 1) & ", графа " & CStr(i_Gr) & " = " & S) : ss = "0"
        End If
        XLS_DD = ss
    End Function
    ''' <summary>
    ''' When archiving is enabled and the file exists, moves it to &lt;dir&gt;\ARCHIVE\&lt;first
    ''' four chars of the third "_" field&gt;\&lt;second field&gt; and renames it
    ''' &lt;first&gt;_&lt;second&gt;_&lt;four chars&gt;&lt;ext&gt;, using F_Str to split the name on
    ''' "_". Returns True on error, and marks the node text only after a successful move.
    ''' </summary>
    Public Function XLS_Archive(ByVal s_File As String, ByRef a_Cnf() As Object, ByRef o_Node As Windows.Forms.TreeNode) As Boolean
        Dim b_Err As Boolean = False, b_Arch As Boolean = False, s_Path As String, s_Dir As String
        Dim s_Ext As String, i_Pos As Integer, s_YYMM As String, s_Folder As String, s_FFFFF As String, s_Name As String
        If Check_Box.Checked() Then
            If File.Exists(s_File) Then
                s_Name = s_File
                i_Pos = s_Name.LastIndexOfAny("\/".ToCharArray) : s_Path = s_Name.Substring(0, i_Pos) : s_Dir = s_Name.Substring(0, i_Pos) : s_Name = s_Name.Substring(i_Pos + 1)
                i_Pos = s_Name.IndexOf("_") : s_FFFFF = "" : s_Folder = F_Str(s_Name, "_", s_FFFFF) : i_Pos = s_FFFFF.IndexOf("_") : s_Name = s_FFFFF
                s_YYMM = F_Str(s_Name, "_", s_FFFFF) : s_YYMM = s_YYMM.Trim() : s_FFFFF = Mid(s_FFFFF, 1, 4) : s_Path = s_Path & "\ARCHIVE\" & s_FFFFF & "\" & s_YYMM
                If Not Directory.Exists(s_Path) Then
                    Try
                        Directory.CreateDirectory(s_Path)
                    Catch ex As Exception
                        MsgBox("Ошибка при создании директория !!!", MsgBoxStyle.Critical, s_Path) : b_Err = True
                    End Try
                End If
                If Directory.Exists(s_Path) Then
                    s_Ext = s_File.Substring(s_File.LastIndexOf(".")) : s_Dir = s_Path & "\" & s_Folder & "_" & s_YYMM & "_" & s_FFFFF & s_Ext
                    Try
                        ' File.Move fails if the target already exists, so any earlier archived
                        ' copy is deleted first; File.Delete does nothing when the file is absent.
                        File.Delete(s_Dir)
                    Catch ex As Exception
                        MsgBox("Ошибка при удалении предшествующей версии файла в архиве !!!", MsgBoxStyle.Critical, s_Dir) : b_Err = True
                    End Try
                    If Not b_Err Then
                        Try
                            File.Move(s_File, s_Dir) : b_Arch = True
                        Catch ex As Exception
                            MsgBox("Ошибка при перемещении файл в архив !!!", MsgBoxStyle.Critical, s_File) : b_Err = True
                        End Try
                    End If
                End If
            End If
        End If
        If b_Arch Then o_Node.Text() = "перемещен в архив" & " - " & o_Node.Text()
        XLS_Archive = b_Err
    End Function
    ''' <summary>
    ''' Archives the file named in the selected node's Tag. On success the node turns green and the
    ''' button is disabled; on error it turns red. With archiving disabled, a warning is shown and
    ''' the button is disabled.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim c_Err As Boolean = False
        If Not IsNothing(Tree_View.SelectedNode) Then
            Dim s_File As String = Tree_View.SelectedNode.Tag()
            If File.Exists(s_File) And Check_Box.Checked Then
                c_Err = XLS_Archive(s_File, STAT.g_A_CNF, Tree_View.SelectedNode())
                ' In this single-line If, both statements after Else belong to the success case,
                ' so the button stays enabled after a failed archive.
                If c_Err Then Tree_View.SelectedNode.ForeColor() = Color.Red Else Tree_View.SelectedNode.ForeColor() = Color.Green : Button1.Enabled() = False
            ElseIf Not Check_Box.Checked Then
                MsgBox("Перенос в архив запрещен !!!", MsgBoxStyle.Critical, "ВНИМАНИЕ !!!") : Button1.Enabled() = False
            End If
        End If
    End Sub
End Class
