' Handles the release of the draggable triangle piece triangle27_2 on Panel1. It tries to snap the
' piece against a triangle that is already placed, and checks that each touching edge carries a
' compatible colour code. It then opens a calculseul form with one arithmetic exercise for each
' matched edge. Three placements are tried in order: to the right of a placed triangle, to its
' left, then below it, and a later one is tried only when the earlier ones found no anchor.
' Results pass between steps through shared fields: couleur1 or chiffre is set before calling
' couleur_triangle or chiffrage, and couleur or chiffreg/chiffred/chiffreb is read right after. A
' clash or an overlap sends the piece back to triangle27_1's position and ends the handler, while
' a successful snap increments the placement counter.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle27_2. Every path ends in one of two ways:
    ''' the piece is snapped and disabled, or it is moved back onto triangle27_1's position. The
    ''' loop variables a to i and the name fields triangle to triangle4 are not declared in this
    ''' method, so they are shared with the rest of the class.
    ''' </summary>
    Private Sub triangle27_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle27_2.MouseUpEvent

        ' The right button hides this control and brings triangle27_3 to the front. The rest of the
        ' method does not run.
        If e.button = vbRightButton Then
            triangle27_2.Visible = False
            triangle27_3.Visible = True
            triangle27_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button (value 1) clears _mouseDown, but the snapping logic below runs for
        ' any button other than the right one.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are cleared on every release so a previous drop cannot leak into this
        ' one. In each of the three passes, trg marks the anchor match, trd the second neighbour
        ' and trh the third neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers on this piece's three sides: 7 on the left (g), 4 on the right (d)
        ' and 5 on the h side. Each exercise pairs one of them with the number read from the
        ' touching side of a neighbour.
        chiffre1g = 7
        chiffre1d = 4
        chiffre1h = 5
        ' Pass 1 looks for a placed triangle that this piece can sit directly to the right of.
        ' Only suffixes 1, 3 and 5 of triangles 1 to 61 are tried as anchors, and each name is
        ' found by scanning all of Panel1.Controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' This builds names such as triangle12_3. Mid(triangle, 9, 12) drops the eight
                ' letters of "triangle" and keeps what follows, so that example gives coul12_3d
                ' below.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled triangle counts as already placed. The piece must also be
                        ' higher than one triangle height above socle1's top; if it is dropped
                        ' lower, no anchor in this pass can match.
                        If ctrl.enabled = False And triangle27_2.Top < (socle1.Top - triangle1_1.Height) Then
                            ' couleur_triangle runs with the anchor's right-side (d) code for
                            ' every placed candidate, before the distance test, so couleur always
                            ' reflects the candidate being examined.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap zone is ten pixels either way around the spot 30 pixels
                            ' right of the anchor. Example: an anchor at Left 100, Top 200 and a
                            ' piece dropped at Left 137, Top 195 give 137-130 = 7 and 195-200 =
                            ' -5. Both are in range, so the piece snaps to Left 130, Top 200.
                            If triangle27_2.Top - ctrl.Top <= 10 And _
                                triangle27_2.Top - ctrl.Top >= -10 And _
                                triangle27_2.Left - (ctrl.Left + 30) <= 10 And _
                                triangle27_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' A right side accepts codes 1 and 4, a left side accepts 3 or 4,
                                ' and a b side accepts 2 or 4, so code 4 fits every side. Any
                                ' other code inside the snap zone is a clash.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' The anchor's right number becomes the first operand of row 1
                                    ' and is paired with chiffre1g, because the anchor's right
                                    ' edge touches this piece's left edge.
                                    chiffre2d = chiffred 'chiffre gauche mobile

                                    ' The snap copies the anchor's Top exactly. The neighbour
                                    ' tests below use strict equality on positions, so they depend
                                    ' on this exact alignment.
                                    triangle27_2.Top = ctrl.Top
                                    triangle27_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is the same state
                                    ' that every candidate test in this method reads.
                                    triangle27_2.enabled = False
                                    trg1 = 1
                                Else
                                    ' On a clash the piece goes back onto triangle27_1 and the
                                    ' handler ends without opening a form or counting a placement.
                                    triangle27_2.Top = triangle27_1.Top
                                    triangle27_2.Left = triangle27_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next
        ' The second neighbour in pass 1 is a placed triangle exactly 30 pixels to the right on
        ' the same row, and its left (g) side must be 3 or 4. If there is none, trd1 stays 0 and
        ' row 2 of the form is blanked later.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    ' This uses the same name-by-scan lookup as the anchor search, and it only
                    ' considers placed odd-suffix triangles.
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle27_2.Left + 30 = ctrl2.Left And triangle27_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg  'chiffre droite fixe
                                        trd1 = 1
                                    Else
                                        ' The piece was already disabled by the snap, so it is
                                        ' re-enabled as well as moved back, which makes it
                                        ' draggable again.
                                        triangle27_2.Top = triangle27_1.Top
                                        triangle27_2.Left = triangle27_1.Left
                                        triangle27_2.enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' The third neighbour in pass 1 is a placed triangle exactly 53 pixels above at the same
        ' Left, and its b side must be 2 or 4. Its number goes to chiffre4b and is paired with
        ' chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' Example: with the piece snapped at Top 200, Left 130, only a
                                ' triangle at Top 147, Left 130 qualifies.
                                If triangle27_2.Top - 53 = ctrl3.Top And triangle27_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb 'chiffre bas fixe
                                        trh1 = 1
                                    Else
                                        triangle27_2.Top = triangle27_1.Top
                                        triangle27_2.Left = triangle27_1.Left
                                        triangle27_2.enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This guard rejects overlaps. A placed triangle with suffix 2, 4 or 6 at exactly the
        ' piece's position means the spot is taken. The name test skips triangle27_2 itself, which
        ' has an even suffix and is now disabled at that same position. The guard runs whether or
        ' not pass 1 snapped.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.enabled = False Then

                            If triangle27_2.Top = ctrl4.Top And triangle27_2.Left = ctrl4.Left And ctrl4.Name <> "triangle27_2" Then
                                triangle27_2.enabled = True
                                triangle27_2.Top = triangle27_1.Top
                                triangle27_2.Left = triangle27_1.Left
                                triangle27_2.enabled = True
                                Exit Sub
                            End If

                        End If
                    End If

                Next
            Next
        Next

        ' The exercise form for pass 1 is built only when an anchor matched.
        If trg1 = 1 Then

            ' A new calculseul instance is created and shown modelessly for each successful drop,
            ' before its fields are filled, so several exercise forms can be open at once.
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            ' operation selects the arithmetic: 1 is addition, 2 subtraction, 3 multiplication and
            ' 4 division, matching the sign written in each branch. Any other value leaves row 1's
            ' operands and sign as the form sets them.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            Else : If operation = 2 Then
                    ' For subtraction the larger value is written first, so the exercise never
                    ' asks for a negative result. For example, chiffre2d 3 against chiffre1g 7
                    ' shows 7 - 3. Equal values take the Else branch, which displays the same
                    ' numbers.
                    If chiffre2d > chiffre1g Then
                        calculseul1.chiffre1.Text = chiffre2d
                        calculseul1.chiffre2.Text = chiffre1g
                    Else
                        calculseul1.chiffre1.Text = chiffre1g
                        calculseul1.chiffre2.Text = chiffre2d
                    End If
                    calculseul1.signe1.Text = "-"
                Else : If operation = 3 Then
                        Randomize()
                        ' Randomize reseeds from the timer. Rnd returns a value in [0, 1), so
                        ' 2*Rnd()+1 lies in [1, 3) and Int gives 1 or 2: Rnd 0.3 gives Int(1.6) =
                        ' 1, and Rnd 0.8 gives Int(2.6) = 2. Only the display order of the factors
                        ' is random.
                        mul = Int((2 * Rnd() + 1))
                        If mul = 1 Then
                            calculseul1.chiffre1.Text = chiffre2d
                            calculseul1.chiffre2.Text = chiffre1g
                        Else
                            calculseul1.chiffre1.Text = chiffre1g
                            calculseul1.chiffre2.Text = chiffre2d
                        End If
                        calculseul1.signe1.Text = "x"
                    Else : If operation = 4 Then
                            ' Division orders its operands the same way as subtraction, with the
                            ' larger one first.
                            If chiffre2d > chiffre1g Then
                                calculseul1.chiffre1.Text = chiffre2d
                                calculseul1.chiffre2.Text = chiffre1g
                            Else
                                calculseul1.chiffre1.Text = chiffre1g
                                calculseul1.chiffre2.Text = chiffre2d
                            End If
                            calculseul1.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Row 2 pairs the right neighbour's left number chiffre3g with this piece's right
            ' number chiffre1d (4), using the same ordering rule for each operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                Else : If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calculseul1.chiffre3.Text = chiffre3g
                            calculseul1.chiffre4.Text = chiffre1d
                        Else
                            calculseul1.chiffre3.Text = chiffre1d
                            calculseul1.chiffre4.Text = chiffre3g
                        End If
                        calculseul1.signe2.Text = "-"
                    Else : If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd() + 1))
                            If mul = 1 Then
                                calculseul1.chiffre3.Text = chiffre3g
                                calculseul1.chiffre4.Text = chiffre1d
                            Else
                                calculseul1.chiffre3.Text = chiffre1d
                                calculseul1.chiffre4.Text = chiffre3g
                            End If
                            calculseul1.signe2.Text = "x"
                        Else : If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    calculseul1.chiffre3.Text = chiffre3g
                                    calculseul1.chiffre4.Text = chiffre1d
                                Else
                                    calculseul1.chiffre3.Text = chiffre1d
                                    calculseul1.chiffre4.Text = chiffre3g
                                End If
                                calculseul1.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' Row 3 pairs chiffre4b from the triangle above with this piece's chiffre1h (5).
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                Else : If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul1.chiffre5.Text = chiffre4b
                            calculseul1.chiffre6.Text = chiffre1h
                        Else
                            calculseul1.chiffre5.Text = chiffre1h
                            calculseul1.chiffre6.Text = chiffre4b
                        End If
                        calculseul1.signe3.Text = "-"
                    Else : If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd() + 1))
                            If mul = 1 Then
                                calculseul1.chiffre5.Text = chiffre4b
                                calculseul1.chiffre6.Text = chiffre1h
                            Else
                                calculseul1.chiffre5.Text = chiffre1h
                                calculseul1.chiffre6.Text = chiffre4b
                            End If
                            calculseul1.signe3.Text = "x"
                        Else : If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    calculseul1.chiffre5.Text = chiffre4b
                                    calculseul1.chiffre6.Text = chiffre1h
                                Else
                                    calculseul1.chiffre5.Text = chiffre1h
                                    calculseul1.chiffre6.Text = chiffre4b
                                End If
                                calculseul1.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' A row with no neighbour shows "/" and its result box is disabled, so only rows with
            ' a real touching edge can be answered.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' When only the anchor edge matched there is nothing to add up, so the total box is
            ' also blanked and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand in a used row gets a multiplier prefix built
            ' from nombrechiffre; for example, nombrechiffre 3 gives "3 x". Rows blanked above get
            ' no prefix.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        ' Pass 2 runs only when pass 1 found no anchor. The piece is tried to the left of a placed
        ' triangle, at its Left minus 30, and the anchor's left (g) side must carry code 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.enabled = False And triangle27_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 100, Top 200 and a piece at Left 64,
                                ' Top 206 give 64-70 = -6 and 206-200 = 6, both within ten, so the
                                ' piece snaps to Left 70, Top 200.
                                If triangle27_2.Top - ctrl.Top <= 10 And _
                                    triangle27_2.Top - ctrl.Top >= -10 And _
                                    triangle27_2.Left - (ctrl.Left - 30) <= 10 And _
                                    triangle27_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' Here the anchor's left number meets this piece's right
                                        ' side, so chiffre2g is later paired with chiffre1d.
                                        chiffre2g = chiffreg 'chiffre gauche mobile
                                        triangle27_2.Top = ctrl.Top
                                        triangle27_2.Left = ctrl.Left - 30
                                        triangle27_2.enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and it is not
                                        ' reset anywhere in this method.
                                        gauche = 1
                                    Else
                                        triangle27_2.Top = triangle27_1.Top
                                        triangle27_2.Left = triangle27_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' The second neighbour in pass 2 is a placed triangle exactly 30 pixels to the left on
            ' the same row, and its right (d) code must be 1 or 4. Its number is paired with
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle27_2.Left - 30 = ctrl2.Left And triangle27_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred  'chiffre droite fixe
                                            trd2 = 1
                                        Else
                                            ' As in pass 1, a clash after the snap re-enables the
                                            ' piece while returning it.
                                            triangle27_2.Top = triangle27_1.Top
                                            triangle27_2.Left = triangle27_1.Left
                                            triangle27_2.enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' The third neighbour in pass 2 uses the same above-by-53 test and the same chiffre4b
            ' field as pass 1, so row 3 is built the same way.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle27_2.Top - 53 = ctrl3.Top And triangle27_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb 'chiffre bas fixe
                                            trh2 = 1
                                        Else
                                            triangle27_2.Top = triangle27_1.Top
                                            triangle27_2.Left = triangle27_1.Left
                                            triangle27_2.enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' This is the same overlap guard as in pass 1. It runs whenever pass 1 found nothing,
            ' whether or not pass 2 snapped.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle27_2.Top = ctrl4.Top And triangle27_2.Left = ctrl4.Left And ctrl4.Name <> "triangle27_2" Then
                                    triangle27_2.enabled = True
                                    triangle27_2.Top = triangle27_1.Top
                                    triangle27_2.Left = triangle27_1.Left
                                    triangle27_2.enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' In the pass 2 form, row 1 is chiffre2g with chiffre1d, row 2 is chiffre3d with
            ' chiffre1g, and row 3 is chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                ' The operation branches repeat pass 1's ordering: operands as given for "+", the
                ' larger one first for "-" and ":", and a random order for "x".
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                Else : If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            calculseul2.chiffre1.Text = chiffre2g
                            calculseul2.chiffre2.Text = chiffre1d
                        Else
                            calculseul2.chiffre1.Text = chiffre1d
                            calculseul2.chiffre2.Text = chiffre2g
                        End If
                        calculseul2.signe1.Text = "-"
                    Else : If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd() + 1))
                            If mul = 1 Then
                                calculseul2.chiffre1.Text = chiffre2g
                                calculseul2.chiffre2.Text = chiffre1d
                            Else
                                calculseul2.chiffre1.Text = chiffre1d
                                calculseul2.chiffre2.Text = chiffre2g
                            End If
                            calculseul2.signe1.Text = "x"
                        Else : If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calculseul2.chiffre1.Text = chiffre2g
                                    calculseul2.chiffre2.Text = chiffre1d
                                Else
                                    calculseul2.chiffre1.Text = chiffre1d
                                    calculseul2.chiffre2.Text = chiffre2g
                                End If
                                calculseul2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 here takes chiffre3d from the left neighbour and pairs it with this
                ' piece's left number 7.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    Else : If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul2.chiffre3.Text = chiffre3d
                                calculseul2.chiffre4.Text = chiffre1g
                            Else
                                calculseul2.chiffre3.Text = chiffre1g
                                calculseul2.chiffre4.Text = chiffre3d
                            End If
                            calculseul2.signe2.Text = "-"
                        Else : If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd() + 1))
                                If mul = 1 Then
                                    calculseul2.chiffre3.Text = chiffre3d
                                    calculseul2.chiffre4.Text = chiffre1g
                                Else
                                    calculseul2.chiffre3.Text = chiffre1g
                                    calculseul2.chiffre4.Text = chiffre3d
                                End If
                                calculseul2.signe2.Text = "x"
                            Else : If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculseul2.chiffre3.Text = chiffre3d
                                        calculseul2.chiffre4.Text = chiffre1g
                                    Else
                                        calculseul2.chiffre3.Text = chiffre1g
                                        calculseul2.chiffre4.Text = chiffre3d
                                    End If
                                    calculseul2.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 reuses chiffre4b, which the above-neighbour test of this pass fills.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    Else : If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calculseul2.chiffre5.Text = chiffre4b
                                calculseul2.chiffre6.Text = chiffre1h
                            Else
                                calculseul2.chiffre5.Text = chiffre1h
                                calculseul2.chiffre6.Text = chiffre4b
                            End If
                            calculseul2.signe3.Text = "-"
                        Else : If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd() + 1))
                                If mul = 1 Then
                                    calculseul2.chiffre5.Text = chiffre4b
                                    calculseul2.chiffre6.Text = chiffre1h
                                Else
                                    calculseul2.chiffre5.Text = chiffre1h
                                    calculseul2.chiffre6.Text = chiffre4b
                                End If
                                calculseul2.signe3.Text = "x"
                            Else : If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        calculseul2.chiffre5.Text = chiffre4b
                                        calculseul2.chiffre6.Text = chiffre1h
                                    Else
                                        calculseul2.chiffre5.Text = chiffre1h
                                        calculseul2.chiffre6.Text = chiffre4b
                                    End If
                                    calculseul2.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Blank rows and the total follow the same rules as in the pass 1 form.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If
        ' Pass 3 is tried only when neither side placement worked. The piece is fitted 53 pixels
        ' below a placed triangle at the same Left, against the anchor's b side, which must be 2
        ' or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.enabled = False And triangle27_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: an anchor at Left 100, Top 200 and a piece at Left 104,
                                ' Top 258 give 258-200-53 = 5 and 104-100 = 4, both within ten, so
                                ' the piece snaps to Top 253, Left 100.
                                If triangle27_2.Top - ctrl.Top - 53 <= 10 And _
                            triangle27_2.Top - ctrl.Top - 53 >= -10 And _
                                triangle27_2.Left - ctrl.Left <= 10 And _
                                triangle27_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' The anchor's b number is paired with chiffre1h, because
                                        ' the anchor's b side touches this piece's h side.
                                        chiffre2b = chiffreb 'chiffre du bas mobile
                                        triangle27_2.Top = ctrl.Top + 53
                                        triangle27_2.Left = ctrl.Left
                                        triangle27_2.enabled = False
                                        trg3 = 1
                                    Else
                                        triangle27_2.Top = triangle27_1.Top
                                        triangle27_2.Left = triangle27_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' The second neighbour in pass 3 is a placed triangle 30 pixels to the left on the
            ' snapped row, with right (d) code 1 or 4. chiffre3d is paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle27_2.Left - 30 = ctrl2.Left And triangle27_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred 'chiffre droite fixe
                                            trd3 = 1
                                        Else
                                            triangle27_2.Top = triangle27_1.Top
                                            triangle27_2.Left = triangle27_1.Left
                                            triangle27_2.enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' The third neighbour in pass 3 is not above the piece but 30 pixels to the right,
            ' with left (g) code 3 or 4. Its number goes to chiffre4g and is paired with
            ' chiffre1d, while the match is still tracked in trh3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle27_2.Left + 30 = ctrl3.Left And triangle27_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg 'chiffre gauche fixe
                                            trh3 = 1
                                        Else
                                            triangle27_2.Top = triangle27_1.Top
                                            triangle27_2.Left = triangle27_1.Left
                                            triangle27_2.enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' The overlap guard runs again here, whenever passes 1 and 2 found no anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.enabled = False Then

                                If triangle27_2.Top = ctrl4.Top And triangle27_2.Left = ctrl4.Left And ctrl4.Name <> "triangle27_2" Then
                                    triangle27_2.enabled = True
                                    triangle27_2.Top = triangle27_1.Top
                                    triangle27_2.Left = triangle27_1.Left
                                    triangle27_2.enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If

                    Next
                Next
            Next
            ' In the pass 3 form, row 1 is chiffre2b with chiffre1h, row 2 is chiffre3d with
            ' chiffre1g, and row 3 is chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b 'haut
                    calculseul3.chiffre2.Text = chiffre1h 'bas
                    calculseul3.signe1.Text = "+"
                Else : If operation = 2 Then
                        If chiffre2b > chiffre1h Then 'haut supérieur au bas
                            calculseul3.chiffre1.Text = chiffre2b
                            calculseul3.chiffre2.Text = chiffre1h
                        Else
                            calculseul3.chiffre1.Text = chiffre1h
                            calculseul3.chiffre2.Text = chiffre2b
                        End If
                        calculseul3.signe1.Text = "-"
                    Else : If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd() + 1))
                            If mul = 1 Then
                                calculseul3.chiffre1.Text = chiffre2b
                                calculseul3.chiffre2.Text = chiffre1h
                            Else
                                calculseul3.chiffre1.Text = chiffre1h
                                calculseul3.chiffre2.Text = chiffre2b
                            End If
                            calculseul3.signe1.Text = "x"
                        Else : If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calculseul3.chiffre1.Text = chiffre2b
                                    calculseul3.chiffre2.Text = chiffre1h
                                Else
                                    calculseul3.chiffre1.Text = chiffre1h
                                    calculseul3.chiffre2.Text = chiffre2b
                                End If
                                calculseul3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 shows the left neighbour's right number against this piece's left number
                ' 7.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d 'droite
                        calculseul3.chiffre4.Text = chiffre1g 'gauche
                        calculseul3.signe2.Text = "+"
                    Else : If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul3.chiffre3.Text = chiffre3d 'droite
                                calculseul3.chiffre4.Text = chiffre1g 'gauche
                            Else
                                calculseul3.chiffre3.Text = chiffre1g
                                calculseul3.chiffre4.Text = chiffre3d
                            End If
                            calculseul3.signe2.Text = "-"
                        Else : If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd() + 1))
                                If mul = 1 Then
                                    calculseul3.chiffre3.Text = chiffre3d
                                    calculseul3.chiffre4.Text = chiffre1g
                                Else
                                    calculseul3.chiffre3.Text = chiffre1g
                                    calculseul3.chiffre4.Text = chiffre3d
                                End If
                                calculseul3.signe2.Text = "x"
                            Else : If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculseul3.chiffre3.Text = chiffre3d
                                        calculseul3.chiffre4.Text = chiffre1g
                                    Else
                                        calculseul3.chiffre3.Text = chiffre1g
                                        calculseul3.chiffre4.Text = chiffre3d
                                    End If
                                    calculseul3.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 uses the right neighbour found by the trh3 test, so its operands are
                ' chiffre4g and chiffre1d (4).
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g 'gauche
                        calculseul3.chiffre6.Text = chiffre1d 'droite
                        calculseul3.signe3.Text = "+"
                    Else : If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calculseul3.chiffre5.Text = chiffre4g
                                calculseul3.chiffre6.Text = chiffre1d
                            Else
                                calculseul3.chiffre5.Text = chiffre1d
                                calculseul3.chiffre6.Text = chiffre4g
                            End If
                            calculseul3.signe3.Text = "-"
                        Else : If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd() + 1))
                                If mul = 1 Then
                                    calculseul3.chiffre5.Text = chiffre4g
                                    calculseul3.chiffre6.Text = chiffre1d
                                Else
                                    calculseul3.chiffre5.Text = chiffre1d
                                    calculseul3.chiffre6.Text = chiffre4g
                                End If
                                calculseul3.signe3.Text = "x"
                            Else : If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        calculseul3.chiffre5.Text = chiffre4g
                                        calculseul3.chiffre6.Text = chiffre1d
                                    Else
                                        calculseul3.chiffre5.Text = chiffre1d
                                        calculseul3.chiffre6.Text = chiffre4g
                                    End If
                                    calculseul3.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' The blanking and multiplier rules are the same as in the other two forms.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' When no pass found an anchor, the piece moves back onto triangle27_1. Its enabled state
        ' is left alone, because no pass disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle27_2.Top = triangle27_1.Top
            triangle27_2.Left = triangle27_1.Left
        End If
        ' At most one pass can set its trg flag, since each later pass requires the earlier flags
        ' to be 0. The counter therefore grows by one per successful drop and is shown in the
        ' compteur label.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1 'compteur d'up
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
