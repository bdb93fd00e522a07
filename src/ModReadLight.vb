Imports System.Math

Module ModReadLight

    Public g_startpath As String
    Public Const G_INITDIC As Integer = 8500
    Public Const G_INITIDIC As Integer = 2000
    Public G_MAXPARAGRAPH As Integer
    Public G_MAXSENTENCE As Integer
    Public G_MAXWORD As Integer

    Public G_DIFF As Integer
    Public G_PNDIFF As Integer
    Public G_NDIFF As Integer
    Public G_ASTA As Integer
    ''' <summary>
    ''' 0 splits sentences at double spaces only; any other value adds check_sentence's punctuation
    ''' rules.
    ''' </summary>
    Public g_separate As Integer
    Public sgrade() As Double
    Public pgrade() As Double
    Public scalc() As Integer
    Public pcalc() As Integer
    Public g_analyzed As Integer

    Public g_paragraph() As String
    Public g_orgparagraph() As String
    Public g_npara As Integer

    Public g_npsent() As Integer
    Public g_nsent As Integer
    Public g_sentence() As String
    Public g_orgsentence() As String

    Public g_maxwords As Integer
    Public g_word(,) As String
    Public g_transword(,) As String

    Public g_difficult(,) As Double

    Public g_syllable(,) As Double


    Public g_snword() As Integer
    Public g_sword() As Integer
    Public g_ssyll() As Double
    Public g_sdiff() As Double
    Public g_sidiff() As Double

    Public g_pword() As Integer
    Public g_psyll() As Double
    Public g_pdiff() As Double
    Public g_pidiff() As Double

    Public g_tword As Integer
    Public g_tsyll As Double
    Public g_tdiff As Double
    Public g_tidiff As Double

    Public g_dicname As String
    Public g_idicname As String
    Public dic_csize As Integer
    Public idic_csize As Integer

    Public g_dic(,) As String
    Public g_mydic(,) As String

    Public g_ndic() As Integer
    Public g_maxdic As Integer
    Public g_sdic() As Integer
    Public g_maxsdic As Integer

    Public g_abbdic() As String
    Public g_maxabbdic As Integer

    Public g_wsort() As Integer
    Public g_isort() As Integer
    ''' <summary>
    ''' First and last g_wsort positions per letter bucket: 1 to 26 for a to z, 0 for others, -1 for
    ''' an empty bucket, 27 holding g_maxdic as a sentinel.
    ''' </summary>
    Public g_windex(,) As Integer
    Public g_iindex(,) As Integer

    Public g_wfreq() As Integer
    Public g_ifreq() As Integer

    Public g_idic(,) As String
    Public g_myidic(,) As String
    Public g_nidic() As Integer
    Public g_maxidic As Integer
    Public g_ihit() As String

    Public g_setmydic As Integer
    Public g_setmyidic As Integer

    Public g_defdiff As Double
    Public g_defidiff As Double

    Public g_ntitle As Integer
    Public g_regtitle() As String
    Public g_regtext() As String
    Public g_regtrans() As String
    Public g_regcurrent As Integer
    Public g_newdiff As Integer


    Public g_ngrade As Integer
    Public g_parfreq(,) As Double
    Public g_senfreq(,) As Double
    Public g_parmean() As Double
    Public g_senmean() As Double
    Public g_parsen As Integer

    Public g_rgridcaption As String
    Public g_rgridcol, g_rgridrow As Integer
    Public g_rgriddata(,) As String
    Public g_rgridautodecimal As Boolean

    Public g_histyear As Integer
    Public g_histvarselect As Integer
    Public g_histdisp As Integer

    Public g_txteval1 As String
    Public g_txteval2 As String
    Public g_cteval As Boolean
    Public g_loadedit As Integer

    ''' <summary>
    ''' Joins a line ending in a backslash to the next by removing the backslash and its CR LF. The
    ''' search restarts at the same position since the text has shifted left.
    ''' </summary>
    Public Function connect_paragraph(ByVal st As String) As String

        Dim n As Integer


        n = InStr(1, st, "\" & vbCrLf, CompareMethod.Binary)
        Do While n > 0
            st = Left(st, n - 1) & Right(st, Len(st) - n - 2)
            n = InStr(n, st, "\" & vbCrLf, CompareMethod.Binary)
        Loop
        Return st
    End Function

    ''' <summary>
    ''' Replaces a full-width space, two further characters and typographic single quotes with ASCII
    ''' space, double quote and apostrophe, one character for one.
    ''' </summary>
    Public Function zentohan(ByVal st As String) As String

        Dim n As Integer

        n = InStr(1, st, "　", CompareMethod.Binary)
        Do While n > 0
            st = Left(st, n - 1) & " " & Right(st, Len(st) - n)
            n = InStr(n + 1, st, "　", CompareMethod.Binary)
        Loop

        n = InStr(1, st, Chr(33128), CompareMethod.Binary)
        Do While n > 0

            st = Left(st, n - 1) & Chr(34) & Right(st, Len(st) - n)
            n = InStr(n + 1, st, Chr(33128), CompareMethod.Binary)
        Loop

        n = InStr(1, st, Chr(33127), CompareMethod.Binary)
        Do While n > 0

            st = Left(st, n - 1) & Chr(34) & Right(st, Len(st) - n)
            n = InStr(n + 1, st, Chr(33127), CompareMethod.Binary)
        Loop

        n = InStr(1, st, "’", CompareMethod.Binary)
        Do While n > 0
            st = Left(st, n - 1) & "'" & Right(st, Len(st) - n)
            n = InStr(n + 1, st, "’", CompareMethod.Binary)
        Loop

        n = InStr(1, st, "‘", CompareMethod.Binary)
        Do While n > 0
            st = Left(st, n - 1) & "'" & Right(st, Len(st) - n)
            n = InStr(n + 1, st, "‘", CompareMethod.Binary)
        Loop


        Return st
    End Function

    Public Function deltab(ByVal st As String) As String

        Dim n As Integer

        n = InStr(1, st, vbTab, CompareMethod.Binary)
        Do While n > 0
            st = Left(st, n - 1) & " " & Right(st, Len(st) - n)
            n = InStr(n + 1, st, vbTab, CompareMethod.Binary)
        Loop
        Return st

    End Function
    ''' <summary>
    ''' Shrinks every run of three or more spaces to exactly two, keeping double spaces as sentence
    ''' breaks.
    ''' </summary>
    Public Function deltspace(ByVal st As String) As String

        Dim n As Integer

        n = InStr(1, st, "   ", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & "  " & SRight(st, Len(st) - n - 2)
            n = InStr(n, st, "   ", CompareMethod.Binary)
        Loop
        Return st

    End Function
    ''' <summary>
    ''' Collapses every run of spaces to one.
    ''' </summary>
    Public Function deldspace(ByVal st As String) As String

        Dim n As Integer

        n = InStr(1, st, "  ", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & " " & SRight(st, Len(st) - n - 1)
            n = InStr(n, st, "  ", CompareMethod.Binary)
        Loop
        Return st

    End Function
    ''' <summary>
    ''' Removes at most two spaces from each end; st1 itself is left unchanged. Empty input comes
    ''' back as is.
    ''' </summary>
    Public Function deltopspace(ByRef st1 As String) As String

        Dim st2, st As String

        If st1 = "" Then Return st1

        st2 = st1
        st = Left(st2, 1)
        If st = " " Then st2 = Right(st2, Len(st2) - 1)

        st = Right(st2, 1)
        If st = " " Then st2 = Left(st2, Len(st2) - 1)

        st = Left(st2, 1)
        If st = " " Then st2 = Right(st2, Len(st2) - 1)

        st = Right(st2, 1)
        If st = " " Then st2 = Left(st2, Len(st2) - 1)

        Return st2

    End Function

    ''' <summary>
    ''' Opening brackets get a space after, closing ones before, so brackets become separate words.
    ''' </summary>
    Public Function sep_paren(ByVal st As String) As String
        Dim n As Integer

        If st = "" Then Return st

        n = InStr(1, st, "(", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & "( " & SRight(st, Len(st) - n)
            n = InStr(n + 2, st, "(", CompareMethod.Binary)
        Loop
        n = InStr(1, st, ")", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & " )" & SRight(st, Len(st) - n)
            n = InStr(n + 2, st, ")", CompareMethod.Binary)
        Loop

        n = InStr(1, st, "[", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & "[ " & SRight(st, Len(st) - n)
            n = InStr(n + 2, st, "[", CompareMethod.Binary)
        Loop
        n = InStr(1, st, "]", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & " ]" & SRight(st, Len(st) - n)
            n = InStr(n + 2, st, "]", CompareMethod.Binary)
        Loop

        n = InStr(1, st, "{", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & "{ " & SRight(st, Len(st) - n)
            n = InStr(n + 2, st, "{", CompareMethod.Binary)
        Loop
        n = InStr(1, st, "}", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & " }" & SRight(st, Len(st) - n)
            n = InStr(n + 2, st, "}", CompareMethod.Binary)
        Loop


        n = InStr(1, st, "<", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & "< " & SRight(st, Len(st) - n)
            n = InStr(n + 2, st, "<", CompareMethod.Binary)
        Loop
        n = InStr(1, st, ">", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & " >" & SRight(st, Len(st) - n)
            n = InStr(n + 2, st, ">", CompareMethod.Binary)
        Loop

        Return st
    End Function

    ''' <summary>
    ''' count_syll uses this so brackets never add syllables.
    ''' </summary>
    Public Function del_paren(ByVal st As String) As String

        Dim n As Integer

        If st = "" Then Return st

        n = InStr(1, st, "(", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & SRight(st, Len(st) - n)
            n = InStr(n, st, "(", CompareMethod.Binary)
        Loop
        n = InStr(1, st, ")", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & SRight(st, Len(st) - n)
            n = InStr(n, st, ")", CompareMethod.Binary)
        Loop

        n = InStr(1, st, "[", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & SRight(st, Len(st) - n)
            n = InStr(n, st, "[", CompareMethod.Binary)
        Loop
        n = InStr(1, st, "]", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & SRight(st, Len(st) - n)
            n = InStr(n, st, "]", CompareMethod.Binary)
        Loop

        n = InStr(1, st, "{", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & SRight(st, Len(st) - n)
            n = InStr(n, st, "{", CompareMethod.Binary)
        Loop
        n = InStr(1, st, "}", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & SRight(st, Len(st) - n)
            n = InStr(n, st, "}", CompareMethod.Binary)
        Loop


        n = InStr(1, st, "<", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & SRight(st, Len(st) - n)
            n = InStr(n, st, "<", CompareMethod.Binary)
        Loop
        n = InStr(1, st, ">", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & SRight(st, Len(st) - n)
            n = InStr(n, st, ">", CompareMethod.Binary)
        Loop
        Return st
    End Function

    ''' <summary>
    ''' Puts a space beside a hyphen on each side whose neighbour is neither a digit (codes 48 to
    ''' 57) nor a space: "well-known" becomes "well - known" while "3-4" stays one token. A trailing
    ''' hyphen always gets a space before it.
    ''' </summary>
    Public Function sep_hyphen(ByVal st As String) As String
        Dim n1, n2, n3 As Integer
        Dim st2 As String
        st2 = ""

        If st = "" Then Return st
        If st = "-" Then Return st

        n1 = InStr(1, st, "-", CompareMethod.Binary)

        Do While n1 > 0

            If n1 = 1 Then
                n3 = Asc(Mid(st, 2, 1))
                If (n3 <= 47 Or n3 >= 58) And n3 <> 32 Then
                    st2 = "- "
                    st = st2 & SRight(st, Len(st) - 1)
                Else
                    st2 = "-"
                End If
            Else
                If n1 = Len(st) Then
                    n2 = Asc(SRight(st, 1))
                    If (n2 <= 47 Or n2 >= 58) And n2 <> 32 Then
                        st2 = " -"
                        st = SLeft(st, Len(st) - 1) & st2
                    End If
                Else
                    n2 = Asc(Mid(st, n1 - 1, 1))
                    n3 = Asc(Mid(st, n1 + 1, 1))

                    st2 = ""
                    If (n2 <= 47 Or n2 >= 58) And n2 <> 32 Then st2 = st2 & " "
                    st2 = st2 & "-"
                    If (n3 <= 47 Or n3 >= 58) And n3 <> 32 Then st2 = st2 & " "
                    st = SLeft(st, n1 - 1) & st2 & SRight(st, Len(st) - n1)
                End If

            End If
            ' Resumes past the inserted text so the same hyphen is not found again.
            n1 = InStr(n1 + Len(st2), st, "-", CompareMethod.Binary)
        Loop
        Return st
    End Function

    ''' <summary>
    ''' Expands contractions. "can't" is handled before "n't", which would otherwise give "ca not".
    ''' "'s" and "'d" become the markers "\s" and "\d", which wcomp matches against several verbs.
    ''' Matching is case-sensitive.
    ''' </summary>
    Public Function sep_apos(ByVal st As String) As String

        Dim n As Integer

        If st = "" Then Return st

        n = InStr(1, st, "Let's", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & "Let us" & SRight(st, Len(st) - n - 4)
            n = InStr(n + 6, st, "Let's", CompareMethod.Binary)
        Loop

        n = InStr(1, st, "cannot", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & "can not" & SRight(st, Len(st) - n - 5)
            n = InStr(n + 7, st, "cannot", CompareMethod.Binary)
        Loop

        n = InStr(1, st, "can't", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & "can not" & SRight(st, Len(st) - n - 4)
            n = InStr(n + 7, st, "can't", CompareMethod.Binary)
        Loop

        n = InStr(1, st, "n't", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & " not" & SRight(st, Len(st) - n - 2)
            n = InStr(n + 4, st, "n't", CompareMethod.Binary)
        Loop

        n = InStr(1, st, "'ll", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & " will" & SRight(st, Len(st) - n - 2)
            n = InStr(n + 5, st, "'ll", CompareMethod.Binary)
        Loop

        n = InStr(1, st, "'m", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & " am" & SRight(st, Len(st) - n - 1)
            n = InStr(n + 3, st, "'m", CompareMethod.Binary)
        Loop

        n = InStr(1, st, "'re", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & " are" & SRight(st, Len(st) - n - 2)
            n = InStr(n + 4, st, "'re", CompareMethod.Binary)
        Loop

        n = InStr(1, st, "'s", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & " \s" & SRight(st, Len(st) - n - 1)
            n = InStr(n + 3, st, "'s", CompareMethod.Binary)
        Loop

        n = InStr(1, st, "'d", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & " \d" & SRight(st, Len(st) - n - 1)

            n = InStr(n + 3, st, "'d", CompareMethod.Binary)
        Loop

        n = InStr(1, st, "'ve", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & " have" & SRight(st, Len(st) - n - 2)
            n = InStr(n + 5, st, "'ve", CompareMethod.Binary)
        Loop

        Return st
    End Function

    Public Function del_quote(ByVal st As String) As String

        Dim n As Integer

        n = InStr(1, st, Chr(34), CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & SRight(st, Len(st) - n)
            n = InStr(n, st, Chr(34), CompareMethod.Binary)
        Loop

        n = InStr(1, st, Chr(39), CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & SRight(st, Len(st) - n)
            n = InStr(n, st, Chr(39), CompareMethod.Binary)
        Loop

        Return st

    End Function

    Public Function del_topquote(ByVal st As String) As String

        Dim st1 As String

        st1 = SLeft(st, 1)
        If st1 = Chr(34) Or st1 = Chr(39) Then st = SRight(st, Len(st) - 1)

        st1 = SRight(st, 1)
        If st1 = Chr(34) Or st1 = Chr(39) Then st = SLeft(st, Len(st) - 1)

        Return st

    End Function

    Public Function change_first(ByVal st As String) As String

        Dim n As Integer

        n = InStr(1, st, "1st", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & "first" & SRight(st, Len(st) - n - 2)
            n = InStr(n + 5, st, "1st", CompareMethod.Binary)
        Loop

        n = InStr(1, st, "2nd", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & "second" & SRight(st, Len(st) - n - 2)
            n = InStr(n + 6, st, "2nd", CompareMethod.Binary)
        Loop

        n = InStr(1, st, "3rd", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & "third" & SRight(st, Len(st) - n - 2)
            n = InStr(n + 5, st, "3rd", CompareMethod.Binary)
        Loop

        Return st

    End Function
    Public Function change_number(ByVal st As String) As String
        Dim n As Integer
        Dim st1, st2, st3 As String

        st3 = st
        st2 = ""
        n = InStr(1, st3, " ", CompareMethod.Binary)
        If n = 0 Then
            st2 = sep_unit(st3)
        Else
            Do While n > 0
                st1 = SLeft(st3, n - 1)
                st2 = st2 & sep_unit(st1) & " "
                st3 = SRight(st3, Len(st3) - n)
                n = InStr(1, st3, " ", CompareMethod.Binary)
            Loop

            If st3 <> "" Then st2 = st2 & sep_unit(st3)
        End If

        Return st2

    End Function
    ''' <summary>
    ''' Replaces a number in one token with the marker "\n". A token starting with a digit or sign
    ''' keeps its tail as a separate word, one ending in digits keeps its head: "10kg" gives "\n
    ''' kg", "3.5cm" gives "\n cm", "A4" gives "A \n". Empty gives empty.
    ''' </summary>
    Public Function sep_unit(ByVal st As String) As String
        Dim n As Integer
        Dim n1, n2 As Integer
        Dim st1, st2, st3 As String
        st3 = ""

        If st = "" Then Return ""

        n1 = Len(st)
        If IsNumeric(st) Then
            st3 = "\n"
            Return st3
        End If

        st1 = SLeft(st, 1)
        st2 = SRight(st, 1)
        ' Both ends numeric, as in "1-2", counts as one number.
        If isnum(st1, 1) And isnum(st2, 1) Then
            st3 = "\n"
            Return st3
        End If


        If isnum(st1, 1) Then
            n = 0
            For n2 = 2 To n1
                If Not isnum(Mid(st, n2, 1), 2) Then
                    st3 = "\n " & SRight(st, n1 - n2 + 1)
                    n = 1
                    Exit For
                End If
            Next n2
            If n = 0 Then st3 = "\n"
            Return st3
        End If

        If isnum(st2, 3) Then
            n = 0
            For n2 = 2 To n1
                If isnum(Mid(st, n2, 1), 3) Then
                    st3 = SLeft(st, n2 - 1) & " \n"
                    n = 1
                    Exit For
                End If
            Next n2
            If n = 0 Then st3 = st
            Return st3
        End If


        st3 = st
        Return st3

    End Function
    ''' <summary>
    ''' Mode 1 accepts digits, "+" and "-"; mode 2 digits and "."; mode 3 digits only. s must not be
    ''' empty.
    ''' </summary>
    Private Function isnum(ByVal s As String, ByVal mode As Integer) As Boolean
        Dim n As Integer

        n = Asc(s)
        If n >= 48 And n <= 57 Then
            isnum = True
        ElseIf n = 46 And mode = 2 Then
            isnum = True
        ElseIf (n = 43 Or n = 45) And mode = 1 Then
            isnum = True
        Else
            isnum = False

        End If

    End Function
    Private Function isnum2(ByVal s As String) As Boolean
        Dim n As Integer

        n = Asc(s)
        If n >= 48 And n <= 57 Then
            isnum2 = True
        ElseIf (n = 43 Or n = 45) Then
            isnum2 = True
        Else
            isnum2 = False

        End If

    End Function
    ''' <summary>
    ''' Only a comma followed by a space, or at the very end, is split off, so "1,000" stays one
    ''' token. Colons and semicolons get a space before, slashes on both sides.
    ''' </summary>
    Public Function sep_comma(ByVal st As String) As String

        Dim n As Integer
        Dim st2 As String

        n = InStr(1, st, ", ", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & " , " & SRight(st, Len(st) - n - 1)
            n = InStr(n + 3, st, ", ", CompareMethod.Binary)
        Loop

        st2 = SRight(st, 1)
        If st2 = "," Then st = SLeft(st, Len(st) - 1) & " ,"

        n = InStr(1, st, ":", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & " :" & SRight(st, Len(st) - n)
            n = InStr(n + 2, st, ":", CompareMethod.Binary)
        Loop

        n = InStr(1, st, ";", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & " ;" & SRight(st, Len(st) - n)
            n = InStr(n + 2, st, ";", CompareMethod.Binary)
        Loop

        n = InStr(1, st, "/", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & " / " & SRight(st, Len(st) - n)
            n = InStr(n + 3, st, "/", CompareMethod.Binary)
        Loop

        Return st

    End Function
    Public Function change_colon(ByVal st As String) As String

        Dim n As Integer

        n = InStr(1, st, ":  ", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & ": " & SRight(st, Len(st) - n - 2)
            n = InStr(n + 2, st, ":  ", CompareMethod.Binary)
        Loop
        Return st
    End Function
    ''' <summary>
    ''' "!" and "?" are split off; a period only where written "\." or at the very end, so periods
    ''' in abbreviations and decimals stay attached.
    ''' </summary>
    Public Function sep_lastpiriod(ByVal st As String) As String

        Dim n As Integer
        Dim st2 As String

        n = InStr(1, st, "!", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & " !" & SRight(st, Len(st) - n)
            n = InStr(n + 2, st, "!", CompareMethod.Binary)
        Loop

        n = InStr(1, st, "?", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & " ?" & SRight(st, Len(st) - n)
            n = InStr(n + 2, st, "?", CompareMethod.Binary)
        Loop

        n = InStr(1, st, "\.", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & " ." & SRight(st, Len(st) - n - 1)
            n = InStr(n + 2, st, "\.", CompareMethod.Binary)
        Loop

        st2 = SRight(st, 1)
        If st2 = "." Then
            st = SLeft(st, Len(st) - 1) & " " & st2
        End If


        st = deltopspace(st)

        Return st

    End Function
    Public Function del_lastpiriod(ByVal st As String) As String
        Dim st1 As String

        st1 = SRight(st, 1)
        If st1 = "." Or st1 = "?" Or st1 = "!" Then
            st = SLeft(st, Len(st) - 1)

        End If

        Return st

    End Function

    ''' <summary>
    ''' 1 for the "\s" marker or any single character with code 33 to 64, which covers digits and
    ''' most punctuation.
    ''' </summary>
    Public Function chk_sign(ByVal st As String) As Integer

        If st = "\s" Then Return 1

        If Len(st) = 1 And Asc(st) >= 33 And Asc(st) <= 64 Then
            Return 1
        Else
            Return 0
        End If

    End Function
    Public Function del_comma(ByVal st As String) As String

        Dim n As Integer
        Dim st2 As String

        n = InStr(1, st, ", ", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & " " & SRight(st, Len(st) - n - 1)
            n = InStr(n, st, ", ", CompareMethod.Binary)
        Loop

        st2 = SRight(st, 1)
        If st2 = "," Then
            st = SLeft(st, Len(st) - 1)
        End If

        Return st

    End Function

    Public Function del_apos(ByVal st As String) As String
        Dim n As Integer

        n = InStr(1, st, "'s ", CompareMethod.Binary)
        Do While n > 0
            st = SLeft(st, n - 1) & SRight(st, Len(st) - n - 2)
            n = InStr(n, st, "'s ", CompareMethod.Binary)
        Loop

        Return st
    End Function
    ''' <summary>
    ''' Spaces plus one, so an empty string counts as 1 and each extra space adds a word.
    ''' </summary>
    Public Function count_words(ByRef st As String) As Short
        Dim n, ns As Short

        n = 0
        ns = InStr(1, st, " ", CompareMethod.Binary)
        Do While ns > 0
            n += 1
            ns = InStr(ns + 1, st, " ", CompareMethod.Binary)
        Loop

        Return (n + 1)

    End Function
    ''' <summary>
    ''' Converts a 1-based paragraph number and a sentence number within it into a global sentence
    ''' number. With g_npsent = {3, 2, 4}, nptos(3, 2) = 3 + 2 + 2 = 7.
    ''' </summary>
    Public Function nptos(ByVal npara As Integer, ByVal pnsen As Integer) As Integer

        Dim n, n1 As Integer

        n = 0
        For n1 = 1 To npara - 1
            n += g_npsent(n1 - 1)
        Next
        n += pnsen

        Return n

    End Function
    ''' <summary>
    ''' 1-based paragraph holding 1-based global sentence nsen. With g_npsent = {3, 2, 4}, nstopa(4)
    ''' = 2; 0 or less gives 0.
    ''' </summary>
    Public Function nstopa(ByVal nsen As Integer) As Integer

        Dim n, ns As Integer

        ns = nsen
        n = 0
        Do While ns > 0
            ns -= g_npsent(n)
            n += 1
        Loop

        Return n

    End Function
    ''' <summary>
    ''' Position of 1-based global sentence nsen within its paragraph. With g_npsent = {3, 2, 4},
    ''' nstops(4) = 1; 0 or less gives 0.
    ''' </summary>
    Public Function nstops(ByVal nsen As Integer) As Integer

        Dim n, ns As Integer

        ns = nsen
        n = 0
        Do While ns > 0
            nstops = ns
            ns -= g_npsent(n)
            n += 1
        Loop

    End Function
    ''' <summary>
    ''' Builds the word dictionary from wdicstring. Each line is lowercased and split on commas,
    ''' skipping empty fields: column 0 is the difficulty, column 2 the headword, and columns 2
    ''' onward the forms that are matched. Empty lines and lines starting with "#" are skipped.
    ''' Returns 0, or 1 with g_message set.
    ''' </summary>
    Public Function read_wdic_light() As Integer
        Dim nwd, n, nc, nmax2, nsd As Integer
        Dim imax, ss1, ss2 As Integer
        Dim st1, st2 As String
        Dim keyind As Integer
        Dim stno_pnt(), stlist_pnt() As Integer

        On Error GoTo err_

        ' At most 12 fields per line; a longer line makes the load fail. Room for G_INITDIC + 1
        ' lines.
        dic_csize = 12
        ReDim g_dic(dic_csize - 1, G_INITDIC)
        ReDim g_ndic(G_INITDIC)

        ReDim g_sdic(500)

        ReDim g_windex(1, 27)

        nc = 0
        For keyind = 0 To 27
            g_windex(0, nc) = -1
            g_windex(1, nc) = -1
            nc += 1
        Next


        nwd = 0
        nsd = 0

        For n = 0 To g_maxwdicstring - 1
            st1 = LCase(wdicstring(n))
            nc = 0
            If st1 = "" Or SLeft(st1, 1) = "#" Then GoTo no_regist

            ss1 = InStr(1, st1, ",", CompareMethod.Binary)
            Do While ss1 > 0
                st2 = SLeft(st1, ss1 - 1)
                If st2 <> "" Then
                    g_dic(nc, nwd) = st2
                    nc += 1
                End If
                st1 = SRight(st1, Len(st1) - ss1)
                ss1 = InStr(1, st1, ",", CompareMethod.Binary)
            Loop
            If st1 <> "" Then
                g_dic(nc, nwd) = st1
                nc += 1
            End If
            g_ndic(nwd) = nc
            ss1 = 0
            ' An entry whose forms do not all start with the headword's letter also goes on
            ' g_sdic, since set_org's letter index would not reach it from those forms.
            For ss2 = 3 To g_ndic(nwd) - 1
                If SLeft(g_dic(ss2, nwd), 1) <> SLeft(g_dic(2, nwd), 1) Then
                    ss1 = 1
                    Exit For
                End If
            Next ss2
            If ss1 = 1 Then
                For ss2 = 0 To g_ndic(nwd) - 1

                    g_sdic(nsd) = nwd
                Next ss2
                nsd += 1
            End If
            nwd += 1
no_regist:


        Next n

        g_maxdic = nwd

        g_maxsdic = nsd

        ReDim stno_pnt(g_maxdic - 1)
        ReDim stlist_pnt(g_maxdic - 1)

        ReDim g_wsort(g_maxdic - 1)

        ' Bucket key is the headword's first letter, "a" to "z" as 1 to 26; anything else goes to
        ' bucket 0.
        For n = 0 To g_maxdic - 1
            stno_pnt(n) = Asc(SLeft(g_dic(2, n), 1)) - 96
            If stno_pnt(n) <= 0 Or stno_pnt(n) >= 27 Then stno_pnt(n) = 0

        Next n

        ' The sort is stable, so file order holds within each bucket and the first matching line
        ' still wins in set_org. stno_pnt comes back sorted too, which the next loop relies on.
        keyind = ibubble_sort(g_maxdic, stno_pnt, g_wsort, 0)
        If keyind = 1 Then GoTo err_


        ' g_windex(0, k) becomes the first sorted position with key k; empty buckets stay at -1.
        For nwd = 0 To g_maxdic - 1
            imax = stno_pnt(nwd)
            If g_windex(0, imax) = -1 Then g_windex(0, imax) = nwd
        Next nwd

        ' Bucket 27 is a sentinel at g_maxdic so the last used bucket ends at g_maxdic - 1.
        ' Worked: sorted keys 0, 1, 1, 3 give bucket 1 the range 1 to 2 and bucket 3 the range 3
        ' to 3.
        g_windex(0, 27) = g_maxdic
        g_windex(1, 27) = g_maxdic
        nmax2 = 26

        For nwd = 0 To nmax2
            If g_windex(0, nwd) = -1 Then GoTo not_regist1
            For nc = nwd + 1 To 27
                If g_windex(0, nc) <> -1 Then
                    g_windex(1, nwd) = g_windex(0, nc) - 1
                    Exit For
                End If
            Next nc
not_regist1:
        Next nwd


        ReDim Preserve g_dic(dic_csize - 1, g_maxdic - 1)
        ReDim Preserve g_ndic(g_maxdic - 1)
        ReDim Preserve g_sdic(g_maxsdic - 1)

        ReDim g_wfreq(g_maxdic - 1)
        For n = 0 To g_maxdic - 1
            g_wfreq(n) = 0
        Next n

        Return 0
err_:
        FileClose(1)
        g_message = "Error(read_wdic_light)"
        Return 1


    End Function
    ''' <summary>
    ''' Builds the idiom list from idicstring. Text before the first comma is the difficulty, stored
    ''' as "-1" when there is no comma; the rest splits on single spaces into columns 1 onward.
    ''' Entries are bucketed like the word dictionary.
    ''' </summary>
    Public Function read_idic_light() As Integer
        Dim keyind, nid, n, nc, nmax2, imax As Integer
        Dim st1, st3 As String
        Dim stno_pnt(), stlist_pnt() As Integer

        Dim ns1 As Integer
        On Error GoTo err_

        ' Uses dic_csize, so read_wdic_light must run first; at most 11 idiom words fit beside the
        ' difficulty column.
        idic_csize = dic_csize
        ReDim g_idic(idic_csize - 1, G_INITIDIC)
        ReDim g_nidic(G_INITIDIC)

        ReDim g_iindex(1, 27)

        nc = 0
        For keyind = 0 To 27
            g_iindex(0, nc) = -1
            g_iindex(1, nc) = -1
            nc += 1
        Next

        nid = 0
        For n = 0 To g_maxidicstring - 1

            st3 = LCase(idicstring(n))
            st3 = deldspace(st3)
            st3 = deltopspace(st3)
            ' The trailing space ends the last word so the split loop stores it.
            st3 = st3 & " "

            nc = 0

            ' A blank line is the lone trailing space by now.
            If st3 = " " Or SLeft(st3, 1) = "#" Then GoTo no_regist

            ns1 = InStr(1, st3, ",", CompareMethod.Binary)
            If ns1 > 0 Then
                g_idic(nc, nid) = SLeft(st3, ns1 - 1)
                nc += 1
            Else
                g_idic(nc, nid) = "-1"
                nc += 1
            End If
            st3 = SRight(st3, Len(st3) - ns1)

            ns1 = InStr(1, st3, " ", CompareMethod.Binary)

            Do While ns1 > 0
                st1 = SLeft(st3, ns1 - 1)
                g_idic(nc, nid) = st1
                nc += 1
                st3 = SRight(st3, Len(st3) - ns1)
                ns1 = InStr(1, st3, " ", CompareMethod.Binary)
            Loop

            g_nidic(nid) = nc

            nid += 1

no_regist:
            ' Reading stops after G_INITIDIC entries.
            If nid >= G_INITIDIC Then Exit For
        Next n


        g_maxidic = nid

        ReDim stno_pnt(g_maxidic - 1)
        ReDim stlist_pnt(g_maxidic - 1)

        ReDim g_isort(g_maxidic - 1)

        For n = 0 To g_maxidic - 1
            ' Key from column 1, the idiom's first word; an idiom starting with "*" or a
            ' non-letter lands in bucket 0.
            stno_pnt(n) = Asc(SLeft(g_idic(1, n), 1)) - 96
            If stno_pnt(n) <= 0 Or stno_pnt(n) >= 27 Then stno_pnt(n) = 0
        Next n

        keyind = ibubble_sort(g_maxidic, stno_pnt, g_isort, 0)

        If keyind = 1 Then GoTo err_

        For nid = 0 To g_maxidic - 1
            imax = stno_pnt(nid)
            If g_iindex(0, imax) = -1 Then g_iindex(0, imax) = nid
        Next nid

        g_iindex(0, 27) = g_maxidic
        g_iindex(1, 27) = g_maxidic
        nmax2 = 26

        For nid = 0 To nmax2
            If g_iindex(0, nid) = -1 Then GoTo not_regist1
            For nc = nid + 1 To 27
                If g_iindex(0, nc) <> -1 Then
                    g_iindex(1, nid) = g_iindex(0, nc) - 1
                    Exit For
                End If
            Next nc
not_regist1:
        Next nid

        ReDim Preserve g_idic(idic_csize - 1, g_maxidic - 1)
        ReDim Preserve g_nidic(g_maxidic - 1)

        ReDim g_ifreq(g_maxidic - 1)

        For n = 0 To g_maxidic - 1
            g_ifreq(n) = 0
        Next

        Return 0

err_:
        FileClose(1)
        g_message = "Warning!(read_idic_light)"
        Return 1

    End Function
    ''' <summary>
    ''' Loads the abbreviation list for check_sentence, lowercased and trimmed; entries must include
    ''' their period to match. Room for G_INITIDIC + 1 entries.
    ''' </summary>
    Public Function read_abbdic_light() As Integer
        Dim n, n2 As Integer

        Dim st1 As String

        On Error GoTo err_

        ReDim g_abbdic(G_INITIDIC)
        n2 = 0

        n = 0

        For n = 0 To g_maxadicstring - 1

            st1 = LCase(adicstring(n))
            st1 = deldspace(st1)
            st1 = deltopspace(st1)
            If st1 = "" Or SLeft(st1, 1) = "#" Then GoTo no_regist

            g_abbdic(n2) = st1
            n2 += 1
no_regist:

        Next n
        g_maxabbdic = n2

        ReDim Preserve g_abbdic(g_maxabbdic - 1)

        Return 0

err_:
        FileClose(1)
        g_message = "Warning!(read_abbdic_light)"
        Return 1

    End Function
    Public Function read_defdiff_light() As Integer


        On Error GoTo err_

        ReDim g_regtitle(0)
        ReDim g_regtext(0)
        ReDim g_regtrans(0)
        g_ntitle = 1
        g_regtitle(0) = "Index Ver.2.1"
        g_regtext(0) = "0.0993*Words+0.4232*Syllables+1.0518*WordDiff+0.0612*IdiomDiff+0.1919"
        g_regtrans(0) = "4.6579*exp(-17.7116*0.3716^Diff)+1"
        Return 0

err_:

        Return 1

    End Function
    Public Function read_deffreq_light() As Integer


        On Error GoTo err_

        ' Five grades. Each row of g_senfreq is a distribution over seven bins summing to 1 within
        ' rounding, with columns 0 and 6 at 0 throughout. g_parfreq and g_parmean are sized but
        ' left at zero here.
        g_ngrade = 5

        ReDim g_parfreq(g_ngrade - 1, g_ngrade + 1)
        ReDim g_senfreq(g_ngrade - 1, g_ngrade + 1)
        ReDim g_parmean(g_ngrade - 1)
        ReDim g_senmean(g_ngrade - 1)

        ' Means rise with grade; chk_styear interpolates between neighbours and divides by their
        ' difference.
        g_senmean(0) = 1.8637
        g_senmean(1) = 2.4156
        g_senmean(2) = 2.7756
        g_senmean(3) = 3.6136
        g_senmean(4) = 4.0542

        g_senfreq(0, 0) = 0
        g_senfreq(0, 1) = 0.6684
        g_senfreq(0, 2) = 0.2684
        g_senfreq(0, 3) = 0.0588
        g_senfreq(0, 4) = 0.0043
        g_senfreq(0, 5) = 0
        g_senfreq(0, 6) = 0
        g_senfreq(1, 0) = 0
        g_senfreq(1, 1) = 0.3297
        g_senfreq(1, 2) = 0.4153
        g_senfreq(1, 3) = 0.229
        g_senfreq(1, 4) = 0.0252
        g_senfreq(1, 5) = 0.0008
        g_senfreq(1, 6) = 0
        g_senfreq(2, 0) = 0
        g_senfreq(2, 1) = 0.2531
        g_senfreq(2, 2) = 0.3184
        g_senfreq(2, 3) = 0.3204
        g_senfreq(2, 4) = 0.102
        g_senfreq(2, 5) = 0.0061
        g_senfreq(2, 6) = 0
        g_senfreq(3, 0) = 0
        g_senfreq(3, 1) = 0.1051
        g_senfreq(3, 2) = 0.1715
        g_senfreq(3, 3) = 0.3033
        g_senfreq(3, 4) = 0.3201
        g_senfreq(3, 5) = 0.1
        g_senfreq(3, 6) = 0
        g_senfreq(4, 0) = 0
        g_senfreq(4, 1) = 0.0692
        g_senfreq(4, 2) = 0.1039
        g_senfreq(4, 3) = 0.2228
        g_senfreq(4, 4) = 0.3859
        g_senfreq(4, 5) = 0.2183
        g_senfreq(4, 6) = 0

        Return 0

err_:
        Return 1

    End Function

    ''' <summary>
    ''' Maps a value to a fractional grade by linear interpolation between adjacent grade means,
    ''' from g_parmean when g_parsen is 0 and g_senmean otherwise; the first mean maps to 1 and the
    ''' last to 5, and values outside extrapolate along the outer segments. Worked: 2.0 gives (2.0 -
    ''' 1.8637) / (2.4156 - 1.8637) + 1, about 1.25.
    ''' </summary>
    Public Function chk_styear(ByVal year As Double) As Double

        Dim n As Integer
        On Error GoTo chk_out
        If g_parsen = 0 Then
            For n = 1 To g_ngrade - 1
                If n < g_ngrade - 1 Then
                    If year < g_parmean(n) Then
                        chk_styear = (year - g_parmean(n - 1)) / (g_parmean(n) - g_parmean(n - 1)) + n
                        Exit For
                    End If
                Else
                    chk_styear = (year - g_parmean(n - 1)) / (g_parmean(n) - g_parmean(n - 1)) + n
                    Exit For
                End If

            Next n
        Else
            For n = 1 To g_ngrade - 1
                If n < g_ngrade - 1 Then
                    If year < g_senmean(n) Then
                        chk_styear = (year - g_senmean(n - 1)) / (g_senmean(n) - g_senmean(n - 1)) + n
                        Exit For
                    End If
                Else
                    chk_styear = (year - g_senmean(n - 1)) / (g_senmean(n) - g_senmean(n - 1)) + n
                    Exit For
                End If
            Next n

        End If
        Exit Function

chk_out:
        ' Sentinel for a failed conversion.
        chk_styear = G_DATAERROR

    End Function
    Public Function chk_space(ByRef st As String) As Integer
        Dim n, nl, i As Integer
        Dim st1 As String


        n = 0
        If st = "" Then Return 0
        nl = Len(st)
        For i = 0 To nl - 1
            st1 = Mid(st, i + 1, 1)
            If st1 <> " " And st1 <> vbTab Then

                n = 1
                Exit For
            End If
        Next i
        Return n

    End Function
    ''' <summary>
    ''' Position of the earliest ".", "?" or "!" at or after n, or 0; 10000 marks none found.
    ''' </summary>
    Public Function InPiriod(ByRef n As Integer, ByRef st As String) As Integer
        Dim i, nn(2) As Integer

        nn(0) = InStr(n, st, ".", CompareMethod.Binary)
        nn(1) = InStr(n, st, "?", CompareMethod.Binary)
        nn(2) = InStr(n, st, "!", CompareMethod.Binary)

        Dim n1 As Integer = 10000
        For i = 0 To 2
            If nn(i) > 0 And nn(i) < n1 Then n1 = nn(i)
        Next i
        If n1 = 10000 Then
            Return 0
        Else
            Return n1
        End If
    End Function
    ''' <summary>
    ''' Character classes for count_syll, which lowercases first: 1 vowel, 2 other lowercase letter,
    ''' 3 digit or ".", 4 one of + - $ \ and comma, 5 anything else including capitals and the
    ''' apostrophe. "y" is a vowel except in mode 1. Empty gives 0.
    ''' </summary>
    Public Function chk_char(ByVal st As String, ByVal mode As Integer) As Integer
        Dim n As Integer

        If st = "" Then Return 0

        n = Asc(st)
        If n >= 97 And n <= 122 Then
            If (st = "a" Or st = "i" Or st = "u" Or st = "e" Or st = "o") Then
                Return 1
            ElseIf st = "y" Then
                If mode = 1 Then
                    Return 2
                Else
                    Return 1
                End If

            Else

                Return 2
            End If
        ElseIf (n >= 48 And n <= 57) Or (st = ".") Then
            Return 3
        ElseIf (st = "+") Or (st = "-") Or (st = "$") Or (st = "\") Or (st = ",") Then
            Return 4
        Else
            Return 5
        End If


    End Function

    ''' <summary>
    ''' Heuristic syllable count for one word. Letters pass through a state machine that counts at
    ''' vowel groups and then applies letter-pattern corrections; digits count one each; any
    ''' non-empty word ends with at least 1. Worked: "table" gives 2, "cake" gives 1 and "happy"
    ''' gives 2.
    ''' </summary>
    Public Function count_syll(ByVal st As String) As Integer
        Dim n, sno, snop, nl, n1, n2, n3, n4, n5 As Integer
        Dim s1, s2, s3, s4, s5 As String

        st = LCase(st)
        st = del_topquote(st)
        st = del_paren(st)

        nl = Len(st)

        If nl = 0 Then
            n = 0
        Else
            If nl = 1 Then
                sno = chk_char(st, 1)
                If sno >= 4 Then
                    n = 0
                ElseIf st = "." Then
                    ' Returned at once: the digit branch below would count the period as 1.
                    Return 0
                Else
                    n = 1
                End If
            End If

            nl = Len(st)
            s1 = Mid(st, 1, 1)

            sno = chk_char(s1, 1)
            snop = 0
            If sno <= 2 Then
                ' 先頭の文字が英字の時

                For n2 = 2 To nl
                    s1 = Mid(st, n2, 1)
                    sno = chk_char(s1, 1)
                    ' The word is cut at the first digit, period or other sign, except the
                    ' apostrophe, caret and hyphen, so trailing punctuation adds no syllables.
                    If sno >= 3 And s1 <> "'" And s1 <> "^" And s1 <> "-" Then
                        snop = n2 - 1
                        st = SLeft(st, snop)
                        Exit For
                    End If
                Next n2

            ElseIf sno = 3 Or sno = 4 Then
                ' 先頭が数字の時

                If sno = 3 Then
                    n = 1
                Else
                    n = 0
                End If
                ' A word starting with a digit or sign counts one syllable per digit or period,
                ' capped at 6; a leading sign counts nothing. Worked: "1999" gives 4, "3.5" gives
                ' 3, "+25" gives 2.
                For n2 = 2 To nl
                    s1 = Mid(st, n2, 1)
                    sno = chk_char(s1, 1)
                    If sno = 3 Then
                        n = n + 1
                    End If
                Next n2
                If n > 6 Then n = 6

                Return n
            ElseIf sno = 5 Then

                ' A word starting with any other character counts as exactly one syllable.
                n = 1
                Return n

            End If

            nl = Len(st)
            If nl = 1 Then
                n = 1

            Else
                n = 0

                n1 = 0
                n3 = 0
                n4 = 0
                n5 = 0
                s2 = ""
                s3 = ""
                s4 = ""
                s5 = ""

                ' s2 to s5 hold the previous one to four letters, nearest first, and n1, n3, n4,
                ' n5 their classes, so every pattern below reads backwards: s1 = "n", s2 = "o", s3
                ' = "i" is the text "ion". Only the first letter uses mode 1, so "y" is a
                ' consonant at the start of a word and a vowel elsewhere.
                For n2 = 1 To nl
                    s1 = Mid(st, n2, 1)
                    If n2 = 1 Then
                        sno = chk_char(s1, 1)
                    Else
                        sno = chk_char(s1, 2)
                    End If

                    ' A vowel after a consonant is not counted here unless it ends the word; it is
                    ' counted later at the consonant that closes it. A second vowel in a row adds
                    ' one and the consonant after such a pair adds nothing, so "oa" in "boat" adds
                    ' 1 in total.
                    If sno = 1 Then
                        If s2 = "u" And s3 = "s" And s4 = "u" Then
                            n = n + 1
                        ElseIf s2 = "i" And s3 = "d" And s4 = "u" Then
                            n = n + 1
                        End If


                        If Not n1 = 1 Then

                            ' At the end of the word a vowel other than "e" always adds one. A
                            ' final "e" adds one only after "r" or "l" when the letter before that
                            ' is not a vowel, as in "table". A final "y" in "tely", "fely" or
                            ' "kely" adds nothing.
                            If n2 = nl Then
                                If s1 = "y" And s2 = "l" And s3 = "e" And (s4 = "t" Or s4 = "f" Or s4 = "k") Then
                                ElseIf s1 <> "e" Then
                                    n = n + 1
                                ElseIf s1 = "e" And s2 = "r" And Not n3 = 1 Then
                                    n = n + 1
                                ElseIf s1 = "e" And s2 = "l" And Not n3 = 1 Then
                                    n = n + 1
                                End If
                            End If

                        Else
                            If n1 = 1 Then
                                If Not n3 = 1 Then
                                    n = n + 1
                                    If s1 = "e" And s2 = "u" And s3 = "g" And s4 = "n" Then
                                        n = n - 1
                                    ElseIf n2 = nl And s1 = "e" And s2 = "u" And s3 = "q" Then

                                        n = n - 1
                                    End If
                                Else
                                    If n3 = 1 Then
                                        If Not n4 = 1 Then
                                            n = n + 1
                                            If s1 = "e" And s2 = "y" And s3 = "e" Then
                                                n = n - 1
                                            ElseIf s1 = "u" And s2 = "a" And s3 = "e" Then
                                                n = n - 1
                                            ElseIf s1 = "u" And s2 = "o" And s3 = "e" Then
                                                n = n - 1
                                            ElseIf s1 = "a" And s2 = "y" And s3 = "a" Then
                                                n = n - 1
                                            End If
                                        End If
                                    End If
                                End If

                                If s1 = "o" And s2 = "i" And s3 = "d" Then
                                    n = n + 1
                                ElseIf s1 = "a" And s2 = "i" And Not s3 = "c" Then
                                    n = n + 1
                                ElseIf s1 = "a" And s2 = "u" And (s3 = "t" Or s3 = "d") Then
                                    n = n + 1
                                ElseIf s1 = "i" And s2 = "u" And s3 = "l" Then
                                    n = n + 1
                                ElseIf s1 = "i" And s2 = "o" And (s3 = "c" Or s3 = "r") Then
                                    n = n + 1
                                ElseIf s1 = "i" And s2 = "e" And s3 = "b" Then
                                    n = n + 1
                                ElseIf s1 = "i" And s2 = "y" Then
                                    n = n + 1
                                ElseIf s1 = "o" And s2 = "o" And s3 = "c" Then
                                    n = n + 1
                                ElseIf s1 = "o" And s2 = "y" Then
                                    n = n + 1
                                ElseIf s1 = "u" And s2 = "i" Then
                                    n = n + 1
                                ElseIf s1 = "u" And s2 = "o" And s3 = "i" And s4 = "c" Then
                                    n = n - 1
                                End If
                            End If

                        End If
                    Else
                        If s1 = "n" And s2 = "o" And s3 = "i" Then
                            If Not s4 = "c" And Not s4 = "s" And Not s4 = "t" And Not s4 = "g" Then n = n + 1
                        ElseIf (s1 = "r" Or s1 = "s") And s2 = "o" And s3 = "i" And s4 = "r" Then
                            n = n + 1
                        ElseIf s1 = "r" And s2 = "e" And s3 = "i" And s4 = "h" Then
                            n = n + 1
                        ElseIf s1 = "t" And s2 = "a" And s3 = "i" And s4 = "c" Then
                            n = n + 1
                        ElseIf s1 = "t" And s2 = "e" And s3 = "i" And s4 = "r" Then
                            n = n + 1
                        ElseIf s1 = "l" And s2 = "a" And s3 = "e" And s4 = "r" Then
                            n = n + 1
                        ElseIf s1 = "l" And s2 = "e" And s3 = "u" Then
                            n = n + 1
                        ElseIf Not s1 = "s" And s2 = "s" And s3 = "e" And s4 = "l" Then
                            n = n - 1
                        ElseIf s2 = "s" And s3 = "a" And s4 = "e" And s5 = "r" Then
                            n = n + 1
                        ElseIf s1 = "t" And s2 = "e" And s3 = "i" And s4 = "d" Then
                            n = n + 1
                        ElseIf s1 = "t" And s2 = "a" And s3 = "e" And s4 = "r" And s5 = "c" Then
                            n = n + 1
                        ElseIf n2 = nl Then
                            If s1 = "s" Then
                                If s2 = "e" Then
                                    If s3 = "s" Then n = n + 1
                                ElseIf n1 = 1 Then
                                    If Not n3 = 1 Then n = n + 1
                                End If

                            ElseIf s1 = "d" Then

                                If s2 = "e" Then
                                    If s3 = "t" Then
                                        n = n + 1
                                    ElseIf s3 = "d" Then
                                        n = n + 1
                                    End If

                                ElseIf n1 = 1 And Not n3 = 1 Then
                                    n = n + 1
                                End If
                            ElseIf n1 = 1 And Not n3 = 1 Then
                                n = n + 1
                            End If

                        ElseIf n1 = 1 And Not n3 = 1 Then
                            n = n + 1
                            If s1 = "m" And s2 = "e" And s3 = "t" And s4 = "a" Then
                                ' when meta phoric
                                n = n - 1
                            ElseIf s2 = "e" And s3 = "m" And s4 = "o" And Not s5 = "e" Then
                                'pre:emoment
                                n = n - 1
                            ElseIf s2 = "e" And s3 = "n" And s4 = "o" And Not s5 = "e" Then
                                'pre:emoment
                                n = n - 1
                            ElseIf s2 = "e" And s3 = "v" And s4 = "e" And Not s5 = "s" And Not s5 = "r" Then
                                'pre:emoment
                                n = n - 1
                            ElseIf Not s1 = "s" And s2 = "e" And s3 = "r" And s4 = "o" Then
                                n = n - 1
                            ElseIf s2 = "e" And s3 = "c" And s4 = "a" Then
                                n = n - 1
                            ElseIf s2 = "e" And s3 = "s" And s4 = "u" Then
                                ' pre:esume
                                n = n - 1
                            ElseIf s2 = "e" And s3 = "v" And s4 = "i" Then
                                'pre:evius
                                n = n - 1

                            End If

                        ElseIf n1 = 1 And n3 = 1 Then
                            If s1 <> "r" And s2 = "o" And s3 = "e" And s4 = "g" Then
                                'when egoism
                                n = n + 1
                            ElseIf s1 = "n" And s2 = "e" And s3 = "i" And s4 = "r" And s5 = "e" Then
                                'when neience
                                n = n + 1
                            ElseIf s1 = "n" And s2 = "e" And s3 = "i" And s4 = "c" And s5 = "s" Then
                                'when neience
                                n = n + 1
                            End If

                        End If

                    End If

                    n5 = n4
                    n4 = n3
                    n3 = n1
                    n1 = sno
                    s5 = s4
                    s4 = s3
                    s3 = s2
                    s2 = s1

                Next n2
                ' A word whose letters matched no rule still counts as one syllable.
                If n = 0 Then n = 1
            End If
        End If


        Return n

    End Function

    ''' <summary>
    ''' Splits text into one paragraph per line. A line starting with "#" is skipped, "@" sets the
    ''' grade for the following paragraphs, and "%" keeps the line as a paragraph with pcalc 0;
    ''' other non-blank lines get pcalc 1. Returns 0, or 1 with g_message set.
    ''' </summary>
    Public Function separate_paragraph(ByVal st As String) As Integer
        Dim ns As Integer
        Dim iflag, n, np1 As Integer
        Dim st2, st3 As String
        Dim a As Double


        On Error GoTo err_


        ' Holds up to G_MAXPARAGRAPH + 1 paragraphs until trimmed to g_npara below.
        ReDim pgrade(G_MAXPARAGRAPH)

        ReDim g_paragraph(G_MAXPARAGRAPH)
        ReDim pcalc(G_MAXPARAGRAPH)


        iflag = 0

        st = zentohan(st)
        ' Every line ends in CR LF, whichever of the two the text box gave.
        st = Replace(Replace(st, vbCrLf, vbLf), vbLf, vbCrLf)
        ' A line ending in a backslash is joined to the next before lines are split, so both form
        ' one paragraph.
        st = connect_paragraph(st)

        st = deltab(st)

        ' Runs of three or more spaces shrink to two, not one, since a double space marks a
        ' sentence break later.
        st = deltspace(st)

        ' Must follow deltspace: a colon with two spaces after it keeps only one, so it is not
        ' taken as a sentence break.
        st = change_colon(st)

        ' The last line then ends with a line feed like the others, so the loop picks it up.
        st = st & Chr(13) & vbLf
        ' Grade used until the first "@" line changes it.
        a = 7
        np1 = 0
        ns = 0

        st = deltopspace(st)
        ns = InStr(1, st, vbLf, CompareMethod.Binary)
        st3 = SLeft(st, 1)
        Do While ns > 0
            ' The line without its CR LF.
            st2 = SLeft(st, ns - 2)

            If st3 = "#" Or st3 = "@" Or st3 = "%" Then
                If st3 = "@" Then

                    a = Val(SRight(st2, Len(st2) - 1))

                ElseIf st3 = "%" Then
                    pgrade(np1) = a
                    pcalc(np1) = 0
                    ' The "%" marker becomes its own word, and collapsing double spaces means no
                    ' double space in this line can split it.
                    st2 = Left(st2, 1) & " " & Right(st2, Len(st2) - 1)
                    st2 = deldspace(st2)

                    g_paragraph(np1) = st2

                    np1 += 1
                End If

            Else
                ' A line that is empty or only one or two spaces long is blank.
                If st2 <> "" And st2 <> " " And st2 <> "  " Then
                    pgrade(np1) = a
                    pcalc(np1) = 1
                    g_paragraph(np1) = st2

                    np1 += 1
                End If
            End If

            st = SRight(st, Len(st) - ns)
            st = deltopspace(st)

            ns = InStr(1, st, vbLf, CompareMethod.Binary)
            st3 = SLeft(st, 1)

        Loop
        g_npara = np1

        ReDim Preserve g_paragraph(g_npara - 1)
        ReDim Preserve pgrade(g_npara - 1)
        ReDim Preserve pcalc(g_npara - 1)

        For n = 0 To g_npara - 1
            g_paragraph(n) = deltopspace(g_paragraph(n))

        Next n

        ReDim g_orgparagraph(g_npara - 1)
        For n = 0 To g_npara - 1
            g_orgparagraph(n) = g_paragraph(n)
        Next
        Return 0

err_:

        g_message = "Warning!(separate_paragraph)"

        Return 1
    End Function
    ''' <summary>
    ''' Returns the position of the space that ends the first sentence of st, so the sentence is
    ''' everything before it, or 0 when none is found or on error. ns receives how many further
    ''' characters the caller drops: 1 for a double-space break, so both spaces go, and 0 otherwise.
    ''' </summary>
    Public Function check_sentence(ByVal st As String, ByRef ns As Integer) As Integer
        Dim n As Integer
        Dim n1, n2, n3, n4 As Integer
        Dim st3 As String
        Dim st2 As String
        Dim nn(6), snn, eflag As Integer

        On Error GoTo err_

        n = 0
        n4 = 1

Line_re:
        nn(0) = InStr(n4, st, "  ", CompareMethod.Binary)
        nn(1) = InStr(n4, st, ". ", CompareMethod.Binary)
        nn(2) = InStr(n4, st, "? ", CompareMethod.Binary)
        nn(3) = InStr(n4, st, "! ", CompareMethod.Binary)
        nn(4) = InStr(n4, st, ".""" & " ", CompareMethod.Binary)
        nn(5) = InStr(n4, st, "?""" & " ", CompareMethod.Binary)
        nn(6) = InStr(n4, st, "!""" & " ", CompareMethod.Binary)

        ' 1000 stands for no break found, so a break at position 1000 or later is never chosen.
        n1 = 1000
        n2 = -1

        If nn(0) < n1 And nn(0) > 0 Then
            n1 = nn(0)
            n2 = 0
        End If

        ' "?" and "!" end a sentence only when the next character is a capital A to Z.
        If nn(2) + 1 < n1 And nn(2) > 0 Then
            st2 = Mid(st, nn(2) + 2, 1)
            If Asc(st2) >= 65 And Asc(st2) <= 90 Then
                n1 = nn(2) + 1
                n2 = 2
            End If
        End If

        If nn(3) + 1 < n1 And nn(3) > 0 Then
            st2 = Mid(st, nn(3) + 2, 1)
            If Asc(st2) >= 65 And Asc(st2) <= 90 Then
                n1 = nn(3) + 1
                n2 = 3
            End If
        End If

        snn = 4

        ' A double quote after ".", "?" or "!" ends the sentence on the space after the quote,
        ' keeping the quote in the sentence.
        Do While snn <= 6
            If nn(snn) + 2 < n1 And nn(snn) > 0 Then
                n1 = nn(snn) + 2
                n2 = snn
            End If
            snn += 1
        Loop
        n3 = n1
        n4 = n2

        ' The period is tested last. ". " is a break unless a capital follows and the word before
        ' it is an abbreviation.
        If nn(1) + 1 < n1 And nn(1) > 0 Then
            n1 = nn(1) + 1
            n2 = 1
        End If

        If n2 = 1 Then

            st2 = Mid(st, n1 + 1, 1)
            If Not (Asc(st2) >= 65 And Asc(st2) <= 90) Then GoTo period_break

            ' The word before the period is taken from the last space, so it includes the period
            ' itself: list entries must be stored lowercase with their period, in the form "mr.".
            eflag = InStrRev(st, " ", n1 - 1, CompareMethod.Binary)
            If eflag = 0 Then
                st3 = Mid(st, 1, n1 - 1)
            Else
                st3 = Mid(st, eflag + 1, n1 - 1 - eflag)
            End If
            n = 0
            For snn = 0 To g_maxabbdic - 1
                If g_abbdic(snn) = LCase(del_topquote(st3)) Then
                    n = 1
                    Exit For
                End If
            Next snn

            If n = 0 Then GoTo period_break

            ' An abbreviation is not a break: searching restarts after its space and all
            ' candidates are found again from there.
            n4 = n1 + 1
            GoTo Line_re

period_break:

        End If


        If n2 = -1 Then
            check_sentence = 0
            ns = 0
        ElseIf n2 = 0 Then
            check_sentence = n1
            ns = 1
        ElseIf n2 >= 1 Then
            check_sentence = n1
            ns = 0
        End If

        Exit Function

err_:
        Return 0

    End Function
    Public Function separate_sentence() As Integer
        Dim nsp, nsp1 As Integer
        Dim n, n1 As Integer
        Dim st2 As String
        On Error GoTo err_

        ReDim sgrade(G_MAXSENTENCE)
        ReDim scalc(G_MAXSENTENCE)


        ReDim g_sentence(G_MAXSENTENCE)

        ReDim g_npsent(g_npara - 1)

        nsp = 0

        For nsp1 = 0 To g_npara - 1
            g_npsent(nsp1) = 0
            ' The two appended spaces make the last sentence end at a double-space break even
            ' without final punctuation.
            st2 = g_paragraph(nsp1) & "  "

            ' With g_separate at 0 only double spaces divide sentences; otherwise check_sentence
            ' also splits at punctuation.
            If g_separate = 0 Then
                n = InStr(1, st2, "  ", CompareMethod.Binary)
                n1 = 1
            Else

                n = check_sentence(st2, n1)
            End If

            Do While n > 0
                g_sentence(nsp) = SLeft(st2, n - 1)
                ' Each sentence inherits its paragraph's grade and calculation flag.
                sgrade(nsp) = pgrade(nsp1)
                scalc(nsp) = pcalc(nsp1)

                nsp += 1
                g_npsent(nsp1) += 1

                ' Drops the sentence plus its separator, n + n1 characters in all.
                st2 = SRight(st2, Len(st2) - (n + n1))
                If g_separate = 0 Then
                    n = InStr(1, st2, "  ", CompareMethod.Binary)
                    n1 = 1
                Else
                    n = check_sentence(st2, n1)
                End If
            Loop


        Next nsp1
        g_nsent = nsp

        ReDim Preserve g_sentence(g_nsent - 1)
        ReDim Preserve sgrade(g_nsent - 1)
        ReDim Preserve scalc(g_nsent - 1)

        ' set_sylldiff counts words and syllables from this copy, so it must be taken before
        ' change_sentence rewrites g_sentence.
        ReDim g_orgsentence(g_nsent - 1)
        For n = 0 To g_nsent - 1
            g_orgsentence(n) = g_sentence(n)
        Next

        Return 0

err_:

        g_message = "Warning!(separate_sentence)"

        Return 1
    End Function
    Public Function change_sentence() As Integer
        Dim nsp As Integer
        Dim st2 As String
        On Error GoTo err_

        For nsp = 0 To g_nsent - 1

            ' Order matters: change_first runs before change_number, which would turn "1st" into
            ' "\n st"; sep_apos precedes del_quote, which removes every apostrophe; change_number
            ' follows the punctuation steps so numbers stand as separate tokens; deldspace removes
            ' the doubled spaces the earlier steps insert.
            st2 = g_sentence(nsp)
            st2 = sep_hyphen(st2)
            st2 = change_first(st2)
            st2 = sep_paren(st2)
            st2 = sep_apos(st2)
            st2 = del_quote(st2)
            st2 = sep_comma(st2)
            st2 = sep_lastpiriod(st2)
            st2 = change_number(st2)

            st2 = deldspace(st2)
            g_sentence(nsp) = st2

        Next nsp
        Return 0

err_:
        g_message = "Warning!(change_sentence)"
        Return 1

    End Function
    ''' <summary>
    ''' Splits each sentence on single spaces into g_word, then trims columns to the longest
    ''' sentence. An empty sentence gets 0 words.
    ''' </summary>
    Public Function separate_words() As Integer
        Dim st1 As String
        Dim n, nw, n1 As Integer

        On Error GoTo err_

        ReDim g_word(g_nsent - 1, G_MAXWORD)
        ReDim g_snword(g_nsent)
        For n = 0 To g_nsent - 1
            st1 = g_sentence(n)
            nw = 0
            n1 = InStr(1, st1, " ", CompareMethod.Binary)
            If n1 = 0 And Not st1 = "" Then

                g_word(n, nw) = st1
                nw += 1
            Else

                Do While n1 > 0

                    g_word(n, nw) = SLeft(st1, n1 - 1)
                    nw += 1
                    st1 = SRight(st1, Len(st1) - n1)
                    n1 = InStr(1, st1, " ", CompareMethod.Binary)
                Loop
                If st1 <> "" Then
                    g_word(n, nw) = st1
                    nw += 1
                End If
            End If
            g_snword(n) = nw
        Next n

        g_maxwords = 0
        For n = 0 To g_nsent - 1
            If g_snword(n) > g_maxwords Then g_maxwords = g_snword(n)
        Next n
        ReDim Preserve g_word(g_nsent - 1, g_maxwords - 1)
        Return 0

err_:
        g_message = "Warning!(separate_words)"
        Return 1


    End Function

    Public Function org_trans() As Integer
        Dim nsent, n, nw As Integer
        Dim nsp As Integer
        Dim sno As Integer

        On Error GoTo err_

        ' Sized to G_MAXWORD + 1 columns, so every index below g_snword fits even though g_word
        ' was trimmed.
        ReDim g_transword(g_nsent - 1, G_MAXWORD)
        ReDim g_difficult(g_nsent - 1, G_MAXWORD)

        ReDim g_wfreq(g_maxdic - 1)
        For n = 0 To g_maxdic - 1
            g_wfreq(n) = 0
        Next n

        For nsp = 0 To g_nsent - 1
            For nw = 0 To 100
                g_difficult(nsp, nw) = G_DIFF
            Next nw
        Next nsp

        For nsent = 0 To g_nsent - 1
            For nw = 0 To g_snword(nsent) - 1
                sno = set_org(nsent, nw)
                If sno = 1 Then GoTo err_
            Next
        Next

        ' Words still at G_DIFF whose first character is a capital A through Z get G_PNDIFF
        ' instead.
        For nsent = 0 To g_nsent - 1
            For nw = 0 To g_snword(nsent) - 1
                If g_difficult(nsent, nw) = G_DIFF And g_word(nsent, nw) <> "" Then
                    sno = Asc(SLeft(g_word(nsent, nw), 1))
                    If sno >= 65 And sno <= 90 Then g_difficult(nsent, nw) = G_PNDIFF

                End If
            Next nw
        Next nsent

        Return 0

err_:

        g_message = "Warning(org_trans)"
        Return 1
    End Function
    ''' <summary>
    ''' Looks up word q of sentence p: sets its headword in g_transword and difficulty in
    ''' g_difficult, counts the hit in g_wfreq, and with g_setmydic at 1 keeps in g_mydic the lowest
    ''' sentence grade the word appeared in. Without a match the lowercased word is its own headword
    ''' and the difficulty set before lookup stays.
    ''' </summary>
    Public Function set_org(ByVal p As Integer, ByVal q As Integer) As Integer
        Dim n, nc As Integer
        Dim n_flag As Integer
        Dim pnt As String
        Dim stno_pnt, stmin_pnt, stmax_pnt As Integer

        On Error GoTo err_

        pnt = LCase(g_word(p, q))
        ' A single character with code 33 to 64 costs 0 and the number marker costs G_NDIFF; a
        ' dictionary match below overrides both.
        If Len(pnt) = 1 And Asc(pnt) >= 33 And Asc(pnt) <= 64 Then g_difficult(p, q) = 0

        If pnt = "\n" Then g_difficult(p, q) = G_NDIFF

        ' A trailing "@" marks a word for G_PNDIFF; the marker is removed from g_word.
        If SRight(pnt, 1) = "@" Then
            g_difficult(p, q) = G_PNDIFF
            pnt = SLeft(g_word(p, q), Len(g_word(p, q)) - 1)
            g_word(p, q) = pnt
        End If

        n_flag = 0
        ' g_sdic entries are scanned in full first, since their forms may start with another
        ' letter than the headword's bucket.
        For n = 0 To g_maxsdic - 1
            For nc = 2 To g_ndic(g_sdic(n)) - 1
                If pnt = g_dic(nc, g_sdic(n)) Then

                    g_transword(p, q) = g_dic(2, g_sdic(n))
                    g_difficult(p, q) = Val(g_dic(0, g_sdic(n)))
                    g_wfreq(g_sdic(n)) += 1
                    If g_setmydic = 1 Then
                        ' A value still at g_defdiff counts as unset and is always replaced.
                        If sgrade(p) < Val(g_mydic(0, g_sdic(n))) Or Val(g_mydic(0, g_sdic(n))) = g_defdiff Then

                            g_mydic(0, g_sdic(n)) = Format(sgrade(p), "0.00")
                        End If
                    End If

                    n_flag = 1
                    Exit For
                End If
            Next nc
            If n_flag = 1 Then Exit For
        Next n

        If n_flag = 1 Then
            Exit Function
        End If


        n_flag = 0

        stno_pnt = Asc(LCase(SLeft(g_word(p, q), 1))) - 96
        If stno_pnt <= 0 Or stno_pnt >= 27 Then stno_pnt = 0

        stmin_pnt = g_windex(0, stno_pnt)
        stmax_pnt = g_windex(1, stno_pnt)
        ' Keeps the loop empty for a letter with no entries: -1 to -2 never runs.
        If stmax_pnt = -1 Then stmax_pnt = -2
        For n = stmin_pnt To stmax_pnt

            For nc = 2 To g_ndic(g_wsort(n)) - 1

                If pnt = g_dic(nc, g_wsort(n)) Then

                    g_transword(p, q) = g_dic(2, g_wsort(n))
                    g_difficult(p, q) = Val(g_dic(0, g_wsort(n)))
                    g_wfreq(g_wsort(n)) += 1
                    If g_setmydic = 1 Then
                        If sgrade(p) < Val(g_mydic(0, g_wsort(n))) Or Val(g_mydic(0, g_wsort(n))) = g_defdiff Then
                            g_mydic(0, g_wsort(n)) = Format(sgrade(p), "0.00")
                        End If
                    End If


                    n_flag = 1
                    Exit For
                End If
            Next nc
            If n_flag = 1 Then Exit For
        Next n

        If n_flag = 0 Then g_transword(p, q) = LCase(g_word(p, q))

        Return 0

err_:

        Return 1

    End Function

    ''' <summary>
    ''' Compares an idiom pattern word st1 with a text word st2. "*" matches any word; "*xyz"
    ''' matches any word longer than one character ending in "xyz", so "*self" matches "himself";
    ''' "\s" in the text matches be, have or do; "\d" matches have, would, should or do.
    ''' </summary>
    Private Function wcomp(ByVal st1 As String, ByVal st2 As String) As Integer
        Dim n As Integer

        If st1 = st2 Then
            Return 1
        ElseIf st2 = "\s" And (st1 = "be" Or st1 = "have" Or st1 = "do") Then
            Return 1
        ElseIf st2 = "\d" And (st1 = "have" Or st1 = "would" Or st1 = "should" Or st1 = "do") Then
            Return 1
        ElseIf st1 = "*" Then
            Return 1
        ElseIf SLeft(st1, 1) = "*" And Len(st1) > 1 And Len(st2) > 1 Then
            n = Len(st1) - 1
            If SRight(st1, n) = SRight(st2, n) Then
                Return 1
            Else
                Return 0
            End If
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Finds idioms starting at each word and adds their difficulties to g_sidiff. Every matching
    ''' entry counts, so overlapping idioms add up. g_ihit lists the columns of each hit, hits
    ''' separated by commas.
    ''' </summary>
    Public Function chk_idiom() As Integer
        Dim n, nsp, ns, nw, ninc, n2, n3 As Integer
        Dim ninc1, nincf, stno_pnt, stmin_pnt, stmax_pnt As Integer
        Dim stno_pnt2, stmin_pnt1, stmax_pnt1 As Integer
        Dim stmin_pnt2, stmax_pnt2 As Integer
        On Error GoTo err_

        ReDim g_sidiff(g_nsent - 1)
        ReDim g_ihit(g_nsent - 1)

        For nsp = 0 To g_nsent - 1
            g_sidiff(nsp) = 0
            g_ihit(nsp) = ""

            For nw = 0 To g_snword(nsp) - 1
                stno_pnt = Asc(LCase(SLeft(g_word(nsp, nw), 1))) - 96
                If stno_pnt <= 0 Or stno_pnt >= 27 Then stno_pnt = 0

                stno_pnt2 = Asc(SLeft(g_transword(nsp, nw), 1)) - 96
                If stno_pnt2 <= 0 Or stno_pnt2 >= 27 Then stno_pnt2 = 0

                ' When the word and its headword start with the same letter only that bucket is
                ' searched; otherwise the whole list is walked and the test below keeps entries
                ' from either letter's bucket.
                If stno_pnt = stno_pnt2 Then
                    stmin_pnt = g_iindex(0, stno_pnt)
                    stmax_pnt = g_iindex(1, stno_pnt)
                    If stmax_pnt = -1 Then stmax_pnt = -2
                Else
                    stmin_pnt = 0
                    stmax_pnt = g_maxidic - 1
                End If


                stmin_pnt1 = g_iindex(0, stno_pnt)
                stmax_pnt1 = g_iindex(1, stno_pnt)

                stmin_pnt2 = g_iindex(0, stno_pnt2)
                stmax_pnt2 = g_iindex(1, stno_pnt2)

                For ninc = stmin_pnt To stmax_pnt

                    If ninc >= stmin_pnt1 And ninc <= stmax_pnt1 Or ninc >= stmin_pnt2 And ninc <= stmax_pnt2 Then
                        ns = 0
                        ' The first idiom word may match either the text word or its headword.
                        If wcomp(g_idic(1, g_isort(ninc)), LCase(g_word(nsp, nw))) = 1 Or wcomp(g_idic(1, g_isort(ninc)), g_transword(nsp, nw)) = 1 Then

                            ns = 1
                            nincf = 0

                            ' A "*" in an idiom stands for zero to G_ASTA text words. Matching "*"
                            ' itself steps back one (n -= 1), so the next pattern word is tried at
                            ' the same text word, and each failure after a "*" skips one more
                            ' word; nincf carries the skipped count forward. A trailing "*" still
                            ' needs one more word in the sentence.
                            For ninc1 = 1 To g_nidic(g_isort(ninc)) - 2

                                n = 0
                                Do While n <= G_ASTA
                                    ' Running past the last word of the sentence fails the match.
                                    If nw + ninc1 + nincf + n > g_snword(nsp) - 1 Then
                                        ns = 0

                                        Exit Do
                                    End If

                                    If wcomp(g_idic(ninc1 + 1, g_isort(ninc)), LCase(g_word(nsp, nw + ninc1 + nincf + n))) = 1 Or wcomp(g_idic(ninc1 + 1, g_isort(ninc)), g_transword(nsp, nw + ninc1 + nincf + n)) = 1 Then
                                        If g_idic(ninc1 + 1, g_isort(ninc)) = "*" Then
                                            n -= 1

                                        End If
                                        Exit Do
                                    Else
                                        If g_idic(ninc1, g_isort(ninc)) = "*" Then
                                            n += 1
                                        Else
                                            ns = 0
                                            Exit Do
                                        End If
                                    End If
                                    If n > G_ASTA Then ns = 0

                                Loop
                                nincf += n
                                If ns = 0 Then Exit For

                            Next ninc1

                        End If
                        If ns = 1 Then

                            If g_setmyidic = 1 Then
                                If sgrade(nsp) < Val(g_myidic(0, g_isort(ninc))) Or Val(g_myidic(0, g_isort(ninc))) = g_defidiff Then

                                    g_myidic(0, g_isort(ninc)) = Format(sgrade(nsp), "0.00")
                                End If
                            End If

                            ' Column 0 is the difficulty, "-1" when the idiom line had no comma.
                            g_sidiff(nsp) = g_sidiff(nsp) + Val(g_idic(0, g_isort(ninc)))
                            g_ifreq(g_isort(ninc)) += 1

                            For n2 = 0 To g_nidic(g_isort(ninc)) - 1
                                g_ihit(nsp) = g_ihit(nsp) & " " & g_idic(n2, g_isort(ninc))
                            Next n2
                            g_ihit(nsp) = g_ihit(nsp) & ","
                        End If
                    End If

                Next ninc

            Next nw
            ' Drops the final comma.
            n3 = Len(g_ihit(nsp))
            If n3 > 1 Then g_ihit(nsp) = SLeft(g_ihit(nsp), n3 - 1)

        Next nsp

        Return 0

err_:
        g_message = "Warning!(chk_idiom)"
        Return 1

    End Function
    ''' <summary>
    ''' Counts from g_orgsentence, the text before change_sentence, so contractions and numbers
    ''' count as written. Words are space-separated pieces; for syllables hyphenated parts count
    ''' separately, commas are dropped and one final ".", "?" or "!" is removed first.
    ''' </summary>
    Public Function set_sylldiff() As Integer
        Dim n, nsp As Integer
        Dim st1, st2 As String

        On Error GoTo err_

        ReDim g_ssyll(g_nsent - 1)
        ReDim g_sword(g_nsent - 1)

        For nsp = 0 To g_nsent - 1
            st2 = g_orgsentence(nsp)

            ' The appended space ends the last word so the loop counts it; two spaces in a row
            ' count as an extra word.
            st2 = st2 & " "
            g_sword(nsp) = 0

            n = InStr(1, st2, " ", CompareMethod.Binary)
            If n = 0 Then
                g_sword(nsp) = 1
            Else
                Do While n > 0
                    g_sword(nsp) = g_sword(nsp) + 1

                    st2 = SRight(st2, Len(st2) - n)
                    n = InStr(1, st2, " ", CompareMethod.Binary)
                Loop

            End If

            st2 = g_orgsentence(nsp)

            st2 = sep_hyphen(st2)

            st2 = del_comma(st2)

            st2 = del_lastpiriod(st2)

            st2 = st2 & " "

            g_ssyll(nsp) = 0
            n = InStr(1, st2, " ", CompareMethod.Binary)

            If n = 0 Then
                g_ssyll(nsp) = g_ssyll(nsp) + count_syll(st2)
            Else

                Do While n > 0
                    st1 = SLeft(st2, n - 1)
                    g_ssyll(nsp) = g_ssyll(nsp) + count_syll(st1)

                    st2 = SRight(st2, Len(st2) - n)
                    n = InStr(1, st2, " ", CompareMethod.Binary)

                Loop

            End If

        Next nsp

        Return 0

err_:

        g_message = "Warning!(set_sylldiff)"
        Return 1

    End Function
    ''' <summary>
    ''' Stable bubble sort of the first no elements of a, ascending for mode 0 and descending
    ''' otherwise; a is sorted in place and b gets the original index at each sorted position.
    ''' Worked: a = {3, 1, 3, 2} ends as {1, 2, 3, 3} with b = {1, 3, 0, 2}.
    ''' </summary>
    Public Function ibubble_sort(ByRef no As Integer, ByRef a() As Integer, ByRef b() As Integer, ByRef mode As Integer) As Integer
        Dim cflag As Boolean
        Dim i, j, k, m, a1, a2 As Integer

        On Error GoTo err_

        For m = 0 To no - 1
            b(m) = m
        Next
        k = no - 1
        Do While k >= 0
            j = -1
            For i = 1 To k
                If mode = 0 Then
                    cflag = (a(i - 1) > a(i))
                Else
                    cflag = (a(i - 1) < a(i))
                End If
                If cflag Then
                    j = i - 1

                    a1 = a(j)
                    a(j) = a(i)
                    a(i) = a1

                    a2 = b(j)
                    b(j) = b(i)
                    b(i) = a2
                End If
            Next i
            ' Positions after the last swap are already in order, so the next pass stops there; a
            ' pass without a swap leaves j at -1 and ends the loop.
            k = j
        Loop

        Return 0

err_:
        g_message = "ソート処理に問題があります。(ibubble_sort)"
        Return 1
    End Function
    ''' <summary>
    ''' Punctuation and markers add whatever difficulty set_org gave them.
    ''' </summary>
    Public Function set_difficult() As Integer
        Dim a, b As Integer

        On Error GoTo err_
        ReDim g_sdiff(g_nsent - 1)

        For a = 0 To g_nsent - 1
            g_sdiff(a) = 0
            For b = 0 To g_snword(a) - 1
                g_sdiff(a) = g_sdiff(a) + g_difficult(a, b)
            Next b

        Next a
        Return 0

err_:
        g_message = "Warning!(set_difficult)"

        Return 1

    End Function
    ''' <summary>
    ''' Totals sentence figures per paragraph, then for the whole text. c walks sentences in order,
    ''' so g_npsent must give each paragraph's count in order and sum to g_nsent.
    ''' </summary>
    Public Function set_result() As Integer
        Dim a, b, c As Integer

        On Error GoTo err_

        ReDim g_pword(g_npara - 1)
        ReDim g_psyll(g_npara - 1)
        ReDim g_pdiff(g_npara - 1)
        ReDim g_pidiff(g_npara - 1)

        c = 0

        g_tword = 0
        g_tsyll = 0
        g_tdiff = 0
        g_tidiff = 0

        For a = 0 To g_npara - 1
            g_pword(a) = 0
            g_psyll(a) = 0
            g_pdiff(a) = 0
            g_pidiff(a) = 0
            For b = 0 To g_npsent(a) - 1

                g_pword(a) = g_pword(a) + g_sword(c)
                g_psyll(a) = g_psyll(a) + g_ssyll(c)
                g_pdiff(a) = g_pdiff(a) + g_sdiff(c)
                g_pidiff(a) = g_pidiff(a) + g_sidiff(c)

                c = c + 1

            Next b

            g_tword = g_tword + g_pword(a)
            g_tsyll = g_tsyll + g_psyll(a)
            g_tdiff = g_tdiff + g_pdiff(a)
            g_tidiff = g_tidiff + g_pidiff(a)
        Next a
        Return 0
err_:
        g_message = "Warning!(set_result)"
        Return 1

    End Function

    Public Function set_exp2(ByVal st As String) As String

        Dim st1 As String

        On Error GoTo err_

        st1 = st

        st1 = DelSpace(st1)
        st1 = UCase(st1)
        st1 = Mutil.add0(st1)

        st1 = Mutil.invPorland(st1)

        Return st1

' On error returns an empty string and sets g_message.
err_:

        g_message = "数式評価に問題があります。(set_exp2)"
        Return ""

    End Function
End Module
