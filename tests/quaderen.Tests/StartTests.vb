' The start, settings that persist, the language and Jouer with a wrong setting: the settings
' window as Module2.main opens it.
Public Class StartTests
    Private Function OpenSettings() As REGLAGES
        FromExeFolder()
        Dim reglages As New REGLAGES
        reglages.Show()
        Application.DoEvents()
        Return reglages
    End Function

    <Fact>
    Public Sub FirstStartShowsTheSplashThenTheShippedDefaults()
        FromExeFolder()
        ' Other tests save into the tests' settings file; a first start reads the shipped one.
        IO.File.Copy("quaderen.configalvatra.ini", "tests.configalvatra.ini", True)
        Dim splash As New sortieseul
        splash.Show()
        Application.DoEvents()
        Assert.True(splash.Visible)
        splash.Close()
        Dim reglages = OpenSettings()
        Assert.True(reglages.Visible)
        Assert.True(reglages.seul.Checked And reglages.niveau1.Checked And reglages.RadioButton1.Checked)
        Assert.True(reglages.addition.Checked And reglages.soustraction.Checked And reglages.multiplication.Checked And reglages.division.Checked)
        reglages.Close()
    End Sub

    <Fact>
    Public Sub TypedNameAndSavedConfigurationComeBackAtTheNextStart()
        Dim first = OpenSettings()
        first.nom1.Text = "Zoé"
        first.a3.Checked = True
        first.addition.Checked = False
        first.division.Checked = True
        first.RadioButton4.Checked = True
        first.multiple.Checked = True
        first.nombre.Text = "10"
        first.Button3.PerformClick()
        first.Close()

        Dim again = OpenSettings()
        Assert.Equal("Zoé", again.nom1.Text)
        Assert.True(again.a3.Checked)
        Assert.False(again.seul.Checked)
        Assert.False(again.addition.Checked)
        Assert.True(again.division.Checked)
        Assert.True(again.RadioButton4.Checked)
        Assert.Equal(4, langue)
        Assert.True(again.multiple.Checked)
        Assert.Equal("10", again.nombre.Text)

        again.seul.Checked = True
        again.niveau3.Checked = True
        again.Button3.PerformClick()
        again.Close()
        Dim third = OpenSettings()
        Assert.True(third.niveau3.Checked)
        Assert.Equal(3, niveau)
        third.Close()
    End Sub

    <Fact>
    Public Sub LanguageButtonsRelabelTheSettings()
        Dim reglages = OpenSettings()
        reglages.RadioButton3.Checked = True
        Assert.Equal(2, langue)
        Assert.Equal("play", reglages.Button1.Text)
        reglages.RadioButton2.Checked = True
        Assert.Equal(1, langue)
        Assert.Equal("spielen", reglages.Button1.Text)
        reglages.RadioButton1.Checked = True
        Assert.Equal(3, langue)
        Assert.Equal("Jouer", reglages.Button1.Text)
        reglages.Close()
    End Sub

    <Fact>
    Public Sub JouerWithAWrongSettingGivesItsMessageAndStays()
        Dim reglages = OpenSettings()
        reglages.seul.Checked = True
        reglages.multiple.Checked = True
        reglages.nombre.Text = ""
        Assert.Equal({"ERREUR"}, AnswerMessageBoxes(Sub() reglages.Button1.PerformClick()))
        Assert.True(reglages.Visible)

        reglages.multiple.Checked = False
        reglages.addition.Checked = False
        reglages.soustraction.Checked = False
        reglages.multiplication.Checked = False
        reglages.division.Checked = False
        Assert.Equal({"ERREUR"}, AnswerMessageBoxes(Sub() reglages.Button1.PerformClick()))
        Assert.True(reglages.Visible)

        ' A settings file that holds no mode leaves every mode button unchecked.
        reglages.addition.Checked = True
        reglages.seul.Checked = False
        Assert.Equal({"ERREUR"}, AnswerMessageBoxes(Sub() reglages.Button1.PerformClick()))
        Assert.True(reglages.Visible)
        reglages.Close()
    End Sub

    ' An xdg-open of the tests' own, first on PATH, writes down the file it is asked to open.
    <Fact>
    Public Sub AideVideoOpensTheVideoWithTheDesktopsPlayer()
        Dim dossier As String = IO.Directory.CreateDirectory(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ouvreur")).FullName
        Dim ouvreur As String = IO.Path.Combine(dossier, "xdg-open")
        Dim demande As String = IO.Path.Combine(dossier, "demande")
        IO.File.Delete(demande)
        IO.File.WriteAllText(ouvreur, "#!/bin/sh" & vbLf & "readlink -f ""$1"" > '" & demande & "'" & vbLf)
        System.Diagnostics.Process.Start("chmod", "+x '" & ouvreur & "'").WaitForExit()
        Dim chemin As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", dossier & ":" & chemin)
        Try
            Dim reglages = OpenSettings()
            reglages.Button2.PerformClick()
            reglages.Close()
        Finally
            Environment.SetEnvironmentVariable("PATH", chemin)
        End Try
        Dim fin As Date = Now.AddSeconds(10)
        Do Until (IO.File.Exists(demande) AndAlso IO.File.ReadAllText(demande) <> "") Or Now > fin
            Threading.Thread.Sleep(100)
        Loop
        Assert.Equal(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "alvatrapc.wmv"), IO.File.ReadAllText(demande).TrimEnd())
    End Sub

    <Fact>
    Public Sub QuitterEndsTheProgram()
        Dim reglages = OpenSettings()
        reglages.anuler.PerformClick()
        Application.DoEvents()
        Assert.Empty(Application.OpenForms)
        ' Exit closed Module2's shared forms too; a new start makes them anew.
        q = New calculseul : p = New fin_partie : l = New sortieseul : r = New entreeseul
        jv = New entreea2 : jvr = New entreea3 : jvrb = New entreea4
    End Sub

    <Fact>
    Public Sub MultiplierBoxTakesDigitsAndPointOnly()
        Dim reglages = OpenSettings()
        Dim onKeyPress = GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        For Each key In "7.a-"
            Dim press As New KeyPressEventArgs(key)
            onKeyPress.Invoke(reglages.nombre, {press})
            Assert.Equal(Not (Char.IsDigit(key) Or key = "."c), press.Handled)
        Next
        ' Backspace is editing, not a typed character: it reaches the box.
        Dim retour As New KeyPressEventArgs(ControlChars.Back)
        onKeyPress.Invoke(reglages.nombre, {retour})
        Assert.False(retour.Handled)
        reglages.Close()
    End Sub
End Class
