' Handles the mouse-up of the piece triangle9_5 on Panel1: it tries to snap the dropped piece
' against a piece already placed, tests each touching edge, and on success opens a calculseul form
' with one arithmetic row per contact. Three attempts run in order, with the anchor on the piece's
' left (trg1), on its right (trg2) or under it (trg3), and a later attempt runs only when earlier
' ones found no anchor. Each attempt snaps and disables the piece, then scans for its other
' neighbours and for a piece already at the same spot. Edge tests go through couleur_triangle and
' chiffrage and the shared fields couleur1, couleur, chiffre, chiffreg, chiffred and chiffreh, so
' each call follows the assignment of its key string. Any rejection puts the piece back at
' triangle9_2's position and leaves the handler.
Partial Public Class seul
    Private Sub triangle9_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle9_5.MouseUpEvent
        ' Button 2 (right) swaps this piece for triangle9_6. The rest of the handler does not run on
        ' triangle9_5.
        If e.button = 2 Then
            triangle9_5.Visible = False
            triangle9_6.Visible = True
            ' BringToFront puts triangle9_6 at the top of Panel1's z-order so it is not drawn
            ' behind other controls.
            triangle9_6.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown; any button other than 1 or 2 still runs the
        ' snapping code below with _mouseDown left as it was.
        If e.button = 1 Then _mouseDown = False

        ' All nine flags restart at 0 on every drop. trgN marks that attempt N snapped the piece
        ' to an anchor, and trdN and trhN mark the second and third contacts found for that
        ' attempt. Which branches run and which calculseul rows are filled depend only on these
        ' flags, so no value may carry over from an earlier drop.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The piece's own edge values. chiffre1g, chiffre1d and chiffre1b are the numbers set
        ' beside a neighbour's value in the calculseul rows, here 9, 5 and 4.
        chiffre1g = 9
        chiffre1d = 5
        chiffre1b = 4

        ' First attempt: look for a placed anchor that the piece was dropped against on its right
        ' side. b takes only 2, 4 and 6, so every name tried ends in an even number and
        ' triangle9_5 never matches itself. Each name is looked up with a full pass over
        ' Panel1.Controls.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2

                ' With a = 12 and b = 4 the name is "triangle12_4"; a name with no matching
                ' control is never found by the inner loop and costs only the scan.
                triangle = "triangle" + CStr(a) + "_" + CStr(b) 'on selectionne un triangle
                For Each ctrl In Panel1.Controls


                    If ctrl.Name = triangle Then

                        ' Enabled = False marks a piece as placed, so only placed pieces can serve
                        ' as anchors. The Top limit keeps out pieces at the socle1 level: with
                        ' socle1.Top at 400 and triangle1_1.Height at 50, an anchor needs a Top
                        ' below 350.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) skips the eight letters of "triangle" and keeps
                            ' the suffix, so "triangle12_4" gives couleur1 = "coul12_4d". couleur1
                            ' is assigned before each couleur_triangle call and couleur is tested
                            ' only after it, so the two steps must stay in this order.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' Snap window: the drop counts when the piece's Top is within 10 of
                            ' the anchor's Top and its Left within 10 of anchor.Left + 30.
                            ' Example: an anchor at Left 100, Top 200 and a drop at Left 138, Top
                            ' 205 give 138 - 130 = 8 and 205 - 200 = 5, both inside the window, so
                            ' the piece snaps to Left 130, Top 200.
                            If triangle9_5.Top - ctrl.Top <= 10 And triangle9_5.Top - ctrl.Top >= -10 And triangle9_5.Left - (ctrl.Left + 30) <= 10 And triangle9_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' For the anchor's "d" key the contact is accepted only when
                                ' couleur is 3 or 4. Any other value sends the piece home at once,
                                ' even if an anchor later in the scan would have fitted.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    ' chiffrage is called after chiffre is set to the same key,
                                    ' and its result is read from chiffred. It is copied into
                                    ' chiffre2d at once because later chiffrage calls reuse the
                                    ' shared fields.
                                    chiffre2d = chiffred
                                    ' Snapping copies the anchor's coordinates exactly, and the
                                    ' later neighbour scans depend on that because they compare
                                    ' with equality, not with a window.
                                    triangle9_5.Top = ctrl.Top
                                    triangle9_5.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, so the overlap check
                                    ' and later drops of other pieces can treat it as an anchor.
                                    ' The rejection paths after this point set Enabled back to
                                    ' True.
                                    triangle9_5.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A rejected first contact puts the piece at triangle9_2's Top
                                    ' and Left and ends the handler, so no later attempt, form or
                                    ' counter update runs.
                                    triangle9_5.Top = triangle9_2.Top
                                    triangle9_5.Left = triangle9_2.Left
                                    Exit Sub

                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second contact for attempt 1: a placed piece exactly 30 to the right of the snapped
        ' piece at the same Top. Example: the piece snapped to Left 130, Top 200 matches a placed
        ' piece at Left 160, Top 200.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then


                                ' The neighbour is keyed with the suffix "g", built from its own
                                ' name in the same way as the anchor's key.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle9_5.Left + 30 = ctrl2.Left And triangle9_5.Top = ctrl2.Top Then
                                    ' For a "g" key the allowed values are 1 or 4. The value goes
                                    ' to chiffre3g and trd1 is set, which later fills the second
                                    ' row of calculseul.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A mismatch on a later contact undoes the placement: the
                                        ' piece goes home and is enabled again, because it was
                                        ' disabled when it snapped.
                                        triangle9_5.Top = triangle9_2.Top
                                        triangle9_5.Left = triangle9_2.Left
                                        triangle9_5.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third contact for attempt 1: a placed piece directly below, keyed with "h" and accepted
        ' for couleur 2 or 4. Its value goes to chiffre4h and sets trh1.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                ' Example: a piece snapped to Top 200, Left 130 matches a placed
                                ' piece at Top 253, Left 130, that is 53 lower at the same Left.
                                If triangle9_5.Top + 53 = ctrl3.Top And triangle9_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle9_5.Top = triangle9_2.Top
                                        triangle9_5.Left = triangle9_2.Left
                                        triangle9_5.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over names with odd suffixes 1, 3 and 5, skipping triangle9_5 by name. A
        ' placed piece at exactly the same Top and Left means the spot is taken, so the piece goes
        ' home and the handler ends before any form opens. It runs even when trg1 stayed 0, using
        ' the position where the piece was dropped.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle9_5.Top = ctrl4.Top And triangle9_5.Left = ctrl4.Left And ctrl4.Name <> "triangle9_5" Then

                                triangle9_5.Enabled = True

                                triangle9_5.Top = triangle9_2.Top
                                triangle9_5.Left = triangle9_2.Left
                                triangle9_5.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The form is built only after every check above has passed. Timer2 is started and
        ' valide.Text is set to "1" at the same time the form is opened.
        If trg1 = 1 Then
            ' calculseul is a local variable here, so each accepted drop creates and shows its own
            ' new instance.
            Dim calculseul As New calculseul
            calculseul.Show()
            Timer2.Enabled = True
            valide.Text = "1"


            ' Row 1 pairs the anchor's value chiffre2d with the piece's chiffre1g. operation 1 to
            ' 4 gives the signs "+", "-", "x" and ":". With any other operation value the row's
            ' numbers and sign are left untouched.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' For "-" the larger value goes first so the difference is not negative.
                    ' Example: chiffre2d = 3 and chiffre1g = 9 fail 3 > 9, so the row reads 9 - 3.
                    ' Equal values take the Else branch, which gives the same row either way.
                    If chiffre2d > chiffre1g Then
                        calculseul.chiffre1.Text = chiffre2d
                        calculseul.chiffre2.Text = chiffre1g
                    Else
                        calculseul.chiffre1.Text = chiffre1g
                        calculseul.chiffre2.Text = chiffre2d
                    End If
                    calculseul.signe1.Text = "-"

                Else

                    If operation = 3 Then
                        ' Randomize reseeds the generator before every draw. Rnd returns a value
                        ' in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1 or 2. The
                        ' draw only decides which factor is shown first.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre1.Text = chiffre2d
                            calculseul.chiffre2.Text = chiffre1g
                        Else
                            calculseul.chiffre1.Text = chiffre1g
                            calculseul.chiffre2.Text = chiffre2d
                        End If
                        calculseul.signe1.Text = "x"

                    Else
                        If operation = 4 Then

                            ' Division follows the same larger-first rule as subtraction, so the
                            ' dividend is never the smaller of the two values.
                            If chiffre2d > chiffre1g Then
                                calculseul.chiffre1.Text = chiffre2d
                                calculseul.chiffre2.Text = chiffre1g
                            Else
                                calculseul.chiffre1.Text = chiffre1g
                                calculseul.chiffre2.Text = chiffre2d
                            End If
                            calculseul.signe1.Text = ":"

                        End If
                    End If
                End If
            End If
            ' Row 2 is filled only when the right-hand contact was found, pairing chiffre3g with
            ' chiffre1d under the same sign and ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"

                Else
                    If operation = 2 Then
                        ' Example: chiffre3g = 7 and chiffre1d = 5 pass 7 > 5, so the row reads 7
                        ' - 5.
                        If chiffre3g > chiffre1d Then
                            calculseul.chiffre3.Text = chiffre3g
                            calculseul.chiffre4.Text = chiffre1d

                        Else
                            calculseul.chiffre3.Text = chiffre1d
                            calculseul.chiffre4.Text = chiffre3g

                        End If
                        calculseul.signe2.Text = "-"

                    Else


                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul.chiffre3.Text = chiffre3g
                                calculseul.chiffre4.Text = chiffre1d
                            Else
                                calculseul.chiffre3.Text = chiffre1d
                                calculseul.chiffre4.Text = chiffre3g
                            End If

                            calculseul.signe2.Text = "x"

                        Else
                            If operation = 4 Then


                                If chiffre3g > chiffre1d Then
                                    calculseul.chiffre3.Text = chiffre3g
                                    calculseul.chiffre4.Text = chiffre1d

                                Else
                                    calculseul.chiffre3.Text = chiffre1d
                                    calculseul.chiffre4.Text = chiffre3g

                                End If

                                calculseul.signe2.Text = ":"

                            End If

                        End If
                    End If
                End If
            End If
            ' Row 3 uses the piece below, pairing chiffre4h with chiffre1b under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4h
                    calculseul.chiffre6.Text = chiffre1b
                    calculseul.signe3.Text = "+"

                Else
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b

                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h

                        End If
                        calculseul.signe3.Text = "-"

                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul.chiffre5.Text = chiffre4h
                                calculseul.chiffre6.Text = chiffre1b
                            Else
                                calculseul.chiffre5.Text = chiffre1b
                                calculseul.chiffre6.Text = chiffre4h
                            End If

                            calculseul.signe3.Text = "x"

                        Else

                            If operation = 4 Then


                                If chiffre4h > chiffre1b Then
                                    calculseul.chiffre5.Text = chiffre4h
                                    calculseul.chiffre6.Text = chiffre1b

                                Else
                                    calculseul.chiffre5.Text = chiffre1b
                                    calculseul.chiffre6.Text = chiffre4h

                                End If

                                calculseul.signe3.Text = ":"

                            End If
                        End If
                    End If
                End If
            End If

            ' A row with no contact shows "/" in both number boxes and in its result box, and the
            ' result box is disabled so it takes no input.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False


            End If


            If trh1 = 0 Then

                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False

            End If
            ' When only row 1 is in use, the total box is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then

                calculseul.total.Text = "/"
                calculseul.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each row in use gets nombrechiffre followed by " x" in
            ' its pair of m labels. Row 1 always gets the prefix, and rows 2 and 3 get it only
            ' when their flag is set.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"


                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then

                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"

                End If
            End If
        End If
        ' Second attempt, run only when no anchor was found on the piece's left: the anchor must
        ' be on its right. It mirrors attempt 1 with the edges swapped, keying the anchor with "g"
        ' and the side neighbour with "d", and records its results in trg2, trd2 and trh2.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b) 'on selectionne un triangle
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The window is centred on anchor.Left - 30. Example: an anchor at
                                ' Left 160, Top 200 and a drop at Left 125, Top 196 give 125 - 130
                                ' = -5 and 196 - 200 = -4, so the piece snaps to Left 130, Top
                                ' 200.
                                If triangle9_5.Top - ctrl.Top <= 10 And triangle9_5.Top - ctrl.Top >= -10 And triangle9_5.Left - (ctrl.Left - 30) <= 10 And triangle9_5.Left - (ctrl.Left - 30) >= -10 Then


                                    ' For the anchor's "g" key the contact is accepted for couleur
                                    ' 1 or 4, and the value is kept in chiffre2g for row 1.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle9_5.Top = ctrl.Top
                                        triangle9_5.Left = ctrl.Left - 30
                                        triangle9_5.Enabled = False
                                        trg2 = 1
                                        ' gauche = 1 records that this attempt snapped. It is set
                                        ' only on this path and is not reset by this handler.
                                        gauche = 1
                                    Else
                                        triangle9_5.Top = triangle9_2.Top
                                        triangle9_5.Left = triangle9_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side contact for attempt 2: a placed piece exactly 30 to the left at the same Top,
            ' keyed with "d" and accepted for couleur 3 or 4. Its value goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle9_5.Left - 30 = ctrl2.Left And triangle9_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle9_5.Top = triangle9_2.Top
                                            triangle9_5.Left = triangle9_2.Left
                                            triangle9_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Contact below for attempt 2, with the same key and values as in attempt 1; it sets
            ' chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle9_5.Top + 53 = ctrl3.Top And triangle9_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle9_5.Top = triangle9_2.Top
                                            triangle9_5.Left = triangle9_2.Left
                                            triangle9_5.Enabled = True
                                            Exit Sub

                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check as in attempt 1. It runs whether or not trg2 was set.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle9_5.Top = ctrl4.Top And triangle9_5.Left = ctrl4.Left And ctrl4.Name <> "triangle9_5" Then
                                    triangle9_5.Enabled = True
                                    triangle9_5.Top = triangle9_2.Top
                                    triangle9_5.Left = triangle9_2.Left
                                    triangle9_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for attempt 2. Row 1 pairs the anchor's chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"

                Else
                    If operation = 2 Then
                        ' Larger-first ordering as before, now on chiffre2g and chiffre1d.
                        ' Example: 6 and 5 give 6 - 5.
                        If chiffre2g > chiffre1d Then
                            calculseul.chiffre1.Text = chiffre2g
                            calculseul.chiffre2.Text = chiffre1d
                        Else
                            calculseul.chiffre1.Text = chiffre1d
                            calculseul.chiffre2.Text = chiffre2g
                        End If
                        calculseul.signe1.Text = "-"

                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul.chiffre1.Text = chiffre2g
                                calculseul.chiffre2.Text = chiffre1d
                            Else
                                calculseul.chiffre1.Text = chiffre1d
                                calculseul.chiffre2.Text = chiffre2g
                            End If
                            calculseul.signe1.Text = "x"

                        Else


                            If operation = 4 Then


                                If chiffre2g > chiffre1d Then
                                    calculseul.chiffre1.Text = chiffre2g
                                    calculseul.chiffre2.Text = chiffre1d
                                Else
                                    calculseul.chiffre1.Text = chiffre1d
                                    calculseul.chiffre2.Text = chiffre2g
                                End If
                                calculseul.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                ' Row 2 here uses the left-hand neighbour's chiffre3d against the piece's
                ' chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"

                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul.chiffre3.Text = chiffre3d
                                calculseul.chiffre4.Text = chiffre1g

                            Else
                                calculseul.chiffre3.Text = chiffre1g
                                calculseul.chiffre4.Text = chiffre3d

                            End If
                            calculseul.signe2.Text = "-"

                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul.chiffre3.Text = chiffre3d
                                    calculseul.chiffre4.Text = chiffre1g
                                Else
                                    calculseul.chiffre3.Text = chiffre1g
                                    calculseul.chiffre4.Text = chiffre3d
                                End If
                                calculseul.signe2.Text = "x"

                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculseul.chiffre3.Text = chiffre3d
                                        calculseul.chiffre4.Text = chiffre1g

                                    Else
                                        calculseul.chiffre3.Text = chiffre1g
                                        calculseul.chiffre4.Text = chiffre3d

                                    End If
                                    calculseul.signe2.Text = ":"

                                End If

                            End If
                        End If
                    End If
                End If

                ' Row 3 is built the same way as in attempt 1, from chiffre4h and chiffre1b, but
                ' under the flag trh2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"

                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calculseul.chiffre5.Text = chiffre4h
                                calculseul.chiffre6.Text = chiffre1b
                            Else
                                calculseul.chiffre5.Text = chiffre1b
                                calculseul.chiffre6.Text = chiffre4h
                            End If
                            calculseul.signe3.Text = "-"

                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul.chiffre5.Text = chiffre4h
                                    calculseul.chiffre6.Text = chiffre1b
                                Else
                                    calculseul.chiffre5.Text = chiffre1b
                                    calculseul.chiffre6.Text = chiffre4h
                                End If
                                calculseul.signe3.Text = "x"

                            Else


                                If operation = 4 Then

                                    If chiffre4h > chiffre1b Then
                                        calculseul.chiffre5.Text = chiffre4h
                                        calculseul.chiffre6.Text = chiffre1b

                                    Else
                                        calculseul.chiffre5.Text = chiffre1b
                                        calculseul.chiffre6.Text = chiffre4h

                                    End If
                                    calculseul.signe3.Text = ":"

                                End If

                            End If
                        End If
                    End If
                End If

                ' Rows without a contact in attempt 2 are blanked with "/" and their result boxes
                ' disabled, in the same way as in attempt 1.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False


                End If


                If trh2 = 0 Then

                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then

                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False

                End If

                ' The multiplier labels follow the same rule as in attempt 1, using trd2 and trh2.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"


                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then

                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"

                    End If
                End If

            End If

        End If

        ' Third attempt, run only when neither side attempt found an anchor: the anchor lies under
        ' the piece. The anchor is keyed with "h" and accepted for couleur 2 or 4, and the piece
        ' snaps to 53 above it.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b) 'on selectionne un triangle
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The window is centred on anchor.Top - 53 and on anchor.Left.
                                ' Example: an anchor at Top 300, Left 130 and a drop at Top 250,
                                ' Left 134 give 250 - 300 + 53 = 3 and 134 - 130 = 4, so the piece
                                ' snaps to Top 247, Left 130.
                                If triangle9_5.Top - ctrl.Top + 53 <= 10 And triangle9_5.Top - ctrl.Top + 53 >= -10 And triangle9_5.Left - (ctrl.Left) <= 10 And triangle9_5.Left - (ctrl.Left) >= -10 Then


                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle9_5.Top = ctrl.Top - 53
                                        triangle9_5.Left = ctrl.Left
                                        triangle9_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle9_5.Top = triangle9_2.Top
                                        triangle9_5.Left = triangle9_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side contact for attempt 3: a placed piece 30 to the left at the same Top, keyed
            ' with "d" and accepted for couleur 3 or 4. Its value goes to chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle9_5.Left - 30 = ctrl2.Left And triangle9_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle9_5.Top = triangle9_2.Top
                                            triangle9_5.Left = triangle9_2.Left
                                            triangle9_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A placed piece 30 to the right at the same Top, keyed with "g" and accepted for
            ' couleur 1 or 4. Its value goes to chiffre3g, and trd3 is set on this path as well.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle9_5.Left + 30 = ctrl3.Left And triangle9_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle9_5.Top = triangle9_2.Top
                                            triangle9_5.Left = triangle9_2.Left
                                            triangle9_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check as in the other attempts, on the position after any snap.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle9_5.Top = ctrl4.Top And triangle9_5.Left = ctrl4.Left And ctrl4.Name <> "triangle9_5" Then

                                    triangle9_5.Enabled = True
                                    triangle9_5.Top = triangle9_2.Top
                                    triangle9_5.Left = triangle9_2.Left
                                    triangle9_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for attempt 3. Row 1 pairs the anchor's chiffre2h with the piece's chiffre1b,
            ' row 2 depends on trd3 and uses chiffre3d with chiffre1g, and row 3 depends on trh3.
            If trg3 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2h
                    calculseul.chiffre2.Text = chiffre1b
                    calculseul.signe1.Text = "+"

                Else
                    If operation = 2 Then
                        ' Example: chiffre2h = 2 and chiffre1b = 4 fail 2 > 4, so the row reads 4
                        ' - 2.
                        If chiffre2h > chiffre1b Then
                            calculseul.chiffre1.Text = chiffre2h
                            calculseul.chiffre2.Text = chiffre1b

                        Else
                            calculseul.chiffre1.Text = chiffre1b
                            calculseul.chiffre2.Text = chiffre2h

                        End If
                        calculseul.signe1.Text = "-"

                    Else

                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul.chiffre1.Text = chiffre2h
                                calculseul.chiffre2.Text = chiffre1b
                            Else
                                calculseul.chiffre1.Text = chiffre1b
                                calculseul.chiffre2.Text = chiffre2h
                            End If

                            calculseul.signe1.Text = "x"

                        Else

                            If operation = 4 Then


                                If chiffre2h > chiffre1b Then
                                    calculseul.chiffre1.Text = chiffre2h
                                    calculseul.chiffre2.Text = chiffre1b

                                Else
                                    calculseul.chiffre1.Text = chiffre1b
                                    calculseul.chiffre2.Text = chiffre2h

                                End If
                                calculseul.signe1.Text = ":"

                            End If
                        End If
                    End If
                End If

                ' Row 2 of attempt 3 uses the same pairing as row 2 of attempt 2.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"

                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul.chiffre3.Text = chiffre3d
                                calculseul.chiffre4.Text = chiffre1g

                            Else
                                calculseul.chiffre3.Text = chiffre1g
                                calculseul.chiffre4.Text = chiffre3d

                            End If
                            calculseul.signe2.Text = "-"

                        Else

                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul.chiffre3.Text = chiffre3d
                                    calculseul.chiffre4.Text = chiffre1g
                                Else
                                    calculseul.chiffre3.Text = chiffre1g
                                    calculseul.chiffre4.Text = chiffre3d
                                End If
                                calculseul.signe2.Text = "x"

                            Else
                                If operation = 4 Then

                                    If chiffre3d > chiffre1g Then
                                        calculseul.chiffre3.Text = chiffre3d
                                        calculseul.chiffre4.Text = chiffre1g

                                    Else
                                        calculseul.chiffre3.Text = chiffre1g
                                        calculseul.chiffre4.Text = chiffre3d

                                    End If
                                    calculseul.signe2.Text = ":"

                                End If

                            End If
                        End If
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"

                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calculseul.chiffre5.Text = chiffre4h
                                calculseul.chiffre6.Text = chiffre1b

                            Else
                                calculseul.chiffre5.Text = chiffre1b
                                calculseul.chiffre6.Text = chiffre4h

                            End If
                            calculseul.signe3.Text = "-"

                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul.chiffre5.Text = chiffre4h
                                    calculseul.chiffre6.Text = chiffre1b
                                Else
                                    calculseul.chiffre5.Text = chiffre1b
                                    calculseul.chiffre6.Text = chiffre4h
                                End If
                                calculseul.signe3.Text = "x"

                            Else

                                If operation = 4 Then


                                    If chiffre4h > chiffre1b Then
                                        calculseul.chiffre5.Text = chiffre4h
                                        calculseul.chiffre6.Text = chiffre1b

                                    Else
                                        calculseul.chiffre5.Text = chiffre1b
                                        calculseul.chiffre6.Text = chiffre4h

                                    End If
                                    calculseul.signe3.Text = ":"

                                End If
                            End If
                        End If
                    End If
                End If

                ' Unused rows of attempt 3 are blanked with "/" and disabled, and the total is
                ' blanked when both rows 2 and 3 are unused.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False


                End If


                If trh3 = 0 Then

                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then

                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False

                End If

                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"


                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then

                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"

                    End If
                End If


            End If
        End If

        ' compteurtriangle counts accepted drops and is shown in compteur. Only drops that snapped
        ' and passed every check get here, because each rejection leaves the handler earlier.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' A drop near no anchor ends here: the piece returns to triangle9_2's spot and stays
        ' enabled, since no snap disabled it, and no form opens and nothing is counted.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle9_5.Top = triangle9_2.Top
            triangle9_5.Left = triangle9_2.Left
        End If

    End Sub

End Class
