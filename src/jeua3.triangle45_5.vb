' Handles the release of the mouse over the triangle45_5 piece on Panel1, and either swaps it for
' triangle45_6 or tries to fit it against triangles already placed there. Three placements are
' tried in a fixed order: to the right of a placed triangle, then to its left, then above it.
' Whichever succeeds first is the only one used. For each placement it tests the touching edges of
' the anchor and of any exact neighbours by setting couleur1 before calling couleur_triangle and
' reading couleur. It then sets chiffre before calling chiffrage to collect the neighbour's value.
' A rejected drop sends the piece back to triangle45_2's position; an accepted one opens a
' calculseul sheet that pairs this piece's fixed values with the collected ones under the current
' operation, and adds one to the shared placement counter.
Imports System.IO.Ports
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle45_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle45_5.MouseUpEvent
        ' At most one of these sheets is created per drop, because the left and above searches
        ' only run when the earlier ones found no anchor.
        Dim feuille As calculseul, feuille2 As calculseul, feuille3 As calculseul

        ' The right button swaps this piece for triangle45_6. The handler leaves here, so the snap
        ' tests below do not run for triangle45_5 after it is hidden.
        If e.button = 2 Then
            triangle45_5.Visible = False
            triangle45_6.Visible = True
            triangle45_6.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown, but every button other than the right one goes on
        ' to the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The flags are fields, so they are cleared on every drop to keep a previous drop's result
        ' from leaking in. For each path, trg marks that an anchor was found, trd that a side
        ' neighbour matched, and trh that a neighbour below matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own three operands: chiffre1g is paired with the value from the
        ' triangle on its left, chiffre1d with the one on its right, and chiffre1b with the one
        ' below.
        chiffre1g = 8
        chiffre1d = 2
        chiffre1b = 2

        ' Anchor search for the first path: every name from triangle1_2 to triangle61_6 with an
        ' even suffix is built, and Panel1.Controls is scanned once per name, so 183 full scans
        ' are made.
        For a = 1 To 61

            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only a disabled control counts as placed, and only if its top is more
                        ' than one triangle1_1 height above socle1's top; the neighbour searches
                        ' further down do not apply this height bound.
                        If (ctrl.Enabled = False) And (ctrl.Top < socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest, since the length of 12 runs past the end; triangle7_2
                            ' gives "coul7_2d", the key for that triangle's right-hand edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The piece snaps when it lies within 10 pixels each way of the spot
                            ' 30 pixels to the right of the anchor. For example, an anchor at Left
                            ' 200, Top 100 and a piece dropped at Left 236, Top 95 give
                            ' differences of 6 and -5, so it fits.
                            If (triangle45_5.Top - ctrl.Top <= 10) And (triangle45_5.Top - ctrl.Top >= -10) And (triangle45_5.Left - (ctrl.Left + 30) <= 10) And (triangle45_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only edge codes 2 and 4 are accepted on the anchor's right edge;
                                ' any other code rejects the drop at once.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre must hold the same key before chiffrage runs,
                                    ' because chiffred is read straight after the call and kept as
                                    ' chiffre2d for the first row of the sheet.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' The piece is aligned exactly to the anchor, which lets the
                                    ' neighbour searches below use exact equality instead of a
                                    ' tolerance. Disabling it is how this handler recognises
                                    ' placed pieces, so from here on triangle45_5 itself counts as
                                    ' placed.
                                    triangle45_5.Top = ctrl.Top
                                    triangle45_5.Left = ctrl.Left + 30
                                    triangle45_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece goes back to triangle45_2's
                                    ' position and the handler ends before any sheet or count;
                                    ' Enabled is left untouched here.
                                    triangle45_5.Top = triangle45_2.Top
                                    triangle45_5.Left = triangle45_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the piece anchored, a triangle sitting exactly 30 pixels to its right at the same
        ' Top is its right-hand neighbour, and that triangle's left edge ("g") is checked.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' With the piece snapped to Left 230, a neighbour must be at
                                ' exactly Left 260 and the same Top; no tolerance applies.
                                If (triangle45_5.Left + 30 = ctrl2.Left) And (triangle45_5.Top = ctrl2.Top) Then
                                    ' The neighbour's left edge accepts codes 1 and 4; its value
                                    ' becomes chiffre3g, which pairs with chiffre1d on row 2.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatched neighbour undoes the placement: the piece
                                        ' returns to triangle45_2's spot and is re-enabled because
                                        ' it was disabled on snapping. trg1 stays set, but the
                                        ' exit means no sheet opens and nothing is counted.
                                        triangle45_5.Top = triangle45_2.Top
                                        triangle45_5.Left = triangle45_2.Left
                                        triangle45_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next

            Next


        End If
        ' A triangle 53 pixels lower at the same Left is the neighbour below, and its "h" edge is
        ' checked against this piece.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If (triangle45_5.Top + 53 = ctrl3.Top) And (triangle45_5.Left = ctrl3.Left) Then
                                    ' Any code from 1 to 4 is accepted on the lower neighbour's
                                    ' edge. Its value is stored in chiffre4h, which pairs with
                                    ' chiffre1b on row 3.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        ' A rejected lower neighbour also undoes the placement and
                                        ' re-enables the piece before leaving.
                                        triangle45_5.Top = triangle45_2.Top
                                        triangle45_5.Left = triangle45_2.Left
                                        triangle45_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next

        End If


        ' Overlap check over the odd-suffixed names (_1, _3, _5). A disabled one at exactly the
        ' same Top and Left as this piece means the spot is taken, so the drop is undone.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle45_5 has an odd suffix and,
                            ' once snapped, is itself disabled at its own position; without it
                            ' every accepted drop would be rejected here.
                            If (triangle45_5.Top = ctrl4.Top) And (triangle45_5.Left = ctrl4.Left) And (ctrl4.Name <> "triangle45_5") Then
                                triangle45_5.Enabled = True
                                triangle45_5.Top = triangle45_2.Top
                                triangle45_5.Left = triangle45_2.Left
                                triangle45_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' An anchored piece opens a new calculseul sheet. Row 1 pairs the anchor's value chiffre2d
        ' with this piece's chiffre1g, and the global operation picks the sign.
        If trg1 = 1 Then


            feuille = New calculseul
            feuille.Show()
            ' operation 1 to 4 give +, -, x and :. Any other value leaves row 1's operands and
            ' sign as the sheet created them.
            If operation = 1 Then

                feuille.chiffre1.Text = chiffre2d
                feuille.chiffre2.Text = chiffre1g
                feuille.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' For subtraction, whichever of the two values compares greater is written
                    ' first. For example, chiffre2d 3 and chiffre1g 8 give "8 - 3".
                    If chiffre2d > chiffre1g Then
                        feuille.chiffre1.Text = chiffre2d
                        feuille.chiffre2.Text = chiffre1g
                    Else
                        feuille.chiffre1.Text = chiffre1g
                        feuille.chiffre2.Text = chiffre2d
                    End If
                    feuille.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        Randomize()
                        ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd())
                        ' is 0 or 1 and mul is 1 or 2. This sets the operand order at random for
                        ' multiplication, where order does not change the product.
                        mul = Int(2 * Rnd()) + 1
                        If mul = 1 Then
                            feuille.chiffre1.Text = chiffre2d
                            feuille.chiffre2.Text = chiffre1g
                        Else
                            feuille.chiffre1.Text = chiffre1g
                            feuille.chiffre2.Text = chiffre2d
                        End If

                        feuille.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division uses the same larger-first ordering as subtraction.
                            If chiffre2d > chiffre1g Then
                                feuille.chiffre1.Text = chiffre2d
                                feuille.chiffre2.Text = chiffre1g
                            Else
                                feuille.chiffre1.Text = chiffre1g
                                feuille.chiffre2.Text = chiffre2d
                            End If
                            feuille.signe1.Text = ":"
                        End If
                    End If

                End If
            End If
            ' Row 2 is filled only when a right-hand neighbour matched, pairing its chiffre3g with
            ' chiffre1d under the same four rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    feuille.chiffre3.Text = chiffre3g
                    feuille.chiffre4.Text = chiffre1d
                    feuille.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            feuille.chiffre3.Text = chiffre3g
                            feuille.chiffre4.Text = chiffre1d
                        Else
                            feuille.chiffre3.Text = chiffre1d
                            feuille.chiffre4.Text = chiffre3g
                        End If
                        feuille.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            ' Randomize is called again before each draw, so each row's operand
                            ' order is chosen separately.
                            Randomize()
                            mul = Int(2 * Rnd()) + 1
                            If mul = 1 Then
                                feuille.chiffre3.Text = chiffre3g
                                feuille.chiffre4.Text = chiffre1d
                            Else
                                feuille.chiffre3.Text = chiffre1d
                                feuille.chiffre4.Text = chiffre3g
                            End If

                            feuille.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    feuille.chiffre3.Text = chiffre3g
                                    feuille.chiffre4.Text = chiffre1d
                                Else
                                    feuille.chiffre3.Text = chiffre1d
                                    feuille.chiffre4.Text = chiffre3g
                                End If
                                feuille.signe2.Text = ":"
                            End If
                        End If
                    End If

                End If
            End If
            ' Row 3 is filled only when a lower neighbour matched, pairing chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    feuille.chiffre5.Text = chiffre4h
                    feuille.chiffre6.Text = chiffre1b
                    feuille.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            feuille.chiffre5.Text = chiffre4h
                            feuille.chiffre6.Text = chiffre1b
                        Else
                            feuille.chiffre5.Text = chiffre1b
                            feuille.chiffre6.Text = chiffre4h
                        End If
                        feuille.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd()) + 1
                            If mul = 1 Then
                                feuille.chiffre5.Text = chiffre4h
                                feuille.chiffre6.Text = chiffre1b
                            Else
                                feuille.chiffre5.Text = chiffre1b
                                feuille.chiffre6.Text = chiffre4h
                            End If

                            feuille.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4h > chiffre1b Then
                                    feuille.chiffre5.Text = chiffre4h
                                    feuille.chiffre6.Text = chiffre1b
                                Else
                                    feuille.chiffre5.Text = chiffre1b
                                    feuille.chiffre6.Text = chiffre4h
                                End If
                                feuille.signe3.Text = ":"

                            End If
                        End If
                    End If

                End If
            End If

            ' Rows with no neighbour show "/" in both operands and in the result box, and the
            ' result box is disabled so it cannot be answered.
            If trd1 = 0 Then
                feuille.chiffre3.Text = "/"
                feuille.chiffre4.Text = "/"
                feuille.resultat2.Text = "/"
                feuille.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                feuille.chiffre5.Text = "/"
                feuille.chiffre6.Text = "/"
                feuille.resultat3.Text = "/"
                feuille.resultat3.Enabled = False
            End If
            ' With neither extra row in use, the total is also blanked and disabled, leaving only
            ' row 1 to answer.
            If (trd1 = 0) And (trh1 = 0) Then
                feuille.total.Text = "/"
                feuille.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand in use gets the prefix nombrechiffre
            ' followed by " x". Row 1 always gets it on this path, and rows 2 and 3 get it only if
            ' they were filled.
            If chiffremultiple = 1 Then
                feuille.m1.Text = nombrechiffre & " x"
                feuille.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    feuille.m3.Text = nombrechiffre & " x"
                    feuille.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    feuille.m5.Text = nombrechiffre & " x"
                    feuille.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If

        ' et autres triangle

        If trg1 = 0 Then

            ' Second path, run only when no anchor to the left was found: the piece is tried
            ' against the left side of a placed triangle, reading that triangle's "g" edge.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If (ctrl.Enabled = False) And (ctrl.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The target spot is 30 pixels left of the anchor. For example, an
                                ' anchor at Left 200 and a piece at Left 165 give 165 - 170 = -5,
                                ' which is inside the 10-pixel window, so the piece snaps to Left
                                ' 170.
                                If (triangle45_5.Top - ctrl.Top <= 10) And (triangle45_5.Top - ctrl.Top >= -10) And (triangle45_5.Left - (ctrl.Left - 30) <= 10) And (triangle45_5.Left - (ctrl.Left - 30) >= -10) Then
                                    ' The anchor's left edge accepts codes 1 and 4, the same as
                                    ' the left-edge check in the first path.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle45_5.Top = ctrl.Top
                                        triangle45_5.Left = ctrl.Left - 30
                                        triangle45_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path in this handler and
                                        ' is not cleared here on later drops.
                                        gauche = 1
                                    Else
                                        ' As in the first path, a colour mismatch on the anchor
                                        ' returns the piece to triangle45_2's position and ends
                                        ' the handler.
                                        triangle45_5.Top = triangle45_2.Top
                                        triangle45_5.Left = triangle45_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' A triangle exactly 30 pixels to the left at the same Top is a neighbour on this
            ' piece's left. Its "d" edge must be 2 or 4, and its value, chiffre3d, is later paired
            ' with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle45_5.Left - 30 = ctrl2.Left) And (triangle45_5.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A rejected side neighbour re-enables the piece and
                                            ' sends it back, so no sheet or count results.
                                            triangle45_5.Top = triangle45_2.Top
                                            triangle45_5.Left = triangle45_2.Left
                                            triangle45_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' The check for a neighbour 53 pixels below is the same as in the first path and
            ' writes the same shared chiffre4h field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If (triangle45_5.Top + 53 = ctrl3.Top) And (triangle45_5.Left = ctrl3.Left) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle45_5.Top = triangle45_2.Top
                                            triangle45_5.Left = triangle45_2.Left
                                            triangle45_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' The overlap check runs again because this path may have moved the piece since the
            ' first check ran.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle45_5.Top = ctrl4.Top) And (triangle45_5.Left = ctrl4.Left) And (ctrl4.Name <> "triangle45_5") Then
                                    triangle45_5.Enabled = True
                                    triangle45_5.Top = triangle45_2.Top
                                    triangle45_5.Left = triangle45_2.Left
                                    triangle45_5.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Sheet for the second path. Row 1 pairs the anchor's chiffre2g with this piece's
            ' right-hand chiffre1d, because the anchor touches this piece's right side.
            If trg2 = 1 Then
                feuille2 = New calculseul
                feuille2.Show()
                If operation = 1 Then

                    feuille2.chiffre1.Text = chiffre2g
                    feuille2.chiffre2.Text = chiffre1d
                    feuille2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' Subtraction and division again put whichever value compares greater
                        ' first. For example, chiffre2g 5 and chiffre1d 2 give "5 - 2".
                        If chiffre2g > chiffre1d Then
                            feuille2.chiffre1.Text = chiffre2g
                            feuille2.chiffre2.Text = chiffre1d
                        Else
                            feuille2.chiffre1.Text = chiffre1d
                            feuille2.chiffre2.Text = chiffre2g
                        End If
                        feuille2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            ' mul comes out as 1 or 2, as in the first path, and sets the
                            ' multiplication order at random.
                            mul = Int(2 * Rnd()) + 1
                            If mul = 1 Then
                                feuille2.chiffre1.Text = chiffre2g
                                feuille2.chiffre2.Text = chiffre1d
                            Else
                                feuille2.chiffre1.Text = chiffre1d
                                feuille2.chiffre2.Text = chiffre2g
                            End If

                            feuille2.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    feuille2.chiffre1.Text = chiffre2g
                                    feuille2.chiffre2.Text = chiffre1d
                                Else
                                    feuille2.chiffre1.Text = chiffre1d
                                    feuille2.chiffre2.Text = chiffre2g
                                End If
                                feuille2.signe1.Text = ":"
                            End If
                        End If

                    End If
                End If
                ' Row 2 pairs the left-hand neighbour's chiffre3d with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        feuille2.chiffre3.Text = chiffre3d
                        feuille2.chiffre4.Text = chiffre1g
                        feuille2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                feuille2.chiffre3.Text = chiffre3d
                                feuille2.chiffre4.Text = chiffre1g
                            Else
                                feuille2.chiffre3.Text = chiffre1g
                                feuille2.chiffre4.Text = chiffre3d
                            End If
                            feuille2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                ' Row 2's multiplication order is drawn separately from row 1's.
                                mul = Int(2 * Rnd()) + 1
                                If mul = 1 Then
                                    feuille2.chiffre3.Text = chiffre3d
                                    feuille2.chiffre4.Text = chiffre1g
                                Else
                                    feuille2.chiffre3.Text = chiffre1g
                                    feuille2.chiffre4.Text = chiffre3d
                                End If

                                feuille2.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        feuille2.chiffre3.Text = chiffre3d
                                        feuille2.chiffre4.Text = chiffre1g
                                    Else
                                        feuille2.chiffre3.Text = chiffre1g
                                        feuille2.chiffre4.Text = chiffre3d
                                    End If
                                    feuille2.signe2.Text = ":"
                                End If
                            End If
                        End If

                    End If
                End If
                ' Row 3 is the same as in the first path, pairing chiffre4h with chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        feuille2.chiffre5.Text = chiffre4h
                        feuille2.chiffre6.Text = chiffre1b
                        feuille2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                feuille2.chiffre5.Text = chiffre4h
                                feuille2.chiffre6.Text = chiffre1b
                            Else
                                feuille2.chiffre5.Text = chiffre1b
                                feuille2.chiffre6.Text = chiffre4h
                            End If
                            feuille2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd()) + 1
                                If mul = 1 Then
                                    feuille2.chiffre5.Text = chiffre4h
                                    feuille2.chiffre6.Text = chiffre1b
                                Else
                                    feuille2.chiffre5.Text = chiffre1b
                                    feuille2.chiffre6.Text = chiffre4h
                                End If

                                feuille2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        feuille2.chiffre5.Text = chiffre4h
                                        feuille2.chiffre6.Text = chiffre1b
                                    Else
                                        feuille2.chiffre5.Text = chiffre1b
                                        feuille2.chiffre6.Text = chiffre4h
                                    End If
                                    feuille2.signe3.Text = ":"
                                End If
                            End If
                        End If

                    End If
                End If

                ' Unused rows and the total are blanked and disabled by the same rules as the
                ' first sheet.
                If trd2 = 0 Then
                    feuille2.chiffre3.Text = "/"
                    feuille2.chiffre4.Text = "/"
                    feuille2.resultat2.Text = "/"
                    feuille2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    feuille2.chiffre5.Text = "/"
                    feuille2.chiffre6.Text = "/"
                    feuille2.resultat3.Text = "/"
                    feuille2.resultat3.Enabled = False
                End If
                If (trd2 = 0) And (trh2 = 0) Then
                    feuille2.total.Text = "/"
                    feuille2.total.Enabled = False
                End If
                ' Multiplier prefixes follow the same rules as the first sheet: row 1 always gets
                ' them, rows 2 and 3 only if filled.
                If chiffremultiple = 1 Then
                    feuille2.m1.Text = nombrechiffre & " x"
                    feuille2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        feuille2.m3.Text = nombrechiffre & " x"
                        feuille2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        feuille2.m5.Text = nombrechiffre & " x"
                        feuille2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' Third path, run only when neither side placement found an anchor: the piece is tried
        ' directly above a placed triangle, reading that triangle's "h" edge.
        If (trg1 = 0) And (trg2 = 0) Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If (ctrl.Enabled = False) And (ctrl.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The target is 53 pixels above the anchor. For example, an anchor
                                ' at Top 300 and a piece at Top 250 give 250 - 300 + 53 = 3, which
                                ' is inside the window, so the piece snaps to Top 247 at the
                                ' anchor's Left.
                                If (triangle45_5.Top - ctrl.Top + 53 <= 10) And (triangle45_5.Top - ctrl.Top + 53 >= -10) And (triangle45_5.Left - ctrl.Left <= 10) And (triangle45_5.Left - ctrl.Left >= -10) Then
                                    ' Any code from 1 to 4 is accepted here, and the anchor's
                                    ' value is kept as chiffre2h to pair with chiffre1b.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle45_5.Top = ctrl.Top - 53
                                        triangle45_5.Left = ctrl.Left
                                        triangle45_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' An anchor with any other code sends the piece back to
                                        ' triangle45_2's position without touching Enabled.
                                        triangle45_5.Top = triangle45_2.Top
                                        triangle45_5.Left = triangle45_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After the snap, a triangle exactly 30 pixels to the left is checked on its "d" edge.
            ' A match stores chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle45_5.Left - 30 = ctrl2.Left) And (triangle45_5.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' As in the other paths, a rejected neighbour
                                            ' re-enables the piece and leaves without a sheet.
                                            triangle45_5.Top = triangle45_2.Top
                                            triangle45_5.Left = triangle45_2.Left
                                            triangle45_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' A triangle exactly 30 pixels to the right is checked on its "g" edge. A match stores
            ' chiffre3g and also sets trd3, the same flag as the left-hand check.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If (triangle45_5.Left + 30 = ctrl3.Left) And (triangle45_5.Top = ctrl3.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle45_5.Top = triangle45_2.Top
                                            triangle45_5.Left = triangle45_2.Left
                                            triangle45_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is repeated at the final position from this path.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle45_5.Top = ctrl4.Top) And (triangle45_5.Left = ctrl4.Left) And (ctrl4.Name <> "triangle45_5") Then
                                    triangle45_5.Enabled = True
                                    triangle45_5.Top = triangle45_2.Top
                                    triangle45_5.Left = triangle45_2.Left
                                    triangle45_5.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Sheet for the third path. Row 1 pairs the anchor's chiffre2h with this piece's
            ' chiffre1b, and the signs follow the same four operation rules.
            If trg3 = 1 Then
                feuille3 = New calculseul
                feuille3.Show()
                If operation = 1 Then

                    feuille3.chiffre1.Text = chiffre2h
                    feuille3.chiffre2.Text = chiffre1b
                    feuille3.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' Whichever value compares greater goes first for subtraction. For
                        ' example, chiffre2h 2 and chiffre1b 2 compare equal, so the else branch
                        ' writes chiffre1b first.
                        If chiffre2h > chiffre1b Then
                            feuille3.chiffre1.Text = chiffre2h
                            feuille3.chiffre2.Text = chiffre1b
                        Else
                            feuille3.chiffre1.Text = chiffre1b
                            feuille3.chiffre2.Text = chiffre2h
                        End If
                        feuille3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd()) + 1
                            If mul = 1 Then
                                feuille3.chiffre1.Text = chiffre2h
                                feuille3.chiffre2.Text = chiffre1b
                            Else
                                feuille3.chiffre1.Text = chiffre1b
                                feuille3.chiffre2.Text = chiffre2h
                            End If

                            feuille3.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    feuille3.chiffre1.Text = chiffre2h
                                    feuille3.chiffre2.Text = chiffre1b
                                Else
                                    feuille3.chiffre1.Text = chiffre1b
                                    feuille3.chiffre2.Text = chiffre2h
                                End If
                                feuille3.signe1.Text = ":"
                            End If
                        End If
                    End If

                End If

                ' Row 2 is filled whenever trd3 is set and pairs chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        feuille3.chiffre3.Text = chiffre3d
                        feuille3.chiffre4.Text = chiffre1g
                        feuille3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                feuille3.chiffre3.Text = chiffre3d
                                feuille3.chiffre4.Text = chiffre1g
                            Else
                                feuille3.chiffre3.Text = chiffre1g
                                feuille3.chiffre4.Text = chiffre3d
                            End If
                            feuille3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                ' The order of row 2's multiplication is drawn independently,
                                ' giving mul as 1 or 2.
                                mul = Int(2 * Rnd()) + 1
                                If mul = 1 Then
                                    feuille3.chiffre3.Text = chiffre3d
                                    feuille3.chiffre4.Text = chiffre1g
                                Else
                                    feuille3.chiffre3.Text = chiffre1g
                                    feuille3.chiffre4.Text = chiffre3d
                                End If

                                feuille3.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        feuille3.chiffre3.Text = chiffre3d
                                        feuille3.chiffre4.Text = chiffre1g
                                    Else
                                        feuille3.chiffre3.Text = chiffre1g
                                        feuille3.chiffre4.Text = chiffre3d
                                    End If
                                    feuille3.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Row 3 follows the same pattern with chiffre4h and chiffre1b, and is filled only
                ' when trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        feuille3.chiffre5.Text = chiffre4h
                        feuille3.chiffre6.Text = chiffre1b
                        feuille3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                feuille3.chiffre5.Text = chiffre4h
                                feuille3.chiffre6.Text = chiffre1b
                            Else
                                feuille3.chiffre5.Text = chiffre1b
                                feuille3.chiffre6.Text = chiffre4h
                            End If
                            feuille3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd()) + 1
                                If mul = 1 Then
                                    feuille3.chiffre5.Text = chiffre4h
                                    feuille3.chiffre6.Text = chiffre1b
                                Else
                                    feuille3.chiffre5.Text = chiffre1b
                                    feuille3.chiffre6.Text = chiffre4h
                                End If

                                feuille3.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        feuille3.chiffre5.Text = chiffre4h
                                        feuille3.chiffre6.Text = chiffre1b
                                    Else
                                        feuille3.chiffre5.Text = chiffre1b
                                        feuille3.chiffre6.Text = chiffre4h
                                    End If
                                    feuille3.signe3.Text = ":"
                                End If

                            End If
                        End If
                    End If
                End If

                ' The blanking rules match the other two sheets: a missing row shows "/" with a
                ' disabled result, and with both rows missing the total is disabled too.
                If trd3 = 0 Then
                    feuille3.chiffre3.Text = "/"
                    feuille3.chiffre4.Text = "/"
                    feuille3.resultat2.Text = "/"
                    feuille3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    feuille3.chiffre5.Text = "/"
                    feuille3.chiffre6.Text = "/"
                    feuille3.resultat3.Text = "/"
                    feuille3.resultat3.Enabled = False
                End If
                If (trd3 = 0) And (trh3 = 0) Then
                    feuille3.total.Text = "/"
                    feuille3.total.Enabled = False
                End If
                ' The multiplier prefixes follow the same rules as on the other sheets.
                If chiffremultiple = 1 Then
                    feuille3.m1.Text = nombrechiffre & " x"
                    feuille3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        feuille3.m3.Text = nombrechiffre & " x"
                        feuille3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        feuille3.m5.Text = nombrechiffre & " x"
                        feuille3.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If

        End If
        ' Any path that reaches here with an anchor has passed every colour and overlap check, so
        ' it counts as one placed triangle and the counter label shows the new total.
        If (trg1 = 1) Or (trg2 = 1) Or (trg3 = 1) Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' A drop with no anchor on any path is sent back to triangle45_2's position; Enabled was
        ' never changed on this route, so the piece can be dragged again.
        If (trg1 = 0) And (trg2 = 0) And (trg3 = 0) Then
            triangle45_5.Top = triangle45_2.Top
            triangle45_5.Left = triangle45_2.Left
            Exit Sub
        End If

    End Sub

End Class
