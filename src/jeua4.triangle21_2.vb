' Handles the release of the draggable piece triangle21_2 on Panel1: a button-2 release swaps it
' for the triangle21_3 variant, and any other release tries to snap it against pieces already
' placed there. Placed pieces are recognised as disabled controls named triangle{n}_{k}. Each
' contact reads a side value of the touched piece through couleur_triangle and chiffrage, which
' share state through the fields couleur1, couleur, chiffre and chiffreg/chiffred/chiffreb. Three
' attachment modes are tried in order: 30 px right of an anchor, 30 px left of it, then 53 px
' under it. Each later mode runs only if no earlier one snapped. After a snap, further neighbours
' are checked and a calculseul window shows one arithmetic exercise per touching pair of edges; a
' rejected side value or an overlap sends the piece back to where triangle21_1 sits.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only e.button is read from the event; every position used below comes from the controls' own
    ''' Top and Left properties, not from event coordinates.
    ''' </summary>
    Private Sub triangle21_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle21_2.MouseUpEvent

        ' Button code 2 hides this variant and shows triangle21_3 in its place. The placement checks
        ' below do not run afterwards.
        If e.button = 2 Then
            triangle21_2.Visible = False
            triangle21_3.Visible = True
            ' BringToFront puts the variant at the top of the panel's z-order, so it draws over
            ' any controls it overlaps.
            triangle21_3.BringToFront()
            Exit Sub

        End If

        ' Only a button-1 release clears the drag flag _mouseDown; other button codes apart from 2
        ' still fall through to the placement checks below.
        If e.button = 1 Then
            _mouseDown = False

        End If
        ' These shared flags are numbered by attachment mode (1, 2 or 3): trg says the piece
        ' snapped in that mode, and trd and trh say a second or third neighbour was matched. They
        ' must be cleared on every release before any scan sets them, because the mode order and
        ' the exercise window depend on them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed side values of this piece, paired with its neighbours' values in the exercises:
        ' chiffre1g faces the piece on its left, chiffre1d the piece on its right and chiffre1h
        ' the piece above it.
        chiffre1g = 2
        chiffre1d = 7
        chiffre1h = 5
        ' First mode: walk every odd-suffix name from triangle1_1 to triangle61_5 and look for a
        ' placed control the piece was dropped just right of. Each name is matched by scanning all
        ' of Panel1.Controls, so names with no control are skipped silently, and triangle21_2
        ' itself, having an even suffix, can never be its own anchor.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Anchors only count while the piece's Top is above socle1.Top minus the
                        ' height of triangle1_1; a piece dropped lower finds no anchor here and,
                        ' if no mode snaps, goes back to triangle21_1's place.
                        If ctrl.Enabled = False And triangle21_2.Top < socle1.Top - triangle1_1.Height - 0 Then

                            ' Mid from character 9 drops the eight-letter prefix "triangle", so
                            ' for triangle14_3 couleur1 becomes "coul14_3d"; the trailing letter
                            ' is the side of the anchor that faces the piece in this mode.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every disabled odd-suffix control before
                            ' the distance test, so couleur, which is read next, tracks the most
                            ' recently examined control.
                            couleur_triangle()

                            ' Snap window: the piece must lie within 10 px, both ways, of the spot
                            ' 30 px right of the anchor. Example: an anchor at Left 100, Top 200
                            ' and a piece dropped at Left 135, Top 195 give 135−130 = 5 and
                            ' 195−200 = −5, both inside, so the piece snaps to Left 130, Top 200.
                            If triangle21_2.Top - ctrl.Top <= 10 And triangle21_2.Top - ctrl.Top >= -10 And triangle21_2.Left - (ctrl.Left + 30) <= 10 And triangle21_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 1 or 4 accepts this contact. Any other value sends
                                ' the piece back to triangle21_1's position and leaves the handler
                                ' before the counter or any exercise window is touched.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = ("coul" & Mid(triangle, 9, 12) & "d")
                                    ' chiffrage receives the same side name through chiffre, and
                                    ' its answer is taken from chiffred as the anchor's number for
                                    ' row 1 of the exercise.
                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' The piece is moved to the exact offset rather than left
                                    ' where it was dropped, so the neighbour scans below can
                                    ' compare positions by strict equality.
                                    triangle21_2.Top = ctrl.Top
                                    triangle21_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is the same test
                                    ' the scans use to find anchors and neighbours. This is why
                                    ' the later failure branches set Enabled back to True when
                                    ' they send the piece home.
                                    triangle21_2.Enabled = False
                                    ' trg1 gates the neighbour checks and the exercise window
                                    ' below. The scan is not left here, so the remaining anchors
                                    ' are still tested against the snapped position.
                                    trg1 = 1
                                Else
                                    ' This failure happens before the piece is disabled, so only
                                    ' its position is restored.
                                    triangle21_2.Top = triangle21_1.Top
                                    triangle21_2.Left = triangle21_1.Left
                                    Exit Sub
                                End If
                            End If

                        End If

                    End If
                Next
            Next

        Next
        ' Second neighbour for the first mode: a placed control whose Left is exactly 30 px more
        ' than the snapped piece's and whose Top matches. Strict equality is used here, not a 10
        ' px window, because the piece now sits at an exact offset from its anchor.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' That neighbour's "g" side is the one looked up, since it faces
                                ' this piece's chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle21_2.Left + 30 = ctrl2.Left And triangle21_2.Top = ctrl2.Top Then
                                    ' Couleur 3 or 4 accepts the contact and keeps the neighbour's
                                    ' number in chiffre3g. Any other value undoes the snap and
                                    ' re-enables the piece so it can be dragged again.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle2, 9, 12) & "g")
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle21_2.Top = triangle21_1.Top
                                        triangle21_2.Left = triangle21_1.Left
                                        triangle21_2.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If

                    Next
                Next

            Next
        End If
        ' Third neighbour for the first mode: a placed control exactly 53 px higher at the same
        ' Left. Its "b" side must have couleur 2 or 4, and its number goes to chiffre4b for
        ' pairing with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61

                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' Example: a piece snapped at Top 253, Left 130 matches a placed
                                ' control at Top 200, Left 130.
                                If triangle21_2.Top - 53 = ctrl3.Top And triangle21_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle3, 9, 12) & "b")
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle21_2.Top = triangle21_1.Top
                                        triangle21_2.Left = triangle21_1.Left
                                        triangle21_2.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If

                    Next
                Next

            Next

        End If

        ' Overlap guard, run whether or not the first mode snapped: if a disabled even-suffix
        ' control already sits at exactly the piece's position, the piece goes home and the
        ' handler stops. Its own name is excluded because, after a snap, triangle21_2 is itself
        ' disabled and even-suffixed and would otherwise match itself.
        For h = 1 To 61

            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle21_2.Top = ctrl4.Top And triangle21_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle21_2" Then

                                triangle21_2.Enabled = True
                                triangle21_2.Top = triangle21_1.Top
                                triangle21_2.Left = triangle21_1.Left
                                triangle21_2.Enabled = True

                                Exit Sub

                            End If
                        End If
                    End If

                Next
            Next

        Next
        ' The window is built only after every neighbour and overlap check has passed, since each
        ' failure above leaves the handler first.
        If trg1 = 1 Then
            ' A new calculseul window is created and shown for each successful placement. Row 1
            ' (chiffre1, signe1, chiffre2) holds the anchor contact, row 2 (chiffre3, signe2,
            ' chiffre4) the trd1 contact and row 3 (chiffre5, signe3, chiffre6) the trh1 contact.
            Dim resultat1 = New calculseul
            resultat1.Show()
            ' operation picks the exercise; value 1 shows an addition with the anchor's number
            ' first.
            If operation = 1 Then
                resultat1.chiffre1.Text = chiffre2d
                resultat1.chiffre2.Text = chiffre1g
                resultat1.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    resultat1.chiffre1.Text = chiffre2d
                    resultat1.chiffre2.Text = chiffre1g
                Else
                    resultat1.chiffre1.Text = chiffre1g
                    resultat1.chiffre2.Text = chiffre2d
                End If

                resultat1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Value 3 shows a multiplication in random order. Rnd returns a value in [0, 1),
                ' so Int(2 * Rnd() + 1) is 1 or 2, and each result picks one of the two orders;
                ' Randomize reseeds from the system timer before each draw.
                Randomize()
                mul = CInt(Int(2 * Rnd() + 1))
                If mul = 1 Then
                    resultat1.chiffre1.Text = chiffre2d
                    resultat1.chiffre2.Text = chiffre1g
                Else
                    resultat1.chiffre1.Text = chiffre1g
                    resultat1.chiffre2.Text = chiffre2d
                End If

                resultat1.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Value 4 shows a division written with ":", with the larger number first, ordered
                ' the same way as the subtraction.
                If chiffre2d > chiffre1g Then
                    resultat1.chiffre1.Text = chiffre2d
                    resultat1.chiffre2.Text = chiffre1g
                Else
                    resultat1.chiffre1.Text = chiffre1g
                    resultat1.chiffre2.Text = chiffre2d
                End If

                resultat1.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's chiffre3g with this piece's chiffre1d under the
            ' same four rules. It is filled only when that neighbour was matched.
            If trd1 = 1 Then
                If operation = 1 Then
                    resultat1.chiffre3.Text = chiffre3g
                    resultat1.chiffre4.Text = chiffre1d
                    resultat1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        resultat1.chiffre3.Text = chiffre3g
                        resultat1.chiffre4.Text = chiffre1d
                    Else
                        resultat1.chiffre3.Text = chiffre1d
                        resultat1.chiffre4.Text = chiffre3g
                    End If

                    resultat1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        resultat1.chiffre3.Text = chiffre3g
                        resultat1.chiffre4.Text = chiffre1d
                    Else
                        resultat1.chiffre3.Text = chiffre1d
                        resultat1.chiffre4.Text = chiffre3g
                    End If

                    resultat1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        resultat1.chiffre3.Text = chiffre3g
                        resultat1.chiffre4.Text = chiffre1d
                    Else
                        resultat1.chiffre3.Text = chiffre1d
                        resultat1.chiffre4.Text = chiffre3g
                    End If
                    resultat1.signe2.Text = ":"
                End If

            End If
            ' Row 3 pairs the upper neighbour's chiffre4b with chiffre1h, again only when trh1 is
            ' set.
            If trh1 = 1 Then
                If operation = 1 Then

                    resultat1.chiffre5.Text = chiffre4b
                    resultat1.chiffre6.Text = chiffre1h
                    resultat1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        resultat1.chiffre5.Text = chiffre4b
                        resultat1.chiffre6.Text = chiffre1h
                    Else
                        resultat1.chiffre5.Text = chiffre1h
                        resultat1.chiffre6.Text = chiffre4b
                    End If

                    resultat1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        resultat1.chiffre5.Text = chiffre4b
                        resultat1.chiffre6.Text = chiffre1h
                    Else
                        resultat1.chiffre5.Text = chiffre1h
                        resultat1.chiffre6.Text = chiffre4b
                    End If

                    resultat1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        resultat1.chiffre5.Text = chiffre4b
                        resultat1.chiffre6.Text = chiffre1h
                    Else
                        resultat1.chiffre5.Text = chiffre1h
                        resultat1.chiffre6.Text = chiffre4b
                    End If
                    resultat1.signe3.Text = ":"
                End If

            End If
            ' A row without a neighbour is shown as "/" and its answer box is disabled, so only
            ' real contacts ask for an answer.
            If trd1 = 0 Then
                resultat1.chiffre3.Text = "/"
                resultat1.chiffre4.Text = "/"
                resultat1.resultat2.Text = "/"
                resultat1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                resultat1.chiffre5.Text = "/"
                resultat1.chiffre6.Text = "/"
                resultat1.resultat3.Text = "/"
                resultat1.resultat3.Enabled = False
            End If
            ' With neither extra neighbour, the total box is also filled with "/" and disabled,
            ' leaving only row 1 active.
            If trd1 = 0 And trh1 = 0 Then
                resultat1.total.Text = "/"
                resultat1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x" as a prefix; rows shown as "/" keep their labels unchanged.
            If chiffremultiple = 1 Then

                resultat1.m1.Text = nombrechiffre & " x"
                resultat1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    resultat1.m3.Text = nombrechiffre & " x"
                    resultat1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    resultat1.m5.Text = nombrechiffre & " x"
                    resultat1.m6.Text = nombrechiffre & " x"

                End If
            End If
        End If
        ' Second mode, tried only when the first did not snap: the piece must land within 10 px of
        ' (anchor Left − 30, anchor Top), just left of the anchor, and the anchor's "g" side must
        ' have couleur 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle21_2.Top < socle1.Top - triangle1_1.Height - 0 Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()


                                ' Example: an anchor at Left 100, Top 200 and a piece at Left 62,
                                ' Top 208 give 62−70 = −8 and 208−200 = 8, so the piece snaps to
                                ' Left 70, Top 200.
                                If triangle21_2.Top - ctrl.Top <= 10 And triangle21_2.Top - ctrl.Top >= -10 And triangle21_2.Left - (ctrl.Left - 30) <= 10 And triangle21_2.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "g")
                                        chiffrage()
                                        ' The anchor's number is kept in chiffre2g for pairing
                                        ' with chiffre1d; gauche is set to 1 but is not read in
                                        ' this handler.
                                        chiffre2g = chiffreg
                                        triangle21_2.Top = ctrl.Top
                                        triangle21_2.Left = ctrl.Left - 30
                                        triangle21_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' As in the first mode, this failure happens before the
                                        ' piece is disabled, so only its position is restored.
                                        triangle21_2.Top = triangle21_1.Top
                                        triangle21_2.Left = triangle21_1.Left

                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If
                    Next
                Next

            Next
            ' The second neighbour in this mode is on the left, at exactly 30 px less in Left and
            ' the same Top. Its "d" side must have couleur 1 or 4, and its number goes to
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle21_2.Left - 30 = ctrl2.Left And triangle21_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle21_2.Top = triangle21_1.Top
                                            triangle21_2.Left = triangle21_1.Left
                                            triangle21_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If

                            End If

                        Next
                    Next

                Next
            End If
            ' The upper neighbour is found exactly as in the first mode, 53 px higher at the same
            ' Left, and fills chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()


                                    If triangle21_2.Top - 53 = ctrl3.Top And triangle21_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle3, 9, 12) & "b")
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            triangle21_2.Top = triangle21_1.Top
                                            triangle21_2.Left = triangle21_1.Left
                                            triangle21_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If

                        Next
                    Next

                Next
            End If

            ' Same overlap guard as before, applied to the position the second mode may have just
            ' given the piece.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle21_2.Top = ctrl4.Top And triangle21_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle21_2" Then
                                    triangle21_2.Enabled = True
                                    triangle21_2.Top = triangle21_1.Top
                                    triangle21_2.Left = triangle21_1.Left
                                    triangle21_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next

            Next
            ' The second-mode window mirrors the first: row 1 pairs the anchor's chiffre2g with
            ' chiffre1d, row 2 the left neighbour's chiffre3d with chiffre1g and row 3 the upper
            ' neighbour's chiffre4b with chiffre1h, with the same ordering rule for each
            ' operation.
            If trg2 = 1 Then
                Dim resultat2 = New calculseul
                resultat2.Show()
                If operation = 1 Then

                    resultat2.chiffre1.Text = chiffre2g
                    resultat2.chiffre2.Text = chiffre1d
                    resultat2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        resultat2.chiffre1.Text = chiffre2g
                        resultat2.chiffre2.Text = chiffre1d
                    Else
                        resultat2.chiffre1.Text = chiffre1d
                        resultat2.chiffre2.Text = chiffre2g
                    End If

                    resultat2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        resultat2.chiffre1.Text = chiffre2g
                        resultat2.chiffre2.Text = chiffre1d
                    Else
                        resultat2.chiffre1.Text = chiffre1d
                        resultat2.chiffre2.Text = chiffre2g
                    End If

                    resultat2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        resultat2.chiffre1.Text = chiffre2g
                        resultat2.chiffre2.Text = chiffre1d
                    Else
                        resultat2.chiffre1.Text = chiffre1d
                        resultat2.chiffre2.Text = chiffre2g
                    End If

                    resultat2.signe1.Text = ":"

                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        resultat2.chiffre3.Text = chiffre3d
                        resultat2.chiffre4.Text = chiffre1g
                        resultat2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultat2.chiffre3.Text = chiffre3d
                            resultat2.chiffre4.Text = chiffre1g
                        Else
                            resultat2.chiffre3.Text = chiffre1g
                            resultat2.chiffre4.Text = chiffre3d
                        End If

                        resultat2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            resultat2.chiffre3.Text = chiffre3d
                            resultat2.chiffre4.Text = chiffre1g
                        Else
                            resultat2.chiffre3.Text = chiffre1g
                            resultat2.chiffre4.Text = chiffre3d
                        End If

                        resultat2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat2.chiffre3.Text = chiffre3d
                            resultat2.chiffre4.Text = chiffre1g
                        Else
                            resultat2.chiffre3.Text = chiffre1g
                            resultat2.chiffre4.Text = chiffre3d
                        End If
                        resultat2.signe2.Text = ":"
                    End If

                End If
                If trh2 = 1 Then
                    If operation = 1 Then

                        resultat2.chiffre5.Text = chiffre4b
                        resultat2.chiffre6.Text = chiffre1h
                        resultat2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            resultat2.chiffre5.Text = chiffre4b
                            resultat2.chiffre6.Text = chiffre1h
                        Else
                            resultat2.chiffre5.Text = chiffre1h
                            resultat2.chiffre6.Text = chiffre4b
                        End If

                        resultat2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            resultat2.chiffre5.Text = chiffre4b
                            resultat2.chiffre6.Text = chiffre1h
                        Else
                            resultat2.chiffre5.Text = chiffre1h
                            resultat2.chiffre6.Text = chiffre4b
                        End If

                        resultat2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            resultat2.chiffre5.Text = chiffre4b
                            resultat2.chiffre6.Text = chiffre1h
                        Else
                            resultat2.chiffre5.Text = chiffre1h
                            resultat2.chiffre6.Text = chiffre4b
                        End If
                        resultat2.signe3.Text = ":"
                    End If

                End If
                ' Missing rows and the total are blanked with "/" under the same rules, driven by
                ' trd2 and trh2.
                If trd2 = 0 Then
                    resultat2.chiffre3.Text = "/"
                    resultat2.chiffre4.Text = "/"
                    resultat2.resultat2.Text = "/"
                    resultat2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    resultat2.chiffre5.Text = "/"
                    resultat2.chiffre6.Text = "/"
                    resultat2.resultat3.Text = "/"
                    resultat2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    resultat2.total.Text = "/"
                    resultat2.total.Enabled = False
                End If
                ' The nombrechiffre prefix goes only on rows that have a neighbour, as in the
                ' first mode.
                If chiffremultiple = 1 Then

                    resultat2.m1.Text = nombrechiffre & " x"
                    resultat2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        resultat2.m3.Text = nombrechiffre & " x"
                        resultat2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        resultat2.m5.Text = nombrechiffre & " x"
                        resultat2.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If

        End If


        ' Third mode, tried only when neither side mode snapped: the piece must land within 10 px
        ' of (anchor Left, anchor Top + 53), under the anchor, and the anchor's "b" side must have
        ' couleur 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle21_2.Top < socle1.Top - triangle1_1.Height - 0 Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()


                                ' Example: an anchor at Top 200, Left 100 and a piece at Top 260,
                                ' Left 95 give 260−200−53 = 7 and 95−100 = −5, so the piece snaps
                                ' to Top 253, Left 100.
                                If triangle21_2.Top - ctrl.Top - 53 <= 10 And triangle21_2.Top - ctrl.Top - 53 >= -10 And triangle21_2.Left - ctrl.Left <= 10 And triangle21_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "b")
                                        chiffrage()

                                        ' chiffre2b holds the anchor's number, which is later
                                        ' paired with this piece's chiffre1h.
                                        chiffre2b = chiffreb


                                        ' Snapping uses Top + 53 and the anchor's Left, the same
                                        ' offsets that the neighbour scans then compare exactly.
                                        triangle21_2.Top = ctrl.Top + 53
                                        triangle21_2.Left = ctrl.Left

                                        triangle21_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle21_2.Top = triangle21_1.Top
                                        triangle21_2.Left = triangle21_1.Left

                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If

                    Next
                Next

            Next
            ' In this mode the two extra neighbours sit beside the piece. The left one, at exactly
            ' 30 px less in Left and the same Top, is read through its "d" side into chiffre3d and
            ' trd3.
            If trg3 = 1 Then
                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle21_2.Left - 30 = ctrl2.Left And triangle21_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle21_2.Top = triangle21_1.Top
                                            triangle21_2.Left = triangle21_1.Left
                                            triangle21_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If

                        Next
                    Next

                Next
            End If
            ' The right one, at exactly 30 px more in Left and the same Top, is read through its
            ' "g" side into chiffre4g and trh3. So in this mode trh3 marks a right-hand neighbour,
            ' not one above.
            If trg3 = 1 Then
                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()


                                    If triangle21_2.Left + 30 = ctrl3.Left And triangle21_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle3, 9, 12) & "g")
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle21_2.Top = triangle21_1.Top
                                            triangle21_2.Left = triangle21_1.Left
                                            triangle21_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next

                Next
            End If
            ' Overlap guard for the position the third mode may have just given the piece.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle21_2.Top = ctrl4.Top And triangle21_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle21_2" Then
                                    triangle21_2.Enabled = True
                                    triangle21_2.Top = triangle21_1.Top
                                    triangle21_2.Left = triangle21_1.Left
                                    triangle21_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next

            Next
            ' Rows for the third mode: the anchor's chiffre2b with chiffre1h, the left neighbour's
            ' chiffre3d with chiffre1g and the right neighbour's chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim resultat3 = New calculseul

                resultat3.Show()

                If operation = 1 Then

                    resultat3.chiffre1.Text = chiffre2b
                    resultat3.chiffre2.Text = chiffre1h
                    resultat3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        resultat3.chiffre1.Text = chiffre2b
                        resultat3.chiffre2.Text = chiffre1h
                    Else
                        resultat3.chiffre1.Text = chiffre1h
                        resultat3.chiffre2.Text = chiffre2b
                    End If

                    resultat3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        resultat3.chiffre1.Text = chiffre2b
                        resultat3.chiffre2.Text = chiffre1h
                    Else
                        resultat3.chiffre1.Text = chiffre1h
                        resultat3.chiffre2.Text = chiffre2b
                    End If

                    resultat3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        resultat3.chiffre1.Text = chiffre2b
                        resultat3.chiffre2.Text = chiffre1h
                    Else
                        resultat3.chiffre1.Text = chiffre1h
                        resultat3.chiffre2.Text = chiffre2b
                    End If

                    resultat3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        resultat3.chiffre3.Text = chiffre3d
                        resultat3.chiffre4.Text = chiffre1g
                        resultat3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultat3.chiffre3.Text = chiffre3d
                            resultat3.chiffre4.Text = chiffre1g
                        Else
                            resultat3.chiffre3.Text = chiffre1g
                            resultat3.chiffre4.Text = chiffre3d
                        End If

                        resultat3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            resultat3.chiffre3.Text = chiffre3d
                            resultat3.chiffre4.Text = chiffre1g
                        Else
                            resultat3.chiffre3.Text = chiffre1g
                            resultat3.chiffre4.Text = chiffre3d
                        End If

                        resultat3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat3.chiffre3.Text = chiffre3d
                            resultat3.chiffre4.Text = chiffre1g
                        Else
                            resultat3.chiffre3.Text = chiffre1g
                            resultat3.chiffre4.Text = chiffre3d
                        End If
                        resultat3.signe2.Text = ":"
                    End If

                End If


                ' Row 3 here uses the right neighbour's chiffre4g against chiffre1d, whereas in
                ' the other two modes row 3 is the contact above.
                If trh3 = 1 Then
                    If operation = 1 Then

                        resultat3.chiffre5.Text = chiffre4g
                        resultat3.chiffre6.Text = chiffre1d
                        resultat3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            resultat3.chiffre5.Text = chiffre4g
                            resultat3.chiffre6.Text = chiffre1d
                        Else
                            resultat3.chiffre5.Text = chiffre1d
                            resultat3.chiffre6.Text = chiffre4g
                        End If

                        resultat3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            resultat3.chiffre5.Text = chiffre4g
                            resultat3.chiffre6.Text = chiffre1d
                        Else
                            resultat3.chiffre5.Text = chiffre1d
                            resultat3.chiffre6.Text = chiffre4g
                        End If

                        resultat3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            resultat3.chiffre5.Text = chiffre4g
                            resultat3.chiffre6.Text = chiffre1d
                        Else
                            resultat3.chiffre5.Text = chiffre1d
                            resultat3.chiffre6.Text = chiffre4g
                        End If
                        resultat3.signe3.Text = ":"
                    End If

                End If
                ' Rows without a neighbour and the total are blanked with "/" under the same rules
                ' as the other modes, driven by trd3 and trh3.
                If trd3 = 0 Then
                    resultat3.chiffre3.Text = "/"
                    resultat3.chiffre4.Text = "/"
                    resultat3.resultat2.Text = "/"
                    resultat3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    resultat3.chiffre5.Text = "/"
                    resultat3.chiffre6.Text = "/"
                    resultat3.resultat3.Text = "/"
                    resultat3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    resultat3.total.Text = "/"
                    resultat3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then

                    resultat3.m1.Text = nombrechiffre & " x"
                    resultat3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        resultat3.m3.Text = nombrechiffre & " x"
                        resultat3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        resultat3.m5.Text = nombrechiffre & " x"
                        resultat3.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If

        End If
        ' If no mode snapped, for instance because the piece was dropped below the socle1 limit or
        ' away from every anchor, it returns to triangle21_1's position. It is never disabled on
        ' this path, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle21_2.Top = triangle21_1.Top
            triangle21_2.Left = triangle21_1.Left

        End If
        ' Each successful placement adds one to compteurtriangle and shows the new count in
        ' compteur; every failure left the handler earlier, so failures are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub

End Class
