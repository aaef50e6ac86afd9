' Handles the mouse release of the draggable tile triangle43_4 inside Panel1: it tries to snap the
' tile against a tile that is already placed, then opens a calculseul exercise form built from the
' numbers on the touching sides. Placement tries three anchors in a fixed order, and each later
' one runs only if the earlier ones did not attach: a placed tile about 30 px to the left, then
' one about 30 px to the right, then one 53 px above. Each side is checked the same way. couleur1
' or chiffre is set to a "coul" key, then couleur_triangle() or chiffrage() is called, and the
' shared couleur and chiffreg, chiffred or chiffreb values are read back. Any rejection sends the
' tile to triangle43_1's position and leaves the handler early. A successful attach shows one form
' and increments compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works only through form-level shared state. The flags trg*, trd* and trh* record which sides
    ''' matched, and chiffre2*, chiffre3* and chiffre4* hold the neighbour numbers copied out of
    ''' chiffrage(). The calculseul block then reads those values back. Any change to the order of
    ''' the scans changes which values that block sees.
    ''' </summary>
    Private Sub triangle43_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle43_4.MouseUpEvent


        ' One local per placement scenario. Each one gets a new, shown calculseul form only when
        ' its scenario attaches, so at most one form opens per release.
        Dim resultatle As calculseul
        Dim resultatlg As calculseul
        Dim resultathastd As calculseul



        ' Button value 2 hides this tile and shows triangle43_5 in its place. The placement checks
        ' below do not run after this.
        If e.button = 2 Then
            triangle43_4.Visible = False
            triangle43_5.Visible = True
            triangle43_5.BringToFront()
            Exit Sub
        End If

        ' A release of button 1 clears the drag flag. Any button other than 2 falls through to the
        ' placement logic below.
        If e.button = 1 Then _mouseDown = False

        ' These flags are not declared in this method, so they still hold the previous drop's
        ' results. Every one must be zeroed before any scan, because the later branches test them
        ' for 0 and 1.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers on this tile's own three sides. Each is used as the second number of an
        ' exercise row, paired with whatever the matching neighbour side yields.
        chiffre1g = 4
        chiffre1d = 3
        chiffre1h = 3


        ' Scenario 1 looks for a placed anchor to the left. It builds names triangle1_1 through
        ' triangle61_5 with only the odd second parts 1, 3 and 5, which is 183 names. Each name is
        ' looked up by scanning every control in Panel1.
        For a = 1 To 61 Step 1


            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Only disabled controls count as placed tiles. The drop must also lie
                        ' higher than socle1.Top minus one triangle1_1 height, so a tile released
                        ' on or near the base never attaches here.
                        If ctrl.Enabled = 0 And triangle43_4.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 strips the 8-letter "triangle" prefix. For
                            ' example, "triangle12_3" gives "12_3", so couleur1 becomes
                            ' "coul12_3d", the side key for that control.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur1 is assigned just before this call and couleur is tested
                            ' just after. That ordering is what ties the tested value to this
                            ' candidate.
                            couleur_triangle()

                            ' Snap tolerance is ±10 px on each axis around the spot 30 px right of
                            ' the candidate. Example: candidate at Top 200, Left 100 and tile at
                            ' Top 205, Left 133 give differences 5 and 3, so the tile matches.
                            If triangle43_4.Top - ctrl.Top <= 10 And triangle43_4.Top - ctrl.Top >= -10 And _
                                triangle43_4.Left - (ctrl.Left + 30) <= 10 And triangle43_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this side only couleur 2 or 4 is accepted. Any other value at
                                ' a matching position rejects the drop at once, even if a later
                                ' candidate would have fit.
                                If couleur = 2 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' chiffre selects the key and chiffrage() is called; the
                                    ' neighbour's number is then read from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to the exact offset matters. The side and overlap
                                    ' checks that follow compare positions with strict equality,
                                    ' so leftover pixels from the drag would make them miss.
                                    triangle43_4.Top = ctrl.Top
                                    triangle43_4.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed. The scan continues
                                    ' after this match, so a later candidate in range can still be
                                    ' evaluated against the new position.
                                    triangle43_4.Enabled = 0
                                    trg1 = 1

                                Else

                                    ' Rejection puts the tile back at triangle43_1's position. It
                                    ' returns before any form opens or the counter changes, and
                                    ' Enabled is left as it was.
                                    triangle43_4.Top = triangle43_1.Top
                                    triangle43_4.Left = triangle43_1.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Once anchored on the left, this looks for a placed tile exactly 30 px to the right on
        ' the same row. Its "g" key is paired with this tile's chiffre1d.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d


                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = 0 Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()


                                ' Strict equality works here only because the tile was just
                                ' snapped to whole offsets.
                                If triangle43_4.Left + 30 = ctrl2.Left And triangle43_4.Top = ctrl2.Top Then

                                    ' Any couleur from 1 through 4 is accepted on this side. Any
                                    ' other value undoes the placement entirely, including
                                    ' re-enabling the tile.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1


                                    Else
                                        ' Re-enabling is needed because the first scan already
                                        ' disabled the tile during snapping. Without it the
                                        ' rejected tile would stay marked as placed.
                                        triangle43_4.Top = triangle43_1.Top
                                        triangle43_4.Left = triangle43_1.Left
                                        triangle43_4.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Checks for a placed tile exactly 53 px above at the same Left. Its "b" key feeds
        ' chiffre4b, which is paired with chiffre1h.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g


                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = 0 Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()


                                If triangle43_4.Top - 53 = ctrl3.Top And triangle43_4.Left = ctrl3.Left Then

                                    ' Only couleur 1 or 4 is accepted for the side above.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()

                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle43_4.Top = triangle43_1.Top
                                        triangle43_4.Left = triangle43_1.Left
                                        triangle43_4.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap guard. It scans the even-numbered names (second part 2, 4 or 6) for a disabled
        ' control at exactly the tile's position. This runs even when nothing attached, so a tile
        ' dropped exactly onto such a tile is sent back.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2


                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = 0 Then


                            ' The name test excludes this tile itself. It also carries an even
                            ' suffix and is disabled after snapping, so without the test it would
                            ' always collide with itself.
                            If triangle43_4.Top = ctrl4.Top And triangle43_4.Left = ctrl4.Left And ctrl4.Name <> "triangle43_4" Then

                                triangle43_4.Enabled = 1

                                ' Restores the start position and re-enables the tile before
                                ' leaving, so no form opens and the counter is untouched.
                                triangle43_4.Top = triangle43_1.Top
                                triangle43_4.Left = triangle43_1.Left
                                triangle43_4.Enabled = 1
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Builds the exercise form for a left anchor. Row 1 always exists, while rows 2 and 3
        ' depend on trd1 and trh1.
        If trg1 = 1 Then

            resultatle = New calculseul
            ' The form is shown before its fields are filled. All text is assigned to the already
            ' visible instance.
            resultatle.Show()

            ' operation selects the operator. A value outside 1 to 4 leaves row 1's numbers and
            ' sign unset.
            If operation = 1 Then
                resultatle.chiffre1.Text = chiffre2d
                resultatle.chiffre2.Text = chiffre1g
                resultatle.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first as compared by >. For example, chiffre2d
                ' 7 and chiffre1g 4 show "7 - 4", while 2 and 4 show "4 - 2". Equal values take
                ' the Else branch, which gives the same display.
                If chiffre2d > chiffre1g Then
                    resultatle.chiffre1.Text = chiffre2d
                    resultatle.chiffre2.Text = chiffre1g
                Else
                    resultatle.chiffre1.Text = chiffre1g
                    resultatle.chiffre2.Text = chiffre2d
                End If
                resultatle.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Reseeds the generator from the timer before drawing. Rnd is in [0,1), so 2*Rnd+1
                ' is in [1,3) and Int yields 1 or 2. For example, Rnd 0.7 gives 2.4, which becomes
                ' 2, so chiffre1g is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    resultatle.chiffre1.Text = chiffre2d
                    resultatle.chiffre2.Text = chiffre1g
                Else
                    resultatle.chiffre1.Text = chiffre1g
                    resultatle.chiffre2.Text = chiffre2d
                End If
                resultatle.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    resultatle.chiffre1.Text = chiffre2d
                    resultatle.chiffre2.Text = chiffre1g
                Else
                    resultatle.chiffre1.Text = chiffre1g
                    resultatle.chiffre2.Text = chiffre2d
                End If
                resultatle.signe1.Text = ":"
            End If

            ' Row 2 is the right-hand neighbour: its chiffre3g is paired with this tile's
            ' chiffre1d, using the same operator rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    resultatle.chiffre3.Text = chiffre3g

                    resultatle.chiffre4.Text = chiffre1d

                    resultatle.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        resultatle.chiffre3.Text = chiffre3g
                        resultatle.chiffre4.Text = chiffre1d
                    Else
                        resultatle.chiffre3.Text = chiffre1d
                        resultatle.chiffre4.Text = chiffre3g
                    End If
                    resultatle.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultatle.chiffre3.Text = chiffre3g
                        resultatle.chiffre4.Text = chiffre1d
                    Else
                        resultatle.chiffre3.Text = chiffre1d
                        resultatle.chiffre4.Text = chiffre3g
                    End If
                    resultatle.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        resultatle.chiffre3.Text = chiffre3g
                        resultatle.chiffre4.Text = chiffre1d
                    Else
                        resultatle.chiffre3.Text = chiffre1d
                        resultatle.chiffre4.Text = chiffre3g
                    End If
                    resultatle.signe2.Text = ":"
                End If
            End If
            'SECTIONS DES CENTAINES

            If trh1 = 1 Then
                ' Row 3 is the neighbour above: its chiffre4b is paired with this tile's
                ' chiffre1h, using the same operator rules.
                If operation = 1 Then
                    resultatle.chiffre5.Text = chiffre4b

                    resultatle.chiffre6.Text = chiffre1h

                    resultatle.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        resultatle.chiffre5.Text = chiffre4b
                        resultatle.chiffre6.Text = chiffre1h
                    Else
                        resultatle.chiffre5.Text = chiffre1h
                        resultatle.chiffre6.Text = chiffre4b
                    End If
                    resultatle.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultatle.chiffre5.Text = chiffre4b
                        resultatle.chiffre6.Text = chiffre1h
                    Else
                        resultatle.chiffre5.Text = chiffre1h
                        resultatle.chiffre6.Text = chiffre4b
                    End If
                    resultatle.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        resultatle.chiffre5.Text = chiffre4b
                        resultatle.chiffre6.Text = chiffre1h
                    Else
                        resultatle.chiffre5.Text = chiffre1h
                        resultatle.chiffre6.Text = chiffre4b
                    End If
                    resultatle.signe3.Text = ":"
                End If
            End If

            ' A row whose side had no neighbour is filled with "/" and its result field is
            ' disabled, so only real pairs can be answered.
            If trd1 = 0 Then
                resultatle.chiffre3.Text = "/"
                resultatle.chiffre4.Text = "/"

                resultatle.resultat2.Text = "/"

                resultatle.resultat2.Enabled = 0
            End If

            If trh1 = 0 Then

                resultatle.chiffre5.Text = "/"

                resultatle.chiffre6.Text = "/"

                resultatle.resultat3.Text = "/"

                resultatle.resultat3.Enabled = 0
            End If


            ' With only row 1 present, the total field is also blanked and disabled.
            If trd1 = 0 And trh1 = 0 Then
                resultatle.total.Text = "/"
                resultatle.total.Enabled = 0
            End If

            ' When chiffremultiple is 1, each present row gets nombrechiffre followed by " x" in
            ' its m labels. Absent rows keep their defaults.
            If chiffremultiple = 1 Then
                resultatle.m1.Text = nombrechiffre & " x"
                resultatle.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    resultatle.m3.Text = nombrechiffre & " x"
                    resultatle.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then
                    resultatle.m5.Text = nombrechiffre & " x"
                    resultatle.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        ' Scenario 2 runs only if no left anchor attached. It mirrors scenario 1 with the anchor
        ' on the right: the tile snaps 30 px to the anchor's left and uses the anchor's "g" side.
        If trg1 = 0 Then


            For a = 1 To 61 Step 1


                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            ' Same placed-tile and height-above-socle1 conditions as scenario 1.
                            If ctrl.Enabled = 0 And triangle43_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()


                                ' The ±10 px window now surrounds the spot 30 px left of the
                                ' candidate. For example, candidate Left 100 and tile Left 66 give
                                ' 66 - 70 = -4, which is inside.
                                If triangle43_4.Top - ctrl.Top <= 10 And triangle43_4.Top - ctrl.Top >= -10 And _
                                    triangle43_4.Left - (ctrl.Left - 30) <= 10 And triangle43_4.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Any couleur from 1 through 4 is accepted on the anchor's "g"
                                    ' side.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()
                                        ' chiffre2g receives the anchor's number for row 1, which
                                        ' will be paired with chiffre1d.
                                        chiffre2g = chiffreg

                                        triangle43_4.Top = ctrl.Top
                                        triangle43_4.Left = ctrl.Left - 30
                                        triangle43_4.Enabled = 0
                                        trg2 = 1
                                        ' gauche is set only on this path and is never cleared in
                                        ' this handler, so it can carry over from earlier drops.
                                        gauche = 1
                                    Else

                                        ' As in scenario 1, rejection restores the position
                                        ' without changing Enabled and returns before any form or
                                        ' counter update.
                                        triangle43_4.Top = triangle43_1.Top
                                        triangle43_4.Left = triangle43_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the anchor on the right, the second side is a placed tile exactly 30 px to the
            ' left. Its "d" key is accepted only for couleur 2 or 4, and it feeds chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = 0 Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()


                                    If triangle43_4.Left - 30 = ctrl2.Left And triangle43_4.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1


                                        Else
                                            ' Re-enables the tile, undoing the disable done when
                                            ' it snapped.
                                            triangle43_4.Top = triangle43_1.Top
                                            triangle43_4.Left = triangle43_1.Left
                                            triangle43_4.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The side above is checked exactly as in scenario 1: 53 px up, couleur 1 or 4, result
            ' in chiffre4b.
            If trg2 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = 0 Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()


                                    If triangle43_4.Top - 53 = ctrl3.Top And triangle43_4.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()

                                            chiffre4b = chiffreb
                                            trh2 = 1


                                        Else
                                            triangle43_4.Top = triangle43_1.Top
                                            triangle43_4.Left = triangle43_1.Left
                                            triangle43_4.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap guard as before. It also runs when scenario 2 did not attach, so it
            ' can send the tile back on an exact overlap.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2


                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = 0 Then


                                If triangle43_4.Top = ctrl4.Top And triangle43_4.Left = ctrl4.Left And ctrl4.Name <> "triangle43_4" Then

                                    triangle43_4.Enabled = 1

                                    triangle43_4.Top = triangle43_1.Top
                                    triangle43_4.Left = triangle43_1.Left
                                    triangle43_4.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Form for a right anchor. Row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then
                resultatlg = New calculseul
                resultatlg.Show()

                If operation = 1 Then
                    resultatlg.chiffre1.Text = chiffre2g
                    resultatlg.chiffre2.Text = chiffre1d
                    resultatlg.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first by >, as in the other scenarios. For example, chiffre2g 2 and
                    ' chiffre1d 3 show "3 - 2".
                    If chiffre2g > chiffre1d Then
                        resultatlg.chiffre1.Text = chiffre2g
                        resultatlg.chiffre2.Text = chiffre1d
                    Else
                        resultatlg.chiffre1.Text = chiffre1d
                        resultatlg.chiffre2.Text = chiffre2g
                    End If
                    resultatlg.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random operand order for multiplication, drawn separately for each row. Int
                    ' of 2*Rnd+1 yields 1 or 2.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultatlg.chiffre1.Text = chiffre2g
                        resultatlg.chiffre2.Text = chiffre1d
                    Else
                        resultatlg.chiffre1.Text = chiffre1d
                        resultatlg.chiffre2.Text = chiffre2g
                    End If
                    resultatlg.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        resultatlg.chiffre1.Text = chiffre2g
                        resultatlg.chiffre2.Text = chiffre1d
                    Else
                        resultatlg.chiffre1.Text = chiffre1d
                        resultatlg.chiffre2.Text = chiffre2g
                    End If
                    resultatlg.signe1.Text = ":"
                End If

                ' Row 2 exists only when the left-hand neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        resultatlg.chiffre3.Text = chiffre3d

                        resultatlg.chiffre4.Text = chiffre1g

                        resultatlg.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultatlg.chiffre3.Text = chiffre3d
                            resultatlg.chiffre4.Text = chiffre1g
                        Else
                            resultatlg.chiffre3.Text = chiffre1g
                            resultatlg.chiffre4.Text = chiffre3d
                        End If
                        resultatlg.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultatlg.chiffre3.Text = chiffre3d
                            resultatlg.chiffre4.Text = chiffre1g
                        Else
                            resultatlg.chiffre3.Text = chiffre1g
                            resultatlg.chiffre4.Text = chiffre3d
                        End If
                        resultatlg.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultatlg.chiffre3.Text = chiffre3d
                            resultatlg.chiffre4.Text = chiffre1g
                        Else
                            resultatlg.chiffre3.Text = chiffre1g
                            resultatlg.chiffre4.Text = chiffre3d
                        End If
                        resultatlg.signe2.Text = ":"
                    End If

                End If

                'SECTIONS DES CENTAINES

                If trh2 = 1 Then
                    ' Row 3 reuses chiffre4b, the same shared value scenario 1 writes, paired with
                    ' chiffre1h.
                    If operation = 1 Then
                        resultatlg.chiffre5.Text = chiffre4b

                        resultatlg.chiffre6.Text = chiffre1h

                        resultatlg.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            resultatlg.chiffre5.Text = chiffre4b
                            resultatlg.chiffre6.Text = chiffre1h
                        Else
                            resultatlg.chiffre5.Text = chiffre1h
                            resultatlg.chiffre6.Text = chiffre4b
                        End If
                        resultatlg.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultatlg.chiffre5.Text = chiffre4b
                            resultatlg.chiffre6.Text = chiffre1h
                        Else
                            resultatlg.chiffre5.Text = chiffre1h
                            resultatlg.chiffre6.Text = chiffre4b
                        End If
                        resultatlg.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            resultatlg.chiffre5.Text = chiffre4b
                            resultatlg.chiffre6.Text = chiffre1h
                        Else
                            resultatlg.chiffre5.Text = chiffre1h
                            resultatlg.chiffre6.Text = chiffre4b
                        End If
                        resultatlg.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked and disabled exactly as in the scenario 1 form.
                If trd2 = 0 Then
                    resultatlg.chiffre3.Text = "/"
                    resultatlg.chiffre4.Text = "/"

                    resultatlg.resultat2.Text = "/"

                    resultatlg.resultat2.Enabled = 0
                End If

                If trh2 = 0 Then

                    resultatlg.chiffre5.Text = "/"

                    resultatlg.chiffre6.Text = "/"

                    resultatlg.resultat3.Text = "/"

                    resultatlg.resultat3.Enabled = 0
                End If

                If trd2 = 0 And trh2 = 0 Then
                    resultatlg.total.Text = "/"
                    resultatlg.total.Enabled = 0
                End If
                ' The multiplier labels follow the same rule: m1 and m2 always, and m3 to m6 only
                ' for present rows.
                If chiffremultiple = 1 Then
                    resultatlg.m1.Text = nombrechiffre & " x"
                    resultatlg.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        resultatlg.m3.Text = nombrechiffre & " x"
                        resultatlg.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then
                        resultatlg.m5.Text = nombrechiffre & " x"
                        resultatlg.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Scenario 3 runs only when neither side anchor attached. The anchor must sit 53 px above,
        ' and the tile hangs below it using the anchor's "b" side.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61 Step 1


                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            ' Only placed tiles count, and the drop must still lie above socle1 by
                            ' at least one triangle1_1 height.
                            If ctrl.Enabled = 0 And triangle43_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                couleur_triangle()


                                ' The window is ±10 px around the spot 53 px below the candidate.
                                ' For example, candidate Top 100 and tile Top 160 give 160 - 100 -
                                ' 53 = 7, which is inside; the tile then snaps to Top 153.
                                If triangle43_4.Top - ctrl.Top - 53 <= 10 And triangle43_4.Top - ctrl.Top - 53 >= -10 And _
                                    triangle43_4.Left - ctrl.Left <= 10 And triangle43_4.Left - ctrl.Left >= -10 Then
                                    ' Only couleur 1 or 4 is accepted on the anchor's "b" side,
                                    ' the same rule the side-above checks use.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"

                                        chiffrage()
                                        chiffre2b = chiffreb

                                        ' Snapping to the exact +53 offset lets the following
                                        ' equality checks line up.
                                        triangle43_4.Top = ctrl.Top + 53
                                        triangle43_4.Left = ctrl.Left
                                        triangle43_4.Enabled = 0
                                        trg3 = 1

                                    Else

                                        ' Rejection restores the position and exits before any
                                        ' form or counter update.
                                        triangle43_4.Top = triangle43_1.Top
                                        triangle43_4.Left = triangle43_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Under this anchor, the tile's row 2 partner is a placed tile exactly 30 px to the
            ' left. Its "d" key is accepted for couleur 2 or 4, and its number is paired with
            ' chiffre1g.
            If trg3 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = 0 Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()


                                    If triangle43_4.Left - 30 = ctrl2.Left And triangle43_4.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1


                                        Else
                                            triangle43_4.Top = triangle43_1.Top
                                            triangle43_4.Left = triangle43_1.Left
                                            triangle43_4.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Row 3 here comes from a placed tile exactly 30 px to the right, not from above. Any
            ' couleur 1 to 4 is accepted, and chiffre4g is paired with chiffre1d.
            If trg3 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = 0 Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()


                                    If triangle43_4.Left + 30 = ctrl3.Left And triangle43_4.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1


                                        Else
                                            ' Undoes the snap-time disable before leaving.
                                            triangle43_4.Top = triangle43_1.Top
                                            triangle43_4.Left = triangle43_1.Left
                                            triangle43_4.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The same overlap guard, run for scenario 3's final position or for the unattached
            ' drop point.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2


                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = 0 Then


                                If triangle43_4.Top = ctrl4.Top And triangle43_4.Left = ctrl4.Left And ctrl4.Name <> "triangle43_4" Then

                                    triangle43_4.Enabled = 1

                                    triangle43_4.Top = triangle43_1.Top
                                    triangle43_4.Left = triangle43_1.Left
                                    triangle43_4.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Form for an anchor above. Row 1 pairs chiffre2b with chiffre1h, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                resultathastd = New calculseul
                resultathastd.Show()

                If operation = 1 Then
                    resultathastd.chiffre1.Text = chiffre2b
                    resultathastd.chiffre2.Text = chiffre1h
                    resultathastd.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first by >, as in the other scenarios.
                    If chiffre2b > chiffre1h Then
                        resultathastd.chiffre1.Text = chiffre2b
                        resultathastd.chiffre2.Text = chiffre1h
                    Else
                        resultathastd.chiffre1.Text = chiffre1h
                        resultathastd.chiffre2.Text = chiffre2b
                    End If
                    resultathastd.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultathastd.chiffre1.Text = chiffre2b
                        resultathastd.chiffre2.Text = chiffre1h
                    Else
                        resultathastd.chiffre1.Text = chiffre1h
                        resultathastd.chiffre2.Text = chiffre2b
                    End If
                    resultathastd.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        resultathastd.chiffre1.Text = chiffre2b
                        resultathastd.chiffre2.Text = chiffre1h
                    Else
                        resultathastd.chiffre1.Text = chiffre1h
                        resultathastd.chiffre2.Text = chiffre2b
                    End If
                    resultathastd.signe1.Text = ":"
                End If

                ' Row 2 exists only when the left-hand neighbour matched under this anchor.
                If trd3 = 1 Then
                    If operation = 1 Then
                        resultathastd.chiffre3.Text = chiffre3d

                        resultathastd.chiffre4.Text = chiffre1g

                        resultathastd.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultathastd.chiffre3.Text = chiffre3d
                            resultathastd.chiffre4.Text = chiffre1g
                        Else
                            resultathastd.chiffre3.Text = chiffre1g
                            resultathastd.chiffre4.Text = chiffre3d
                        End If
                        resultathastd.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultathastd.chiffre3.Text = chiffre3d
                            resultathastd.chiffre4.Text = chiffre1g
                        Else
                            resultathastd.chiffre3.Text = chiffre1g
                            resultathastd.chiffre4.Text = chiffre3d
                        End If
                        resultathastd.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultathastd.chiffre3.Text = chiffre3d
                            resultathastd.chiffre4.Text = chiffre1g
                        Else
                            resultathastd.chiffre3.Text = chiffre1g
                            resultathastd.chiffre4.Text = chiffre3d
                        End If
                        resultathastd.signe2.Text = ":"
                    End If

                End If

                'SECTIONS DES CENTAINES

                If trh3 = 1 Then
                    ' Row 3 here uses the right-hand neighbour's chiffre4g against chiffre1d, not
                    ' the chiffre4b and chiffre1h pair used by the other scenarios.
                    If operation = 1 Then
                        resultathastd.chiffre5.Text = chiffre4g

                        resultathastd.chiffre6.Text = chiffre1d

                        resultathastd.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            resultathastd.chiffre5.Text = chiffre4g
                            resultathastd.chiffre6.Text = chiffre1d
                        Else
                            resultathastd.chiffre5.Text = chiffre1d
                            resultathastd.chiffre6.Text = chiffre4g
                        End If
                        resultathastd.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultathastd.chiffre5.Text = chiffre4g
                            resultathastd.chiffre6.Text = chiffre1d
                        Else
                            resultathastd.chiffre5.Text = chiffre1d
                            resultathastd.chiffre6.Text = chiffre4g
                        End If
                        resultathastd.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            resultathastd.chiffre5.Text = chiffre4g
                            resultathastd.chiffre6.Text = chiffre1d
                        Else
                            resultathastd.chiffre5.Text = chiffre1d
                            resultathastd.chiffre6.Text = chiffre4g
                        End If
                        resultathastd.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked and disabled as in the other forms.
                If trd3 = 0 Then
                    resultathastd.chiffre3.Text = "/"
                    resultathastd.chiffre4.Text = "/"

                    resultathastd.resultat2.Text = "/"

                    resultathastd.resultat2.Enabled = 0
                End If

                If trh3 = 0 Then

                    resultathastd.chiffre5.Text = "/"

                    resultathastd.chiffre6.Text = "/"

                    resultathastd.resultat3.Text = "/"

                    resultathastd.resultat3.Enabled = 0
                End If

                If trd3 = 0 And trh3 = 0 Then
                    resultathastd.total.Text = "/"
                    resultathastd.total.Enabled = 0
                End If
                ' Multiplier labels follow the same present-row rule.
                If chiffremultiple = 1 Then
                    resultathastd.m1.Text = nombrechiffre & " x"
                    resultathastd.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        resultathastd.m3.Text = nombrechiffre & " x"
                        resultathastd.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        resultathastd.m5.Text = nombrechiffre & " x"
                        resultathastd.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If

        ' No anchor attached in any scenario, so the tile returns to triangle43_1's position.
        ' Enabled is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle43_4.Top = triangle43_1.Top
            triangle43_4.Left = triangle43_1.Left
        End If

        ' Counts one successful placement per release. Every rejection path exits earlier, so only
        ' drops that passed all side and overlap checks reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
