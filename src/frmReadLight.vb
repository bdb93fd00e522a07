''' <summary>
''' Form that takes pasted or typed text, scores each sentence for difficulty and shows the mean
''' score. On load it builds a 16-colour palette, sets size limits and defaults, loads the word,
''' idiom, abbreviation, difficulty and frequency data, and picks up two formula texts. Both buttons
''' run the same chain of routines in a fixed order, and each returns 1 on failure, which jumps to a
''' message box showing g_message. The chain splits the text into paragraphs, sentences and words,
''' parses the first formula into param, applies it in set_eval, then passes each score through the
''' second formula in set_eval2. The analysis button also fills g_rgriddata for a result grid and,
''' when there are at least 20 scored sentences, bins the grid's Diff column into a histogram for a
''' graph form.
''' </summary>
Public Class frmReadLight
    ''' <summary>
    ''' Final per-sentence difficulty: myeval passed through the transform formula in g_txteval2,
    ''' indexed 0 to g_nsent - 1 like the other sentence arrays.
    ''' </summary>
    Dim myval() As Double
    ''' <summary>
    ''' Per-sentence score from the linear formula whose coefficients set_formula stores in param.
    ''' </summary>
    Dim myeval() As Double
    ''' <summary>
    ''' Flesch Reading Ease per sentence, clamped to 0 to 100.
    ''' </summary>
    Dim feval() As Double
    ''' <summary>
    ''' Flesch–Kincaid grade per sentence, clamped to 0 to 12.
    ''' </summary>
    Dim fkeval() As Double
    ''' <summary>
    ''' Per-paragraph means of myeval, feval and fkeval, indexed 0 to g_npara - 1.
    ''' </summary>
    Dim pmyeval() As Double
    Dim pfeval() As Double
    Dim pfkeval() As Double
    ''' <summary>
    ''' Means over the scored sentences only (see set_eval2); mean_myval is the value the form
    ''' shows.
    ''' </summary>
    Dim mean_myval As Double
    Dim mean_feval As Double
    Dim mean_fkeval As Double
    ''' <summary>
    ''' Number of sentences that entered the means in set_eval2.
    ''' </summary>
    Dim sentno As Integer
    ''' <summary>
    ''' Coefficients of the linear formula, indices 0 to 4: constant, word count, syllables per
    ''' word, difficult words per word, idiom difficulty.
    ''' </summary>
    Dim param(4) As Double

    ''' <summary>
    ''' Histogram state filled by set_freq_ez: s_fn(0) is the number of values binned, s_maxdiv the
    ''' bin count, s_finit the lower edge of the first bin and s_fdx the bin width.
    ''' </summary>
    Dim s_fn() As Integer
    Dim s_fdiv() As Integer
    Dim s_maxdiv As Integer
    ''' <summary>
    ''' s_fdata(0, bin, k) holds, for k = 0, the bin's count; for 1, its percentage; for 2, the
    ''' running count; and for 3, the running percentage.
    ''' </summary>
    Dim s_fdata(,,) As Object
    Dim s_finit As Double
    Dim s_fdx As Double

    Private Sub frmReadLight_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        On Error GoTo Err_

        ' The message box below shows whatever g_message holds when a loader returns 1.
        g_message = "Warning!(frmReadLight)"

        ReDim g_color(15)

        g_color(0) = Color.Black
        g_color(1) = Color.DarkBlue
        g_color(2) = Color.DarkGreen
        g_color(3) = Color.DarkCyan
        g_color(4) = Color.DarkRed
        g_color(5) = Color.DarkMagenta
        g_color(6) = Color.YellowGreen
        g_color(7) = Color.White

        g_color(8) = Color.Gray
        g_color(9) = Color.Blue
        g_color(10) = Color.Green
        g_color(11) = Color.Cyan
        g_color(12) = Color.Red
        g_color(13) = Color.Magenta
        g_color(14) = Color.Yellow
        g_color(15) = Color.Silver

        Me.Show()

        Me.Left = 500
        Me.Top = 200

        ' txtData fills the client area left of pnlMenu with a 5-pixel gap; the Resize handler
        ' repeats this so the box follows the window.
        txtData.Left = 0
        txtData.Top = 0
        txtData.Height = Me.ClientRectangle.Height
        txtData.Width = Me.ClientRectangle.Width - pnlMenu.Width - 5

        ' Upper limits on paragraphs, sentences and words, set before any text is analysed.
        G_MAXPARAGRAPH = 10000
        G_MAXSENTENCE = 30000
        G_MAXWORD = 200

        G_DIFF = 0
        G_PNDIFF = 0
        G_NDIFF = 0
        G_ASTA = 3
        g_separate = 1
        g_newdiff = 1
        g_restextdata = ""

        g_regcurrent = 0
        g_startpath = CurDir$()

        set_wdicstring()
        set_idicstring()
        set_adicstring()


        ' Each loader returns 1 on failure; the first failure skips every later loader and ends in
        ' the message box.
        If read_wdic_light() = 1 Then
            GoTo Err_
        End If

        If read_idic_light() = 1 Then
            GoTo Err_
        End If

        If read_abbdic_light() = 1 Then
            GoTo Err_
        End If

        If read_defdiff_light() = 1 Then
            GoTo Err_
        End If

        ' g_txteval1 is the linear formula that set_formula parses into param, and g_txteval2 is
        ' the transform that set_eval2 applies with the variable DIFF. Both take entry 0 of their
        ' lists.
        g_txteval1 = g_regtext(0)

        g_txteval2 = g_regtrans(0)
        g_cteval = True
        If read_deffreq_light() = 1 Then
            GoTo Err_
        End If

        Exit Sub
