Public Class StartTests
    <Fact>
    Public Sub SettingsWindowOpens()
        FromExeFolder()
        Dim reglages As New REGLAGES
        reglages.Show()
        Application.DoEvents()
        Assert.True(reglages.Visible)
        reglages.Close()
    End Sub
End Class
