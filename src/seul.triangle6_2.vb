' Handles a mouse release on triangle6_2. A right-button release swaps it for triangle6_3. Any
' other release tries to attach it to a disabled triangle in Panel1. Three placements are tried in
' turn: 30 px right of a piece, 30 px left of a piece, then 53 px below one. Each needs the colour
' code that couleur_triangle leaves in couleur, and each is followed by exact-position checks for
' the two other sides and for overlap with an even-numbered piece. A placement opens a calculseul
' form, using neighbour values that chiffrage exposes paired with this piece's own values; a
' reject sends the piece back to triangle6_1's position.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The whole placement check runs on every release. The tr* flags are declared outside this
    ''' method and shared by all three modes, so they are cleared before any scan. Without that, a
    ''' flag left from an earlier drop could skip a mode or open a form for a placement that did not
    ''' happen now.
    ''' </summary>
    Private Sub triangle6_2_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle6_2.MouseUpEvent
        ' A right-button release makes no placement attempt: it hides this piece, shows
        ' triangle6_3, raises it above the other controls and returns before any flag is reset or
        ' any position is tested.
        If e.button = 2 Then
            triangle6_2.Visible = False
            triangle6_3.Visible = True
            triangle6_3.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. A release with a button other than 1 or 2 leaves it as
        ' it was but still runs the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' There is one form variable per placement mode, and at most one form is created per call:
        ' mode 2 is tried only when trg1 is 0, and mode 3 only when trg1 and trg2 are both 0.
        Dim calcul, calcul2, calcul3 As calculseul


        ' In each group, trg records the first contact of a mode, and trd and trh record the two
        ' remaining sides. Suffix 1 is the mode with the piece right of its anchor, 2 the mode
        ' with it left of its anchor, 3 the mode with it below its anchor.
        trg1 = 0
        trd1 = 0
        trh1 = 0


        trg2 = 0
        trd2 = 0
        trh2 = 0


        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are this piece's own values for its g, d and h sides. Each forms a pair with a
        ' neighbour value read through chiffrage, for example chiffre2d with chiffre1g.
        chiffre1g = 5
        chiffre1d = 8
        chiffre1h = 8

        'vérification des cases du bas


        For a = 1 To 61
            ' Only odd second indices (1, 3, 5) serve as anchors for a first contact. Pieces with
            ' even indices are looked at only by the overlap check further down.
            For b = 1 To 5 Step 2

                ' Each of the 61 x 3 generated names is compared with every control in Panel1. A
                ' name with no matching control is skipped without error, and the cost grows with
                ' the number of controls in the panel.
                triangle = "triangle" & a & "_" & b


                For Each ctrl In Panel1.Controls


                    If ctrl.Name = triangle Then
                        ' A candidate must be disabled, which is the state this handler gives a
                        ' piece once it is snapped. Also, triangle6_2's Top must be less than
                        ' socle1.Top minus triangle1_1's height; if not, this scan considers no
                        ' candidate at all.
                        If ctrl.Enabled = False And triangle6_2.Top < socle1.Top - triangle1_1.Height Then


                            ' Mid from position 9 drops the 8-character prefix triangle, and a
                            ' length of 12 just returns the rest when fewer characters remain. So
                            ' triangle12_3 yields 12_3, and couleur1 becomes coul12_3d. The d
                            ' suffix is used in the mode where the piece lies to the candidate's
                            ' right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call, with couleur1 assigned just
                            ' before it. So couleur1 must always be set before each call.
                            couleur_triangle()

                            ' This tests proximity, with a 10 px tolerance, to the slot 30 px
                            ' right of the candidate. With ctrl at Top 100 and Left 200, a piece
                            ' at Top 107 and Left 224 gives differences 7 and -6. Both are in
                            ' range, so the piece counts as touching.
                            If triangle6_2.Top - ctrl.Top <= 10 And triangle6_2.Top - ctrl.Top >= -10 And triangle6_2.Left - (ctrl.Left + 30) <= 10 And triangle6_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' Colour codes 1 and 4 accept this side. Any other code rejects a
                                ' piece that is close enough: it goes back to triangle6_1's
                                ' position and the handler ends, so no later candidate is
                                ' examined.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre gets the same name as couleur1 before chiffrage
                                    ' runs. The value used afterwards is read from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    ' chiffre2d keeps the anchor's d value. The first calculseul
                                    ' pair puts it against chiffre1g.
                                    chiffre2d = chiffred


                                    ' Snapping replaces the rough drop point with the exact slot,
                                    ' which lets the later right, top and overlap tests use strict
                                    ' equality. The loop continues after a match, so later
                                    ' candidates are measured against the snapped coordinates.
                                    triangle6_2.Top = ctrl.Top
                                    triangle6_2.Left = ctrl.Left + 30
                                    ' Disabling the piece puts it in the placed state that the
                                    ' scans require of candidates, so later drops can attach to
                                    ' it. The reject paths after this point set Enabled back to
                                    ' True.
                                    triangle6_2.Enabled = False


                                    trg1 = 1

                                Else
                                    triangle6_2.Top = triangle6_1.Top
                                    triangle6_2.Left = triangle6_1.Left
                                    Exit Sub
                                End If
                            End If

                        End If

                    End If

                Next ctrl
            Next b

        Next a

        'verification droite

        If trg1 = 1 Then
            ' The second side is checked only after a first contact. A disabled odd-indexed piece
            ' whose Left is exactly 30 px more, at the same Top, must show a g side with code 3 or
            ' 4. If no piece is there, trd1 stays 0.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls


                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle6_2.Left + 30 = ctrl2.Left And triangle6_2.Top = ctrl2.Top Then

                                    ' A wrong colour cancels the whole placement. The piece
                                    ' returns to triangle6_1's position and is enabled again, and
                                    ' because the handler exits, no form opens and the counter
                                    ' does not grow.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        ' chiffre3g is the right neighbour's g value. It becomes
                                        ' the second pair together with this piece's chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        triangle6_2.Top = triangle6_1.Top
                                        triangle6_2.Left = triangle6_1.Left
                                        triangle6_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        'verication droite haut
        If trg1 = 1 Then
            ' The third side is a disabled odd-indexed piece whose Top is exactly 53 less, at the
            ' same Left. Its b side must have code 2 or 4, and its value goes to chiffre4b for the
            ' third pair.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls


                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle6_2.Top - 53 = ctrl3.Top And triangle6_2.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()

                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else
                                        triangle6_2.Top = triangle6_1.Top
                                        triangle6_2.Left = triangle6_1.Left
                                        triangle6_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If

        'verification case haut de l'autre côté
        For h = 1 To 61
            ' The overlap check covers even second indices (2, 4, 6) and runs whether or not a
            ' first contact was found. A disabled even piece at exactly the same Top and Left
            ' sends this piece back. triangle6_2 is excluded by name because it belongs to this
            ' set and, once snapped and disabled, would always match its own position.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            If triangle6_2.Top = ctrl4.Top And triangle6_2.Left = ctrl4.Left And ctrl4.Name <> "triangle6_2" Then

                                triangle6_2.Enabled = True
                                triangle6_2.Top = triangle6_1.Top
                                triangle6_2.Left = triangle6_1.Left
                                triangle6_2.Enabled = True
                                Exit Sub

                            End If

                        End If

                    End If
                Next ctrl4
            Next i

        Next h

        'condition de réussite
        If trg1 = 1 Then


            ' This is success for the first mode. A new calculseul form is shown, Timer2 starts
            ' and valide is set to 1 before any label is filled in.
            calcul = New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"


            ' The sign written shows what each value of operation selects: 1 is +, 2 is -, 3 is x
            ' and 4 is :. For any other value, chiffre1, chiffre2 and signe1 are not written here.
            If operation = 1 Then

                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then


                ' Subtraction and division put the larger value on the left. With chiffre2d = 3
                ' and chiffre1g = 5, the form shows 5 - 3. When the values are equal, the Else
                ' branch puts chiffre1g first, which gives the same text.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"


            ElseIf operation = 3 Then


                ' Rnd returns a value in [0, 1), so Int(2 * Rnd()) is 0 or 1 and mul is 1 or 2.
                ' This only decides which value is shown first in the product.
                Randomize()
                mul = Int(2 * Rnd()) + 1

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

            ' The right pair exists only if the second side check set trd1. It pairs chiffre3g
            ' with chiffre1d under the same rules for operation as the first pair.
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
                    mul = Int(2 * Rnd()) + 1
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


            ' The top pair puts chiffre4b, from the piece 53 px higher, against this piece's
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then


                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"

                ElseIf operation = 2 Then


                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd()) + 1

                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If

                    calcul.signe3.Text = "x"

                ElseIf operation = 4 Then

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

            ' Sides that did not match show / in their operands and result box, and the box is
            ' disabled, so the form asks only about pairs that really touch.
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

            ' With no extra side matched, only one operation remains, so the total box is disabled
            ' too. With one or two extra sides it stays active.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each operand that is shown gets nombrechiffre followed by
            ' " x" in front, for example 3 x. m3 to m6 are written only for pairs that exist, so
            ' the / pairs get no prefix.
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

        '' gauche

        If trg1 = 0 Then
            ' The left-of mode runs only when the first mode found no contact. The slot lies 30 px
            ' left of a disabled odd-indexed candidate, with the same 10 px tolerance, and the
            ' candidate's g side must have code 3 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And triangle6_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                If triangle6_2.Top - ctrl.Top <= 10 And triangle6_2.Top - ctrl.Top >= -10 And triangle6_2.Left - (ctrl.Left - 30) <= 10 And triangle6_2.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        ' chiffre2g keeps the anchor's g value. It is paired later
                                        ' with this piece's chiffre1d.
                                        chiffre2g = chiffreg

                                        triangle6_2.Top = ctrl.Top
                                        triangle6_2.Left = ctrl.Left - 30


                                        triangle6_2.Enabled = False


                                        trg2 = 1

                                        ' gauche is set only in this mode and is never cleared in
                                        ' this handler. Once set, it stays 1 through later calls
                                        ' of this handler.
                                        gauche = 1

                                    Else
                                        triangle6_2.Top = triangle6_1.Top
                                        triangle6_2.Left = triangle6_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next ctrl
                Next b
            Next a

            'verification droite
            If trg2 = 1 Then
                ' This mode's right check looks for a piece whose Left is exactly triangle6_2.Left
                ' minus 30, at the same Top. That piece's d side must have code 1 or 4, and its
                ' value goes to chiffre3d and sets trd2.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle6_2.Left - 30 = ctrl2.Left And triangle6_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred


                                            trd2 = 1

                                        Else
                                            triangle6_2.Top = triangle6_1.Top
                                            triangle6_2.Left = triangle6_1.Left
                                            triangle6_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next ctrl2
                    Next d
                Next c
            End If

            'verication droite haut


            If trg2 = 1 Then
                ' The top check works as in the first mode: a piece 53 px higher at the same Left,
                ' a b side with code 2 or 4, its value in chiffre4b, and the flag trh2.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls


                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle6_2.Top - 53 = ctrl3.Top And triangle6_2.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()

                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            triangle6_2.Top = triangle6_1.Top
                                            triangle6_2.Left = triangle6_1.Left
                                            triangle6_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next ctrl3
                    Next g
                Next f
            End If

            'verification case haut de l'autre côté
            For h = 1 To 61
                ' This is the same overlap test as before. It runs whenever this branch is
                ' entered; after a left snap, it rejects a piece dropped onto a slot already taken
                ' by a disabled even-indexed piece.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle6_2.Top = ctrl4.Top And triangle6_2.Left = ctrl4.Left And ctrl4.Name <> "triangle6_2" Then

                                    triangle6_2.Enabled = True
                                    triangle6_2.Top = triangle6_1.Top
                                    triangle6_2.Left = triangle6_1.Left
                                    triangle6_2.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If


                    Next ctrl4
                Next i
            Next h

            'condition de validation
            If trg2 = 1 Then


                ' The form for the left-of mode pairs chiffre2g with chiffre1d, chiffre3d with
                ' chiffre1g, and chiffre4b with chiffre1h, using the same rules for operation as
                ' the first form.
                calcul2 = New calculseul
                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"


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
                    mul = Int(2 * Rnd()) + 1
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
                        mul = Int(2 * Rnd()) + 1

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


                If trh2 = 1 Then
                    If operation = 1 Then


                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"

                    ElseIf operation = 2 Then


                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd()) + 1

                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If

                        calcul2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If

                        calcul2.signe3.Text = ":"
                    End If
                End If

                ' This is the same / marking as for calcul, but based on trd2 and trh2.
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

                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ''triangle haut'
        If trg1 = 0 And trg2 = 0 Then
            ' The below mode runs only when neither side mode matched. The target slot is 53 px
            ' below a disabled odd-indexed candidate, at the same Left. With ctrl at Top 100 and
            ' Left 200, a piece at Top 160 and Left 195 gives 7 and -5, so it snaps to Top 153 and
            ' Left 200.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle6_2.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                If triangle6_2.Top - ctrl.Top - 53 <= 10 And triangle6_2.Top - ctrl.Top - 53 >= -10 And triangle6_2.Left - ctrl.Left <= 10 And triangle6_2.Left - ctrl.Left >= -10 Then

                                    ' The anchor's b side must have code 2 or 4. Its value becomes
                                    ' chiffre2b, which is paired with chiffre1h.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()

                                        chiffre2b = chiffreb

                                        triangle6_2.Top = ctrl.Top + 53
                                        triangle6_2.Left = ctrl.Left


                                        triangle6_2.Enabled = False


                                        trg3 = 1


                                    Else
                                        triangle6_2.Top = triangle6_1.Top
                                        triangle6_2.Left = triangle6_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' verif case droite'


            If trg3 = 1 Then
                ' This mode's first extra check looks for a piece whose Left is exactly 30 px
                ' less, at the same Top. Its d side must have code 1 or 4; that value is stored in
                ' chiffre3d and sets trd3.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle6_2.Left - 30 = ctrl2.Left And triangle6_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            triangle6_2.Top = triangle6_1.Top
                                            triangle6_2.Left = triangle6_1.Left
                                            triangle6_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If
                        Next ctrl2
                    Next d
                Next c

            End If


            ' verif case gauche'

            If trg3 = 1 Then
                ' This check sets trh3, which controls the third pair on calcul3. It looks for a
                ' piece exactly 30 px further right whose g side has code 3 or 4, and stores that
                ' value in chiffre4g to pair with chiffre1d.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls


                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle6_2.Left + 30 = ctrl3.Left And triangle6_2.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()

                                            chiffre4g = chiffreg

                                            trh3 = 1


                                        Else
                                            triangle6_2.Top = triangle6_1.Top
                                            triangle6_2.Left = triangle6_1.Left
                                            triangle6_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If


            'verification case haut de l'autre côté
            For h = 1 To 61
                ' This overlap test is the same as in the two other modes, and a match sends the
                ' piece back to triangle6_1's position.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then
                                If triangle6_2.Top = ctrl4.Top And triangle6_2.Left = ctrl4.Left And ctrl4.Name <> "triangle6_2" Then


                                    triangle6_2.Enabled = True
                                    triangle6_2.Top = triangle6_1.Top
                                    triangle6_2.Left = triangle6_1.Left
                                    triangle6_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            'condition de validation


            If trg3 = 1 Then


                ' The form for the below mode pairs chiffre2b with chiffre1h, chiffre3d with
                ' chiffre1g, and chiffre4g with chiffre1d. Timer2 and valide are set as in the
                ' other two successful placements.
                calcul3 = New calculseul
                calcul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"


                If operation = 1 Then

                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd()) + 1

                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If

                    calcul3.signe1.Text = "x"

                ElseIf operation = 4 Then


                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If

                    calcul3.signe1.Text = ":"
                End If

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
                        mul = Int(2 * Rnd()) + 1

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

                If trh3 = 1 Then
                    If operation = 1 Then


                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then


                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If

                        calcul3.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd()) + 1

                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If

                        calcul3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If

                        calcul3.signe3.Text = ":"
                    End If
                End If

                ' This is the same / marking as for calcul, but based on trd3 and trh3; the total
                ' box is handled right after.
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

                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If


        ' No mode found a first contact, so the piece goes back to triangle6_1's position. It was
        ' never disabled on this path, so Enabled does not need resetting.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle6_2.Top = triangle6_1.Top
            triangle6_2.Left = triangle6_1.Left
        End If

        'verification avec compteur
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter grows by one for each successful placement, however many sides matched.
            ' Every reject path has already exited before this point.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub

End Class