Err_:

        MsgBox(g_message, MsgBoxStyle.Exclamation)
        cmdPaste.Focus()

    End Sub

    Sub New()
        MyBase.New()

        ' この呼び出しは、Windows フォーム デザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。  


        Me.Show()


    End Sub

    Private Sub frmReadLight_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        txtData.Left = 0
        txtData.Top = 0
        txtData.Height = Me.ClientRectangle.Height
        txtData.Width = Me.ClientRectangle.Width - pnlMenu.Width - 5

    End Sub

    Private Sub cmdPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPaste.Click

        Dim txt As String

        txt = ""

        Dim data As System.Windows.Forms.IDataObject = _
           System.Windows.Forms.Clipboard.GetDataObject()

        ' If the clipboard holds no text, txt stays empty, so the box is cleared rather than left
        ' as it was.
        If data.GetDataPresent(System.Windows.Forms.DataFormats.Text) Then

            txt = data.GetData(System.Windows.Forms.DataFormats.Text).ToString

        End If

        txtData.Text = txt


    End Sub

    Private Sub cmdResult_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdResult.Click

        On Error GoTo Err_

        g_message = "Warning!(cmdResult)"

        Dim txtsel As String
        Dim ret As Integer

        ' A non-empty selection is analysed on its own; otherwise the whole box is.
        txtsel = txtData.SelectedText

        If txtsel <> "" Then
            ret = separate_paragraph(txtsel)
        Else
            ret = separate_paragraph(txtData.Text)
        End If


        If ret = 1 Then
            GoTo Err_
        End If

        ' The steps must run in this order, since each works on global arrays the previous one
        ' fills; the first step to return 1 stops the chain.
        If separate_sentence() = 1 Then
            GoTo Err_
        End If

        If set_sylldiff() = 1 Then
            GoTo Err_
        End If

        If change_sentence() = 1 Then
            GoTo Err_
        End If

        If separate_words() = 1 Then
            GoTo Err_
        End If

        If org_trans() = 1 Then
            GoTo Err_
        End If

        If set_difficult() = 1 Then
            GoTo Err_
        End If

        If chk_idiom() = 1 Then
            GoTo Err_
        End If

        If set_result() = 1 Then
            GoTo Err_
        End If

        ' set_formula must precede set_eval, which reads param, and set_eval must precede
        ' set_eval2, which reads myeval.
        If set_formula() = 1 Then
            GoTo Err_
        End If

        If set_eval() = 1 Then
            GoTo Err_
        End If

        g_parsen = 1
        If set_eval2() = 1 Then
            GoTo Err_
        End If

        ' Shows the mean over scored sentences to two decimals, or 0.00 when no sentence
        ' qualified.
        txtResult.Text = Format(mean_myval, "0.00")

        Exit Sub
