' Five tiles' handlers fill the exercise window's rows as the other handlers do. Each
' tile is released beside a placed tile as a drag leaves it (3 px off, so the snap shows), with
' the settings Jouer gives for addition and the multiplier 3.
Public Class ExerciseRowsTests

    ' Shows the board, lays a placed tile touching the snapped spot's top side when dessus is
    ' given, drops the tile gauche, haut from the anchor and checks the one exercise it opens.
    Private Shared Sub Poser(ByVal plateau As Form, ByVal nom As String, ByVal ancre As String, ByVal gauche As Integer, ByVal haut As Integer,
                             ByVal dessus As String, ByVal verifier As Action(Of calculseul))
        plateau.Show()
        Application.DoEvents()
        Try
            If dessus IsNot Nothing Then
                Dim place As Control = plateau.Controls.Find(dessus, True)(0)
                place.Top = 100 + haut - 53
                place.Left = 200 + gauche
                place.Visible = True
                place.Enabled = False
            End If
            Dim ouvertes = Deposer(plateau.Controls.Find(nom, True)(0), plateau.Controls.Find(ancre, True)(0), gauche, haut)
            Try
                verifier(ouvertes.Single())
            Finally
                For Each fenetre In ouvertes
                    fenetre.Close()
                Next
            End Try
        Finally
            Cursor.Clip = Drawing.Rectangle.Empty
            plateau.Close()
        End Try
    End Sub

    <Fact>
    Public Sub FiveTilesFillTheirExerciseRows()
        FromExeFolder()
        operation = 1
        chiffremultiple = 1
        nombrechiffre = 3
        ' The number on triangle3_5's bottom side, which touches triangle1_2's top side.
        chiffre = "coul3_5b"
        chiffrage()
        Dim dessus As String = CStr(chiffreb)
        Dim plateaux As Func(Of Form)() = {Function() New seul, Function() New jeua2, Function() New jeua3, Function() New jeua4}
        For Each nouveau In plateaux
            ' Right of triangle2_2 (right side 2): rows 2 and 3 and the total are closed, the
            ' shown row scaled.
            Poser(nouveau(), "triangle6_1", "triangle2_2", 30, 0, Nothing,
                  Sub(calcul)
                      Assert.Equal("3 x", calcul.m1.Text)
                      Assert.Equal("3 x", calcul.m2.Text)
                      Assert.Equal("/", calcul.chiffre3.Text)
                      Assert.False(calcul.resultat2.Enabled)
                      Assert.Equal("/", calcul.chiffre5.Text)
                      Assert.False(calcul.resultat3.Enabled)
                      Assert.False(calcul.total.Enabled)
                  End Sub)
            ' Right of triangle2_5 (right side 1), under triangle3_5 (bottom side 3): row 3.
            Poser(nouveau(), "triangle1_2", "triangle2_5", 30, 0, "triangle3_5",
                  Sub(calcul)
                      Assert.Equal(dessus, calcul.chiffre5.Text)
                      Assert.True(calcul.resultat3.Enabled)
                  End Sub)
        Next
        ' Right of a placed tile whose right side is 2: the scaled row, with no exception.
        Poser(New seul, "triangle17_6", "triangle2_1", 30, 0, Nothing, Sub(calcul) Assert.Equal("3 x", calcul.m1.Text))
        Poser(New jeua3, "triangle35_3", "triangle2_2", 30, 0, Nothing, Sub(calcul) Assert.Equal("3 x", calcul.m1.Text))
        ' Above triangle2_2 (top side 3): only row 1, the tile under it counted once.
        Poser(New jeua4, "triangle29_3", "triangle2_2", 0, -53, Nothing,
              Sub(calcul)
                  Assert.Equal("/", calcul.chiffre5.Text)
                  Assert.False(calcul.resultat3.Enabled)
              End Sub)
    End Sub
End Class
