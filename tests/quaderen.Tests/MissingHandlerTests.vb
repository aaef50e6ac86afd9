Imports AxTransPicture

' The MouseUp handlers of jeua2's triangle14_1 and triangle19_2 and of jeua3's triangle44_4.
' Each test opens the board as the program does (New, then Show), lays an anchor tile as Load lays
' the dealt one (Enabled = False, above the stand), puts the tile beside it as a drag leaves it and
' releases the left button through the control, whose OnMouseUp raises MouseUpEvent.
Public Class MissingHandlerTests

    ' A fitting drop snaps, opens one exercise (row 1: the anchor's number against the tile's
    ' left number chiffre1g, no second or third row) and counts the turn. An anchor whose right
    ' side colour does not fit sends the tile home, with no exercise and no count.
    Private Shared Sub Verifier(ByVal plateau As Form, ByVal tuile As AxTransPictureCtl, ByVal maison As AxTransPictureCtl,
                                ByVal ancreBonne As AxTransPictureCtl, ByVal ancreMauvaise As AxTransPictureCtl,
                                ByVal chiffreGauche As String, ByVal compteur As Label)
        FromExeFolder()
        operation = 1
        chiffremultiple = 0
        plateau.Show()
        Application.DoEvents()
        Try
            Dim tours = compteurtriangle
            Dim ouvertes = Deposer(tuile, ancreMauvaise, 30, 0)
            Assert.Empty(ouvertes)
            Assert.Equal(maison.Top, tuile.Top)
            Assert.Equal(maison.Left, tuile.Left)
            Assert.True(tuile.Enabled)
            Assert.Equal(tours, compteurtriangle)

            ancreMauvaise.Enabled = True
            ouvertes = Deposer(tuile, ancreBonne, 30, 0)
            Try
                Assert.Equal(ancreBonne.Top, tuile.Top)
                Assert.Equal(ancreBonne.Left + 30, tuile.Left)
                Assert.False(tuile.Enabled)
                Assert.Single(ouvertes)
                Dim calcul As calculseul = ouvertes(0)
                Assert.True(calcul.Visible)
                Assert.Equal(chiffreGauche, calcul.chiffre2.Text)
                Assert.Equal("+", calcul.signe1.Text)
                Assert.Equal("/", calcul.chiffre3.Text)
                Assert.Equal("/", calcul.chiffre5.Text)
                Assert.False(calcul.total.Enabled)
                Assert.Equal(tours + 1, compteurtriangle)
                Assert.Equal(CStr(tours + 1), compteur.Text)
            Finally
                For Each fenetre As calculseul In ouvertes
                    fenetre.Close()
                Next
            End Try
        Finally
            Cursor.Clip = Drawing.Rectangle.Empty
            plateau.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Jeua2Triangle14_1SnapsRightOfAFittingTile()
        ' triangle1_6's right side has colour 1 (fits), triangle1_2's has 2 (does not).
        Dim p As New jeua2
        Verifier(p, p.triangle14_1, p.triangle14_2, p.triangle1_6, p.triangle1_2, "6", p.compteur)
    End Sub

    <Fact>
    Public Sub Jeua2Triangle19_2SnapsRightOfAFittingTile()
        ' triangle1_5's right side has colour 1 (fits), triangle1_1's has 2 (does not).
        Dim p As New jeua2
        Verifier(p, p.triangle19_2, p.triangle19_1, p.triangle1_5, p.triangle1_1, "2", p.compteur)
    End Sub

    <Fact>
    Public Sub Jeua3Triangle44_4SnapsRightOfAFittingTile()
        ' For variant 4 the anchor's right side must be 2 or 4: triangle1_1 has 2, triangle1_5 1.
        Dim p As New jeua3
        Verifier(p, p.triangle44_4, p.triangle44_1, p.triangle1_1, p.triangle1_5, "3", p.compteur)
    End Sub

    <Fact>
    Public Sub Jeua2RightReleaseBesideAPlacedTileOnlyShowsTheNextVariant()
        ' triangle15_4 lies where a left release snaps it, right of triangle1_3 (right side
        ' colour 3, which fits), and the right button (VB6 code 2) is released on it.
        FromExeFolder()
        Dim p As New jeua2
        p.Show()
        Application.DoEvents()
        Try
            Dim tours = compteurtriangle
            Dim ouvertes = Deposer(p.triangle15_4, p.triangle1_3, 30, 0, MouseButtons.Right)
            For Each fenetre As calculseul In ouvertes
                fenetre.Close()
            Next
            Assert.Empty(ouvertes)
            Assert.True(p.triangle15_4.Enabled)
            Assert.True(p.triangle15_5.Visible)
            Assert.Equal(tours, compteurtriangle)
        Finally
            Cursor.Clip = Drawing.Rectangle.Empty
            p.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Jeua2DraggedTileFollowsTheCursor()
        ' A left press, then a move of the cursor over the board; the tile's MouseMove puts
        ' its top-left corner on the cursor, wherever the board sits on the screen.
        FromExeFolder()
        Dim p As New jeua2
        p.Show()
        Application.DoEvents()
        Dim curseur = Cursor.Position
        Try
            Dim tuile = p.triangle8_2
            tuile.Visible = True
            tuile.Location = New Drawing.Point(300, 300)
            Dim appuie = New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)
            GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(tuile, {appuie})
            Cursor.Position = p.Panel1.PointToScreen(New Drawing.Point(400, 350))
            GetType(Control).GetMethod("OnMouseMove", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(tuile, {appuie})
            Assert.Equal(Cursor.Position, tuile.Parent.PointToScreen(tuile.Location))
        Finally
            Cursor.Position = curseur
            p.Close()
        End Try
    End Sub

End Class