Err_:

        MsgBox(g_message, MsgBoxStyle.Exclamation)

    End Sub

    Private Sub cmdAnalysis_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnalysis.Click

        On Error GoTo Err_
        g_message = "Warning!(cmdAnalysis)"

        Dim txtsel As String
        Dim ret As Integer

        txtsel = txtData.SelectedText

        If txtsel <> "" Then
            ret = separate_paragraph(txtsel)
        Else
            ret = separate_paragraph(txtData.Text)
        End If

        If ret = 1 Then
            GoTo Err_
        End If


        If separate_sentence() = 1 Then
            GoTo Err_
        End If

        If set_sylldiff() = 1 Then
            GoTo Err_
        End If

        If change_sentence() = 1 Then
            GoTo Err_
        End If

        If separate_words() = 1 Then
            GoTo Err_
        End If

        If org_trans() = 1 Then
            GoTo Err_
        End If

        If set_difficult() = 1 Then
            GoTo Err_
        End If

        If chk_idiom() = 1 Then
            GoTo Err_
        End If

        If set_result() = 1 Then
            GoTo Err_
        End If

        If set_formula() = 1 Then
            GoTo Err_
        End If

        If set_eval() = 1 Then
            GoTo Err_
        End If

        g_parsen = 1
        If set_eval2() = 1 Then
            GoTo Err_
        End If

        ' set_resgrid runs before set_histogram because the histogram bins the Diff column of
        ' g_rgriddata.
        If set_resgrid() = 1 Then
            GoTo Err_
        End If

        ' g_rgridrow - 2 is the number of sentence rows in the grid. With fewer than 20, no
        ' histogram is built and any earlier graph form is left untouched.
        If g_rgridrow - 2 < 20 Then
            GoTo skip_histogram
        End If


        If set_histogram() = 1 Then
            GoTo Err_
        End If
skip_histogram:

        txtResult.Text = Format(mean_myval, "0.00")

        Exit Sub
