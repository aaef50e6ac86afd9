Imports System.Reflection

' calcula2, calcula3 and calcula4, run from each board's Activated handler once the
' exercise window has closed (active = 1). Each turn is played as the program leaves it: the
' tile's MouseUp has placed a stand tile (disabled, off the stand) and counted the turn, the
' exercise window has set the turn's score variable and active = 1, then the board is activated.
Public Class AfterTurnTests

    Private Shared Sub Activer(ByVal board As Form)
        GetType(Form).GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(board, New Object() {EventArgs.Empty})
    End Sub

    ' The shown, movable tiles on the stand row (5 px under the stand's top), as Load deals them.
    Private Shared Function Socle(ByVal board As Form, ByVal panel As Panel) As List(Of Control)
        Dim tuiles As New List(Of Control)
        If board.IsDisposed Then Return tuiles
        Dim rangee As Integer = panel.Controls("socle1").Top + 5
        For Each c As Control In panel.Controls
            If c.Name.StartsWith("triangle") And c.Visible And c.Enabled And c.Top = rangee Then tuiles.Add(c)
        Next
        Return tuiles
    End Function

    ' Places the first stand tile on the board and counts the turn; returns the slot it left.
    Private Shared Function Poser(ByVal board As Form, ByVal panel As Panel) As Integer
        Dim tuile As Control = Socle(board, panel)(0)
        Dim place As Integer = tuile.Left
        tuile.Enabled = False
        tuile.Top = 20
        compteurtriangle += 1
        Return place
    End Function

    ' Plays the turns 1 to 60: points n of turn n go to the score variable chosen by setScore.
    ' Checks each refill and, once all 61 pieces are out, that each was dealt exactly once.
    Private Shared Sub Jouer(ByVal board As Form, ByVal panel As Panel, ByVal setScore As Action(Of Integer), ByVal apresTour As Action(Of Integer))
        For tour = 1 To 60
            Dim place As Integer = Poser(board, panel)
            setScore(tour)
            active = 1
            Activer(board)
            Assert.Equal(0, active)
            If tour <= 55 Then
                Dim socle1 = Socle(board, panel)
                Assert.Equal(5, socle1.Count)
                ' Load centres each tile on its slot, and tiles are 76 or 77 px wide.
                Assert.Contains(socle1, Function(c) Math.Abs(c.Left - place) <= 1)
            Else
                Assert.Equal(60 - tour, Socle(board, panel).Count)
            End If
            If tour = 55 Then
                For n = 1 To 61
                    Dim sorties = 0
                    For v = 1 To 6
                        Dim c = panel.Controls("triangle" & n & "_" & v)
                        If c.Visible Or Not c.Enabled Then sorties += 1
                    Next
                    Assert.Equal(1, sorties)
                Next
            End If
            apresTour(tour)
        Next
    End Sub

    <Fact>
    Public Sub StandRefillsWithATileLeftLooseOnTheBoard()
        FromExeFolder()
        operation = 1
        chiffremultiple = 0
        niveau = 1
        For Each board As Form In New Form() {New jeua2, New seul}
            board.Show()
            Application.DoEvents()
            Dim panel As Panel = board.Controls.Find("Panel1", False)(0)
            ' Dropped away from the placed tiles, triangle7_4's handler leaves it where it lies.
            Dim loose As Control = panel.Controls("triangle7_4")
            loose.Visible = True
            loose.Left = 20
            loose.Top = 20
            Relache(loose, MouseButtons.Left)
            Assert.True(loose.Enabled And loose.Top = 20)
            Dim place As Integer = Poser(board, panel)
            scorenom1 = 1
            active = 1
            Activer(board)
            Assert.Contains(Socle(board, panel), Function(c) Math.Abs(c.Left - place) <= 1)
            ' The computer's turn on seul opens its exercise.
            For Each exercice In Application.OpenForms.OfType(Of calculseul)().ToList()
                exercice.Close()
            Next
            board.Close()
        Next
    End Sub

    <Fact>
    Public Sub Jeua2_TurnsPassAndLastTileEndsGame()
        FromExeFolder()
        Dim ja2 As New jeua2
        ja2.nom11.Text = "Ana"
        ja2.nom1.Text = "Ana"
        ja2.nomscore.Text = "Ana"
        ja2.pcscore.Text = "Bob"
        ja2.Show()
        Application.DoEvents()

        Jouer(ja2, ja2.Panel1,
              Sub(tour)
                  If tour Mod 2 = 1 Then scorenom1 = tour Else scorepc1 = tour
              End Sub,
              Sub(tour)
                  If tour = 1 Then
                      Assert.Equal("1", ja2.nomscore2.Text)
                      Assert.Equal("0", ja2.pcscore2.Text)
                      Assert.False(ja2.Timer1.Enabled)
                      Assert.True(ja2.Timer3.Enabled)
                      Assert.Equal("Bob", ja2.nom1.Text)
                  ElseIf tour = 2 Then
                      Assert.Equal("1", ja2.nomscore2.Text)
                      Assert.Equal("2", ja2.pcscore2.Text)
                      Assert.True(ja2.Timer1.Enabled)
                      Assert.False(ja2.Timer3.Enabled)
                      Assert.Equal("Ana", ja2.nom1.Text)
                  End If
              End Sub)

        Dim fin = Module2.p
        Assert.False(ja2.Visible)
        Assert.False(ja2.Timer1.Enabled Or ja2.Timer3.Enabled)
        Assert.True(fin.Visible)
        Assert.Equal({"Ana", "Bob", ""}, {fin.nom.Text, fin.nom2.Text, fin.nom3.Text})
        ' 1 + 3 + ... + 59 and 2 + 4 + ... + 60.
        Assert.Equal({"900", "930", ""}, {fin.point.Text, fin.point2.Text, fin.point3.Text})
        Assert.Equal({ja2.timern1.Text, ja2.timern3.Text, ""}, {fin.temps1.Text, fin.temps2.Text, fin.temps3.Text})
        ' Its button brings back the settings and sets each player's clock back to 0.
        valtimer = 5 : valtimer2 = 5 : valtimer3 = 5 : valtimer4 = 5
        timerminute = 3 : timerminute2 = 3 : timerminute3 = 3 : timerminute4 = 3
        heure = "1" : heure2 = "1" : heure3 = "1" : heure4 = "1"
        sec = "05" : sec2 = "05" : sec3 = "05" : sec4 = "05"
        fin.Button2.PerformClick()
        Assert.Equal({0, 0, 0, 0, 0, 0, 0, 0}, {valtimer, valtimer2, valtimer3, valtimer4, timerminute, timerminute2, timerminute3, timerminute4})
        Assert.Equal({"0", "0", "0", "0", "00", "00", "00", "00"}, {heure, heure2, heure3, heure4, sec, sec2, sec3, sec4})
        Assert.False(fin.Visible)
        Dim settings = Application.OpenForms.OfType(Of REGLAGES)().Single()
        Assert.True(settings.Visible)
        settings.Close()
    End Sub

    <Fact>
    Public Sub Jeua3_TurnsPassAndLastTileEndsGame()
        FromExeFolder()
        Dim ja3 As New jeua3
        ja3.nom1.Text = "Ana"
        ja3.nomI.Text = "Ana"
        ja3.nomII.Text = "Bob"
        ja3.nomIII.Text = "Cid"
        ja3.nomscoreI.Text = "Ana"
        ja3.nomscoreII.Text = "Bob"
        ja3.nomscoreIII.Text = "Cid"
        ja3.Show()
        Application.DoEvents()

        Jouer(ja3, ja3.Panel1,
              Sub(tour)
                  If tour Mod 3 = 1 Then score1 = tour
                  If tour Mod 3 = 2 Then score2 = tour
                  If tour Mod 3 = 0 Then score3 = tour
              End Sub,
              Sub(tour)
                  If tour <= 3 Then
                      Dim timers = {ja3.Timer1, ja3.Timer2, ja3.Timer3}
                      Dim scores = {ja3.scoreI, ja3.scoreII, ja3.scoreIII}
                      Assert.Equal(tour.ToString, scores(tour - 1).Text)
                      Assert.False(timers(tour - 1).Enabled)
                      Assert.True(timers(tour Mod 3).Enabled)
                      Assert.Equal({"Bob", "Cid", "Ana"}(tour - 1), ja3.nom1.Text)
                  End If
              End Sub)

        Dim fin = Module2.p
        Assert.False(ja3.Visible)
        Assert.False(ja3.Timer1.Enabled Or ja3.Timer2.Enabled Or ja3.Timer3.Enabled)
        Assert.True(fin.Visible)
        Assert.Equal({"Ana", "Bob", "Cid", ""}, {fin.nom.Text, fin.nom2.Text, fin.nom3.Text, fin.nom4.Text})
        ' 1 + 4 + ... + 58, 2 + 5 + ... + 59 and 3 + 6 + ... + 60.
        Assert.Equal({"590", "610", "630", ""}, {fin.point.Text, fin.point2.Text, fin.point3.Text, fin.point4.Text})
        Assert.Equal({ja3.timern1.Text, ja3.timern2.Text, ja3.timern3.Text}, {fin.temps1.Text, fin.temps2.Text, fin.temps3.Text})
        fin.Hide()
    End Sub

    <Fact>
    Public Sub Jeua4_TurnsPassAndLastTileEndsGame()
        FromExeFolder()
        Dim ja4 As New jeua4
        ja4.nom1.Text = "Ana"
        ja4.nomI.Text = "Ana"
        ja4.nomII.Text = "Bob"
        ja4.nomIII.Text = "Cid"
        ja4.nomIIII.Text = "Dan"
        ja4.nomscoreI.Text = "Ana"
        ja4.nomscoreII.Text = "Bob"
        ja4.nomscoreIII.Text = "Cid"
        ja4.nomscoreIIII.Text = "Dan"
        ja4.Show()
        Application.DoEvents()

        Jouer(ja4, ja4.Panel1,
              Sub(tour)
                  If tour Mod 4 = 1 Then score1 = tour
                  If tour Mod 4 = 2 Then score2 = tour
                  If tour Mod 4 = 3 Then score3 = tour
                  If tour Mod 4 = 0 Then score4 = tour
              End Sub,
              Sub(tour)
                  If tour <= 4 Then
                      Dim timers = {ja4.Timer1, ja4.Timer2, ja4.Timer3, ja4.Timer4}
                      Dim scores = {ja4.scoreI, ja4.scoreII, ja4.scoreIII, ja4.scoreIIII}
                      Assert.Equal(tour.ToString, scores(tour - 1).Text)
                      Assert.False(timers(tour - 1).Enabled)
                      Assert.True(timers(tour Mod 4).Enabled)
                      Assert.Equal({"Bob", "Cid", "Dan", "Ana"}(tour - 1), ja4.nom1.Text)
                  End If
              End Sub)

        Dim fin = Module2.p
        Assert.False(ja4.Visible)
        Assert.False(ja4.Timer1.Enabled Or ja4.Timer2.Enabled Or ja4.Timer3.Enabled Or ja4.Timer4.Enabled)
        Assert.True(fin.Visible)
        Assert.Equal({"Ana", "Bob", "Cid", "Dan"}, {fin.nom.Text, fin.nom2.Text, fin.nom3.Text, fin.nom4.Text})
        ' 1 + 5 + ... + 57, 2 + 6 + ... + 58, 3 + 7 + ... + 59 and 4 + 8 + ... + 60.
        Assert.Equal({"435", "450", "465", "480"}, {fin.point.Text, fin.point2.Text, fin.point3.Text, fin.point4.Text})
        Assert.Equal({ja4.timern1.Text, ja4.timern2.Text, ja4.timern3.Text, ja4.timern4.Text}, {fin.temps1.Text, fin.temps2.Text, fin.temps3.Text, fin.temps4.Text})
        fin.Hide()
    End Sub

    ' Quitter in the exercise window sets stopprogramme = 1 with active = 1: each board closes,
    ' its clocks stop, no points are added and no results are shown.
    <Fact>
    Public Sub AbandonedGameClosesEachBoard()
        FromExeFolder()
        Dim ja2 As New jeua2
        Dim ja3 As New jeua3
        Dim ja4 As New jeua4
        Dim boards = {New With {.Board = CType(ja2, Form), .Panel = ja2.Panel1, .Score = ja2.nomscore2},
                      New With {.Board = CType(ja3, Form), .Panel = ja3.Panel1, .Score = ja3.scoreI},
                      New With {.Board = CType(ja4, Form), .Panel = ja4.Panel1, .Score = ja4.scoreI}}
        For Each jeu In boards
            jeu.Board.Show()
            Application.DoEvents()
            Poser(jeu.Board, jeu.Panel)
            scorenom1 = 7
            score1 = 7
            stopprogramme = 1
            active = 1
            Activer(jeu.Board)
            Assert.False(jeu.Board.Visible)
            Assert.Equal("0", jeu.Score.Text)
            Assert.False(Module2.p.Visible)
        Next
        Assert.False(ja2.Timer1.Enabled)
        Assert.False(ja3.Timer1.Enabled)
        Assert.False(ja4.Timer1.Enabled)
    End Sub
End Class
