' Handles the release of the draggable piece triangle23_5 on Panel1 by trying to attach it to an
' already placed piece, which is recognised as a disabled control named "triangle" plus a number
' and an even suffix. Three attachment attempts run in order, each only when the earlier ones
' found nothing: 30 pixels to one side of a target, 30 pixels to the other side, or 53 pixels
' above it. Each attempt checks the colour code that couleur_triangle leaves in couleur for a key
' built in couleur1, and reads a number through chiffrage. It then looks for further neighbours,
' and it sends the piece back to triangle23_2's position on a colour mismatch or an exact overlap
' with a placed odd-suffixed piece. On success it opens a calculseul form with up to three rows
' that pair the matched numbers with the piece's own fixed values under the shared operation, and
' it bumps a counter. The flags tr*, couleur, chiffre and the chiffre* values are class-level
' state shared with couleur_triangle and chiffrage.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The handler reports each outcome through where the piece ends up and through the flags
    ''' trg1/trg2/trg3 plus trd* and trh*. Every rejection path ends in Exit Sub, so a rejected drop
    ''' never reaches the counter update at the end.
    ''' </summary>
    Private Sub triangle23_5_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle23_5.MouseUpEvent
        ' In this mouse event, button 2 is the right button and 1 is the left. A right click brings
        ' triangle23_6 to the front in place of triangle23_5, and the rest of the handler does not
        ' run for triangle23_5.
        If e.button = 2 Then
            triangle23_5.Visible = False
            triangle23_6.Visible = True
            triangle23_6.BringToFront()
            Exit Sub
        End If

        ' Only button value 1 clears _mouseDown. Any other value besides 2 skips this line but
        ' still runs the whole placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The flags are cleared on every release so matches from an earlier drop cannot leak into
        ' this one. In each group, trg* records the main attachment, trd* a side neighbour, and
        ' trh* a neighbour 53 pixels lower.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are triangle23_5's own three fixed numbers, 8, 3 and 7. Each one is paired with a
        ' neighbour's number in the calculseul rows: chiffre1g, chiffre1d and chiffre1b in turn,
        ' depending on which side matched.
        chiffre1g = 8
        chiffre1d = 3
        chiffre1b = 7
        'magnètisation du demi triangle gauche
        For a = 1 To 61
            ' Step 2 makes b take only 2, 4 and 6, so only even-suffixed pieces can be attachment
            ' targets. triangle23_5 itself, with suffix 5, can never be chosen as its own target.
            For b = 2 To 6 Step 2
                ' For example, a = 12 and b = 4 give "triangle12_4". Together with the loops, this
                ' makes 61 × 3 = 183 candidate names, and each one triggers a full pass over
                ' Panel1.Controls.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed, because this handler
                        ' disables triangle23_5 the same way when it snaps. The Top test keeps out
                        ' targets whose Top is not above socle1.Top minus triangle1_1.Height.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8 letters of "triangle" and keeps the
                            ' suffix. For example, "triangle12_4" gives "coul12_4d", and the
                            ' trailing letter picks which side's colour is asked for.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is a ±10 pixel capture window around the spot 30 pixels to the
                            ' right of the target. For example, a target at Left 100, Top 200 and
                            ' a piece dropped at Left 136, Top 195 give differences of 6 and -5,
                            ' so the piece snaps.
                            If triangle23_5.Top - ctrl.Top <= 10 And triangle23_5.Top - ctrl.Top >= -10 And triangle23_5.Left - (ctrl.Left + 30) <= 10 And triangle23_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' couleur is read right after couleur_triangle ran for the "d"
                                ' key. Only values 3 and 4 accept this attachment; any other value
                                ' counts as a mismatch.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is handed the same key through chiffre, and its
                                    ' result is read from chiffred. That result becomes the number
                                    ' paired with chiffre1g in the first calculseul row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap sets exact coordinates, here Left 130 and Top 200
                                    ' in the example. The neighbour and overlap checks further
                                    ' down depend on this, because they compare positions with
                                    ' strict equality rather than a window.
                                    triangle23_5.Top = ctrl.Top
                                    triangle23_5.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, in the same way the
                                    ' targets above were recognised as placed.
                                    triangle23_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece is moved to triangle23_2's
                                    ' position and the handler stops. No flag is set, and the
                                    ' counter is left unchanged.
                                    triangle23_5.Top = triangle23_2.Top
                                    triangle23_5.Left = triangle23_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The neighbour scans run only after a successful snap, because they measure from the
        ' snapped coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the attachment scan, this one has no socle1 height filter.
                            ' Any disabled even-suffixed control can count as a neighbour.
                            If ctrl2.Enabled = False Then
                                ' The "g" letter asks couleur_triangle for the colour on the
                                ' neighbour's other side, which faces the piece from the right.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This is an exact match 30 pixels further right at the same Top.
                                ' In the example, a placed piece at Left 160, Top 200 qualifies,
                                ' and one at Left 161 does not.
                                If triangle23_5.Left + 30 = ctrl2.Left And triangle23_5.Top = ctrl2.Top Then
                                    ' This side accepts colour values 1 and 4. Value 4 is accepted
                                    ' in every one of the colour tests in this handler.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's number ends up in chiffre3g, which fills
                                        ' the second calculseul row against chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle23_5.Top = triangle23_2.Top
                                        triangle23_5.Left = triangle23_2.Left
                                        triangle23_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'magnètisation de la petite haut
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The "h" key selects the colour that the lower neighbour presents
                                ' to the piece.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' The lower neighbour must sit exactly 53 pixels down at the same
                                ' Left. In the example, that means Top 253 and Left 130.
                                If triangle23_5.Top + 53 = ctrl3.Top And triangle23_5.Left = ctrl3.Left Then
                                    ' A lower neighbour accepts colour values 2 and 4, and any
                                    ' other value rejects the whole drop.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' The lower neighbour's number goes to chiffre4h, which
                                        ' every calculseul form pairs with chiffre1b in its third
                                        ' row.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle23_5.Top = triangle23_2.Top
                                        triangle23_5.Left = triangle23_2.Left
                                        triangle23_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'remagnètisation
        For h = 1 To 61
            ' This time the suffixes are odd (1, 3 and 5), so the scan covers the pieces of
            ' triangle23_5's own kind instead of the even-suffixed targets.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' An exact overlap with another placed odd-suffixed piece cancels the
                            ' drop. The name test keeps triangle23_5 from matching itself, since
                            ' it was just disabled. This check runs whether or not the snap above
                            ' succeeded.
                            If triangle23_5.Top = ctrl4.Top And triangle23_5.Left = ctrl4.Left And ctrl4.Name <> "triangle23_5" Then
                                ' The piece is re-enabled and sent home before the handler exits.
                                ' Because of the exit, no form opens and the counter is not
                                ' touched.
                                triangle23_5.Enabled = True
                                triangle23_5.Top = triangle23_2.Top
                                triangle23_5.Left = triangle23_2.Left
                                triangle23_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then
            ' A fresh calculseul form is created and shown for every successful drop. This handler
            ' keeps no reference to it once it ends.
            Dim calcul As New calculseul
            calcul.Show()
            ' Timer2 and valide.Text = "1" are switched on here. This is the only effect of a
            ' successful drop outside the new form and the counter.
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other
            ' value leaves chiffre1, chiffre2 and signe1 untouched.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the larger number goes first. For example, if chiffre2d is 5,
                ' then 5 > 8 fails, so chiffre1 shows 8 and chiffre2 shows 5. Equal values fall to
                ' the Else branch, which gives the same display.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer. Rnd lies in [0, 1), so Int(2 *
                ' Rnd() + 1) is 1 or 2. For example, Rnd = 0.73 gives Int(2.46) = 2, which puts
                ' chiffre1g first.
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

            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction, with ":" as the
                ' sign.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If


            ' The second row is filled only when a side neighbour matched. It pairs that
            ' neighbour's chiffre3g with the piece's chiffre1d, using the same per-operation
            ' ordering as the first row.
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
                    mul = Int((2 * Rnd()) + 1)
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

            ' The third row pairs the lower neighbour's chiffre4h with chiffre1b. Each operation
            ' uses the same ordering rules as the other two rows.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If

            ' An unused row shows "/" in both operands and in its result box, and the result box
            ' is disabled.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled() = False
            End If

            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled() = False
            End If


            ' With only the first row active, the total box shows "/" and is disabled. It stays
            ' enabled if either extra row is present.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled() = False
            End If

            ' When chiffremultiple is 1, every active operand gets a prefix built from
            ' nombrechiffre and " x". m1 and m2 are always set, while m3 to m6 follow their row's
            ' flag.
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

        ' a gauche

        If trg1 = 0 Then
            'magnètisation du demi triangle gauche
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' This attachment attempt looks for a target 30 pixels to the left,
                            ' the mirror of the first attempt. It uses the same placed-piece and
                            ' socle1 height filter.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The capture window is centred on ctrl.Left - 30. For example, a
                                ' target at Left 100, Top 200 accepts drops with Left from 60 to
                                ' 80 and Top from 190 to 210.
                                If triangle23_5.Top - ctrl.Top <= 10 And triangle23_5.Top - ctrl.Top >= -10 And triangle23_5.Left - (ctrl.Left - 30) <= 10 And triangle23_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The "g" key applies here, and colour values 1 and 4 accept
                                    ' the attachment.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle23_5.Top = ctrl.Top
                                        triangle23_5.Left = ctrl.Left - 30
                                        triangle23_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path, together with trg2.
                                        ' This handler never clears it, including on the rejection
                                        ' paths below.
                                        gauche = 1
                                    Else
                                        triangle23_5.Top = triangle23_2.Top
                                        triangle23_5.Left = triangle23_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The neighbour checks mirror the first attempt. The side neighbour is now expected 30
            ' pixels to the left, and the lower one again 53 pixels down.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' This is an exact match 30 pixels to the left at the same
                                    ' Top, tested against the "d" colour. Values 3 and 4 accept
                                    ' it.
                                    If triangle23_5.Left - 30 = ctrl2.Left And triangle23_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle23_5.Top = triangle23_2.Top
                                            triangle23_5.Left = triangle23_2.Left
                                            triangle23_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'magnètisation de la petite haut
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' The lower-neighbour test is identical to the first attempt's
                                    ' and again stores its number in chiffre4h. Only trh2 records
                                    ' the match.
                                    If triangle23_5.Top + 53 = ctrl3.Top And triangle23_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle23_5.Top = triangle23_2.Top
                                            triangle23_5.Left = triangle23_2.Left
                                            triangle23_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'remagnètisation
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle23_5.Top = ctrl4.Top And triangle23_5.Left = ctrl4.Left And ctrl4.Name <> "triangle23_5" Then
                                    triangle23_5.Enabled = True
                                    triangle23_5.Top = triangle23_2.Top
                                    triangle23_5.Left = triangle23_2.Left
                                    triangle23_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The second form is built like the first, but from the mirrored numbers. chiffre2g
            ' faces chiffre1d, and chiffre3d faces chiffre1g.
            If trg2 = 1 Then

                Dim calcul2 As New calculseul
                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                ' operation again selects between "+", larger-first "-", random-order "x" and
                ' larger-first ":".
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
                    mul = Int((2 * Rnd()) + 1)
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

                ' The second row appears only when trd2 is 1, pairing chiffre3d with chiffre1g
                ' under the same ordering rules.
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
                        mul = Int((2 * Rnd()) + 1)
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

                ' The third row reuses chiffre4h against chiffre1b, as in the first form.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If


                ' The "/" placeholders and disabled result boxes follow the trd2 and trh2 flags,
                ' in the same way as for the first form.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled() = False
                End If

                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled() = False
                End If


                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled() = False
                End If

                ' The nombrechiffre prefixes follow the same pattern, keyed on trd2 and trh2.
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

        ' The vertical attempt runs only when neither horizontal attempt attached the piece.
        If trg1 = 0 And trg2 = 0 Then
            'magnètisation du demi triangle gauche
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the target's "h" colour is checked, because the piece is
                                ' placed above the target.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The piece must sit about 53 pixels above the target, within ±10
                                ' both vertically and horizontally. For example, a target at Top
                                ' 300, Left 100 and a drop at Top 250, Left 104 give 250 - 300 +
                                ' 53 = 3 and 4, so the piece snaps to Top 247, Left 100.
                                If triangle23_5.Top - ctrl.Top + 53 <= 10 And triangle23_5.Top - ctrl.Top + 53 >= -10 And triangle23_5.Left - ctrl.Left <= 10 And triangle23_5.Left - ctrl.Left >= -10 Then
                                    ' Colour values 2 and 4 accept the vertical attachment, and
                                    ' the number is read into chiffre2h.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle23_5.Top = ctrl.Top - 53
                                        triangle23_5.Left = ctrl.Left
                                        triangle23_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle23_5.Top = triangle23_2.Top
                                        triangle23_5.Left = triangle23_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' After the vertical snap, a side neighbour exactly 30 pixels
                                    ' to the left is checked against its "d" colour, with values 3
                                    ' or 4 accepted.
                                    If triangle23_5.Left - 30 = ctrl2.Left And triangle23_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle23_5.Top = triangle23_2.Top
                                            triangle23_5.Left = triangle23_2.Left
                                            triangle23_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'magnètisation de la petite haut
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' A second side check looks exactly 30 pixels to the right,
                                    ' against the "g" colour with values 1 or 4. It sets trd3, the
                                    ' same flag the left check uses.
                                    If triangle23_5.Left + 30 = ctrl3.Left And triangle23_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle23_5.Top = triangle23_2.Top
                                            triangle23_5.Left = triangle23_2.Left
                                            triangle23_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'remagnètisation
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle23_5.Top = ctrl4.Top And triangle23_5.Left = ctrl4.Left And ctrl4.Name <> "triangle23_5" Then
                                    triangle23_5.Enabled = True
                                    triangle23_5.Top = triangle23_2.Top
                                    triangle23_5.Left = triangle23_2.Left
                                    triangle23_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The third form pairs chiffre2h with chiffre1b in its first row. Otherwise it repeats
            ' the same operation handling as the other two forms.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If

                ' The second row of this form is driven by trd3 and pairs chiffre3d with
                ' chiffre1g.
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
                        mul = Int((2 * Rnd()) + 1)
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

                ' The third row follows trh3 and pairs chiffre4h with chiffre1b.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If

                ' Placeholders are applied to rows whose flag is 0, matching the first two forms.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled() = False
                End If

                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled() = False
                End If


                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled() = False
                End If

                ' The prefix handling is the same as in the other forms, keyed on trd3 and trh3.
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


        ' Only a drop that attached through one of the three attempts and passed every later check
        ' reaches this line with a trg flag set. compteurtriangle then goes up by exactly 1, and
        ' the label shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no attempt matched, the piece returns to triangle23_2's position. Its Enabled state
        ' is not changed, because nothing disabled it on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle23_5.Top = triangle23_2.Top
            triangle23_5.Left = triangle23_2.Left
        End If
    End Sub


End Class
