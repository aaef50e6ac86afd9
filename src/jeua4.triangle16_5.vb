' Handles release of the draggable triangle16_5 piece on Panel1 by trying to dock it against a
' placed even-numbered triangle: first to that triangle's right, then to its left, then above it.
' Each attempt is accepted only when the colour code of the touching side fits. A successful
' branch snaps and disables the piece, then looks for further neighbours and stores their side
' digits in shared fields such as chiffre2d, chiffre3g and chiffre4h. A scan of odd-numbered
' triangles undoes the drop if the spot is already taken. Otherwise a new calculseul form gets one
' to three operations pairing neighbour digits with this piece's digits 8, 5 and 2.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Every early Exit Sub below leaves compteurtriangle and the compteur label unchanged. Only
    ''' the last two blocks count a placement or send an unplaced piece back to triangle16_2's spot.
    ''' </summary>
    Private Sub triangle16_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle16_5.MouseUpEvent
        ' Right button (2) swaps in triangle16_6, and the drop handling below does not run for
        ' triangle16_5. Left button (1) ends the drag.
        If e.button = 2 Then
            triangle16_5.Visible = False
            triangle16_6.Visible = True
            triangle16_6.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' _mouseDown is cleared only for the left button. Any other button except the right
            ' one still runs the whole drop logic below with _mouseDown left as it was.
            _mouseDown = False
        End If
        ' All nine flags start at 0 on every release. trg1, trg2 and trg3 mark which docking
        ' attempt succeeded (right of, left of, above an anchor), and the trd and trh flags mark
        ' extra neighbours. The later attempts and the final counter test all depend on these
        ' being cleared here.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed digits on this piece's left (g), right (d) and bottom (b) sides.
        ' Each exercise row pairs one of them with the digit on the touching side of a neighbour.
        chiffre1g = 8
        chiffre1d = 5
        chiffre1b = 2
        ' First attempt: build the names triangle1_2 to triangle61_6 with even suffixes only and
        ' match each against Panel1's controls. An anchor counts only when it is disabled (already
        ' placed) and its Top is above socle1.Top minus one triangle height.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' "triangle16_2" gives "coul16_2d", the key of that anchor's right
                            ' side. couleur_triangle() is called with this key set, and couleur is
                            ' tested after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' Snap window: the piece must lie within 10 pixels, on both axes, of
                            ' the slot 30 pixels right of the anchor. Example: an anchor at Left
                            ' 200, Top 100 and a drop at Left 236, Top 95 give 236 - 230 = 6 and
                            ' 95 - 100 = -5, so the piece snaps to Left 230, Top 100.
                            If (triangle16_5.Top - ctrl.Top <= 10) And (triangle16_5.Top - ctrl.Top >= -10) And (triangle16_5.Left - (ctrl.Left + 30) <= 10) And (triangle16_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' The right side accepts codes 3 and 4, and code 4 is also
                                ' accepted by the left-side (1) and top-side (2) checks. Any other
                                ' code inside the snap window rejects the drop and ends the
                                ' handler.
                                If couleur = 3 Or couleur = 4 Then

                                    'chercher le chiffre du triangle droite
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage() is called with chiffre set to the same side key,
                                    ' and its result is read from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The Top and Left + 30 of the anchor are copied exactly,
                                    ' which is what the exact-equality neighbour and occupancy
                                    ' tests further down rely on.
                                    triangle16_5.Top = ctrl.Top
                                    triangle16_5.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the same
                                    ' test the scans use to find anchors. This lets it serve as an
                                    ' anchor for later drops.
                                    triangle16_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection moves the piece back to triangle16_2's
                                    ' coordinates. Nothing is counted and no form opens.
                                    triangle16_5.Top = triangle16_2.Top
                                    triangle16_5.Left = triangle16_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the piece docked at the anchor's right, look for a placed triangle exactly 30
        ' pixels further right at the same Top; in the example above that is Left 260, Top 100.
        ' Exact equality is used here instead of the ±10 window because the piece now sits on
        ' snapped coordinates.
        If trg1 = 1 Then
            'chercher le triangle gauche
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' This neighbour's left side (g) touches the piece's right side.
                                ' Its code must be 1 or 4, and its digit goes to chiffre3g to be
                                ' paired with chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If (triangle16_5.Left + 30) = ctrl2.Left And triangle16_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A neighbour with the wrong colour undoes the whole drop.
                                        ' The piece returns to triangle16_2's spot and is
                                        ' re-enabled so it can be dragged again.
                                        triangle16_5.Top = triangle16_2.Top
                                        triangle16_5.Left = triangle16_2.Left
                                        triangle16_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Look for a neighbour directly below: same Left and a Top exactly 53 pixels lower (Top
        ' 153 in the example). Its top side (h) must carry code 2 or 4, and its digit goes to
        ' chiffre4h to pair with chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If (triangle16_5.Top + 53) = ctrl3.Top And triangle16_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle16_5.Top = triangle16_2.Top
                                        triangle16_5.Left = triangle16_2.Left
                                        triangle16_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Occupancy check over odd-numbered triangles (suffixes 1, 3, 5): if another placed piece
        ' already has exactly this Top and Left, the drop is undone before any form is created.
        ' triangle16_5 is itself odd-numbered and, once docked, is disabled at this very spot. Its
        ' own name must be excluded, or every drop would be rejected.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle16_5.Top = ctrl4.Top And triangle16_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle16_5" Then
                                triangle16_5.Enabled = True
                                triangle16_5.Top = triangle16_2.Top
                                triangle16_5.Left = triangle16_2.Left
                                triangle16_5.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Build the exercise for a right-of-anchor dock. The first row pairs the anchor's right
        ' digit chiffre2d with this piece's left digit chiffre1g; the second and third rows appear
        ' only when their neighbour flags are set.
        If trg1 = 1 Then
            ' A new calculseul instance is created and shown before its fields are filled, so each
            ' successful drop opens its own window.
            Dim calculseul6 As New calculseul
            calculseul6.Show()

            ' operation picks the sign: 1 adds, 2 subtracts, 3 multiplies, 4 divides. Any other
            ' value leaves the row's fields as the form creates them.
            If operation = 1 Then
                calculseul6.chiffre1.Text = chiffre2d
                calculseul6.chiffre2.Text = chiffre1g
                calculseul6.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger digit is written first, so the result is not
                ' negative. Example: chiffre2d = 3 against chiffre1g = 8 fails the test, so the
                ' row reads 8 - 3.
                If chiffre2d > chiffre1g Then
                    calculseul6.chiffre1.Text = chiffre2d
                    calculseul6.chiffre2.Text = chiffre1g
                Else
                    calculseul6.chiffre1.Text = chiffre1g
                    calculseul6.chiffre2.Text = chiffre2d
                End If
                calculseul6.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds Rnd, and Int(2 * Rnd() + 1) yields 1 or 2 because Rnd lies in
                ' [0, 1). This picks which factor is written first, since order does not change a
                ' product.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul6.chiffre1.Text = chiffre2d
                    calculseul6.chiffre2.Text = chiffre1g
                Else
                    calculseul6.chiffre1.Text = chiffre1g
                    calculseul6.chiffre2.Text = chiffre2d
                End If
                calculseul6.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    calculseul6.chiffre1.Text = chiffre2d
                    calculseul6.chiffre2.Text = chiffre1g
                Else
                    calculseul6.chiffre1.Text = chiffre1g
                    calculseul6.chiffre2.Text = chiffre2d
                End If
                calculseul6.signe1.Text = ":"
            End If

            ' The second row pairs the right-hand neighbour's left digit chiffre3g with this
            ' piece's right digit chiffre1d, using the same sign rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul6.chiffre3.Text = chiffre3g
                    calculseul6.chiffre4.Text = chiffre1d
                    calculseul6.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul6.chiffre3.Text = chiffre3g
                        calculseul6.chiffre4.Text = chiffre1d
                    Else
                        calculseul6.chiffre3.Text = chiffre1d
                        calculseul6.chiffre4.Text = chiffre3g
                    End If
                    calculseul6.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul6.chiffre3.Text = chiffre3g
                        calculseul6.chiffre4.Text = chiffre1d
                    Else
                        calculseul6.chiffre3.Text = chiffre1d
                        calculseul6.chiffre4.Text = chiffre3g
                    End If
                    calculseul6.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul6.chiffre3.Text = chiffre3g
                        calculseul6.chiffre4.Text = chiffre1d
                    Else
                        calculseul6.chiffre3.Text = chiffre1d
                        calculseul6.chiffre4.Text = chiffre3g
                    End If
                    calculseul6.signe2.Text = ":"
                End If
            End If

            ' The third row pairs the lower neighbour's top digit chiffre4h with this piece's
            ' bottom digit chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul6.chiffre5.Text = chiffre4h
                    calculseul6.chiffre6.Text = chiffre1b
                    calculseul6.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul6.chiffre5.Text = chiffre4h
                        calculseul6.chiffre6.Text = chiffre1b
                    Else
                        calculseul6.chiffre5.Text = chiffre1b
                        calculseul6.chiffre6.Text = chiffre4h
                    End If
                    calculseul6.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul6.chiffre5.Text = chiffre4h
                        calculseul6.chiffre6.Text = chiffre1b
                    Else
                        calculseul6.chiffre5.Text = chiffre1b
                        calculseul6.chiffre6.Text = chiffre4h
                    End If
                    calculseul6.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul6.chiffre5.Text = chiffre4h
                        calculseul6.chiffre6.Text = chiffre1b
                    Else
                        calculseul6.chiffre5.Text = chiffre1b
                        calculseul6.chiffre6.Text = chiffre4h
                    End If
                    calculseul6.signe3.Text = ":"
                End If
            End If
            ' Rows without a neighbour are filled with "/" and their result boxes are disabled, so
            ' only real pairs can be answered.
            If trd1 = 0 Then
                calculseul6.chiffre3.Text = "/"
                calculseul6.chiffre4.Text = "/"
                calculseul6.resultat2.Text = "/"
                calculseul6.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul6.chiffre5.Text = "/"
                calculseul6.chiffre6.Text = "/"
                calculseul6.resultat3.Text = "/"
                calculseul6.resultat3.Enabled = False
            End If
            ' When neither extra row is present, the total box is also closed, leaving only the
            ' first row to answer.
            If trd1 = 0 And trh1 = 0 Then
                calculseul6.total.Text = "/"
                calculseul6.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active row's operand labels get nombrechiffre
            ' followed by " x". Rows shown as "/" keep their m labels unchanged.
            If chiffremultiple = 1 Then
                calculseul6.m1.Text = nombrechiffre & " x"
                calculseul6.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul6.m3.Text = nombrechiffre & " x"
                    calculseul6.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul6.m5.Text = nombrechiffre & " x"
                    calculseul6.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, run only if the first did not dock. It uses the same even-numbered scan,
        ' but the slot is 30 pixels left of the anchor, and the anchor's left side (g) must carry
        ' code 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: an anchor at Left 200, Top 100 puts the slot at Left
                                ' 170. A drop at Left 163, Top 108 gives -7 and 8, inside the
                                ' window, and snaps to Left 170, Top 100.
                                If (triangle16_5.Top - ctrl.Top <= 10) And (triangle16_5.Top - ctrl.Top >= -10) And (triangle16_5.Left - (ctrl.Left - 30) <= 10) And (triangle16_5.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle16_5.Top = ctrl.Top
                                        triangle16_5.Left = ctrl.Left - 30
                                        triangle16_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch of the handler and is
                                        ' not reset at the start of it.
                                        gauche = 1
                                    Else
                                        triangle16_5.Top = triangle16_2.Top
                                        triangle16_5.Left = triangle16_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Neighbour test at exactly Left - 30 and the same Top. It reads that triangle's right
            ' side (d, codes 3 or 4) into chiffre3d, which the form pairs with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle16_5.Left - 30) = ctrl2.Left And triangle16_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle16_5.Top = triangle16_2.Top
                                            triangle16_5.Left = triangle16_2.Left
                                            triangle16_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same below-neighbour test as in the first attempt, writing chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If (triangle16_5.Top + 53) = ctrl3.Top And triangle16_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle16_5.Top = triangle16_2.Top
                                            triangle16_5.Left = triangle16_2.Left
                                            triangle16_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same occupancy check as after the first attempt, repeated because this branch may
            ' have moved the piece to a different spot.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle16_5.Top = ctrl4.Top And triangle16_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle16_5" Then
                                    triangle16_5.Enabled = True
                                    triangle16_5.Top = triangle16_2.Top
                                    triangle16_5.Left = triangle16_2.Left
                                    triangle16_5.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for a left-of-anchor dock: the first row pairs the anchor's left digit
            ' chiffre2g with this piece's right digit chiffre1d, mirroring the first form.
            If trg2 = 1 Then
                Dim calculseul7 As New calculseul
                calculseul7.Show()

                If operation = 1 Then
                    calculseul7.chiffre1.Text = chiffre2g
                    calculseul7.chiffre2.Text = chiffre1d
                    calculseul7.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul7.chiffre1.Text = chiffre2g
                        calculseul7.chiffre2.Text = chiffre1d
                    Else
                        calculseul7.chiffre1.Text = chiffre1d
                        calculseul7.chiffre2.Text = chiffre2g
                    End If
                    calculseul7.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul7.chiffre1.Text = chiffre2g
                        calculseul7.chiffre2.Text = chiffre1d
                    Else
                        calculseul7.chiffre1.Text = chiffre1d
                        calculseul7.chiffre2.Text = chiffre2g
                    End If
                    calculseul7.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul7.chiffre1.Text = chiffre2g
                        calculseul7.chiffre2.Text = chiffre1d
                    Else
                        calculseul7.chiffre1.Text = chiffre1d
                        calculseul7.chiffre2.Text = chiffre2g
                    End If
                    calculseul7.signe1.Text = ":"
                End If

                ' The second row pairs chiffre3d from the neighbour at Left - 30 with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul7.chiffre3.Text = chiffre3d
                        calculseul7.chiffre4.Text = chiffre1g
                        calculseul7.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul7.chiffre3.Text = chiffre3d
                            calculseul7.chiffre4.Text = chiffre1g
                        Else
                            calculseul7.chiffre3.Text = chiffre1g
                            calculseul7.chiffre4.Text = chiffre3d
                        End If
                        calculseul7.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul7.chiffre3.Text = chiffre3d
                            calculseul7.chiffre4.Text = chiffre1g
                        Else
                            calculseul7.chiffre3.Text = chiffre1g
                            calculseul7.chiffre4.Text = chiffre3d
                        End If
                        calculseul7.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul7.chiffre3.Text = chiffre3d
                            calculseul7.chiffre4.Text = chiffre1g
                        Else
                            calculseul7.chiffre3.Text = chiffre1g
                            calculseul7.chiffre4.Text = chiffre3d
                        End If
                        calculseul7.signe2.Text = ":"
                    End If
                End If

                ' The third row reuses chiffre4h and chiffre1b as in the first form.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul7.chiffre5.Text = chiffre4h
                        calculseul7.chiffre6.Text = chiffre1b
                        calculseul7.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul7.chiffre5.Text = chiffre4h
                            calculseul7.chiffre6.Text = chiffre1b
                        Else
                            calculseul7.chiffre5.Text = chiffre1b
                            calculseul7.chiffre6.Text = chiffre4h
                        End If
                        calculseul7.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul7.chiffre5.Text = chiffre4h
                            calculseul7.chiffre6.Text = chiffre1b
                        Else
                            calculseul7.chiffre5.Text = chiffre1b
                            calculseul7.chiffre6.Text = chiffre4h
                        End If
                        calculseul7.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul7.chiffre5.Text = chiffre4h
                            calculseul7.chiffre6.Text = chiffre1b
                        Else
                            calculseul7.chiffre5.Text = chiffre1b
                            calculseul7.chiffre6.Text = chiffre4h
                        End If
                        calculseul7.signe3.Text = ":"
                    End If
                End If
                ' Same "/" filling as the first form, driven by trd2 and trh2.
                If trd2 = 0 Then
                    calculseul7.chiffre3.Text = "/"
                    calculseul7.chiffre4.Text = "/"
                    calculseul7.resultat2.Text = "/"
                    calculseul7.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul7.chiffre5.Text = "/"
                    calculseul7.chiffre6.Text = "/"
                    calculseul7.resultat3.Text = "/"
                    calculseul7.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul7.total.Text = "/"
                    calculseul7.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseul7.m1.Text = nombrechiffre & " x"
                    calculseul7.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul7.m3.Text = nombrechiffre & " x"
                        calculseul7.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul7.m5.Text = nombrechiffre & " x"
                        calculseul7.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third attempt, run only when neither side dock took place. The anchor lies below the
        ' piece, so the piece's Top plus 53 must land within 10 pixels of the anchor's Top, and
        ' the anchor's top side (h) must carry code 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Example: an anchor at Left 200, Top 100 and a drop at Left 204,
                                ' Top 40 give (40 - 100) + 53 = -7 and 4, inside the window, so
                                ' the piece snaps to Top 47, Left 200.
                                If ((triangle16_5.Top - ctrl.Top) + 53 <= 10) And ((triangle16_5.Top - ctrl.Top) + 53 >= -10) And (triangle16_5.Left - ctrl.Left <= 10) And (triangle16_5.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        ' Top is set exactly 53 above the anchor, so the later
                                        ' Left ± 30 side tests and the occupancy check see the
                                        ' snapped position.
                                        triangle16_5.Top = ctrl.Top - 53
                                        triangle16_5.Left = ctrl.Left
                                        triangle16_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle16_5.Top = triangle16_2.Top
                                        triangle16_5.Left = triangle16_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbours of the snapped piece: a triangle at Left - 30 is read through its
            ' right side (d, codes 3 or 4) into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle16_5.Left - 30) = ctrl2.Left And triangle16_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle16_5.Top = triangle16_2.Top
                                            triangle16_5.Left = triangle16_2.Left
                                            triangle16_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A triangle at Left + 30 is read through its left side (g, codes 1 or 4) into
            ' chiffre3g. Both side checks raise the same trd3 flag.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If (triangle16_5.Left + 30) = ctrl3.Left And triangle16_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle16_5.Top = triangle16_2.Top
                                            triangle16_5.Left = triangle16_2.Left
                                            triangle16_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Occupancy check for the above-anchor spot, using the same rule and self-exclusion as
            ' the earlier two.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle16_5.Top = ctrl4.Top And triangle16_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle16_5" Then
                                    triangle16_5.Enabled = True
                                    triangle16_5.Top = triangle16_2.Top
                                    triangle16_5.Left = triangle16_2.Left
                                    triangle16_5.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the above-anchor dock: the first row pairs the anchor's top digit chiffre2h
            ' with this piece's bottom digit chiffre1b.
            If trg3 = 1 Then
                Dim calculseul8 As New calculseul
                calculseul8.Show()

                If operation = 1 Then
                    calculseul8.chiffre1.Text = chiffre2h
                    calculseul8.chiffre2.Text = chiffre1b
                    calculseul8.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul8.chiffre1.Text = chiffre2h
                        calculseul8.chiffre2.Text = chiffre1b
                    Else
                        calculseul8.chiffre1.Text = chiffre1b
                        calculseul8.chiffre2.Text = chiffre2h
                    End If
                    calculseul8.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul8.chiffre1.Text = chiffre2h
                        calculseul8.chiffre2.Text = chiffre1b
                    Else
                        calculseul8.chiffre1.Text = chiffre1b
                        calculseul8.chiffre2.Text = chiffre2h
                    End If
                    calculseul8.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul8.chiffre1.Text = chiffre2h
                        calculseul8.chiffre2.Text = chiffre1b
                    Else
                        calculseul8.chiffre1.Text = chiffre1b
                        calculseul8.chiffre2.Text = chiffre2h
                    End If
                    calculseul8.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul8.chiffre3.Text = chiffre3d
                        calculseul8.chiffre4.Text = chiffre1g
                        calculseul8.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul8.chiffre3.Text = chiffre3d
                            calculseul8.chiffre4.Text = chiffre1g
                        Else
                            calculseul8.chiffre3.Text = chiffre1g
                            calculseul8.chiffre4.Text = chiffre3d
                        End If
                        calculseul8.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul8.chiffre3.Text = chiffre3d
                            calculseul8.chiffre4.Text = chiffre1g
                        Else
                            calculseul8.chiffre3.Text = chiffre1g
                            calculseul8.chiffre4.Text = chiffre3d
                        End If
                        calculseul8.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul8.chiffre3.Text = chiffre3d
                            calculseul8.chiffre4.Text = chiffre1g
                        Else
                            calculseul8.chiffre3.Text = chiffre1g
                            calculseul8.chiffre4.Text = chiffre3d
                        End If
                        calculseul8.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul8.chiffre5.Text = chiffre4h
                        calculseul8.chiffre6.Text = chiffre1b
                        calculseul8.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul8.chiffre5.Text = chiffre4h
                            calculseul8.chiffre6.Text = chiffre1b
                        Else
                            calculseul8.chiffre5.Text = chiffre1b
                            calculseul8.chiffre6.Text = chiffre4h
                        End If
                        calculseul8.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul8.chiffre5.Text = chiffre4h
                            calculseul8.chiffre6.Text = chiffre1b
                        Else
                            calculseul8.chiffre5.Text = chiffre1b
                            calculseul8.chiffre6.Text = chiffre4h
                        End If
                        calculseul8.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul8.chiffre5.Text = chiffre4h
                            calculseul8.chiffre6.Text = chiffre1b
                        Else
                            calculseul8.chiffre5.Text = chiffre1b
                            calculseul8.chiffre6.Text = chiffre4h
                        End If
                        calculseul8.signe3.Text = ":"
                    End If
                End If

                ' Rows without a neighbour become "/" as in the other two forms, here driven by
                ' trd3 and trh3.
                If trd3 = 0 Then
                    calculseul8.chiffre3.Text = "/"
                    calculseul8.chiffre4.Text = "/"
                    calculseul8.resultat2.Text = "/"
                    calculseul8.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul8.chiffre5.Text = "/"
                    calculseul8.chiffre6.Text = "/"
                    calculseul8.resultat3.Text = "/"
                    calculseul8.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul8.total.Text = "/"
                    calculseul8.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseul8.m1.Text = nombrechiffre & " x"
                    calculseul8.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul8.m3.Text = nombrechiffre & " x"
                        calculseul8.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul8.m5.Text = nombrechiffre & " x"
                        calculseul8.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Any of the three docks counts as one placed piece, so compteurtriangle is incremented
        ' and shown in compteur. The early Exit Sub paths above never reach this step.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' With no dock at all, the piece is returned to triangle16_2's coordinates. Its Enabled
        ' state is not touched here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle16_5.Top = triangle16_2.Top
            triangle16_5.Left = triangle16_2.Left
        End If
    End Sub
End Class
