' The settings' Aide shows the help text of the chosen language.
Public Class HelpTests
    <Theory>
    <InlineData("RadioButton3", "Help", "initial, mean or strong")>
    <InlineData("RadioButton1", "Aide", "débutant, moyen ou fort")>
    Public Sub AideShowsTheTextOfTheLanguage(ByVal languageButton As String, ByVal title As String, ByVal levels As String)
        FromExeFolder()
        Dim reglages As New REGLAGES
        reglages.Show()
        reglages.RadioButton2.Checked = True
        CType(reglages.Controls.Find(languageButton, True).Single(), RadioButton).Checked = True
        reglages.aide.PerformClick()
        Dim help = Application.OpenForms.OfType(Of aidef)().Single()
        Assert.StartsWith(title & vbLf, help.RichTextBox1.Text)
        Assert.Contains(levels, help.RichTextBox1.Text)
        help.Close()
        reglages.Close()
    End Sub
End Class