Err_:

        MsgBox(g_message, MsgBoxStyle.Exclamation)


    End Sub

    Private Function set_resgrid() As Integer

        On Error GoTo Err_

        Dim obs As Integer
        Dim i As Integer

        obs = 0
        ' Counts the sentences that get a row: scalc(i) = 1, and the original text is neither
        ' empty nor a lone vbCr.
        For i = 0 To g_nsent - 1
            If scalc(i) = 1 And g_orgsentence(i) <> "" And g_orgsentence(i) <> vbCr Then
                obs = obs + 1
            End If
        Next i

        ' Row 0 is the header, rows 1 to obs hold one sentence each, then come Mean and Y.Level.
        ' ReDim upper bounds are inclusive, so row obs + 2 and column 6 exist.
        g_rgridcol = 6
        g_rgridrow = obs + 2

        ReDim g_rgriddata(g_rgridrow, g_rgridcol)

        g_rgriddata(0, 1) = "Diff"
        g_rgriddata(0, 2) = "Words/S"
        g_rgriddata(0, 3) = "Syll/W"
        g_rgriddata(0, 4) = "WDiff/W"
        g_rgriddata(0, 5) = "IDif/S"

        g_rgriddata(0, 6) = "Sentences"

        Dim cnt As Integer
        Dim tsword As Double
        Dim tsdiffi As Double
        Dim tssylli As Double
        Dim tsdiffw As Double

        cnt = 0
        tsword = 0
        tssylli = 0
        tsdiffw = 0
        tsdiffi = 0

        For i = 0 To g_nsent - 1
            If scalc(i) = 1 And g_orgsentence(i) <> "" And g_orgsentence(i) <> vbCr Then
                ' Column 0 is the 1-based sentence number, so gaps show which sentences were left
                ' out.
                g_rgriddata(cnt + 1, 0) = Format(i + 1)
                g_rgriddata(cnt + 1, 1) = Format(myval(i), "0.00")
                g_rgriddata(cnt + 1, 2) = Format(g_sword(i), "0")
                tsword = tsword + g_sword(i)
                ' The Mean row averages the per-sentence ratios instead of dividing total
                ' syllables by total words. For example, ratios of 3/1 and 10/10 average to 2.00,
                ' whereas 13/11 would give about 1.18.
                g_rgriddata(cnt + 1, 3) = Format(g_ssyll(i) / g_sword(i), "0.00")
                tssylli = tssylli + g_ssyll(i) / g_sword(i)
                g_rgriddata(cnt + 1, 4) = Format(g_sdiff(i) / g_sword(i), "0.00")
                tsdiffw = tsdiffw + g_sdiff(i) / g_sword(i)
                g_rgriddata(cnt + 1, 5) = Format(g_sidiff(i), "0.00")
                tsdiffi = tsdiffi + g_sidiff(i)

                g_rgriddata(cnt + 1, 6) = g_orgsentence(i)

                cnt = cnt + 1
            End If
        Next i

        g_rgriddata(cnt + 1, 0) = "Mean"
        g_rgriddata(cnt + 2, 0) = "Y.Level"

        ' With no sentence rows, the Mean and Y.Level rows keep only their labels.
        If cnt > 0 Then

            g_rgriddata(cnt + 1, 1) = Format(mean_myval, "0.00")
            g_rgriddata(cnt + 1, 2) = Format(tsword / cnt, "0.00")
            g_rgriddata(cnt + 1, 3) = Format(tssylli / cnt, "0.00")
            g_rgriddata(cnt + 1, 4) = Format(tsdiffw / cnt, "0.00")
            g_rgriddata(cnt + 1, 5) = Format(tsdiffi / cnt, "0.00")
            g_rgriddata(cnt + 2, 1) = Format(chk_styear(mean_myval), "0.00")

        End If

        g_loadedit = 0
        g_rgridcaption = "Sentence Difficulty"

        ' The earlier grid form is disposed and replaced by a new one.
        If Not IsNothing(g_frmResultGrid2) Then
            g_frmResultGrid2.Dispose()
        End If

        g_frmResultGrid2 = New frmResultGrid2

        ' Row headers take 70 pixels and the first five columns take 65 each. Column 5 gets the
        ' remaining grid width less 20, e.g. 800 - 395 - 20 = 385 on an 800-pixel grid.
        g_frmResultGrid2.grdData.RowHeadersWidth = 70
        Dim tw As Integer
        tw = 70
        For i = 0 To 4
            g_frmResultGrid2.grdData.Columns.Item(i).Width = 65
            tw = tw + 65
        Next i
        g_frmResultGrid2.grdData.Columns.Item(5).Width = g_frmResultGrid2.grdData.Width - tw - 20

        set_resgrid = 0

        Exit Function
