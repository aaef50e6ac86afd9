' Handles the release of one draggable triangle piece on Panel1. When the drop lands close enough
' to an already placed triangle, and the touching edge's colour code allows it, the piece snaps
' against that triangle. Placed pieces are recognised as disabled controls named
' "triangle<n>_<k>". Each edge is looked up by building a "coul<n>_<k><side>" key, passing it
' through the shared fields couleur1 and chiffre to couleur_triangle() and chiffrage(), and then
' reading couleur, chiffreg, chiffred or chiffreh. Three placements are tried in a fixed order:
' right of a placed triangle, left of it, then above it, each later one only when the earlier ones
' found no contact. A successful placement opens a calculseul form with one exercise row per
' touching edge and increments compteurtriangle; a refused contact sends the piece back to
' triangle35_2's position.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs after every mouse release on triangle35_1, whatever the button. Apart from the
    ''' right-button swap, it clears all nine contact flags first, so nothing from an earlier drop
    ''' carries over. Each refusal inside the scans ends with Exit Sub before any form is opened or
    ''' the counter moves.
    ''' </summary>
    Private Sub triangle35_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle35_1.MouseUpEvent
        ' Right button swaps this orientation for triangle35_2. The checks below do not run after a
        ' right release.
        If e.button = 2 Then
            triangle35_1.Visible = False
            triangle35_2.Visible = True
            ' BringToFront raises the newly shown orientation above its sibling controls, so it is
            ' drawn on top and gets mouse input where they overlap.
            triangle35_2.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. A release with any button other than 1 or 2
        ' leaves _mouseDown unchanged but still runs all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' trg1..trg3 record the first contact of each of the three passes, and the trd and trh
        ' flags record neighbours found after it. Every later block branches on these flags, so
        ' they must be zero before any scan starts.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own three numbers. chiffre1g is paired with a value read through
        ' a "d" key from a triangle on its left. chiffre1d is paired with a "g" key value from one
        ' on its right. chiffre1b is paired with an "h" key value from one below it.
        chiffre1g = 4
        chiffre1d = 3
        chiffre1b = 9

        ' Pass 1 searches for a placed triangle that this piece was dropped just to the right of.
        ' Only even-suffixed names (_2, _4, _6) with numbers 1 to 61 are tried, which makes 183
        ' names. Each name is matched by walking every control in Panel1.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed, and only those whose Top is
                        ' above socle1.Top minus one triangle height. For example, with socle1.Top
                        ' at 500 and a height of 53, a control at Top 447 or lower is skipped.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives the key "coul12_4d". couleur_triangle() gets
                            ' the key through couleur1, and the test below reads couleur after the
                            ' call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is a window of ±10 pixels around the slot 30 pixels right of
                            ' the candidate, at the same Top. Take a candidate at Left 100, Top
                            ' 200. A drop at Left 135, Top 195 gives 135−130 = 5 and 195−200 = −5,
                            ' so it matches and snaps to 130, 200. A drop at Left 141 gives 11 and
                            ' is ignored.
                            If triangle35_1.Top - ctrl.Top <= 10 And triangle35_1.Top - ctrl.Top >= -10 And triangle35_1.Left - (ctrl.Left + 30) <= 10 And triangle35_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 1 and 4 allow contact on this side. Code 4 is also
                                ' accepted by the other sides' tests (3 or 4, 2 or 4), so it fits
                                ' any side.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage() gets the key through chiffre. For a "d" key its
                                    ' result is read from chiffred and kept in chiffre2d, which is
                                    ' chiffre1g's partner in row 1 of the form.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle35_1.Top = ctrl.Top
                                    triangle35_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the state
                                    ' every scan looks for. The loops keep running after a match,
                                    ' so a later candidate still in range of the new position can
                                    ' move the snap again.
                                    triangle35_1.Enabled = False
                                    trg1 = 1
                                Else

                                    ' A contact whose colour code is refused returns the piece to
                                    ' triangle35_2's position and leaves the handler. The left and
                                    ' top placements are therefore never tried for that drop.
                                    triangle35_1.Top = triangle35_2.Top
                                    triangle35_1.Left = triangle35_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Searches for a right neighbour: a placed even-suffixed triangle exactly 30 pixels right
        ' at the same Top. Exact equality is used because the piece now holds snapped coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the first scan, this one applies no socle1 height limit, so a
                            ' neighbour near the base also counts.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle35_1.Left + 30 = ctrl2.Left And triangle35_1.Top = ctrl2.Top Then
                                    ' The neighbour's "g" key must give code 3 or 4, and its value
                                    ' goes to chiffre3g for row 2.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Refusing a neighbour also re-enables the piece, undoing
                                        ' the placement from the first scan, before it is sent
                                        ' back.
                                        triangle35_1.Top = triangle35_2.Top
                                        triangle35_1.Left = triangle35_2.Left
                                        triangle35_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Searches for a bottom neighbour: a placed triangle whose Top is 53 pixels lower at
        ' exactly the same Left.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle35_1.Top + 53 = ctrl3.Top And triangle35_1.Left = ctrl3.Left Then
                                    ' The neighbour's "h" key must give code 2 or 4, and its value
                                    ' goes to chiffre4h for row 3.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle35_1.Top = triangle35_2.Top
                                        triangle35_1.Left = triangle35_2.Left
                                        triangle35_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Checks for overlap against odd-suffixed triangles (_1, _3, _5). If a placed one sits at
        ' exactly this piece's position, the drop is undone. The name test is needed because
        ' triangle35_1 is itself in this set and, once snapped, is disabled at its own position.
        ' This check runs whether or not pass 1 found a contact.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle35_1.Top = ctrl4.Top And triangle35_1.Left = ctrl4.Left And ctrl4.Name <> "triangle35_1" Then
                                triangle35_1.Enabled = True
                                triangle35_1.Top = triangle35_2.Top
                                triangle35_1.Left = triangle35_2.Left
                                triangle35_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul window is created for each successful release, so several can be open
        ' at once. Row 1 always pairs chiffre2d with chiffre1g; rows 2 and 3 are filled only for
        ' neighbours found above.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()

            ' operation picks the exercise: 1 is addition, 2 subtraction, 3 multiplication and 4
            ' division. Any other value leaves row 1's numbers and sign untouched.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            Else
                If operation = 2 Then
                    ' Subtraction shows the larger number first so the difference is never
                    ' negative. chiffre2d = 7 with chiffre1g = 4 shows 7 - 4, while chiffre2d = 2
                    ' shows 4 - 2. Equal values take the Else branch, which looks the same.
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
                        ' Randomize reseeds Rnd from the system timer before the draw.
                        Randomize()
                        ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3), and Int
                        ' gives 1 or 2 with equal odds. This only decides which operand is shown
                        ' first; the product is the same either way.
                        mul = Int(2 * Rnd() + 1)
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
                            ' Division also shows the larger operand first, so 3 and 9 appear as 9
                            ' : 3.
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

            ' Row 2 pairs the right neighbour's chiffre3g with chiffre1d, using the same
            ' per-operation ordering as row 1.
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
                            mul = Int(2 * Rnd() + 1)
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
            ' Row 3 pairs the bottom neighbour's chiffre4h with chiffre1b, using the same ordering
            ' rules.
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
                            mul = Int(2 * Rnd() + 1)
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

            ' A row without a neighbour shows "/" in both operands and its result box is disabled,
            ' so only rows with a real contact can be answered.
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

            ' With only row 1 present there is nothing to total, so the total box is blanked and
            ' disabled too.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels beside each operand show nombrechiffre
            ' followed by " x". Labels of rows blanked above are left as they were.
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

        ' Pass 2 runs only when pass 1 found no contact. It mirrors the search, looking for a
        ' placed triangle that this piece was dropped just to the left of.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This is a ±10 pixel window around the slot 30 pixels left of the
                                ' candidate. With a candidate at Left 100, Top 200, a drop at Left
                                ' 62 gives 62−70 = −8, which matches and snaps the piece to 70,
                                ' 200.
                                If triangle35_1.Top - ctrl.Top <= 10 And triangle35_1.Top - ctrl.Top >= -10 And triangle35_1.Left - (ctrl.Left - 30) <= 10 And triangle35_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The candidate's "g" key is tested against codes 3 or 4. Its
                                    ' value becomes chiffre2g, paired with chiffre1d in row 1.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle35_1.Top = ctrl.Top
                                        triangle35_1.Left = ctrl.Left - 30
                                        triangle35_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this pass; nothing in this handler
                                        ' reads it.
                                        gauche = 1
                                    Else
                                        triangle35_1.Top = triangle35_2.Top
                                        triangle35_1.Left = triangle35_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Searches for a left neighbour exactly 30 pixels left at the same Top. It is tested
            ' through its "d" key with codes 1 or 4, and its value goes to chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle35_1.Left - 30 = ctrl2.Left And triangle35_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle35_1.Top = triangle35_2.Top
                                            triangle35_1.Left = triangle35_2.Left
                                            triangle35_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The bottom-neighbour search is the same as pass 1's: Top + 53 at the same Left, "h"
            ' key, codes 2 or 4, value into chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle35_1.Top + 53 = ctrl3.Top And triangle35_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle35_1.Top = triangle35_2.Top
                                            triangle35_1.Left = triangle35_2.Left
                                            triangle35_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap check as in pass 1: the drop is undone when another placed
            ' odd-suffixed triangle sits at exactly this position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle35_1.Top = ctrl4.Top And triangle35_1.Left = ctrl4.Left And ctrl4.Name <> "triangle35_1" Then
                                    triangle35_1.Enabled = True
                                    triangle35_1.Top = triangle35_2.Top
                                    triangle35_1.Left = triangle35_2.Left
                                    triangle35_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form for pass 2 pairs chiffre2g with chiffre1d in row 1, chiffre3d with
            ' chiffre1g in row 2, and chiffre4h with chiffre1b in row 3. Operations are handled as
            ' for calcul.
            If trg2 = 1 Then
                Dim calcul_1 As New calculseul
                calcul_1.Show()
                If operation = 1 Then
                    calcul_1.chiffre1.Text = chiffre2g
                    calcul_1.chiffre2.Text = chiffre1d
                    calcul_1.signe1.Text = "+"

                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            calcul_1.chiffre1.Text = chiffre2g
                            calcul_1.chiffre2.Text = chiffre1d
                        Else
                            calcul_1.chiffre1.Text = chiffre1d
                            calcul_1.chiffre2.Text = chiffre2g
                        End If
                        calcul_1.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcul_1.chiffre1.Text = chiffre2g
                                calcul_1.chiffre2.Text = chiffre1d
                            Else
                                calcul_1.chiffre1.Text = chiffre1d
                                calcul_1.chiffre2.Text = chiffre2g
                            End If
                            calcul_1.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calcul_1.chiffre1.Text = chiffre2g
                                    calcul_1.chiffre2.Text = chiffre1d
                                Else
                                    calcul_1.chiffre1.Text = chiffre1d
                                    calcul_1.chiffre2.Text = chiffre2g
                                End If
                                calcul_1.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2's operand order for subtraction and division depends on chiffre3d versus
                ' chiffre1g; multiplication again picks the order at random.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul_1.chiffre3.Text = chiffre3d
                        calcul_1.chiffre4.Text = chiffre1g
                        calcul_1.signe2.Text = "+"
                    Else

                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul_1.chiffre3.Text = chiffre3d
                                calcul_1.chiffre4.Text = chiffre1g
                            Else
                                calcul_1.chiffre3.Text = chiffre1g
                                calcul_1.chiffre4.Text = chiffre3d
                            End If
                            calcul_1.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul_1.chiffre3.Text = chiffre3d
                                    calcul_1.chiffre4.Text = chiffre1g
                                Else
                                    calcul_1.chiffre3.Text = chiffre1g
                                    calcul_1.chiffre4.Text = chiffre3d
                                End If
                                calcul_1.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calcul_1.chiffre3.Text = chiffre3d
                                        calcul_1.chiffre4.Text = chiffre1g
                                    Else
                                        calcul_1.chiffre3.Text = chiffre1g
                                        calcul_1.chiffre4.Text = chiffre3d
                                    End If
                                    calcul_1.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul_1.chiffre5.Text = chiffre4h
                        calcul_1.chiffre6.Text = chiffre1b
                        calcul_1.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calcul_1.chiffre5.Text = chiffre4h
                                calcul_1.chiffre6.Text = chiffre1b
                            Else
                                calcul_1.chiffre5.Text = chiffre1b
                                calcul_1.chiffre6.Text = chiffre4h
                            End If
                            calcul_1.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul_1.chiffre5.Text = chiffre4h
                                    calcul_1.chiffre6.Text = chiffre1b
                                Else
                                    calcul_1.chiffre5.Text = chiffre1b
                                    calcul_1.chiffre6.Text = chiffre4h
                                End If
                                calcul_1.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calcul_1.chiffre5.Text = chiffre4h
                                        calcul_1.chiffre6.Text = chiffre1b
                                    Else
                                        calcul_1.chiffre5.Text = chiffre1b
                                        calcul_1.chiffre6.Text = chiffre4h
                                    End If
                                    calcul_1.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Rows without a neighbour are blanked and disabled the same way as for pass 1.
                If trd2 = 0 Then
                    calcul_1.chiffre3.Text = "/"
                    calcul_1.chiffre4.Text = "/"
                    calcul_1.resultat2.Text = "/"
                    calcul_1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul_1.chiffre5.Text = "/"
                    calcul_1.chiffre6.Text = "/"
                    calcul_1.resultat3.Text = "/"
                    calcul_1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul_1.total.Text = "/"
                    calcul_1.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul_1.m1.Text = nombrechiffre & " x"
                    calcul_1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul_1.m3.Text = nombrechiffre & " x"
                        calcul_1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul_1.m5.Text = nombrechiffre & " x"
                        calcul_1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Pass 3 runs only when both earlier passes found nothing. It looks for a placed triangle
        ' that this piece was dropped just above.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 compares the piece against the slot 53 pixels above
                                ' the candidate, with ±10 tolerance on both axes. With a candidate
                                ' at Top 300, Left 100, a drop at Top 250, Left 96 gives
                                ' 250−300+53 = 3 and 96−100 = −4, so the piece snaps to Top 247,
                                ' Left 100.
                                If triangle35_1.Top - ctrl.Top + 53 <= 10 And triangle35_1.Top - ctrl.Top + 53 >= -10 And triangle35_1.Left - ctrl.Left <= 10 And triangle35_1.Left - ctrl.Left >= -10 Then
                                    ' The candidate's "h" key must give code 2 or 4. Its value
                                    ' becomes chiffre2h, paired with chiffre1b in row 1.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle35_1.Top = ctrl.Top - 53
                                        triangle35_1.Left = ctrl.Left
                                        triangle35_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle35_1.Top = triangle35_2.Top
                                        triangle35_1.Left = triangle35_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Searches for a left neighbour for pass 3: exactly 30 pixels left at the same Top,
            ' "d" key with codes 1 or 4, value into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle35_1.Left - 30 = ctrl2.Left And triangle35_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle35_1.Top = triangle35_2.Top
                                            triangle35_1.Left = triangle35_2.Left
                                            triangle35_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Searches for a right neighbour for pass 3: exactly 30 pixels right, "g" key with
            ' codes 3 or 4. Its value goes to chiffre3g but sets the same trd3 flag as a left
            ' neighbour, while the form below fills row 2 from chiffre3d whenever trd3 is 1.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle35_1.Left + 30 = ctrl3.Left And triangle35_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle35_1.Top = triangle35_2.Top
                                            triangle35_1.Left = triangle35_2.Left
                                            triangle35_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap check as in the other passes, run against the position
            ' snapped above the candidate.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle35_1.Top = ctrl4.Top And triangle35_1.Left = ctrl4.Left And ctrl4.Name <> "triangle35_1" Then
                                    triangle35_1.Enabled = True
                                    triangle35_1.Top = triangle35_2.Top
                                    triangle35_1.Left = triangle35_2.Left
                                    triangle35_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form for pass 3 pairs chiffre2h with chiffre1b in row 1 and chiffre3d with
            ' chiffre1g in row 2. No scan in this pass sets trh3, so it keeps the 0 set at the top
            ' and row 3 is always blanked.
            If trg3 = 1 Then
                Dim calcul_2 As New calculseul
                calcul_2.Show()
                If operation = 1 Then
                    calcul_2.chiffre1.Text = chiffre2h
                    calcul_2.chiffre2.Text = chiffre1b
                    calcul_2.signe1.Text = "+"

                Else
                    If operation = 2 Then
                        If chiffre2h > chiffre1b Then
                            calcul_2.chiffre1.Text = chiffre2h
                            calcul_2.chiffre2.Text = chiffre1b
                        Else
                            calcul_2.chiffre1.Text = chiffre1b
                            calcul_2.chiffre2.Text = chiffre2h
                        End If
                        calcul_2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcul_2.chiffre1.Text = chiffre2h
                                calcul_2.chiffre2.Text = chiffre1b
                            Else
                                calcul_2.chiffre1.Text = chiffre1b
                                calcul_2.chiffre2.Text = chiffre2h
                            End If
                            calcul_2.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    calcul_2.chiffre1.Text = chiffre2h
                                    calcul_2.chiffre2.Text = chiffre1b
                                Else
                                    calcul_2.chiffre1.Text = chiffre1b
                                    calcul_2.chiffre2.Text = chiffre2h
                                End If
                                calcul_2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul_2.chiffre3.Text = chiffre3d
                        calcul_2.chiffre4.Text = chiffre1g
                        calcul_2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul_2.chiffre3.Text = chiffre3d
                                calcul_2.chiffre4.Text = chiffre1g
                            Else
                                calcul_2.chiffre3.Text = chiffre1g
                                calcul_2.chiffre4.Text = chiffre3d
                            End If
                            calcul_2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul_2.chiffre3.Text = chiffre3d
                                    calcul_2.chiffre4.Text = chiffre1g
                                Else
                                    calcul_2.chiffre3.Text = chiffre1g
                                    calcul_2.chiffre4.Text = chiffre3d
                                End If
                                calcul_2.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calcul_2.chiffre3.Text = chiffre3d
                                        calcul_2.chiffre4.Text = chiffre1g
                                    Else
                                        calcul_2.chiffre3.Text = chiffre1g
                                        calcul_2.chiffre4.Text = chiffre3d
                                    End If
                                    calcul_2.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul_2.chiffre5.Text = chiffre4h
                        calcul_2.chiffre6.Text = chiffre1b
                        calcul_2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calcul_2.chiffre5.Text = chiffre4h
                                calcul_2.chiffre6.Text = chiffre1b
                            Else
                                calcul_2.chiffre5.Text = chiffre1b
                                calcul_2.chiffre6.Text = chiffre4h
                            End If
                            calcul_2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul_2.chiffre5.Text = chiffre4h
                                    calcul_2.chiffre6.Text = chiffre1b
                                Else
                                    calcul_2.chiffre5.Text = chiffre1b
                                    calcul_2.chiffre6.Text = chiffre4h
                                End If
                                calcul_2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calcul_2.chiffre5.Text = chiffre4h
                                        calcul_2.chiffre6.Text = chiffre1b
                                    Else
                                        calcul_2.chiffre5.Text = chiffre1b
                                        calcul_2.chiffre6.Text = chiffre4h
                                    End If
                                    calcul_2.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Rows without a contact are blanked and disabled, and the total is disabled when
                ' both are missing, as in the other forms.
                If trd3 = 0 Then
                    calcul_2.chiffre3.Text = "/"
                    calcul_2.chiffre4.Text = "/"
                    calcul_2.resultat2.Text = "/"
                    calcul_2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul_2.chiffre5.Text = "/"
                    calcul_2.chiffre6.Text = "/"
                    calcul_2.resultat3.Text = "/"
                    calcul_2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul_2.total.Text = "/"
                    calcul_2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul_2.m1.Text = nombrechiffre & " x"
                    calcul_2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul_2.m3.Text = nombrechiffre & " x"
                        calcul_2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul_2.m5.Text = nombrechiffre & " x"
                        calcul_2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Any successful first contact counts as one placed piece: compteurtriangle goes up by one
        ' and the new count is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No pass found a contact, so the piece returns to triangle35_2's position. It stays
        ' enabled, because no scan in this release disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle35_1.Top = triangle35_2.Top
            triangle35_1.Left = triangle35_2.Left
        End If
    End Sub

End Class
