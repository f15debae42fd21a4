' Fills Office templates through late-bound COM calls, which Option Strict Off permits. A Word
' table gets one row per record, and formulas are evaluated through a shared Excel instance. An
' Excel header block is repeated into year columns, and range records are dispatched to per-type
' handlers. Template rows and header rows are found by a first cell whose text is the marker
' "1\1\0". Helpers return True on failure, and o_Excel_Quit closes the workbooks by saving them or
' by quitting Excel, depending on that flag.
Option Strict Off
Option Explicit On

Imports System.IO

Partial Module STAT_Calc

    ''' <summary>
    ''' Copies the document via Copy_DOC and opens it in a visible Word instance. It expands the
    ''' marker row of the first table into one row per element of a_DD and then saves. Word is left
    ''' running unless the copy failed. Returns True when Copy_DOC failed or when the last row
    ''' fetched could not be read.
    ''' </summary>
    Private Function Write1_To_DOC(ByVal s_File As String, ByVal a_DD() As Object) As Boolean
        '-----------------------------------------------------------------------------------------
        Dim a() As Object
        Dim b_Err As Boolean = False
        Dim i, j_1, j_2 As Int32
        Dim o_Word, o_Doc, o_Tables, o_Tabl, o_Rows, oRange, o_Cells, o_Cell As Object
        Dim s, s_N, s_R As String


        s = "" : s_N = "" : s_R = ""
        '-----------------------------------------------------------------------------------------
        a = a_DD(0)
        j_1 = a_DD.GetUpperBound(0) + 1
        j_2 = a.Length - 1

        o_Word = Nothing
        o_Doc = Nothing
        oRange = Nothing
        o_Cells = Nothing
        o_Cell = Nothing
        o_Tables = Nothing
        o_Tabl = Nothing
        o_Rows = Nothing


        o_Word = CreateObject("Word.Application")
        b_Err = Copy_DOC(s_File)

        ' A failed copy closes Word at once and opens nothing, so o_Doc stays Nothing and the save
        ' at M0 is skipped.
        If b_Err = True Then o_Word.Quit()
        If b_Err = False Then
            o_Word.Visible = True
            o_Doc = o_Word.Documents.Open(s_File)


            ' With no table there is nothing to fill, but jumping to M0 still saves the opened
            ' document.
            If o_Doc.Tables.Count = 0 Then
                MsgBox("Документ не содержит таблицу !!!", MsgBoxStyle.Critical)
                GoTo M0
            End If


            Call F_Otch_Per(o_Doc)

            o_Tables = o_Doc.Tables
            o_Tabl = o_Tables(1)

            '-------------------------------------------------------------------------------------------------------------------------------
            For i = 1 To o_Tabl.Rows.Count

                b_Err = False
                Try
                    ' A row that cannot be fetched sets b_Err and is passed over instead of ending
                    ' the loop.
                    o_Rows = o_Tabl.Rows(i)
                Catch ex As Exception
                    b_Err = True
                End Try


                If b_Err = False Then
                    o_Cells = o_Rows.Cells(1)
                    s_N = o_Cells.Range.Text


                    If s_N.Length >= 5 Then
                        ' Only the first five characters are compared, so the marker cell may hold
                        ' more text after "1\1\0".
                        If (s_N.Substring(0, 5) = "1\1\0") Then
                            'первая строка на вставку

                            If b_Err = True Then
                                Exit For
                            End If

                            o_Rows.Select()
                            oRange = o_Doc.Windows(1).Selection
                            ' The template row goes to the clipboard once, so every later Paste
                            ' inserts this unfilled copy.
                            oRange.Copy()

                            Dim for_i As Int32
                            ' Each pass fills the selected row with record for_i, pastes a fresh
                            ' template copy below it and selects that copy. With three records and
                            ' the template in row 4, rows 4, 5 and 6 are filled and the copy in
                            ' row 7 is left selected. i advances with each pass, so the outer loop
                            ' does not revisit the filled rows.
                            For for_i = 0 To a_DD.GetUpperBound(0) Step 1
                                '-----------------------------------------------------------------------------------
                                Call F__Replace(oRange, a_DD, for_i)
                                oRange.MoveDown(Unit:=5, Count:=1)
                                oRange.Paste()
                                '-----------------------------------------------------------------------------------
                                i += 1
                                o_Rows = o_Tabl.Rows(i)
                                o_Rows.Select()
                            Next


                            ' Removes the last, unfilled template copy that the final pass left
                            ' selected.
                            oRange.Cut()
                        End If
                    End If
                End If
            Next

        End If

