''' <summary>
''' The rules the jobs rest on, run through the program's own functions after its main window has
''' loaded the tables.
''' </summary>
Public Class RuleTests
    Inherits UiTest

    ''' <summary>
    ''' Building the main window loads the tables that the rule functions below read.
    ''' </summary>
    Private ReadOnly main As New frmReadLight()

    ''' <summary>
    ''' Puts the text through the Result button and returns what the result box then shows.
    ''' </summary>
    Private Function Result(ByVal text As String) As String
        main.txtData.Text = text
        main.cmdResult.PerformClick()
        Return main.txtResult.Text
    End Function

    Private Shared Function Words() As String()
        Return Enumerable.Range(0, g_snword(0)).Select(Function(i) g_word(0, i)).ToArray()
    End Function

    <Fact>
    Public Sub Paragraphs_SkipHashLinesTakeGradesKeepPercentApartAndJoinBackslashLines()
        ' The #note line is dropped, @3 sets grade 3 for the paragraphs after it, the backslash
        ' joins its line to the next, and both CrLf and Lf end lines; a return of 0 means success.
        Assert.Equal(0, separate_paragraph("The dog went." & vbCrLf & vbCrLf & "#note" & vbCrLf & "@3" & vbCrLf &
                                           "We can not \" & vbLf & "go on." & vbLf & vbLf & "%I looked."))
        Assert.Equal({"The dog went.", "We can not go on.", "% I looked."}, g_paragraph)
        ' The first paragraph, which comes before any @ line, has grade 7; the % paragraph is the
        ' one with pcalc 0.
        Assert.Equal({7.0, 3.0, 3.0}, pgrade)
        Assert.Equal({1, 1, 0}, pcalc)
    End Sub

    <Fact>
    Public Sub PercentParagraphs_StayOutOfTheMeanAndTheGrid()
        Analyse(Sentences(0) & vbCrLf & "%" & Sentences(2))
        ' The three rows are the first sentence, Mean and Y.Level. Mean is 1.78, that sentence's
        ' own value, so the % sentence adds nothing.
        Assert.Equal(3, g_frmResultGrid2.grdData.RowCount)
        Assert.Equal("1.78", g_frmResultGrid2.grdData(0, 1).Value)
    End Sub

    <Fact>
    Public Sub Sentences_EndAtMarksBeforeCapitalsButNotAfterAbbreviations()
        ' Mr. does not end a sentence and neither does a ? before lowercase yes; a closing quote
        ' stays with its sentence, and a double space splits even without a mark.
        Dim cases As (String, String())() = {
            ("Mr. Smith came. He left.", {"Mr. Smith came.", "He left."}),
            ("Is it? yes it is! Go now.", {"Is it? yes it is!", "Go now."}),
            ("He said ""Stop."" Then he left.", {"He said ""Stop.""", "Then he left."}),
            ("One  two", {"One", "two"})}
        For Each c In cases
            separate_paragraph(c.Item1)
            separate_sentence()
            Assert.Equal(c.Item2, g_sentence)
        Next
    End Sub

    <Fact>
    Public Sub Words_SplitContractionsHyphensBracketsOrdinalsAndNumbers()
        ' can't and doesn't become can not and does not, we'll becomes we will, 's and 'd split
        ' off as \s and \d, and punctuation becomes its own token. Numbers, including 3-4, and the
        ' hyphen in well-known become \n, and 1st becomes first.
        Dim cases = {
            ("I can't go, he doesn't.", "I can not go , he does not ."),
            ("He's here and I'd go; we'll see.", "He \s here and I \d go ; we will see ."),
            ("A well-known man (3-4 times).", "A well \n known man ( \n times ) ."),
            ("The 1st box weighs 10kg, not A4.", "The first box weighs \n kg , not A \n .")}
        For Each c In cases
            ' Sets up the one-sentence state that change_sentence works on, since no paragraph
            ' step runs here.
            ReDim g_sentence(0)
            g_nsent = 1
            g_sentence(0) = c.Item1
            Assert.Equal(0, change_sentence())
            Assert.Equal(c.Item2, g_sentence(0))
        Next
    End Sub

    <Fact>
    Public Sub Syllables_FollowTheLetterPatternsAndCountDigits()
        Dim cases = {("table", 2), ("cake", 1), ("happy", 2), ("boat", 1), ("station", 2), ("lion", 2),
                     ("wanted", 2), ("looked", 1), ("horses", 2), ("beautiful", 3), ("park.", 1),
                     ("1999", 4), ("1234567", 6), ("+25", 2), ("@home", 1), ("$", 0)}
        For Each c In cases
            ' Digit strings have their own count (1999 gives 4, 1234567 gives 6), a lone $ gives
            ' 0, and the word is the failure message.
            Assert.True(c.Item2 = count_syll(c.Item1), c.Item1)
        Next
    End Sub

    <Fact>
    Public Sub Lookup_FindsFormsThroughTheirHeadwordAndMarksUnknownWords()
        main.txtData.Text = "Tokyo went to 10 zebras."
        ' Tokyo then scores G_PNDIFF's 5 and the number token scores G_NDIFF's 2; went is looked
        ' up through its headword go, and the unknown zebras keeps its form with difficulty 0.
        G_PNDIFF = 5
        G_NDIFF = 2
        main.cmdResult.PerformClick()
        Assert.Equal({"tokyo", "go", "to", "\n", "zebras", "."}, Enumerable.Range(0, 6).Select(Function(i) g_transword(0, i)))
        Assert.Equal({5.0, 1.0, 1.0, 2.0, 0.0, 0.0}, Enumerable.Range(0, 6).Select(Function(i) g_difficult(0, i)))
    End Sub

    <Fact>
    Public Sub Idioms_SkipUpToAstaWordsAndMatchThroughTheHeadword()
        ' look ... at matches across two inserted words but not three, so the third sentence
        ' scores 0, while gave it up in the fourth scores 3.
        Result("I looked at it. I looked very very carefully at it. I looked very very very carefully at it. He gave it up.")
        Assert.Equal({1.0, 1.0, 0.0, 3.0}, g_sidiff)
        Assert.Equal(" 1.0  look * at", g_ihit(0))
    End Sub

    <Fact>
    Public Sub Formula_TakesSignsTermsWithoutStarAndAConstant()
        g_txteval2 = "DIFF"
        g_txteval1 = "2*Words-Syllables+5"
        ' Words and Syllables take the sentence's Words/S and Syll/W, 6 and 1.00, so 2 * 6 - 1 + 5
        ' = 16. Below, -5 + 0.5 * 1.00 + 10 = 5.50, using the second sentence's IDif/S of 1.00.
        Assert.Equal("16.00", Result(Sentences(0)))
        g_txteval1 = "-Words + 0.5 * IDIOMDIFF + 10"
        Assert.Equal("5.50", Result(Sentences(1)))
    End Sub

    <Fact>
    Public Sub Transform_EvaluatesTheExpressionWithDiffInPlace()
        Dim value = Function(expr As String, diff As Double) valexp2(0, set_param(set_exp2(expr), 1, {"DIFF"}, {diff}))
        ' The expected value writes the g_regtrans(0) expression out for DIFF 2.5, checked to nine
        ' places.
        Assert.Equal(4.6579 * Math.Exp(-17.7116 * 0.3716 ^ 2.5) + 1, value(g_regtrans(0), 2.5), 9)
        ' Power binds before the leading minus: -(2^2) + 3 * (1 + 1) = -4 + 6 = 2.
        Assert.Equal(2.0, value("-2^2+3*(1+DIFF)", 1))
        Assert.Equal(-1.0, value("4/(0-DIFF)", 4))
    End Sub

    <Fact>
    Public Sub GradeYear_InterpolatesBetweenMeansAndExtrapolatesBeyond()
        g_parsen = 1
        ' The expected values follow the straight line through 1 at 1.8637 and 2 at 2.4156, so 2.0
        ' maps to about 1.247, and 1.0 extends the line below to about -0.565. For 5.0 the line
        ' runs through 4 at 3.6136 and 5 at 4.0542, giving about 7.147.
        Assert.Equal((2.0 - 1.8637) / (2.4156 - 1.8637) + 1, chk_styear(2.0), 9)
        Assert.Equal(3.0, chk_styear(2.7756), 9)
        Assert.Equal((1.0 - 1.8637) / (2.4156 - 1.8637) + 1, chk_styear(1.0), 9)
        Assert.Equal((5.0 - 3.6136) / (4.0542 - 3.6136) + 4, chk_styear(5.0), 9)
    End Sub

    <Fact>
    Public Sub ErrorPaths_ReturnOneAndSayWhere()
        ' With room for a single paragraph, three lines make separate_paragraph return 1 and name
        ' itself in g_message.
        G_MAXPARAGRAPH = 1
        Assert.Equal(1, separate_paragraph("A." & vbLf & "B." & vbLf & "C."))
        Assert.Equal("Warning!(separate_paragraph)", g_message)

        ' G_MAXWORD + 2 words in one sentence exceed the word limit, so separate_words returns 1.
        separate_paragraph(String.Join(" ", Enumerable.Repeat("a", G_MAXWORD + 2)))
        separate_sentence()
        Assert.Equal(1, separate_words())
        Assert.Equal("Warning!(separate_words)", g_message)

        ' A dictionary line of this shape makes read_wdic_light return 1 with an Error message.
        wdicstring(0) = "1.0,v,a,b,c,d,e,f,g,h,i,j,k"
        Assert.Equal(1, read_wdic_light())
        Assert.Equal("Error(read_wdic_light)", g_message)
    End Sub

End Class
