' Handles the release of the mouse over the draggable piece triangle19_4 on jeua3. A right-button
' release swaps it for triangle19_5. Any other release tries to snap it next to a piece already
' placed in Panel1. Three placements are tried in order: to the right of a placed piece, then to
' its left, then below it, and each later try runs only if the earlier ones did not snap. A snap
' needs couleur_triangle to report an accepted colour for the touching side, then chiffrage
' supplies that side's digit, and the other sides are checked against their placed neighbours the
' same way. A mismatch or overlap sends the piece back to triangle19_1's position; a clean snap
' opens a calculseul form with one sum per touching side, built from the shared operation,
' chiffremultiple and nombrechiffre fields, and adds one to the placed-piece counter.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per button release. couleur1 and chiffre are set just before couleur_triangle and
    ''' chiffrage are called, and couleur, chiffred, chiffreg and chiffreb are read just after, so
    ''' these values pass through shared fields. Each assignment must stay directly before its call,
    ''' and each result must be copied before the next call.
    ''' </summary>
    Private Sub triangle19_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle19_4.MouseUpEvent
        ' Button value 2 is the right button in the ActiveX mouse convention. The piece is hidden,
        ' triangle19_5 is shown on top in its place, and no snapping is tried.
        If e.button = 2 Then
            triangle19_4.Visible = False
            triangle19_5.Visible = True
            triangle19_5.BringToFront()
            Exit Sub
        End If
        ' Button value 1 is the left button and ends the drag flag. The snapping below still runs
        ' for any button value other than 2.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Each flag group records which sides touched an accepted placed piece during this
        ' release, one group per try. They must start at 0 because later tries, the form filling
        ' and the counter all test them.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Digits on this piece's own three sides. Each is paired with the digit of the facing
        ' neighbour side when the sums are built, for example chiffre1g with chiffre2d after a
        ' right-side snap.
        chiffre1g = 2
        chiffre1d = 9
        chiffre1h = 2
        ' First try: look for a placed piece that this one can sit directly to the right of. Only
        ' names with suffix _1, _3 or _5 are searched as neighbours; names with suffix _2, _4 or
        ' _6 are handled only by the overlap check further down.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' For example, a = 7 and b = 3 give "triangle7_3". Across 61 values of a and three
                ' of b, 183 names are tried.
                triangle = "triangle" & a & "_" & b

                ' Each name is found by a full pass over Panel1.Controls, so the scan cost grows
                ' with the number of names times the number of controls on the panel.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only a disabled piece counts as placed. The drop must also be higher
                        ' than socle1's top by at least triangle1_1's height; drops lower than
                        ' that never snap in this try and fall through to the next tries.
                        If ctrl.Enabled = False And triangle19_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle7_3" gives "coul7_3d". That key is passed to
                            ' couleur_triangle through couleur1.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur is read right after this call, so the call must leave in it
                            ' the colour for the key in couleur1.
                            couleur_triangle()


                            ' Accepts a drop within ±10 pixels on both axes of the spot 30 pixels
                            ' right of the neighbour. Example: neighbour at Left 200, Top 100 and
                            ' drop at Left 236, Top 95 give 236 - 230 = 6 and 95 - 100 = -5, both
                            ' inside the window, so the piece snaps.
                            If triangle19_4.Top - ctrl.Top <= 10 And triangle19_4.Top - ctrl.Top >= -10 And triangle19_4.Left - (ctrl.Left + 30) <= 10 And
                                 triangle19_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' This side accepts colours 3 and 4; colour 4 is accepted on every
                                ' side in all three tries. Any other colour sends the piece home
                                ' and ends the whole handler with no form and no count.
                                If couleur = 3 Or couleur = 4 Then
                                    ' Uses the same key as couleur1. chiffrage leaves the digit in
                                    ' chiffred, which is copied at once because the next chiffrage
                                    ' call overwrites it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snaps exactly onto the grid spot, so the exact-equality
                                    ' tests that follow (Left + 30, Top - 53, the overlap check)
                                    ' can match other placed pieces.
                                    triangle19_4.Top = ctrl.Top
                                    triangle19_4.Left = ctrl.Left + 30


                                    ' Disabling marks this piece as placed, the same state the
                                    ' scans test on other pieces. The scan keeps going after a
                                    ' snap, so a second neighbour within range moves it again and
                                    ' the last match wins.
                                    triangle19_4.Enabled = False
                                    trg1 = 1

                                Else

                                    ' Mismatch on first contact: the piece goes back to
                                    ' triangle19_1's spot. The handler exits before the form and
                                    ' the counter are reached.
                                    triangle19_4.Top = triangle19_1.Top
                                    triangle19_4.Left = triangle19_1.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' After a right-side snap, look for a placed piece exactly 30 pixels further right at the
        ' same Top. Exact equality works because both positions are on the snapped grid.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The far neighbour's side with suffix g faces this piece's side
                                ' whose digit is chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()


                                If triangle19_4.Left + 30 = ctrl2.Left And triangle19_4.Top = ctrl2.Top Then

                                    ' This side accepts colours 2 and 4. A mismatch undoes the
                                    ' snap: home position, Enabled back to True so the piece can
                                    ' be dragged again, and the handler ends without a form.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is paired with chiffre1d in the second sum.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle19_4.Top = triangle19_1.Top
                                        triangle19_4.Left = triangle19_1.Left
                                        triangle19_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        ' Check for a placed piece directly above: 53 pixels higher at the same Left. Its side
        ' with suffix b must be colour 1 or 4, and its digit goes into chiffre4b for the third sum
        ' with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()
                                ' Example: this piece snapped at Top 153 matches a placed piece at
                                ' Top 100 only if both have the same Left.
                                If triangle19_4.Top - 53 = ctrl3.Top And triangle19_4.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        ' Same undo as a side mismatch: the earlier snap and any
                                        ' earlier matched sides are dropped together.
                                        triangle19_4.Top = triangle19_1.Top
                                        triangle19_4.Left = triangle19_1.Left
                                        triangle19_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        ' Overlap check: a placed piece with suffix _2, _4 or _6 at exactly this spot blocks the
        ' drop. This runs even when the first try did not snap, so a drop exactly onto such a
        ' piece ends the handler before the other two tries.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle19_4 is in the list of scanned names, and after a snap it is
                            ' disabled at this very spot, so its own name must be excluded or it
                            ' would always match itself.
                            If triangle19_4.Top = ctrl4.Top And triangle19_4.Left = ctrl4.Left And ctrl4.Name <> "triangle19_4" Then
                                ' Clears the placed state that the snap set, so the piece can be
                                ' dragged again.
                                triangle19_4.Enabled = True
                                triangle19_4.Top = triangle19_1.Top
                                triangle19_4.Left = triangle19_1.Left
                                triangle19_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A snap happened: open a calculseul form and fill one group per touching side: chiffre1,
        ' chiffre2 and signe1 for the first contact, chiffre3, chiffre4 and signe2 for the second,
        ' and chiffre5, chiffre6 and signe3 for the third.
        If trg1 = 1 Then
            ' A new calculseul is created and shown on every successful drop. The handler keeps no
            ' reference to it after the sub ends.
            Dim calcul As New calculseul
            calcul.Show()

            ' operation picks the written sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives
            ' ":". Any other value leaves the first group's digits and sign as the form sets them.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' For "-" and ":", the digit that compares greater goes first. Example:
                    ' chiffre2d = 9 and chiffre1g = 2 show 9 then 2. Equal digits take the Else
                    ' branch, which shows the same text.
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
                        ' Randomize reseeds from the system timer. Rnd is in [0, 1), so 2 * Rnd()
                        ' + 1 is in [1, 3), and Int gives 1 or 2 with even odds. That picks which
                        ' factor is written first.
                        Randomize()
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
                            calcul.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' The second group is filled only when the far right neighbour matched. It pairs
            ' chiffre3g with chiffre1d by the same rules as the first group.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        ' As in the first group, ties take the Else branch.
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
            'FIN 1ER rang

            If trh1 = 1 Then
                ' The third group is filled only when the piece above matched. It pairs chiffre4b
                ' with chiffre1h.
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul.chiffre5.Text = chiffre4b
                                calcul.chiffre6.Text = chiffre1h
                            Else
                                calcul.chiffre5.Text = chiffre1h
                                calcul.chiffre6.Text = chiffre4b
                            End If
                            calcul.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    calcul.chiffre5.Text = chiffre4b
                                    calcul.chiffre6.Text = chiffre1h
                                Else
                                    calcul.chiffre5.Text = chiffre1h
                                    calcul.chiffre6.Text = chiffre4b
                                End If
                                calcul.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            'FIN rang 2
            If trd1 = 0 Then
                ' Groups for sides that did not touch show "/" and their result boxes are
                ' disabled, so only matched sums can be answered.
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
            ' When only the first group is in use, total is shown as "/" and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, m1 and m2 always get nombrechiffre followed by " x". m3
            ' and m4 get it only if the second group matched, and m5 and m6 only if the third did.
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

        ' Second try, run only when the first did not snap: look for a placed piece that this one
        ' can sit directly to the left of, reading that neighbour's side with suffix g.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle19_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()


                                ' The target spot is 30 pixels left of the neighbour, with the
                                ' same ±10 window. Example: neighbour at Left 200 and drop at Left
                                ' 165 give 165 - 170 = -5, inside the window.
                                If triangle19_4.Top - ctrl.Top <= 10 And triangle19_4.Top - ctrl.Top >= -10 And triangle19_4.Left - (ctrl.Left - 30) <= 10 And
                                triangle19_4.Left - (ctrl.Left - 30) >= -10 Then

                                    ' This side accepts colours 2 or 4. The digit goes into
                                    ' chiffre2g, which is later paired with chiffre1d.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle19_4.Top = ctrl.Top
                                        ' Snaps exactly onto the grid so the exact checks on the
                                        ' far left and above can match.
                                        triangle19_4.Left = ctrl.Left - 30


                                        triangle19_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read anywhere
                                        ' in this handler.
                                        gauche = 1

                                    Else

                                        ' Mismatch on first contact in this try: home position,
                                        ' handler ends. The third try is never reached.
                                        triangle19_4.Top = triangle19_1.Top
                                        triangle19_4.Left = triangle19_1.Left


                                        Exit Sub


                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' After a left-side snap, look for a placed piece exactly 30 pixels further left. Its
            ' side with suffix d must be colour 3 or 4, and its digit is paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    ' Example: this piece snapped at Left 170 matches a placed
                                    ' piece at Left 140 on the same Top.
                                    If triangle19_4.Left - 30 = ctrl2.Left And triangle19_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle19_4.Top = triangle19_1.Top
                                            triangle19_4.Left = triangle19_1.Left
                                            triangle19_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Check above, as in the first try: 53 pixels up at the same Left, side with suffix b,
            ' colours 1 or 4, digit into chiffre4b with flag trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle19_4.Top - 53 = ctrl3.Top And triangle19_4.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle19_4.Top = triangle19_1.Top
                                            triangle19_4.Left = triangle19_1.Left
                                            triangle19_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Same overlap check as in the first try. Here it runs only inside the second try,
            ' after its snap attempt.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle19_4.Top = ctrl4.Top And triangle19_4.Left = ctrl4.Left And ctrl4.Name <> "triangle19_4" Then
                                    triangle19_4.Enabled = True
                                    triangle19_4.Top = triangle19_1.Top
                                    triangle19_4.Left = triangle19_1.Left
                                    triangle19_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the second try: the groups pair chiffre2g with chiffre1d, chiffre3d with
            ' chiffre1g, and chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()

                ' Same operation rules as the first form; only the digit pairs differ.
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
                ' The second group uses the far left neighbour's digit chiffre3d against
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


                'FIN 1ER rang

                If trh2 = 1 Then
                    ' The third group, for the piece above, is the same pair as in the first try's
                    ' form: chiffre4b with chiffre1h.
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calcul.chiffre5.Text = chiffre4b
                                calcul.chiffre6.Text = chiffre1h
                            Else
                                calcul.chiffre5.Text = chiffre1h
                                calcul.chiffre6.Text = chiffre4b
                            End If
                            calcul.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calcul.chiffre5.Text = chiffre4b
                                    calcul.chiffre6.Text = chiffre1h
                                Else
                                    calcul.chiffre5.Text = chiffre1h
                                    calcul.chiffre6.Text = chiffre4b
                                End If
                                calcul.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        calcul.chiffre5.Text = chiffre4b
                                        calcul.chiffre6.Text = chiffre1h
                                    Else
                                        calcul.chiffre5.Text = chiffre1h
                                        calcul.chiffre6.Text = chiffre4b
                                    End If
                                    calcul.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                'FIN rang 2

                If trd2 = 0 Then
                    ' Unused groups are blanked with "/" and their result boxes are disabled,
                    ' exactly as in the first form.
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

                ' The m1 to m6 texts follow the same rule as in the first form, keyed on trd2 and
                ' trh2.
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

        ' Third try, run only when neither side try snapped: the piece sits directly below a
        ' placed piece, reading that piece's side with suffix b. No socle test is needed beyond
        ' the one repeated on the next lines.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle19_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                couleur_triangle()


                                ' The target is 53 pixels below the neighbour at the same Left.
                                ' Example: neighbour Top 100 and drop Top 158 give 158 - 100 - 53
                                ' = 5, inside ±10, so the piece snaps to Top 153.
                                If triangle19_4.Top - ctrl.Top - 53 <= 10 And triangle19_4.Top - ctrl.Top - 53 >= -10 And triangle19_4.Left - ctrl.Left <= 10 And
                               triangle19_4.Left - ctrl.Left >= -10 Then

                                    ' This side accepts colours 1 or 4. The digit goes into
                                    ' chiffre2b, later paired with chiffre1h.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        ' Snaps exactly onto the grid so the side checks that
                                        ' follow can use exact equality.
                                        triangle19_4.Top = ctrl.Top + 53
                                        triangle19_4.Left = ctrl.Left


                                        triangle19_4.Enabled = False
                                        trg3 = 1

                                    Else

                                        triangle19_4.Top = triangle19_1.Top
                                        triangle19_4.Left = triangle19_1.Left


                                        Exit Sub


                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' After a snap below, a placed piece exactly 30 pixels left, with its side with suffix
            ' d in colour 3 or 4, fills chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    ' Example: this piece at Left 200 matches a placed piece at
                                    ' Left 170 with the same Top.
                                    If triangle19_4.Left - 30 = ctrl2.Left And triangle19_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle19_4.Top = triangle19_1.Top
                                            triangle19_4.Left = triangle19_1.Left
                                            triangle19_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A placed piece exactly 30 pixels right, with its side with suffix g in colour 2 or
            ' 4, fills chiffre4g. Here trh3 marks this right-hand contact, not a piece above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle19_4.Left + 30 = ctrl3.Left And triangle19_4.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            ' The rows that follow pair chiffre4g with chiffre1d,
                                            ' so the third group of this form describes a side
                                            ' contact.
                                            trh3 = 1

                                        Else
                                            triangle19_4.Top = triangle19_1.Top
                                            triangle19_4.Left = triangle19_1.Left
                                            triangle19_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If


            ' Same overlap check, run only inside the third try.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle19_4.Top = ctrl4.Top And triangle19_4.Left = ctrl4.Left And ctrl4.Name <> "triangle19_4" Then
                                    triangle19_4.Enabled = True
                                    triangle19_4.Top = triangle19_1.Top
                                    triangle19_4.Left = triangle19_1.Left
                                    triangle19_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the third try: the groups pair chiffre2b with chiffre1h, chiffre3d with
            ' chiffre1g, and chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()

                ' Same operation rules as the other forms, starting from the digit of the piece
                ' above.
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            calcul.chiffre1.Text = chiffre2b
                            calcul.chiffre2.Text = chiffre1h
                        Else
                            calcul.chiffre1.Text = chiffre1h
                            calcul.chiffre2.Text = chiffre2b
                        End If
                        calcul.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul.chiffre1.Text = chiffre2b
                                calcul.chiffre2.Text = chiffre1h
                            Else
                                calcul.chiffre1.Text = chiffre1h
                                calcul.chiffre2.Text = chiffre2b
                            End If
                            calcul.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calcul.chiffre1.Text = chiffre2b
                                    calcul.chiffre2.Text = chiffre1h
                                Else
                                    calcul.chiffre1.Text = chiffre1h
                                    calcul.chiffre2.Text = chiffre2b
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


                'FIN 1ER rang

                If trh3 = 1 Then
                    ' The third group uses the right neighbour's digit chiffre4g against
                    ' chiffre1d.
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calcul.chiffre5.Text = chiffre4g
                                calcul.chiffre6.Text = chiffre1d
                            Else
                                calcul.chiffre5.Text = chiffre1d
                                calcul.chiffre6.Text = chiffre4g
                            End If
                            calcul.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calcul.chiffre5.Text = chiffre4g
                                    calcul.chiffre6.Text = chiffre1d
                                Else
                                    calcul.chiffre5.Text = chiffre1d
                                    calcul.chiffre6.Text = chiffre4g
                                End If
                                calcul.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        calcul.chiffre5.Text = chiffre4g
                                        calcul.chiffre6.Text = chiffre1d
                                    Else
                                        calcul.chiffre5.Text = chiffre1d
                                        calcul.chiffre6.Text = chiffre4g
                                    End If
                                    calcul.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                'FIN rang 2

                If trd3 = 0 Then
                    ' Blanking of unused groups and the total follows the same rules as the first
                    ' form, keyed on trd3 and trh3.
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
        ' No try snapped, so the piece goes home. It is still enabled, because every path that
        ' disabled it also set a trg flag.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle19_4.Top = triangle19_1.Top
            triangle19_4.Left = triangle19_1.Left
        End If
        ' Each successful drop adds one to compteurtriangle and shows it in compteur. Paths that
        ' left through Exit Sub never reach this, so failed drops are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub


End Class
