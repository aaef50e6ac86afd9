' Handles the release of tile triangle52_3 on Panel1 by trying to attach it to an already placed
' tile: first to that tile's right, then to its left, then above it, with each later placement
' tried only if the earlier ones placed nothing. A placement snaps the tile to exact offsets (30
' pixels across, 53 down). It then checks exactly aligned neighbours on the other sides, and
' rejects the drop when a neighbour's couleur value is not allowed or when a placed odd-numbered
' tile already occupies the same spot. A rejected or unmatched drop moves the tile back to
' triangle52_2's position. An accepted drop opens a new calculseul window holding up to three
' number pairs, one per touching edge, with the sign chosen by operation, and raises the count
' shown in compteur. The trg, trd and trh flags and the chiffre values are shared class state that
' every release resets or overwrites before the passes read them.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs after every mouse release on the tile. A right release never reaches the placement
    ''' passes; any other button value goes through all of them, but only button 1 clears
    ''' _mouseDown.
    ''' </summary>
    Private Sub triangle52_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle52_3.MouseUpEvent
        ' The right button hides this tile and shows triangle52_4 in its place. The placement checks
        ' below do not run for triangle52_3 after a right release.
        If e.button = 2 Then
            triangle52_3.Visible = False
            triangle52_4.Visible = True
            ' Raising the swapped-in tile in the z-order keeps it from being drawn under the other
            ' tiles on the panel.
            triangle52_4.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. The passes below then run for this release
        ' whether or not that flag was set.
        If e.button = 1 Then _mouseDown = False

        ' All nine flags are cleared on each release so a match from an earlier drop cannot leak
        ' into this one. trgN records that pass N placed the tile; trdN and trhN record that a
        ' side or lower neighbour was also matched during that same pass.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the numbers of this tile's own g, d and b edges. Each is paired with the
        ' number read from the facing edge of a neighbour; for example, chiffre1g pairs with
        ' chiffre2d when the tile lands right of a placed tile.
        chiffre1g = 6
        chiffre1d = 2
        chiffre1b = 4

        ' Pass 1 looks for a placed tile to the left. It builds every name from triangle1_2 to
        ' triangle61_6 whose second number is even (2, 4 or 6) and looks it up among Panel1's
        ' controls; a name with no matching control is simply skipped. The loops are not left
        ' after a match, so later candidates are still tested against the already snapped
        ' position.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = ("triangle") + a.ToString + "_" + b.ToString
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed. Among those, only candidates
                        ' whose Top is more than one tile height (triangle1_1.Height) above
                        ' socle1's Top can receive the tile.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives the key coul12_4d. couleur is read right after
                            ' couleur_triangle runs on that key.
                            couleur1 = ("coul") + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' This is a 10-pixel window each way around the spot just right of the
                            ' candidate. With the candidate at Left 100 and Top 200, a release at
                            ' Left 135 and Top 195 gives differences of 5 and -5, so it falls
                            ' inside.
                            If triangle52_3.Top - ctrl.Top <= 10 And triangle52_3.Top - ctrl.Top >= -10 And (triangle52_3.Left) - (ctrl.Left + 30) <= 10 And (triangle52_3.Left) - (ctrl.Left + 30) >= -10 Then ' v.20
                                ' On the candidate's d edge only couleur 1 or 4 is accepted; any
                                ' other value aborts the whole drop.
                                If couleur = 1 Or couleur = 4 Then ' v.25 !

                                    ' The same key is handed to chiffrage, and the value then read
                                    ' from chiffred is kept in chiffre2d as the neighbour's number
                                    ' for row 1.
                                    chiffre = ("coul") + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to the exact offset matters, because the neighbour
                                    ' and overlap checks that follow use strict equality rather
                                    ' than the 10-pixel window. In the example above the tile ends
                                    ' at Left 130, Top 200.
                                    triangle52_3.Top = ctrl.Top
                                    triangle52_3.Left = ctrl.Left + 30

                                    ' A disabled tile is what every scan treats as placed. After
                                    ' this, the tile also matches the overlap scan, which is why
                                    ' that scan excludes its own name.
                                    triangle52_3.Enabled = False

                                    trg1 = 1
                                Else
                                    ' For a refused couleur the tile goes back to triangle52_2's
                                    ' position and the handler leaves, so no calculation window
                                    ' opens and the counter stays as it was.
                                    triangle52_3.Top = triangle52_2.Top
                                    triangle52_3.Left = triangle52_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This checks for a right-hand neighbour in pass 1: a placed, even-numbered tile exactly
        ' 30 pixels right at the same Top. Unlike the first scan, there is no height filter
        ' against socle1 here.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 2 To 6 Step 2
                    triangle2 = ("triangle") + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = ("coul") + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Only an exact match counts. With this tile snapped to Left 130,
                                ' a neighbour must sit at exactly Left 160 and the same Top.
                                If triangle52_3.Left + 30 = ctrl2.Left And triangle52_3.Top = ctrl2.Top Then
                                    ' On a g edge couleur values 1 to 4 are accepted; any other
                                    ' value rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then ' v.25 !
                                        chiffre = ("coul") + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g becomes the neighbour's number in row 2 of the
                                        ' window.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle52_3.Top = triangle52_2.Top
                                        triangle52_3.Left = triangle52_2.Left
                                        ' The tile was already disabled when it snapped, so this
                                        ' reject path re-enables it as well as moving it back;
                                        ' otherwise it would stay counted as placed.
                                        triangle52_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

        End If
        ' This checks for the neighbour directly below: a placed, even-numbered tile whose Top is
        ' exactly 53 greater at the same Left. It is read through its h key and accepted only for
        ' couleur 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61

                For g = 2 To 6 Step 2
                    triangle3 = ("triangle") + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = ("coul") + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If triangle52_3.Top + 53 = ctrl3.Top And triangle52_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then ' v.25 !
                                        chiffre = ("coul") + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        ' chiffre4h is shared by all three passes and always fills
                                        ' row 3, paired with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle52_3.Top = triangle52_2.Top
                                        triangle52_3.Left = triangle52_2.Left
                                        triangle52_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This overlap guard runs whether or not pass 1 placed the tile. Any placed tile with an
        ' odd second number (1, 3 or 5) at exactly the same Top and Left makes the drop fail.
        ' Because triangle52_3 is itself odd-numbered and disabled after snapping, its own name is
        ' excluded; without that exclusion every snapped drop would be rejected.
        For h = 1 To 61

            For i = 1 To 5 Step 2
                triangle4 = ("triangle") + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle52_3.Top = ctrl4.Top And triangle52_3.Left = ctrl4.Left And ctrl4.Name <> "triangle52_3" Then
                                triangle52_3.Enabled = True
                                triangle52_3.Top = triangle52_2.Top
                                triangle52_3.Left = triangle52_2.Left
                                triangle52_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' The calculation window opens only after pass 1 and all its guards succeed. Each accepted
        ' drop creates and shows a new calculseul instance, and its fields are filled after Show.
        If trg1 = 1 Then
            Dim calcul2 As New calculseul
            calcul2.Show()

            'LE "CHIFFRE1" EST LE TOTAL VERT OU LE TOTAL ROUGE !

            If operation = 1 Then
                ' For addition the neighbour's number stays first, with this tile's chiffre1g
                ' second.
                calcul2.chiffre1.Text = chiffre2d
                calcul2.chiffre2.Text = chiffre1g
                calcul2.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first. On a tie the tile's own number
                ' leads, which gives the same pair anyway. For example, chiffre2d 3 and chiffre1g
                ' 6 are shown as 6 - 3.
                If chiffre2d > chiffre1g Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g
                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If
                calcul2.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds the generator. Rnd returns a value in [0,1), so Int(2*Rnd()+1)
                ' is 1 or 2; for example, Rnd 0.7 gives Int(2.4) = 2, which swaps the two factors.
                ' For a product only the display order is picked at random.
                Randomize()
                mul = Int((2 * Rnd()) + 1) ' v.31

                If mul = 1 Then ' v.31
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g
                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If
                calcul2.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g
                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If
                calcul2.signe1.Text = ":"

            End If
            ' Row 2 pairs the right-hand neighbour's chiffre3g with this tile's chiffre1d, using
            ' the same per-operation ordering rules as row 1.
            If trd1 = 1 Then
                'AUTRE TRIANGLE - FOND VERT OU ROUGE
                If operation = 1 Then
                    calcul2.chiffre3.Text = chiffre3g
                    calcul2.chiffre4.Text = chiffre1d
                    calcul2.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then ' v.36
                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g
                    End If
                    calcul2.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1) ' v.31

                    If mul = 1 Then ' v.31
                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g
                    End If
                    calcul2.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then ' v.36
                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g
                    End If
                    calcul2.signe2.Text = ":"

                End If
            End If

            ' Row 3 pairs the lower neighbour's chiffre4h with this tile's chiffre1b, again with
            ' larger-first ordering for "-" and ":".
            If trh1 = 1 Then

                If operation = 1 Then
                    calcul2.chiffre5.Text = chiffre4h
                    calcul2.chiffre6.Text = chiffre1b
                    calcul2.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then ' v.36
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                    Else
                        calcul2.chiffre5.Text = chiffre1b
                        calcul2.chiffre6.Text = chiffre4h
                    End If
                    calcul2.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1) ' v.31

                    If mul = 1 Then ' v.31
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b

                    Else
                        calcul2.chiffre5.Text = chiffre1b
                        calcul2.chiffre6.Text = chiffre4h
                    End If
                    calcul2.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then ' v.36
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                    Else
                        calcul2.chiffre5.Text = chiffre1b
                        calcul2.chiffre6.Text = chiffre4h
                    End If
                    calcul2.signe3.Text = ":"

                End If

            End If
            ' A row with no matched neighbour shows "/" and its answer box is disabled. When both
            ' rows 2 and 3 are missing, the total box is disabled as well, leaving only row 1 to
            ' answer.
            If trd1 = 0 Then
                calcul2.chiffre3.Text = "/"
                calcul2.chiffre4.Text = "/"
                calcul2.resultat2.Text = "/"
                calcul2.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul2.chiffre5.Text = "/"
                calcul2.chiffre6.Text = "/"
                calcul2.resultat3.Text = "/"
                calcul2.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                calcul2.total.Text = "/"
                calcul2.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each filled row show nombrechiffre
            ' followed by " x". Labels of unfilled rows are not touched.
            If chiffremultiple = 1 Then
                calcul2.m1.Text = nombrechiffre & " x" ' v.33 réglage du conflit lorsque l'on a + de 6 chiffres
                calcul2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul2.m3.Text = nombrechiffre & " x"
                    calcul2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul2.m5.Text = nombrechiffre & " x"
                    calcul2.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Pass 2 is tried only when pass 1 placed nothing. Here the placed tile is to the right,
        ' so this tile must be within 10 pixels of ctrl.Left - 30. For example, a candidate at
        ' Left 200, Top 100 and a release at Left 165, Top 108 give differences of -5 and 8, so
        ' the tile snaps to Left 170, Top 100.
        If trg1 = 0 Then ' v.52
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = ("triangle") + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' Here the candidate's g edge faces this tile, so its g key is
                                ' read and couleur 1 to 4 is accepted.
                                couleur1 = ("coul") + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                If triangle52_3.Top - ctrl.Top <= 10 And triangle52_3.Top - ctrl.Top >= -10 And triangle52_3.Left - (ctrl.Left - 30) <= 10 And triangle52_3.Left - (ctrl.Left - 30) >= -10 Then ' v.20
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then ' v.25 !
                                        chiffre = ("coul") + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre2g is the neighbour's number for row 1 of this
                                        ' pass, later paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle52_3.Top = ctrl.Top
                                        triangle52_3.Left = ctrl.Left - 30
                                        triangle52_3.Enabled = False

                                        trg2 = 1
                                        ' gauche is set to 1 only on this path and is not reset
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        ' Same rejection as in pass 1: the tile returns to
                                        ' triangle52_2's position and the handler leaves before
                                        ' any window or counter change.
                                        triangle52_3.Top = triangle52_2.Top
                                        triangle52_3.Left = triangle52_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This checks for a left-hand neighbour in pass 2: a placed tile exactly 30 pixels
            ' left at the same Top. It is read through its d key, with only couleur 1 or 4
            ' accepted, and its number is kept in chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2
                        triangle2 = ("triangle") + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul") + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' Exact offsets are required. With this tile snapped to Left
                                    ' 170, a neighbour counts only at Left 140 on the same Top.
                                    If triangle52_3.Left - 30 = ctrl2.Left And triangle52_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then ' v.25 !
                                            chiffre = ("coul") + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle52_3.Top = triangle52_2.Top
                                            triangle52_3.Left = triangle52_2.Left
                                            ' The tile was disabled when it snapped, so the reject
                                            ' path restores Enabled along with the position.
                                            triangle52_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' This is the lower-neighbour check again, identical to pass 1's: exactly 53 pixels
            ' down at the same Left, couleur 3 or 4, with the number going into chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = ("triangle") + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul") + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle52_3.Top + 53 = ctrl3.Top And triangle52_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then ' v.25 !
                                            chiffre = ("coul") + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle52_3.Top = triangle52_2.Top
                                            triangle52_3.Left = triangle52_2.Left
                                            triangle52_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap guard is the same as after pass 1. Because it runs before the window is
            ' built, a stacked drop never opens a calculation.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = ("triangle") + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle52_3.Top = ctrl4.Top And triangle52_3.Left = ctrl4.Left And ctrl4.Name <> "triangle52_3" Then
                                    triangle52_3.Enabled = True
                                    triangle52_3.Top = triangle52_2.Top
                                    triangle52_3.Left = triangle52_2.Left
                                    triangle52_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' The window for pass 2 pairs chiffre2g with chiffre1d in row 1, chiffre3d with
            ' chiffre1g in row 2, and chiffre4h with chiffre1b in row 3.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul ' v.32 + bas dans le changement de couleur
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' The larger number goes first so the difference shown is not negative. For
                    ' example, chiffre2g 1 against chiffre1d 2 displays 2 - 1.
                    If chiffre2g > chiffre1d Then ' v.36
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' The factor order is random, as in pass 1: mul is 1 or 2, and 2 swaps the
                    ' pair.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1) ' v.31

                    If mul = 1 Then ' v.31
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then ' v.36
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"

                End If

                ' Row 2 is filled only when the left-hand neighbour check matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then ' v.36 
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1) ' v.31

                        If mul = 1 Then ' v.31
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then ' v.36
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"

                    End If
                End If
                If trh2 = 1 Then

                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then ' v.36
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1) ' v.31

                        If mul = 1 Then ' v.31
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"

                    End If
                End If
                ' Unmatched rows are blanked and locked exactly as in pass 1, keyed on this pass's
                ' own trd2 and trh2 flags.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule as pass 1, using this pass's flags.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x" ' v.33 la même modif
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Pass 3 runs only when neither earlier pass placed the tile. Here the placed tile is
        ' below, so this tile's Top must be within 10 pixels of ctrl.Top - 53 and its Left within
        ' 10 of ctrl.Left. For example, a candidate at Top 300, Left 80 and a release at Top 250,
        ' Left 84 give 250 - 300 + 53 = 3 and 4, both inside, so the tile snaps to Top 247, Left
        ' 80.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = ("triangle") + a.ToString + "_" + b.ToString

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then ' ici
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The candidate's h edge faces this tile, so its h key is read and
                                ' only couleur 3 or 4 is accepted.
                                couleur1 = ("coul") + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()

                                If triangle52_3.Top - ctrl.Top + 53 <= 10 And triangle52_3.Top - ctrl.Top + 53 >= -10 And triangle52_3.Left - ctrl.Left <= 10 And triangle52_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then ' v.25!

                                        chiffre = ("coul") + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        ' chiffre2h becomes row 1's neighbour number and is paired
                                        ' with this tile's chiffre1b.
                                        chiffre2h = chiffreh

                                        triangle52_3.Top = ctrl.Top - 53
                                        triangle52_3.Left = ctrl.Left
                                        triangle52_3.Enabled = False


                                        trg3 = 1
                                    Else
                                        triangle52_3.Top = triangle52_2.Top
                                        triangle52_3.Left = triangle52_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This checks for a left-hand neighbour in pass 3: a placed tile exactly 30 pixels
            ' left at the same Top. It is read through its d key with couleur 1 or 4, and the
            ' number is stored in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61

                    For d = 2 To 6 Step 2
                        triangle2 = ("triangle") + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul") + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle52_3.Left - 30 = ctrl2.Left And triangle52_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then ' v.25 !
                                            chiffre = ("coul") + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle52_3.Top = triangle52_2.Top
                                            triangle52_3.Left = triangle52_2.Left
                                            triangle52_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' This checks for a right-hand neighbour in pass 3: a placed tile exactly 30 pixels
            ' right at the same Top, with couleur 1 to 4 accepted. A match sets trd3, the same
            ' flag the left-hand check uses.
            If trg3 = 1 Then
                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = ("triangle") + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul") + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()

                                    If triangle52_3.Left + 30 = ctrl3.Left And triangle52_3.Top = ctrl3.Top Then ' v.26' autre
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then ' v.25 !

                                            chiffre = ("coul") + Mid(triangle2, 9, 12) + "g"

                                            chiffrage()

                                            chiffre3g = chiffreg

                                            trd3 = 1

                                        Else
                                            triangle52_3.Top = triangle52_2.Top
                                            triangle52_3.Left = triangle52_2.Left

                                            triangle52_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If


                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the final overlap guard, identical to the other two, run before the pass 3
            ' window is built.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = ("triangle") + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle52_3.Top = ctrl4.Top And triangle52_3.Left = ctrl4.Left And ctrl4.Name <> "triangle52_3" Then
                                    triangle52_3.Enabled = True
                                    triangle52_3.Top = triangle52_2.Top
                                    triangle52_3.Left = triangle52_2.Left
                                    triangle52_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' The window for pass 3 pairs chiffre2h with chiffre1b in row 1 and chiffre3d with
            ' chiffre1g in row 2.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul ' v.32 + le bas
                calcul3.Show()

                'LE "CHIFFRE1" EST LE TOTAL VERT OU LE TOTAL ROUGE !

                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Subtraction puts the larger of chiffre2h and chiffre1b first, as in the
                    ' other passes.
                    If chiffre2h > chiffre1b Then ' v.36 ça se passe bas !
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' The factor order is random: mul is 1 or 2, and 2 puts this tile's chiffre1b
                    ' first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1) ' v.31

                    If mul = 1 Then ' v.31
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then ' v.36 ici
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"

                End If

                'AUTRE TRIANGLE - FOND VERT OU ROUGE

                If trd3 = 1 Then
                    ' Row 2 uses the same per-operation ordering as row 1, applied to chiffre3d
                    ' and chiffre1g.
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then ' v.36
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1) ' v.31

                        If mul = 1 Then ' v.31
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then ' v.36
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"

                    End If
                End If
                If trh3 = 1 Then

                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then ' v.36
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1) ' v.31

                        If mul = 1 Then ' v.31
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then ' v.36
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"

                    End If
                End If
                ' Rows without a matched neighbour are blanked and locked in the same way as in
                ' the other two passes.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                ' The multiplier labels for filled rows follow the same rule as the other passes.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x" ' v.33 pareil
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The counter moves only after a completed placement. Every rejected drop has already left
        ' the handler through Exit Sub, so it never reaches this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' If no pass found a placed tile within reach, the tile goes back to triangle52_2's
        ' position, the same spot every rejection uses.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle52_3.Top = triangle52_2.Top
            triangle52_3.Left = triangle52_2.Left
        End If
    End Sub

End Class
