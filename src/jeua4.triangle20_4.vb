' Handles the release of the draggable picture control triangle20_4 on Panel1, trying to lock it
' beside an already placed (disabled) piece and building a calculation exercise from the touching
' edges. Three placements are tried in turn: right of a placed piece, left of it, then under it,
' each later one only if the earlier ones snapped nothing. A snap disables the control, probes its
' two other neighbours at exact pixel offsets, rejects overlaps, and opens a calculseul form with
' one operand pair per touching edge. Shared variables trg1 to trh3, the chiffre values and
' couleur carry state between this handler and couleur_triangle and chiffrage.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse button release over triangle20_4. Button 2 swaps the control for
    ''' triangle20_5 and stops; any other button goes through the snap attempts. Every rejection
    ''' path puts the control back at triangle20_1's position and leaves with Exit Sub, so no
    ''' exercise form opens and compteurtriangle is not incremented for that drop.
    ''' </summary>
    Private Sub triangle20_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle20_4.MouseUpEvent
        ' Button 2 is the right mouse button. The piece is swapped for triangle20_5, which is
        ' brought to the front so it is drawn above the other pieces on the panel; no snapping or
        ' counting happens on this path.
        If e.button = 2 Then
            triangle20_4.Visible = False
            triangle20_5.Visible = True
            triangle20_5.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears _mouseDown, but the snapping logic below runs for any
        ' button except 2.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags record, per placement try, whether the main snap (trg), the second edge
        ' (trd) and the third edge (trh) matched. They are shared variables, so they are cleared
        ' on each release; otherwise results from an earlier drop could open a form or bump the
        ' counter now.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' Fixed side values of this piece, read by the operand pairs below: chiffre1g is always
        ' paired with a neighbour's d-side value, chiffre1d with a g-side value and chiffre1h with
        ' a b-side value, in all three tries.
        chiffre1g = 7
        chiffre1d = 1
        chiffre1h = 7


        ' First try: snap to the right of a placed piece. Candidates are named triangleA_B with A
        ' from 1 to 61 and B in 1, 3, 5; the even suffixes are only used by the overlap test
        ' further down, and triangle20_4 itself is never a candidate here because its suffix is
        ' even.
        For a = 1 To 61 'triangles intéressants connus
            For b = 1 To 5 Step 2
                ' Each built name is compared against every control on Panel1, so this is a 61 by
                ' 3 scan over the whole panel; a name that matches no control simply does nothing.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count, disabled meaning already locked in place.
                        ' The Top test stops drops at or below socle1.Top minus one triangle1_1
                        ' height from snapping, e.g. with socle1.Top 400 and a height of 50 only a
                        ' Top under 350 qualifies.
                        If ctrl.Enabled = False And triangle20_4.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle7_3" gives "7_3" and couleur1 becomes "coul7_3d".
                            ' couleur_triangle is called with couleur1 freshly set, and the test
                            ' below reads couleur as left by that call, so the order matters.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" 'triangle fin de chaque resultat
                            couleur_triangle()

                            ' Snap window of plus or minus 10 pixels around the spot 30 pixels
                            ' right of the candidate at the same Top. Example: candidate at Left
                            ' 100, Top 200 and this piece dropped at Left 137, Top 195 gives
                            ' offsets 7 and -5, both inside, so it snaps to Left 130, Top 200.
                            If triangle20_4.Top - ctrl.Top <= 10 And triangle20_4.Top - ctrl.Top >= -10 And triangle20_4.Left - (ctrl.Left + 30) <= 10 And triangle20_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Couleur 3 or 4 accepts a neighbour on this side; the d-side test
                                ' uses 3 or 4, the g-side 2 or 4 and the b-side 1 or 4, so 4 is
                                ' accepted on every side.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre is built with the same key as couleur1; chiffred,
                                    ' read right after chiffrage, is kept in chiffre2d as the
                                    ' neighbour's operand for the first row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset matters: the neighbour and
                                    ' overlap tests below compare coordinates with strict
                                    ' equality, so any leftover pixel error would make them miss.
                                    triangle20_4.Top = ctrl.Top
                                    triangle20_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as locked, the same state the
                                    ' scans use to recognise placed pieces, and it stays locked
                                    ' unless a later check rejects the drop.
                                    triangle20_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A near but rejected side sends the piece back to
                                    ' triangle20_1's position, and Exit Sub skips every later try,
                                    ' so a mismatched drop ends here without trying the left or
                                    ' under placements.
                                    triangle20_4.Top = triangle20_1.Top
                                    triangle20_4.Left = triangle20_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        'ligne 1 à droite

        If trg1 = 1 Then
            ' Second edge after a right snap: a placed piece exactly 30 pixels further right at
            ' the same Top touches this piece, and its g-side entry is checked. No tolerance is
            ' used, because both pieces now sit on snapped coordinates.
            For c = 1 To 61 'triangles intéressants connus 
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" 'triangle début de chaque resultat
                                couleur_triangle()


                                If triangle20_4.Left + 30 = ctrl2.Left And triangle20_4.Top = ctrl2.Top Then
                                    ' Accepted with couleur 2 or 4; the value read from chiffreg
                                    ' becomes chiffre3g and trd1 switches on the second row of the
                                    ' form.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejection here also restores Enabled, because the piece
                                        ' was already disabled by the snap and must be draggable
                                        ' again.
                                        triangle20_4.Top = triangle20_1.Top
                                        triangle20_4.Left = triangle20_1.Left
                                        triangle20_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        If trg1 = 1 Then
            ' Third edge after a right snap: a placed piece whose Top is 53 pixels smaller at the
            ' same Left, so directly above, is checked on its b-side with couleur 1 or 4.
            For f = 1 To 61 'triangles intéressants connus  HAUT
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b" 'triangle début de chaque resultat
                                couleur_triangle()

                                If triangle20_4.Top - 53 = ctrl3.Top And triangle20_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds the third row and is written by both the
                                        ' first and the second try.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle20_4.Top = triangle20_1.Top
                                        triangle20_4.Left = triangle20_1.Left
                                        triangle20_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap test: a disabled even-suffixed control (B in 2, 4, 6) at exactly this position
        ' means the spot is taken, so the drop is undone. The name check excludes triangle20_4
        ' itself, which is disabled after a snap and would otherwise always collide with its own
        ' position.
        For h = 1 To 61 ' triangles intéressants de la ligne 61

            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle20_4.Top = ctrl4.Top And triangle20_4.Left = ctrl4.Left And ctrl4.Name <> "triangle20_4" Then
                                triangle20_4.Enabled = True
                                triangle20_4.Top = triangle20_1.Top
                                triangle20_4.Left = triangle20_1.Left
                                triangle20_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Only a right snap builds an exercise here. A new calculseul form is created and shown
        ' for each successful drop, and its rows are filled after Show.
        If trg1 = 1 Then
            Dim calcul_seul As New calculseul
            calcul_seul.Show()
            ' operation selects the exercise: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division; any other value leaves the first row's operands and sign unset.
            If operation = 1 Then 'addition
                calcul_seul.chiffre1.Text = chiffre2d
                calcul_seul.chiffre2.Text = chiffre1g
                calcul_seul.signe1.Text = "+"


            Else
                If operation = 2 Then ' soustraction
                    ' For subtraction the larger value goes first, e.g. chiffre2d 3 against
                    ' chiffre1g 7 shows 7 - 3; on a tie the else branch puts chiffre1g first,
                    ' which gives the same display.
                    If chiffre2d > chiffre1g Then
                        calcul_seul.chiffre1.Text = chiffre2d
                        calcul_seul.chiffre2.Text = chiffre1g
                    Else
                        calcul_seul.chiffre1.Text = chiffre1g
                        calcul_seul.chiffre2.Text = chiffre2d
                    End If

                    calcul_seul.signe1.Text = "-"

                Else
                    If operation = 3 Then ' multiplication
                        Randomize()
                        ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int
                        ' gives 1 or 2 with equal chance, e.g. Rnd 0.62 gives 2.24 and mul 2,
                        ' which shows chiffre1g first. The order does not change the product.
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calcul_seul.chiffre1.Text = chiffre2d
                            calcul_seul.chiffre2.Text = chiffre1g
                        Else
                            calcul_seul.chiffre1.Text = chiffre1g
                            calcul_seul.chiffre2.Text = chiffre2d
                        End If
                        calcul_seul.signe1.Text = "x"
                    Else
                        If operation = 4 Then ' division

                            ' Division uses the same larger-first rule as subtraction, so the
                            ' first operand is never the smaller value.
                            If chiffre2d > chiffre1g Then
                                calcul_seul.chiffre1.Text = chiffre2d
                                calcul_seul.chiffre2.Text = chiffre1g
                            Else
                                calcul_seul.chiffre1.Text = chiffre1g
                                calcul_seul.chiffre2.Text = chiffre2d

                            End If
                            calcul_seul.signe1.Text = ":"
                        End If

                    End If
                End If
            End If

            ' The second row mirrors the first with chiffre3g and chiffre1d, filled only when trd1
            ' shows a matching right neighbour.
            If trd1 = 1 Then  '2 ème resultat
                If operation = 1 Then 'addition
                    calcul_seul.chiffre3.Text = chiffre3g
                    calcul_seul.chiffre4.Text = chiffre1d
                    calcul_seul.signe2.Text = "+"
                Else
                    If operation = 2 Then ' soustraction
                        If chiffre3g > chiffre1d Then
                            calcul_seul.chiffre3.Text = chiffre3g
                            calcul_seul.chiffre4.Text = chiffre1d
                        Else
                            calcul_seul.chiffre3.Text = chiffre1d
                            calcul_seul.chiffre4.Text = chiffre3g
                        End If
                        calcul_seul.signe2.Text = "-"
                    Else
                        If operation = 3 Then ' multiplication
                            Randomize()
                            mul = CInt(Int(2 * Rnd() + 1))
                            If mul = 1 Then
                                calcul_seul.chiffre3.Text = chiffre3g
                                calcul_seul.chiffre4.Text = chiffre1d
                            Else
                                calcul_seul.chiffre3.Text = chiffre1d
                                calcul_seul.chiffre4.Text = chiffre3g
                            End If
                            calcul_seul.signe2.Text = "x"
                        Else
                            If operation = 4 Then ' division

                                If chiffre3g > chiffre1d Then
                                    calcul_seul.chiffre3.Text = chiffre3g
                                    calcul_seul.chiffre4.Text = chiffre1d
                                Else
                                    calcul_seul.chiffre3.Text = chiffre1d
                                    calcul_seul.chiffre4.Text = chiffre3g

                                End If
                                calcul_seul.signe2.Text = ":"
                            End If

                        End If
                    End If
                End If
            End If

            ' The third row likewise pairs chiffre4b with chiffre1h, filled only when the piece
            ' above matched.
            If trh1 = 1 Then  '3 ème resultat
                If operation = 1 Then 'addition
                    calcul_seul.chiffre5.Text = chiffre4b
                    calcul_seul.chiffre6.Text = chiffre1h
                    calcul_seul.signe3.Text = "+"
                Else
                    If operation = 2 Then ' soustraction
                        If chiffre4b > chiffre1h Then
                            calcul_seul.chiffre5.Text = chiffre4b
                            calcul_seul.chiffre6.Text = chiffre1h
                        Else
                            calcul_seul.chiffre5.Text = chiffre1h
                            calcul_seul.chiffre6.Text = chiffre4b
                        End If
                        calcul_seul.signe3.Text = "-"
                    Else
                        If operation = 3 Then ' multiplication
                            Randomize()
                            mul = CInt(Int(2 * Rnd() + 1))
                            If mul = 1 Then
                                calcul_seul.chiffre5.Text = chiffre4b
                                calcul_seul.chiffre6.Text = chiffre1h
                            Else
                                calcul_seul.chiffre5.Text = chiffre1h
                                calcul_seul.chiffre6.Text = chiffre4b
                            End If
                            calcul_seul.signe3.Text = "x"
                        Else
                            If operation = 4 Then ' division

                                If chiffre4b > chiffre1h Then
                                    calcul_seul.chiffre5.Text = chiffre4b
                                    calcul_seul.chiffre6.Text = chiffre1h
                                Else
                                    calcul_seul.chiffre5.Text = chiffre1h
                                    calcul_seul.chiffre6.Text = chiffre4b

                                End If
                                calcul_seul.signe3.Text = ":"
                            End If

                        End If
                    End If
                End If
            End If

            ' Rows without a touching neighbour show "/" and their result box is disabled, so only
            ' real edges ask for an answer.
            If trd1 = 0 Then
                calcul_seul.chiffre3.Text = "/"
                calcul_seul.chiffre4.Text = "/"
                calcul_seul.resultat2.Text = "/"
                calcul_seul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul_seul.chiffre5.Text = "/"
                calcul_seul.chiffre6.Text = "/"
                calcul_seul.resultat3.Text = "/"
                calcul_seul.resultat3.Enabled = False

            End If

            ' With neither extra edge the total box is disabled too, leaving a single-row
            ' exercise.
            If trd1 = 0 And trh1 = 0 Then
                calcul_seul.total.Text = "/"
                calcul_seul.total.Enabled = False
            End If

            ' When chiffremultiple is 1 each shown operand gets nombrechiffre followed by " x",
            ' e.g. nombrechiffre 3 gives "3 x"; rows 2 and 3 get it only if active, so rows shown
            ' as "/" are left untouched.
            If chiffremultiple = 1 Then
                calcul_seul.m1.Text = nombrechiffre & " x"
                calcul_seul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul_seul.m3.Text = nombrechiffre & " x"
                    calcul_seul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul_seul.m5.Text = nombrechiffre & " x"
                    calcul_seul.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        ' Second try, reached only when the right snap failed: snap to the left of a placed piece,
        ' 30 pixels before its Left, using its g-side with couleur 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61 'triangles intéressants connus
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle20_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" 'triangle début de chaque resultat
                                couleur_triangle()

                                ' Same plus or minus 10 window, now centred on ctrl.Left minus 30,
                                ' e.g. candidate Left 100 and drop Left 63 gives 63 - 70 = -7, so
                                ' the piece snaps to Left 70.
                                If triangle20_4.Top - ctrl.Top <= 10 And triangle20_4.Top - ctrl.Top >= -10 And triangle20_4.Left - (ctrl.Left - 30) <= 10 And triangle20_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle20_4.Top = ctrl.Top
                                        triangle20_4.Left = ctrl.Left - 30
                                        triangle20_4.Enabled = False
                                        trg2 = 1
                                        ' Besides trg2, only this left snap sets gauche to 1.
                                        gauche = 1
                                    Else
                                        triangle20_4.Top = triangle20_1.Top
                                        triangle20_4.Left = triangle20_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a left snap the second edge is a piece a further 30 pixels to the left at the
            ' same Top, checked on its d-side and stored in chiffre3d for the row paired with
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 'triangles intéressants connus
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'triangle début de chaque resultat
                                    couleur_triangle()

                                    If triangle20_4.Left - 30 = ctrl2.Left And triangle20_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle20_4.Top = triangle20_1.Top
                                            triangle20_4.Left = triangle20_1.Left
                                            triangle20_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The third edge is again the piece directly above, 53 pixels higher at the same Left,
            ' through the same b-side test and chiffre4b as in the first try.
            If trg2 = 1 Then
                For f = 1 To 61 'triangles intéressants connus  
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b" 'triangle début de chaque resultat
                                    couleur_triangle()

                                    If triangle20_4.Top - 53 = ctrl3.Top And triangle20_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle20_4.Top = triangle20_1.Top
                                            triangle20_4.Left = triangle20_1.Left
                                            triangle20_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same overlap test as after the first try; on a clash the piece is re-enabled and
            ' returned, and neither the form nor the counter is reached.
            For h = 1 To 61 ' triangles intérressants de la lignbe 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle20_4.Top = ctrl4.Top And triangle20_4.Left = ctrl4.Left And ctrl4.Name <> "triangle20_4" Then
                                    triangle20_4.Enabled = True
                                    triangle20_4.Top = triangle20_1.Top
                                    triangle20_4.Left = triangle20_1.Left
                                    triangle20_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form filling follows the first try, but the pairs are chiffre2g with chiffre1d,
            ' chiffre3d with chiffre1g and chiffre4b with chiffre1h, matching which sides touch
            ' after a left snap.
            If trg2 = 1 Then


                Dim calcul_seul As New calculseul

                calcul_seul.Show()

                If operation = 1 Then 'addition
                    calcul_seul.chiffre1.Text = chiffre2g
                    calcul_seul.chiffre2.Text = chiffre1d
                    calcul_seul.signe1.Text = "+"

                Else
                    If operation = 2 Then ' soustraction
                        ' Example: chiffre2g 9 and chiffre1d 1 show 9 - 1; on a tie the else
                        ' branch is taken and the text is the same.
                        If chiffre2g > chiffre1d Then
                            calcul_seul.chiffre1.Text = chiffre2g
                            calcul_seul.chiffre2.Text = chiffre1d
                        Else
                            calcul_seul.chiffre1.Text = chiffre1d
                            calcul_seul.chiffre2.Text = chiffre2g
                        End If
                        calcul_seul.signe1.Text = "-"
                    Else
                        If operation = 3 Then ' multiplication
                            Randomize()
                            mul = CInt(Int(2 * Rnd() + 1))
                            If mul = 1 Then
                                calcul_seul.chiffre1.Text = chiffre2g
                                calcul_seul.chiffre2.Text = chiffre1d
                            Else
                                calcul_seul.chiffre1.Text = chiffre1d
                                calcul_seul.chiffre2.Text = chiffre2g
                            End If
                            calcul_seul.signe1.Text = "x"
                        Else
                            If operation = 4 Then ' division

                                If chiffre2g > chiffre1d Then
                                    calcul_seul.chiffre1.Text = chiffre2g
                                    calcul_seul.chiffre2.Text = chiffre1d
                                Else
                                    calcul_seul.chiffre1.Text = chiffre1d
                                    calcul_seul.chiffre2.Text = chiffre2g

                                End If
                                calcul_seul.signe1.Text = ":"
                            End If

                        End If
                    End If
                End If
                ' Second row, filled only when the piece further left matched (trd2).
                If trd2 = 1 Then '2 ème conditionresultat
                    If operation = 1 Then 'addition
                        calcul_seul.chiffre3.Text = chiffre3d
                        calcul_seul.chiffre4.Text = chiffre1g
                        calcul_seul.signe2.Text = "+"
                    Else
                        If operation = 2 Then ' soustraction
                            If chiffre3d > chiffre1g Then
                                calcul_seul.chiffre3.Text = chiffre3d
                                calcul_seul.chiffre4.Text = chiffre1g
                            Else
                                calcul_seul.chiffre3.Text = chiffre1g
                                calcul_seul.chiffre4.Text = chiffre3d
                            End If
                            calcul_seul.signe2.Text = "-"
                        Else
                            If operation = 3 Then ' multiplication
                                Randomize()
                                mul = CInt(Int(2 * Rnd() + 1))
                                If mul = 1 Then
                                    calcul_seul.chiffre3.Text = chiffre3d
                                    calcul_seul.chiffre4.Text = chiffre1g
                                Else
                                    calcul_seul.chiffre3.Text = chiffre1g
                                    calcul_seul.chiffre4.Text = chiffre3d
                                End If
                                calcul_seul.signe2.Text = "x"
                            Else
                                If operation = 4 Then ' division

                                    If chiffre3d > chiffre1g Then
                                        calcul_seul.chiffre3.Text = chiffre3d
                                        calcul_seul.chiffre4.Text = chiffre1g
                                    Else
                                        calcul_seul.chiffre3.Text = chiffre1g
                                        calcul_seul.chiffre4.Text = chiffre3d

                                    End If
                                    calcul_seul.signe2.Text = ":"
                                End If

                            End If
                        End If
                    End If
                End If

                ' Third row, filled only when the piece above matched (trh2).
                If trh2 = 1 Then '3ème resultat
                    If operation = 1 Then 'addition
                        calcul_seul.chiffre5.Text = chiffre4b
                        calcul_seul.chiffre6.Text = chiffre1h
                        calcul_seul.signe3.Text = "+"
                    Else
                        If operation = 2 Then ' soustraction
                            If chiffre4b > chiffre1h Then
                                calcul_seul.chiffre5.Text = chiffre4b
                                calcul_seul.chiffre6.Text = chiffre1h
                            Else
                                calcul_seul.chiffre5.Text = chiffre1h
                                calcul_seul.chiffre6.Text = chiffre4b
                            End If
                            calcul_seul.signe3.Text = "-"
                        Else
                            If operation = 3 Then ' multiplication
                                Randomize()
                                mul = CInt(Int(2 * Rnd() + 1))
                                If mul = 1 Then
                                    calcul_seul.chiffre5.Text = chiffre4b
                                    calcul_seul.chiffre6.Text = chiffre1h
                                Else
                                    calcul_seul.chiffre5.Text = chiffre1h
                                    calcul_seul.chiffre6.Text = chiffre4b
                                End If
                                calcul_seul.signe3.Text = "x"
                            Else
                                If operation = 4 Then ' division

                                    If chiffre4b > chiffre1h Then
                                        calcul_seul.chiffre5.Text = chiffre4b
                                        calcul_seul.chiffre6.Text = chiffre1h
                                    Else
                                        calcul_seul.chiffre5.Text = chiffre1h
                                        calcul_seul.chiffre6.Text = chiffre4b

                                    End If
                                    calcul_seul.signe3.Text = ":"
                                End If

                            End If
                        End If
                    End If
                End If
                ' Inactive rows are blanked with "/" exactly as in the first try, keyed on trd2
                ' and trh2.
                If trd2 = 0 Then
                    calcul_seul.chiffre3.Text = "/"
                    calcul_seul.chiffre4.Text = "/"
                    calcul_seul.resultat2.Text = "/"
                    calcul_seul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul_seul.chiffre5.Text = "/"
                    calcul_seul.chiffre6.Text = "/"
                    calcul_seul.resultat3.Text = "/"
                    calcul_seul.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul_seul.total.Text = "/"
                    calcul_seul.total.Enabled = False
                End If

                ' Multiplier labels as in the first try, gated by trd2 and trh2 for rows 2 and 3.
                If chiffremultiple = 1 Then
                    calcul_seul.m1.Text = nombrechiffre & " x"
                    calcul_seul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul_seul.m3.Text = nombrechiffre & " x"
                        calcul_seul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul_seul.m5.Text = nombrechiffre & " x"
                        calcul_seul.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' Third try, only when neither side snap worked: snap under a placed piece, 53 pixels
        ' below its Top at the same Left, using its b-side with couleur 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 'triangles intéressants connus
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle20_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b" 'triangle début de chaque resultat
                                couleur_triangle()

                                ' The window is plus or minus 10 around ctrl.Top + 53: candidate
                                ' Top 200 and drop Top 260 gives 260 - 200 - 53 = 7, inside, so
                                ' Top becomes 253; Left must also be within 10 of the candidate's
                                ' Left.
                                If triangle20_4.Top - ctrl.Top - 53 <= 10 And triangle20_4.Top - ctrl.Top - 53 >= -10 And triangle20_4.Left - ctrl.Left <= 10 And triangle20_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle20_4.Top = ctrl.Top + 53
                                        triangle20_4.Left = ctrl.Left
                                        triangle20_4.Enabled = False
                                        ' trg3 is the only flag that lets the form for this
                                        ' placement open; the counter below also accepts it.
                                        trg3 = 1
                                    Else
                                        triangle20_4.Top = triangle20_1.Top
                                        triangle20_4.Left = triangle20_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' After snapping under a piece, the second edge is the piece 30 pixels to the left at
            ' the same Top, checked on its d-side with couleur 3 or 4 and stored in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 'triangles intéressants connus
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'triangle début de chaque resultat
                                    couleur_triangle()

                                    If triangle20_4.Left - 30 = ctrl2.Left And triangle20_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle20_4.Top = triangle20_1.Top
                                            triangle20_4.Left = triangle20_1.Left
                                            triangle20_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The third edge is the piece 30 pixels to the right at the same Top, tested on its
            ' g-side with couleur 2 or 4 and kept in chiffre4g; nothing above is probed, since the
            ' piece above is the one this piece snapped under.
            If trg3 = 1 Then
                For f = 1 To 61 'triangles intéressants connus  
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" 'triangle début de chaque resultat
                                    couleur_triangle()

                                    If triangle20_4.Left + 30 = ctrl3.Left And triangle20_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle20_4.Top = triangle20_1.Top
                                            triangle20_4.Left = triangle20_1.Left
                                            triangle20_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap check for the third try, identical to the two before it.
            For h = 1 To 61 ' triangles intéressants de la ligne 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle20_4.Top = ctrl4.Top And triangle20_4.Left = ctrl4.Left And ctrl4.Name <> "triangle20_4" Then
                                    triangle20_4.Enabled = True
                                    triangle20_4.Top = triangle20_1.Top
                                    triangle20_4.Left = triangle20_1.Left
                                    triangle20_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Rows here pair chiffre2b with chiffre1h, chiffre3d with chiffre1g and chiffre4g with
            ' chiffre1d.
            If trg3 = 1 Then


                Dim calcul_seul As New calculseul
                calcul_seul.Show()

                ' Addition keeps a fixed order: the neighbour's value first, this piece's value
                ' second.
                If operation = 1 Then 'addition
                    calcul_seul.chiffre1.Text = chiffre2b
                    calcul_seul.chiffre2.Text = chiffre1h
                    calcul_seul.signe1.Text = "+"


                Else
                    If operation = 2 Then ' soustraction
                        If chiffre2b > chiffre1h Then
                            calcul_seul.chiffre1.Text = chiffre2b
                            calcul_seul.chiffre2.Text = chiffre1h
                        Else
                            calcul_seul.chiffre1.Text = chiffre1h
                            calcul_seul.chiffre2.Text = chiffre2b
                        End If
                        calcul_seul.signe1.Text = "-"
                    Else
                        If operation = 3 Then ' multiplication
                            Randomize()
                            mul = CInt(Int(2 * Rnd() + 1))
                            If mul = 1 Then
                                calcul_seul.chiffre1.Text = chiffre2b
                                calcul_seul.chiffre2.Text = chiffre1h
                            Else
                                calcul_seul.chiffre1.Text = chiffre1h
                                calcul_seul.chiffre2.Text = chiffre2b
                            End If
                            calcul_seul.signe1.Text = "x"
                        Else
                            If operation = 4 Then ' division

                                If chiffre2b > chiffre1h Then
                                    calcul_seul.chiffre1.Text = chiffre2b
                                    calcul_seul.chiffre2.Text = chiffre1h
                                Else
                                    calcul_seul.chiffre1.Text = chiffre1h
                                    calcul_seul.chiffre2.Text = chiffre2b

                                End If
                                calcul_seul.signe1.Text = ":"
                            End If

                        End If
                    End If
                End If

                If trd3 = 1 Then '2 ème resultat
                    If operation = 1 Then 'addition
                        calcul_seul.chiffre3.Text = chiffre3d
                        calcul_seul.chiffre4.Text = chiffre1g
                        calcul_seul.signe2.Text = "+"

                    Else
                        If operation = 2 Then ' soustraction
                            If chiffre3d > chiffre1g Then
                                calcul_seul.chiffre3.Text = chiffre3d
                                calcul_seul.chiffre4.Text = chiffre1g
                            Else
                                calcul_seul.chiffre3.Text = chiffre1g
                                calcul_seul.chiffre4.Text = chiffre3d
                            End If
                            calcul_seul.signe2.Text = "-"
                        Else
                            If operation = 3 Then ' multiplication
                                Randomize()
                                mul = CInt(Int(2 * Rnd() + 1))
                                If mul = 1 Then
                                    calcul_seul.chiffre3.Text = chiffre3d
                                    calcul_seul.chiffre4.Text = chiffre1g
                                Else
                                    calcul_seul.chiffre3.Text = chiffre1g
                                    calcul_seul.chiffre4.Text = chiffre3d
                                End If
                                calcul_seul.signe2.Text = "x"
                            Else
                                If operation = 4 Then ' division

                                    If chiffre3d > chiffre1g Then
                                        calcul_seul.chiffre3.Text = chiffre3d
                                        calcul_seul.chiffre4.Text = chiffre1g
                                    Else
                                        calcul_seul.chiffre3.Text = chiffre1g
                                        calcul_seul.chiffre4.Text = chiffre3d

                                    End If
                                    calcul_seul.signe2.Text = ":"
                                End If

                            End If
                        End If
                    End If
                End If

                ' The third row uses the right-hand neighbour's g-side value chiffre4g against
                ' chiffre1d.
                If trh3 = 1 Then 'resultat 3
                    If operation = 1 Then 'addition
                        calcul_seul.chiffre5.Text = chiffre4g
                        calcul_seul.chiffre6.Text = chiffre1d
                        calcul_seul.signe3.Text = "+"

                    Else
                        If operation = 2 Then ' soustraction
                            If chiffre4g > chiffre1d Then
                                calcul_seul.chiffre5.Text = chiffre4g
                                calcul_seul.chiffre6.Text = chiffre1d
                            Else
                                calcul_seul.chiffre5.Text = chiffre1d
                                calcul_seul.chiffre6.Text = chiffre4g
                            End If
                            calcul_seul.signe3.Text = "-"
                        Else
                            If operation = 3 Then ' multiplication
                                Randomize()
                                mul = CInt(Int(2 * Rnd() + 1))
                                If mul = 1 Then
                                    calcul_seul.chiffre5.Text = chiffre4g
                                    calcul_seul.chiffre6.Text = chiffre1d
                                Else
                                    calcul_seul.chiffre5.Text = chiffre1d
                                    calcul_seul.chiffre6.Text = chiffre4g
                                End If
                                calcul_seul.signe3.Text = "x"
                            Else
                                If operation = 4 Then ' division

                                    If chiffre4g > chiffre1d Then
                                        calcul_seul.chiffre5.Text = chiffre4g
                                        calcul_seul.chiffre6.Text = chiffre1d
                                    Else
                                        calcul_seul.chiffre5.Text = chiffre1d
                                        calcul_seul.chiffre6.Text = chiffre4g

                                    End If
                                    calcul_seul.signe3.Text = ":"
                                End If

                            End If
                        End If
                    End If
                End If


                ' trd3 and trh3 drive the same "/" blanking and disabling as in the earlier tries.
                If trd3 = 0 Then
                    calcul_seul.chiffre3.Text = "/"
                    calcul_seul.chiffre4.Text = "/"
                    calcul_seul.resultat2.Text = "/"
                    calcul_seul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul_seul.chiffre5.Text = "/"
                    calcul_seul.chiffre6.Text = "/"
                    calcul_seul.resultat3.Text = "/"
                    calcul_seul.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul_seul.total.Text = "/"
                    calcul_seul.total.Enabled = False
                End If

                ' Multiplier labels, with rows 2 and 3 gated by trd3 and trh3.
                If chiffremultiple = 1 Then
                    calcul_seul.m1.Text = nombrechiffre & " x"
                    calcul_seul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul_seul.m3.Text = nombrechiffre & " x"
                        calcul_seul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul_seul.m5.Text = nombrechiffre & " x"
                        calcul_seul.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If

        ' Reached when no try snapped and no rejection exited early; the piece goes back to
        ' triangle20_1's position. It was never disabled on this path, so Enabled needs no reset
        ' here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then  ''' modif par rapports aux 3 précédents !!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!
            triangle20_4.Top = triangle20_1.Top
            triangle20_4.Left = triangle20_1.Left
        End If

        ' A successful snap that survived every later check adds one to compteurtriangle and shows
        ' it in compteur; rejected drops exit before this point, so they never count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub

End Class
