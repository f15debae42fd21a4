' Helpers for the STAT form. They count section data, write per-group passport files with HTM or
' Excel output, and copy the data directories into a time-stamped archive. They also turn a
' double-clicked section node into its form, section and period values, and append strings to an
' object array. Most functions report failure by returning True (or setting a ByRef flag to True)
' after showing a message box. DDD_Archive reads the form's year, month, progress bar and caption,
' and it must call F_Dir_ARCHIVE before it calls STAT_VV.F_Dir_ARCH_I for each directory.
Partial Module STAT_Cod

    ''' <summary>
    ''' Sums, over all sections, the row count of element (1) times one less than the length of its
    ''' first row. The work is late-bound on Object, so each section must be indexable this way.
    ''' </summary>
    Public Function F_I_Max(ByVal a_DD() As Object) As Integer

        Dim i_D As Integer

        F_I_Max = 0

        For i_D = 0 To a_DD.GetUpperBound(0)

            ' If a section has no data, the function shows a message and returns the total of the
            ' earlier sections only, not zero.
            If IsNothing(a_DD(i_D)(1)) Then
                MsgBox("Разрушены данные !!!", MsgBoxStyle.Critical, "РАЗДЕЛ " & CStr(i_D + 1))
                Exit Function
            End If

            ' For example, 10 rows whose first row has 5 entries add 10 * 4 = 40.
            F_I_Max = F_I_Max + a_DD(i_D)(1).Length * (a_DD(i_D)(1)(0).Length - 1)

        Next

    End Function
    ''' <summary>
    ''' Returns True on failure. It uses a sibling .XLS file through Excel automation when one
    ''' exists, otherwise the .HTM text, and writes one passport plus output per group.
    ''' </summary>
    Private Function Gen_HTM_XLS(ByVal s_File As String _
                                , ByVal aa() As String _
                                , ByVal s_Dir As String _
                                , ByVal s_File_HTM As String _
                                , ByVal s_Pasp As String _
                                , ByVal i_Str As Integer, ByVal i_Gr As Integer) As Boolean

        Dim b_Err As Boolean = False
        Dim b_HTM As Boolean = False
        Dim b_XLS As Boolean = False

        Dim oo_XXX As Object

        Dim s_File_XLS As String
        Dim s_File_PSP As String

        Dim sHTM As String = ""
        Dim s_PSP As String = ""
        Dim sGr As String = ""

        ' The last four characters are swapped for ".XLS", so "C:\T\F1.HTM" gives "C:\T\F1.XLS".
        s_File_XLS = s_File_HTM.Substring(0, s_File_HTM.Length - 4) & ".XLS"

        oo_XXX = Nothing

        ' XLS wins when both files exist. If neither exists, the function fails with no message.
        If IO.File.Exists(s_File_XLS) Then
            'Excel
            Try
                oo_XXX = CreateObject("Excel.Application")
                b_XLS = True
            Catch ex As Exception
                b_Err = True
            End Try

        ElseIf IO.File.Exists(s_File_HTM) Then
            'HTM
            Try
                sHTM = IO.File.ReadAllText(s_File_HTM, System.Text.Encoding.Default)
                b_HTM = True
            Catch ex As Exception
                b_Err = True
                MsgBox(s_File_HTM, MsgBoxStyle.Critical, ex.Message)
            End Try

        Else
            b_Err = True
        End If

        If Not b_Err Then
            Dim i_D As Integer
            ' Handles i_Str groups starting at index i_Gr of aa. Indices past the end of aa are
            ' skipped silently.
            For i_D = 0 To i_Str - 1
                If i_Gr + i_D <= aa.GetUpperBound(0) Then
                    sGr = aa(i_Gr + i_D)

                    ' The "\?\" placeholder gets the 1-based group ordinal, so the second group
                    ' yields "\2\".
                    s_PSP = s_Pasp.Replace("\?\", "\" & CStr(i_D + 1) & "\")

                    V_Old_Period(s_PSP, STAT.g_A_Form)

                    s_File_PSP = s_Dir & "\" & sGr & ".PSP"

                    Try
                        IO.File.WriteAllText(s_File_PSP, s_PSP, System.Text.Encoding.Default)
                    Catch ex As Exception
                        b_Err = True
                        MsgBox(s_File_PSP, MsgBoxStyle.Critical, ex.Message)
                        Exit For
                    End Try

                    If Not b_Err Then
                        ' On the HTM path, success moves to the next group and any failure stops
                        ' the loop. On the XLS path, sHTM stays empty and the Excel object is
                        ' passed instead.
                        If b_HTM Then
                            b_Err = Gen_HTM(s_Dir, sGr, sHTM)
                            If Not b_Err Then
                                Continue For
                            End If
                            Exit For
                        End If
                        b_Err = Gen_XLS(s_File, oo_XXX, s_Dir, sGr, sHTM)
                        If b_Err Then
                            Exit For
                        End If
                    End If
                End If
            Next
        End If

        ' b_XLS is set only after CreateObject succeeded, so only a created Excel reference is
        ' dropped here.
        If b_XLS Then
            oo_XXX = Nothing
        End If

        Return b_Err
    End Function
    ''' <summary>
    ''' Takes the first DIR_ARCH configuration value, falling back to s_Dir\_ARCHIVE, and creates
    ''' that directory if needed. b_Err is only ever set to True, so callers must pass False. The
    ''' path is returned even when creation fails.
    ''' </summary>
    Public Function F_Dir_ARCHIVE(ByVal s_Dir As String, ByRef b_Err As Boolean) As String

        Dim a_DA() As String = Nothing
        Dim s_Dir_ARQ As String

        Parameter_A_Cnf(STAT.g_A_CNF, a_DA, "DIR_ARCH")

        If IsNothing(a_DA) Then
            s_Dir_ARQ = s_Dir & "\_ARCHIVE"
        Else
            s_Dir_ARQ = a_DA(0)
        End If

        If Not IO.Directory.Exists(s_Dir_ARQ) Then
            Try
                IO.Directory.CreateDirectory(s_Dir_ARQ)
            Catch ex As Exception
                b_Err = True
                MsgBox(ex.Message & vbCrLf & vbCrLf & s_Dir_ARQ, MsgBoxStyle.Critical, "Ошибка при создании директория !!!")
            End Try
        End If

        Return s_Dir_ARQ
    End Function
    ''' <summary>
    ''' Returns True on failure. The return value doubles as the error flag passed ByRef to the
    ''' directory helpers.
    ''' </summary>
    Public Function DDD_Archive(ByVal a_Dir() As String) As Boolean

        DDD_Archive = False

        Dim i_D As Integer
        Dim i_F As Integer

        Dim s_YYYYMM As String = STAT.Text_YYYY.Text & N_Char(CInt(STAT.Text_MM.Text))

        Dim s_Dir_ARQI As String = ""
        Dim sDir As String = ""

        Dim sCap As String = STAT.Text
        Dim sTitle As String = CStr(Now())

        Dim a_Dir_F() As String = Nothing

        ' Colons are not allowed in Windows file names, and this timestamp becomes part of the
        ' archive folder and the final message caption.
        sTitle = sTitle.Replace(":", "_")

        STAT.Progress_Bar.Minimum = 0
        STAT.Progress_Bar.Maximum = a_Dir.Length

        Dim s_Dir_DAT As String = STAT.g_Dir_Dat

        ' An early exit here leaves the caption unchanged and the progress bar at zero.
        Dim s_Dir_ARQ As String = F_Dir_ARCHIVE(s_Dir_DAT, DDD_Archive)
        If DDD_Archive Then Exit Function

        ' Drops the first two characters of the year, so year 2024 gives "24" followed by the
        ' month text.
        s_YYYYMM = s_YYYYMM.Substring(2)

        For i_D = 0 To a_Dir.Length - 1
            STAT.Progress_Bar.Value = i_D

            sDir = a_Dir(i_D)

            ' The last three characters of each source directory path become the extension of its
            ' archive folder name.
            Dim sExt As String = sDir.Substring(sDir.Length - 3)

            s_Dir_ARQI = STAT_VV.F_Dir_ARCH_I(s_Dir_ARQ, "DAT_" & s_YYYYMM & "." & sExt, sTitle, DDD_Archive)
            If DDD_Archive Then Exit For

            STAT.Text = sDir

            a_Dir_F = IO.Directory.GetFiles(sDir, "*.??")

            If a_Dir_F.Length > 0 Then

                ' Sorting fixes the copy order regardless of file system enumeration.
                Array.Sort(a_Dir_F)

                For i_F = 0 To a_Dir_F.Length - 1

                    Dim sFileO As String = a_Dir_F(i_F)
                    Dim sFileA As String = s_Dir_ARQI & "\" & sFileO.Substring(sFileO.LastIndexOfAny("\/".ToCharArray) + 1)

                    Try
                        ' Existing archive copies are overwritten.
                        IO.File.Copy(sFileO, sFileA, True)
                    Catch ex As Exception
                        DDD_Archive = True
                        MsgBox(ex.Message & vbCrLf & vbCrLf & sFileO, MsgBoxStyle.Critical, "Ошибка при копировании файла !!!")
                    End Try

                    ' The first copy failure stops this loop. The outer loop then exits at its
                    ' next error check, because the flag stays True.
                    If DDD_Archive Then
                        Exit For
                    End If
                Next
            End If
        Next

        ' The progress bar and caption are restored whatever happened; the completion message
        ' appears only on success.
        STAT.Progress_Bar.Value = 0

        STAT.Text = sCap
        If Not DDD_Archive Then MsgBox("Архивация завершена !!!", MsgBoxStyle.OkOnly, sTitle)

    End Function
    ''' <summary>
    ''' Returns True on failure. The node must be a "РАЗДЕЛ n" section under a period node, which is
    ''' itself under a form node (STAT_FFF by code), or under a form node under a period node (by date).
    ''' </summary>
    Public Function TreeViewNodeMouseDoubleClick(ByVal oo_Node As TreeNode _
                                               , ByRef s_FFF As String _
                                               , ByRef s_RR As String _
                                               , ByRef s_YYYYMM As String) As Boolean

        Dim sTag As String = ""
        Dim s_RR_P As String = ""

        Dim sRR As String = ""
        Dim s_YYYYMM_P As String = ""
        Dim sYYYYMM As String = ""

        Dim oo_RR As TreeNode = Nothing
        Dim oo_YYYYMM As TreeNode = Nothing

        With oo_Node

            sTag = CStr(.Tag)
            If IsNothing(sTag) Then
                TreeViewNodeMouseDoubleClick = True
                Exit Function
            End If

            sTag = sTag.ToUpper

            If sTag.IndexOf("РАЗДЕЛ") = 0 Then

                ' F_Str is given the tag and a space. The text it returns through s_RR_P is
                ' converted to an integer and formatted by N_Char as the section code.
                s_RR = CStr(F_Str(sTag, " ", s_RR_P))
                s_RR = N_Char(CInt(s_RR_P))

                sRR = .Text

                oo_RR = .Parent
                If Not IsNothing(oo_RR) Then

                    s_YYYYMM_P = CStr(oo_RR.Tag)
                    sYYYYMM = oo_RR.Text
                    oo_YYYYMM = oo_RR.Parent

                    If Not IsNothing(oo_YYYYMM) Then

                        ' In the by-code layout the grandparent is the form node; a numeric parent
                        ' tag marks that layout and is itself the period.
                        s_FFF = oo_YYYYMM.Text
                        ' By date the parent is the form node and the grandparent the period node.
                        If Not IsNumeric(s_YYYYMM_P) Then s_FFF = oo_RR.Text : s_YYYYMM_P = CStr(oo_YYYYMM.Tag)
                        ' s_RR_P is reused as scratch here; the F_Str result becomes the form
                        ' code.
                        s_FFF = CStr(F_Str(s_FFF, " ", s_RR_P))
                        s_YYYYMM = s_YYYYMM_P
                    Else
                        TreeViewNodeMouseDoubleClick = True
                        Exit Function
                    End If

                Else
                    TreeViewNodeMouseDoubleClick = True
                    Exit Function
                End If

            ElseIf sTag.IndexOf("РАЗДЕЛ") = -1 Then
                TreeViewNodeMouseDoubleClick = True
                Exit Function
            End If

        End With

    End Function
    ''' <summary>
    ''' Grows the array by one, creating it when it is Nothing, and stores ss as the last element.
    ''' It always returns False, and each call copies the existing elements.
    ''' </summary>
    Public Function A_Add_OS(ByRef aa() As Object, ByVal ss As String) As Boolean

        A_Add_OS = False

        If IsNothing(aa) Then
            ReDim aa(0)
        Else
            ReDim Preserve aa(aa.GetUpperBound(0) + 1)
        End If

        aa(aa.GetUpperBound(0)) = ss

    End Function
    Private Function F_() As Boolean
        F_ = False
    End Function
End Module
