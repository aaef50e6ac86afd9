' Handles the release of the draggable triangle6_6 control on Panel1: a right release swaps it for
' triangle6_1, and any other release tries to snap it next to a placed piece, meaning a disabled
' triangleA_B control, which is the state this handler gives triangle6_6 when it snaps. Three
' anchors are tried in a fixed order: a piece to its left, then a piece to its right, then a piece
' above. Each anchor must carry a couleur code that fits the touching side, or the piece goes back
' to triangle6_1's position. After a snap, exact-position scans record further touching sides, and
' an overlap scan rejects a slot that is already filled. An accepted placement opens a calculseul
' sheet with one sum row per touching side, built from the chiffre values and the operation and
' chiffremultiple settings, and raises compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every placement test below uses the same grid offsets: 30 px between horizontal neighbours
    ''' on the same Top, and 53 px between a piece and the one directly above it. The first test of
    ''' each attempt accepts a drop within ±10 px of the target slot, and all later tests need exact
    ''' equality.
    ''' </summary>
    Private Sub triangle6_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle6_6.MouseUpEvent
        ' Button 2 is the right button. It hides this piece and shows triangle6_1 in its place, and
        ' the snap logic below does not run after a right release.
        If e.button = 2 Then
            triangle6_6.Visible = False 'ON REBOUCHE TRIANGLE BLANC
            ' BringToFront raises triangle6_1 to the top of the panel's z-order, so placed pieces
            ' cannot cover it.
            triangle6_1.Visible = True
            triangle6_1.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; a release with any other button besides the right
        ' one still runs the snap logic but leaves the flag unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags record which sides matched. Suffix 1 is for attempt 1 (anchor on the
        ' left), suffix 2 for attempt 2 (anchor on the right) and suffix 3 for attempt 3 (anchor
        ' above). Later blocks branch on them, so all nine must start at 0 on every release.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed values for this piece's sides. On the sheet, chiffre1g is always
        ' paired with a left neighbour, chiffre1d with a right neighbour and chiffre1h with the
        ' piece above, whichever attempt matched.
        chiffre1g = 8
        chiffre1d = 5
        chiffre1h = 8

        ' Attempt 1 looks for a placed piece this one can sit 30 px to the right of. Names run
        ' from triangle1_1 to triangle61_5 with odd suffixes only, and Panel1.Controls is walked
        ' once for each of the 183 names. Even suffixes are only checked later, for overlap.
        For a = 1 To 61 'lecture vers la gauche 6=0    

            For b = 1 To 5 Step 2

                ' A built name with no control of that name matches nothing in the walk and is
                ' skipped.
                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only disabled controls count as placed pieces. The height guard applies
                        ' to the first test of each attempt only: Top must be less than socle1.Top
                        ' minus triangle1_1.Height. For example, with socle1.Top at 400 and a
                        ' height of 53, Top must be under 347.
                        If ctrl.Enabled = False And triangle6_6.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", and
                            ' because length 12 reaches past the end, it keeps the whole rest of
                            ' the name. So triangle12_3 gives coul12_3d, and the trailing letter
                            ' selects the neighbour's side, here d.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"

                            ' couleur_triangle() is called with couleur1 already set, and couleur
                            ' is read straight after it, so these two steps must stay in this
                            ' order.
                            couleur_triangle()

                            ' Both gaps must lie in -10..10: vertically to ctrl.Top, horizontally
                            ' to ctrl.Left + 30. With ctrl at Left 100 and Top 50, a drop at Left
                            ' 137 and Top 45 passes with gaps of 7 and -5, and the piece snaps to
                            ' Left 130, Top 50.
                            If (triangle6_6.Top - ctrl.Top <= 10 And triangle6_6.Top - ctrl.Top >= -10) And (triangle6_6.Left - (ctrl.Left + 30) <= 10 And triangle6_6.Left - (ctrl.Left + 30) >= -10) Then

                                ' A d side accepts only colours 2 or 4. Elsewhere a g side takes 1
                                ' or 4 and a b side takes 3 or 4, so colour 4 fits every side.
                                If couleur = 2 Or couleur = 4 Then

                                    ' chiffre gets the same coul string, chiffrage() runs, and
                                    ' chiffred is read straight after it to become the row 1 value
                                    ' opposite chiffre1g.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"

                                    chiffrage()


                                    chiffre2d = chiffred


                                    ' Snapping to the exact slot lets the neighbour and overlap
                                    ' scans that follow compare positions with plain equality.
                                    triangle6_6.Top = ctrl.Top
                                    triangle6_6.Left = ctrl.Left + 30

                                    ' Disabling marks triangle6_6 as placed, which is the same
                                    ' state the scans look for on other pieces.
                                    triangle6_6.Enabled = False

                                    ' The name loop keeps running after a match, so any later
                                    ' candidate is tested against the snapped position.
                                    trg1 = 1

                                Else

                                    ' A colour mismatch puts the piece back at triangle6_1's
                                    ' position and ends the handler before any sheet opens or the
                                    ' counter changes.
                                    triangle6_6.Top = triangle6_1.Top
                                    triangle6_6.Left = triangle6_1.Left

                                    Exit Sub

                                End If
                            End If

                        End If

                    End If
                Next

            Next
        Next

        ' Row 2 of attempt 1: with the piece now on the grid, look for a placed piece exactly 30
        ' px to its right on the same Top, and test its g side.
        If trg1 = 1 Then

            For c = 1 To 61 'lecture vers la gauche 6=0    

                For d = 1 To 5 Step 2

                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"

                                couleur_triangle()

                                ' For example, a piece snapped at Left 130 and Top 50 matches a
                                ' neighbour at Left 160 and Top 50.
                                If (triangle6_6.Left + 30 = ctrl2.Left And triangle6_6.Top = ctrl2.Top) Then      'cas 3

                                    ' Colours 1 or 4 fit a g side, and chiffre3g becomes the row 2
                                    ' value opposite chiffre1d.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"

                                        chiffrage()

                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        ' A wrong colour here undoes a placement that was already
                                        ' accepted: the piece goes back, is enabled again, and the
                                        ' handler ends with no sheet and no counter change, even
                                        ' though trg1 is 1.
                                        triangle6_6.Top = triangle6_1.Top
                                        triangle6_6.Left = triangle6_1.Left

                                        triangle6_6.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Row 3 of attempt 1: a placed piece in the same column whose Top is exactly 53 less than
        ' this one's, so it sits directly above, tested on its b side.
        If trg1 = 1 Then

            For f = 1 To 61 'lecture vers la gauche 6=0    

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)


                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"

                                couleur_triangle()


                                ' For example, a piece at Top 103 and Left 130 matches a placed
                                ' piece at Top 50 and Left 130.
                                If (triangle6_6.Top - 53 = ctrl3.Top And triangle6_6.Left = ctrl3.Left) Then   'cas 4                

                                    ' Only colours 3 or 4 fit a b side, and chiffre4b is the row 3
                                    ' value opposite chiffre1h.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"

                                        chiffrage()

                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else

                                        ' Same rollback as for a wrong right neighbour: move back,
                                        ' re-enable, stop.
                                        triangle6_6.Top = triangle6_1.Top
                                        triangle6_6.Left = triangle6_1.Left

                                        triangle6_6.Enabled = True

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap scan over the even suffixes 2, 4 and 6. A placed piece at exactly this Top and
        ' Left means the slot is taken, so the piece goes back enabled and the handler ends. This
        ' scan runs whether or not attempt 1 matched.
        For h = 1 To 61 'lecture vers la gauche 6=0    
            For i = 2 To 6 Step 2

                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' The name check is needed because triangle6_6 has an even suffix and
                            ' is itself disabled at its own position after a snap, so without it
                            ' the piece would collide with itself.
                            If triangle6_6.Top = ctrl4.Top And triangle6_6.Left = ctrl4.Left And ctrl4.Name <> "triangle6_6" Then

                                triangle6_6.Enabled = True

                                triangle6_6.Top = triangle6_1.Top
                                triangle6_6.Left = triangle6_1.Left

                                triangle6_6.Enabled = True

                                Exit Sub

                            End If

                        End If
                    End If
                Next
            Next
        Next



        ' Attempt 1 is accepted, so a new calculseul sheet is built. Row 1 pairs chiffre2d with
        ' chiffre1g, row 2 pairs chiffre3g with chiffre1d, and row 3 pairs chiffre4b with
        ' chiffre1h.
        If trg1 = 1 Then

            Dim feuille66 As New calculseul

            ' Show() is non-modal, so the handler goes on filling the sheet's fields after it
            ' appears and returns without waiting for it.
            feuille66.Show()


            ' operation selects the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :. Any other
            ' value leaves row 1's operands and sign as the form has them.
            If operation = 1 Then

                feuille66.chiffre1.Text = chiffre2d
                feuille66.chiffre2.Text = chiffre1g
                feuille66.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For - the operand that compares greater goes first. With chiffre2d at 3 and
                ' chiffre1g at 8, row 1 reads 8 - 3.
                If chiffre2d > chiffre1g Then

                    feuille66.chiffre1.Text = chiffre2d
                    feuille66.chiffre2.Text = chiffre1g

                Else
                    feuille66.chiffre1.Text = chiffre1g
                    feuille66.chiffre2.Text = chiffre2d

                End If

                feuille66.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer. Rnd() lies in [0, 1), so 2 * Rnd() + 1
                ' lies in [1, 3), and Int gives 1 or 2 with even odds; that coin flip sets the
                ' operand order for x.
                Randomize()
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then

                    feuille66.chiffre1.Text = chiffre2d
                    feuille66.chiffre2.Text = chiffre1g
                Else

                    feuille66.chiffre1.Text = chiffre1g
                    feuille66.chiffre2.Text = chiffre2d
                End If

                feuille66.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' The : sign uses the same larger-first order as -, so the first operand is the
                ' one that compares greater.
                If chiffre2d > chiffre1g Then
                    feuille66.chiffre1.Text = chiffre2d
                    feuille66.chiffre2.Text = chiffre1g

                Else
                    feuille66.chiffre1.Text = chiffre1g
                    feuille66.chiffre2.Text = chiffre2d

                End If

                feuille66.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right neighbour matched, using the same four sign
            ' rules with chiffre3g and chiffre1d.
            If trd1 = 1 Then

                If operation = 1 Then

                    feuille66.chiffre3.Text = chiffre3g
                    feuille66.chiffre4.Text = chiffre1d
                    feuille66.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then

                        feuille66.chiffre3.Text = chiffre3g
                        feuille66.chiffre4.Text = chiffre1d

                    Else

                        feuille66.chiffre3.Text = chiffre1d
                        feuille66.chiffre4.Text = chiffre3g

                    End If

                    feuille66.signe2.Text = "-"

                ElseIf operation = 3 Then

                    ' Each x row reseeds and draws its own coin, so rows on the same sheet can
                    ' come out in different orders.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        feuille66.chiffre3.Text = chiffre3g
                        feuille66.chiffre4.Text = chiffre1d

                    Else

                        feuille66.chiffre3.Text = chiffre1d
                        feuille66.chiffre4.Text = chiffre3g

                    End If


                    feuille66.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        feuille66.chiffre3.Text = chiffre3g
                        feuille66.chiffre4.Text = chiffre1d

                    Else

                        feuille66.chiffre3.Text = chiffre1d
                        feuille66.chiffre4.Text = chiffre3g

                    End If

                    feuille66.signe2.Text = ":"
                End If
            End If

            ' Row 3 is filled only when the piece above matched, using chiffre4b and chiffre1h
            ' under the same sign rules.
            If trh1 = 1 Then

                If operation = 1 Then
                    feuille66.chiffre5.Text = chiffre4b
                    feuille66.chiffre6.Text = chiffre1h
                    feuille66.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then

                        feuille66.chiffre5.Text = chiffre4b
                        feuille66.chiffre6.Text = chiffre1h

                    Else

                        feuille66.chiffre5.Text = chiffre1h
                        feuille66.chiffre6.Text = chiffre4b

                    End If

                    feuille66.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        feuille66.chiffre5.Text = chiffre4b

                        feuille66.chiffre6.Text = chiffre1h

                    Else

                        feuille66.chiffre5.Text = chiffre1h
                        feuille66.chiffre6.Text = chiffre4b

                    End If

                    feuille66.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then

                        feuille66.chiffre5.Text = chiffre4b
                        feuille66.chiffre6.Text = chiffre1h

                    Else

                        feuille66.chiffre5.Text = chiffre1h
                        feuille66.chiffre6.Text = chiffre4b

                    End If

                    feuille66.signe3.Text = ":"
                End If
            End If

            ' A row with no touching neighbour shows / in both operands and in its answer box, and
            ' the box is disabled so it cannot be filled in.
            If trd1 = 0 Then

                feuille66.chiffre3.Text = "/"
                feuille66.chiffre4.Text = "/"
                feuille66.resultat2.Text = "/"
                feuille66.resultat2.Enabled = False

            End If

            If trh1 = 0 Then

                feuille66.chiffre5.Text = "/"
                feuille66.chiffre6.Text = "/"
                feuille66.resultat3.Text = "/"
                feuille66.resultat3.Enabled = False

            End If
            ' When neither extra row is active, total is also set to / and disabled, which leaves
            ' row 1 as the only answer.
            If trd1 = 0 And trh1 = 0 Then

                feuille66.total.Text = "/"
                feuille66.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each active operand label gets the prefix nombrechiffre
            ' followed by " x", so 3 gives "3 x". Row 1 always gets it, and rows 2 and 3 only when
            ' their neighbour matched.
            If chiffremultiple = 1 Then

                feuille66.m1.Text = CStr(nombrechiffre) + " x"
                feuille66.m2.Text = CStr(nombrechiffre) + " x"

                If trd1 = 1 Then

                    feuille66.m3.Text = CStr(nombrechiffre) + " x"
                    feuille66.m4.Text = CStr(nombrechiffre) + " x"


                End If
                If trh1 = 1 Then

                    feuille66.m5.Text = CStr(nombrechiffre) + " x"
                    feuille66.m6.Text = CStr(nombrechiffre) + " x"


                End If
            End If
        End If

        ' Attempt 2 runs only if attempt 1 found no anchor. It looks for a placed piece this one
        ' can sit 30 px to the left of, with the same height guard and ±10 tolerance, and tests
        ' that piece's g side.
        If trg1 = 0 Then

            For a = 1 To 61 'lecture vers la gauche 6=0    

                For b = 1 To 5 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)


                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And triangle6_6.Top < socle1.Top - triangle1_1.Height Then

                                ' For example, triangle7_5 gives coul7_5g.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"

                                couleur_triangle()

                                ' The target slot is ctrl.Left - 30. With ctrl at Left 100 and Top
                                ' 50, a drop at Left 65 and Top 52 passes with gaps of -5 and 2,
                                ' and the piece snaps to Left 70, Top 50.
                                If (triangle6_6.Top - ctrl.Top <= 10 And triangle6_6.Top - ctrl.Top >= -10) And (triangle6_6.Left - (ctrl.Left - 30) <= 10 And triangle6_6.Left - (ctrl.Left - 30) >= -10) Then

                                    ' Colours 1 or 4 fit a g side, and chiffre2g becomes the row 1
                                    ' value opposite chiffre1d.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"

                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle6_6.Top = ctrl.Top
                                        triangle6_6.Left = ctrl.Left - 30

                                        triangle6_6.Enabled = False

                                        trg2 = 1
                                        gauche = 1


                                    Else

                                        ' A mismatch on the anchor puts the piece back at
                                        ' triangle6_1's position and ends the handler with no
                                        ' sheet and no counter change.
                                        triangle6_6.Top = triangle6_1.Top
                                        triangle6_6.Left = triangle6_1.Left


                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 2 of attempt 2: a placed piece exactly 30 px to the left on the same Top, tested
            ' on its d side with colours 2 or 4. Its chiffre3d is paired with chiffre1g.
            If trg2 = 1 Then

                For c = 1 To 61 'lecture vers la gauche 6=0    

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)


                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"

                                    couleur_triangle()

                                    ' For example, a piece snapped at Left 70 and Top 50 matches a
                                    ' neighbour at Left 40 and Top 50.
                                    If (triangle6_6.Left - 30 = ctrl2.Left And triangle6_6.Top = ctrl2.Top) Then      'cas 3

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()


                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else

                                            triangle6_6.Top = triangle6_1.Top
                                            triangle6_6.Left = triangle6_1.Left

                                            ' The piece was disabled by the snap, so the rollback
                                            ' enables it again before stopping.
                                            triangle6_6.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Row 3 of attempt 2 uses the same test for a piece above as attempt 1: Top less 53
            ' equals the neighbour's Top, Left is equal, and the b side must be colour 3 or 4.
            If trg2 = 1 Then

                For f = 1 To 61 'lecture vers la gauche 6=0    

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)


                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"

                                    couleur_triangle()

                                    If (triangle6_6.Top - 53 = ctrl3.Top And triangle6_6.Left = ctrl3.Left) Then 'case 4

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"

                                            chiffrage()

                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else

                                            triangle6_6.Top = triangle6_1.Top
                                            triangle6_6.Left = triangle6_1.Left

                                            triangle6_6.Enabled = True


                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Same overlap scan as after attempt 1, now run against the slot attempt 2 may have
            ' snapped to; a hit rolls back and ends the handler.
            For h = 1 To 61 'lecture vers la gauche 6=0    
                For i = 2 To 6 Step 2


                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)


                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle6_6.Top = ctrl4.Top And triangle6_6.Left = ctrl4.Left And ctrl4.Name <> "triangle6_6" Then

                                    triangle6_6.Enabled = True

                                    triangle6_6.Top = triangle6_1.Top
                                    triangle6_6.Left = triangle6_1.Left

                                    triangle6_6.Enabled = True


                                    Exit Sub

                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Sheet for attempt 2: row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4b with chiffre1h. The sign, operand-order
            ' and / rules are the same as for attempt 1.
            If trg2 = 1 Then

                Dim feuille66a As New calculseul

                feuille66a.Show()


                If operation = 1 Then
                    feuille66a.chiffre1.Text = chiffre2g
                    feuille66a.chiffre2.Text = chiffre1d
                    feuille66a.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Larger first for -: chiffre2g at 9 against chiffre1d at 5 gives 9 - 5.
                    If chiffre2g > chiffre1d Then
                        feuille66a.chiffre1.Text = chiffre2g
                        feuille66a.chiffre2.Text = chiffre1d
                    Else
                        feuille66a.chiffre1.Text = chiffre1d
                        feuille66a.chiffre2.Text = chiffre2g
                    End If
                    feuille66a.signe1.Text = "-"

                ElseIf operation = 3 Then

                    ' Same coin flip as in attempt 1 decides the order of the x operands in row 1.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        feuille66a.chiffre1.Text = chiffre2g
                        feuille66a.chiffre2.Text = chiffre1d

                    Else
                        feuille66a.chiffre1.Text = chiffre1d
                        feuille66a.chiffre2.Text = chiffre2g
                    End If

                    feuille66a.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        feuille66a.chiffre1.Text = chiffre2g
                        feuille66a.chiffre2.Text = chiffre1d
                    Else
                        feuille66a.chiffre1.Text = chiffre1d
                        feuille66a.chiffre2.Text = chiffre2g
                    End If
                    feuille66a.signe1.Text = ":"
                End If

                If trd2 = 1 Then

                    If operation = 1 Then
                        feuille66a.chiffre3.Text = chiffre3d
                        feuille66a.chiffre4.Text = chiffre1g
                        feuille66a.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            feuille66a.chiffre3.Text = chiffre3d
                            feuille66a.chiffre4.Text = chiffre1g
                        Else
                            feuille66a.chiffre3.Text = chiffre1g
                            feuille66a.chiffre4.Text = chiffre3d
                        End If
                        feuille66a.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            feuille66a.chiffre3.Text = chiffre3d
                            feuille66a.chiffre4.Text = chiffre1g
                        Else
                            feuille66a.chiffre3.Text = chiffre1g
                            feuille66a.chiffre4.Text = chiffre3d
                        End If
                        feuille66a.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            feuille66a.chiffre3.Text = chiffre3d
                            feuille66a.chiffre4.Text = chiffre1g
                        Else
                            feuille66a.chiffre3.Text = chiffre1g
                            feuille66a.chiffre4.Text = chiffre3d
                        End If
                        feuille66a.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then

                    If operation = 1 Then
                        feuille66a.chiffre5.Text = chiffre4b
                        feuille66a.chiffre6.Text = chiffre1h
                        feuille66a.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then

                            feuille66a.chiffre5.Text = chiffre4b
                            feuille66a.chiffre6.Text = chiffre1h

                        Else

                            feuille66a.chiffre5.Text = chiffre1h
                            feuille66a.chiffre6.Text = chiffre4b

                        End If

                        feuille66a.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            feuille66a.chiffre5.Text = chiffre4b

                            feuille66a.chiffre6.Text = chiffre1h

                        Else

                            feuille66a.chiffre5.Text = chiffre1h
                            feuille66a.chiffre6.Text = chiffre4b

                        End If

                        feuille66a.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then

                            feuille66a.chiffre5.Text = chiffre4b
                            feuille66a.chiffre6.Text = chiffre1h

                        Else

                            feuille66a.chiffre5.Text = chiffre1h
                            feuille66a.chiffre6.Text = chiffre4b

                        End If

                        feuille66a.signe3.Text = ":"
                    End If
                End If

                ' Rows without a match show / and have their answer boxes disabled, exactly as in
                ' attempt 1.
                If trd2 = 0 Then

                    feuille66a.chiffre3.Text = "/"
                    feuille66a.chiffre4.Text = "/"
                    feuille66a.resultat2.Text = "/"
                    feuille66a.resultat2.Enabled = False

                End If

                If trh2 = 0 Then

                    feuille66a.chiffre5.Text = "/"
                    feuille66a.chiffre6.Text = "/"
                    feuille66a.resultat3.Text = "/"
                    feuille66a.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then

                    feuille66a.total.Text = "/"
                    feuille66a.total.Enabled = False

                End If

                ' Rows 1 get the nombrechiffre prefix whenever chiffremultiple is 1, and rows 2
                ' and 3 only when trd2 or trh2 is set.
                If chiffremultiple = 1 Then

                    feuille66a.m1.Text = CStr(nombrechiffre) + " x"
                    feuille66a.m2.Text = CStr(nombrechiffre) + " x"

                    If trd2 = 1 Then

                        feuille66a.m3.Text = CStr(nombrechiffre) + " x"
                        feuille66a.m4.Text = CStr(nombrechiffre) + " x"

                    End If
                    If trh2 = 1 Then

                        feuille66a.m5.Text = CStr(nombrechiffre) + " x"
                        feuille66a.m6.Text = CStr(nombrechiffre) + " x"

                    End If
                End If
            End If
        End If

        ' Attempt 3 runs only when neither side anchor was found. It looks for a placed piece
        ' directly above, where Top minus ctrl.Top minus 53 and the Left difference must both lie
        ' within ±10, and tests that piece's b side.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 'lecture vers la gauche 6=0    

                For b = 1 To 5 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And triangle6_6.Top < socle1.Top - triangle1_1.Height Then

                                ' For example, triangle20_1 gives coul20_1b.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"

                                couleur_triangle()

                                ' With ctrl at Top 50 and Left 100, a drop at Top 108 and Left 96
                                ' passes (108 - 50 - 53 = 5 and 96 - 100 = -4), and the piece
                                ' snaps to Top 103, Left 100.
                                If (triangle6_6.Top - ctrl.Top - 53 <= 10 And triangle6_6.Top - ctrl.Top - 53 >= -10) And (triangle6_6.Left - ctrl.Left <= 10 And triangle6_6.Left - ctrl.Left >= -10) Then

                                    ' Colours 3 or 4 fit a b side, and chiffre2b becomes the row 1
                                    ' value opposite chiffre1h.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"

                                        chiffrage()

                                        chiffre2b = chiffreb


                                        triangle6_6.Top = ctrl.Top + 53
                                        triangle6_6.Left = ctrl.Left

                                        triangle6_6.Enabled = False

                                        trg3 = 1

                                    Else

                                        triangle6_6.Top = triangle6_1.Top
                                        triangle6_6.Left = triangle6_1.Left


                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 2 of attempt 3: a left neighbour exactly 30 px to the left on the same Top,
            ' tested on its d side with colours 2 or 4. Its chiffre3d is paired with chiffre1g.
            If trg3 = 1 Then

                For c = 1 To 61 'lecture vers la gauche 6=0    

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"

                                    couleur_triangle()


                                    If (triangle6_6.Left - 30 = ctrl2.Left And triangle6_6.Top = ctrl2.Top) Then      'cas 3

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()


                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else

                                            triangle6_6.Top = triangle6_1.Top
                                            triangle6_6.Left = triangle6_1.Left

                                            triangle6_6.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Row 3 of attempt 3 is the right neighbour, exactly 30 px to the right on the same
            ' Top, tested on its g side with colours 1 or 4. Its chiffre4g is paired with
            ' chiffre1d; this attempt has no row for a piece above, since that piece is the
            ' anchor.
            If trg3 = 1 Then

                For f = 1 To 61 'lecture vers la gauche 6=0    

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"

                                    couleur_triangle()


                                    If (triangle6_6.Left + 30 = ctrl3.Left And triangle6_6.Top = ctrl3.Top) Then      'cas 3

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"

                                            chiffrage()


                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else

                                            triangle6_6.Top = triangle6_1.Top
                                            triangle6_6.Left = triangle6_1.Left

                                            triangle6_6.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If


            ' Overlap scan for the slot attempt 3 may have chosen; a hit rolls back, re-enables
            ' the piece and ends the handler.
            For h = 1 To 61 'lecture vers la gauche 6=0    
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)


                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle6_6.Top = ctrl4.Top And triangle6_6.Left = ctrl4.Left And ctrl4.Name <> "triangle6_6" Then

                                    triangle6_6.Enabled = True

                                    triangle6_6.Top = triangle6_1.Top
                                    triangle6_6.Left = triangle6_1.Left

                                    triangle6_6.Enabled = True


                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Sheet for attempt 3: row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then

                Dim feuille66b As New calculseul

                feuille66b.Show()

                If operation = 1 Then
                    feuille66b.chiffre1.Text = chiffre2b
                    feuille66b.chiffre2.Text = chiffre1h
                    feuille66b.signe1.Text = "+"


                ElseIf operation = 2 Then

                    ' Larger first for -: chiffre2b at 4 against chiffre1h at 8 gives 8 - 4.
                    If chiffre2b > chiffre1h Then
                        feuille66b.chiffre1.Text = chiffre2b
                        feuille66b.chiffre2.Text = chiffre1h
                    Else
                        feuille66b.chiffre1.Text = chiffre1h
                        feuille66b.chiffre2.Text = chiffre2b
                    End If

                    feuille66b.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        feuille66b.chiffre1.Text = chiffre2b
                        feuille66b.chiffre2.Text = chiffre1h
                    Else
                        feuille66b.chiffre1.Text = chiffre1h
                        feuille66b.chiffre2.Text = chiffre2b
                    End If

                    feuille66b.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        feuille66b.chiffre1.Text = chiffre2b
                        feuille66b.chiffre2.Text = chiffre1h
                    Else
                        feuille66b.chiffre1.Text = chiffre1h
                        feuille66b.chiffre2.Text = chiffre2b
                    End If
                    feuille66b.signe1.Text = ":"
                End If


                ' Row 2 is filled only when the left neighbour matched, using the same sign rules
                ' as the other sheets.
                If trd3 = 1 Then

                    If operation = 1 Then

                        feuille66b.chiffre3.Text = chiffre3d
                        feuille66b.chiffre4.Text = chiffre1g
                        feuille66b.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            feuille66b.chiffre3.Text = chiffre3d
                            feuille66b.chiffre4.Text = chiffre1g
                        Else
                            feuille66b.chiffre3.Text = chiffre1g
                            feuille66b.chiffre4.Text = chiffre3d
                        End If
                        feuille66b.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            feuille66b.chiffre3.Text = chiffre3d
                            feuille66b.chiffre4.Text = chiffre1g

                        Else

                            feuille66b.chiffre3.Text = chiffre1g
                            feuille66b.chiffre4.Text = chiffre3d

                        End If

                        feuille66b.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            feuille66b.chiffre3.Text = chiffre3d
                            feuille66b.chiffre4.Text = chiffre1g

                        Else
                            feuille66b.chiffre3.Text = chiffre1g
                            feuille66b.chiffre4.Text = chiffre3d

                        End If

                        feuille66b.signe2.Text = ":"
                    End If
                End If

                ' Row 3 is filled only when the right neighbour matched, using chiffre4g against
                ' chiffre1d.
                If trh3 = 1 Then

                    If operation = 1 Then

                        feuille66b.chiffre5.Text = chiffre4g
                        feuille66b.chiffre6.Text = chiffre1d
                        feuille66b.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then

                            feuille66b.chiffre5.Text = chiffre4g
                            feuille66b.chiffre6.Text = chiffre1d
                        Else
                            feuille66b.chiffre5.Text = chiffre1d
                            feuille66b.chiffre6.Text = chiffre4g
                        End If
                        feuille66b.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            feuille66b.chiffre5.Text = chiffre4g
                            feuille66b.chiffre6.Text = chiffre1d

                        Else

                            feuille66b.chiffre5.Text = chiffre1d
                            feuille66b.chiffre6.Text = chiffre4g

                        End If

                        feuille66b.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            feuille66b.chiffre5.Text = chiffre4g
                            feuille66b.chiffre6.Text = chiffre1d

                        Else

                            feuille66b.chiffre5.Text = chiffre1d
                            feuille66b.chiffre6.Text = chiffre4g

                        End If
                        feuille66b.signe3.Text = ":"
                    End If

                End If

                ' As in the other attempts, rows without a match show / and have their answer
                ' boxes locked.
                If trd3 = 0 Then

                    feuille66b.chiffre3.Text = "/"
                    feuille66b.chiffre4.Text = "/"
                    feuille66b.resultat2.Text = "/"
                    feuille66b.resultat2.Enabled = False

                End If

                If trh3 = 0 Then

                    feuille66b.chiffre5.Text = "/"
                    feuille66b.chiffre6.Text = "/"
                    feuille66b.resultat3.Text = "/"
                    feuille66b.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then

                    feuille66b.total.Text = "/"
                    feuille66b.total.Enabled = False

                End If

                ' The prefix labels follow the same rule as before: row 1 whenever chiffremultiple
                ' is 1, and rows 2 and 3 only when trd3 or trh3 is set.
                If chiffremultiple = 1 Then

                    feuille66b.m1.Text = CStr(nombrechiffre) + " x"
                    feuille66b.m2.Text = CStr(nombrechiffre) + " x"

                    If trd3 = 1 Then

                        feuille66b.m3.Text = CStr(nombrechiffre) + " x"
                        feuille66b.m4.Text = CStr(nombrechiffre) + " x"

                    End If
                    If trh3 = 1 Then

                        feuille66b.m5.Text = CStr(nombrechiffre) + " x"
                        feuille66b.m6.Text = CStr(nombrechiffre) + " x"

                    End If
                End If
            End If
        End If

        ' Reaching this point with all three flags at 0 means no snap happened, so the piece is
        ' only moved back to triangle6_1's position and Enabled is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle6_6.Top = triangle6_1.Top
            triangle6_6.Left = triangle6_1.Left

        End If
        ' A placement that passed every neighbour and overlap check raises compteurtriangle by one
        ' and shows it in compteur, so 4 becomes 5. Rollback paths never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub
End Class