' Any runtime error lands here, and the function returns 1 with its own message.
Err_:
        set_resgrid = 1

        g_message = "Warning!(set_resgrid)"


    End Function

    Private Function set_histogram() As Integer

        Dim i As Integer
        Dim lleft As Double

        On Error GoTo Err_

        ReDim gs_pvardata(0)
        gs_pvarnumber = 1
        gs_pvardata(0) = 2

        ' set_freq_ez fills s_fdata with 7 bins of width 1 starting at 0; it sets g_resgraphcol to
        ' 3, which is reset to 1 just below.
        If set_freq_ez(1) = 1 Then
            GoTo Err_
        End If

        g_resgraphcaption = "Histogram"
        g_graphtype = 4
        g_resgraphrow = s_maxdiv
        g_resgraphcol = 1


        ' Graph table: row 0 is the header, and rows 1 to s_maxdiv are bins with the lower edge in
        ' column 0 and the count in column 1, e.g. row 3 covers 2 up to 3.
        ReDim g_resgraphdata(g_resgraphrow, g_resgraphcol)

        g_resgraphdata(0, 1) = "度数"

        Dim cform As String
        Dim rright As Double

        rright = s_finit + s_fdx * g_resgraphrow

        If rright > 100 Then
            cform = "0"
        ElseIf rright > 10 Then
            cform = "0.0"
        ElseIf rright > 1 Then
            cform = "0.00"
        Else
            cform = "0.000"
        End If

        For i = 1 To g_resgraphrow
            lleft = s_finit + s_fdx * (i - 1)
            rright = s_finit + s_fdx * (i)

            g_resgraphdata(i, 0) = lleft

            g_resgraphdata(i, 1) = s_fdata(0, i - 1, 0)
        Next i
        g_histdisp = 2
        g_histvarselect = 0

        ' The year marked on the histogram is 1 below 1.8, 2 below 2.2, and otherwise Int(mean +
        ' 1), so a mean of 2.1 gives 2 and 3.4 gives 4.
        If mean_myval < 1.8 Then
            g_histyear = 1
        ElseIf mean_myval < 2.2 Then
            g_histyear = 2
        Else
            g_histyear = Int(mean_myval + 1)
        End If

        ' The previous graph form is disposed before a new one is created.
        If Not IsNothing(g_frmResultGraph) Then
            g_frmResultGraph.Dispose()
        End If

        g_frmResultGraph = New frmResultGraph

        set_histogram = 0
        Exit Function
Err_:
        set_histogram = 1
        g_message = "Warning!(set_histogram)"


    End Function


    Private Function set_freq_ez(ByVal obs As Integer) As Integer

        On Error GoTo Err_

        Dim j As Integer
        Dim i As Integer
        Dim lefty As Double
        Dim righty As Double

        obs = 1

        Dim fnn As Integer

        ' One value per sentence row of the result grid: rows 1 to g_rgridrow - 2.
        fnn = g_rgridrow - 2

        s_finit = 0

        s_fdx = 1

        ReDim s_fn(0)

        s_fn(0) = fnn

        ' Seven bins of width 1 starting at 0 cover the range 0 up to 7.
        s_maxdiv = 7

        g_resgraphcol = 3

        ReDim s_fdata(0, s_maxdiv - 1, 3)

        For i = 0 To s_maxdiv - 1
            s_fdata(0, i, 0) = 0
        Next i


        For j = 0 To s_fn(0) - 1
            For i = 0 To s_maxdiv - 1
                ' Both edges are scaled by (1 - g_err0), and a value counts when lefty <= v <
                ' righty. With g_err0 = 0, 2.00 falls in bin 2, while a value of 7 or more, or
                ' below 0, falls in no bin, so the counts can sum to less than s_fn(0).
                lefty = (s_finit + s_fdx * i) * (1 - g_err0)
                righty = (s_finit + s_fdx * (i + 1)) * (1 - g_err0)
                ' The Diff column holds text formatted to two decimals, and Val turns it back into
                ' a number.
                If Val(g_rgriddata(j + 1, 1)) >= lefty And Val(g_rgriddata(j + 1, 1)) < righty Then
                    s_fdata(0, i, 0) = s_fdata(0, i, 0) + 1
                End If
            Next i
        Next j

        ' For example, counts of 5 and 10 out of 25 give 20% and 40%, running counts of 5 and 15,
        ' and running percentages of 20% and 60%.
        For i = 0 To s_maxdiv - 1
            s_fdata(0, i, 1) = s_fdata(0, i, 0) / s_fn(0) * 100
            If i = 0 Then
                s_fdata(0, i, 2) = s_fdata(0, i, 0)
            Else
                s_fdata(0, i, 2) = s_fdata(0, i - 1, 2) + s_fdata(0, i, 0)
            End If
            s_fdata(0, i, 3) = s_fdata(0, i, 2) / s_fn(0) * 100
        Next i

        set_freq_ez = 0
        Exit Function
