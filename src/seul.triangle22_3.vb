' Handles releasing the mouse on the triangle22_3 piece of the board in Panel1. A right click
' swaps it for triangle22_4. Otherwise the drop is tested against pieces already placed, so the
' piece can snap beside or above a neighbour whose touching edge has a matching colour. Three
' placement passes run in order: to the right of a placed piece, then to its left, then above it,
' and each later pass runs only if the earlier ones did not snap. After a snap, the piece's other
' sides are checked against exact neighbours, and a calculseul window opens with one arithmetic
' row per matched edge, using the shared operation and chiffremultiple settings. A rejected drop
' sends the piece back to triangle22_2's position; an accepted one raises the piece counter.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Everything here reads and writes form-level state shared with other handlers. That includes
    ''' the trg/trd/trh flags, couleur1 and couleur passed to and from couleur_triangle, chiffre
    ''' with chiffred/chiffreg/chiffreh passed to and from chiffrage, and the chiffre values later
    ''' copied into the calculation window. Any Exit Sub before the end skips the counter update at
    ''' the bottom.
    ''' </summary>
    Private Sub triangle22_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle22_3.MouseUpEvent
        ' Right button (2): hides this piece and shows triangle22_4 in its place. The fitting checks
        ' below do not run.
        If e.button = 2 Then

            triangle22_3.Visible = False

            triangle22_4.Visible = True

            triangle22_4.BringToFront()
            Exit Sub

        End If

        ' Only the left button clears the drag flag. A release with a button other than 1 or 2
        ' still goes through every placement check below, with _mouseDown left as it was.
        If e.button = 1 Then

            _mouseDown = False

        End If
        ' The nine flags record, for each pass (1 right of an anchor, 2 left of it, 3 above it),
        ' whether the anchor snap (trg), the side neighbour (trd) and the lower neighbour (trh)
        ' matched. They are not declared in this method, so they must be cleared on every drop, or
        ' a flag from an earlier drop would open the window again.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's own numbers. chiffre1g (6) is paired with the value of a neighbour
        ' touching its left side, chiffre1d (5) with one touching its right side, and chiffre1b
        ' (2) with the piece directly below it.
        chiffre1g = 6
        chiffre1d = 5
        chiffre1b = 2

        'contrôle du triangle traçé par rapport aux emplacement possible avec le triangles vides et on le place bien


        For a = 1 To 61
            ' Anchors are searched only among names ending in _2, _4 or _6 for indices 1 to 61.
            ' Each candidate name is built as text and compared with every control in Panel1, so a
            ' name with no control behind it is skipped, and controls outside Panel1 are never
            ' considered.
            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' An anchor must already be placed (disabled) and its Top must be smaller
                        ' than socle1's Top minus one piece height, measured by triangle1_1. Lower
                        ' pieces cannot serve as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight-letter "triangle" prefix, so
                            ' triangle5_2 gives the key coul5_2d. The suffix picks which edge of
                            ' that piece is read: d for the edge facing a piece on its right, g
                            ' for one on its left, h for one above it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The test below reads couleur straight after this call, so it relies
                            ' on couleur_triangle having filled couleur from the key in couleur1.
                            couleur_triangle()

                            ' The drop must land within 10 pixels, on both axes, of the spot 30
                            ' pixels right of the anchor at the same Top. Example: an anchor at
                            ' Left 100, Top 200 gives target Left 130. A drop at Left 138, Top 193
                            ' gives differences 8 and -7, both in range, so the piece snaps.
                            If triangle22_3.Top - ctrl.Top <= 10 And triangle22_3.Top - ctrl.Top >= -10 And triangle22_3.Left - (ctrl.Left + 30) <= 10 And triangle22_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colours 1 and 4 are accepted for the anchor's right edge. The
                                ' same pattern later accepts 2 or 4 for a left edge and 3 or 4 for
                                ' an upper edge, so colour 4 matches any side.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from the name in chiffre, and its chiffred
                                    ' output is copied at once because later calls overwrite the
                                    ' same shared outputs.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters because the neighbour
                                    ' checks below compare positions exactly (30 pixels sideways,
                                    ' 53 pixels down), with no tolerance.
                                    triangle22_3.Top = ctrl.Top
                                    triangle22_3.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. Every search in this
                                    ' handler treats disabled controls as occupied positions.
                                    triangle22_3.Enabled = False
                                    ' The loops keep scanning the remaining names after a snap.
                                    ' The flag only records that at least one anchor matched.
                                    trg1 = 1

                                Else
                                    ' A drop inside the snap window but against a wrong colour
                                    ' returns the piece to triangle22_2's location and leaves the
                                    ' handler. No other pass is tried and the counter is not
                                    ' changed.
                                    triangle22_3.Top = triangle22_2.Top
                                    triangle22_3.Left = triangle22_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'verification trad1 pour trouver chiffre 3.Si ctrl apparait before et que the  ctrl disparait

        If trg1 = 1 Then
            ' Right-neighbour check: with the piece snapped, any placed even-numbered piece
            ' exactly 30 pixels to its right on the same Top must show an accepted left-edge
            ' colour. Unlike the anchor search, this match is exact and ignores the socle height
            ' limit.
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' The coordinates must be equal, so this check only works after
                                ' the snap above has set exact Top and Left values.
                                If triangle22_3.Left + 30 = ctrl2.Left And triangle22_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's value is kept in chiffre3g and is paired
                                        ' later with this piece's chiffre1d in the second row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A clash here also re-enables the piece, which undoes the
                                        ' placed mark set by the snap before it is sent back.
                                        triangle22_3.Top = triangle22_2.Top
                                        triangle22_3.Left = triangle22_2.Left
                                        triangle22_3.Enabled = True
                                        Exit Sub
                                    End If

                                Else
                                End If

                            End If

                        End If
                    Next
                Next
            Next
        Else
        End If

        'verification trih pour trouver chiffre 4.Si ctrl apparait before et que the  ctrl disparait

        If trg1 = 1 Then
            ' Lower-neighbour check: a placed even-numbered piece exactly 53 pixels below, at the
            ' same Left, must show colour 3 or 4 on its upper edge. Its value becomes chiffre4h,
            ' which is paired with chiffre1b.
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle22_3.Top + 53 = ctrl3.Top And triangle22_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle22_3.Top = triangle22_2.Top
                                        triangle22_3.Left = triangle22_2.Left

                                        triangle22_3.Enabled = True
                                        Exit Sub
                                    End If
                                Else

                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        'remettre en place chiffres ligne du haut

        For h = 1 To 61
            ' Overlap check over odd-numbered pieces (_1, _3, _5). If one already placed sits at
            ' exactly this piece's position, the drop is undone. The name test stops triangle22_3
            ' from matching itself. This check runs even when no snap happened.
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle22_3.Top = ctrl4.Top And triangle22_3.Left = ctrl4.Left And ctrl4.Name <> "triangle22_3" Then

                                ' Enabled is set both before and after the move. Either way the
                                ' piece ends up unplaced and the handler leaves without counting.
                                triangle22_3.Enabled = True
                                triangle22_3.Top = triangle22_2.Top
                                triangle22_3.Left = triangle22_2.Left
                                triangle22_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'affichage Calcul

        If trg1 = 1 Then

            ' A new calculseul window is created and shown for each accepted drop. Timer2 is
            ' started and valide is set to "1" alongside it, and each matched edge then fills one
            ' row of operands.
            Dim FM2 As New calculseul
            FM2.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation selects the sign: 1 is addition, 2 subtraction, 3 multiplication, 4
            ' division. For 2 and 4 the larger value goes first. Example: with chiffre2d 3 and
            ' chiffre1g 6, chiffre1 shows 6 and chiffre2 shows 3.
            If operation = 1 Then
                FM2.chiffre1.Text = chiffre2d
                FM2.chiffre2.Text = chiffre1g
                FM2.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    FM2.chiffre1.Text = chiffre2d
                    FM2.chiffre2.Text = chiffre1g
                Else
                    FM2.chiffre1.Text = chiffre1g
                    FM2.chiffre2.Text = chiffre2d

                End If
                FM2.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2. That picks the operand order at random for multiplication. Randomize
                ' reseeds from the system timer on each call.
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    FM2.chiffre1.Text = chiffre2d
                    FM2.chiffre2.Text = chiffre1g
                Else
                    FM2.chiffre1.Text = chiffre1g
                    FM2.chiffre2.Text = chiffre2d
                End If
                FM2.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    FM2.chiffre1.Text = chiffre2d
                    FM2.chiffre2.Text = chiffre1g
                Else
                    FM2.chiffre1.Text = chiffre1g
                    FM2.chiffre2.Text = chiffre2d

                End If
                FM2.signe1.Text = ":"

            End If

            ' The second row is filled only when the right neighbour matched, using the same
            ' operation rules with chiffre3g and chiffre1d.
            If trd1 = 1 Then

                If operation = 1 Then
                    FM2.chiffre3.Text = chiffre3g

                    FM2.chiffre4.Text = chiffre1d
                    FM2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        FM2.chiffre3.Text = chiffre3g
                        FM2.chiffre4.Text = chiffre1d
                    Else
                        FM2.chiffre3.Text = chiffre1d
                        FM2.chiffre4.Text = chiffre3g

                    End If
                    FM2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        FM2.chiffre3.Text = chiffre3g
                        FM2.chiffre4.Text = chiffre1d
                    Else
                        FM2.chiffre3.Text = chiffre1d
                        FM2.chiffre4.Text = chiffre3g
                    End If
                    FM2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        FM2.chiffre3.Text = chiffre3g
                        FM2.chiffre4.Text = chiffre1d
                    Else
                        FM2.chiffre3.Text = chiffre1d
                        FM2.chiffre4.Text = chiffre3g
                    End If
                    FM2.signe2.Text = ":"

                End If
            End If

            ' The third row follows the same rules with the lower neighbour's chiffre4h and this
            ' piece's chiffre1b. Here the multiplication branch sets the sign inside each order.
            If trh1 = 1 Then
                If operation = 1 Then
                    FM2.chiffre5.Text = chiffre4h
                    FM2.chiffre6.Text = chiffre1b
                    FM2.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        FM2.chiffre5.Text = chiffre4h
                        FM2.chiffre6.Text = chiffre1b
                    Else
                        FM2.chiffre5.Text = chiffre1b
                        FM2.chiffre6.Text = chiffre4h

                    End If
                    FM2.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        FM2.chiffre5.Text = chiffre4h
                        FM2.chiffre6.Text = chiffre1b
                        FM2.signe3.Text = "x"
                    Else
                        FM2.chiffre5.Text = chiffre1b
                        FM2.chiffre6.Text = chiffre4h
                        FM2.signe3.Text = "x"

                    End If

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        FM2.chiffre5.Text = chiffre4h
                        FM2.chiffre6.Text = chiffre1b
                    Else
                        FM2.chiffre5.Text = chiffre1b
                        FM2.chiffre6.Text = chiffre4h

                    End If
                    FM2.signe3.Text = ":"

                End If
            End If

            ' A row whose neighbour is absent shows "/" in both operands and in its result box,
            ' and that result box is disabled. The total box is disabled only when both extra rows
            ' are absent, so a single row leaves no total to fill.
            If trd1 = 0 Then
                FM2.chiffre3.Text = "/"
                FM2.chiffre4.Text = "/"
                FM2.resultat2.Text = "/"
                FM2.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                FM2.chiffre5.Text = "/"
                FM2.chiffre6.Text = "/"
                FM2.resultat3.Text = "/"
                FM2.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                FM2.total.Text = "/"
                FM2.total.Enabled = False
            End If

            ' With chiffremultiple set to 1, each operand label in use gets nombrechiffre followed
            ' by " x". The m labels of rows shown as "/" are left untouched.
            If chiffremultiple = 1 Then
                FM2.m1.Text = nombrechiffre & " x"
                FM2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    FM2.m3.Text = nombrechiffre & " x"
                    FM2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    FM2.m5.Text = nombrechiffre & " x"
                    FM2.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        '-------------------------------------------------------Droite-----------------------------------------
        ' contrôle des chiffres à  droite si espace vides
        'à gauche ou à droite (verif le a droite du tri trg pas fini de poser le trb)'bouge pas
        If trg1 = 0 Then
            ' Left placement pass, run only when the right placement snapped nowhere. It uses the
            ' same anchor search, but the target spot is 30 pixels left of the anchor, and the
            ' anchor's left-edge colour (g) must be 2 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 100, Top 200 gives target Left 70. A
                                ' drop at Left 65, Top 204 gives differences -5 and 4, so the
                                ' piece snaps to 70, 200.
                                If triangle22_3.Top - ctrl.Top <= 10 And triangle22_3.Top - ctrl.Top >= -10 And triangle22_3.Left - (ctrl.Left - 30) <= 10 And triangle22_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's value goes into chiffre2g, which the first
                                        ' row pairs with this piece's chiffre1d, since the anchor
                                        ' lies to its right.
                                        chiffre2g = chiffreg

                                        triangle22_3.Top = ctrl.Top
                                        triangle22_3.Left = ctrl.Left - 30
                                        triangle22_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this pass and is not cleared at
                                        ' the top of this handler.
                                        gauche = 1
                                    Else
                                        triangle22_3.Top = triangle22_2.Top
                                        triangle22_3.Left = triangle22_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'verification trad1 pour trouver chiffre 3.Si ctrl apparait before et que the  ctrl disparait

            If trg2 = 1 Then
                ' Left-neighbour check for this pass: a placed piece exactly 30 pixels to the left
                ' on the same Top must show colour 1 or 4 on its right edge. Its value, chiffre3d,
                ' is paired with chiffre1g.
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle22_3.Left - 30 = ctrl2.Left And triangle22_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle22_3.Top = triangle22_2.Top
                                            triangle22_3.Left = triangle22_2.Left
                                            triangle22_3.Enabled = True
                                            Exit Sub
                                        End If
                                    Else
                                    End If

                                End If

                            End If
                        Next
                    Next
                Next

            Else

            End If

            'verification trih pour trouver chiffre 4.Si ctrl apparait before et que the  ctrl disparait

            If trg2 = 1 Then
                ' The same lower-neighbour rule as the first pass, recorded in trh2, so a piece
                ' below on this pass also feeds chiffre4h.
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle22_3.Top + 53 = ctrl3.Top And triangle22_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle22_3.Top = triangle22_2.Top
                                            triangle22_3.Left = triangle22_2.Left
                                            triangle22_3.Enabled = True
                                            Exit Sub
                                        End If
                                    Else
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'remettre en place chiffres ligne du haut

            For h = 1 To 61
                ' The overlap check is repeated inside this branch, so it runs a second time only
                ' when the first pass placed nothing.
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle22_3.Top = ctrl4.Top And triangle22_3.Left = ctrl4.Left And ctrl4.Name <> "triangle22_3" Then
                                    triangle22_3.Enabled = True
                                    triangle22_3.Top = triangle22_2.Top
                                    triangle22_3.Left = triangle22_2.Left
                                    triangle22_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'affichage Calcul

            If trg2 = 1 Then

                ' This window is built the same way as the first pass's. Row 1 pairs chiffre2g
                ' with chiffre1d, and row 2 pairs chiffre3d with chiffre1g.
                Dim FM2 As New calculseul
                FM2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    FM2.chiffre1.Text = chiffre2g
                    FM2.chiffre2.Text = chiffre1d
                    FM2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: with chiffre2g 2 and chiffre1d 5, the else branch puts 5 first so
                    ' the subtraction reads 5 - 2.
                    If chiffre2g > chiffre1d Then
                        FM2.chiffre1.Text = chiffre2g
                        FM2.chiffre2.Text = chiffre1d
                    Else
                        FM2.chiffre1.Text = chiffre1d
                        FM2.chiffre2.Text = chiffre2g

                    End If
                    FM2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' Same random ordering as before: Int(2 * Rnd() + 1) is either 1 or 2.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        FM2.chiffre1.Text = chiffre2g
                        FM2.chiffre2.Text = chiffre1d
                    Else
                        FM2.chiffre1.Text = chiffre1d
                        FM2.chiffre2.Text = chiffre2g
                    End If
                    FM2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        FM2.chiffre1.Text = chiffre2g
                        FM2.chiffre2.Text = chiffre1d
                    Else
                        FM2.chiffre1.Text = chiffre1d
                        FM2.chiffre2.Text = chiffre2g

                    End If
                    FM2.signe1.Text = ":"

                End If

                ' The second row uses the left neighbour's chiffre3d against this piece's
                ' left-side value chiffre1g.
                If trd2 = 1 Then

                    If operation = 1 Then
                        FM2.chiffre3.Text = chiffre3d
                        FM2.chiffre4.Text = chiffre1g
                        FM2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            FM2.chiffre3.Text = chiffre3d
                            FM2.chiffre4.Text = chiffre1g
                        Else
                            FM2.chiffre3.Text = chiffre1g
                            FM2.chiffre4.Text = chiffre3d

                        End If
                        FM2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            FM2.chiffre3.Text = chiffre3d
                            FM2.chiffre4.Text = chiffre1g
                        Else
                            FM2.chiffre3.Text = chiffre1g
                            FM2.chiffre4.Text = chiffre3d
                        End If
                        FM2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            FM2.chiffre3.Text = chiffre3d
                            FM2.chiffre4.Text = chiffre1g
                        Else
                            FM2.chiffre3.Text = chiffre1g
                            FM2.chiffre4.Text = chiffre3d

                        End If
                        FM2.signe2.Text = ":"

                    End If
                End If

                ' The third row uses chiffre4h and chiffre1b exactly as in the first pass.
                If trh2 = 1 Then
                    If operation = 1 Then
                        FM2.chiffre5.Text = chiffre4h
                        FM2.chiffre6.Text = chiffre1b
                        FM2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            FM2.chiffre5.Text = chiffre4h
                            FM2.chiffre6.Text = chiffre1b
                        Else
                            FM2.chiffre5.Text = chiffre1b
                            FM2.chiffre6.Text = chiffre4h

                        End If
                        FM2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            FM2.chiffre5.Text = chiffre4h
                            FM2.chiffre6.Text = chiffre1b
                            FM2.signe3.Text = "x"
                        Else
                            FM2.chiffre5.Text = chiffre1b
                            FM2.chiffre6.Text = chiffre4h
                            FM2.signe3.Text = "x"
                        End If

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            FM2.chiffre5.Text = chiffre4h
                            FM2.chiffre6.Text = chiffre1b
                        Else
                            FM2.chiffre5.Text = chiffre1b
                            FM2.chiffre6.Text = chiffre4h

                        End If
                        FM2.signe3.Text = ":"

                    End If

                End If

                ' Missing rows are blanked with "/" and their result boxes disabled, following the
                ' same rule as the first pass but with this pass's trd2 and trh2 flags.
                If trd2 = 0 Then
                    FM2.chiffre3.Text = "/"
                    FM2.chiffre4.Text = "/"
                    FM2.resultat2.Text = "/"
                    FM2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    FM2.chiffre5.Text = "/"
                    FM2.chiffre6.Text = "/"
                    FM2.resultat3.Text = "/"
                    FM2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    FM2.total.Text = "/"
                    FM2.total.Enabled = False
                End If
                ' The multiplier labels are set only for rows actually in use on this pass.
                If chiffremultiple = 1 Then
                    FM2.m1.Text = nombrechiffre & " x"
                    FM2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        FM2.m3.Text = nombrechiffre & " x"
                        FM2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        FM2.m5.Text = nombrechiffre & " x"
                        FM2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        'allant monter le triangle en haut

        If trg1 = 0 And trg2 = 0 Then
            ' Upper placement pass, run only when neither side placement snapped. The target spot
            ' is 53 pixels above the anchor at the same Left, and the anchor's upper-edge colour
            ' (h) must be 3 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Top - anchor Top + 53 is zero at the target. Example: an anchor
                                ' at Top 300, Left 120 gives target Top 247. A drop at Top 251,
                                ' Left 115 gives 4 and -5, so the piece snaps to 247, 120.
                                If triangle22_3.Top - ctrl.Top + 53 <= 10 And triangle22_3.Top - ctrl.Top + 53 >= -10 And triangle22_3.Left - ctrl.Left <= 10 And triangle22_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' The anchor lies below this piece, so its value chiffre2h
                                        ' is paired with chiffre1b in the first row.
                                        chiffre2h = chiffreh

                                        triangle22_3.Top = ctrl.Top - 53
                                        triangle22_3.Left = ctrl.Left
                                        triangle22_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle22_3.Top = triangle22_2.Top
                                        triangle22_3.Left = triangle22_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'verification trad1 pour trouver chiffre 3.Si ctrl apparait before et que the  ctrl disparait

            If trg3 = 1 Then
                ' Left-neighbour check for the upper pass: a placed piece exactly 30 pixels left
                ' must show colour 1 or 4 on its right edge. Its value goes into chiffre3d.
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle22_3.Left - 30 = ctrl2.Left And triangle22_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle22_3.Top = triangle22_2.Top
                                            triangle22_3.Left = triangle22_2.Left
                                            triangle22_3.Enabled = True
                                            Exit Sub
                                        End If
                                    Else
                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            Else

            End If

            'verification trih pour trouver chiffre 4.Si ctrl apparait before et que the  ctrl disparait

            If trg3 = 1 Then
                ' Right-neighbour check for the upper pass. It also sets trd3, the same flag as
                ' the left-neighbour check, and stores its value in chiffre3g.
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle22_3.Left + 30 = ctrl3.Left And triangle22_3.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle22_3.Top = triangle22_2.Top
                                            triangle22_3.Left = triangle22_2.Left
                                            triangle22_3.Enabled = True
                                            Exit Sub
                                        End If
                                    Else
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next

            Else

            End If

            'remettre en place chiffres ligne du haut

            For h = 1 To 61
                ' Same overlap check, inside this branch, so it runs here only when both side
                ' passes placed nothing.
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle22_3.Top = ctrl4.Top And triangle22_3.Left = ctrl4.Left And ctrl4.Name <> "triangle22_3" Then

                                    triangle22_3.Enabled = True
                                    triangle22_3.Top = triangle22_2.Top
                                    triangle22_3.Left = triangle22_2.Left
                                    triangle22_3.Enabled = True
                                    Exit Sub

                                End If
                            End If

                        End If

                    Next
                Next
            Next

            'affichage Calcul

            If trg3 = 1 Then

                ' In the window for the upper pass, row 1 pairs chiffre2h with chiffre1b and row 2
                ' pairs chiffre3d with chiffre1g.
                Dim FM2 As New calculseul
                FM2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    FM2.chiffre1.Text = chiffre2h
                    FM2.chiffre2.Text = chiffre1b
                    FM2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: with chiffre2h 7 and chiffre1b 2, 7 goes first, giving 7 - 2.
                    If chiffre2h > chiffre1b Then
                        FM2.chiffre1.Text = chiffre2h
                        FM2.chiffre2.Text = chiffre1b
                    Else
                        FM2.chiffre1.Text = chiffre1b
                        FM2.chiffre2.Text = chiffre2h

                    End If
                    FM2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' The operand order is again picked at random by a value of 1 or 2.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        FM2.chiffre1.Text = chiffre2h
                        FM2.chiffre2.Text = chiffre1b
                    Else
                        FM2.chiffre1.Text = chiffre1b
                        FM2.chiffre2.Text = chiffre2h
                    End If
                    FM2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        FM2.chiffre1.Text = chiffre2h
                        FM2.chiffre2.Text = chiffre1b
                    Else
                        FM2.chiffre1.Text = chiffre1b
                        FM2.chiffre2.Text = chiffre2h

                    End If
                    FM2.signe1.Text = ":"

                End If

                ' The second row is filled from chiffre3d and chiffre1g whenever trd3 is set.
                If trd3 = 1 Then

                    If operation = 1 Then
                        FM2.chiffre3.Text = chiffre3d
                        FM2.chiffre4.Text = chiffre1g
                        FM2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            FM2.chiffre3.Text = chiffre3d
                            FM2.chiffre4.Text = chiffre1g
                        Else
                            FM2.chiffre3.Text = chiffre1g
                            FM2.chiffre4.Text = chiffre3d

                        End If
                        FM2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            FM2.chiffre3.Text = chiffre3d
                            FM2.chiffre4.Text = chiffre1g
                        Else
                            FM2.chiffre3.Text = chiffre1g
                            FM2.chiffre4.Text = chiffre3d
                        End If
                        FM2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            FM2.chiffre3.Text = chiffre3d
                            FM2.chiffre4.Text = chiffre1g
                        Else
                            FM2.chiffre3.Text = chiffre1g
                            FM2.chiffre4.Text = chiffre3d

                        End If
                        FM2.signe2.Text = ":"

                    End If
                End If

                ' The third row is filled only when trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        FM2.chiffre5.Text = chiffre4h
                        FM2.chiffre6.Text = chiffre1b
                        FM2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            FM2.chiffre5.Text = chiffre4h
                            FM2.chiffre6.Text = chiffre1b
                        Else
                            FM2.chiffre5.Text = chiffre1b
                            FM2.chiffre6.Text = chiffre4h

                        End If
                        FM2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            FM2.chiffre5.Text = chiffre4h
                            FM2.chiffre6.Text = chiffre1b
                            FM2.signe3.Text = "x"
                        Else
                            FM2.chiffre5.Text = chiffre1b
                            FM2.chiffre6.Text = chiffre4h
                            FM2.signe3.Text = "x"
                        End If

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            FM2.chiffre5.Text = chiffre4h
                            FM2.chiffre6.Text = chiffre1b
                        Else
                            FM2.chiffre5.Text = chiffre1b
                            FM2.chiffre6.Text = chiffre4h

                        End If
                        FM2.signe3.Text = ":"

                    End If

                End If

                ' Rows not filled are blanked with "/" and their result boxes disabled, the same
                ' rule as in the other passes.
                If trd3 = 0 Then
                    FM2.chiffre3.Text = "/"
                    FM2.chiffre4.Text = "/"
                    FM2.resultat2.Text = "/"
                    FM2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    FM2.chiffre5.Text = "/"
                    FM2.chiffre6.Text = "/"
                    FM2.resultat3.Text = "/"
                    FM2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    FM2.total.Text = "/"
                    FM2.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule as in the other passes, using trd3
                ' and trh3.
                If chiffremultiple = 1 Then
                    FM2.m1.Text = nombrechiffre & " x"
                    FM2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        FM2.m3.Text = nombrechiffre & " x"
                        FM2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        FM2.m5.Text = nombrechiffre & " x"
                        FM2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The counter rises only when some pass snapped and no later clash check left the handler
        ' early. The running total in compteurtriangle is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' A drop that snapped nowhere, including one outside every 10-pixel window, goes back to
        ' triangle22_2's position without being counted.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle22_3.Top = triangle22_2.Top
            triangle22_3.Left = triangle22_2.Left

        End If

    End Sub


End Class