' Saving happens on every path that opened the document, including the no-table jump.
M0:     If (IsNothing(o_Doc) = False) Then o_Doc.Save()

        Write1_To_DOC = b_Err
        '-----------------------------------------------------------------------------------------
    End Function

    '=========================================================================================================================================================================
    ' Вычисление значения s_Formul                          
    '=========================================================================================================================================================================
    Public Function DD_ScriptControlEval(ByVal s_Formul As String) As String

        Dim l_Err As Boolean
        Dim s_Err As String = "-"
        Dim s_Formul_0 As String
        Dim s_Err_Else As String = "***"
        Dim c_Eval As Object = Nothing

        '---------------------------------------------------------------------------------------
        'Запомнить оригинал формулы
        s_Formul_0 = s_Formul
        ' Dots become commas so that V_IF and Is_Del_Null see a comma form. Before evaluation all
        ' commas become dots, so a comma in the original formula also reaches Excel as a dot.
        s_Formul = s_Formul.Replace(".", ",")

        ' The result defaults to "-". A V_IF hit or an empty formula returns it unchanged, and an
        ' Is_Del_Null hit returns "***".
        l_Err = V_IF(s_Formul)
        If l_Err Then GoTo M1

        If Is_Del_Null(s_Formul) = True Then
            s_Err = s_Err_Else
            GoTo M1
        End If

        If s_Formul.Length <= 0 Then
            GoTo M1
        End If

        s_Formul = s_Formul.Replace(",", ".")
        ' Evaluation goes through the shared STAT.g_Excel instance, which therefore has to exist
        ' before this is called.
        c_Eval = STAT.g_Excel.Evaluate(s_Formul)

        ' Three result codes count as failures: the first becomes "***", and the other two show
        ' the formula and set l_Err. Either way the function returns "-", because "***" is
        ' filtered out below by its leading "*".
        If (c_Eval = "-2146826281") Or (c_Eval = "-2146826273") Or (c_Eval = "-2146826265") Then
            If (c_Eval = "-2146826281") Then
                c_Eval = "***"
            Else
                MsgBox(s_Formul, MsgBoxStyle.Critical, "Ошибка вычисления !!!")
                l_Err = True
                c_Eval = "???"
            End If
        End If

        If (l_Err = False) Then
            If (Left(c_Eval, 1) <> "*") Then
                s_Err = c_Eval
            End If
        End If
