' chiffrage: the number on each side of a tile, on the four boards.
Public Class ChiffrageTests

    Private Function Tile(ByVal board As Form, ByVal piece As Integer, ByVal variante As Integer) As Control
        Return board.Controls.Find("triangle" & piece & "_" & variante, True)(0)
    End Function

    <Fact>
    Public Sub TileDroppedBesideTheBoardTileOpensTheExerciseWithBothNumbers()
        FromExeFolder()
        operation = 1
        chiffremultiple = 0
        choixdumode = 4
        Dim board As New jeua4
        board.Show()
        Application.DoEvents()
        ' The tile Load dealt onto the middle, and the colour of its right side.
        Dim anchor = Tile(board, myvalue, myvalue2)
        Dim anchorPiece = myvalue, anchorVariant = myvalue2
        couleur1 = "coul" & anchorPiece & "_" & anchorVariant & "d"
        board.couleur_triangle()
        Dim anchorColour = couleur
        ' Pieces 1 to 4 put colours 3, 1, 2 on the left side of variants 1, 3, 5 and 1, 2, 3 on
        ' that of variants 2, 4, 6: one variant of the other parity fits (any, against a 4).
        Dim piece = If(anchorPiece = 1, 2, 1)
        Dim variante = 0
        For v = If(anchorVariant Mod 2 = 0, 1, 2) To 6 Step 2
            couleur1 = "coul" & piece & "_" & v & "g"
            board.couleur_triangle()
            If variante = 0 And (couleur = anchorColour Or anchorColour = 4) Then variante = v
        Next
        ' The anchor's own handler, on a board of its own, fixes the number on its right side.
        Dim other As New jeua4
        Relache(Tile(other, anchorPiece, anchorVariant), MouseButtons.Left)
        Dim anchorNumber = chiffre1d
        other.Dispose()

        Dim dropped = Tile(board, piece, variante)
        dropped.Visible = True
        dropped.Left = anchor.Left + 30 + 4
        dropped.Top = anchor.Top - 3
        Relache(dropped, MouseButtons.Left)
        Application.DoEvents()

        Assert.Equal(anchor.Left + 30, dropped.Left)
        Assert.Equal(anchor.Top, dropped.Top)
        Assert.False(dropped.Enabled)
        Dim exercise = Application.OpenForms.OfType(Of calculseul)().Single()
        Assert.Equal(CStr(anchorNumber), exercise.chiffre1.Text)
        Assert.Equal(CStr(chiffre1g), exercise.chiffre2.Text)
        Assert.Equal("+", exercise.signe1.Text)
        exercise.Close()
        board.Close()
    End Sub

    <Fact>
    Public Sub ChiffrageGivesEveryTileTheSidesItsHandlerFixes()
        ' jeua4 wires the MouseUp handler of every tile; each handler fixes its own sides first.
        ' The four boards share the table; jeua2 and jeua4 hand Me.chiffrage on to it.
        Dim handlers As New jeua4
        For piece = 1 To 61
            For variante = 1 To 6
                Relache(Tile(handlers, piece, variante), MouseButtons.Left)
                Dim key = "coul" & piece & "_" & variante
                Dim even = variante Mod 2 = 0
                chiffreg = 0 : chiffred = 0 : chiffreh = 0 : chiffreb = 0
                chiffre = key & "g"
                chiffrage()
                chiffre = key & "d"
                handlers.chiffrage()
                chiffre = key & If(even, "h", "b")
                chiffrage()
                Assert.Equal(key & " " & chiffre1g & " " & chiffre1d & " " & If(even, chiffre1h, chiffre1b), key & " " & chiffreg & " " & chiffred & " " & If(even, chiffreh, chiffreb))
            Next
        Next
        ' A key no tile holds, like an even variant's bottom side, leaves the outputs as they were.
        chiffreg = 7 : chiffred = 7 : chiffreh = 7 : chiffreb = 7
        chiffre = "coul1_2b"
        chiffrage()
        chiffre = "coul62_1g"
        chiffrage()
        Assert.Equal("7 7 7 7", chiffreg & " " & chiffred & " " & chiffreh & " " & chiffreb)
        handlers.Dispose()
    End Sub
End Class