Err_:
        g_message = "度数分布の設定に問題があります。(set_freq_ez)"
        set_freq_ez = 1


    End Function

    Private Function set_eval() As Integer

        On Error GoTo Err_

        Dim i As Integer
        Dim j As Integer
        Dim cnt As Integer
        Dim s_my As Double
        Dim s_f As Double
        Dim s_fk As Double

        ' ReDim without Preserve sizes and clears the arrays for the current text on every run.
        ReDim myeval(g_nsent - 1)
        ReDim feval(g_nsent - 1)
        ReDim fkeval(g_nsent - 1)

        ReDim pmyeval(g_npara - 1)
        ReDim pfeval(g_npara - 1)
        ReDim pfkeval(g_npara - 1)

        For i = 0 To g_nsent - 1

            ' param(2) multiplies syllables per word and param(3) difficult words per word, while
            ' param(1) and param(4) take the raw word count and idiom difficulty.
            myeval(i) = param(0) + param(1) * g_sword(i) + _
            param(2) * g_ssyll(i) / g_sword(i) + param(3) * g_sdiff(i) / g_sword(i) + _
            param(4) * g_sidiff(i)

            ' Uses this sentence's word count as sentence length. For example, 10 words with 15
            ' syllables give 206.835 - 10.15 - 126.9 = 69.785.
            feval(i) = -1.015 * g_sword(i) - 84.6 * g_ssyll(i) / g_sword(i) + 206.835
            If feval(i) < 0 Then
                feval(i) = 0
            ElseIf feval(i) > 100 Then
                feval(i) = 100
            End If

            ' The same sentence gives 3.9 + 17.7 - 15.59 = 6.01.
            fkeval(i) = 0.39 * g_sword(i) + 11.8 * g_ssyll(i) / g_sword(i) - 15.59
            If fkeval(i) < 0 Then
                fkeval(i) = 0
            ElseIf fkeval(i) > 12 Then
                fkeval(i) = 12
            End If

        Next i

        ' cnt walks the sentence arrays in order while i and j walk paragraphs, so sentences must
        ' be stored paragraph by paragraph and the g_npsent counts must add up to g_nsent.
        cnt = 0

        For i = 0 To g_npara - 1
            s_my = 0
            s_f = 0
            s_fk = 0

            For j = 0 To g_npsent(i) - 1
                s_my = s_my + myeval(cnt)
                s_f = s_f + feval(cnt)
                s_fk = s_fk + fkeval(cnt)

                cnt = cnt + 1

            Next j

            ' Paragraph means include every sentence, without the scalc or empty-text filter used
            ' for the overall means.
            pmyeval(i) = s_my / g_npsent(i)
            pfeval(i) = s_f / g_npsent(i)
            pfkeval(i) = s_fk / g_npsent(i)

        Next i

        set_eval = 0
        Exit Function
