' Handles releasing the draggable triangle29_5 tile on Panel1. The code tries to attach the tile
' beside or above a tile that is already placed, checks that the colour codes of the touching
' edges fit, and rejects overlaps. Once the tile is attached, it opens a calculseul form with one
' number pair per touching edge, laid out for the current operation, and bumps the placed-tile
' counter. It gets edge colours and numbers from couleur_triangle and chiffrage through shared
' fields: couleur1 goes in and couleur comes out, and chiffre goes in and chiffred, chiffreg or
' chiffreh comes out, so the input field must be set before each call. Any rejection moves the
' tile back to triangle29_2's position.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs up to three snap passes, each only if the one before found nothing: first to the right
    ''' of a placed tile (trg1), else to its left (trg2), else above it (trg3). Each pass then
    ''' probes the other sides, runs the overlap check and fills the form. Every Exit Sub inside a
    ''' pass leaves compteurtriangle unchanged.
    ''' </summary>
    Private Sub triangle29_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle29_5.MouseUpEvent
        ' Button 2 hides this tile, shows triangle29_6 and brings it to the front. The placement
        ' check below does not run for triangle29_5 after a right release.
        If e.button = 2 Then
            triangle29_5.Visible = False
            triangle29_6.Visible = True
            triangle29_6.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Any other button apart from 2 falls through and
        ' still runs the placement logic, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are reset on each release. trgN means pass N snapped the tile, and trdN /
        ' trhN mean a side or lower neighbour of that pass matched. Later blocks read them to pick
        ' the pass that runs and the form rows that get filled.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0
        ' Fixed edge numbers of this tile. chiffre1g is paired with a neighbour's right-edge
        ' number, chiffre1d with a left-edge one and chiffre1b with a lower-edge one, when the
        ' form rows are built.
        chiffre1g = 3
        chiffre1d = 3
        chiffre1b = 7
        ' The scan covers names triangle1_2 up to triangle61_6 with even suffixes only (b = 2, 4,
        ' 6). Every name is compared against every control in Panel1, which makes 61 × 3 = 183
        ' full sweeps of the panel per pass.
        a = 1
        Do
            b = 2
            Do
                ' Builds a name such as triangle12_4. If no control has that name, the inner loop
                ' simply matches nothing.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A control counts as placed only while disabled. The Top test also skips
                        ' tiles whose Top is not above socle1.Top minus one tile height
                        ' (triangle1_1.Height), so tiles that low never act as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter "triangle" prefix, so
                            ' triangle12_4 gives coul12_4d. The d suffix selects the neighbour's
                            ' right-edge colour, which couleur_triangle leaves in couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Accepts a drop within 10 px of the slot directly right of the
                            ' neighbour. Example: neighbour at Left 200, Top 100 and tile dropped
                            ' at Left 236, Top 95 gives 236 − 230 = 6 and 95 − 100 = −5, both in
                            ' range.
                            If triangle29_5.Top - ctrl.Top <= 10 And triangle29_5.Top - ctrl.Top >= -10 And triangle29_5.Left - (ctrl.Left + 30) <= 10 And triangle29_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' A neighbour right-edge colour of 3 or 4 fits. Any other colour
                                ' rejects the drop at once, even if another anchor could have
                                ' fitted.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage turns the name in chiffre into the number in
                                    ' chiffred. That number is copied into chiffre2d so the form
                                    ' later pairs it with chiffre1g.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping sets the exact position (in the example: Left 230,
                                    ' Top 100). The probes that follow compare Left + 30 and Top +
                                    ' 53 with no tolerance, so they rely on this alignment.
                                    triangle29_5.Top = ctrl.Top
                                    triangle29_5.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, using the same test this
                                    ' code applies to other tiles. The reject paths after this
                                    ' point set Enabled back to True.
                                    triangle29_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch parks the tile on triangle29_2's position
                                    ' and stops. No form is shown and the counter is not changed.
                                    triangle29_5.Top = triangle29_2.Top
                                    triangle29_5.Left = triangle29_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
                ' b runs 2, 4, 6 and then the loop ends at 8.
                b = b + 2
            Loop Until b > 6
            a = a + 1
        Loop Until a > 61
        ' Right-side probe for pass 1. It runs only when the tile was snapped, because it needs
        ' the exact coordinates set above.
        If trg1 = 1 Then
            c = 1
            Do
                d = 2
                Do
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Reads the candidate's left-edge colour (suffix g). That is the
                                ' edge that would touch this tile's right side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact match only. With the tile at Left 230, Top 100, only a
                                ' placed tile at Left 260, Top 100 qualifies.
                                If triangle29_5.Left + 30 = ctrl2.Left And triangle29_5.Top = ctrl2.Top Then
                                    ' Left-edge colour 1 or 4 fits. Otherwise the whole placement
                                    ' is undone below.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Stored for form row 2, where it is paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This reject undoes the snap: it moves the tile back to
                                        ' triangle29_2 and re-enables it, because the snap had
                                        ' disabled it.
                                        triangle29_5.Top = triangle29_2.Top
                                        triangle29_5.Left = triangle29_2.Left
                                        triangle29_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    d = d + 2
                Loop Until d > 6
                c = c + 1
            Loop Until c > 61
        End If
        ' Lower-neighbour probe for pass 1. It checks the tile directly beneath the snapped
        ' position.
        If trg1 = 1 Then
            f = 1
            Do
                g = 2
                Do
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The h suffix selects the candidate's colour for the edge that
                                ' faces this tile's bottom.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' One tile row is 53 px, so a tile snapped at Top 100, Left 230
                                ' matches only a placed tile at exactly Top 153, Left 230.
                                If triangle29_5.Top + 53 = ctrl3.Top And triangle29_5.Left = ctrl3.Left Then
                                    ' Colour 2 or 4 fits. A mismatch undoes the snap as in the
                                    ' side probe.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' Stored for form row 3, where it is paired with
                                        ' chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle29_5.Top = triangle29_2.Top
                                        triangle29_5.Left = triangle29_2.Left
                                        triangle29_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    g = g + 2
                Loop Until g > 6
                f = f + 1
            Loop Until f > 61
        End If
        ' Overlap check. It scans odd-suffix names (i = 1, 3, 5) for h = 1 to 61 and runs even
        ' when no snap happened. A disabled tile at exactly this tile's Left and Top causes a
        ' reject.
        h = 1
        Do
            i = 1
            Do
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle29_5 is itself an odd-suffix name and may have just been
                            ' disabled by the snap, so it is excluded by name to avoid matching
                            ' itself.
                            If triangle29_5.Top = ctrl4.Top And triangle29_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle29_5" Then
                                triangle29_5.Enabled = True
                                ' The reject returns the tile to triangle29_2 and leaves it
                                ' enabled. Flags already set do not matter because the handler
                                ' exits here.
                                triangle29_5.Top = triangle29_2.Top
                                triangle29_5.Left = triangle29_2.Left
                                triangle29_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
                ' i runs 1, 3, 5 and stops at 7.
                i = i + 2
            Loop Until i > 5
            h = h + 1
        Loop Until h > 61

        ' The form is built only after every probe and the overlap check have passed, so it never
        ' shows for a rejected drop.
        If trg1 = 1 Then
            ' A new calculseul instance is created and shown on each successful placement. Earlier
            ' instances are not touched here.
            Dim calcul As New calculseul
            calcul.Show()
            ' operation picks the layout: 1 is "+" in the fixed order neighbour then own. 2 "-"
            ' and 4 ":" put the larger number first, and 3 "x" picks the order at random.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' Example for subtraction: chiffre2d 2 against chiffre1g 3 fails the test, so
                    ' the row reads 3 − 2. Equal values take the Else branch with the same result
                    ' either way.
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
                        ' Rnd returns a value in [0, 1), so Int(2 × Rnd + 1) is 1 or 2. For
                        ' example Rnd 0.7 gives Int(2.4) = 2, which puts this tile's own number
                        ' first.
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
                            If chiffre2d > chiffre1g Then
                                calcul.chiffre1.Text = chiffre2d
                                calcul.chiffre2.Text = chiffre1g
                            Else
                                calcul.chiffre1.Text = chiffre1g
                                calcul.chiffre2.Text = chiffre2d
                            End If
                            ' Division follows the same larger-first rule as subtraction. Any
                            ' other operation value leaves the row-1 labels untouched.
                            calcul.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Row 2 is filled only when the right-side probe matched. It pairs the neighbour's
            ' left-edge number with this tile's chiffre1d.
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
                        ' Multiplication reseeds and draws again, so each row's order is chosen on
                        ' its own.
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
            ' Row 3 uses the number of the tile below (chiffre4h) against this tile's chiffre1b,
            ' with the same per-operation ordering.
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
            ' Rows with no matching neighbour are shown as "/" and their result boxes are
            ' disabled, so only real pairs can be answered.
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
            ' The total box is meaningful only if at least one extra row exists, so it is blanked
            ' and disabled when both rows 2 and 3 are empty.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            '  CALCUL MULTIPLE DU CHIFFRE
            If chiffremultiple = 1 Then
                ' With chiffremultiple set to 1, each operand label of a used row gets the prefix
                ' nombrechiffre & " x". For example, nombrechiffre 2 shows "2 x". Rows 2 and 3 get
                ' it only when their neighbour matched.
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

        ' Pass 2 runs only if pass 1 found no anchor. It places the tile to the left of a placed
        ' tile instead.
        If trg1 = 0 Then
            a = 1
            Do
                b = 2
                Do
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Now the anchor's left edge (suffix g) faces this tile.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target slot is 30 px left of the anchor. Example: anchor at
                                ' Left 200, Top 100 and tile dropped at Left 165 gives 165 − 170 =
                                ' −5, which is accepted, so the tile snaps to Left 170.
                                If triangle29_5.Top - ctrl.Top <= 10 And triangle29_5.Top - ctrl.Top >= -10 And triangle29_5.Left - (ctrl.Left - 30) <= 10 And triangle29_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Left-edge colours 1 or 4 fit, the same set as pass 1's side
                                    ' probe uses.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle29_5.Top = ctrl.Top
                                        triangle29_5.Left = ctrl.Left - 30
                                        triangle29_5.Enabled = False
                                        trg2 = 1
                                        ' gauche records a left-side placement. It is set only in
                                        ' this pass and is not read by this handler.
                                        gauche = 1
                                    Else
                                        ' A mismatch here parks the tile without touching Enabled,
                                        ' since this pass had not disabled it for this anchor.
                                        triangle29_5.Top = triangle29_2.Top
                                        triangle29_5.Left = triangle29_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop Until b > 6
                a = a + 1
            Loop Until a > 61
            ' Left-side probe for pass 2. A placed tile exactly 30 px to the left touches this
            ' tile's left side with its right edge (suffix d).
            If trg2 = 1 Then
                c = 1
                Do
                    d = 2
                    Do
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: snapped at Left 170, Top 100 means the candidate
                                    ' must sit at exactly Left 140, Top 100.
                                    If triangle29_5.Left - 30 = ctrl2.Left And triangle29_5.Top = ctrl2.Top Then
                                        ' Right-edge colours 3 or 4 fit. Otherwise the snap is
                                        ' undone and the handler stops.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' Kept for row 2, where it is paired with chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle29_5.Top = triangle29_2.Top
                                            triangle29_5.Left = triangle29_2.Left
                                            triangle29_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop Until d > 6
                    c = c + 1
                Loop Until c > 61
            End If
            ' Lower-neighbour probe for pass 2. It matches pass 1's probe and writes into the same
            ' chiffre4h field, but with its own flag trh2.
            If trg2 = 1 Then
                f = 1
                Do
                    g = 2
                    Do
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' Again the tile below must be exactly 53 px lower with the
                                    ' same Left.
                                    If triangle29_5.Top + 53 = ctrl3.Top And triangle29_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle29_5.Top = triangle29_2.Top
                                            triangle29_5.Left = triangle29_2.Left
                                            triangle29_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop Until g > 6
                    f = f + 1
                Loop Until f > 61
            End If
            ' Same overlap check as pass 1. It runs whether or not pass 2 snapped, because pass 3
            ' below does its own check.
            h = 1
            Do
                i = 1
                Do
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' Exact position equality with any other disabled odd-suffix tile
                                ' rejects the drop.
                                If triangle29_5.Top = ctrl4.Top And triangle29_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle29_5" Then
                                    triangle29_5.Enabled = True
                                    triangle29_5.Top = triangle29_2.Top
                                    triangle29_5.Left = triangle29_2.Left
                                    triangle29_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop Until i > 5
                h = h + 1
            Loop Until h > 61

            ' Form for a left-side placement. Row 1 pairs the anchor's left-edge number chiffre2g
            ' with this tile's chiffre1d.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' For operation 2 the larger of the pair goes first; for example,
                        ' chiffre2g 6 against chiffre1d 3 gives 6 − 3.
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
                            ' As in pass 1, the draw is 1 or 2 and decides which factor is shown
                            ' first.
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
                ' Row 2 pairs the left neighbour's right-edge number chiffre3d with this tile's
                ' chiffre1g.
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
                ' Row 3 is filled only if pass 2's lower probe matched, using chiffre4h and
                ' chiffre1b.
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
                ' Missing rows get "/" placeholders and disabled result boxes, so the form shows
                ' only the pairs that were found.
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
                ' With neither extra row present, the total is disabled as well.
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                '  CALCUL MULTIPLE DU CHIFFRE
                If chiffremultiple = 1 Then
                    ' The multiple prefix goes on the row-1 labels unconditionally and on the
                    ' other rows only when they are filled.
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
        ' Pass 3 runs only when neither side placement worked. It tries to seat the tile on top of
        ' a placed tile.
        If trg1 = 0 And trg2 = 0 Then

            a = 1
            Do
                b = 2
                Do
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's edge facing upward (suffix h) is compared with this
                                ' tile.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The target Top is the anchor's Top minus 53, with Left equal.
                                ' Example: anchor at Top 200, Left 300 and tile dropped at Top
                                ' 150, Left 304 gives 150 − 200 + 53 = 3 and 304 − 300 = 4, both
                                ' in range.
                                If triangle29_5.Top - ctrl.Top + 53 <= 10 And triangle29_5.Top - ctrl.Top + 53 >= -10 And triangle29_5.Left - ctrl.Left <= 10 And triangle29_5.Left - ctrl.Left >= -10 Then
                                    ' Colour 2 or 4 fits; the snap below then moves the tile to
                                    ' Top 147, Left 300 in the example.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' Stored as chiffre2h and used for form row 1 against this
                                        ' tile's chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle29_5.Top = ctrl.Top - 53
                                        triangle29_5.Left = ctrl.Left
                                        triangle29_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle29_5.Top = triangle29_2.Top
                                        triangle29_5.Left = triangle29_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop Until b > 6
                a = a + 1
            Loop Until a > 61
            ' Left-side probe for pass 3. It uses the same exact 30 px test as pass 2 and sets
            ' trd3 on a match.
            If trg3 = 1 Then
                c = 1
                Do
                    d = 2
                    Do
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: seated at Left 300 means the left candidate must be
                                    ' at Left 270 on the same Top.
                                    If triangle29_5.Left - 30 = ctrl2.Left And triangle29_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle29_5.Top = triangle29_2.Top
                                            triangle29_5.Left = triangle29_2.Left
                                            triangle29_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop Until d > 6
                    c = c + 1
                Loop Until c > 61
            End If
            ' Right-side probe for pass 3. It also sets trd3, so either side match enables form
            ' row 2.
            If trg3 = 1 Then
                f = 1
                Do
                    g = 2
                    Do
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' A right neighbour must be at exactly Left + 30 with the same
                                    ' Top.
                                    If triangle29_5.Left + 30 = ctrl3.Left And triangle29_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' Stored in chiffre3g. Row 2 of this pass's form reads
                                            ' chiffre3d and chiffre1g.
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle29_5.Top = triangle29_2.Top
                                            triangle29_5.Left = triangle29_2.Left
                                            triangle29_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop Until g > 6
                    f = f + 1
                Loop Until f > 61
            End If
            ' Overlap check for pass 3, identical in effect to the earlier ones.
            h = 1
            Do
                i = 1
                Do
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle29_5.Top = ctrl4.Top And triangle29_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle29_5" Then
                                    triangle29_5.Enabled = True
                                    triangle29_5.Top = triangle29_2.Top
                                    triangle29_5.Left = triangle29_2.Left
                                    triangle29_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop Until i > 5
                h = h + 1
            Loop Until h > 61
            ' Form for a placement on top of another tile. Row 1 pairs the lower tile's number
            ' chiffre2h with this tile's chiffre1b.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' Example for subtraction: chiffre2h 4 against chiffre1b 7 gives 7 − 4.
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
                ' Row 2 is filled when either side probe of pass 3 matched.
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
                ' trh3 is reset to 0 at the start and never set to 1 in this handler, so in pass 3
                ' row 3 always falls through to the "/" placeholders below.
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
                ' Row 2 is blanked when no side neighbour matched in pass 3.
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
                ' With both extra rows blank, the total box is disabled.
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                '  CALCUL MULTIPLE DU CHIFFRE
                If chiffremultiple = 1 Then
                    ' The multiple prefix handling repeats for pass 3's rows under the same
                    ' conditions.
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
        ' Reaching this point after any snap means no reject fired, so the successful placement is
        ' counted and shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' If no pass found an anchor, the tile returns to triangle29_2's position. Enabled is not
        ' changed because no snap disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle29_5.Top = triangle29_2.Top
            triangle29_5.Left = triangle29_2.Left
        End If
    End Sub

End Class