M1:
        DD_ScriptControlEval = s_Err
    End Function
    '=========================================================================================================================================================================

    Private Function Shap_Multy(ByVal s_File_Pasp As String, ByVal s_Multy As String, ByRef o_Excel As Object, ByRef o_Book As Object, ByRef o_Sheet As Object) As Boolean
        '------------
        Dim li, Col_Propis As Int32
        Dim i_Y As String
        Dim b_Err As Boolean = False
        Dim i_Col, i, n, k, c_Col As Int32
        Dim o_Sheet_Pasp, o_Call_2, o_Range As Object
        Dim s, s_N, s_R As String
        '-------------
        i_Y = STAT.Text_YYYY.Text
        '----------------
        o_Sheet_Pasp = Nothing
        o_Call_2 = Nothing
        o_Range = Nothing
        '------------------------------------------ Пасп. Формы: строки
        i_Col = 0
        ' Only this file's existence is checked, and its name is the passport name with its last
        ' four characters replaced, so "FORM.DOC" becomes "FORM.XLS". The rows themselves are read
        ' from the used range of o_Sheet.
        s_File_Pasp = s_File_Pasp.Substring(0, s_File_Pasp.Length - 4) + ".XLS"
        o_Sheet_Pasp = o_Sheet.UsedRange

        If File.Exists(s_File_Pasp) = True Then
            For i = 1 To o_Sheet_Pasp.rows.count
                Try
                    s = o_Sheet_Pasp.rows(i).cells(1).text
                    ' The marker row sets i_Col. n then walks right and stops at the last cell of
                    ' the leading run that contains a backslash.
                    If s = "1\1\0" Then
                        i_Col = i
                        For n = 1 To o_Sheet_Pasp.columns.count
                            s = o_Sheet_Pasp.rows(i).cells(n).text
                            If s.IndexOf("\") = -1 Then
                                n = n - 1
                                Exit For
                            End If
                        Next
                        Exit For
                    End If
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Critical, "ОШИБКА !!!")
                End Try
            Next
        End If
        '---------------------------------------------
        If (i_Col > 0) Then
            ' Example: a marker in row 3 with backslashes in columns 1 to 5 gives n = 5, c_Col =
            ' 3, and the source block B1:D3.
            c_Col = n - 2
            s_R = Chr(64 + n - 1) + i_Col.ToString

            o_Call_2 = o_Sheet.Range("B1", s_R)
            Col_Propis = NN_Back_(s_Multy)

            ' Only MULTY_X is handled. The year goes into the first cell, and blocks 2 to
            ' Col_Propis are copies placed side by side.
            If (s_Multy = "MULTY_X") Then   '----------------------------

                o_Call_2.rows(1).cells(1).value = i_Y
                For k = 2 To Col_Propis
                    'Номер столбца концовки MULTY_
                    s_N = Chr(66 + (k - 1) * c_Col) + "1"
                    'Сведения за прошл период (МЕСЯЦ АККУМУЛЯЦИЯ)
                    s_R = Chr(65 + (k) * c_Col) + i_Col.ToString
                    ' With c_Col = 3 and k = 2 the target is E1:G3. Its marker cells are
                    ' renumbered 1\1\4 to 1\1\6, and its first cell gets the year minus one, so
                    ' each block to the right is one year earlier.
                    o_Range = o_Sheet.Range(s_N, s_R)
                    o_Call_2.Copy(o_Range)

                    For li = 1 To c_Col
                        o_Range.rows(i_Col).cells(li).value = "1\1\" + ((k - 1) * c_Col + li).ToString
                    Next
                    o_Range.rows(1).cells(1).value = CInt(i_Y) - k + 1

                Next

            End If
        End If
        '==========
        Shap_Multy = b_Err
    End Function

    ''' <summary>
    ''' Ends an Excel session. On error Excel is quit without saving; otherwise the book is saved
    ''' and, when b_LINK_Xls is set, closed. o_BookShif is closed in either case, with failures
    ''' ignored. Returns the incoming flag, turned True if saving or closing throws.
    ''' </summary>
    Private Function o_Excel_Quit(ByVal b_Err As Boolean, ByVal b_LINK_Xls As Boolean, ByVal o_Excel As Object, ByVal o_BOOK As Object, ByVal o_Shif As Object, ByVal o_BookShif As Object) As Boolean
        If (b_Err = True) Then
            '-----
            Try
                o_Excel.Quit()
                o_Excel = Nothing
            Catch ex As Exception
            End Try
            '----
        Else
            '++++++
            Try
                o_BOOK.Save()
                If b_LINK_Xls = True Then
                    o_BOOK.close()
                End If
            Catch ex As Exception
                b_Err = True
            End Try
            '++++++
        End If
        '++++++
        If (IsNothing(o_BookShif) = False) Then
            o_Shif = Nothing
            Try
                o_BookShif.Close()
            Catch ex As Exception
            End Try
        End If
        '++++++
        o_Excel_Quit = b_Err
    End Function


    ''' <summary>
    ''' Runs each record in a_Rang: item 3 picks the handler, and items 0 and 1 plus the string
    ''' array in item 2 are passed on. Types 0 and 1 share DD_Rang_, and other type values are
    ''' ignored. Every record runs even after a failure, the flags are ORed, and a Nothing list
    ''' returns False.
    ''' </summary>
    Private Function DD_Rang(ByRef a_DD As Object(), ByRef a_Rang As Object(), ByVal i_Graf As Int32, ByVal s_Type As String) As Boolean
        'i_Graf- участвует в Рисунке
        '-------------------------------------------------------------------
        Dim a1() As String = Nothing
        Dim b_Err As Boolean
        Dim i_Type As Int32 = Nothing
        Dim i As Int32
        '-------------------------------------------------------------------
        If (IsNothing(a_Rang) = False) Then
            For i = 0 To a_Rang.GetUpperBound(0) Step 1
                a1 = a_Rang(i)(2)
                i_Type = a_Rang(i)(3)
                Select Case i_Type
                    Case 0
                        'Выборка из ГРАФИКА и вставка из ГРАФИКА 
                        'Допускается 2-е измерение text : <1\1> <1\1>
                        b_Err = DD_Rang_(a_DD, a_Rang(i)(0), a_Rang(i)(1), i_Type, a1, s_Type) Or b_Err
                        '----------
                    Case 1
                        'Выборка из <ИТОГОВОЙ ЧАСТИ> и вставка в <ГРАФИКЕ>
                        b_Err = DD_Rang_(a_DD, a_Rang(i)(0), a_Rang(i)(1), i_Type, a1, s_Type) Or b_Err
                        '----------
                    Case 2
                        'Спр. PASP_GROUP
                        b_Err = DD_Rang_2(a_DD, a_Rang(i)(0), a_Rang(i)(1), i_Type, a1, s_Type) Or b_Err
                        '----------
                    Case 3
                        'Форма 1.1
                        b_Err = DD_Rang_3(a_DD, a_Rang(i)(0), a_Rang(i)(1), i_Type, a1, s_Type) Or b_Err
                        '----------
                    Case 4
                        'MonY1
                        b_Err = DD_Rang_4(a_DD, a_Rang(i)(0), a_Rang(i)(1), i_Type, a1, s_Type) Or b_Err
                        '----------
                End Select
            Next
        End If
        '========
        DD_Rang = b_Err
    End Function

End Module