Err_:

        g_message = "Warning!(set_eval)"

        set_eval = 1


    End Function

    Private Function set_eval2() As Integer

        Dim i As Integer
        Dim st2 As String
        Dim ccf As String
        Dim obs As Integer
        Dim pname() As String
        Dim pval() As Double
        Dim s_my As Double
        Dim s_f As Double
        Dim s_fk As Double

        ReDim myval(g_nsent - 1)

        ' set_exp2 prepares the transform text once; for each sentence, set_param binds DIFF to
        ' its myeval and valexp2 evaluates the result.
        ccf = g_txteval2
        ReDim pname(0)
        ReDim pval(0)
        pname(0) = "DIFF"
        ccf = set_exp2(ccf)

        ' st2 keeps the prepared text, so each sentence starts from the unbound form rather than
        ' from the previous substitution.
        st2 = ccf
        For i = 0 To g_nsent - 1
            pval(0) = myeval(i)

            ccf = set_param(st2, 1, pname, pval)
            myval(i) = valexp2(0, ccf)

        Next i

        obs = 0

        ' The means count only sentences with scalc = 1 that are neither empty nor a lone vbCr. If
        ' none qualify, the mean shown is 0.
        For i = 0 To g_nsent - 1
            If scalc(i) = 1 And g_sentence(i) <> "" And g_sentence(i) <> vbCr Then

                s_my = s_my + myval(i)
                s_f = s_f + feval(i)
                s_fk = s_fk + fkeval(i)

                obs = obs + 1
            End If
        Next i

        sentno = obs

        If obs > 0 Then
            mean_myval = s_my / obs
            mean_feval = s_f / obs
            mean_fkeval = s_fk / obs
        Else
            mean_myval = 0
        End If

    End Function

    Private Sub set_param2(ByVal st As String)

        Dim ret As Integer
        Dim param1 As String
        Dim param2 As String

        param1 = ""
        param2 = ""
        ' A term arrives with its sign, e.g. "+0.5*words": the text before "*" is the coefficient
        ' and the rest is the variable name.
        ret = InStr(1, st, "*")

        If ret > 0 Then
            param1 = SLeft(st, ret - 1)
            param2 = SRight(st, Len(st) - ret)
        ElseIf ret = 0 Then
            ' Without "*", the coefficient is the sign followed by 1, so "-words" sets param(1) to
            ' -1.
            param1 = SLeft(st, 1) & "1"
            param2 = SRight(st, Len(st) - 1)
        End If

        ' Each name overwrites its slot, so a name given twice keeps its last coefficient.
        If LCase(param2) = "words" Then
            param(1) = Val(param1)
        ElseIf LCase(param2) = "syllables" Then
            param(2) = Val(param1)
        ElseIf LCase(param2) = "worddiff" Then
            param(3) = Val(param1)
        ElseIf LCase(param2) = "idiomdiff" Then
            param(4) = Val(param1)
        Else
            ' Anything else is taken as the constant, with Val reading the whole term: "+3.2"
            ' gives 3.2, and an unknown name such as "+2*x" gives just the leading 2.
            param(0) = Val(st)

        End If

    End Sub

    Private Function set_formula() As Integer

        On Error GoTo Err_

        Dim i As Integer
        Dim st As String
        Dim ret As Integer
        Dim p4 As Integer
        Dim p5 As Integer
        Dim param1 As String

        ' Coefficients are reset on each run, so a term missing from the formula counts as 0.
        For i = 0 To 4
            param(i) = 0
        Next i

        st = g_txteval1
        ' Spaces are removed and the text is lowercased; a leading "+" is added so that every term
        ' carries a sign.
        st = DelSpace(st)
        st = LCase(st)
        If SLeft(st, 1) <> "-" Then
            st = "+" & st
        End If

        ' Starting the search at position 2 skips the current term's own sign.
        p4 = InStr(2, st, "+")
        p5 = InStr(2, st, "-")

        If p4 = 0 And p5 = 0 Then
            ret = 0
        ElseIf p4 > 0 And p5 = 0 Then
            ret = p4
        ElseIf p4 = 0 And p5 > 0 Then
            ret = p5
        ElseIf p4 < p5 Then
            ret = p4
        ElseIf p4 > p5 Then
            ret = p5
        End If

        'ret変数には、次の足し算または引き算記号の位置が入る。
        '無ければ、ret=0が入る。

        If ret = 0 Then
            set_param2(st)
        Else

            ' For "0.5*words+2": st becomes "+0.5*words+2" and ret is 11, so "+0.5*words" goes to
            ' set_param2 and st becomes "+2". No further sign is found, so the loop ends and "+2"
            ' sets param(0) to 2.
            Do While ret > 0

                param1 = SLeft(st, ret - 1)

                set_param2(param1)

                st = SRight(st, Len(st) - ret + 1)

                p4 = InStr(2, st, "+")

                p5 = InStr(2, st, "-")

                If p4 = 0 And p5 = 0 Then
                    ret = 0
                ElseIf p4 > 0 And p5 = 0 Then
                    ret = p4
                ElseIf p4 = 0 And p5 > 0 Then
                    ret = p5
                ElseIf p4 < p5 Then
                    ret = p4
                ElseIf p4 > p5 Then
                    ret = p5
                End If

            Loop

            If st <> "" Then

                set_param2(st)

            End If
        End If

        set_formula = 0
        Exit Function
Err_:

        g_message = "Warning!(set_formula)"
        set_formula = 1


    End Function

    Private Sub cmdCls_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCls.Click

        txtData.Text = ""

    End Sub

End Class
