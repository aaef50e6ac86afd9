' Playing against the computer on the board seul: the board opens with its tiles dealt,
' a player's turn scores for the player and the computer answers with a tile placed where the
' colours fit, scoring for the PC; the level changes the place it takes; the end of the game fills
' fin_partie; Quitter closes the board. The tiles are dropped through their own mouse events.
Public Class SeulTests

    ' Opens the board as the settings' Jouer does against the computer, with addition only.
    Private Function Ouvre(ByVal niveauJeu As Integer) As seul
        FromExeFolder()
        choixdumode = 1
        operation = 1
        chiffremultiple = 0
        niveau = niveauJeu
        active = 0
        Dim m As New seul
        m.nom11.Text = "Anna"
        m.nom1.Text = "Anna"
        m.nomscore.Text = "Anna"
        m.pcscore.Text = "PC"
        m.signe.Text = "+"
        m.Show()
        Application.DoEvents()
        Return m
    End Function

    ' The exercise window that is open, or Nothing.
    Private Function Exercice() As calculseul
        For Each f As Form In Application.OpenForms
            If TypeOf f Is calculseul Then Return f
        Next
        Return Nothing
    End Function

    ' Answers the open exercise right and closes it with its button; gives the points.
    Private Function Repond() As Integer
        Dim o As calculseul = Exercice()
        o.resultat1.Text = Val(o.chiffre1.Text) + Val(o.chiffre2.Text)
        If o.resultat2.Enabled Then o.resultat2.Text = Val(o.chiffre3.Text) + Val(o.chiffre4.Text)
        If o.resultat3.Enabled Then o.resultat3.Text = Val(o.chiffre5.Text) + Val(o.chiffre6.Text)
        Dim points As Integer = Val(o.total.Text)
        o.Button1.PerformClick()
        Application.DoEvents()
        Return points
    End Function

    Private Function CouleurDe(ByVal m As seul, ByVal nom As String, ByVal cote As String) As Integer
        couleur1 = "coul" & Mid(nom, 9, 12) & cote
        m.couleur_triangle()
        Return couleur
    End Function

    Private Function Tuiles(ByVal m As seul, ByVal visible As Boolean, ByVal libre As Boolean) As List(Of Control)
        Dim liste As New List(Of Control)
        For Each c As Control In m.Panel1.Controls
            If c.Name Like "triangle*" And c.Visible = visible And c.Enabled = libre Then liste.Add(c)
        Next
        Return liste
    End Function

    ' Pieces with no tile shown or placed.
    Private Function NonDistribuees(ByVal m As seul) As List(Of Integer)
        Dim liste As New List(Of Integer)
        For n As Integer = 1 To 61
            Dim libre As Boolean = True
            For v As Integer = 1 To 6
                Dim c As Control = m.Panel1.Controls("triangle" & n & "_" & v)
                If c.Visible Or Not c.Enabled Then libre = False
            Next
            If libre Then liste.Add(n)
        Next
        Return liste
    End Function

    ' The placed tiles that touch a tile, and whether every touching side fits its neighbour's
    ' (same colour, or one of the two is 4).
    Private Function Voisins(ByVal m As seul, ByVal t As Control, ByRef accord As Boolean) As Integer
        Dim haut As Boolean = Val(Right(t.Name, 1)) Mod 2 = 1
        accord = True
        Dim nombre As Integer = 0
        For Each c As Control In Tuiles(m, True, False)
            Dim a, b As Integer
            If c.Left = t.Left - 30 And c.Top = t.Top Then
                a = CouleurDe(m, c.Name, "d") : b = CouleurDe(m, t.Name, "g")
            ElseIf c.Left = t.Left + 30 And c.Top = t.Top Then
                a = CouleurDe(m, c.Name, "g") : b = CouleurDe(m, t.Name, "d")
            ElseIf c.Left = t.Left And c.Top = t.Top + If(haut, 53, -53) Then
                a = CouleurDe(m, c.Name, If(haut, "h", "b")) : b = CouleurDe(m, t.Name, If(haut, "b", "h"))
            Else
                Continue For
            End If
            nombre += 1
            If Not (a = b Or a = 4 Or b = 4) Then accord = False
        Next
        Return nombre
    End Function

    Private Sub Ferme(ByVal m As seul)
        Dim o As calculseul = Exercice()
        While o IsNot Nothing
            o.Close()
            o = Exercice()
        End While
        p.Hide()
        If Not m.IsDisposed Then m.Close()
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub NewSeulOpensWithItsTilesDealt()
        Dim m As seul = Ouvre(1)
        Dim plateau As List(Of Control) = Tuiles(m, True, False)
        Dim socle As List(Of Control) = Tuiles(m, True, True)
        Assert.Equal(1, plateau.Count)
        Assert.Equal(5, socle.Count)
        Dim pieces As New List(Of String)
        For Each c As Control In socle
            Assert.Equal(socle(0).Top, c.Top)
            Assert.True(c.Top > plateau(0).Top)
            pieces.Add(Split(c.Name, "_")(0))
        Next
        pieces.Add(Split(plateau(0).Name, "_")(0))
        Assert.Equal(6, pieces.Distinct().Count())
        Assert.Equal("0", m.nomscore2.Text)
        Assert.Equal("0", m.pcscore2.Text)
        Ferme(m)
    End Sub

    <Fact>
    Public Sub PlayerTurnScoresThenComputerPlacesAndScores()
        Dim m As seul = Ouvre(1)
        Dim centre As Control = Tuiles(m, True, False)(0)
        Dim haut As Boolean = Val(Right(centre.Name, 1)) Mod 2 = 1
        ' A stand tile, turned with the right button where the board tile points up, is dropped
        ' beside the board tile until one snaps.
        Dim posee As Control = Nothing
        For Each tuile As Control In Tuiles(m, True, True)
            Dim joue As Control = tuile
            If haut And posee Is Nothing Then
                Relache(tuile, MouseButtons.Right)
                joue = m.Panel1.Controls(Replace(tuile.Name, "_1", "_2"))
            End If
            For Each place As System.Drawing.Point In New System.Drawing.Point() {New System.Drawing.Point(centre.Left + 30, centre.Top), New System.Drawing.Point(centre.Left - 30, centre.Top), New System.Drawing.Point(centre.Left, centre.Top + If(haut, 53, -53))}
                If posee Is Nothing Then
                    joue.Location = place
                    Relache(joue, MouseButtons.Left)
                    If Not joue.Enabled Then posee = joue
                End If
            Next
        Next
        Assert.NotNull(posee)
        Assert.Equal(1, compteurtriangle)
        Assert.Equal("1", Exercice().compteurtr2.Text)

        Dim pointsJoueur As Integer = Repond()
        If active = 1 Then m.seul_Activated(m, EventArgs.Empty)
        Assert.Equal(pointsJoueur, CInt(m.nomscore2.Text))
        Assert.Equal("0", m.pcscore2.Text)
        ' The stand is full again, and the computer has placed a tile of its own.
        Assert.Equal(5, Tuiles(m, True, True).Count)
        Assert.Equal(3, Tuiles(m, True, False).Count)
        Assert.False(m.cherche.Visible)
        Dim ordi As Control = triangleordi
        Assert.False(ordi.Enabled)
        Dim accord As Boolean
        Assert.True(Voisins(m, ordi, accord) >= 1)
        Assert.True(accord)
        Assert.Equal(2, compteurtriangle)
        Assert.Equal("2", Exercice().compteurtr2.Text)

        Dim pointsOrdi As Integer = Repond()
        If active = 1 Then m.seul_Activated(m, EventArgs.Empty)
        Assert.Equal(pointsOrdi, CInt(m.pcscore2.Text))
        Assert.Equal(pointsJoueur, CInt(m.nomscore2.Text))
        Assert.False(m.Timer2.Enabled)
        Assert.Null(Exercice())
        Ferme(m)
    End Sub

    ' Two tiles pointing down, 60 px apart, leave a notch that touches both; the board tile,
    ' brought first, has places that touch one tile. After a player's turn (turn 1), débutant
    ' takes the first place that fits, fort the one touching most.
    Private Function JoueOrdi(ByVal niveauJeu As Integer) As Integer
        Dim m As seul = Ouvre(niveauJeu)
        Dim centre As Control = Tuiles(m, True, False)(0)
        Dim libres As List(Of Integer) = NonDistribuees(m)
        Dim a As Control = m.Panel1.Controls("triangle" & libres(0) & "_2")
        Dim c As Control = Nothing
        For Each n As Integer In libres.Skip(1)
            If c Is Nothing AndAlso CouleurDe(m, "triangle" & n & "_2", "g") <> CouleurDe(m, a.Name, "d") Then c = m.Panel1.Controls("triangle" & n & "_2")
        Next
        a.Location = New System.Drawing.Point(centre.Left - 300, centre.Top)
        c.Location = New System.Drawing.Point(centre.Left - 240, centre.Top)
        For Each t As Control In New Control() {a, c}
            t.Visible = True
            t.Enabled = False
            t.BringToFront()
        Next
        centre.BringToFront()
        compteurtriangle = 1
        scorenom1 = 0
        active = 1
        m.seul_Activated(m, EventArgs.Empty)
        Dim accord As Boolean
        Dim contacts As Integer = Voisins(m, triangleordi, accord)
        Assert.True(accord)
        Assert.NotNull(Exercice())
        Ferme(m)
        Return contacts
    End Function

    <Fact>
    Public Sub DebutantAndFortChooseDifferently()
        Assert.Equal(1, JoueOrdi(1))
        Assert.Equal(2, JoueOrdi(3))
    End Sub

    <Fact>
    Public Sub LastTileEndsTheGameAndFillsFinPartie()
        Dim m As seul = Ouvre(3)
        ' Every piece not dealt yet is taken, so the computer has no tile left to play.
        For Each n As Integer In NonDistribuees(m)
            For v As Integer = 1 To 6
                m.Panel1.Controls("triangle" & n & "_" & v).Enabled = False
            Next
        Next
        m.pcscore2.Text = "12"
        m.timern2.Text = "0:01:07"
        ' The rows a 3- or 4-player game leaves on the shared p.
        p.nom3.Text = "Cid" : p.nom4.Text = "Dan" : p.point3.Text = "630" : p.point4.Text = "480"
        p.temps2.Text = "0:02:00" : p.temps3.Text = "0:03:00" : p.temps4.Text = "0:04:00"
        compteurtriangle = 5
        scorenom1 = 9
        active = 1
        m.seul_Activated(m, EventArgs.Empty)
        Assert.Equal("Anna", p.nom.Text)
        Assert.Equal("9", p.point.Text)
        Assert.Equal("PC", p.nom2.Text)
        Assert.Equal("12", p.point2.Text)
        Assert.Equal("0:01:07", p.temps1.Text)
        Assert.Equal({"", "", "", "", "", "", ""}, {p.nom3.Text, p.nom4.Text, p.point3.Text, p.point4.Text, p.temps2.Text, p.temps3.Text, p.temps4.Text})
        Assert.True(p.Visible)
        Assert.False(m.Visible)
        Assert.Null(Exercice())
        Ferme(m)
    End Sub

    <Fact>
    Public Sub QuitterClosesTheBoardWithoutResults()
        Dim m As seul = Ouvre(1)
        p.nom.Text = ""
        stopprogramme = 1
        compteurtriangle = 1
        scorenom1 = 4
        active = 1
        m.seul_Activated(m, EventArgs.Empty)
        Assert.False(m.Visible)
        Assert.Equal("0", m.nomscore2.Text)
        Assert.Equal("", p.nom.Text)
        Assert.Null(Exercice())
        stopprogramme = 0
        Ferme(m)
    End Sub
End Class
