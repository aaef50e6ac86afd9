' Handles the release of one draggable puzzle piece. The piece carries the value 2 on its left
' edge, 7 on its right edge and 1 on its lower edge. On release it tries to snap beside or above a
' piece already placed, trying three layouts in order and checking that the colours of the
' touching edges match. It then sends the piece back if it landed exactly on another placed piece.
' On success it opens a calculseul window that pairs each touching edge's number with this piece's
' own number under the current operation, and it bumps the placement counter. All state passes
' through shared variables (colour, digit, flags), so the order of the scans below matters.
Imports System.Media


Partial Public Class seul
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The right button swaps this piece for its alternate picture and returns at once. Every other
    ''' button runs the whole placement search. If no placed piece is near enough, the piece is
    ''' moved back to triangle8_2's position with no calculation window and no count.
    ''' </summary>
    Private Sub triangle8_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle8_5.MouseUpEvent

        ' The right button hides this piece and shows triangle8_6 in front. The placement scans
        ' below do not run for triangle8_5.
        If e.button = 2 Then 'clic droit
            triangle8_5.Visible = False
            triangle8_6.Visible = True
            triangle8_6.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. Any button other than 1 or 2 still reaches the
        ' placement search with _mouseDown left as it was.
        If e.button = 1 Then 'clic gauche
            _mouseDown = False
        End If

        ' These nine flags record what each layout found: trgN = anchor found and piece snapped,
        ' trdN = a side neighbour matched, trhN = a neighbour 53 pixels lower matched. The suffix
        ' N is the layout, tried in the order 1, 2, 3. They must be zeroed on every release,
        ' because the later layouts run only while the earlier anchor flags are 0.
        trg1 = 0 'triangles gauches
        trd1 = 0 'triangles droites
        trh1 = 0 'triangles haut

        trg2 = 0 'triangles gauches
        trd2 = 0 'triangles droites
        trh2 = 0 'triangles haut

        trg3 = 0 'triangles gauches
        trd3 = 0 'triangles droites
        trh3 = 0 'triangles haut

        ' These are this piece's own edge numbers: 2 faces a neighbour on its left, 7 faces one on
        ' its right, and 1 faces one 53 pixels below. Each is paired with the neighbour's matching
        ' edge number in the calculation window.
        chiffre1g = 2
        chiffre1d = 7
        chiffre1b = 1


        ' Layout 1 puts the piece just to the right of a placed piece. The loops build the names
        ' triangle1_2 through triangle61_6 using only the even suffixes 2, 4 and 6, which is 61 ×
        ' 3 = 183 names. Each name is compared against every control in Panel1, so the cost grows
        ' with both counts.
        a = 1
        Do Until a > 61
            b = 2
            Do Until b > 6
                ' For example, a = 12 and b = 4 give "triangle12_4". A name with no matching
                ' control in Panel1 is simply skipped.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled means already placed, because this handler disables a piece
                        ' when it snaps. The Top test keeps only pieces whose top is at least one
                        ' piece height (taken from triangle1_1) above socle1. Pieces sitting lower
                        ' than that cannot serve as an anchor here.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid starting at character 9 drops the 8-letter prefix "triangle".
                            ' For "triangle12_4" it gives "12_4", so couleur1 becomes "coul12_4d".
                            ' The suffix d picks the anchor's right edge, which is the edge that
                            ' touches this piece's left edge.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' The colour test on the next lines reads couleur after this call,
                            ' with couleur1 set just above. The call must therefore stay between
                            ' the two.
                            couleur_triangle()
                            ' The snap spot is 30 pixels to the right of the anchor, and the drop
                            ' may miss it by up to 10 pixels each way. Example: anchor at Left
                            ' 100, Top 200, piece dropped at Left 137, Top 205. Then 137 − 130 = 7
                            ' and 205 − 200 = 5, both within 10, so the piece snaps.
                            If triangle8_5.Top - ctrl.Top <= 10 And triangle8_5.Top - ctrl.Top >= -10 And triangle8_5.Left - (ctrl.Left + 30) <= 10 And triangle8_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 3 or 4 on the anchor's right edge are
                                ' accepted. Any other code near the snap spot rejects the drop
                                ' outright.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage runs with chiffre set to the same edge key, and
                                    ' chiffred is read right after it. That value is kept in
                                    ' chiffre2d, to be paired with chiffre1g in the first row of
                                    ' the window.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d" 'nous chiffrons le triangle, pour pouvoir silhouater soit 2, soit 7, ect...
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece moves to the exact spot, for example Left 130, Top
                                    ' 200 in the case above. Scanning goes on from this new
                                    ' position, so a later matching anchor can move the piece
                                    ' again and overwrite chiffre2d.
                                    triangle8_5.Top = ctrl.Top
                                    triangle8_5.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. That is the same state
                                    ' the scans use to recognise placed pieces, which is why the
                                    ' overlap check below has to exclude this piece by name.
                                    triangle8_5.Enabled = False ' on désactive le triangle 8 5 ( le triangle qui va silhouetter )
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece goes back to triangle8_2's
                                    ' position and the handler ends. No neighbour search, no
                                    ' window and no counter update take place.
                                    triangle8_5.Top = triangle8_2.Top
                                    triangle8_5.Left = triangle8_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
                b = b + 2
            Loop
            a = a + 1
        Loop

        'on cherche quels sont les triangles à droite 

        If trg1 = 1 Then

            ' The piece has already been snapped, so neighbours are matched on exact coordinates
            ' with no tolerance. This search runs over every placed piece, with no height limit.
            c = 1
            Do Until c > 61
                d = 2
                Do Until d > 6
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The suffix g picks the neighbour's left edge, the one touching
                                ' this piece's right edge. For "triangle9_2" the key is
                                ' "coul9_2g".
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Example: with the piece at Left 130, Top 200, only a placed
                                ' piece at exactly Left 160, Top 200 counts as its right
                                ' neighbour.
                                If triangle8_5.Left + 30 = ctrl2.Left And triangle8_5.Top = ctrl2.Top Then
                                    ' The left edge of the right neighbour must have colour code 1
                                    ' or 4. Any other code undoes the placement.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g" 'nous chiffrons le triangle, pour pouvoir silhouater soit 2, soit 7, ect...
                                        chiffrage()
                                        ' chiffreg is read after chiffrage and stored in
                                        ' chiffre3g, which the second row pairs with chiffre1d
                                        ' (7).
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was disabled when it snapped, so a rejection
                                        ' here must enable it again as well as move it back.
                                        ' Otherwise it would stay marked as placed at
                                        ' triangle8_2's spot.
                                        triangle8_5.Top = triangle8_2.Top
                                        triangle8_5.Left = triangle8_2.Left
                                        triangle8_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    d = d + 2
                Loop
                c = c + 1
            Loop

        End If

        'on cherche maintenant si il y a des triangles en haut

        If trg1 = 1 Then

            ' This looks for a placed piece directly below, at the same Left and exactly 53 pixels
            ' further down the screen. Its "h" edge faces this piece's lower edge.
            f = 1
            Do Until f > 61
                g = 2
                Do Until g > 6
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                ' Example: piece at Left 130, Top 200 matches only a placed piece
                                ' at Left 130, Top 253.
                                If triangle8_5.Top + 53 = ctrl3.Top And triangle8_5.Left = ctrl3.Left Then
                                    ' The lower neighbour's "h" edge must have colour code 2 or 4.
                                    ' Any other code undoes the whole placement.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h" 'nous chiffrons le triangle, pour pouvoir silhouater soit 2, soit 7, ect...
                                        chiffrage()
                                        ' chiffreh is read after chiffrage and stored in
                                        ' chiffre4h, which the third row pairs with chiffre1b (1).
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle8_5.Top = triangle8_2.Top
                                        triangle8_5.Left = triangle8_2.Left
                                        triangle8_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    g = g + 2
                Loop
                f = f + 1
            Loop

        End If

        'NETTOYAGE
        h = 1
        ' The overlap check scans only the odd suffixes 1, 3 and 5 (i steps by 2 from 1). It runs
        ' after the neighbour searches and before any window opens, even when no anchor was found.
        Do While h <= 61
            i = 1
            Do While i <= 5
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' If a placed piece sits at exactly the same Top and Left, the drop is
                            ' refused. The name test is needed because this piece is itself
                            ' disabled after snapping and has the odd suffix 5, so without it the
                            ' piece would always collide with itself.
                            If triangle8_5.Top = ctrl4.Top And triangle8_5.Left = ctrl4.Left And ctrl4.Name <> "triangle8_5" Then
                                ' Exit Sub here skips the window, the counter and the final
                                ' fallback. So a colliding piece is re-enabled and returned to
                                ' triangle8_2 with nothing else changed.
                                triangle8_5.Enabled = True
                                triangle8_5.Top = triangle8_2.Top
                                triangle8_5.Left = triangle8_2.Left
                                triangle8_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
                i = i + 2
            Loop
            h = h + 1
        Loop


        ' From here on, layout 1 succeeded and passed the overlap check.
        If trg1 = 1 Then


            ' A new calculseul window opens on every successful placement. Earlier windows are not
            ' closed here.
            Dim affiche As New calculseul
            affiche.Show()

            ' Timer2 is started and valide is set to "1" before the window's fields are filled.
            ' Both happen once for each window opened.
            Timer2.Enabled = True
            valide.Text = "1"

            ' Operation codes: 1 shows "+", 2 shows "-", 3 shows "x" and 4 shows ":". Any other
            ' value leaves the first row's numbers and sign unset by this handler.
            If operation = 1 Then
                affiche.chiffre1.Text = chiffre2d
                affiche.chiffre2.Text = chiffre1g
                affiche.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger value, as judged by ">", goes first. Example:
                ' chiffre2d = 5 against chiffre1g = 2 shows "5 - 2". chiffre2d = 1 shows "2 - 1".
                If chiffre2d > chiffre1g Then
                    affiche.chiffre1.Text = chiffre2d
                    affiche.chiffre2.Text = chiffre1g
                Else
                    affiche.chiffre1.Text = chiffre1g
                    affiche.chiffre2.Text = chiffre2d
                End If
                affiche.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize seeds Rnd from the system timer, so the factor order differs from run
                ' to run.
                Randomize()
                ' Rnd returns a value in [0, 1), so Int(2·Rnd + 1) is 1 or 2. Example: Rnd = 0.73
                ' gives Int(2.46) = 2, which puts this piece's number first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    affiche.chiffre1.Text = chiffre2d
                    affiche.chiffre2.Text = chiffre1g
                Else
                    affiche.chiffre1.Text = chiffre1g
                    affiche.chiffre2.Text = chiffre2d
                End If

                affiche.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    affiche.chiffre1.Text = chiffre2d
                    affiche.chiffre2.Text = chiffre1g
                Else
                    affiche.chiffre1.Text = chiffre1g
                    affiche.chiffre2.Text = chiffre2d
                End If

                affiche.signe1.Text = ":"

            End If

            ' The second row is filled only when a right neighbour matched. Its numbers are the
            ' neighbour's left-edge value and this piece's 7.
            If trd1 = 1 Then

                If operation = 1 Then
                    affiche.chiffre3.Text = chiffre3g
                    affiche.chiffre4.Text = chiffre1d
                    affiche.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        affiche.chiffre3.Text = chiffre3g
                        affiche.chiffre4.Text = chiffre1d
                    Else
                        affiche.chiffre3.Text = chiffre1d
                        affiche.chiffre4.Text = chiffre3g
                    End If
                    affiche.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        affiche.chiffre3.Text = chiffre3g
                        affiche.chiffre4.Text = chiffre1d
                    Else
                        affiche.chiffre3.Text = chiffre1d
                        affiche.chiffre4.Text = chiffre3g
                    End If

                    affiche.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        affiche.chiffre3.Text = chiffre3g
                        affiche.chiffre4.Text = chiffre1d
                    Else
                        affiche.chiffre3.Text = chiffre1d
                        affiche.chiffre4.Text = chiffre3g
                    End If

                    affiche.signe2.Text = ":"

                End If

            End If

            ' The third row is filled only when a piece 53 pixels below matched. It pairs that
            ' piece's "h" value with this piece's 1.
            If trh1 = 1 Then

                If operation = 1 Then
                    affiche.chiffre5.Text = chiffre4h
                    affiche.chiffre6.Text = chiffre1b
                    affiche.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        affiche.chiffre5.Text = chiffre4h
                        affiche.chiffre6.Text = chiffre1b
                    Else
                        affiche.chiffre5.Text = chiffre1b
                        affiche.chiffre6.Text = chiffre4h
                    End If
                    affiche.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        affiche.chiffre5.Text = chiffre4h
                        affiche.chiffre6.Text = chiffre1b
                    Else
                        affiche.chiffre5.Text = chiffre1b
                        affiche.chiffre6.Text = chiffre4h
                    End If

                    affiche.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        affiche.chiffre5.Text = chiffre4h
                        affiche.chiffre6.Text = chiffre1b
                    Else
                        affiche.chiffre5.Text = chiffre1b
                        affiche.chiffre6.Text = chiffre4h
                    End If

                    affiche.signe3.Text = ":"

                End If

            End If

            ' Unused rows get "/" in every field, and their result box is disabled, so only the
            ' rows that have edge pairs can take an answer.
            If trd1 = 0 Then

                affiche.chiffre3.Text = "/"
                affiche.chiffre4.Text = "/"
                affiche.resultat2.Text = "/"
                affiche.resultat2.Enabled = False

            End If

            If trh1 = 0 Then

                affiche.chiffre5.Text = "/"
                affiche.chiffre6.Text = "/"
                affiche.resultat3.Text = "/"
                affiche.resultat3.Enabled = False


            End If

            ' With only the first row in use, the total field is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then

                affiche.total.Text = "/"
                affiche.total.Enabled = False


            End If

            ' When chiffremultiple is 1, each used row's two number labels get the nombrechiffre
            ' prefix. Rows that are not used keep their m labels as they are.
            If chiffremultiple = 1 Then

                affiche.m1.Text = nombrechiffre & " x"
                affiche.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    affiche.m3.Text = nombrechiffre & " x"
                    affiche.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then

                    affiche.m5.Text = nombrechiffre & " x"
                    affiche.m6.Text = nombrechiffre & " x"

                End If

            End If
        End If

        ' Layout 2 runs only when layout 1 found no anchor. It puts the piece just to the left of
        ' a placed piece, matched on that piece's left edge ("g").
        If trg1 = 0 Then 'si il n'y pas de triangles à droite

            'on regarde les triangles à gauche

            a = 1
            Do Until a > 61
                b = 2
                Do Until b > 6
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                ' Here the key ends in "g". For "triangle12_4" it is "coul12_4g",
                                ' the anchor's left edge, which faces this piece's right edge.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The snap spot is 30 pixels left of the anchor, within 10 pixels
                                ' each way. Example: anchor at Left 200, Top 200, piece at Left
                                ' 165, Top 195. Then 165 − 170 = −5 and 195 − 200 = −5, so it
                                ' snaps to Left 170, Top 200.
                                If triangle8_5.Top - ctrl.Top <= 10 And triangle8_5.Top - ctrl.Top >= -10 And triangle8_5.Left - (ctrl.Left - 30) <= 10 And triangle8_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's left edge must have colour code 1 or 4, the
                                    ' same codes layout 1 accepts for a right-hand neighbour.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g" 'nous chiffrons le triangle, pour pouvoir silhouater soit 2, soit 7, ect...
                                        chiffrage()
                                        ' The anchor's value goes into chiffre2g, paired with
                                        ' chiffre1d (7) in the first row, because the anchor
                                        ' touches this piece's right side.
                                        chiffre2g = chiffreg
                                        triangle8_5.Top = ctrl.Top
                                        triangle8_5.Left = ctrl.Left - 30
                                        triangle8_5.Enabled = False ' on désactive le triangle 8 5 ( le triangle qui va silhouetter )
                                        trg2 = 1
                                        ' gauche is set to 1 only in this layout.
                                        gauche = 1
                                    Else
                                        triangle8_5.Top = triangle8_2.Top
                                        triangle8_5.Left = triangle8_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop
                a = a + 1
            Loop
            'on a fait le tours de toutes les solutions

            'on cherche quels sont les triangles à droite 

            If trg2 = 1 Then

                ' With the piece now left of its anchor, this looks for a placed piece exactly 30
                ' pixels further left, whose right edge ("d") touches this piece's left edge.
                c = 1
                Do Until c > 61
                    d = 2
                    Do Until d > 6
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' Example: piece at Left 170, Top 200 matches only a placed
                                    ' piece at Left 140, Top 200.
                                    If triangle8_5.Left - 30 = ctrl2.Left And triangle8_5.Top = ctrl2.Top Then
                                        ' The left neighbour's right edge must have colour code 3
                                        ' or 4. Any other code re-enables the piece and sends it
                                        ' back.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d" 'nous chiffrons le triangle, pour pouvoir silhouater soit 2, soit 7, ect...
                                            chiffrage()
                                            ' Stored in chiffre3d, which the second row pairs with
                                            ' chiffre1g (2).
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle8_5.Top = triangle8_2.Top
                                            triangle8_5.Left = triangle8_2.Left
                                            triangle8_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop
                    c = c + 1
                Loop

            End If

            'on cherche maintenant si il y a des triangles en haut

            If trg2 = 1 Then

                ' This is the same check for a piece 53 pixels below as in layout 1. It writes the
                ' shared chiffre4h, and the third row reads it.
                f = 1
                Do Until f > 61
                    g = 2
                    Do Until g > 6
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle8_5.Top + 53 = ctrl3.Top And triangle8_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h" 'nous chiffrons le triangle, pour pouvoir silhouater soit 2, soit 7, ect...
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle8_5.Top = triangle8_2.Top
                                            triangle8_5.Left = triangle8_2.Left
                                            triangle8_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop
                    f = f + 1
                Loop

            End If

            'NETTOYAGE
            h = 1
            ' This is the same overlap check as in layout 1. It runs whether or not layout 2 found
            ' an anchor.
            Do While h <= 61
                i = 1
                Do While i <= 5
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle8_5.Top = ctrl4.Top And triangle8_5.Left = ctrl4.Left And ctrl4.Name <> "triangle8_5" Then
                                    triangle8_5.Enabled = True
                                    triangle8_5.Top = triangle8_2.Top
                                    triangle8_5.Left = triangle8_2.Left
                                    triangle8_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop
                h = h + 1
            Loop


            ' This window is filled like layout 1's, but the rows are mirrored. The first row
            ' pairs the anchor's left edge with this piece's 7, and the second row pairs the left
            ' neighbour's right edge with this piece's 2.
            If trg2 = 1 Then

                Dim affiche As New calculseul
                affiche.Show()

                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    affiche.chiffre1.Text = chiffre2g
                    affiche.chiffre2.Text = chiffre1d
                    affiche.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example for subtraction: chiffre2g = 9 against chiffre1d = 7 shows "9 - 7".
                    ' chiffre2g = 3 shows "7 - 3".
                    If chiffre2g > chiffre1d Then
                        affiche.chiffre1.Text = chiffre2g
                        affiche.chiffre2.Text = chiffre1d
                    Else
                        affiche.chiffre1.Text = chiffre1d
                        affiche.chiffre2.Text = chiffre2g
                    End If
                    affiche.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        affiche.chiffre1.Text = chiffre2g
                        affiche.chiffre2.Text = chiffre1d
                    Else
                        affiche.chiffre1.Text = chiffre1d
                        affiche.chiffre2.Text = chiffre2g
                    End If

                    affiche.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        affiche.chiffre1.Text = chiffre2g
                        affiche.chiffre2.Text = chiffre1d
                    Else
                        affiche.chiffre1.Text = chiffre1d
                        affiche.chiffre2.Text = chiffre2g
                    End If

                    affiche.signe1.Text = ":"

                End If

                ' The second row is used only when layout 2 found a left neighbour.
                If trd2 = 1 Then

                    If operation = 1 Then
                        affiche.chiffre3.Text = chiffre3d
                        affiche.chiffre4.Text = chiffre1g
                        affiche.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            affiche.chiffre3.Text = chiffre3d
                            affiche.chiffre4.Text = chiffre1g
                        Else
                            affiche.chiffre3.Text = chiffre1g
                            affiche.chiffre4.Text = chiffre3d
                        End If
                        affiche.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            affiche.chiffre3.Text = chiffre3d
                            affiche.chiffre4.Text = chiffre1g
                        Else
                            affiche.chiffre3.Text = chiffre1g
                            affiche.chiffre4.Text = chiffre3d
                        End If

                        affiche.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            affiche.chiffre3.Text = chiffre3d
                            affiche.chiffre4.Text = chiffre1g
                        Else
                            affiche.chiffre3.Text = chiffre1g
                            affiche.chiffre4.Text = chiffre3d
                        End If

                        affiche.signe2.Text = ":"

                    End If

                End If

                ' The third row reuses chiffre4h and chiffre1b exactly as in layout 1.
                If trh2 = 1 Then

                    If operation = 1 Then
                        affiche.chiffre5.Text = chiffre4h
                        affiche.chiffre6.Text = chiffre1b
                        affiche.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            affiche.chiffre5.Text = chiffre4h
                            affiche.chiffre6.Text = chiffre1b
                        Else
                            affiche.chiffre5.Text = chiffre1b
                            affiche.chiffre6.Text = chiffre4h
                        End If
                        affiche.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            affiche.chiffre5.Text = chiffre4h
                            affiche.chiffre6.Text = chiffre1b
                        Else
                            affiche.chiffre5.Text = chiffre1b
                            affiche.chiffre6.Text = chiffre4h
                        End If

                        affiche.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            affiche.chiffre5.Text = chiffre4h
                            affiche.chiffre6.Text = chiffre1b
                        Else
                            affiche.chiffre5.Text = chiffre1b
                            affiche.chiffre6.Text = chiffre4h
                        End If

                        affiche.signe3.Text = ":"

                    End If

                End If

                ' Unused rows and, below, the total are shown as "/" and disabled, in the same way
                ' as in layout 1.
                If trd2 = 0 Then

                    affiche.chiffre3.Text = "/"
                    affiche.chiffre4.Text = "/"
                    affiche.resultat2.Text = "/"
                    affiche.resultat2.Enabled = False

                End If

                If trh2 = 0 Then

                    affiche.chiffre5.Text = "/"
                    affiche.chiffre6.Text = "/"
                    affiche.resultat3.Text = "/"
                    affiche.resultat3.Enabled = False


                End If

                If trd2 = 0 And trh2 = 0 Then

                    affiche.total.Text = "/"
                    affiche.total.Enabled = False


                End If

                ' The prefix labels follow the same rule as in layout 1, applied to layout 2's row
                ' flags.
                If chiffremultiple = 1 Then

                    affiche.m1.Text = nombrechiffre & " x"
                    affiche.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        affiche.m3.Text = nombrechiffre & " x"
                        affiche.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then

                        affiche.m5.Text = nombrechiffre & " x"
                        affiche.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If

        End If

        ' Layout 3 runs only when neither of the first two found an anchor. It puts the piece
        ' directly above a placed piece, 53 pixels higher, matched on that piece's "h" edge.
        If trg1 = 0 And trg2 = 0 Then

            'S'il n'y a aucune solution avec deux triangles, on fini par une solution avec trois triangles

            'On cherche les triangles en bas à gauche

            a = 1
            Do Until a > 61
                b = 2
                Do Until b > 6
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The key ends in "h", so the anchor's colour and value are those
                                ' of the edge that faces this piece from below.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The snap spot is 53 pixels above the anchor at the same Left,
                                ' within 10 pixels each way. Example: anchor at Left 100, Top 300,
                                ' piece at Left 95, Top 250. Then 250 − 300 + 53 = 3 and 95 − 100
                                ' = −5, so it snaps to Left 100, Top 247.
                                If triangle8_5.Top - ctrl.Top + 53 <= 10 And triangle8_5.Top - ctrl.Top + 53 >= -10 And triangle8_5.Left - ctrl.Left <= 10 And triangle8_5.Left - ctrl.Left >= -10 Then
                                    ' The anchor's "h" edge must have colour code 2 or 4, the same
                                    ' codes accepted for a lower neighbour in the other layouts.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h" 'nous chiffrons le triangle, pour pouvoir silhouater soit 2, soit 7, ect...
                                        chiffrage()
                                        ' Stored in chiffre2h, which the first row pairs with
                                        ' chiffre1b (1).
                                        chiffre2h = chiffreh

                                        triangle8_5.Top = ctrl.Top - 53
                                        triangle8_5.Left = ctrl.Left
                                        triangle8_5.Enabled = False ' on désactive le triangle 8 5 ( le triangle qui va silhouetter )
                                        trg3 = 1
                                    Else
                                        triangle8_5.Top = triangle8_2.Top
                                        triangle8_5.Left = triangle8_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop
                a = a + 1
            Loop

            'on cherche quels sont les triangles à droite 

            If trg3 = 1 Then

                ' This looks for a placed piece exactly 30 pixels to the left with a matching
                ' right edge, using the same test as layout 2's left-neighbour search.
                c = 1
                Do Until c > 61
                    d = 2
                    Do Until d > 6
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle8_5.Left - 30 = ctrl2.Left And triangle8_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d" 'nous chiffrons le triangle, pour pouvoir silhouater soit 2, soit 7, ect...
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle8_5.Top = triangle8_2.Top
                                            triangle8_5.Left = triangle8_2.Left
                                            triangle8_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop
                    c = c + 1
                Loop

            End If

            If trg3 = 1 Then 'les solutions de gauche de trois triangles sont épuisées

                'on cherche les triangles à droite des trois triangles

                f = 1
                ' This looks for a placed piece exactly 30 pixels to the right with a matching
                ' left edge, using the same position and colour test as layout 1's right-neighbour
                ' search.
                Do Until f > 61
                    g = 2
                    Do Until g > 6
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle8_5.Left + 30 = ctrl3.Left And triangle8_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g" 'nous chiffrons le triangle, pour pouvoir silhouater soit 2, soit 7, ect...
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle8_5.Top = triangle8_2.Top
                                            triangle8_5.Left = triangle8_2.Left
                                            triangle8_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop
                    f = f + 1
                Loop

            End If


            ' This is the same overlap check as in the other layouts, run before layout 3's window
            ' opens.
            h = 1
            Do While h <= 61
                i = 1
                Do While i <= 5
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle8_5.Top = ctrl4.Top And triangle8_5.Left = ctrl4.Left And ctrl4.Name <> "triangle8_5" Then
                                    triangle8_5.Enabled = True
                                    triangle8_5.Top = triangle8_2.Top
                                    triangle8_5.Left = triangle8_2.Left
                                    triangle8_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop
                h = h + 1
            Loop

            ' In this window the first row pairs the anchor below with this piece's 1, and the
            ' second row reads chiffre3d with this piece's 2.
            If trg3 = 1 Then


                Dim affiche As New calculseul
                affiche.Show()

                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    affiche.chiffre1.Text = chiffre2h
                    affiche.chiffre2.Text = chiffre1b
                    affiche.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        affiche.chiffre1.Text = chiffre2h
                        affiche.chiffre2.Text = chiffre1b
                    Else
                        affiche.chiffre1.Text = chiffre1b
                        affiche.chiffre2.Text = chiffre2h
                    End If
                    affiche.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        affiche.chiffre1.Text = chiffre2h
                        affiche.chiffre2.Text = chiffre1b
                    Else
                        affiche.chiffre1.Text = chiffre1b
                        affiche.chiffre2.Text = chiffre2h
                    End If

                    affiche.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        affiche.chiffre1.Text = chiffre2h
                        affiche.chiffre2.Text = chiffre1b
                    Else
                        affiche.chiffre1.Text = chiffre1b
                        affiche.chiffre2.Text = chiffre2h
                    End If

                    affiche.signe1.Text = ":"

                End If


                ' The second row is filled from chiffre3d and chiffre1g whenever trd3 is 1.
                If trd3 = 1 Then

                    If operation = 1 Then
                        affiche.chiffre3.Text = chiffre3d
                        affiche.chiffre4.Text = chiffre1g
                        affiche.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            affiche.chiffre3.Text = chiffre3d
                            affiche.chiffre4.Text = chiffre1g
                        Else
                            affiche.chiffre3.Text = chiffre1g
                            affiche.chiffre4.Text = chiffre3d
                        End If
                        affiche.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            affiche.chiffre3.Text = chiffre3d
                            affiche.chiffre4.Text = chiffre1g
                        Else
                            affiche.chiffre3.Text = chiffre1g
                            affiche.chiffre4.Text = chiffre3d
                        End If

                        affiche.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            affiche.chiffre3.Text = chiffre3d
                            affiche.chiffre4.Text = chiffre1g
                        Else
                            affiche.chiffre3.Text = chiffre1g
                            affiche.chiffre4.Text = chiffre3d
                        End If

                        affiche.signe2.Text = ":"

                    End If

                End If

                ' The third row again pairs chiffre4h with chiffre1b, under the same operation
                ' rules as the rows above.
                If trh3 = 1 Then

                    If operation = 1 Then
                        affiche.chiffre5.Text = chiffre4h
                        affiche.chiffre6.Text = chiffre1b
                        affiche.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            affiche.chiffre5.Text = chiffre4h
                            affiche.chiffre6.Text = chiffre1b
                        Else
                            affiche.chiffre5.Text = chiffre1b
                            affiche.chiffre6.Text = chiffre4h
                        End If
                        affiche.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            affiche.chiffre5.Text = chiffre4h
                            affiche.chiffre6.Text = chiffre1b
                        Else
                            affiche.chiffre5.Text = chiffre1b
                            affiche.chiffre6.Text = chiffre4h
                        End If

                        affiche.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            affiche.chiffre5.Text = chiffre4h
                            affiche.chiffre6.Text = chiffre1b
                        Else
                            affiche.chiffre5.Text = chiffre1b
                            affiche.chiffre6.Text = chiffre4h
                        End If

                        affiche.signe3.Text = ":"

                    End If

                End If

                ' Rows without a match are blanked with "/" and their result boxes disabled, as in
                ' the other layouts.
                If trd3 = 0 Then

                    affiche.chiffre3.Text = "/"
                    affiche.chiffre4.Text = "/"
                    affiche.resultat2.Text = "/"
                    affiche.resultat2.Enabled = False

                End If

                If trh3 = 0 Then

                    affiche.chiffre5.Text = "/"
                    affiche.chiffre6.Text = "/"
                    affiche.resultat3.Text = "/"
                    affiche.resultat3.Enabled = False


                End If

                If trd3 = 0 And trh3 = 0 Then

                    affiche.total.Text = "/"
                    affiche.total.Enabled = False


                End If

                ' The prefix labels follow the same rule as in the other layouts, using layout 3's
                ' row flags.
                If chiffremultiple = 1 Then

                    affiche.m1.Text = nombrechiffre & " x"
                    affiche.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        affiche.m3.Text = nombrechiffre & " x"
                        affiche.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then

                        affiche.m5.Text = nombrechiffre & " x"
                        affiche.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If

        End If

        ' The counter rises by one for each release that snapped the piece and passed the overlap
        ' check, and the new total is shown in compteur. Rejected drops leave earlier through Exit
        ' Sub, so they never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When no layout found an anchor, the piece goes back to triangle8_2's position. It is
        ' left enabled, since it was never disabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle8_5.Top = triangle8_2.Top
            triangle8_5.Left = triangle8_2.Left

        End If


    End Sub

End Class
