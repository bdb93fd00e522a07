''' <summary>
''' Drives the main window directly: loading its tables, pasting, the mean from the Result button,
''' the grid and histogram from the Analysis button, and clearing the text box. Each test builds its
''' own window, through Press or Analyse where a button press follows.
''' </summary>
Public Class MainWindowTests
    Inherits UiTest

    <Fact>
    Public Sub Load_BuildsEveryTable()
        ' Building the window alone shows it and loads the tables whose sizes are checked next.
        Dim f As New frmReadLight()
        Assert.True(f.Visible)
        Assert.Equal({100, 1053, 73}, {g_maxdic, g_maxidic, g_maxabbdic})
        ' Finds the entry whose row 2 holds go; its index must also be in g_sdic.
        Dim go As Integer = Enumerable.Range(0, g_maxdic).First(Function(n) g_dic(2, n) = "go")
        Assert.Contains(go, g_sdic)
        Assert.Equal(g_regtext(0), g_txteval1)
        Assert.Equal(g_regtrans(0), g_txteval2)
        Assert.Equal(5, g_ngrade)
    End Sub

    <Fact>
    Public Sub Paste_TakesTheClipboardsTextAndClearsOnAnythingElse()
        Dim f As New frmReadLight()
        Clipboard.SetText(Sentences(0))
        f.cmdPaste.PerformClick()
        Assert.Equal(Sentences(0), f.txtData.Text)
        ' Clipboard content that is not text, here a bitmap, leaves the box empty.
        Clipboard.SetDataObject(New Bitmap(4, 4))
        f.cmdPaste.PerformClick()
        Assert.Equal("", f.txtData.Text)
    End Sub

    <Fact>
    Public Sub Result_ShowsTheMeanOfTheTextOrOfItsSelection()
        Dim f = Press(Sentences(0), "cmdResult")
        Assert.Equal("1.78", f.txtResult.Text)
        f.txtData.Text = Sentences(0) & " " & Sentences(2)
        f.cmdResult.PerformClick()
        Assert.Equal("2.11", f.txtResult.Text)
        ' With a selection, only the selected first sentence is scored, which gives its 1.78
        ' again.
        f.txtData.Select(0, Sentences(0).Length)
        f.cmdResult.PerformClick()
        Assert.Equal("1.78", f.txtResult.Text)
    End Sub

    <Fact>
    Public Sub Analysis_OpensTheGridAndFromTwentySentencesTheHistogram()
        Dim f = Analyse(Sentences(0) & " " & Sentences(1))
        Dim g = g_frmResultGrid2.grdData
        Assert.Equal({"Diff", "Words/S", "Syll/W", "WDiff/W", "IDif/S", "Sentences"},
                     g.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) CStr(c.HeaderCell.Value)))
        Assert.Equal({"1", "2", "Mean", "Y.Level"}, g.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.HeaderCell.Value)))
        Assert.Equal({"1.78", "6", "1.00", "1.05", "0.00", Sentences(0)}, g.Rows(0).Cells.Cast(Of DataGridViewCell)().Select(Function(c) CStr(c.Value)))
        Assert.Equal({"1.74", "5", "1.00", "1.06", "1.00", Sentences(1)}, g.Rows(1).Cells.Cast(Of DataGridViewCell)().Select(Function(c) CStr(c.Value)))
        ' Mean row: 1.76 = (1.78 + 1.74) / 2 and 5.50 = (6 + 5) / 2; the main window shows the
        ' same 1.76.
        Assert.Equal({"1.76", "5.50"}, {g(0, 2).Value, g(1, 2).Value})
        Assert.Equal("0.81", g(0, 3).Value)
        Assert.Equal("1.76", f.txtResult.Text)
        Assert.Null(g_frmResultGraph)

        ' Nineteen sentences open no histogram and twenty do; the grid then has 22 rows, which are
        ' the twenty sentences plus Mean and Y.Level.
        f.txtData.Text = String.Join(" ", Sentences.Take(19))
        f.cmdAnalysis.PerformClick()
        Assert.Null(g_frmResultGraph)
        f.txtData.Text = String.Join(" ", Sentences)
        f.cmdAnalysis.PerformClick()
        Assert.True(g_frmResultGraph.Visible)
        Assert.Equal(22, g_frmResultGrid2.grdData.RowCount)
    End Sub

    <Fact>
    Public Sub Clear_EmptiesTheTextBox()
        Dim f As New frmReadLight()
        f.txtData.Text = Sentences(0)
        f.cmdCls.PerformClick()
        Assert.Equal("", f.txtData.Text)
    End Sub

End Class
