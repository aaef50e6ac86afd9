Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' After-turn routine, run by seul_Activated once the exercise window has closed on a right
    ''' answer (active = 1). compteurtriangle is then the number of the turn just played, the one
    ''' the exercise window counted its points for: odd turns are the player's, even turns the
    ''' computer's. After the player's turn the stand slot it left is dealt again and the computer
    ''' plays; when the computer has no tile left to play, the game ends.
    ''' </summary>
    Public Sub calculseul()
        Timer2.Enabled = False
        ' The exercise window's Quitter abandons the game: the board closes without results.
        If stopprogramme = 1 Then
            Me.Close()
            Exit Sub
        End If
        If compteurtriangle Mod 2 = 0 Then
            pcscore2.Text = Val(pcscore2.Text) + scorepc1
            Exit Sub
        End If
        nomscore2.Text = Val(nomscore2.Text) + scorenom1

        ' The stand: Load stacks the six tiles of each piece it deals on one slot and shows one of
        ' them, so every slot keeps tiles that can still be dragged, 5 px under the stand's top.
        ' A slot where none is shown is the one the player's tile left, and gets a piece not dealt
        ' before. A slot's tiles may lie a pixel apart where scaling makes them 1 px wider.
        Dim rangee As Integer = socle1.Top + 5
        Dim socle As New List(Of Integer)
        For Each tr In Panel1.Controls
            If tr.Name Like "triangle*" And tr.Enabled And tr.Top = rangee And Not socle.Exists(Function(x) Math.Abs(x - tr.Left) <= 1) Then socle.Add(tr.Left)
        Next
        For Each tr In Panel1.Controls
            If tr.Name Like "triangle*" And tr.Visible And tr.Enabled Then socle.RemoveAll(Function(x) Math.Abs(x - tr.Left) <= 1)
        Next
        For Each emplacement As Integer In socle
            Dim reste As List(Of Integer) = restants()
            If reste.Count > 0 Then
                Randomize()
                Dim piece As Integer = reste(Int(reste.Count * Rnd()))
                For v As Integer = 1 To 6
                    tr = Panel1.Controls("triangle" & piece & "_" & v)
                    tr.Top = rangee
                    tr.Left = emplacement
                    If v = 1 Then
                        tr.Visible = True
                        tr.BringToFront()
                    End If
                Next
            End If
        Next

        ' The computer's turn. It looks for a tile not dealt yet and a place beside a placed tile
        ' where the colours fit, as the tiles' MouseUp handlers test them: each side that touches a
        ' placed tile has that tile's colour, or one of the two is 4. A tile pointing up (variants 1,
        ' 3, 5) goes beside or above a tile pointing down, and the other way round. Each place keeps
        ' the number of placed tiles it touches.
        cherche.Visible = True
        cherche.Refresh()
        Dim restes As List(Of Integer) = restants()
        Randomize()
        Dim premier As Integer = Int(restes.Count * Rnd())
        Dim places As New List(Of Point)
        Dim tuiles As New List(Of String)
        Dim contacts As New List(Of Integer)
        Dim posees As New List(Of Control)
        For Each tr In Panel1.Controls
            If tr.Name Like "triangle*" And tr.Enabled = False And tr.Top < socle1.Top - triangle1_1.Height Then posees.Add(tr)
        Next
        For Each ancre As Control In posees
            ' -53 over a tile pointing down, where an up tile goes; 53 under a tile pointing up.
            Dim haut As Integer = If(Val(Microsoft.VisualBasic.Right(ancre.Name, 1)) Mod 2 = 0, -53, 53)
            For Each place As Point In New Point() {New Point(ancre.Left + 30, ancre.Top), New Point(ancre.Left - 30, ancre.Top), New Point(ancre.Left, ancre.Top + haut)}
                Dim possible As Boolean = place.X >= 0 And place.Y >= 0 And place.X <= Panel1.Width - triangle1_1.Width And place.Y < socle1.Top - triangle1_1.Height
                Dim nomg As String = Nothing
                Dim nomd As String = Nothing
                Dim nomv As String = Nothing
                Dim touche As Integer = 0
                For Each voisin As Control In posees
                    If voisin.Left = place.X And voisin.Top = place.Y Then possible = False
                    If voisin.Left = place.X - 30 And voisin.Top = place.Y Then nomg = voisin.Name : touche += 1
                    If voisin.Left = place.X + 30 And voisin.Top = place.Y Then nomd = voisin.Name : touche += 1
                    If voisin.Left = place.X And voisin.Top = place.Y - haut Then nomv = voisin.Name : touche += 1
                Next
                ' An up tile touches the tile below it with its b side and that tile's h side; a
                ' down tile touches the tile above it with its h side and that tile's b side.
                Dim couleurg As Integer = teinte(nomg, "d")
                Dim couleurd As Integer = teinte(nomd, "g")
                Dim couleurv As Integer = teinte(nomv, If(haut = -53, "h", "b"))
                For n As Integer = 0 To restes.Count - 1
                    For v As Integer = If(haut = -53, 1, 2) To 6 Step 2
                        Dim nom As String = "triangle" & restes((premier + n) Mod restes.Count) & "_" & v
                        If possible And accorde(couleurg, teinte(nom, "g")) And accorde(couleurd, teinte(nom, "d")) And accorde(couleurv, teinte(nom, If(haut = -53, "b", "h"))) Then
                            places.Add(place)
                            tuiles.Add(nom)
                            contacts.Add(touche)
                        End If
                    Next
                Next
            Next
        Next

        ' niveau (the settings' level): débutant takes the first place that fits, moyen first a
        ' place touching two tiles, fort the place touching the most tiles. The tile's own MouseUp
        ' handler places it as a player's drop: it snaps it, checks the colours and opens the
        ' exercise, whose points go to the computer. A place the handler refuses is left for the
        ' next.
        Dim ordre As Integer() = {0}
        If niveau = 2 Then ordre = New Integer() {2, 0}
        If niveau = 3 Then ordre = New Integer() {3, 2, 1}
        triangleordi = Nothing
        For Each touche As Integer In ordre
            For n As Integer = 0 To places.Count - 1
                If triangleordi Is Nothing And (touche = 0 Or contacts(n) = touche) Then
                    tr = Panel1.Controls(tuiles(n))
                    tr.Left = places(n).X
                    tr.Top = places(n).Y
                    tr.Visible = True
                    tr.BringToFront()
                    Me.GetType().GetMethod(tr.Name & "_MouseUpEvent", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Me, New Object() {tr, New AxTransPicture.__TransPictureCtl_MouseUpEvent(1)})
                    If tr.Enabled = False Then triangleordi = tr Else tr.Visible = False
                End If
            Next
        Next
        cherche.Visible = False

        ' No tile left that the computer can play: the game ends with the player's and the
        ' computer's points and the player's time; the computer's time and the rows of the third
        ' and fourth players stay empty.
        If triangleordi Is Nothing Then
            resultats({nom1.Text, pcscore.Text}, {nomscore2.Text, pcscore2.Text}, {timern2.Text})
            p.Show()
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' The pieces, 1 to 61, not dealt yet: none of their six tiles is shown or placed.
    ''' </summary>
    Private Function restants() As List(Of Integer)
        restants = New List(Of Integer)
        For n As Integer = 1 To 61
            Dim distribue As Boolean = False
            For v As Integer = 1 To 6
                tr = Panel1.Controls("triangle" & n & "_" & v)
                If tr.Visible Or tr.Enabled = False Then distribue = True
            Next
            If Not distribue Then restants.Add(n)
        Next
    End Function

    Private teintes As New Dictionary(Of String, Integer)

    ''' <summary>
    ''' The colour couleur_triangle gives for side cote of the tile named nom, read once and kept in
    ''' teintes; 0 where there is no tile.
    ''' </summary>
    Private Function teinte(ByVal nom As String, ByVal cote As String) As Integer
        If nom Is Nothing Then Return 0
        If Not teintes.ContainsKey(nom & cote) Then
            couleur1 = "coul" & Mid(nom, 9, 12) & cote
            couleur_triangle()
            teintes(nom & cote) = couleur
        End If
        Return teintes(nom & cote)
    End Function

    ''' <summary>
    ''' Two touching sides fit when they have the same colour or one of them is 4; a side with no
    ''' tile (0) fits anything.
    ''' </summary>
    Private Function accorde(ByVal voisin As Integer, ByVal tuile As Integer) As Boolean
        Return voisin = 0 Or voisin = tuile Or voisin = 4 Or tuile = 4
    End Function
End Class
