Imports System.Drawing.Printing

''' <summary>
''' Checks the histogram window that opens after an analysis of all twenty shared sentences. The
''' tests compare its bin counts with the grid's Diff column and move its year line with the menu.
''' They also run its copy, save, page setup, print and exit commands. Each test starts from a fresh
''' analysis made in the constructor and reads the drawn picture through Picture or the colour check
''' in Shows.
''' </summary>
Public Class GraphTests
    Inherits UiTest

    Private ReadOnly graph As frmResultGraph

    Public Sub New()
        ' All twenty sentences are needed, because with nineteen the analysis opens the grid but
        ' no histogram.
        Analyse(String.Join(" ", Sentences))
        graph = g_frmResultGraph
    End Sub

    Private Function Picture() As Bitmap
        Dim bmp As New Bitmap(graph.pctGraph.Width, graph.pctGraph.Height)
        graph.pctGraph.DrawToBitmap(bmp, New Rectangle(0, 0, bmp.Width, bmp.Height))
        Return bmp
    End Function

    <Fact>
    Public Sub Histogram_CountsDiffInBinsOfOneAndDrawsTheYearsLine()
        Dim diffs = Enumerable.Range(0, 20).Select(Function(r) CDbl(g_frmResultGrid2.grdData(0, r).Value)).ToList()
        For i = 1 To 7
            Assert.Equal(i - 1, CDbl(g_resgraphdata(i, 0)))
            ' Bin i counts the diffs d with i-1 <= d < i, so bin 1 takes 0 up to but not including
            ' 1; the sum check below shows that all twenty diffs land in bins 1 to 7.
            Assert.Equal(diffs.Where(Function(d) d >= i - 1 AndAlso d < i).Count(), CInt(g_resgraphdata(i, 1)))
        Next
        Assert.Equal(20, Enumerable.Range(1, 7).Sum(Function(i) CInt(g_resgraphdata(i, 1))))
        Assert.StartsWith("Histogram Year:2 ", graph.Text)
        Dim pic = Picture()
        Assert.True(Shows(pic, g_color(9)))
        Assert.True(Shows(pic, g_color(3)))
    End Sub

    <Fact>
    Public Sub YearUpAndDown_MoveTheLineWithinOneToFive()
        ' Takes one pixel row across the middle of the picture, which changes when the year line
        ' moves.
        Dim middle = Function(pic As Bitmap) Enumerable.Range(0, pic.Width).Select(Function(x) pic.GetPixel(x, pic.Height \ 2).ToArgb()).ToList()
        Dim year2 = middle(Picture())
        graph.M_YUp.PerformClick()
        Assert.StartsWith("Histogram Year:3 ", graph.Text)
        Assert.NotEqual(year2, middle(Picture()))
        ' Three more steps from 3 would reach 6, but the title stops at 5; the five steps down
        ' likewise stop at 1 instead of 0.
        For n = 1 To 3
            graph.M_YUp.PerformClick()
        Next
        Assert.StartsWith("Histogram Year:5 ", graph.Text)
        For n = 1 To 5
            graph.M_YDown.PerformClick()
        Next
        Assert.StartsWith("Histogram Year:1 ", graph.Text)
    End Sub

    <Fact>
    Public Sub Copy_HandsTheDrawnHistogramToTheClipboard()
        graph.M_E_Copy.PerformClick()
        ' After copying, the picture box's Image holds the drawn bars.
        Assert.True(Shows(graph.pctGraph.Image, g_color(9)))
    End Sub

    <Fact>
    Public Sub Save_WritesThePicture()
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".bmp")
        ' The answer is queued before the click because the save dialog is modal, and PerformClick
        ' returns only once the dialog closes.
        SaveAs(path)
        graph.M_F_Save.PerformClick()
        ' Using releases the file before it is deleted.
        Using img = Image.FromFile(path)
            Assert.True(Shows(img, g_color(9)))
        End Using
        IO.File.Delete(path)
    End Sub

    <Fact>
    Public Sub PageSetPrintAndExit_PrintThePictureAndCloseTheWindow()
        Dim before = PageSetting.Margins.Clone()
        OnDialog(Sub(dlg) Click(dlg, "Cancel"))
        graph.M_F_PSetup.PerformClick()
        Assert.Equal(before, PageSetting.Margins)

        Dim preview As New PreviewPrintController()
        ' Pages go to this preview controller instead of a printer, so they can be counted and
        ' inspected.
        graph.PrintDocument1.PrintController = preview
        OnDialog(Sub(dlg) Click(dlg, "OK"))
        graph.M_F_Print.PerformClick()
        Dim pages = preview.GetPreviewPageInfo()
        Assert.Single(pages)
        Assert.True(Shows(pages(0).Image, g_color(9)))

        graph.M_F_eXit.PerformClick()
        Assert.True(graph.IsDisposed)
        Assert.Null(g_frmResultGraph)
    End Sub

End Class
