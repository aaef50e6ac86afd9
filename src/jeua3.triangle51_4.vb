' Handles the mouse release on the draggable piece triangle51_4 in Panel1. A right click swaps it
' for triangle51_5; any other release tries to snap it next to a piece that is already placed and
' checks the codes of the sides that touch. It tries three placements in order: 30 pixels right of
' a placed odd-numbered piece, then 30 pixels left of one, then 53 pixels below one. Each later
' attempt runs only if no earlier one snapped. After a snap it looks for further placed neighbours
' and sends the piece back to triangle51_1's position on a code mismatch or an overlap; otherwise
' it opens a calculseul form with one to three arithmetic rows built from the side values. The
' helpers are fed through shared fields: couleur1 is set before couleur_triangle and couleur is
' read after it, and chiffre is set before chiffrage and chiffreg, chiffred or chiffreb is read
' after it.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle51_4. e.button is 1 for the left button
    ''' and 2 for the right, as the tests below use it; the placement logic runs for every button
    ''' except 2.
    ''' </summary>
    Private Sub triangle51_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle51_4.MouseUpEvent

        ' Button 2 is the right button. It hides this piece and shows triangle51_5 in front, and the
        ' handler stops, so the placement checks below do not run.
        If e.button = 2 Then
            triangle51_4.Visible = 0
            triangle51_5.Visible = 1
            Call triangle51_5.BringToFront()
            Exit Sub
        End If

        ' Releasing the left button ends the drag tracked by _mouseDown. Any other button except 2
        ' still goes through the placement checks with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags are not declared in this handler, so they still hold the previous
        ' release's values; clearing them first keeps an old snap from steering this drop into the
        ' wrong branch. The digit is the attempt; g marks the snap itself, and d and h mark the
        ' two extra neighbours found after it.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed values for this piece's g, d and h sides. Each exercise row pairs one of them with
        ' the value read from a neighbour's touching side; for example, attempt 1 pairs chiffre2d
        ' with chiffre1g = 5.
        chiffre1g = 5
        chiffre1d = 1
        chiffre1h = 4


        'detection côté gauche
        For a = 1 To 61
            ' Only suffixes 1, 3 and 5 are snap targets, which gives 183 names from triangle1_1 to
            ' triangle61_5. Each name is found by comparing it against every control in Panel1.
            For b = 1 To 5 Step 2
                ' Mid from position 9 skips the eight letters of "triangle", so "triangle12_3"
                ' yields "12_3" and couleur1 becomes "coul12_3d". The length of 12 only has to
                ' reach past the end of the name.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = 0 marks a piece that has already been snapped, as this handler
                        ' does to itself a few lines down. The Top test refuses any snap when the
                        ' drop lies lower than one triangle1_1 height above socle1's top.
                        If ctrl.Enabled = 0 And triangle51_4.Top < socle1.Top - triangle1_1.Height Then 'colle seulement sur triangles sur l'emplacement
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur is tested right after this call, so couleur1 has to be set
                            ' before couleur_triangle runs.
                            couleur_triangle()
                            ' The tolerance is 10 pixels each way around the spot 30 pixels right
                            ' of the candidate. With ctrl at Top 200 and Left 300, a drop at Top
                            ' 205 and Left 338 gives differences 5 and 8, so the piece snaps to
                            ' Top 200 and Left 330.
                            If triangle51_4.Top - ctrl.Top <= 10 And triangle51_4.Top - ctrl.Top >= -10 And triangle51_4.Left - (ctrl.Left + 30) <= 10 And triangle51_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only codes 3 and 4 on the candidate's d side accept the piece.
                                ' Any other code sends it back to triangle51_1's position and
                                ' leaves the handler with no form, no counter change and Enabled
                                ' untouched.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage reads the name in chiffre. Its d result is copied
                                    ' into chiffre2d at once, before a later call can overwrite
                                    ' chiffred.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    triangle51_4.Top = ctrl.Top
                                    triangle51_4.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, so later drops of
                                    ' other pieces can snap to it and the overlap scan further
                                    ' down can find it.
                                    triangle51_4.Enabled = 0
                                    trg1 = 1
                                Else
                                    triangle51_4.Top = triangle51_1.Top
                                    triangle51_4.Left = triangle51_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next


        'detection côté droit
        If trg1 = 1 Then 'si collé à gauche
            ' The second neighbour must sit exactly 30 pixels to the right at the same Top, with
            ' no tolerance, because the piece now holds snapped coordinates.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = 0 Then 'colle seulement sur triangles sur l'emplacement
                                ' This neighbour's g code may be any of 1 to 4. A different code
                                ' sends the piece home and re-enables it, since it was disabled
                                ' when it snapped.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle51_4.Left + 30 = ctrl2.Left And triangle51_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        Call chiffrage()
                                        ' chiffre3g is paired with chiffre1d in the second
                                        ' exercise row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle51_4.Top = triangle51_1.Top
                                        triangle51_4.Left = triangle51_1.Left

                                        triangle51_4.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        If trg1 = 1 Then 'si collé à gauche
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = 0 Then 'colle seulement sur triangles sur l'emplacement
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' The third neighbour must lie exactly 53 pixels above at the same
                                ' Left, and its b code must be 1 or 4 for the piece to stay.
                                If triangle51_4.Top - 53 = ctrl3.Top And triangle51_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        Call chiffrage()
                                        ' chiffre4b feeds the third exercise row, where it is
                                        ' paired with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle51_4.Top = triangle51_1.Top
                                        triangle51_4.Left = triangle51_1.Left

                                        triangle51_4.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        'sur un autre triangle ramener à sa place initiale
        For h = 1 To 61
            ' Suffixes 2, 4 and 6 are scanned here. A placed even-numbered piece at exactly the
            ' same Top and Left means the drop landed on top of it.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = 0 Then 'colle seulement sur triangles sur l'emplacement
                            ' triangle51_4 is one of the even names and is disabled after
                            ' snapping, so without the name test it would always match its own
                            ' position and bounce back.
                            If triangle51_4.Top = ctrl4.Top And triangle51_4.Left = ctrl4.Left And ctrl4.Name <> "triangle51_4" Then
                                ' Bouncing back re-enables the piece and returns before the form
                                ' is created or the counter is touched.
                                triangle51_4.Enabled = 1
                                triangle51_4.Top = triangle51_1.Top
                                triangle51_4.Left = triangle51_1.Left
                                triangle51_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' One variable serves all three attempts. At most one form is created per release, because
        ' attempt 2 needs trg1 = 0 and attempt 3 needs both trg1 and trg2 to be 0.
        Dim calculseule As calculseul

        ' The form is built only after the overlap scan, so a piece that bounced back never opens
        ' one.
        If trg1 = 1 Then
            calculseule = New calculseul
            ' The form is shown before its labels are set, so the texts below are written into a
            ' window that is already visible.
            calculseule.Show()

            ' operation picks the exercise type: 1 is addition, 2 subtraction with the larger
            ' value first, 3 multiplication in random order and 4 division with the larger value
            ' first. Any other value writes no operands or sign for the row.
            If operation = 1 Then
                calculseule.chiffre1.Text = chiffre2d
                calculseule.chiffre2.Text = chiffre1g
                calculseule.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Putting the larger value first keeps the difference from going negative.
                ' chiffre2d = 3 against chiffre1g = 5 takes the Else branch and shows 5 - 3; equal
                ' values also go to Else and show the same pair.
                If chiffre2d > chiffre1g Then
                    calculseule.chiffre1.Text = chiffre2d
                    calculseule.chiffre2.Text = chiffre1g
                Else
                    calculseule.chiffre1.Text = chiffre1g
                    calculseule.chiffre2.Text = chiffre2d
                End If
                calculseule.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so Int(2 * Rnd() +
                ' 1) is 1 or 2 with even odds; for example, Rnd 0.7 gives Int(2.4) = 2, which puts
                ' chiffre1g first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseule.chiffre1.Text = chiffre2d
                    calculseule.chiffre2.Text = chiffre1g
                Else
                    calculseule.chiffre1.Text = chiffre1g
                    calculseule.chiffre2.Text = chiffre2d
                End If
                calculseule.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the operands the same way as subtraction, so the first one shown
                ' is never the smaller.
                If chiffre2d > chiffre1g Then
                    calculseule.chiffre1.Text = chiffre2d
                    calculseule.chiffre2.Text = chiffre1g
                Else
                    calculseule.chiffre1.Text = chiffre1g
                    calculseule.chiffre2.Text = chiffre2d
                End If
                calculseule.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the neighbour 30 pixels to the right was found. It applies
            ' the same four operation rules to chiffre3g and chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseule.chiffre3.Text = chiffre3g
                    calculseule.chiffre4.Text = chiffre1d
                    calculseule.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseule.chiffre3.Text = chiffre3g
                        calculseule.chiffre4.Text = chiffre1d
                    Else
                        calculseule.chiffre3.Text = chiffre1d
                        calculseule.chiffre4.Text = chiffre3g
                    End If
                    calculseule.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseule.chiffre3.Text = chiffre3g
                        calculseule.chiffre4.Text = chiffre1d
                    Else
                        calculseule.chiffre3.Text = chiffre1d
                        calculseule.chiffre4.Text = chiffre3g
                    End If
                    calculseule.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseule.chiffre3.Text = chiffre3g
                        calculseule.chiffre4.Text = chiffre1d
                    Else
                        calculseule.chiffre3.Text = chiffre1d
                        calculseule.chiffre4.Text = chiffre3g
                    End If
                    calculseule.signe2.Text = ":"
                End If
            End If

            ' Row 3 comes from the neighbour 53 pixels above and pairs chiffre4b with chiffre1h
            ' under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseule.chiffre5.Text = chiffre4b
                    calculseule.chiffre6.Text = chiffre1h
                    calculseule.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseule.chiffre5.Text = chiffre4b
                        calculseule.chiffre6.Text = chiffre1h
                    Else
                        calculseule.chiffre5.Text = chiffre1h
                        calculseule.chiffre6.Text = chiffre4b
                    End If
                    calculseule.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseule.chiffre5.Text = chiffre4b
                        calculseule.chiffre6.Text = chiffre1h
                    Else
                        calculseule.chiffre5.Text = chiffre1h
                        calculseule.chiffre6.Text = chiffre4b
                    End If
                    calculseule.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseule.chiffre5.Text = chiffre4b
                        calculseule.chiffre6.Text = chiffre1h
                    Else
                        calculseule.chiffre5.Text = chiffre1h
                        calculseule.chiffre6.Text = chiffre4b
                    End If
                    calculseule.signe3.Text = ":"
                End If
            End If

            ' Each row without a neighbour shows / in both operands and in its result box, and
            ' that result box is disabled.
            If trd1 = 0 Then
                calculseule.chiffre3.Text = "/"
                calculseule.chiffre4.Text = "/"
                calculseule.resultat2.Text = "/"
                calculseule.resultat2.Enabled = 0
            End If

            If trh1 = 0 Then

                calculseule.chiffre5.Text = "/"
                calculseule.chiffre6.Text = "/"
                calculseule.resultat3.Text = "/"
                calculseule.resultat3.Enabled = 0
            End If

            ' When only row 1 exists, the total box is blanked and disabled too. One extra
            ' neighbour is enough to keep the total active.
            If trd1 = 0 And trh1 = 0 Then

                calculseule.total.Text = "/"
                calculseule.total.Enabled = 0
            End If

            ' When chiffremultiple is 1, each operand of each filled row gets a prefix label built
            ' from nombrechiffre; for example, 3 gives "3 x". Rows without a neighbour get no
            ' prefix.
            If chiffremultiple = 1 Then
                calculseule.m1.Text = nombrechiffre & " x"
                calculseule.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseule.m3.Text = nombrechiffre & " x"
                    calculseule.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseule.m5.Text = nombrechiffre & " x"
                    calculseule.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Attempt 2 runs only when attempt 1 did not snap. It places the piece 30 pixels left of a
        ' placed odd piece and reads that piece's g code instead of its d code.
        If trg1 = 0 Then
            'detection côté gauche
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle51_4.Top < socle1.Top - triangle1_1.Height Then 'colle seulement sur triangles sur l'emplacement
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The same 10-pixel window is used, centred 30 pixels left of the
                                ' candidate. A candidate at Left 300 and a drop at Left 265 give
                                ' 265 - 270 = -5, so the piece snaps to Left 270.
                                If triangle51_4.Top - ctrl.Top <= 10 And triangle51_4.Top - ctrl.Top >= -10 And triangle51_4.Left - (ctrl.Left - 30) <= 10 And triangle51_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Any g code from 1 to 4 accepts the piece here. Other codes
                                    ' send it home without changing Enabled.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        Call chiffrage()
                                        ' chiffre2g goes into row 1 against chiffre1d, the reverse
                                        ' of the pairing in attempt 1.
                                        chiffre2g = chiffreg
                                        triangle51_4.Top = ctrl.Top
                                        triangle51_4.Left = ctrl.Left - 30
                                        triangle51_4.Enabled = 0
                                        trg2 = 1
                                        gauche = 1 'pour savoir si autre triangle posé à droite
                                    Else

                                        triangle51_4.Top = triangle51_1.Top
                                        triangle51_4.Left = triangle51_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            'detection côté droit
            If trg2 = 1 Then 'si collé à gauche
                ' The extra neighbour in this attempt sits exactly 30 pixels to the left at the
                ' same Top. Its d code must be 3 or 4.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then 'colle seulement sur triangles sur l'emplacement
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle51_4.Left - 30 = ctrl2.Left And triangle51_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            ' chiffre3d is paired with chiffre1g in row 2.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle51_4.Top = triangle51_1.Top
                                            triangle51_4.Left = triangle51_1.Left
                                            triangle51_4.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            If trg2 = 1 Then 'si collé à gauche
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then 'colle seulement sur triangles sur l'emplacement
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    ' The neighbour above is tested as in attempt 1: exactly 53
                                    ' pixels up, b code 1 or 4, value stored in chiffre4b.
                                    If triangle51_4.Top - 53 = ctrl3.Top And triangle51_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle51_4.Top = triangle51_1.Top
                                            triangle51_4.Left = triangle51_1.Left
                                            triangle51_4.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            'sur un autre triangle ramener à sa place initiale
            For h = 1 To 61
                ' This is the same overlap scan as in attempt 1. It also runs before the form is
                ' created.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then 'colle seulement sur triangles sur l'emplacement
                                If triangle51_4.Top = ctrl4.Top And triangle51_4.Left = ctrl4.Left And ctrl4.Name <> "triangle51_4" Then
                                    triangle51_4.Enabled = 1
                                    triangle51_4.Top = triangle51_1.Top
                                    triangle51_4.Left = triangle51_1.Left
                                    triangle51_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' In this attempt's form, row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d
            ' with chiffre1g and row 3 pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then
                calculseule = New calculseul
                calculseule.Show()

                If operation = 1 Then
                    calculseule.chiffre1.Text = chiffre2g
                    calculseule.chiffre2.Text = chiffre1d
                    calculseule.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseule.chiffre1.Text = chiffre2g
                        calculseule.chiffre2.Text = chiffre1d
                    Else
                        calculseule.chiffre1.Text = chiffre1d
                        calculseule.chiffre2.Text = chiffre2g
                    End If
                    calculseule.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseule.chiffre1.Text = chiffre2g
                        calculseule.chiffre2.Text = chiffre1d
                    Else
                        calculseule.chiffre1.Text = chiffre1d
                        calculseule.chiffre2.Text = chiffre2g
                    End If
                    calculseule.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseule.chiffre1.Text = chiffre2g
                        calculseule.chiffre2.Text = chiffre1d
                    Else
                        calculseule.chiffre1.Text = chiffre1d
                        calculseule.chiffre2.Text = chiffre2g
                    End If
                    calculseule.signe1.Text = ":"
                End If

                ' Row 2 depends on trd2, the left-hand neighbour found in this attempt.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseule.chiffre3.Text = chiffre3d
                        calculseule.chiffre4.Text = chiffre1g
                        calculseule.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseule.chiffre3.Text = chiffre3d
                            calculseule.chiffre4.Text = chiffre1g
                        Else
                            calculseule.chiffre3.Text = chiffre1g
                            calculseule.chiffre4.Text = chiffre3d
                        End If
                        calculseule.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseule.chiffre3.Text = chiffre3d
                            calculseule.chiffre4.Text = chiffre1g
                        Else
                            calculseule.chiffre3.Text = chiffre1g
                            calculseule.chiffre4.Text = chiffre3d
                        End If
                        calculseule.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseule.chiffre3.Text = chiffre3d
                            calculseule.chiffre4.Text = chiffre1g
                        Else
                            calculseule.chiffre3.Text = chiffre1g
                            calculseule.chiffre4.Text = chiffre3d
                        End If
                        calculseule.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseule.chiffre5.Text = chiffre4b
                        calculseule.chiffre6.Text = chiffre1h
                        calculseule.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseule.chiffre5.Text = chiffre4b
                            calculseule.chiffre6.Text = chiffre1h
                        Else
                            calculseule.chiffre5.Text = chiffre1h
                            calculseule.chiffre6.Text = chiffre4b
                        End If
                        calculseule.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseule.chiffre5.Text = chiffre4b
                            calculseule.chiffre6.Text = chiffre1h
                        Else
                            calculseule.chiffre5.Text = chiffre1h
                            calculseule.chiffre6.Text = chiffre4b
                        End If
                        calculseule.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseule.chiffre5.Text = chiffre4b
                            calculseule.chiffre6.Text = chiffre1h
                        Else
                            calculseule.chiffre5.Text = chiffre1h
                            calculseule.chiffre6.Text = chiffre4b
                        End If
                        calculseule.signe3.Text = ":"
                    End If
                End If

                ' The placeholders and disabled boxes follow trd2 and trh2 here, with the same
                ' rules as attempt 1.
                If trd2 = 0 Then
                    calculseule.chiffre3.Text = "/"
                    calculseule.chiffre4.Text = "/"
                    calculseule.resultat2.Text = "/"
                    calculseule.resultat2.Enabled = 0
                End If

                If trh2 = 0 Then

                    calculseule.chiffre5.Text = "/"
                    calculseule.chiffre6.Text = "/"
                    calculseule.resultat3.Text = "/"
                    calculseule.resultat3.Enabled = 0
                End If

                If trd2 = 0 And trh2 = 0 Then

                    calculseule.total.Text = "/"
                    calculseule.total.Enabled = 0
                End If

                ' The prefix labels follow the same rule as in attempt 1, gated by trd2 and trh2.
                If chiffremultiple = 1 Then
                    calculseule.m1.Text = nombrechiffre & " x"
                    calculseule.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calculseule.m3.Text = nombrechiffre & " x"
                        calculseule.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseule.m5.Text = nombrechiffre & " x"
                        calculseule.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Attempt 3 runs only when neither side placement snapped. It puts the piece directly
        ' below a placed odd piece, 53 pixels down at the same Left, and checks that piece's b
        ' code.
        If trg1 = 0 And trg2 = 0 Then

            'detection côté gauche
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle51_4.Top < socle1.Top - triangle1_1.Height Then 'colle seulement sur triangles sur l'emplacement
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The window is centred 53 pixels below the candidate. A candidate
                                ' at Top 100 and a drop at Top 160 give 160 - 100 - 53 = 7, which
                                ' is within 10, so the piece snaps to Top 153.
                                If triangle51_4.Top - ctrl.Top - 53 <= 10 And triangle51_4.Top - ctrl.Top - 53 >= -10 And triangle51_4.Left - ctrl.Left <= 10 And triangle51_4.Left - ctrl.Left >= -10 Then
                                    ' Only b codes 1 and 4 accept the piece, the same set the
                                    ' neighbour-above checks use in the other attempts.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        Call chiffrage()
                                        ' chiffre2b goes into row 1 against chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle51_4.Top = ctrl.Top + 53
                                        triangle51_4.Left = ctrl.Left
                                        triangle51_4.Enabled = 0
                                        trg3 = 1

                                    Else

                                        triangle51_4.Top = triangle51_1.Top
                                        triangle51_4.Left = triangle51_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            'detection côté droit
            If trg3 = 1 Then 'si collé à gauche
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then 'colle seulement sur triangles sur l'emplacement
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' The first extra neighbour must be exactly 30 pixels to the
                                    ' left at the same Top, with d code 3 or 4. Its value goes to
                                    ' chiffre3d and the flag trd3.
                                    If triangle51_4.Left - 30 = ctrl2.Left And triangle51_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle51_4.Top = triangle51_1.Top
                                            triangle51_4.Left = triangle51_1.Left
                                            triangle51_4.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            If trg3 = 1 Then 'si collé à gauche
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then 'colle seulement sur triangles sur l'emplacement
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    ' Unlike attempts 1 and 2, the second extra check here looks
                                    ' at the neighbour 30 pixels to the right and its g code. Its
                                    ' value goes into chiffre4g rather than chiffre4b.
                                    If triangle51_4.Left + 30 = ctrl3.Left And triangle51_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle51_4.Top = triangle51_1.Top
                                            triangle51_4.Left = triangle51_1.Left
                                            triangle51_4.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            'sur un autre triangle ramener à sa place initiale
            For h = 1 To 61
                ' This is the overlap scan again. A match sends the piece home before the form is
                ' created.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then 'colle seulement sur triangles sur l'emplacement
                                If triangle51_4.Top = ctrl4.Top And triangle51_4.Left = ctrl4.Left And ctrl4.Name <> "triangle51_4" Then
                                    triangle51_4.Enabled = 1
                                    triangle51_4.Top = triangle51_1.Top
                                    triangle51_4.Left = triangle51_1.Left
                                    triangle51_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In this attempt's form, row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d
            ' with chiffre1g and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                calculseule = New calculseul
                calculseule.Show()

                If operation = 1 Then
                    calculseule.chiffre1.Text = chiffre2b
                    calculseule.chiffre2.Text = chiffre1h
                    calculseule.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseule.chiffre1.Text = chiffre2b
                        calculseule.chiffre2.Text = chiffre1h
                    Else
                        calculseule.chiffre1.Text = chiffre1h
                        calculseule.chiffre2.Text = chiffre2b
                    End If
                    calculseule.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseule.chiffre1.Text = chiffre2b
                        calculseule.chiffre2.Text = chiffre1h
                    Else
                        calculseule.chiffre1.Text = chiffre1h
                        calculseule.chiffre2.Text = chiffre2b
                    End If
                    calculseule.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseule.chiffre1.Text = chiffre2b
                        calculseule.chiffre2.Text = chiffre1h
                    Else
                        calculseule.chiffre1.Text = chiffre1h
                        calculseule.chiffre2.Text = chiffre2b
                    End If
                    calculseule.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseule.chiffre3.Text = chiffre3d
                        calculseule.chiffre4.Text = chiffre1g
                        calculseule.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseule.chiffre3.Text = chiffre3d
                            calculseule.chiffre4.Text = chiffre1g
                        Else
                            calculseule.chiffre3.Text = chiffre1g
                            calculseule.chiffre4.Text = chiffre3d
                        End If
                        calculseule.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseule.chiffre3.Text = chiffre3d
                            calculseule.chiffre4.Text = chiffre1g
                        Else
                            calculseule.chiffre3.Text = chiffre1g
                            calculseule.chiffre4.Text = chiffre3d
                        End If
                        calculseule.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseule.chiffre3.Text = chiffre3d
                            calculseule.chiffre4.Text = chiffre1g
                        Else
                            calculseule.chiffre3.Text = chiffre1g
                            calculseule.chiffre4.Text = chiffre3d
                        End If
                        calculseule.signe2.Text = ":"
                    End If
                End If

                ' Row 3 here depends on trh3, the right-hand neighbour, and uses chiffre4g against
                ' chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseule.chiffre5.Text = chiffre4g
                        calculseule.chiffre6.Text = chiffre1d
                        calculseule.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseule.chiffre5.Text = chiffre4g
                            calculseule.chiffre6.Text = chiffre1d
                        Else
                            calculseule.chiffre5.Text = chiffre1d
                            calculseule.chiffre6.Text = chiffre4g
                        End If
                        calculseule.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseule.chiffre5.Text = chiffre4g
                            calculseule.chiffre6.Text = chiffre1d
                        Else
                            calculseule.chiffre5.Text = chiffre1d
                            calculseule.chiffre6.Text = chiffre4g
                        End If
                        calculseule.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseule.chiffre5.Text = chiffre4g
                            calculseule.chiffre6.Text = chiffre1d
                        Else
                            calculseule.chiffre5.Text = chiffre1d
                            calculseule.chiffre6.Text = chiffre4g
                        End If
                        calculseule.signe3.Text = ":"
                    End If
                End If

                ' Placeholders and disabled boxes follow trd3 and trh3, with the same rules as the
                ' other attempts.
                If trd3 = 0 Then
                    calculseule.chiffre3.Text = "/"
                    calculseule.chiffre4.Text = "/"
                    calculseule.resultat2.Text = "/"
                    calculseule.resultat2.Enabled = 0
                End If

                If trh3 = 0 Then

                    calculseule.chiffre5.Text = "/"
                    calculseule.chiffre6.Text = "/"
                    calculseule.resultat3.Text = "/"
                    calculseule.resultat3.Enabled = 0
                End If

                If trd3 = 0 And trh3 = 0 Then

                    calculseule.total.Text = "/"
                    calculseule.total.Enabled = 0
                End If

                ' The prefix labels follow trd3 and trh3 in the same way as the earlier attempts.
                If chiffremultiple = 1 Then
                    calculseule.m1.Text = nombrechiffre & " x"
                    calculseule.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calculseule.m3.Text = nombrechiffre & " x"
                        calculseule.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseule.m5.Text = nombrechiffre & " x"
                        calculseule.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' No attempt snapped, for example because the drop was more than 10 pixels from every
        ' placed piece or too low against socle1. The piece goes back to triangle51_1's position
        ' and its Enabled state is not changed.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle51_4.Top = triangle51_1.Top
            triangle51_4.Left = triangle51_1.Left
        End If

        ' Every branch that sends a snapped piece home leaves through Exit Sub, so reaching this
        ' point with a flag set means a snap passed all checks. The counter grows by one and its
        ' value is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
