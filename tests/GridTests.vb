Imports System.Drawing.Printing
Imports System.Reflection

''' <summary>
''' Checks the results grid of a two-sentence analysis: its Save output, its paging when printed as
''' text under the page setup, the whole-grid and selection copies, and Exit. Each test starts from
''' the analysis made in the constructor. The print test replaces it with a longer one, so the grid
''' has rows enough for the margins to change the page count.
''' </summary>
Public Class GridTests
    Inherits UiTest

    Private ReadOnly grid As frmResultGrid2

    Public Sub New()
        Analyse(Sentences(0) & " " & Sentences(1))
        grid = g_frmResultGrid2
    End Sub

    <Fact>
    Public Sub Save_WritesTheCountsAndACommaLinePerRow()
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".txt")
        SaveAs(path)
        grid.M_F_Save.PerformClick()
        ' After the two leading lines come comma rows: headers with an empty corner, one row per
        ' sentence, then Mean and Y.Level, and two empty lines. The Mean row gives 1.76 = (1.78 +
        ' 1.74) / 2, 5.50 = (6 + 5) / 2 and 0.50 = (0 + 1) / 2.
        Assert.Equal({"1,4,6", "4,6", ",Diff,Words/S,Syll/W,WDiff/W,IDif/S,Sentences",
                      "1,1.78,6,1.00,1.05,0.00," & Sentences(0), "2,1.74,5,1.00,1.06,1.00," & Sentences(1),
                      "Mean,1.76,5.50,1.00,1.06,0.50,", "Y.Level,0.81,,,,,", "", ""}, IO.File.ReadAllLines(path))
        IO.File.Delete(path)
    End Sub

    <Fact>
    Public Sub PageSetAndPrint_PrintTheGridAsTextPageByPage()
        Analyse(String.Join(" ", Enumerable.Repeat(String.Join(" ", Sentences), 3)))
        Dim pages = Function()
                        Dim preview As New PreviewPrintController()
                        g_frmResultGrid2.PrintDocument1.PrintController = preview
                        OnDialog(Sub(dlg) Click(dlg, "OK"))
                        g_frmResultGrid2.M_F_Print.PerformClick()
                        Return preview.GetPreviewPageInfo().Length
                    End Function
        ' PageSetting is shared between tests, so its margins are saved here and restored at the
        ' end.
        Dim before = PageSetting.Margins.Clone()
        Dim few = pages()
        ' Two prints give the same count, so a later change comes from the margins alone.
        Assert.Equal(few, pages())
        OnDialog(Sub(dlg) Click(dlg, "Cancel"))
        g_frmResultGrid2.M_F_PSetup.PerformClick()
        Assert.Equal(before, PageSetting.Margins)
        OnDialog(Sub(dlg)
                     ' A top margin of 100 leaves less room per page, so the same rows need more
                     ' pages.
                     Find(Of TextBox)(dlg, Function(t) t.Name = "textbox_top").Text = "100"
                     Click(dlg, "OK")
                 End Sub)
        g_frmResultGrid2.M_F_PSetup.PerformClick()
        Assert.True(pages() > few)
        PageSetting.Margins = before
    End Sub

    <Fact>
    Public Sub AllCopy_PutsTheWholeGridWithHeadersOnTheClipboard()
        grid.M_E_Acopy.PerformClick()
        Assert.Equal(vbTab & "Diff" & vbTab & "Words/S" & vbTab & "Syll/W" & vbTab & "WDiff/W" & vbTab & "IDif/S" & vbTab & "Sentences" & vbCrLf &
                     "1" & vbTab & "1.78" & vbTab & "6" & vbTab & "1.00" & vbTab & "1.05" & vbTab & "0.00" & vbTab & Sentences(0) & vbCrLf &
                     "2" & vbTab & "1.74" & vbTab & "5" & vbTab & "1.00" & vbTab & "1.06" & vbTab & "1.00" & vbTab & Sentences(1) & vbCrLf &
                     "Mean" & vbTab & "1.76" & vbTab & "5.50" & vbTab & "1.00" & vbTab & "1.06" & vbTab & "0.50" & vbTab & vbCrLf &
                     "Y.Level" & vbTab & "0.81" & vbTab & vbTab & vbTab & vbTab & vbTab & vbCrLf, Clipboard.GetText())
    End Sub

    <Fact>
    Public Sub Copy_TakesTheRectangleBetweenTheSelectedCellsOrWholeRows()
        Dim g = grid.grdData
        g.ClearSelection()
        ' The cells at column 2 row 1 and column 1 row 0 span columns 1 to 2 and rows 0 to 1, so
        ' the copy holds Words/S and Syll/W for both sentences.
        g(2, 1).Selected = True
        g(1, 0).Selected = True
        grid.M_E_Copy.PerformClick()
        Assert.Equal("6" & vbTab & "1.00" & vbCrLf & "5" & vbTab & "1.00" & vbCrLf, Clipboard.GetText())

        ' The protected mouse handlers are invoked through reflection at a point inside row 1's
        ' header, which selects that whole row; copying it then gives the row's cells without its
        ' header.
        Dim header As New MouseEventArgs(MouseButtons.Left, 1, 5, g.GetRowDisplayRectangle(1, False).Top + 5, 0)
        For Each clicked In {"OnMouseClick", "OnMouseDown", "OnMouseUp"}
            GetType(DataGridView).GetMethod(clicked, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(g, {header})
        Next
        grid.M_E_Copy.PerformClick()
        Assert.Equal(String.Join(vbTab, {"1.74", "5", "1.00", "1.06", "1.00", Sentences(1)}) & vbCrLf, Clipboard.GetText())
    End Sub

    <Fact>
    Public Sub Exit_ClosesTheWindow()
        grid.M_F_eXit.PerformClick()
        Assert.True(grid.IsDisposed)
        Assert.Null(g_frmResultGrid2)
    End Sub

End Class
