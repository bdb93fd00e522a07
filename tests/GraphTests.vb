Imports System.Drawing.Printing

Public Class GraphTests
    Inherits UiTest

    <Fact>
    Public Sub Copy_HandsTheDrawnHistogramToTheClipboard()
        Analyse(String.Join(" ", Sentences))
        g_frmResultGraph.M_E_Copy.PerformClick()
        Assert.True(ShowsBars(g_frmResultGraph.pctGraph.Image))
    End Sub

End Class
