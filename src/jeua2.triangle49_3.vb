' Decides where a dropped triangle49_3 tile lands on Panel1. When it lands against a tile already
' placed there, it builds an arithmetic exercise from the numbers on the touching edges. The
' release handler tries three anchor placements in turn; each one has a tolerant search for an
' anchor tile, exact-position searches for extra neighbours, an overlap check and a calculseul
' window filled from the numbers it collected. Placed tiles are recognised by Enabled = False.
' Edge colours and numbers come from couleur_triangle and chiffrage, which exchange data with this
' handler through shared fields such as couleur1, couleur, chiffre, chiffred, chiffreg and
' chiffreh. Every rejection sends the tile back to triangle49_2's position.
Imports AxTransPicture

Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles release of triangle49_3. Right click swaps it for triangle49_4. Otherwise the drop
    ''' is tried in three placements in order: right of a placed tile, left of one, above one. The
    ''' first snap opens a calculseul window with the paired edge numbers and adds one to the tile
    ''' counter. If nothing snaps, the tile goes back to triangle49_2's position.
    ''' </summary>
    Private Sub triangle49_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle49_3.MouseUpEvent
        ' Button code 2 is the right button and 1 the left, as in ActiveX mouse events. The
        ' right-click swap exits before any placement work, so the tile is neither moved nor
        ' counted.
        If e.button = 2 Then
            triangle49_3.Visible = False
            triangle49_4.Visible = True
            triangle49_4.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only a left release clears the shared _mouseDown flag; a release with any button
            ' other than 2 still falls through to the placement logic below.
            _mouseDown = False
        End If
        ' The nine flags are not declared in this handler and keep their values between releases,
        ' so they are zeroed here; otherwise a success from an earlier drop would make later
        ' branches skip or fill rows for this one. trgN records that placement N (1 right of, 2
        ' left of, 3 above) found its anchor, while trdN and trhN record extra neighbours and
        ' decide which rows of the exercise window are filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed edge numbers of this tile: chiffre1g is paired with the tile touching its left
        ' side, chiffre1d with the tile touching its right side, and chiffre1b with the tile 53
        ' pixels below at the same Left. In placement 1, for example, chiffre1g (8) is shown
        ' against the anchor's number chiffre2d.
        chiffre1g = 8
        chiffre1d = 2
        chiffre1b = 1

        'triangle gauche 

        For a = 1 To 61
            ' Placement 1 scans the names triangle1_2 through triangle61_6 with even suffixes only
            ' (2, 4, 6), looking each one up among Panel1's controls; a name with no matching
            ' control is skipped without error.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must already be placed (Enabled = False) and its Top must lie
                        ' above socle1's Top by more than the height of triangle1_1. Tiles lower
                        ' than that never serve as anchors, although the neighbour searches
                        ' further down do not apply this limit.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 takes everything after the eight letters of
                            ' "triangle", so "triangle12_4" gives "12_4" and couleur1 becomes
                            ' "coul12_4d". couleur is tested right after couleur_triangle returns,
                            ' so that call is what fills it from couleur1.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap test with a 10-pixel tolerance on both axes around the spot 30
                            ' pixels right of the anchor. Example: anchor at Left 100, Top 200 and
                            ' a drop at Left 137, Top 195 give 137 - 130 = 7 and 195 - 200 = -5,
                            ' both within ±10, so the tile snaps to Left 130, Top 200.
                            If triangle49_3.Top - ctrl.Top <= 10 And triangle49_3.Top - ctrl.Top >= -10 And triangle49_3.Left - (ctrl.Left + 30) <= 10 And triangle49_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 1 and 4 on the anchor's d edge accept this
                                ' tile. A within-tolerance anchor with any other code ends the
                                ' whole handler at once, so placements 2 and 3 are not tried.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage is given the edge name through chiffre, and its
                                    ' result is read from chiffred and kept in chiffre2d for the
                                    ' first exercise row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping copies the exact target position, so the follow-up
                                    ' searches can compare coordinates with plain equality.
                                    triangle49_3.Top = ctrl.Top
                                    triangle49_3.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, the same marker every
                                    ' search here uses for other tiles. It also lets the tile
                                    ' match its own name in the odd-suffix overlap scan, which is
                                    ' why that scan excludes triangle49_3 by name.
                                    triangle49_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' triangle49_2's position is the return point for every
                                    ' rejection in this handler.
                                    triangle49_3.Top = triangle49_2.Top
                                    triangle49_3.Left = triangle49_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' Neighbour searches run only after an anchor was found and compare positions exactly, so
        ' they find only tiles lying precisely 30 pixels to the side or 53 pixels below the
        ' snapped position, with no height limit against socle1.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' A placed tile exactly 30 pixels to the right on the same Top
                                ' touches this tile's right side. Its g-edge colour must be 1 to
                                ' 4, and its number, read from chiffreg, is kept in chiffre3g for
                                ' the second exercise row.
                                If triangle49_3.Left + 30 = ctrl2.Left And triangle49_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejecting here also re-enables the tile, undoing the
                                        ' placed marker set when it snapped to the anchor.
                                        triangle49_3.Top = triangle49_2.Top
                                        triangle49_3.Left = triangle49_2.Left
                                        triangle49_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' A placed tile 53 pixels lower at the same Left is the one below.
                                ' Its h edge, the one facing this tile, must have code 3 or 4, and
                                ' its number goes to chiffre4h for the third row.
                                If triangle49_3.Top + 53 = ctrl3.Top And triangle49_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle49_3.Top = triangle49_2.Top
                                        triangle49_3.Left = triangle49_2.Left
                                        triangle49_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over odd-suffixed tiles (1, 3, 5): if another placed one sits at exactly
        ' this position, the drop is refused. It runs even when no anchor was found, so a drop
        ' exactly on such a tile is refused before placements 2 and 3 are tried.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle49_3.Top = ctrl4.Top And triangle49_3.Left = ctrl4.Left And ctrl4.Name <> "triangle49_3" Then
                                triangle49_3.Enabled = True
                                triangle49_3.Top = triangle49_2.Top
                                triangle49_3.Left = triangle49_2.Left
                                triangle49_3.Enabled = True
                                ' Leaving here skips the window and the counter update, so a
                                ' refused drop leaves no trace except the tile's return.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The exercise window is opened only after every rejection test for this placement has
        ' passed.
        If trg1 = 1 Then
            ' A new calculseul instance is created and shown for each accepted drop, and its
            ' fields are filled after it is already visible.
            Dim calcul As New calculseul
            calcul.Show()
            ' operation picks the sign used on every row: 1 addition, 2 subtraction, 3
            ' multiplication, 4 division. Any other value leaves the row's numbers and sign unset.
            ' For addition, the anchor's number always goes first.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' For subtraction the larger number is written first, so the difference is
                    ' never negative. Example: chiffre2d = 3 and chiffre1g = 8 give "8 - 3"; equal
                    ' numbers take the Else branch and show chiffre1g first.
                    If chiffre2d > chiffre1g Then
                        calcul.chiffre1.Text = chiffre2d
                        calcul.chiffre2.Text = chiffre1g
                    Else
                        calcul.chiffre1.Text = chiffre1g
                        calcul.chiffre2.Text = chiffre2d
                    End If
                    calcul.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        Randomize()
                        ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1
                        ' lies in [1, 3) and Int yields 1 or 2 with equal chance; a product's
                        ' operands therefore appear in random order. Randomize reseeds from the
                        ' system timer each time.
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre1.Text = chiffre2d
                            calcul.chiffre2.Text = chiffre1g
                        Else
                            calcul.chiffre1.Text = chiffre1g
                            calcul.chiffre2.Text = chiffre2d
                        End If
                        calcul.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division also writes the larger number first, so the dividend shown
                            ' is at least as big as the divisor.
                            If chiffre2d > chiffre1g Then
                                calcul.chiffre1.Text = chiffre2d
                                calcul.chiffre2.Text = chiffre1g
                            Else
                                calcul.chiffre1.Text = chiffre1g
                                calcul.chiffre2.Text = chiffre2d
                            End If
                            calcul.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Second row, filled only when a right-side neighbour was found: that neighbour's
            ' chiffre3g against this tile's chiffre1d, with the same ordering rules per operation
            ' as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calcul.chiffre3.Text = chiffre3g
                            calcul.chiffre4.Text = chiffre1d
                        Else
                            calcul.chiffre3.Text = chiffre1d
                            calcul.chiffre4.Text = chiffre3g
                        End If
                        calcul.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul.chiffre3.Text = chiffre3g
                                calcul.chiffre4.Text = chiffre1d
                            Else
                                calcul.chiffre3.Text = chiffre1d
                                calcul.chiffre4.Text = chiffre3g
                            End If
                            calcul.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    calcul.chiffre3.Text = chiffre3g
                                    calcul.chiffre4.Text = chiffre1d
                                Else
                                    calcul.chiffre3.Text = chiffre1d
                                    calcul.chiffre4.Text = chiffre3g
                                End If
                                calcul.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If


            ' Third row, from the tile below: chiffre4h against chiffre1b, ordered the same way.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul.chiffre5.Text = chiffre4h
                                calcul.chiffre6.Text = chiffre1b
                            Else
                                calcul.chiffre5.Text = chiffre1b
                                calcul.chiffre6.Text = chiffre4h
                            End If
                            calcul.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4h > chiffre1b Then
                                    calcul.chiffre5.Text = chiffre4h
                                    calcul.chiffre6.Text = chiffre1b
                                Else
                                    calcul.chiffre5.Text = chiffre1b
                                    calcul.chiffre6.Text = chiffre4h
                                End If
                                calcul.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' A row without a neighbour shows "/" in both operands and its answer box, and that
            ' box is disabled so it cannot be filled in.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False

            End If
            ' With only the anchor pair present, the total box is also marked "/" and disabled,
            ' leaving the first row as the only active one.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active row's operand labels read nombrechiffre
            ' followed by " x"; rows marked "/" keep their m labels unchanged. Example:
            ' nombrechiffre 3 makes m1 and m2 read "3 x".
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Placement 2 runs only when placement 1 found no anchor, so a drop within reach of both
        ' spots always takes the right-of placement. Here the tile goes 30 pixels left of the
        ' anchor, which must present its g edge.
        If trg1 = 0 Then
            ' TRIANGLE de GAUCHE

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ±10 tolerance, centred 30 pixels left of the anchor.
                                ' Example: anchor at Left 100, Top 200 and a drop at Left 64, Top
                                ' 208 give 64 - 70 = -6 and 208 - 200 = 8, so the tile snaps to
                                ' Left 70, Top 200.
                                If triangle49_3.Top - ctrl.Top <= 10 And triangle49_3.Top - ctrl.Top >= -10 And triangle49_3.Left - (ctrl.Left - 30) <= 10 And triangle49_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle49_3.Top = ctrl.Top
                                        triangle49_3.Left = ctrl.Left - 30
                                        triangle49_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this placement and, unlike
                                        ' the tr flags, is not reset at the start of the handler.
                                        gauche = 1
                                    Else
                                        triangle49_3.Top = triangle49_2.Top
                                        triangle49_3.Left = triangle49_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next


            ' With the tile left of its anchor, this search looks 30 pixels further left for a
            ' placed tile whose d edge faces it. Codes 1 or 4 are accepted, and that tile's number
            ' becomes chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle49_3.Left - 30 = ctrl2.Left And triangle49_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle49_3.Top = triangle49_2.Top
                                            triangle49_3.Left = triangle49_2.Left
                                            triangle49_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The tile-below check is the same as in placement 1, filling chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle49_3.Top + 53 = ctrl3.Top And triangle49_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle49_3.Top = triangle49_2.Top
                                            triangle49_3.Left = triangle49_2.Left
                                            triangle49_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same exact-overlap refusal as in placement 1, repeated because this placement moved
            ' the tile to a new position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle49_3.Top = ctrl4.Top And triangle49_3.Left = ctrl4.Left And ctrl4.Name <> "triangle49_3" Then
                                    triangle49_3.Enabled = True
                                    triangle49_3.Top = triangle49_2.Top
                                    triangle49_3.Left = triangle49_2.Left
                                    triangle49_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Window for placement 2: the anchor's chiffre2g is paired with this tile's chiffre1d,
            ' the left neighbour's chiffre3d with chiffre1g, and the tile below with chiffre1b.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            calcul.chiffre1.Text = chiffre2g
                            calcul.chiffre2.Text = chiffre1d
                        Else
                            calcul.chiffre1.Text = chiffre1d
                            calcul.chiffre2.Text = chiffre2g
                        End If
                        calcul.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul.chiffre1.Text = chiffre2g
                                calcul.chiffre2.Text = chiffre1d
                            Else
                                calcul.chiffre1.Text = chiffre1d
                                calcul.chiffre2.Text = chiffre2g
                            End If
                            calcul.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calcul.chiffre1.Text = chiffre2g
                                    calcul.chiffre2.Text = chiffre1d
                                Else
                                    calcul.chiffre1.Text = chiffre1d
                                    calcul.chiffre2.Text = chiffre2g
                                End If
                                calcul.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If
                            calcul.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calcul.chiffre3.Text = chiffre3d
                                    calcul.chiffre4.Text = chiffre1g
                                Else
                                    calcul.chiffre3.Text = chiffre1g
                                    calcul.chiffre4.Text = chiffre3d
                                End If
                                calcul.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calcul.chiffre3.Text = chiffre3d
                                        calcul.chiffre4.Text = chiffre1g
                                    Else
                                        calcul.chiffre3.Text = chiffre1g
                                        calcul.chiffre4.Text = chiffre3d
                                    End If
                                    calcul.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calcul.chiffre5.Text = chiffre4h
                                calcul.chiffre6.Text = chiffre1b
                            Else
                                calcul.chiffre5.Text = chiffre1b
                                calcul.chiffre6.Text = chiffre4h
                            End If
                            calcul.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calcul.chiffre5.Text = chiffre4h
                                    calcul.chiffre6.Text = chiffre1b
                                Else
                                    calcul.chiffre5.Text = chiffre1b
                                    calcul.chiffre6.Text = chiffre4h
                                End If
                                calcul.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calcul.chiffre5.Text = chiffre4h
                                        calcul.chiffre6.Text = chiffre1b
                                    Else
                                        calcul.chiffre5.Text = chiffre1b
                                        calcul.chiffre6.Text = chiffre4h
                                    End If
                                    calcul.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Rows 2 and 3 are blanked and disabled on the same rules as in placement 1, using
                ' this placement's trd2 and trh2.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Placement 3 is tried only when both side placements failed. The tile is put directly
        ' above an anchor, 53 pixels higher at the same Left.
        If trg1 = 0 And trg2 = 0 Then

            ' TRIANGLE du haut
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The tolerance centre here is the anchor's Top minus 53. Example:
                                ' anchor at Top 200, Left 100 and a drop at Top 150, Left 95 give
                                ' 150 - 200 + 53 = 3 and 95 - 100 = -5, so the tile snaps to Top
                                ' 147, Left 100.
                                If triangle49_3.Top - ctrl.Top + 53 <= 10 And triangle49_3.Top - ctrl.Top + 53 >= -10 And triangle49_3.Left - ctrl.Left <= 10 And triangle49_3.Left - ctrl.Left >= -10 Then
                                    ' The anchor's h edge, facing this tile from below, must have
                                    ' code 3 or 4; its number is kept in chiffre2h.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle49_3.Top = ctrl.Top - 53
                                        triangle49_3.Left = ctrl.Left
                                        triangle49_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle49_3.Top = triangle49_2.Top
                                        triangle49_3.Left = triangle49_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Side neighbours of the raised tile: first a placed tile 30 pixels to the left, whose
            ' d edge must be 1 or 4, stored in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle49_3.Left - 30 = ctrl2.Left And triangle49_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle49_3.Top = triangle49_2.Top
                                            triangle49_3.Left = triangle49_2.Left
                                            triangle49_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Then a placed tile 30 pixels to the right is looked for, with g-edge codes 1 to 4
            ' accepted; a match also marks trd3 and stores chiffreg in chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle49_3.Left + 30 = ctrl3.Left And triangle49_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle49_3.Top = triangle49_2.Top
                                            triangle49_3.Left = triangle49_2.Left
                                            triangle49_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The overlap refusal is repeated once more for the raised position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle49_3.Top = ctrl4.Top And triangle49_3.Left = ctrl4.Left And ctrl4.Name <> "triangle49_3" Then
                                    triangle49_3.Enabled = True
                                    triangle49_3.Top = triangle49_2.Top
                                    triangle49_3.Left = triangle49_2.Left
                                    triangle49_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Window for placement 3: the anchor's chiffre2h is paired with chiffre1b in the first
            ' row, and the second row shows chiffre3d against chiffre1g when trd3 is set.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2h > chiffre1b Then
                            calcul.chiffre1.Text = chiffre2h
                            calcul.chiffre2.Text = chiffre1b
                        Else
                            calcul.chiffre1.Text = chiffre1b
                            calcul.chiffre2.Text = chiffre2h
                        End If
                        calcul.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul.chiffre1.Text = chiffre2h
                                calcul.chiffre2.Text = chiffre1b
                            Else
                                calcul.chiffre1.Text = chiffre1b
                                calcul.chiffre2.Text = chiffre2h
                            End If
                            calcul.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    calcul.chiffre1.Text = chiffre2h
                                    calcul.chiffre2.Text = chiffre1b
                                Else
                                    calcul.chiffre1.Text = chiffre1b
                                    calcul.chiffre2.Text = chiffre2h
                                End If
                                calcul.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If
                            calcul.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calcul.chiffre3.Text = chiffre3d
                                    calcul.chiffre4.Text = chiffre1g
                                Else
                                    calcul.chiffre3.Text = chiffre1g
                                    calcul.chiffre4.Text = chiffre3d
                                End If
                                calcul.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calcul.chiffre3.Text = chiffre3d
                                        calcul.chiffre4.Text = chiffre1g
                                    Else
                                        calcul.chiffre3.Text = chiffre1g
                                        calcul.chiffre4.Text = chiffre3d
                                    End If
                                    calcul.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' trh3 is only zeroed at the start and is not set anywhere in this placement, so
                ' this row stays unfilled and the "/" handling below applies to it.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calcul.chiffre5.Text = chiffre4h
                                calcul.chiffre6.Text = chiffre1b
                            Else
                                calcul.chiffre5.Text = chiffre1b
                                calcul.chiffre6.Text = chiffre4h
                            End If
                            calcul.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calcul.chiffre5.Text = chiffre4h
                                    calcul.chiffre6.Text = chiffre1b
                                Else
                                    calcul.chiffre5.Text = chiffre1b
                                    calcul.chiffre6.Text = chiffre4h
                                End If
                                calcul.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calcul.chiffre5.Text = chiffre4h
                                        calcul.chiffre6.Text = chiffre1b
                                    Else
                                        calcul.chiffre5.Text = chiffre1b
                                        calcul.chiffre6.Text = chiffre4h
                                    End If
                                    calcul.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' Same multiplier labels as in the other placements, limited to the rows that are
                ' active.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The counter goes up by one per accepted drop, whichever placement succeeded. At most one
        ' anchor flag can be 1, because each later placement runs only when the earlier ones
        ' failed. compteur shows the count as text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no placement found an anchor, the tile returns to triangle49_2's position, and no
        ' window opens and the count is unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle49_3.Top = triangle49_2.Top
            triangle49_3.Left = triangle49_2.Left
        End If
    End Sub

End Class
