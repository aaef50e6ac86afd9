' Handles a mouse release on the tile triangle53_5 inside Panel1. A right-button release swaps it
' for triangle53_6. Any other release tries to snap it against tiles that are already placed
' (disabled), which it finds by scanning Panel1 for controls named triangleN_M. Three placements
' are tried in order: to the right of a tile, to its left, then above it. Each accepted placement
' is followed by checks of the tile's other neighbours, and every contact goes through a colour
' test (couleur_triangle) and a number lookup (chiffrage). A failed contact or an overlap sends
' triangle53_5 back to triangle53_2's position and ends the handler. When a placement holds, a new
' calculseul form shows one arithmetic pair per matched side, and a shared counter rises.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works almost entirely through variables declared outside this method: the tr flags, the
    ''' chiffre values, couleur, operation, the counters and the loop variables. Its results
    ''' therefore depend on what couleur_triangle and chiffrage leave in those variables when they
    ''' are called right after their inputs are set.
    ''' </summary>
    Private Sub triangle53_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle53_5.MouseUpEvent


        ' Button 2 hides this tile and shows triangle53_6 in front. The handler leaves here, so the
        ' placement passes below do not run for triangle53_5 after the swap.
        If e.button = 2 Then
            triangle53_5.Visible = False
            triangle53_6.Visible = True
            ' BringToFront makes triangle53_6 draw over any sibling in Panel1 that overlaps the
            ' spot it now occupies.
            triangle53_6.BringToFront()
            Exit Sub
        End If


        ' Only a left-button release clears _mouseDown. Other buttons apart from button 2 still
        ' run the whole placement logic below and leave the flag as it was.
        If e.button = 1 Then _mouseDown = False



        ' These flags are not declared here, so they keep their values between releases, and all
        ' nine must return to 0 first. Otherwise a match from an earlier drop would make later
        ' blocks behave as if a placement had already succeeded. Suffixes 1, 2 and 3 belong to the
        ' right, left and above attempts. Within each attempt, g is set on the anchor contact, d
        ' on the second contact and h on the third.
        trg1 = 0

        trd1 = 0

        trh1 = 0

        trg2 = 0

        trd2 = 0

        trh2 = 0

        trg3 = 0

        trd3 = 0

        trh3 = 0

        ' Fixed values for this tile, one per suffix g, d and b. Each computation shown later
        ' pairs one of them with a number read from a neighbour.
        chiffre1g = 1
        chiffre1d = 4
        chiffre1b = 1


        'définir le triangle étudié

        For a = 1 To 61

            ' Only names with an even suffix (_2, _4, _6) in rows 1 to 61 are candidate anchors.
            ' Each name is matched by scanning every control in Panel1, so a name with no matching
            ' control simply produces no work.
            For b = 2 To 6 Step 2

                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                For Each ctrl In Panel1.Controls

                    ' The string comparison on Name is the only link between the generated name
                    ' and a control. Renaming a tile in the designer takes it out of every scan in
                    ' this handler.
                    If ctrl.Name = triangle Then

                        ' A tile can serve as an anchor only if it is placed (Enabled False) and
                        ' its Top is less than socle1.Top minus one tile height
                        ' (triangle1_1.Height).
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid starting at position 9 strips the eight-character prefix
                            ' "triangle", so triangle12_4 gives coul12_4d. couleur1 is set just
                            ' before couleur_triangle is called and couleur is read just after, so
                            ' the call must stay between them.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            'déterminer la couleur


                            couleur_triangle()

                            ' Accepts the drop when triangle53_5 is within 10 pixels, in both
                            ' directions, of the spot 30 to the right of the anchor. Example:
                            ' anchor at Left 100, Top 200 and tile dropped at Left 137, Top 195
                            ' give 137 - 130 = 7 and 195 - 200 = -5, both within ±10, so the tile
                            ' snaps to Left 130, Top 200.
                            If triangle53_5.Top - ctrl.Top <= 10 And triangle53_5.Top - ctrl.Top >= -10 And triangle53_5.Left - (ctrl.Left + 30) <= 10 And triangle53_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only couleur 3 or 4 allows this contact. Any other value sends
                                ' the tile back.
                                If couleur = 3 Or couleur = 4 Then
                                    ' Same pattern as the colour lookup: chiffre is set, chiffrage
                                    ' is called, then chiffred is read. The value becomes the
                                    ' neighbour operand of the first computation, paired with
                                    ' chiffre1g.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"

                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' Snapping to exact coordinates matters because every later
                                    ' neighbour and overlap check compares positions with =. A
                                    ' tile left a few pixels off would miss all of them. Disabling
                                    ' the tile puts it in the placed state that the scans look
                                    ' for.
                                    triangle53_5.Top = ctrl.Top
                                    triangle53_5.Left = ctrl.Left + 30
                                    triangle53_5.Enabled = False
                                    trg1 = 1





                                Else

                                    ' A refused colour returns the tile to triangle53_2's
                                    ' coordinates and ends the handler before any neighbour check,
                                    ' result form or counter change.
                                    triangle53_5.Top = triangle53_2.Top
                                    triangle53_5.Left = triangle53_2.Left

                                    Exit Sub


                                End If

                            End If


                        End If



                    End If

                Next ctrl

            Next b

        Next a

        ' Neighbour checks run only after a successful right-side placement, and they use the
        ' exact coordinates just assigned.
        If trg1 = 1 Then


            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                    ' Same scan over the even-suffixed names. Every placed match is tested, so
                    ' several neighbours in contact each overwrite the stored value in turn.
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' This contact reads the neighbour's g-suffixed colour rather than
                                ' its d colour.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                ' Requires exact equality: a placed tile exactly 30 to the right,
                                ' at the same Top. With triangle53_5 snapped to Left 130, Top 200,
                                ' a neighbour at Left 160, Top 200 matches, but one at Left 159
                                ' does not.
                                If triangle53_5.Left + 30 = ctrl2.Left And triangle53_5.Top = ctrl2.Top Then

                                    ' Colours 1 or 4 accept. Any other colour rejects, and this
                                    ' time the tile is also put back in the enabled state before
                                    ' the handler returns.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"

                                        chiffrage()

                                        ' Stored for the second computation, where it is paired
                                        ' with chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else

                                        triangle53_5.Top = triangle53_2.Top
                                        triangle53_5.Left = triangle53_2.Left
                                        triangle53_5.Enabled = True

                                        Exit Sub



                                    End If

                                End If


                            End If

                        End If
                    Next ctrl2

                Next d

            Next c


        End If


        ' Third contact: a placed tile exactly 53 below, at the same Left. For triangle53_5 at Top
        ' 200, Left 130, the neighbour must sit at Top 253, Left 130.
        If trg1 = 1 Then


            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()

                                If triangle53_5.Top + 53 = ctrl3.Top And triangle53_5.Left = ctrl3.Left Then

                                    ' Colours 1 to 4 all accept here. Only a value outside that
                                    ' range rejects the contact.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"

                                        chiffrage()

                                        ' Stored for the third computation, where it is paired
                                        ' with chiffre1b.
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else

                                        triangle53_5.Top = triangle53_2.Top
                                        triangle53_5.Left = triangle53_2.Left
                                        triangle53_5.Enabled = True

                                        Exit Sub



                                    End If

                                End If
                            End If
                        End If
                    Next ctrl3

                Next g

            Next f

        End If

        ' Overlap check over the odd-suffixed names (_1, _3, _5). A placed tile at exactly the
        ' same Top and Left as triangle53_5 means the spot is already taken. This check runs even
        ' when no placement happened above.
        For h = 1 To 61

            For i = 1 To 5 Step 2

                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                ' Runs after the neighbour checks. A drop that passed every colour test is still
                ' undone if it lands on an occupied spot.
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' triangle53_5 has an odd suffix and is disabled once it snaps, so it
                            ' would match itself. The name test excludes it.
                            If triangle53_5.Top = ctrl4.Top And triangle53_5.Left = ctrl4.Left And ctrl4.Name <> "triangle53_5" Then
                                ' Puts the tile back at triangle53_2's position in the enabled
                                ' state and stops before any result form is shown or the counter
                                ' changes.
                                triangle53_5.Enabled = True
                                triangle53_5.Top = triangle53_2.Top
                                triangle53_5.Left = triangle53_2.Left
                                triangle53_5.Enabled = True


                                Exit Sub

                            End If

                        End If

                    End If
                Next ctrl4

            Next i

        Next h

        ' The result form is built only when the right-side placement held and survived every
        ' check above.
        If trg1 = 1 Then
            'print des resulats
            Dim calcul As calculseul
            ' A new calculseul instance is created and shown for each successful drop. This
            ' handler does not close earlier ones.
            calcul = New calculseul
            calcul.Show()

            ' operation selects the symbol and the order of the operands. With 1, the neighbour
            ' value comes first. With 2 and 4, the greater of the two by the > comparison comes
            ' first. With 3, the order is random. Any other value leaves the first pair unwritten.
            ' Example for operation 2 with chiffre2d = 3 and chiffre1g = 1: chiffre1 shows 3 and
            ' chiffre2 shows 1.
            If operation = 1 Then

                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then

                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else

                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is either 1 or 2. Example: Rnd = 0.73 gives Int(2.46) = 2, so
                ' chiffre1g is shown first.
                Randomize()

                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else

                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If
                calcul.signe1.Text = "x"

            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else

                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If
                calcul.signe1.Text = ":"

            End If


            ' The second pair is filled only when the right-hand neighbour matched. It uses
            ' chiffre3g and chiffre1d under the same operation rules as the first pair.
            If trd1 = 1 Then

                If operation = 1 Then

                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then

                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d

                    Else

                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g

                    End If

                    calcul.signe2.Text = "-"

                ElseIf operation = 3 Then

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


                ElseIf operation = 4 Then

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


            ' The third pair is filled only when the neighbour below matched. It uses chiffre4h
            ' and chiffre1b under the same rules.
            If trh1 = 1 Then

                If operation = 1 Then

                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then

                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b

                    Else

                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h

                    End If

                    calcul.signe3.Text = "-"

                ElseIf operation = 3 Then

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

                ElseIf operation = 4 Then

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


            ' A side with no match shows "/" in both operand fields and in its result box, and the
            ' result box is disabled so it takes no input.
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


            ' total is disabled only when neither extra side matched, which leaves just the first
            ' computation active.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False

            End If


            ' When chiffremultiple is 1, the text built from nombrechiffre plus " x" goes into the
            ' first pair's two fields every time, and into a later pair's two fields only when
            ' that side matched.
            If chiffremultiple = 1 Then

                calcul.m1.Text = CStr(nombrechiffre) + " x"

                calcul.m2.Text = CStr(nombrechiffre) + " x"

                If trd1 = 1 Then
                    calcul.m3.Text = CStr(nombrechiffre) + " x"


                    calcul.m4.Text = CStr(nombrechiffre) + " x"

                End If

                If trh1 = 1 Then


                    calcul.m5.Text = CStr(nombrechiffre) + " x"


                    calcul.m6.Text = CStr(nombrechiffre) + " x"


                End If


            End If


        End If
        ' The left-side placement is attempted only if the right-side one did not take. The tile
        ' must be within 10 pixels of the spot 30 to the left of an anchor, and the anchor's g
        ' colour must be 1 or 4.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    ' Because trg1 is 0 here, nothing from the first attempt has moved the tile,
                    ' and the search starts again from its dropped position.
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                'déterminer la couleur
                                couleur_triangle()

                                ' Example: anchor at Left 100, Top 200 and tile at Left 64, Top
                                ' 208 give 64 - 70 = -6 and 208 - 200 = 8, so the tile snaps to
                                ' Left 70, Top 200.
                                If triangle53_5.Top - ctrl.Top <= 10 And triangle53_5.Top - ctrl.Top >= -10 And triangle53_5.Left - (ctrl.Left - 30) <= 10 And triangle53_5.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"

                                        chiffrage()

                                        ' Becomes the neighbour operand of the first computation
                                        ' on the left-side form, paired with chiffre1d.
                                        chiffre2g = chiffreg

                                        triangle53_5.Top = ctrl.Top
                                        triangle53_5.Left = ctrl.Left - 30
                                        triangle53_5.Enabled = False
                                        trg2 = 1

                                        gauche = 1

                                    Else

                                        triangle53_5.Top = triangle53_2.Top
                                        triangle53_5.Left = triangle53_2.Left

                                        Exit Sub

                                    End If

                                End If


                            End If


                        End If


                    Next ctrl


                Next b

            Next a

            ' Mirrors the right-side check. A placed tile exactly 30 to the left, at the same Top,
            ' must have a d colour of 3 or 4, and its number goes into chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    ' Example: with triangle53_5 at Left 70, Top 200, only a
                                    ' neighbour at Left 40, Top 200 is tested further.
                                    If triangle53_5.Left - 30 = ctrl2.Left And triangle53_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then



                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()



                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else

                                            triangle53_5.Top = triangle53_2.Top
                                            triangle53_5.Left = triangle53_2.Left
                                            triangle53_5.Enabled = True

                                            Exit Sub


                                        End If

                                    End If
                                End If


                            End If


                        Next ctrl2

                    Next d

                Next c
            End If

            ' Below-neighbour check as in the first attempt: exactly 53 lower at the same Left,
            ' and any colour from 1 to 4 accepted.
            If trg2 = 1 Then


                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()


                                    If triangle53_5.Top + 53 = ctrl3.Top And triangle53_5.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"

                                            chiffrage()

                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else

                                            triangle53_5.Top = triangle53_2.Top
                                            triangle53_5.Left = triangle53_2.Left
                                            triangle53_5.Enabled = True

                                            Exit Sub


                                        End If

                                    End If
                                End If


                            End If


                        Next ctrl3

                    Next g

                Next f

            End If

            ' The same overlap test, repeated against the coordinates this placement assigned.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle53_5.Top = ctrl4.Top And triangle53_5.Left = ctrl4.Left And ctrl4.Name <> "triangle53_5" Then

                                    triangle53_5.Enabled = True
                                    triangle53_5.Top = triangle53_2.Top
                                    triangle53_5.Left = triangle53_2.Left
                                    triangle53_5.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If
                    Next ctrl4

                Next i

            Next h

            ' For the left-side form the roles swap. chiffre2g pairs with chiffre1d, chiffre3d
            ' pairs with chiffre1g, and chiffre4h pairs with chiffre1b.
            If trg2 = 1 Then

                'print des resulats
                Dim calcul2 As calculseul


                calcul2 = New calculseul
                calcul2.Show()

                ' Same operation rules as the right-side form: the neighbour value first for 1,
                ' the greater first for 2 and 4, a random order for 3.
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g

                    calcul2.chiffre2.Text = chiffre1d

                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then

                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d

                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g

                    End If
                    calcul2.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    ' Each Int(2 * Rnd() + 1) draw is independent, so the three pairs of one form
                    ' can each end up in a different order.
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If


                    calcul2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d

                    Else

                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g

                    End If

                    calcul2.signe1.Text = ":"

                End If

                ' Filled only when the left-hand neighbour matched during this attempt.
                If trd2 = 1 Then

                    If operation = 1 Then

                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g


                        Else

                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d

                        End If

                        calcul2.signe2.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g

                        Else

                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d

                        End If
                        calcul2.signe2.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g

                        Else

                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d

                        End If
                        calcul2.signe2.Text = ":"

                    End If

                End If


                ' Filled only when the neighbour below matched during this attempt.
                If trh2 = 1 Then

                    If operation = 1 Then

                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"


                    ElseIf operation = 2 Then


                        If chiffre4h > chiffre1b Then

                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b

                        Else

                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h

                        End If

                        calcul2.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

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

                ' Unmatched sides get "/" placeholders and disabled result boxes, as on the
                ' right-side form.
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

                ' nombrechiffre text goes into the first pair every time, and into the other pairs
                ' only for sides flagged by trd2 or trh2.
                If chiffremultiple = 1 Then


                    calcul2.m1.Text = CStr(nombrechiffre) + " x"

                    calcul2.m2.Text = CStr(nombrechiffre) + " x"

                    If trd2 = 1 Then
                        calcul2.m3.Text = CStr(nombrechiffre) + " x"


                        calcul2.m4.Text = CStr(nombrechiffre) + " x"

                    End If


                    If trh2 = 1 Then


                        calcul2.m5.Text = CStr(nombrechiffre) + " x"


                        calcul2.m6.Text = CStr(nombrechiffre) + " x"


                    End If

                End If

            End If
        End If


        ' The above placement is tried only when neither side placement took. The tile must be
        ' within 10 pixels of the spot 53 above an anchor, and any colour from 1 to 4 accepts.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2


                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"

                                couleur_triangle()

                                ' Example: anchor at Top 300, Left 100 and tile at Top 250, Left
                                ' 104 give 250 - 300 + 53 = 3 and 104 - 100 = 4, so the tile snaps
                                ' to Top 247, Left 100.
                                If triangle53_5.Top - ctrl.Top + 53 <= 10 And triangle53_5.Top - ctrl.Top + 53 >= -10 And triangle53_5.Left - ctrl.Left <= 10 And triangle53_5.Left - ctrl.Left >= -10 Then



                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()

                                        ' Becomes the neighbour operand of the first computation
                                        ' on the above-placement form, paired with chiffre1b.
                                        chiffre2h = chiffreh

                                        triangle53_5.Top = ctrl.Top - 53
                                        triangle53_5.Left = ctrl.Left

                                        triangle53_5.Enabled = False
                                        trg3 = 1

                                    Else

                                        triangle53_5.Top = triangle53_2.Top
                                        triangle53_5.Left = triangle53_2.Left
                                        Exit Sub


                                    End If

                                End If

                            End If


                        End If
                    Next ctrl

                Next b


            Next a

            ' Checks a placed tile exactly 30 to the left, at the same Top, against its d colour
            ' (3 or 4 accept) and stores its number in chiffre3d.
            If trg3 = 1 Then


                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()


                                    If triangle53_5.Left - 30 = ctrl2.Left And triangle53_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()

                                            chiffre3d = chiffred



                                            trd3 = 1
                                        Else

                                            triangle53_5.Top = triangle53_2.Top
                                            triangle53_5.Left = triangle53_2.Left
                                            triangle53_5.Enabled = True

                                            Exit Sub


                                        End If

                                    End If

                                End If

                            End If
                        Next ctrl2

                    Next d

                Next c
            End If

            ' Checks a placed tile exactly 30 to the right, at the same Top, against its g colour,
            ' with 1 or 4 accepting.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()

                                    If triangle53_5.Left + 30 = ctrl3.Left And triangle53_5.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"

                                            chiffrage()



                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else

                                            triangle53_5.Top = triangle53_2.Top
                                            triangle53_5.Left = triangle53_2.Left
                                            triangle53_5.Enabled = True

                                            Exit Sub


                                        End If

                                    End If
                                End If


                            End If


                        Next ctrl3

                    Next g

                Next f

            End If

            ' The same overlap test against the coordinates assigned by the above placement.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_5.Top = ctrl4.Top And triangle53_5.Left = ctrl4.Left And ctrl4.Name <> "triangle53_5" Then
                                    triangle53_5.Enabled = True
                                    triangle53_5.Top = triangle53_2.Top
                                    triangle53_5.Left = triangle53_2.Left
                                    triangle53_5.Enabled = True


                                    Exit Sub

                                End If

                            End If

                        End If
                    Next ctrl4

                Next i

            Next h


            ' The third form takes chiffre2h with chiffre1b as its first computation, and
            ' chiffre3d with chiffre1g as its second when trd3 is set.
            If trg3 = 1 Then

                'print des resulats
                Dim calcul3 As calculseul


                calcul3 = New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h

                    calcul3.chiffre2.Text = chiffre1b

                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then

                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b

                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h

                    End If

                    calcul3.signe1.Text = "-"

                ElseIf operation = 3 Then

                    ' Same coin-flip ordering for multiplication as in the other forms.
                    Randomize()

                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h

                    End If
                    calcul3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then

                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b

                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h

                    End If
                    calcul3.signe1.Text = ":"


                End If


                ' The second pair is shown when trd3 is 1, using the same operation rules.
                If trd3 = 1 Then

                    If operation = 1 Then

                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g


                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d

                        End If

                        calcul3.signe2.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g

                        Else

                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d

                        End If
                        calcul3.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then

                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g

                        Else

                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d

                        End If
                        calcul3.signe2.Text = ":"

                    End If

                End If


                ' The third pair follows the same rules with chiffre4h and chiffre1b and is filled
                ' only when trh3 is 1.
                If trh3 = 1 Then

                    If operation = 1 Then

                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then


                        If chiffre4h > chiffre1b Then

                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b

                        Else

                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h

                        End If
                        calcul3.signe3.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b


                        Else

                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h

                        End If
                        calcul3.signe3.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b

                        Else

                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h

                        End If
                        calcul3.signe3.Text = ":"


                    End If

                End If


                ' Placeholders and disabled result boxes for whichever sides have no flag, as on
                ' the other two forms.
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

                ' The nombrechiffre text is applied in the same way, with trd3 and trh3 gating the
                ' later pairs.
                If chiffremultiple = 1 Then

                    calcul3.m1.Text = CStr(nombrechiffre) + " x"

                    calcul3.m2.Text = CStr(nombrechiffre) + " x"

                    If trd3 = 1 Then

                        calcul3.m3.Text = CStr(nombrechiffre) + " x"


                        calcul3.m4.Text = CStr(nombrechiffre) + " x"
                    End If

                    If trh3 = 1 Then


                        calcul3.m5.Text = CStr(nombrechiffre) + " x"


                        calcul3.m6.Text = CStr(nombrechiffre) + " x"


                    End If


                End If

            End If

        End If
        ' Reaching this line means no Exit Sub fired, so each successful placement counts exactly
        ' once. compteur displays the running total held in compteurtriangle.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No placement matched anywhere, so the tile returns to triangle53_2's coordinates and its
        ' Enabled state is left unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then


            triangle53_5.Top = triangle53_2.Top
            triangle53_5.Left = triangle53_2.Left

        End If

    End Sub
End Class
