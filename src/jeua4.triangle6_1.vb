' Handles the release of the draggable piece triangle6_1 on the jeua4 board. A right-button
' release swaps it for triangle6_2. Any other release searches Panel1 for disabled, already placed
' even-numbered pieces and snaps triangle6_1 beside the first one that is within 10 pixels of a
' slot and whose edge code fits; when the code does not fit, the piece goes back to triangle6_2's
' position. After a snap it checks the other edges that now touch, rejects a spot already held by
' a disabled odd-numbered piece, and fills a new calculseul window with one arithmetic pair per
' touching edge. The tr* flags, chiffre* values, couleur and compteurtriangle are not declared
' here, and couleur_triangle and chiffrage run between writing a key and reading a result, so the
' order of steps matters.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Release handler for piece 6 in its first form. A right button swaps it for triangle6_2.
    ''' Otherwise the piece tries to snap beside a placed neighbour in a fixed order: to its right,
    ''' then to its left, then above one. Each snap is checked against the other touching edges,
    ''' then an exercise window opens and the counter rises.
    ''' </summary>
    Private Sub triangle6_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle6_1.MouseUpEvent
        ' Button 2 is the right button. The swap shows triangle6_2 in place of this control, and the
        ' matching checks below do not run on triangle6_1.
        If e.button = 2 Then
            ' The swap only changes visibility and stacking, so triangle6_2 has to sit where the
            ' player expects it; its Top and Left are also the return spot that every rejection
            ' below uses for triangle6_1.
            triangle6_1.Visible = False
            triangle6_2.Visible = True
            ' BringToFront keeps triangle6_2 above any piece that overlaps it, so it gets the next
            ' click.
            triangle6_2.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears the drag flag. A release with a button other than 1 or 2
        ' still runs the placement logic below.
        If e.button = 1 Then
            _mouseDown = False ' Arret souris cliquée
        End If
        ' These nine flags record which placement was made (trg1 right of a piece, trg2 left of
        ' one, trg3 above one) and which extra edges touch (trd*, trh*). They are reset on every
        ' release so that values left from an earlier drop cannot open extra rows in the exercise
        ' window.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The piece's own edge numbers for the left, right and bottom edges. Each exercise pairs
        ' one of these with the neighbour's number read through chiffrage.
        chiffre1g = 8
        chiffre1d = 8
        chiffre1b = 5

        ' Candidate names are built as triangleA_B with A from 1 to 61 and B in 2, 4, 6, so 183
        ' names are tried. Each name costs a full scan of Panel1.Controls, because controls are
        ' matched by Name and not looked up directly.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' Example: a = 12, b = 4 gives "triangle12_4".
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                ' The loops continue after a snap, so any later candidate is tested against the
                ' position triangle6_1 has just been snapped to, not against the drop point.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed piece, since a successful snap
                        ' disables triangle6_1 itself. The Top test accepts only pieces whose top
                        ' is at least one piece height above socle1, which leaves out pieces still
                        ' resting on or near that base.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'critère que ce soit transparent
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives the key "coul12_4d". couleur_triangle runs on
                            ' that key, and couleur is tested right after it.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d" 'recherche si les bons triangles sont superposés
                            couleur_triangle()
                            ' The slot is 30 pixels right of the candidate at the same Top, with a
                            ' tolerance of 10 pixels on each axis. Example: candidate at Left 100,
                            ' Top 200, drop at Left 136, Top 195: 136 minus 130 is 6 and 195 minus
                            ' 200 is -5, both inside the range, so the piece snaps to Left 130,
                            ' Top 200.
                            If triangle6_1.Top - ctrl.Top <= 10 And triangle6_1.Top - ctrl.Top >= -10 And triangle6_1.Left - (ctrl.Left + 30) <= 10 And triangle6_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' For a right-of placement the candidate's "d" code must be 2 or
                                ' 4. Any other code on a piece within tolerance rejects the whole
                                ' drop, even if another candidate might still fit.
                                If couleur = 2 Or couleur = 4 Then 'critère bonne couleur
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    ' chiffrage is handed the same key as the colour lookup, and
                                    ' the neighbour's number is taken from chiffred right after
                                    ' the call.
                                    chiffre2d = chiffred 'récupère le chiffre du triangle à cet endroit
                                    ' Snapping to exact coordinates is what lets the later edge
                                    ' checks compare positions with = and no tolerance.
                                    triangle6_1.Top = ctrl.Top
                                    triangle6_1.Left = ctrl.Left + 30
                                    ' Disabling marks triangle6_1 as placed. It then matches the
                                    ' disabled-piece tests that other pieces' searches use.
                                    triangle6_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Enabled is not touched here because this search has not
                                    ' disabled the piece yet.
                                    triangle6_1.Top = triangle6_2.Top
                                    triangle6_1.Left = triangle6_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' These edge checks run only after a right-of snap. They use exact offsets from the
        ' snapped position: 30 pixels across for a side neighbour and 53 pixels down for one
        ' below.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The piece touching triangle6_1's right edge presents its left
                                ' edge, so its "g" code is looked up.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g" 'recherche si les bons triangles sont superposés
                                couleur_triangle()
                                ' Exact equality is safe here because both pieces were placed by
                                ' snapping to the same 30-pixel grid.
                                If triangle6_1.Left + 30 = ctrl2.Left And triangle6_1.Top = ctrl2.Top Then
                                    ' Left edges must have code 3 or 4. Code 4 is accepted on
                                    ' every edge in this handler.
                                    If couleur = 3 Or couleur = 4 Then 'critère bonne couleur
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g is the number for the second exercise row,
                                        ' paired with chiffre1d, this piece's own right-edge
                                        ' number.
                                        chiffre3g = chiffreg 'récupère le chiffre du triangle à cet endroit
                                        trd1 = 1
                                    Else
                                        ' A mismatch on a secondary edge undoes the whole
                                        ' placement: the piece returns to triangle6_2's spot and
                                        ' is re-enabled, so it can be dragged again. No exercise
                                        ' opens and the counter does not change.
                                        triangle6_1.Top = triangle6_2.Top
                                        triangle6_1.Left = triangle6_2.Left
                                        ' Re-enabling is needed because the snap above disabled
                                        ' the piece. Without it the piece would stay counted as
                                        ' placed at its old spot.
                                        triangle6_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The piece below triangle6_1 starts 53 pixels lower at the same Left, and its "h" code
        ' must be 1 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' Key example: "triangle7_6" gives "coul7_6h".
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h" 'recherche si les bons triangles sont superposés
                                couleur_triangle()
                                ' 53 is the vertical step between rows used throughout this
                                ' handler. The above-of search below uses the same value in
                                ' reverse.
                                If triangle6_1.Top + 53 = ctrl3.Top And triangle6_1.Left = ctrl3.Left Then
                                    ' A match fills chiffre4h, which the third exercise row pairs
                                    ' with chiffre1b.
                                    If couleur = 1 Or couleur = 4 Then 'critère bonne couleur
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh 'récupère le chiffre du triangle à cet endroit
                                        trh1 = 1
                                    Else
                                        triangle6_1.Top = triangle6_2.Top
                                        triangle6_1.Left = triangle6_2.Left
                                        triangle6_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'réactivé tous les triangles bleu diabolos, chandeliers et moulins
        For h = 1 To 61
            ' Odd-numbered names (suffix 1, 3 or 5) are checked only for an exact overlap. Landing
            ' on the same Top and Left as a disabled one of them cancels the drop, whatever edge
            ' checks passed before. This runs even when nothing snapped, in which case it compares
            ' the raw drop position.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps triangle6_1 from matching itself, because it is
                            ' disabled after a snap and has an odd suffix.
                            If triangle6_1.Top = ctrl4.Top And triangle6_1.Left = ctrl4.Left And ctrl4.Name <> "triangle6_1" Then
                                ' Enabled is set both before and after the move. The piece ends
                                ' enabled and back at triangle6_2's position.
                                triangle6_1.Enabled = True
                                triangle6_1.Top = triangle6_2.Top
                                triangle6_1.Left = triangle6_2.Left
                                triangle6_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Only a successful right-of placement reaches this point without an early exit, so the
        ' window describes that placement.
        If trg1 = 1 Then
            ' A new calculseul instance is created on each placement. Several exercise windows can
            ' be open at once if the player keeps placing pieces.
            Dim calculgd As New calculseul
            ' The window is shown before its fields are filled. The values set below change a form
            ' that is already visible.
            calculgd.Show()
            ' operation picks the sign for every row in this window: 1 addition, 2 subtraction, 3
            ' multiplication, 4 division. Any other value leaves the row's numbers and sign
            ' untouched.
            If operation = 1 Then
                calculgd.chiffre1.Text = chiffre2d
                calculgd.chiffre2.Text = chiffre1g
                calculgd.signe1.Text = "+"
            Else
                ' For subtraction the larger value by the > test goes first. Example: chiffre2d =
                ' 3 and chiffre1g = 8 gives 8 - 3. When the two are equal the piece's own number
                ' comes first.
                If operation = 2 Then
                    If chiffre2d > chiffre1g Then
                        calculgd.chiffre1.Text = chiffre2d
                        calculgd.chiffre2.Text = chiffre1g
                    Else
                        calculgd.chiffre1.Text = chiffre1g
                        calculgd.chiffre2.Text = chiffre2d
                    End If
                    calculgd.signe1.Text = "-"
                Else
                    ' Multiplication does not depend on order, so the order is drawn at random to
                    ' vary how the pair is written.
                    If operation = 3 Then
                        Randomize()
                        ' Rnd returns a value in [0, 1), so Rnd * 2 + 1 lies in [1, 3) and Int
                        ' gives 1 or 2. Each order therefore turns up about half the time.
                        ' Randomize reseeds from the system timer on each call.
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calculgd.chiffre1.Text = chiffre2d
                            calculgd.chiffre2.Text = chiffre1g
                        Else
                            calculgd.chiffre1.Text = chiffre1g
                            calculgd.chiffre2.Text = chiffre2d
                        End If
                        calculgd.signe1.Text = "x"
                    Else
                        ' Division uses the same larger-first rule as subtraction, so the dividend
                        ' is never the smaller of the two.
                        If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                calculgd.chiffre1.Text = chiffre2d
                                calculgd.chiffre2.Text = chiffre1g
                            Else
                                calculgd.chiffre1.Text = chiffre1g
                                calculgd.chiffre2.Text = chiffre2d
                            End If
                            calculgd.signe1.Text = ":"
                        End If
                    End If
                End If
            End If

            ' The second row exists only when a piece was found touching the right edge. When trd1
            ' is 0 the block further down writes "/" into its fields instead.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculgd.chiffre3.Text = chiffre3g
                    calculgd.chiffre4.Text = chiffre1d
                    calculgd.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        ' Same larger-first rule as the first row, now between the neighbour's
                        ' left number and this piece's right number.
                        If chiffre3g > chiffre1d Then
                            calculgd.chiffre3.Text = chiffre3g
                            calculgd.chiffre4.Text = chiffre1d
                        Else
                            calculgd.chiffre3.Text = chiffre1d
                            calculgd.chiffre4.Text = chiffre3g
                        End If
                        calculgd.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(Rnd() * 2 + 1)
                            If mul = 1 Then
                                calculgd.chiffre3.Text = chiffre3g
                                calculgd.chiffre4.Text = chiffre1d
                            Else
                                calculgd.chiffre3.Text = chiffre1d
                                calculgd.chiffre4.Text = chiffre3g
                            End If
                            calculgd.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    calculgd.chiffre3.Text = chiffre3g
                                    calculgd.chiffre4.Text = chiffre1d
                                Else
                                    calculgd.chiffre3.Text = chiffre1d
                                    calculgd.chiffre4.Text = chiffre3g
                                End If
                                calculgd.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If

            ' The third row pairs the lower neighbour's top number with this piece's bottom
            ' number, 5 from the reset above.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculgd.chiffre5.Text = chiffre4h
                    calculgd.chiffre6.Text = chiffre1b
                    calculgd.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculgd.chiffre5.Text = chiffre4h
                            calculgd.chiffre6.Text = chiffre1b
                        Else
                            calculgd.chiffre5.Text = chiffre1b
                            calculgd.chiffre6.Text = chiffre4h
                        End If
                        calculgd.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(Rnd() * 2 + 1)
                            If mul = 1 Then
                                calculgd.chiffre5.Text = chiffre4h
                                calculgd.chiffre6.Text = chiffre1b
                            Else
                                calculgd.chiffre5.Text = chiffre1b
                                calculgd.chiffre6.Text = chiffre4h
                            End If
                            calculgd.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4h > chiffre1b Then
                                    calculgd.chiffre5.Text = chiffre4h
                                    calculgd.chiffre6.Text = chiffre1b
                                Else
                                    calculgd.chiffre5.Text = chiffre1b
                                    calculgd.chiffre6.Text = chiffre4h
                                End If
                                calculgd.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' Rows with no touching neighbour get "/" and a disabled result box, so only real
            ' pairs can be answered in the window.
            If trd1 = 0 Then
                calculgd.chiffre3.Text = "/"
                calculgd.chiffre4.Text = "/"
                calculgd.resultat2.Text = "/"
                calculgd.resultat2.Enabled = False
            End If
            ' Same placeholder rule for the third row.
            If trh1 = 0 Then
                calculgd.chiffre5.Text = "/"
                calculgd.chiffre6.Text = "/"
                calculgd.resultat3.Text = "/"
                calculgd.resultat3.Enabled = False
            End If
            ' With only the first row present there is nothing to add up, so the total box is also
            ' set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculgd.total.Text = "/"
                calculgd.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every active row gets its m labels set to nombrechiffre
            ' followed by " x". Rows shown as "/" keep their labels.
            If chiffremultiple = 1 Then
                calculgd.m1.Text = nombrechiffre & " x"
                calculgd.m2.Text = nombrechiffre & " x"
                ' The m3/m4 and m5/m6 labels follow the same row flags as the numbers above.
                If trd1 = 1 Then
                    calculgd.m3.Text = nombrechiffre & " x"
                    calculgd.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculgd.m5.Text = nombrechiffre & " x"
                    calculgd.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' The left-of search runs only when the right-of search found nothing, so a drop that
        ' qualifies on both sides always resolves to the right-of placement.
        If trg1 = 0 Then ' pas de triangle gauche
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same candidate filter as the first search: disabled, and with its
                            ' top at least one piece height above socle1.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g" 'recherche si les bons triangles sont superposés
                                couleur_triangle()
                                ' The slot is now 30 pixels left of the candidate. Example:
                                ' candidate at Left 100, Top 200, drop at Left 65, Top 208: 65
                                ' minus 70 is -5 and 208 minus 200 is 8, so the piece snaps to
                                ' Left 70, Top 200.
                                If triangle6_1.Top - ctrl.Top <= 10 And triangle6_1.Top - ctrl.Top >= -10 And triangle6_1.Left - (ctrl.Left - 30) <= 10 And triangle6_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then 'critère bonne couleur
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg 'récupère le chiffre du triangle à cet endroit
                                        triangle6_1.Top = ctrl.Top
                                        ' The piece now sits to the candidate's left, so the
                                        ' candidate's "g" code was tested and its number comes
                                        ' from chiffreg.
                                        triangle6_1.Left = ctrl.Left - 30
                                        triangle6_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path. Nothing in this
                                        ' handler resets it or reads it.
                                        gauche = 1
                                    Else
                                        triangle6_1.Top = triangle6_2.Top
                                        triangle6_1.Left = triangle6_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The edge checks mirror the first case: a piece 30 pixels further left must show a
            ' "d" code of 2 or 4, and a piece 53 pixels below must show an "h" code of 1 or 4.
            If trg2 = 1 Then 'coul node gauche
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d" 'recherche si les bons triangles sont superposés
                                    couleur_triangle()
                                    ' Equality without tolerance relies on both pieces having been
                                    ' snapped to exact positions.
                                    If triangle6_1.Left - 30 = ctrl2.Left And triangle6_1.Top = ctrl2.Top Then
                                        ' A match pairs chiffre3d with chiffre1g, this piece's
                                        ' left-edge number, in the second row.
                                        If couleur = 2 Or couleur = 4 Then 'critère bonne couleur
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred 'récupère le chiffre du triangle à cet endroit
                                            trd2 = 1
                                        Else
                                            triangle6_1.Top = triangle6_2.Top
                                            triangle6_1.Left = triangle6_2.Left
                                            triangle6_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Check for a piece directly below, as in the first case. It writes chiffre4h, the
            ' same field the first case uses.
            If trg2 = 1 Then 'coul node gauche
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h" 'recherche si les bons triangles sont superposés
                                    couleur_triangle()
                                    ' 53 pixels below at the same Left is the only position
                                    ' tested. A piece off by even one pixel is ignored rather than
                                    ' rejected.
                                    If triangle6_1.Top + 53 = ctrl3.Top And triangle6_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then 'critère bonne couleur
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh 'récupère le chiffre du triangle à cet endroit
                                            trh2 = 1
                                        Else
                                            triangle6_1.Top = triangle6_2.Top
                                            triangle6_1.Left = triangle6_2.Left
                                            triangle6_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Repeats the odd-suffix overlap check for the left-of placement, after its edge
            ' checks have passed.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle6_1.Top = ctrl4.Top And triangle6_1.Left = ctrl4.Left And ctrl4.Name <> "triangle6_1" Then
                                    triangle6_1.Enabled = True
                                    triangle6_1.Top = triangle6_2.Top
                                    triangle6_1.Left = triangle6_2.Left
                                    triangle6_1.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' From here to the end of this block it mirrors the first exercise window, using the
            ' left-of numbers.
            If trg2 = 1 Then 'coul node gauche
                Dim calculdg As New calculseul
                calculdg.Show()
                ' The first row pairs the right-hand neighbour's left number, chiffre2g, with this
                ' piece's right number, chiffre1d.
                If operation = 1 Then
                    calculdg.chiffre1.Text = chiffre2g
                    calculdg.chiffre2.Text = chiffre1d
                    calculdg.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            calculdg.chiffre1.Text = chiffre2g
                            calculdg.chiffre2.Text = chiffre1d
                        Else
                            calculdg.chiffre1.Text = chiffre1d
                            calculdg.chiffre2.Text = chiffre2g
                        End If
                        calculdg.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(Rnd() * 2 + 1)
                            If mul = 1 Then
                                calculdg.chiffre1.Text = chiffre2g
                                calculdg.chiffre2.Text = chiffre1d
                            Else
                                calculdg.chiffre1.Text = chiffre1d
                                calculdg.chiffre2.Text = chiffre2g
                            End If
                            calculdg.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calculdg.chiffre1.Text = chiffre2g
                                    calculdg.chiffre2.Text = chiffre1d
                                Else
                                    calculdg.chiffre1.Text = chiffre1d
                                    calculdg.chiffre2.Text = chiffre2g
                                End If
                                calculdg.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                ' The second row exists only when a piece touches this piece's left edge.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculdg.chiffre3.Text = chiffre3d
                        calculdg.chiffre4.Text = chiffre1g
                        calculdg.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculdg.chiffre3.Text = chiffre3d
                                calculdg.chiffre4.Text = chiffre1g
                            Else
                                calculdg.chiffre3.Text = chiffre1g
                                calculdg.chiffre4.Text = chiffre3d
                            End If
                            calculdg.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(Rnd() * 2 + 1)
                                If mul = 1 Then
                                    calculdg.chiffre3.Text = chiffre3d
                                    calculdg.chiffre4.Text = chiffre1g
                                Else
                                    calculdg.chiffre3.Text = chiffre1g
                                    calculdg.chiffre4.Text = chiffre3d
                                End If
                                calculdg.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculdg.chiffre3.Text = chiffre3d
                                        calculdg.chiffre4.Text = chiffre1g
                                    Else
                                        calculdg.chiffre3.Text = chiffre1g
                                        calculdg.chiffre4.Text = chiffre3d
                                    End If
                                    calculdg.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' The third row reuses chiffre4h and chiffre1b exactly as the right-of case does.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculdg.chiffre5.Text = chiffre4h
                        calculdg.chiffre6.Text = chiffre1b
                        calculdg.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calculdg.chiffre5.Text = chiffre4h
                                calculdg.chiffre6.Text = chiffre1b
                            Else
                                calculdg.chiffre5.Text = chiffre1b
                                calculdg.chiffre6.Text = chiffre4h
                            End If
                            calculdg.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(Rnd() * 2 + 1)
                                If mul = 1 Then
                                    calculdg.chiffre5.Text = chiffre4h
                                    calculdg.chiffre6.Text = chiffre1b
                                Else
                                    calculdg.chiffre5.Text = chiffre1b
                                    calculdg.chiffre6.Text = chiffre4h
                                End If
                                calculdg.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calculdg.chiffre5.Text = chiffre4h
                                        calculdg.chiffre6.Text = chiffre1b
                                    Else
                                        calculdg.chiffre5.Text = chiffre1b
                                        calculdg.chiffre6.Text = chiffre4h
                                    End If
                                    calculdg.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Placeholders and disabled result boxes for the missing rows, as in the first
                ' window.
                If trd2 = 0 Then
                    calculdg.chiffre3.Text = "/"
                    calculdg.chiffre4.Text = "/"
                    calculdg.resultat2.Text = "/"
                    calculdg.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculdg.chiffre5.Text = "/"
                    calculdg.chiffre6.Text = "/"
                    calculdg.resultat3.Text = "/"
                    calculdg.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculdg.total.Text = "/"
                    calculdg.total.Enabled = False
                End If
                ' The m labels follow the same rule as in the first window, keyed to trd2 and
                ' trh2.
                If chiffremultiple = 1 Then
                    calculdg.m1.Text = nombrechiffre & " x"
                    calculdg.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculdg.m3.Text = nombrechiffre & " x"
                        calculdg.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculdg.m5.Text = nombrechiffre & " x"
                        calculdg.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The above-of search is the last option and runs only when neither side search snapped.
        If trg1 = 0 And trg2 = 0 Then 'triangle haut gauche
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h" 'recherche si les bons triangles sont superposés
                                couleur_triangle()
                                ' The slot lies 53 pixels above the candidate at the same Left.
                                ' Example: candidate Top 300, Left 120, drop at Top 250, Left 126:
                                ' 250 minus 300 plus 53 is 3 and 126 minus 120 is 6, so the piece
                                ' snaps to Top 247, Left 120.
                                If triangle6_1.Top - ctrl.Top + 53 <= 10 And triangle6_1.Top - ctrl.Top + 53 >= -10 And triangle6_1.Left - ctrl.Left <= 10 And triangle6_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then 'critère bonne couleur
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh 'récupère le chiffre du triangle à cet endroit
                                        ' Subtracting 53 puts the piece's bottom edge against the
                                        ' candidate's top edge. That is why the candidate's "h"
                                        ' code was tested and why chiffre2h later pairs with
                                        ' chiffre1b.
                                        triangle6_1.Top = ctrl.Top - 53
                                        triangle6_1.Left = ctrl.Left
                                        triangle6_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle6_1.Top = triangle6_2.Top
                                        triangle6_1.Left = triangle6_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the piece above another, a neighbour 30 pixels to its left must show a "d" code
            ' of 2 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d" 'recherche si les bons triangles sont superposés
                                    couleur_triangle()
                                    ' The same exact-position test as in the left-of case, now
                                    ' measured from the position above the candidate.
                                    If triangle6_1.Left - 30 = ctrl2.Left And triangle6_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then 'critère bonne couleur
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred 'récupère le chiffre du triangle à cet endroit
                                            trd3 = 1
                                        Else
                                            triangle6_1.Top = triangle6_2.Top
                                            triangle6_1.Left = triangle6_2.Left
                                            triangle6_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A neighbour 30 pixels to the right must show a "g" code of 3 or 4. A match on either
            ' side sets the same flag, trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g" 'recherche si les bons triangles sont superposés
                                    couleur_triangle()
                                    ' This test uses exact coordinates, like the other secondary
                                    ' edge checks.
                                    If triangle6_1.Left + 30 = ctrl3.Left And triangle6_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then 'critère bonne couleur
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg 'récupère le chiffre du triangle à cet endroit
                                            trd3 = 1
                                        Else
                                            triangle6_1.Top = triangle6_2.Top
                                            triangle6_1.Left = triangle6_2.Left
                                            triangle6_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check with odd-numbered pieces, now for the above-of placement.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle6_1.Top = ctrl4.Top And triangle6_1.Left = ctrl4.Left And ctrl4.Name <> "triangle6_1" Then
                                    triangle6_1.Enabled = True
                                    triangle6_1.Top = triangle6_2.Top
                                    triangle6_1.Left = triangle6_2.Left
                                    triangle6_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' From here to the end of this block it builds the exercise window for the above-of
            ' placement.
            If trg3 = 1 Then
                Dim calculhg As New calculseul
                calculhg.Show()
                If operation = 1 Then
                    ' The first row pairs the lower neighbour's top number, chiffre2h, with this
                    ' piece's bottom number, chiffre1b.
                    calculhg.chiffre1.Text = chiffre2h
                    calculhg.chiffre2.Text = chiffre1b
                    calculhg.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2h > chiffre1b Then
                            calculhg.chiffre1.Text = chiffre2h
                            calculhg.chiffre2.Text = chiffre1b
                        Else
                            calculhg.chiffre1.Text = chiffre1b
                            calculhg.chiffre2.Text = chiffre2h
                        End If
                        calculhg.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(Rnd() * 2 + 1)
                            If mul = 1 Then
                                calculhg.chiffre1.Text = chiffre2h
                                calculhg.chiffre2.Text = chiffre1b
                            Else
                                calculhg.chiffre1.Text = chiffre1b
                                calculhg.chiffre2.Text = chiffre2h
                            End If
                            calculhg.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    calculhg.chiffre1.Text = chiffre2h
                                    calculhg.chiffre2.Text = chiffre1b
                                Else
                                    calculhg.chiffre1.Text = chiffre1b
                                    calculhg.chiffre2.Text = chiffre2h
                                End If
                                calculhg.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                ' The second row is written from chiffre3d and chiffre1g, the pair filled by the
                ' left-side check.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculhg.chiffre3.Text = chiffre3d
                        calculhg.chiffre4.Text = chiffre1g
                        calculhg.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculhg.chiffre3.Text = chiffre3d
                                calculhg.chiffre4.Text = chiffre1g
                            Else
                                calculhg.chiffre3.Text = chiffre1g
                                calculhg.chiffre4.Text = chiffre3d
                            End If
                            calculhg.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(Rnd() * 2 + 1)
                                If mul = 1 Then
                                    calculhg.chiffre3.Text = chiffre3d
                                    calculhg.chiffre4.Text = chiffre1g
                                Else
                                    calculhg.chiffre3.Text = chiffre1g
                                    calculhg.chiffre4.Text = chiffre3d
                                End If
                                calculhg.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculhg.chiffre3.Text = chiffre3d
                                        calculhg.chiffre4.Text = chiffre1g
                                    Else
                                        calculhg.chiffre3.Text = chiffre1g
                                        calculhg.chiffre4.Text = chiffre3d
                                    End If
                                    calculhg.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' The third row follows the same pattern as in the other two windows and reads
                ' chiffre4h.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculhg.chiffre5.Text = chiffre4h
                        calculhg.chiffre6.Text = chiffre1b
                        calculhg.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calculhg.chiffre5.Text = chiffre4h
                                calculhg.chiffre6.Text = chiffre1b
                            Else
                                calculhg.chiffre5.Text = chiffre1b
                                calculhg.chiffre6.Text = chiffre4h
                            End If
                            calculhg.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(Rnd() * 2 + 1)
                                If mul = 1 Then
                                    calculhg.chiffre5.Text = chiffre4h
                                    calculhg.chiffre6.Text = chiffre1b
                                Else
                                    calculhg.chiffre5.Text = chiffre1b
                                    calculhg.chiffre6.Text = chiffre4h
                                End If
                                calculhg.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calculhg.chiffre5.Text = chiffre4h
                                        calculhg.chiffre6.Text = chiffre1b
                                    Else
                                        calculhg.chiffre5.Text = chiffre1b
                                        calculhg.chiffre6.Text = chiffre4h
                                    End If
                                    calculhg.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Rows with no active flag get "/" placeholders and disabled result boxes, as in
                ' the other two windows.
                If trd3 = 0 Then
                    calculhg.chiffre3.Text = "/"
                    calculhg.chiffre4.Text = "/"
                    calculhg.resultat2.Text = "/"
                    calculhg.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculhg.chiffre5.Text = "/"
                    calculhg.chiffre6.Text = "/"
                    calculhg.resultat3.Text = "/"
                    calculhg.resultat3.Enabled = False
                End If
                ' The total box is disabled when only the first row is active.
                If trd3 = 0 And trh3 = 0 Then
                    calculhg.total.Text = "/"
                    calculhg.total.Enabled = False
                End If
                ' The m labels follow the same rule as in the other two windows.
                If chiffremultiple = 1 Then
                    calculhg.m1.Text = nombrechiffre & " x"
                    calculhg.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculhg.m3.Text = nombrechiffre & " x"
                        calculhg.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculhg.m5.Text = nombrechiffre & " x"
                        calculhg.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No snap in any direction: the piece goes back to triangle6_2's position. Its Enabled
        ' state is not changed, because nothing in this handler disabled it on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle6_1.Top = triangle6_2.Top
            triangle6_1.Left = triangle6_2.Left
        End If

        ' At most one of the three placement flags can be 1, because each later search runs only
        ' when the earlier ones failed, so the counter rises by one per accepted drop.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            ' compteur shows the running total after the assignment converts the number to text.
            compteur.Text = compteurtriangle
        End If
    End Sub


End Class
