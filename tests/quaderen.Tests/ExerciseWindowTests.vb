' The exercise window (class calculseul) that each placement opens.
Public Class ExerciseWindowTests
    Private Function OpenExercise(ByVal sign As String, ByVal rows As Integer) As calculseul
        FromExeFolder()
        choixdumode = 2
        compteurtriangle = 0
        active = 0
        Dim exercise As New calculseul
        exercise.Show()
        exercise.signe1.Text = sign
        exercise.chiffre1.Text = "8" : exercise.chiffre2.Text = "2"
        If rows >= 2 Then exercise.chiffre3.Text = "6" : exercise.chiffre4.Text = "3"
        exercise.resultat2.Enabled = rows >= 2
        exercise.resultat3.Enabled = False
        Return exercise
    End Function

    <Theory>
    <InlineData("+", "10")>
    <InlineData("-", "6")>
    <InlineData("x", "16")>
    <InlineData(":", "4")>
    Public Sub RightAnswerEndsTheTurn(ByVal sign As String, ByVal answer As String)
        Dim exercise = OpenExercise(sign, 1)
        exercise.resultat1.Text = answer
        exercise.Button1.PerformClick()
        Assert.Equal(1, active)
        Assert.True(exercise.IsDisposed)
    End Sub

    <Fact>
    Public Sub WrongAnswerShowsTheOverlayAndItsButtonGoesBackToTheWrongBox()
        Dim exercise = OpenExercise("+", 2)
        exercise.resultat1.Text = "10"
        exercise.resultat2.Text = "8"
        exercise.total.Text = "18"
        exercise.Button1.PerformClick()
        Assert.Equal(0, active)
        Assert.True(exercise.erreurcalcul.Visible)
        exercise.erreur.PerformClick()
        Assert.False(exercise.erreurcalcul.Visible)
        Assert.Same(exercise.resultat2, exercise.ActiveControl)

        exercise.resultat2.Text = "9"
        exercise.total.Text = "20"
        exercise.Button1.PerformClick()
        Assert.True(exercise.erreurcalcul.Visible)
        exercise.erreur.PerformClick()
        Assert.Same(exercise.total, exercise.ActiveControl)
        exercise.total.Text = "19"
        exercise.Button1.PerformClick()
        Assert.Equal(1, active)
    End Sub

    <Fact>
    Public Sub MultiplierRowsScaleEachOperand()
        Dim exercise = OpenExercise("+", 1)
        exercise.m1.Text = "10 x" : exercise.m2.Text = "10 x"
        exercise.resultat1.Text = "10"
        exercise.Button1.PerformClick()
        Assert.Equal(0, active)
        exercise.resultat1.Text = "100"
        exercise.Button1.PerformClick()
        Assert.Equal(1, active)
    End Sub

    <Fact>
    Public Sub OverlayButtonGoesToTheWrongBoxOfAMultiplierExercise()
        Dim exercise = OpenExercise("+", 2)
        exercise.m1.Text = "3 x" : exercise.m2.Text = "3 x"
        exercise.m3.Text = "3 x" : exercise.m4.Text = "3 x"
        exercise.resultat1.Text = "30"
        exercise.resultat2.Text = "9"
        exercise.Button1.PerformClick()
        Assert.True(exercise.erreurcalcul.Visible)
        exercise.erreur.PerformClick()
        Assert.Same(exercise.resultat2, exercise.ActiveControl)
        exercise.Close()
    End Sub

    <Fact>
    Public Sub TurnNumberPicksWhichScoreGetsThePoints()
        scorenom1 = 0 : scorepc1 = 0
        Dim exercise = OpenExercise("+", 1)
        exercise.resultat1.Text = "10"
        Assert.Equal(10, scorenom1)
        Assert.Equal(0, scorepc1)
        exercise.Close()

        compteurtriangle = 1
        Dim second As New calculseul
        second.Show()
        second.resultat1.Text = "7"
        Assert.Equal(7, scorepc1)
        Assert.Equal(10, scorenom1)
        second.Close()
    End Sub

    <Fact>
    Public Sub QuitterAbandonsTheGameAndBringsBackTheSettings()
        Dim exercise = OpenExercise("+", 1)
        stopprogramme = 0
        exercise.quitter.PerformClick()
        Assert.Equal(1, stopprogramme)
        Assert.Equal(1, active)
        Dim settings = Application.OpenForms.OfType(Of REGLAGES)().Single()
        Assert.True(settings.Visible)
        settings.Close()
    End Sub
End Class
