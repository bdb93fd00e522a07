Public Class StartTests

    <Fact>
    Public Sub Load_BuildsEveryTable()
        Using f As New frmReadLight()
            Assert.Equal(g_maxwdicstring, g_maxdic)
            Dim go As Integer = Array.FindIndex(Enumerable.Range(0, g_maxdic).ToArray(), Function(n) g_dic(2, n) = "go")
            Assert.Contains(go, g_sdic)
            Assert.Equal(g_maxidicstring, g_maxidic)
            Assert.Equal(g_maxadicstring, g_maxabbdic)
            Assert.Equal(g_regtext(0), g_txteval1)
            Assert.Equal(5, g_ngrade)
        End Using
    End Sub

End Class
