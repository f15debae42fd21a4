' Remaps passport formulas when a form's structure differs between the previous and the selected
' year. V_Old1 handles one link line: it compares the base periods Found_BasePer gives for both
' years, finds the form-section ".OLD" table, lets V_FFFRR_Old regenerate a table that starts with
' a bare form-section line, and rewrites every formula line referencing that link with
' replacements from Found_Formul. A reference without a table entry reduces its whole line to "0",
' and its link line is blanked unless a later reference to it is mapped.
Imports System.IO

Partial Public Class STAT_Z
    Private Function V_Old1(ByVal s_Link As String, ByRef a_Pasp() As String, ByVal a_Form() As Object) As Boolean
        Dim a() As String = Nothing
        Dim aa() As String = Nothing
        Dim aaa() As String = Nothing
        Dim s_OLD_New As String
        Dim s_STR As String = ""
        Dim s_GR As String = ""
        Dim s_Rest As String = ""
        Dim b_Found As Boolean = False
        Dim ii As Integer = 0
        Dim j As Integer = 0
        Dim s_Link_Cnf As String = ""
        Dim s As String = ""
        Dim sFFF As String
        Dim sSHB As String
        Dim sYY As String
        Dim s_FFFRR_Now As String = ""
        Dim s_MM As String
        Dim s_YYYY As String
        Dim bbb As Boolean
        Dim s_Form As String = ""
        Dim s_Form_Now As String = ""
        Dim s_Form_Period_Before As String = ""
        Dim s_Form_Period_Now As String = ""
        ' The link number is the text before ':' and the rest holds form and section: "3: 001 02
        ' -1" gives "3", "001" and "02".
        s_Link_Cnf = Mid$(s_Link, 1, s_Link.IndexOf(":")).Trim
        Dim s_Pasp As String = ""
        Dim s_Line_New As String = ""
        s_Pasp = s_Link.Substring(s_Link.IndexOf(":") + 1).Trim
        Dim aa_New_FFFRR() As String
        aa_New_FFFRR = s_Pasp.Split(" ")
        sFFF = aa_New_FFFRR(0)
        sSHB = aa_New_FFFRR(1)
        s_YYYY = STAT.Text_YYYY.Text
        sYY = CStr(Val(STAT.Text_YYYY.Text) - 1)
        s_MM = N_Char(CType(STAT.Text_MM.Text, Integer))
        s_Form_Period_Now = ""
        s_Form_Period_Before = ""
        s_OLD_New = ""
        bbb = Found_BasePer(a_Form, s_YYYY, s_MM, sFFF, s_Form_Period_Now)
        bbb = Found_BasePer(a_Form, sYY, s_MM, sFFF, s_Form_Period_Before)
        ' Equal base periods mean one structure for both years, so nothing is remapped.
        If s_Form_Period_Before = s_Form_Period_Now Then Exit Function
        ' The table is sought first in g_Dir_Form, then in the period folder: for period "202306",
        ' form "001" and section "02" these are 001_2306.02.OLD and 2023_06.001\001_2306.02.OLD.
        s_OLD_New = STAT.g_Dir_Form & "\" & sFFF & "_" & _
                 s_Form_Period_Now.Substring(2) & "." & sSHB & ".OLD"
        If Not File.Exists(s_OLD_New) Then
            s_OLD_New = STAT.g_Dir_Form & "\" & s_Form_Period_Now.Substring(0, 4) _
            & "_" & s_Form_Period_Now.Substring(4, 2) & "." & _
            sFFF & "\" & sFFF & "_" & s_Form_Period_Now.Substring(2) & "." & sSHB & ".OLD"
        End If
        If Not File.Exists(s_OLD_New) Then Exit Function

        ' This must precede the read below, because V_FFFRR_Old may overwrite the file with a
        ' generated table.
        bbb = V_FFFRR_Old(s_OLD_New, sYY, a_Form)
        s_Line_New = File.ReadAllText(s_OLD_New, System.Text.Encoding.Default)
        Del_All_(s_Line_New)
        ' Spaces are removed and the text upper-cased so that block headers compare exactly with
        ' "STR" & row in Found_Formul.
        s_Line_New = s_Line_New.Replace(" ", "").ToUpper & vbCrLf

        Txt_Split(aaa, s_Line_New, vbCrLf)


        For i As Integer = 0 To a_Pasp.Length() - 1
            s_Line_New = a_Pasp(i).ToUpper
            If s_Line_New.IndexOf("=") <= 0 Then Continue For
            ' Lines with a 'G' past position 0, such as "100*G1/G4", use column references and are
            ' left as they are.
            If s_Line_New.IndexOf("G") > 0 Then Continue For
            ' s_Form_Now keeps the prefix up to and including '=', e.g. "5=", which is all that
            ' remains when a reference cannot be mapped.
            s_Form_Now = s_Line_New.Substring(0, s_Line_New.IndexOf("=") + 1)
            Dim a_Old() As String = s_Line_New.Split("\")
            For ii = 0 To a_Old.Length - 1
                s_STR = a_Old(ii)
                If s_STR.Length = 0 Then Exit For
                s_FFFRR_Now = NN_Back_(s_STR)
                If s_Form_Now.Length = 0 Then s_Form_Now = s_STR
                ' A match consumes the segment ending in the link, the row segment and the column
                ' segment; s_Rest goes back into the column slot, so the next pass, after Continue
                ' For advances ii, starts with the text that followed the column.
                If s_FFFRR_Now = s_Link_Cnf Then
                    ii = ii + 1
                    s_GR = ""
                    s_Line_New = a_Old(ii + 1)
                    s_FFFRR_Now = NN(s_Line_New, s_Rest)
                    a_Old(ii + 1) = s_Rest
                    b_Found = Found_Formul(aaa, s_GR, _
                    a_Old(ii), s_FFFRR_Now)
                    If b_Found Then
                        ' Once mapped, the link is struck from the list of unmapped links, so its
                        ' link line survives.
                        s_Form = s_Form & s_STR & s_GR
                        If Not IsNothing(a) Then
                            For j = 0 To a.Length - 1
                                If a(j) = s_Link_Cnf Then
                                    a(j) = ""
                                End If
                            Next
                        End If
                        Continue For
                    End If
                    ' No table entry: the link is remembered for blanking and the line becomes its
                    ' prefix plus "0", e.g. "5=0".
                    AAdd_S(a, s_Link_Cnf)
                    s_Form = s_Form_Now & "0"
                    Exit For
                End If
                ii = ii + 1
                ' The final reference is copied whole, including everything after its column.
                If ii = a_Old.Length - 2 Then
                    s_Form = s_Form & s_STR & s_FFFRR_Now & "\" & a_Old(ii) & "\" & a_Old(ii + 1)
                    Exit For
                End If
                s_Line_New = a_Old(ii + 1)
                s_GR = NN(s_Line_New, s_Rest)
                s_Form = s_Form & s_STR & s_FFFRR_Now & "\" & a_Old(ii) & "\" & s_GR
                a_Old(ii + 1) = s_Rest
            Next
            a_Pasp(i) = s_Form
            s_Form = ""
        Next

        ' Each remembered link's line is emptied; V_Old then skips it and Mod_PASP_ writes it as
        ' an empty line.
        If Not IsNothing(a) Then
            For j = 0 To a.Length - 1
                s_Link_Cnf = a(j)
                For i As Integer = 0 To a_Pasp.Length() - 1
                    s_Line_New = a_Pasp(i)
                    If s_Line_New.IndexOf(":") > 0 Then
                        s_Line_New = F_Str(s_Line_New, ":", s)
                        If s_Line_New = s_Link_Cnf Then
                            a_Pasp(i) = ""
                        End If
                    End If
                Next
            Next
        End If

    End Function
    ''' <summary>
    ''' When F_Str's result for the first vbCrLf is five characters with a numeric form and section,
    ''' the file becomes an identity table from the prior-year structure: per row r a block "STRr"
    ''' with one line "c= FFFRR\r\c" per column. For 2 rows, 2 columns and "00102": STR1, 1=
    ''' 00102\1\1, 2= 00102\1\2, STR2, 1= 00102\2\1, 2= 00102\2\2.
    ''' </summary>
    Private Function V_FFFRR_Old(ByVal s_File As String, _
    ByVal s_YYYY_Prev As String, ByVal a_Form() As Object) As Boolean
        Dim a() As Object = Nothing
        Dim i_FFFRR As Integer = -1
        Dim i_str As Integer = 0
        Dim i_RR As Integer = 0
        Dim i_FRR_STR As Integer = 0
        Dim i_FFFRR_Quantity_Gr As Integer = 0
        Dim s_New As String = ""
        Dim s_FFF As String = ""
        Dim s_RR As String = ""
        Dim s_MM As String = ""
        Dim s_YYYY As String = ""
        Dim s_Line_New As String = ""
        Dim s_AA As String = ""
        Dim aa() As Integer = Nothing
        s_YYYY = STAT.Text_YYYY.Text
        s_MM = N_Char(CType(STAT.Text_MM.Text, Integer))
        s_Line_New = File.ReadAllText(s_File, System.Text.Encoding.Default)

        V_FFFRR_Old = False
        Del_All(s_Line_New)
        ' The added vbCrLf gives the first line a terminator even in a one-line file.
        s_Line_New = s_Line_New & vbCrLf

        s_Line_New = F_Str(s_Line_New, vbCrLf, s_New)
        If s_Line_New.Length = 5 Then
            s_FFF = s_Line_New.Substring(0, 3)
            s_RR = s_Line_New.Substring(3)
        End If
        If IsNumeric(s_FFF) And IsNumeric(s_RR) Then
            ' STAT.Text_YYYY is switched to the prior year for the V_RR_Calc call and set back
            ' after the write.
            STAT.Text_YYYY.Text = s_YYYY_Prev
            Found_BasePer(a_Form, s_YYYY_Prev, s_MM, s_FFF, s_AA)
            STAT_Calc.V_RR_Calc(a_Form, s_FFF, s_RR, s_YYYY_Prev, s_MM, s_AA, i_FFFRR)
            a = a_Form(i_FFFRR)(i_FORM_RR)
            ' The entry at position RR - 1 is taken as section RR; its elements 1 and 2 are the
            ' row and column counts.
            aa = a(CType(s_RR, Integer) - 1)
            i_FRR_STR = aa(1)
            i_FFFRR_Quantity_Gr = aa(2)
            s_New = ""
            For i_str = 1 To i_FRR_STR
                s_New = s_New & "STR" & i_str & vbCrLf
                For i_RR = 1 To i_FFFRR_Quantity_Gr
                    s_New = s_New & i_RR & "= " & s_FFF & s_RR & "\" _
                    & i_str & "\" & i_RR & vbCrLf
                Next
            Next
            File.WriteAllText(s_File, s_New, System.Text.Encoding.Default)
            STAT.Text_YYYY.Text = s_YYYY
        End If

    End Function

    Private Function F_() As Boolean
        F_ = False
    End Function

End Class
