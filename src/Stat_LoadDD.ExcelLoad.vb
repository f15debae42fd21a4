' Loads a statistical report from an Excel workbook and checks it against the form catalogue
' before it is stored. XLS_Load opens the workbook through a late-bound Excel object, reads the
' respondent code, form code and period from the file name, and hands them to XLS_Load_. XLS_Load_
' finds the form's base period, converts the sheets into section matrices and passes them to
' XLS_V_DD. XLS_V_DD compares each section's row and column counts and identifiers with the
' catalogue, stores the data, then lets XLS_V_Log run each section's LOG control file and set one
' pass flag per section for the final write. Log_A_Txt and Add_Log_Add assemble and vet the text
' blocks of logical relations, and XLS_A_DDI turns a list of cell references into cell values in
' place.
Partial Public Class Stat_LoadDD
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Replaces each cell reference in a_DD by the cell's content, passed through XLS_DD with the
    ''' section row i_RR, the a_NotNum list, NN and a 1-based column number; a_DD is overwritten in
    ''' place, so on return it holds values, not references. With b_New the first reference is the
    ''' row identifier: its converted value is appended to a_Id instead, and the loop starts at
    ''' index 1. The b_Value member chooses between a cell's raw value and its displayed text.
    ''' Returns True when a reference cannot be read.
    ''' </summary>
    Private Function XLS_A_DDI(ByVal o_Sheet As Object _
                                 , ByRef a_DD As String() _
                                 , ByVal b_New As Boolean _
                                 , ByRef a_Id() As String _
                                 , ByVal i_RR As Integer _
                                 , ByRef a_NotNum() As String _
                                 , ByVal a_DD_I() As Object _
                                 ) _
                                 As Boolean

        Dim s_Val As String
        Dim s_Ref As String
        Dim i_ColExcel As Integer
        Dim i_Attr As Integer
        Dim i_Chek As Integer
        Dim A_Value As Object = Nothing
        Dim NN As Integer
        Dim Return_Err As Boolean

        ' NN is the number of entries in a_DD_I, or 1 when none is given; a_DD_I is used for
        ' nothing else here.
        If IsNothing(a_DD_I) Then
            NN = 1
        Else
            NN = a_DD_I.Length
        End If

        If b_New Then
            s_Val = ""
            s_Ref = a_DD(0)
            Try
                If b_Value = True Then
                    ' If(value, 0) turns an empty cell into 0 before ToString, the same rule the
                    ' loop below applies through A_Value.
                    s_Val = If(o_Sheet.Range(s_Ref).value(), 0).ToString
                Else
                    s_Val = o_Sheet.Range(s_Ref).Text
                End If
            Catch ex As Exception
                MsgBox("Недопустимое значение ссылки на ячейку !!!", MsgBoxStyle.Critical, s_Ref)
                Return_Err = True
            End Try
            ' i_ColExcel is still 0 here, so the identifier is converted as column 1.
            s_Val = XLS_DD(s_Val.Trim, i_RR, a_NotNum, NN, i_ColExcel + 1)
            STAT_Cod.AAdd_S(a_Id, s_Val)
            ' The loop then starts at index 1, and a_DD(0) keeps its reference text; without b_New
            ' i_Attr stays 0 and every entry is read.
            i_Attr = 1
        End If

        If Not Return_Err Then
            For i_ColExcel = i_Attr To a_DD.GetUpperBound(0)
                s_Val = ""
                s_Ref = a_DD(i_ColExcel)
                'дабы не запутаться - начало проверки
                Try
                    If b_Value = True Then
                        A_Value = o_Sheet.Range(s_Ref).value()
                        If IsNothing(A_Value) Then
                            A_Value = 0
                        End If
                        s_Val = A_Value.ToString
                    Else
                        s_Val = o_Sheet.Range(s_Ref).Text
                    End If

                Catch ex As Exception
                    MsgBox("Недопустимое значение ссылки на ячейку !!!", MsgBoxStyle.Critical, s_Ref)
                    Return_Err = True
                    ' Entries after the failing one keep their references, while earlier ones
                    ' already hold values.
                    Exit For
                End Try
                ' The column number is the array index plus one, so with b_New the cells after the
                ' identifier become columns 2, 3 and so on.
                s_Val = XLS_DD(s_Val.Trim, i_RR, a_NotNum, NN, i_ColExcel + 1)
                a_DD(i_ColExcel) = s_Val
            Next
        End If

        Return Return_Err
    End Function
    ''' <summary>
    ''' Builds the list of logical-control blocks for form s_FFF from s_File and checks their
    ''' headers. It first loads the form's data layout from the first *.s_RR file in the
    ''' DAT_&lt;s_YYMM&gt;.&lt;s_FFF&gt; folder and applies the companion ZERO and PLUS files if
    ''' present. It then reads s_File, appends its "+" supplement, and splits the text into blocks
    ''' at blank lines. Returns True at the first malformed block; a_Txt then holds the blocks as
    ''' split.
    ''' </summary>
    Public Function Log_A_Txt(ByRef a_Txt() As String _
                                , ByVal s_File As String _
                                , ByVal s_FFF As String _
                                , ByVal s_RR As String _
                                , ByVal s_YYMM As String _
                                ) _
                                As Boolean

        ' With s_YYMM "2403" and s_FFF "F1" the folder is <DAT dir>\DAT_2403.F1.
        Dim s_Form_Path As String = F_Dir(STAT.g_A_CNF, "DAT") +
                                    "\DAT_" + s_YYMM + "." + s_FFF
        Dim Return_Err As Boolean = False
        Dim b_All_Plus As Boolean = False
        Dim b_All_Zero As Boolean = False
        Dim i_Str As Integer
        Dim i_Simb As Char

        Dim i_Val_X As Integer
        Dim i, j As Integer
        Dim s_File_Form As String
        Dim s_FileExp As String
        Dim A_FileXLS() As String = Nothing
        Dim a_DD() As Object = Nothing
        Dim a_DD_() As Object = Nothing
        Dim s_file_Plus As String
        Dim s_file_zero As String
        Dim s_Temp As String

        ' The companion names replace the last three characters of s_File, so "F1.LOG" gives
        ' "F1.ZERO" and "F1.PLUS"; with an extension of another length the cut falls elsewhere in
        ' the name.
        s_file_zero = s_File.Substring(0, s_File.Length - 3) + "ZERO"
        s_file_Plus = s_File.Substring(0, s_File.Length - 3) + "PLUS"
        A_FileXLS = IO.Directory.GetFiles(s_Form_Path, "*." + s_RR)
        ' Only the first match is used, and at least one must exist, because element 0 is read
        ' unconditionally.
        s_File_Form = A_FileXLS(0)
        ' The file name without its folder is cut at "." by F_Str, and the resulting name is
        ' passed to Txt_F_DD.
        s_FileExp = s_File_Form.Substring(s_File_Form.LastIndexOfAny("\/".ToCharArray) + 1)
        s_Temp = ""
        s_FileExp = F_Str(s_FileExp, ".", s_Temp)
        Return_Err = Txt_F_DD(s_File_Form, a_DD, s_FileExp, s_FFF, s_YYMM)

        ' Unwraps one array level: a_DD becomes the first element of what Txt_F_DD filled, and the
        ' ZERO and PLUS steps receive this layout.
        a_DD = CType(a_DD(0), Object())

        i_Val_X = a_DD.Length
        a_DD_ = CType(a_DD(0), Object())
        i_Str = a_DD_.Length


        ' The ZERO and PLUS files are used twice: Add_Log_Zero and Add_Log_PLUS run here, before
        ' the text is read, and Add_Log_Zero_ and Add_Log_PLUS_ run at the end, only once every
        ' block has passed.
        If IO.File.Exists(s_file_zero) Then
            b_All_Zero = All_Zero(s_file_zero)
            Add_Log_Zero(b_All_Zero, A_FileXLS, a_Txt, a_DD)
        End If
        If IO.File.Exists(s_file_Plus) Then
            b_All_Plus = All_PLUS(s_file_Plus)
            Add_Log_PLUS(b_All_Plus, A_FileXLS, a_Txt, a_DD)
        End If
        ' The text is uppercased before Add_Log_Add, which uppercases its supplement the same way,
        ' so all blocks share one case.
        s_Temp = IO.File.ReadAllText(s_File, System.Text.Encoding.Default).ToUpper
        Add_Log_Add(s_File, s_Temp)
        ' The text ends with one more newline before Txt_Split cuts it at every pair of
        ' consecutive newlines.
        s_Temp = Del_All_(s_Temp) + ControlChars.NewLine
        Txt_Split(a_Txt, s_Temp, ControlChars.NewLine + ControlChars.NewLine)
        If IsNothing(a_Txt) Then
            MsgBox("Не выделены блоки логических соотношений !!!", MsgBoxStyle.Critical, s_File)
        Else
            ' Empty blocks are skipped, and blocks starting with "//" pass without the colon
            ' check. A non-empty block of one or two characters always fails, being too short to
            ' hold a description.
            For i = 0 To a_Txt.GetUpperBound(0)
                s_Temp = a_Txt(i).Trim

                If s_Temp.Length > 0 Then
                    If s_Temp.Length > 2 Then
                        If Not s_Temp.Substring(0, 2) = "//" Then
                            ' A block fails when it has no colon, its colon is first or it lies
                            ' past index 7. "A12: ..." passes, with the colon at index 3.
                            If s_Temp.IndexOf(":") < 1 Or s_Temp.IndexOf(":") > 7 Then
                                MsgBox("В блоке логического контроля отсутствует описание проверки !!!", MsgBoxStyle.Critical, s_Temp)
                                Return_Err = True
                                Exit For
                            End If
                        End If
                    Else
                        MsgBox("В блоке логического контроля отсутствует описание проверки !!!", MsgBoxStyle.Critical, s_Temp)
                        Return_Err = True
                        Exit For
                    End If
                End If
            Next
            ' The second ZERO and PLUS pass runs only when every block header is valid.
            If Not Return_Err Then
                If IO.File.Exists(s_file_zero) Then
                    Add_Log_Zero_(s_file_zero, a_Txt, a_DD)
                End If
                If IO.File.Exists(s_file_Plus) Then
                    Add_Log_PLUS_(s_file_Plus, a_Txt, a_DD)
                End If
            End If
        End If


        Return Return_Err
    End Function
    ''' <summary>
    ''' Appends an optional supplement of extra relations to s_Txt: the file named like s_File plus
    ''' "+", looked for beside s_File and then in the folder one level up. For "C:\A\B\F1.LOG" the
    ''' candidates are "C:\A\B\F1.LOG+" and "C:\A\F1.LOG+". The supplement is uppercased and joined
    ''' after a blank line, so it splits off as its own block; when neither file exists s_Txt is
    ''' unchanged. The result is always False.
    ''' </summary>
    Private Function Add_Log_Add(ByVal s_File As String, ByRef s_Txt As String) As Boolean
        Dim Return_Err As Boolean = False
        Dim s_FileP As String
        Dim s_Temp As String
        Dim s_File_Form As String


        s_FileP = s_File + "+"
        s_Temp = s_FileP.Substring(s_FileP.LastIndexOfAny("\/".ToCharArray) + 1)

        s_File_Form = s_FileP.Substring(0, s_FileP.LastIndexOfAny("\/".ToCharArray))
        s_File_Form = s_File_Form.Substring(0, s_File_Form.LastIndexOfAny("\/".ToCharArray) + 1) + s_Temp
        ' When both files exist, only the one beside s_File is read.
        If IO.File.Exists(s_File_Form) Or IO.File.Exists(s_FileP) Then
            If IO.File.Exists(s_FileP) Then
                s_Temp = IO.File.ReadAllText(s_FileP, System.Text.Encoding.Default).ToUpper
            Else
                s_Temp = IO.File.ReadAllText(s_File_Form, System.Text.Encoding.Default).ToUpper
            End If

            s_Txt = s_Txt + ControlChars.NewLine + ControlChars.NewLine + s_Temp
        End If

        Return Return_Err
    End Function
    ''' <summary>
    ''' Only for a result text starting with "///" does it evaluate both sides with Script_Eval and
    ''' append "left sign right" to aaa, with the sign given by STAT_Calc.Sign_ from a_Sign and
    ''' s_Sign. Any other text adds nothing and returns False. s_Txt must be at least three
    ''' characters long, because Substring(0, 3) is taken unconditionally. An error on the left side
    ''' skips the right side, and after any error nothing is appended.
    ''' </summary>
    Public Function Add_Res(ByRef aaa() As String, ByVal a_Sign() As String, ByVal s_Txt As String, ByVal s_Left As String, ByVal s_Sign As String, ByVal s_Right As String) As Boolean
        Dim Return_Err As Boolean
        If s_Txt.Substring(0, 3) = "///" Then
            Return_Err = Script_Eval(s_Left, s_Left)
            If Not Return_Err Then
                Return_Err = Script_Eval(s_Right, s_Right)
                If Not Return_Err Then
                    Dim s_Temp As String = s_Left + STAT_Calc.Sign_(a_Sign, s_Sign) + s_Right
                    A_AddS(aaa, s_Temp)
                End If
            End If
        End If
        Return Return_Err
    End Function
    ''' <summary>
    ''' Opens the workbook s_File in the Excel instance o_Excel, hidden, and loads it through
    ''' XLS_Load_, closing the active workbook afterwards. Returns True when the file is missing,
    ''' cannot be opened or fails to load. The file name carries the load's keys in pieces separated
    ''' by "_": the respondent code, the form code, then a part whose first four characters are the
    ''' period YYMM.
    ''' </summary>
    Public Function XLS_Load(ByVal s_Mail_Adr As String, ByVal s_File As String _
                                , ByRef a_Form() As Object _
                                , ByRef a_Cnf() As Object _
                                , ByRef o_Excel As Object _
                                , ByVal s_File_SLOG As String _
                                ) As Boolean
        Dim Return_Err As Boolean
        Dim s_File_Path As String = s_File
        If IO.File.Exists(s_File) Then

            o_Excel.visible = False
            Try
                o_Excel.Workbooks.Open(s_File)
            Catch ex As Exception
                MsgBox("Ошибка при открытии рабочей книги EXCEL !!!", MsgBoxStyle.Critical, s_File)
                Return_Err = True
            End Try

            If Not Return_Err Then
                Dim i_Ud_ As Integer

                i_Ud_ = s_File_Path.LastIndexOfAny("\/".ToCharArray)
                ' As F_Str is used here, "C:\IN\007_F1_2403.xls" gives the name "007_F1_2403.xls",
                ' the code "7", the form "F1" and the period "2403".
                s_File_Path = s_File_Path.Substring(i_Ud_ + 1)

                i_Ud_ = s_File_Path.IndexOf("_")
                Dim s_Temp As String = ""
                Dim s_Val As String = F_Str(s_File_Path, "_", s_Temp)
                ' Val reads the leading number, so leading zeros drop out ("007" gives "7"), and a
                ' piece with no leading digits gives "0".
                s_Val = CStr(Val(s_Val))

                i_Ud_ = s_Temp.IndexOf("_")
                s_File_Path = s_Temp
                Dim s_FormFormat As String = F_Str(s_File_Path, "_", s_Temp)
                s_FormFormat = s_FormFormat.Trim
                s_Temp = Mid(s_Temp, 1, 4)

                Return_Err = XLS_Load_(s_Mail_Adr, a_Form, a_Cnf, o_Excel, s_Val, s_FormFormat, s_Temp, s_File_SLOG)

                ' Closes whichever workbook is active, after a successful load and after a failed
                ' one.
                o_Excel.ActiveWorkbook.Close()
            End If
        Else
            MsgBox("Файл не найден !!!", MsgBoxStyle.Critical, s_File)
            Return True
        End If


        Return Return_Err
    End Function
    '******
    'ВАЖНО
    Private Function XLS_Load_(ByVal s_Mail_Adr As String _
                                , ByRef a_Form() As Object _
                                , ByRef a_Cnf() As Object _
                                , ByRef o_Excel As Object _
                                , ByVal s_Cod As String _
                                , ByVal s_FFF As String _
                                , ByVal s_YYMM As String _
                                , ByVal s_File_SLOG As String _
                                ) _
                                As Boolean

        ' Runs the load as a chain in which each step runs only if the previous one succeeded. It
        ' finds the catalogued base period, lists and converts the conversion files, reads the
        ' sheets into section matrices and optionally runs F__A_Dec on each sheet. It then
        ' validates and stores the sections in XLS_V_DD and finishes with XLS_Write_DD. The first
        ' failing step decides the result, and a period with no catalogued base period returns
        ' True at once.
        Dim Return_Err As Boolean
        Dim s_Temp, s_Form_Path As String
        Dim i_Found As Integer
        Dim s_BasePer As String = ""
        Dim aFiles() As String = Nothing
        Dim a_TXX As Object() = Nothing
        Dim a_DD_() As Object = Nothing
        Dim a_DD_N() As Object = Nothing
        Dim i_Val_X As Integer
        Dim b_Found As Boolean
        Dim s_DATE As String
        ' The century comes from comparing s_YYMM as a string with "50": "9812" gives "1998" and
        ' "2403" gives "2024". Any s_YYMM that starts with "50" and is longer than two characters
        ' also counts as 19xx.
        Dim YY_MM_known As String = CStr(IIf(s_YYMM > "50", "19" + s_YYMM.Substring(0, 2), "20" + s_YYMM.Substring(0, 2)))

        ' The characters of s_YYMM from index 2 on are passed as the month.
        b_Found = Found_BasePer(a_Form, YY_MM_known, s_YYMM.Substring(2), s_FFF, s_BasePer)
        If b_Found Then
            s_Form_Path = F_Dir(a_Cnf, "FORM")
            ' bb_True, returned here, is passed on as the format flag of F_A_Cnv and XLS_F_DD and
            ' as b_New of XLS_V_DD.
            Dim bb_True As Boolean = F_A_FilesCnv(aFiles, s_Form_Path, a_Cnf, s_FFF, s_BasePer)

            ' With no conversion files nothing is loaded, and the load counts as failed (F_A_FilesCnv
            ' has said why).
            If aFiles.Length > 0 Then
                Return_Err = F_A_Cnv(aFiles, a_TXX, bb_True)
                If Not Return_Err Then
                    Return_Err = XLS_V_Lists(a_TXX, o_Excel)

                    If Not Return_Err Then

                        Dim a_Sheet() As Object = Nothing
                        ' a_Sheet receives the section matrices, and a_DD_ and a_DD_N receive the
                        ' row and column identifiers; XLS_V_DD gets them as a_DD, a_Id_Str and
                        ' a_Id_Gr.
                        Return_Err = XLS_F_DD(a_DD_, a_DD_N, a_TXX, o_Excel, a_Sheet, bb_True)

                        If Not Return_Err Then
                            Dim b_Err() As Boolean = Nothing
                            If In_A_Cnf(STAT.g_A_CNF, "V_DEC", "STAT_WIN") Then
                                Dim ia As Integer
                                For ia = 0 To a_Sheet.GetUpperBound(0)

                                    Dim a_Val_XLS_() As Object = Nothing
                                    ' Sections are numbered from 1 for F__A_Dec, and the
                                    ' a_Val_XLS_ it fills is not used afterwards.
                                    F__A_Dec(CType(a_Sheet(ia), Object()), a_Val_XLS_, ia + 1, s_FFF, s_BasePer)
                                Next
                            End If

                            ' b_Err is sized and filled by XLS_V_DD, one flag per section, and is
                            ' then read by XLS_Write_DD; XLS_V_Log may leave it Nothing.
                            Return_Err = XLS_V_DD(s_Mail_Adr, a_Cnf, a_Form, a_Sheet,
                                                   s_FFF, s_BasePer, s_Cod, s_YYMM,
                                                   b_Err, bb_True, a_DD_, a_DD_N, s_File_SLOG)
                            If Not Return_Err Then
                                ' The year and month are the first two and last two characters of
                                ' s_YYMM, so "2403" gives "24" and "03".
                                Return_Err = XLS_Write_DD(a_Cnf, a_Sheet, s_Cod, s_FFF,
                                                           s_YYMM.Substring(0, 2), s_YYMM.Substring(s_YYMM.Length - 2, 2), b_Err)
                            End If
                        End If
                    End If
                End If

            Else
                Return_Err = True
            End If
        Else
            MsgBox("Форма не каталогизирована для данного отчетного периода !!!", MsgBoxStyle.Critical, s_FFF)
            Return True
        End If
        Return Return_Err
    End Function
    ''' <summary>
    ''' Checks each loaded section a_DD(j) against catalogue entry j of the form row whose code and
    ''' base period match. The checks run in order: the section is present, its number equals j + 1,
    ''' its first row's column count and its row count match the catalogue, and with b_New the row
    ''' and column identifiers match one by one. The first failure shows a message, stops the loop
    ''' and prevents storing. When all checks pass, the sections are written, XLS_V_Log fills
    ''' a_True, and the interim data files are deleted.
    ''' </summary>
    Public Function XLS_V_DD(ByVal s_Mail_Adr As String _
                                , ByRef a_Cnf() As Object _
                                , ByRef a_Form() As Object _
                                , ByRef a_DD() As Object _
                                , ByVal s_FFF As String _
                                , ByVal s_BasePer As String _
                                , ByVal s_Cod As String _
                                , ByVal s_YYMM As String _
                                , ByRef a_True() As Boolean _
                                , ByVal b_New As Boolean _
                                , ByRef a_Id_Str() As Object _
                                , ByRef a_Id_Gr() As Object _
                                , ByVal s_File_SLOG As String _
                                ) _
    As Boolean
        Dim A_DD_Str_Check() As String
        Dim A_DD_Gr_Check() As String
        Dim Err_True As Boolean
        Dim A_Temp As String
        Dim s_Str As String
        Dim a_Id() As Object = Nothing
        Dim s_Temp As String = ""

        For ll = 0 To a_Form.GetUpperBound(0)
            ' a_Id takes the catalogue's section list; entry j holds the section number at 0, the
            ' row identifiers at 1 and the column identifiers at 2.
            If a_Form(ll)(STAT.i_FORM_COD) = s_FFF And a_Form(ll)(STAT.i_FORM_BASE_PER) = s_BasePer Then
                a_Id = a_Form(ll)(STAT.i_FORM_RR)
                Exit For
            End If
        Next
        For j = 0 To a_Id.GetUpperBound(0)
            Dim Dd_NUMR As String = a_Id(j)(0)
            ' Having more catalogued sections than loaded ones is fatal; loaded sections beyond
            ' the catalogue are not checked by this loop.
            If j > a_DD.GetUpperBound(0) Then MsgBox("Неполный состав матриц данных !!!", MsgBoxStyle.Critical, "Должно быть - " + CStr(a_Id.GetUpperBound(0) + 1)) : Err_True = True : Exit For
            If IsNumeric(Dd_NUMR) Then
                ' Only numeric section numbers are checked for order, so section "3" in position 2
                ' fails, reported as 3 instead of 2.
                If CInt(Dd_NUMR) <> j + 1 Then MsgBox("Нарушен порядок загрузки разделов !!!", MsgBoxStyle.Critical, Dd_NUMR + " вместо " + CStr(j + 1)) : Err_True = True
            End If
            ' An identifier mismatch in the previous section sets Err_True without Exit For, so
            ' the loop also stops here on the next pass.
            If Err_True Then Exit For

            Dim a_DDv() As Object = CType(a_DD(j), Object())

            Dim a_DD_Gr() As Object = CType(a_DDv(0), Object())
            A_DD_Str_Check = a_Id(j)(1)
            A_DD_Gr_Check = a_Id(j)(2)
            ' In the new format too a section holds the catalogued rows: XLS_F_DD keeps the
            ' identifier row and column apart, in a_Id_Gr and a_Id_Str.
            Dim b_Str As Integer = A_DD_Str_Check.GetUpperBound(0)
            Dim b_Gr As Integer = A_DD_Gr_Check.GetUpperBound(0)
            ' The column count is taken from the first row only, and when both counts differ only
            ' the column message is shown.
            If Not (a_DD_Gr.GetUpperBound(0) = b_Gr) Or Not (a_DDv.GetUpperBound(0) = b_Str) Then
                If a_DD_Gr.GetUpperBound(0) <> b_Gr Then
                    MsgBox("Количество граф не совпадает с допустимым значением !!!", MsgBoxStyle.Critical, "Раздел " + Dd_NUMR + " формы " + s_FFF + " ( граф должно быть - " + CStr(b_Gr + 1) + " )")
                Else
                    MsgBox("Количество строк не совпадает с допустимым значением !!!", MsgBoxStyle.Critical, "Раздел " + Dd_NUMR + " формы " + s_FFF + " ( строк должно быть - " + CStr(b_Str + 1) + " )")
                End If
                Err_True = True
                Exit For
            Else
                If Not Err_True And b_New Then
                    ' CType returns the same array, so the pairs written below also change
                    ' a_Id_Str(j) for the caller.
                    Dim A_DD_Str_Check_() As String = CType(a_Id_Str(j), String())
                    If A_DD_Str_Check.GetUpperBound(0) = A_DD_Str_Check_.GetUpperBound(0) Then
                        For i = 0 To A_DD_Str_Check.GetUpperBound(0)

                            A_Temp = A_DD_Str_Check(i)
                            s_Str = A_DD_Str_Check_(i)
                            If Not A_Temp = s_Str Then Err_True = True
                            ' Each entry becomes "catalogued - loaded" for the message: with
                            ' catalogue rows {"1", "2"} and loaded rows {"1", "3"}, the list shows
                            ' "1 - 1" and "2 - 3".
                            A_DD_Str_Check_(i) = A_Temp + " - " + s_Str
                        Next
                        If Err_True Then
                            A_Temp = ControlChars.NewLine
                            For k = 0 To A_DD_Str_Check_.GetUpperBound(0)
                                A_Temp = A_Temp + ControlChars.NewLine + A_DD_Str_Check_(k)
                            Next
                            MsgBox("Идентификаторы строк не соответствуют каталогизированному значению !!!" & A_Temp, MsgBoxStyle.Critical, "Раздел " + Dd_NUMR)
                        Else
                            Dim A_DD_Gr_Check_() As String = CType(a_Id_Gr(j), String())
                            ' The loaded column list has one extra leading element that is never
                            ' compared, so its upper bound must exceed the catalogue's by one: 4
                            ' catalogued columns need 5 loaded entries, with indexes 1 to 4
                            ' matched against catalogue indexes 0 to 3.
                            If A_DD_Gr_Check.GetUpperBound(0) <> A_DD_Gr_Check_.GetUpperBound(0) - 1 Then
                                MsgBox("Число граф конвертируемой матрицы не равно каталогизированному значению !!!" + vbCrLf + vbCrLf +
                                       " граф - " + CStr(A_DD_Gr_Check_.GetUpperBound(0)) +
                                       vbCrLf + "должно быть  - " + CStr(A_DD_Gr_Check.GetUpperBound(0) + 1), MsgBoxStyle.Critical, "Раздел " + Dd_NUMR)
                                Err_True = True
                                Exit For
                            Else

                                For i = 0 To A_DD_Gr_Check.GetUpperBound(0)
                                    A_Temp = A_DD_Gr_Check(i)
                                    s_Str = A_DD_Gr_Check_(i + 1)
                                    If Not A_Temp = s_Str Then Err_True = True
                                    A_DD_Gr_Check_(i + 1) = A_Temp + " - " + s_Str
                                Next
                                If Err_True Then
                                    A_Temp = ControlChars.NewLine
                                    ' Starts at 1 so that the uncompared leading element stays out
                                    ' of the message.
                                    For k = 1 To A_DD_Gr_Check_.GetUpperBound(0)
                                        A_Temp = A_Temp + ControlChars.NewLine + A_DD_Gr_Check_(k)
                                    Next
                                    MsgBox("Идентификаторы граф не соответствуют каталогизированному значению !!!" & A_Temp, MsgBoxStyle.Critical, "Раздел " + Dd_NUMR)
                                End If
                            End If
                        End If
                    Else
                        MsgBox("Число строк конвертируемой матрицы не равно каталогизированному значению !!!" + vbCrLf + vbCrLf +
                               "строк  - " + CStr(A_DD_Str_Check_.GetUpperBound(0) + 1) +
                               vbCrLf + "должно быть  - " + CStr(A_DD_Str_Check.GetUpperBound(0) + 1), MsgBoxStyle.Critical, "Раздел " + Dd_NUMR)
                        Err_True = True
                        Exit For
                    End If
                End If
            End If
        Next


        ' Data are stored only when all sections passed (the replaced data go to ARCHIVE). a_True
        ' then gets one flag per loaded section, as XLS_Write_DD reads it.
        If Not Err_True Then Err_True = Write_DD_All(a_DD, s_FFF, s_YYMM, s_Cod)
        If Not Err_True Then
            ' ReDim sets every section's flag to False, and the flag stays False for any section
            ' without a matching LOG file.
            ReDim a_True(a_DD.GetUpperBound(0))
            ' An empty s_DIR_Vib makes XLS_V_Log look for LOG files in the catalogue folder of the
            ' base period.
            Err_True = XLS_V_Log(s_Mail_Adr, a_Cnf, a_Form, a_DD, s_FFF,
                                 s_BasePer, s_Cod, s_YYMM, s_File_SLOG, a_True, s_Temp)
            ' Write_DD_All's interim files go, so that XLS_Write_DD does not archive them.
            If Not Err_True Then For i_D As Integer = 0 To a_DD.GetUpperBound(0) : IO.File.Delete(STAT.g_Dir_Dat & "\DAT_" & s_YYMM & "." & s_FFF & "\" & s_Cod & "." & N_Char(i_D + 1)) : Next
        End If
        Return Err_True

    End Function
    ''' <summary>
    ''' Runs the logical-control LOG files of form s_FFF for base period s_BasePer over the sections
    ''' in a_DD. Each matching file goes to XLS_V_Log_ with its section number. A section with
    ''' findings gets False in a_True, and its findings are collected under "Раздел n"; a section
    ''' without findings gets True. At the end, Log_View shows the collected lines and a_NotNum if
    ''' either is present. The first failing XLS_V_Log_ call stops the scan.
    ''' </summary>
    Public Function XLS_V_Log(ByVal s_Mail_Adr As String _
                                , ByRef a_Cnf() As Object _
                                , ByRef a_Form() As Object _
                                , ByRef a_DD() As Object _
                                , ByVal s_FFF As String _
                                , ByVal s_BasePer As String _
                                , ByVal s_Cod As String _
                                , ByVal s_YYMM As String _
                                , ByVal s_File_SLOG As String _
                                , ByRef a_True() As Boolean _
                                , ByVal s_DIR_Vib As String _
                                ) _
                                As Boolean
        Dim Err_True As Boolean
        Dim i As Integer
        Dim s_Form_Path As String = F_Dir(a_Cnf, "FORM")
        ' For s_BasePer "202401" and s_FFF "F1" the folder is <FORM dir>\2024_01.F1; any non-empty
        ' s_DIR_Vib switches to the current directory instead.
        If s_DIR_Vib.Length = 0 Then
            s_Form_Path = s_Form_Path + "\" + s_BasePer.Substring(0, 4) + "_" +
                          s_BasePer.Substring(s_BasePer.Length - 2, 2) + "." + s_FFF
        Else
            s_Form_Path = IO.Directory.GetCurrentDirectory()
        End If


        Dim aFiles() As String = IO.Directory.GetFiles(s_Form_Path, s_FFF + "*.LOG")
        If aFiles.Length > 0 Then

            Dim A_LOG_LINE() As Object = Nothing
            ' Sorting by full path runs sections in text order, so a ".10.LOG" file comes before a
            ' ".2.LOG" file.
            Array.Sort(aFiles)


            Dim s_Frm_Txt As String = Me.Text
            Dim s_VV_Txt As String = STAT_VV.Text

            For i = 0 To aFiles.GetUpperBound(0)
                Dim s_Val As String = aFiles(i)
                ' A file is used only when its name has the shape <form>_<period>.<section>.LOG.
                ' For base period "202401", "F1_2401.3.LOG" runs section 3 of form F1. A non-digit
                ' section, a section above the section count, another form or another period is
                ' passed over without a message.
                Dim s_Dig As String = s_Val.Substring(0, s_Val.Length - 4)

                Dim x As Integer
                Dim i_Val As Integer
                x = s_Dig.LastIndexOf(".")
                If x > 0 Then


                    s_Dig = s_Dig.Substring(x + 1)
                    If s_Dig.Length > 0 And Is_Digit(s_Dig) Then
                        i_Val = CInt(s_Dig)
                        If i_Val <= a_DD.GetUpperBound(0) + 1 Then
                            x = s_Val.LastIndexOfAny("\/".ToCharArray)
                            If x > 0 Then
                                s_Dig = s_Val.Substring(x + 1)
                                Dim A_Val_ As String = Nothing
                                If s_Dig.IndexOf("_") > 0 Then
                                    Dim s_Frm As String = F_Str(s_Dig, "_", A_Val_)
                                    If s_Frm = s_FFF Then
                                        If A_Val_.IndexOf(".") > 0 Then
                                            s_Frm = F_Str(A_Val_, ".", A_Val_)
                                            If s_Frm = s_BasePer.Substring(2) Then

                                                Dim a_New() As Object = Nothing
                                                ' The form caption and STAT_VV show the running
                                                ' section, and both are restored after the loop,
                                                ' including when it stops on an error.
                                                Me.Text = "Раздел " + CStr(i_Val)
                                                STAT_VV.Text = Me.Text

                                                Err_True = XLS_V_Log_(A_LOG_LINE, a_New, i_Val, s_Val, a_Cnf, a_Form, a_DD, s_FFF, s_BasePer, s_Cod, s_YYMM, s_File_SLOG)
                                                If Err_True Then Exit For
                                                ' a_New non-Nothing means XLS_V_Log_ reported
                                                ' findings for this section.
                                                If Not a_New Is Nothing Then
                                                    a_True(i_Val - 1) = False
                                                    Dim a_LOG(1) As Object
                                                    a_LOG(0) = "Раздел " + CStr(i_Val)
                                                    a_LOG(1) = a_New
                                                    A_AddOO(A_LOG_LINE, a_LOG)
                                                Else
                                                    a_True(i_Val - 1) = True
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            Me.Text = s_Frm_Txt
            STAT_VV.Text = s_VV_Txt


            If Not IsNothing(A_LOG_LINE) Or Not IsNothing(a_NotNum) Then
                ' When A_Scan finds the warning text among the collected lines, a_True is cleared
                ' altogether, so no per-section flags reach the write step.
                If A_Scan(A_LOG_LINE, "ВНИМАНИЕ !!!") >= 0 Then a_True = Nothing
                Err_True = Log_View(s_Mail_Adr, A_LOG_LINE, a_NotNum, s_Cod, s_FFF, s_YYMM, STAT.g_A_Reg, s_File_SLOG)
            Else
                If In_A_Cnf(STAT.g_A_CNF, "MAIL_OUT", "STAT_WIN") Then
                    If Not IsNothing(s_Mail_Adr) Then
                        If s_Mail_Adr.Length > 0 Then
                        End If
                    End If
                End If

            End If
        End If
        Return Err_True
    End Function



End Class
