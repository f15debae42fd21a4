' Turns formula text with backslash-delimited references into a list of calc records, and moves
' report data between nested arrays and text files. In F_A_Calc_I each "\" starts a reference
' whose link, row and column are parsed by F_S_Link, F_Id_Str and F_Id_Gr. The last two advance
' the shared character position ByRef, so the scan resumes after the reference. Write_DD_All
' stores one file per region with a "!" header line and space-separated rows, a layout DD_Array
' reads back by keeping only lines that start with a digit. Name_Pok and Mod_Shap put row captions
' from form text files into displayed formula text, and the remaining helpers append to arrays,
' group codes and remap codes.
Imports System
Imports System.Text
Imports System.Windows.Forms
Imports System.IO
Imports Microsoft

Partial Module STAT_Calc
    ''' <summary>
    ''' Returns True when any reference fails, leaving aa(1) as the original string. On success
    ''' aa(1) becomes an Object array of records, one per reference plus a final record holding only
    ''' the trailing text.
    ''' </summary>
    Private Function F_A_Calc_I(ByRef a_Form() As Object, ByRef aa() As Object, ByRef a_Reg() As Object, ByRef a_Link() As Object) As Boolean
        Dim a_Add(STAT_Cod.i_DD_ELEMENT) As String
        Dim a_Calc() As Object = Nothing
        Dim b_Break_Out, b_Unit As Boolean
        Dim s_Char As Char
        Dim i_Len, i_Cod, i_Pos, i_Poz_Link As Integer
        Dim s_Left, s_Forma, s_Link, s_Gr, s_Reg, s_File As String
        s_Left = "" : s_Gr = "" : s_Reg = ""
        ' The parsers advance i_Cod ByRef, and a For counter changed inside the loop takes effect,
        ' so the next iteration continues just after the parsed reference instead of re-reading
        ' its characters.
        s_File = aa(1) : i_Len = Len(s_File) : For i_Cod = 1 To i_Len
            s_Char = Mid(s_File, i_Cod, 1)
            If s_Char = "\" Then
                ' b_Unit marks a reference in progress. It stays True only when parsing breaks
                ' out, which suppresses the trailing-text record after the loop.
                b_Unit = True : s_Reg = ""
                s_Link = F_S_Link(i_Cod, s_File, i_Pos)
                ' A missing or unknown link shows a message and aborts the whole parse.
                If s_Link = "" Then MsgBox("Не выделена ссылка на форму-раздел-дату -> " & s_File, MsgBoxStyle.Critical, "ОШИБКА !!!") : b_Break_Out = True : Exit For
                i_Poz_Link = A_LinkPoz(a_Link, s_Link)
                If i_Poz_Link = -1 Then MsgBox("Не действительна ссылка на форму-раздел-дату -> " & s_File, MsgBoxStyle.Critical, "ОШИБКА !!!") : b_Break_Out = True : Exit For
                s_Left = Mod_S_Left(s_Left)
                ' Row parse: with remainder "3\5+1" after the backslash, IndexOf gives 1, so the
                ' row is "3" and i_Cod moves 2 characters, past the closing backslash.
                s_Forma = F_Id_Str(a_Form, Mid(s_File, i_Cod + 1), s_File, i_Cod, a_Link(i_Poz_Link)) : If s_Forma = "" Then b_Break_Out = True : Exit For
                ' Column parse starts where the row parse stopped. For "5+1" it takes "5", stops
                ' at "+" and moves i_Cod by one, so it rests on the column's last character.
                s_Gr = F_Id_Gr(a_Form, Mid(s_File, i_Cod + 1), s_File, i_Cod, a_Link(i_Poz_Link)) : If s_Gr = "" Then b_Break_Out = True : Exit For
                ' At the end of the text there is nothing left for a region code and s_Reg stays
                ' empty; a result of "0" aborts the parse.
                If i_Cod < i_Len Then s_Reg = F_Cod_Reg(a_Reg, Mid(s_File, i_Cod + 1), s_File, i_Cod)
                If s_Reg = "0" Then b_Break_Out = True : Exit For
                ReDim a_Add(STAT_Cod.i_DD_ELEMENT) : Call Add_A_I(a_Add, a_Link, i_Poz_Link, i_Cod, s_File, s_Left, s_Reg, s_Forma, s_Gr)
                ' s_Left is cleared so the next record's text starts after this reference.
                Call STAT_Cod.A_AddOO(a_Calc, a_Add) : s_Left = "" : b_Unit = False
            Else
                s_Left = s_Left & s_Char
            End If
        Next
        ' Text after the last reference, possibly empty, becomes a record with only slot 0 set; a
        ' formula with no backslash yields just this one record.
        If Not b_Unit Then ReDim a_Add(STAT_Cod.i_DD_ELEMENT) : a_Add(0) = s_Left : Call STAT_Cod.A_AddOO(a_Calc, a_Add)
        If Not b_Break_Out Then aa(1) = a_Calc
        Return b_Break_Out
    End Function
    ''' <summary>
    ''' Reads the row identifier up to the next backslash in ss. The literal "I" is accepted without
    ''' a range check, and a number must lie in 1..a_SG(1) from F_A_SG for this link. ii advances
    ''' only on success; each failure shows a message and returns an empty string.
    ''' </summary>
    Private Function F_Id_Str(ByRef a_Form() As Object, ByVal ss As String, ByVal s_Info As String, ByRef ii As Integer, ByRef a_Link() As Object) As String
        Dim a_SG() As Integer = Nothing
        Dim i_Gr, i_End As Integer
        F_Id_Str = "" : i_End = ss.IndexOf("\") : If i_End = -1 Then MsgBox("Не выделен идентификатор строки -> " & s_Info, MsgBoxStyle.Critical, ss) : F_Id_Str = "" : Exit Function
        F_Id_Str = Left(ss, i_End).Trim()
        If F_Id_Str = "I" Then : ii = ii + i_End + 1
        ElseIf STAT_Cod.Is_Digit(F_Id_Str) Then
            i_Gr = F_Id_Str : Call F_A_SG(a_Link, a_Form, a_SG)
            If i_Gr > 0 And i_Gr <= a_SG(1) Then : ii = ii + i_End + 1
            Else : MsgBox("Недействительное значение идентификатора строки (" & F_Id_Str & ") : " & s_Info, MsgBoxStyle.Critical, " <= 0 или > " & a_SG(1)) : F_Id_Str = ""
            End If
        Else : MsgBox("Нечисловое значение значение идентификатора строки (" & F_Id_Str & ") : " & s_Info, MsgBoxStyle.Critical, ss) : F_Id_Str = ""
        End If
    End Function
    ''' <summary>
    ''' Returns the opposite comparison operator padded with single spaces, e.g. "&gt;=" gives "
    ''' &lt; ", and "#" is treated like "&lt;&gt;". An unlisted sign comes back trimmed but
    ''' otherwise unchanged.
    ''' </summary>
    Public Function Sign_(ByVal a_Sign() As String, ByVal s_Sign As String) As String
        s_Sign = s_Sign.Trim
        Select Case s_Sign
            Case "="
                s_Sign = "<>"
            Case ">"
                s_Sign = "<="
            Case "<"
                s_Sign = ">="
            Case "<>"
                s_Sign = "="
            Case "#"
                s_Sign = "="
            Case ">="
                s_Sign = "<"
            Case "<="
                s_Sign = ">"
        End Select : Return " " & s_Sign & " "
    End Function
    ''' <summary>
    ''' Writes a_DD, indexed as region, row, column, to one file per region named
    ''' &lt;s_Cod&gt;.&lt;region&gt; under g_Dir_Dat\DAT_&lt;s_YYMM&gt;.&lt;s_FFF&gt;. Returns True
    ''' on failure and False once every region file is written.
    ''' </summary>
    Private Function Write_DD_All(ByVal a_DD As Object(), ByVal s_FFF As String, ByVal s_YYMM As String, ByVal s_Cod As String) As Boolean
        Dim a_DD_Reg(), a_DD_Gr() As Object
        Dim i_Reg, i_Gr, i_Graf As Integer
        Dim s_Reg, s_Dat, s_File, s_DD_Reg, s_Dir As String
        Dim ex_1, ex_2, ex_3 As Exception
        Write_DD_All = False : For i_Reg = 0 To a_DD.GetUpperBound(0)
            ' s_Reg is built by N_Char from the 1-based region index and serves both in the header
            ' and as the file extension.
            a_DD_Reg = a_DD(i_Reg) : s_Reg = STAT_Cod.N_Char(i_Reg + 1)
            s_Dat = "! 0000 " & s_FFF & " " & s_Reg & " " & Left(s_YYMM, 2) & " " & Right(s_YYMM, 2) & " " & s_Cod & vbNewLine
            For i_Gr = 0 To a_DD_Reg.GetUpperBound(0)
                ' Each row line starts with its 1-based row number, then every column value
                ' preceded by one space, e.g. row index 0 with values 5 and 7 gives "1 5 7".
                a_DD_Gr = a_DD_Reg(i_Gr) : s_DD_Reg = i_Gr + 1
                For i_Graf = 0 To a_DD_Gr.GetUpperBound(0) : s_DD_Reg = s_DD_Reg & " " & a_DD_Gr(i_Graf) : Next
                s_Dat = s_Dat & s_DD_Reg & vbNewLine
            Next
            s_Dir = STAT.g_Dir_Dat & "\DAT_" & s_YYMM & "." & s_FFF
            If Not Directory.Exists(s_Dir) Then
                ' A failed directory creation or write stops the loop, so later regions are not
                ' attempted.
                Try : Directory.CreateDirectory(s_Dir)
                Catch ex_1 : MsgBox("Ошибка при создании директория !!!", MsgBoxStyle.Critical, s_Dir) : Write_DD_All = True : Exit For
                End Try
            End If
            s_File = s_Dir & "\" & s_Cod & "." & s_Reg
            Try : File.WriteAllText(s_File, s_Dat, System.Text.Encoding.Default)
            Catch ex_2 : MsgBox("Ошибка записи данных в файл !!!", MsgBoxStyle.Critical, s_File) : Write_DD_All = True : Exit For
            End Try
        Next
        ' On failure, deletes the <s_Cod>.<region> file for every region index, including files
        ' that existed before this call; a failed delete ends the function still returning True.
        If Write_DD_All Then
            For i_Reg = 0 To a_DD.GetUpperBound(0) : s_Reg = STAT_Cod.N_Char(i_Reg + 1)
                s_File = STAT.g_Dir_Dat & "\DAT_" & s_YYMM & "." & s_FFF & "\" & s_Cod & "." & s_Reg : If Not File.Exists(s_File) Then Continue For
                Try : File.Delete(s_File)
                Catch ex_3 : Exit Function
                End Try
            Next
        End If
    End Function
    ''' <summary>
    ''' Appends one row per region entry with i_Graf + 2 slots, slot 0 taking the entry's element 1
    ''' and slot 1 its element 0; e.g. i_Graf = 3 gives five slots. Returns False.
    ''' </summary>
    Private Function F_A_DD_I(ByRef a_DD() As Object, ByRef a_Reg() As Object, ByVal i_Graf As Integer) As Boolean
        Dim i_Reg As Integer : Dim a_Gr As Object()
        For i_Reg = 0 To a_Reg.GetUpperBound(0)
            a_Gr = Nothing : ReDim a_Gr(i_Graf + 1) : a_Gr(0) = a_Reg(i_Reg)(1) : a_Gr(1) = a_Reg(i_Reg)(0)
            Call STAT_Cod.A_AddOO(a_DD, a_Gr)
        Next
        F_A_DD_I = False
    End Function
    ''' <summary>
    ''' Grows the array by one with ReDim Preserve, which copies all elements on each call; a
    ''' Nothing array becomes a one-element array. Returns False through Nothing.
    ''' </summary>
    Public Function AAdd_D(ByRef aa() As Double, ByVal dd As Double) As Boolean
        If IsNothing(aa) = True Then ReDim aa(0) Else ReDim Preserve aa(aa.GetUpperBound(0) + 1)
        aa(aa.GetUpperBound(0)) = dd
        AAdd_D = Nothing
    End Function
    ''' <summary>
    ''' Flattens two levels: each element of a_DD_All is an array of rows, and the rows are appended
    ''' to a_DD in order, so those of element 0 come first.
    ''' </summary>
    Private Function F_A_DD_(ByRef a_DD_All() As Object, ByRef a_DD() As Object, ByVal i_Reg As Integer, ByVal i_Graf As Integer) As Boolean
        Dim i_Gr, i_Grz As Integer : Dim a_DD_Reg(), a_DD_Gr() As Object
        For i_Gr = 0 To a_DD_All.GetUpperBound(0) : a_DD_Reg = a_DD_All(i_Gr)
            For i_Grz = 0 To a_DD_Reg.GetUpperBound(0) : a_DD_Gr = a_DD_Reg(i_Grz) : Call STAT_Cod.A_AddOO(a_DD, a_DD_Gr) : Next
        Next
    End Function
    ''' <summary>
    ''' For list items containing "Форма", replaces each occurrence of the item text directly
    ''' followed by "&lt;" in s_Left. With the check box set the replacement is the caption from
    ''' Name_Pok, otherwise the item itself; an empty caption leaves s_Left unchanged.
    ''' </summary>
    Private Function Mod_Shap(ByRef a_Form() As Object, ByRef a_DD() As Object, ByRef s_Left As String) As Boolean
        Dim s_Form, s_Pokaz As String
        For i As Integer = 0 To STAT_Z.List_Box.Items.Count - 1 : s_Form = STAT_Z.List_Box.Items(i)
            If s_Form.IndexOf("Форма") >= 0 Then
                If STAT_Z.Check_Box.Checked Then : s_Pokaz = Name_Pok(a_Form, s_Form, a_DD) : Else : s_Pokaz = s_Form : End If
                If s_Pokaz.Length > 0 Then : s_Left = s_Left.Replace(s_Form & "<", s_Pokaz & "<") : End If
            End If
        Next
    End Function
    ''' <summary>
    ''' Finds a row caption in a form section's text file. The label is uppercased and cut by
    ''' successive STAT_Cod.F_Str calls at "ФОРМА ", "РАЗДЕЛ ", "СТР." and "ГР.", giving form code,
    ''' section, row number and the final remainder.
    ''' </summary>
    Private Function Name_Pok(ByRef a_Form() As Object, ByVal s_List As String, ByRef a_DD() As Object) As String
        Dim s_YYYY_MM, s_Forma_Ver_MM, s_File, s_Form, s_Razd, s_Gr, s_Max_YYMM, s_YYMM, s_Error As String
        Dim a_Pok_Form() As String = Nothing
        Dim a_Gr_Reg() As Object = Nothing
        Dim i_i, i_Max As Integer
        s_List = s_List.ToUpper : s_Form = STAT_Cod.F_Str(s_List, "ФОРМА ", s_List) : s_Forma_Ver_MM = STAT_Cod.F_Str(s_List, " ", s_List) : s_Form = STAT_Cod.F_Str(s_List, "РАЗДЕЛ ", s_List) : s_Razd = STAT_Cod.F_Str(s_List, " ", s_List) : s_Form = STAT_Cod.F_Str(s_List, "СТР.", s_List) : s_Gr = STAT_Cod.F_Str(s_List, " ", s_List) : s_Form = STAT_Cod.F_Str(s_List, "ГР.", s_List) : s_Max_YYMM = s_List
        ' Target period from the year and month boxes. The comparisons below are string
        ' comparisons, so periods must share this fixed-width layout.
        s_YYYY_MM = STAT_Cod.N_Char_(STAT.Text_YYYY.Text.Trim, 4) & STAT_Cod.N_Char(STAT.Text_MM.Text.Trim)
        For i_i = 0 To a_Form.GetUpperBound(0)
            If a_Form(i_i)(STAT_Cod.i_FORM_COD) = s_Forma_Ver_MM Then
                s_YYMM = a_Form(i_i)(STAT_Cod.i_FORM_BASE_PER) : If s_YYMM <= s_YYYY_MM Then STAT_Cod.AAdd_S(a_Pok_Form, s_YYMM)
            End If
        Next
        If IsNothing(a_Pok_Form) = True Then s_Form = "" : Return s_Form
        ' Every collected period is already no later than the target, so after sorting the loop
        ' takes the latest.
        Array.Sort(a_Pok_Form) : s_YYMM = "" : For i_i = a_Pok_Form.GetUpperBound(0) To 0 Step -1 : If a_Pok_Form(i_i) <= s_YYYY_MM Then s_YYMM = a_Pok_Form(i_i) : Exit For
        Next : If s_YYMM.Length = 0 Then s_Form = "" : Return s_Form
        ' For a six-character period P the path is g_Dir_Form\<first 4 of P>_<last 2 of
        ' P>.<code>\<code>_<last 4 of P>.<section>.TXT.
        s_File = STAT.g_Dir_Form & "\" & Left(s_YYMM, 4) & "_" & Right(s_YYMM, 2) & "." & s_Forma_Ver_MM & "\" & s_Forma_Ver_MM & "_" & Right(s_YYMM, 4) & "." & s_Razd & ".TXT"
        If File.Exists(s_File) Then : s_Form = File.ReadAllText(s_File, System.Text.Encoding.Default).Trim & vbNewLine : Else : Return s_Form : End If
        For i_i = 0 To a_Form.GetUpperBound(0)
            ' If several entries match, the RR table of the last one is used.
            If a_Form(i_i)(STAT_Cod.i_FORM_COD) = s_Forma_Ver_MM And s_YYMM = a_Form(i_i)(STAT_Cod.i_FORM_BASE_PER) Then : a_Gr_Reg = a_Form(i_i)(STAT_Cod.i_FORM_RR)
            End If
        Next
        ' i_Max is element 2 of the RR entry whose element 0 equals the section number and marks
        ' the line holding row 1; 0 or less returns the whole file text.
        For i_i = 0 To a_Gr_Reg.GetUpperBound(0) : If a_Gr_Reg(i_i)(0) = CInt(s_Razd) Then i_Max = a_Gr_Reg(i_i)(2)
        Next : If i_Max <= 0 Then Return s_Form
        a_Pok_Form = Nothing : STAT_Cod.Txt_Split(a_Pok_Form, s_Form, vbNewLine) : s_Form = ""
        ' The file must have more lines than i_Max, otherwise the result is empty.
        If a_Pok_Form.GetUpperBound(0) <= i_Max Then Return s_Form
        For i_i = i_Max To a_Pok_Form.GetUpperBound(0)
            If i_i - i_Max + 1 = CInt(s_Gr) Then : s_Form = a_Pok_Form(i_i) : s_Error = STAT_Cod.NN(s_Form, s_Form)
                If s_Error.Length = 0 Then : s_Form = a_Pok_Form(i_i) : Exit For
                Else : s_Form = (a_Pok_Form(CInt(s_Max_YYMM) - 1) + " " + s_Form.Trim).ToLower : Exit For
                End If
            End If
        Next
        Return s_Form
    End Function
    Private Function F_A_Txt(ByVal s_Txt As String)
        Dim a_Txt(0) As Object, b As Boolean : Do
            ' InStr is 1-based, so Left(s_Txt, i_Gr + 4) keeps the five-character tag whole and
            ' Mid from i_Gr + 5 resumes after it. b tells the first piece, which fills the
            ' preallocated slot 0, from later ones.
            Dim i_Gr As Long = InStr(s_Txt, "</td>") : If i_Gr = 0 Then : Exit Do : End If
            If UBound(a_Txt) = 0 Then
                ' Each chunk runs through "</td>". Text after the last tag is dropped, and with no
                ' tag at all the result is a single empty slot.
                If b Then : ReDim Preserve a_Txt(UBound(a_Txt) + 1) : a_Txt(UBound(a_Txt)) = Left(s_Txt, i_Gr + 4) : s_Txt = Mid(s_Txt, i_Gr + 5) : Else : a_Txt(0) = Left(s_Txt, i_Gr + 4) : s_Txt = Mid(s_Txt, i_Gr + 5) : b = True : End If
            Else : ReDim Preserve a_Txt(UBound(a_Txt) + 1) : a_Txt(UBound(a_Txt)) = Left(s_Txt, i_Gr + 4) : s_Txt = Mid(s_Txt, i_Gr + 5)
            End If
        Loop : Return a_Txt
    End Function
    ''' <summary>
    ''' Reads a file in the layout Write_DD_All writes and appends each line beginning with a digit,
    ''' split at single spaces, to a_DD, which skips the "!" header. An empty file shows a message
    ''' and leaves a_DD unchanged; the result is False either way.
    ''' </summary>
    Public Function DD_Array(ByRef a_DD() As Object, ByVal s_File As String) As Boolean
        Dim s_Str As String = File.ReadAllText(s_File).Trim : Dim a_Str() As String, a_Read() As String, i_Str As Integer
        If s_Str.Length = 0 Then : MsgBox("Разрушен файл данных !!!", MsgBoxStyle.Critical, s_File) : Exit Function : Else : s_Str = STAT_Cod.Del_All(s_Str) & vbNewLine : End If
        a_Str = Nothing : Call STAT_Cod.Txt_Split(a_Str, s_Str, vbNewLine)
        For i_Str = 0 To a_Str.GetUpperBound(0) : s_Str = a_Str(i_Str).Trim()
            If IsNumeric(s_Str.Substring(0, 1)) = True Then : a_Read = s_Str.Split(" ")
                Call STAT_Cod.A_AddOS(a_DD, a_Read)
            End If
        Next
    End Function
    ''' <summary>
    ''' Keeps [key, String()] pairs: ss is appended to the list under s_Inf, and a new pair is
    ''' created when a_Imp is Nothing or STAT_Cod.A_Scan returns -1 for the key. Duplicate ss values
    ''' are kept.
    ''' </summary>
    Private Function AADD_A_Imp(ByRef a_Imp() As Object, ByVal s_Inf As String, ByVal ss As String) As Boolean
        Dim a_One(1) As Object, a_Str() As String = Nothing : Dim i As Integer : a_One(0) = s_Inf
        If IsNothing(a_Imp) Then
            Call STAT_Cod.AAdd_S(a_Str, ss) : a_One(0) = s_Inf : a_One(1) = a_Str : Call STAT_Cod.A_AddOO(a_Imp, a_One)
        Else : i = STAT_Cod.A_Scan(a_Imp, s_Inf) : If i = -1 Then : Call STAT_Cod.AAdd_S(a_Str, ss) : a_One(0) = s_Inf : a_One(1) = a_Str : Call STAT_Cod.A_AddOO(a_Imp, a_One)
            Else : a_One = a_Imp(i) : a_Str = a_One(1) : Call STAT_Cod.AAdd_S(a_Str, ss) : a_One(1) = a_Str : a_Imp(i) = a_One
            End If
        End If
    End Function
    ''' <summary>
    ''' Maps s_Cod for form s_FFF. Each a_Perecod entry holds form codes in element 0 and a code
    ''' table in element 1; the first entry that lists s_FFF and contains s_Cod supplies element 1
    ''' of the matching row. No table, no match or an empty mapped value returns s_Cod.
    ''' </summary>
    Private Function Pere_Cod(ByVal a_Perecod() As Object, ByVal s_FFF As String, ByVal s_Cod As String) As String
        Pere_Cod = "" : If IsNothing(a_Perecod) Then : Return s_Cod : End If
        Dim a_NN() As String : Dim a_Cod() As Object : Dim i_Scan As Integer
        For i As Integer = 0 To a_Perecod.GetUpperBound(0) : a_Cod = a_Perecod(i)(1) : a_NN = a_Perecod(i)(0)
            i_Scan = STAT_Cod.A_ScanS(a_NN, s_FFF) : If i_Scan >= 0 Then : i_Scan = STAT_Cod.A_Scan(a_Cod, s_Cod)
                If i_Scan >= 0 Then : Pere_Cod = a_Cod(i_Scan)(1) : Exit For : End If
            End If
        Next : If Pere_Cod.Length = 0 Then : Pere_Cod = s_Cod : End If
    End Function
    ''' <summary>
    ''' Collects ss up to the first of + - * / ( ) \ = &lt; &gt;, trims it and requires a number in
    ''' 1..a_SG(2); unlike rows, "I" is rejected. ii advances by the characters consumed, spaces
    ''' included, or by the whole of ss when no operator follows.
    ''' </summary>
    Private Function F_Id_Gr(ByRef a_Form() As Object, ByVal ss As String, ByVal s_Info As String, ByRef ii As Integer, ByVal a_Link As Object) As String
        Dim a_SG() As Integer = Nothing : Dim s_Char As Char : Dim s_Razd_Gr_Z_ As String = "+-*/()\=<>" : Dim ii_Max, i_Gr, ii_z As Integer : ii_Max = ss.Length() : F_Id_Gr = ""
        For ii_z = 1 To ii_Max : s_Char = Mid(ss, ii_z, 1) : If s_Razd_Gr_Z_.IndexOf(s_Char) <> -1 Then : Exit For : Else : F_Id_Gr = F_Id_Gr & s_Char : End If : Next
        F_Id_Gr = F_Id_Gr.Trim() : If STAT_Cod.Is_Digit(F_Id_Gr) Then : i_Gr = F_Id_Gr : Call F_A_SG(a_Link, a_Form, a_SG)
            If i_Gr > 0 And i_Gr <= a_SG(2) Then : ii = ii + (ii_z - 1)
            Else : MsgBox("Недействительное значение идентификатора графы (" & F_Id_Gr & ") : " & s_Info, MsgBoxStyle.Critical, " <= 0 или > " & a_SG(2)) : F_Id_Gr = ""
            End If
        Else : MsgBox("Нечисловое значение значение идентификатора графы : " & ss, MsgBoxStyle.Critical, s_Info) : F_Id_Gr = ""
        End If
    End Function
    ''' <summary>
    ''' Removes only the first occurrence, e.g. "a+b+c" without "+" becomes "ab+c", and returns
    ''' whether it was found.
    ''' </summary>
    Public Function Del_SubStr(ByRef ss As String, ByVal s_Substr As String) As Boolean
        Dim i As Integer = InStr(ss, s_Substr) : If i = 0 Then : Return False : Else : ss = Left(ss, i - 1) & Mid(ss, i + Len(s_Substr)) : Return True : End If
    End Function
    ''' <summary>
    ''' a_Summ holds groups of [name, String() codes] pairs; the first pair whose codes contain
    ''' i_Cod gives the name. A code found nowhere returns its own text, and a Nothing a_Summ
    ''' returns an empty string.
    ''' </summary>
    Private Function F_Cod_Group(ByVal a_Summ() As Object, ByVal i_Cod As Integer) As String
        Dim a_Sum_() As Object, a_Cod_More() As Object, a_Coder() As String, b_Ok As Boolean
        F_Cod_Group = ""
        If Not IsNothing(a_Summ) Then
            For i As Integer = 0 To a_Summ.GetUpperBound(0) : a_Sum_ = a_Summ(i)
                For j As Integer = 0 To a_Sum_.GetUpperBound(0) : a_Cod_More = a_Sum_(j) : a_Coder = a_Cod_More(1)
                    ' Exit For leaves only the inner loop, so b_Ok is checked to leave the outer
                    ' one as well.
                    If STAT_Cod.A_ScanS(a_Coder, i_Cod) >= 0 Then : F_Cod_Group = a_Cod_More(0) : b_Ok = True : Exit For : End If
                Next : If b_Ok Then Exit For
            Next : If Not b_Ok Then F_Cod_Group = i_Cod
        End If
    End Function
End Module
