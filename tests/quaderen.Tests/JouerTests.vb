' The settings' Jouer opens the board of the chosen mode as a dialog, with the
' names typed for that mode and the sign of the one operation checked.
Public Class JouerTests
    Private Function Jouer(ByVal reglages As REGLAGES, ByVal mode As RadioButton, ByVal coche As CheckBox) As Form
        reglages.Show()
        mode.Checked = True
        For Each boite As CheckBox In {reglages.addition, reglages.soustraction, reglages.multiplication, reglages.division}
            boite.Checked = boite Is coche
        Next
        Return CloseDialog(Sub() reglages.Button1.PerformClick())
    End Function

    <Fact>
    Public Sub JouerOpensTheBoardOfEachModeWithTheNames()
        FromExeFolder()
        Dim reglages As New REGLAGES
        reglages.Show()
        reglages.multiple.Checked = False
        Dim noms = {"Anna", "Bruno", "Chloé", "Denis", "Emma", "Fanny", "Gilles", "Hugo", "Inès", "Jules"}
        For i = 1 To 10
            reglages.Controls.Find("nom" & i, True)(0).Text = noms(i - 1)
        Next

        Dim m = Assert.IsType(Of seul)(Jouer(reglages, reglages.seul, reglages.addition))
        Assert.Equal({"Anna", "PC", "+"}, {m.nomscore.Text, m.pcscore.Text, m.signe.Text})
        Dim ja2 = Assert.IsType(Of jeua2)(Jouer(reglages, reglages.a2, reglages.soustraction))
        Assert.Equal({"Bruno", "Chloé", "-"}, {ja2.nomscore.Text, ja2.pcscore.Text, ja2.signe.Text})
        Dim ja3 = Assert.IsType(Of jeua3)(Jouer(reglages, reglages.a3, reglages.multiplication))
        Assert.Equal({"Denis", "Emma", "Fanny", "X"}, {ja3.nomscoreI.Text, ja3.nomscoreII.Text, ja3.nomscoreIII.Text, ja3.signe.Text})
        Dim ja4 = Assert.IsType(Of jeua4)(Jouer(reglages, reglages.a4, reglages.division))
        Assert.Equal({"Gilles", "Hugo", "Inès", "Jules", ":"}, {ja4.nomscoreI.Text, ja4.nomscoreII.Text, ja4.nomscoreIII.Text, ja4.nomscoreIIII.Text, ja4.signe.Text})
        ' Each board closed before its Activated, which hides Module2's entry picture.
        r.Hide() : jv.Hide() : jvr.Hide() : jvrb.Hide()
        reglages.Close()
    End Sub
End Class
