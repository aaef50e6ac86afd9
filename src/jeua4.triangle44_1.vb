' Handles the release of the draggable triangle44_1 on Panel1: a right-button release swaps it for
' triangle44_2, and any other release tries to attach it to a triangle already placed there. Three
' searches run in turn, and each later one runs only if no earlier one anchored the piece. The
' first places it 30 to the right of a placed piece, the second 30 to its left, and the third 53
' above one. After a snap, exact-position checks look for more placed neighbours, and an
' unaccepted couleur value sends the piece back to triangle44_2's Top and Left and ends the
' handler. When the piece stays, a new calculseul window shows up to three value pairs under the
' operator chosen by the shared operation field, and the shared compteurtriangle counter goes up
' by one.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' e.button is compared as a plain number. A release with a value other than 1 or 2 skips both
    ''' branches below and goes straight into the placement search, leaving _mouseDown as it was.
    ''' </summary>
    Private Sub triangle44_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle44_1.MouseUpEvent

        ' An Exit Sub follows the swap, so releasing the right button does not run the placement
        ' search below.
        If (e.button = 2) Then
            ' Nothing below runs after this swap, so the trg, trd and trh flags keep whatever the
            ' previous release left in them.
            triangle44_1.Visible = False
            triangle44_2.Visible = True
            triangle44_2.BringToFront()
            Exit Sub
        End If

        If (e.button = 1) Then
            _mouseDown = False
        End If

        ' The nine flags record which links each search made: trg for the anchor the piece snapped
        ' to, trd for a side neighbour and trh for a neighbour below. They are zeroed on every
        ' release because later searches run only while trg1 and trg2 are 0, and calculseul rows
        ' are blanked when trd or trh is 0.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        '//////////////////////////////////////CALCUL DE A+C+E///////////////////////////////////////

        chiffre1g = 2
        ' These fixed g, d and b values belong to triangle44_1 itself. Each one is paired in a
        ' calculseul row with the value read from the neighbour found for that row.
        chiffre1d = 3
        chiffre1b = 6

        ' First search: each name from triangle1_2 to triangle61_6 with an even suffix is built
        ' and matched by a full scan of Panel1.Controls. That is 183 scans of the panel, and
        ' controls outside Panel1 are never considered.
        For a = 1 To 61
            For B = 2 To 6 Step 2


                triangle = "triangle" & a & "_" & B
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only pieces already placed (Enabled False) can be anchors, and only if
                        ' their Top is strictly less than socle1.Top minus triangle1_1.Height.
                        ' With socle1.Top = 500 and a height of 53, a candidate at Top 446
                        ' qualifies but one at 447 does not.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives "coul12_4d". The length 12 only caps the slice,
                            ' and the slice is never that long for indexes up to 61.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, with couleur1 set just before
                            ' it, so the assignment, the call and the test below must stay in this
                            ' order.
                            couleur_triangle()
                            ' A drop counts as touching when triangle44_1 lies within 10 units,
                            ' inclusive, of the spot 30 to the right of the candidate. With the
                            ' candidate at Left 100, Top 200, a drop at Left 137, Top 195 gives
                            ' differences 7 and -5 and snaps. A drop at Left 141 gives 11 and is
                            ' ignored.
                            If triangle44_1.Top - ctrl.Top <= 10 And triangle44_1.Top - ctrl.Top >= -10 And _
                                triangle44_1.Left - (ctrl.Left + 30) <= 10 And triangle44_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' On this side every couleur value from 1 to 4 is accepted. Any
                                ' other value, including 0, sends the piece back and leaves before
                                ' a calculseul window or the counter is touched.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffrage() gets the same key through chiffre, and its
                                    ' result is taken from chiffred, so chiffre has to be set
                                    ' before the call.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle44_1.Top = ctrl.Top
                                    triangle44_1.Left = ctrl.Left + 30
                                    ' Disabling triangle44_1 marks it as placed, in the same way
                                    ' as the pieces it is checked against. The loops keep running
                                    ' after a snap, so later candidates are measured against the
                                    ' snapped position.
                                    triangle44_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' triangle44_2's Top and Left serve as the place the piece is
                                    ' sent back to whenever a drop is refused.
                                    triangle44_1.Top = triangle44_2.Top
                                    triangle44_1.Left = triangle44_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next


            Next
        Next

        ' The snap copied the anchor's coordinates exactly, so plain equality is enough here. A
        ' placed piece whose Left is exactly 30 more and whose Top is the same is the neighbour on
        ' the other side.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2


                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' This neighbour is read through its g key, and only couleur 2 or
                                ' 4 is accepted. Any other value moves the piece back, re-enables
                                ' it so it counts as unplaced again, and leaves the handler.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle44_1.Left + 30 = ctrl2.Left And triangle44_1.Top = ctrl2.Top Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g keeps this neighbour's value for the second
                                        ' calculseul row. trd1 = 1 is what makes that row filled
                                        ' instead of shown as "/".
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle44_1.Top = triangle44_2.Top
                                        triangle44_1.Left = triangle44_2.Left
                                        triangle44_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' Third check, also only after a snap: a placed piece directly below, with the same Left
        ' and a Top exactly 53 greater. It is read through its h key, and couleur 1 or 4 is
        ' accepted.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2


                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle44_1.Top + 53 = ctrl3.Top And triangle44_1.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h feeds the third calculseul row, and trh1 = 1
                                        ' keeps that row active.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle44_1.Top = triangle44_2.Top
                                        triangle44_1.Left = triangle44_2.Left
                                        triangle44_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next
            Next
        End If

        ' The overlap check over the odd-suffix names runs whether or not a snap happened. A
        ' placed piece sitting at exactly triangle44_1's Top and Left rejects the drop.
        For h = 1 To 61
            For i = 1 To 5 Step 2


                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' triangle44_1 is itself one of the odd-suffix names and is disabled
                            ' after a snap, so the name test stops it from matching its own
                            ' position.
                            If triangle44_1.Top = ctrl4.Top And triangle44_1.Left = ctrl4.Left And ctrl4.Name <> "triangle44_1" Then

                                ' Re-enabling undoes the snap's Enabled = False, so a refused
                                ' piece is not left disabled. Exit Sub also skips the calculseul
                                ' window and the counter.
                                triangle44_1.Enabled = True
                                triangle44_1.Top = triangle44_2.Top
                                triangle44_1.Left = triangle44_2.Left
                                triangle44_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Only a snapped piece reaches the calculation window. A new calculseul is created on each
        ' such release and shown with Show, which does not wait, so the fields below are filled
        ' while it is already on screen.
        If trg1 = 1 Then


            Dim calcul As New calculseul
            calcul.Show()

            ' operation 1 adds in a fixed order, 2 and 4 put whichever value compares greater
            ' first, and 3 multiplies in a random order. With operation 2, chiffre2d = 5 and
            ' chiffre1g = 2 give "5 - 2", while chiffre2d = 1 gives "2 - 1". Equal values take the
            ' Else order, and a value outside 1 to 4 leaves row 1 unset here.
            If operation = 1 Then
                'afficher chiffres
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g

                'afficher operation
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If


                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer, and 2 * Rnd() + 1 lies in [1, 3). Int
                ' therefore gives 1 or 2 with about equal odds: 1 puts the neighbour's value first
                ' and 2 swaps the pair.
                Randomize()
                'chiffres multiples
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
                ' Division uses the same greater-first ordering as subtraction, so the first value
                ' shown is never the smaller one by this comparison.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the second check found a side neighbour. It pairs
            ' chiffre3g with this piece's chiffre1d under the same four operator rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then
                    'afficher chiffres
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d

                    'afficher operation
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

                    'chiffres multiples
                    Randomize()
                    ' mul is a shared field, and each row overwrites it, so the order chosen for
                    ' one row does not carry over to the next.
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
            ' Row 3 pairs chiffre4h from the piece below with chiffre1b, again under the same
            ' rules.
            If trh1 = 1 Then


                If operation = 1 Then
                    'afficher chiffres
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b

                    'afficher operation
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

                    'chiffres multiples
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
            ' A row with no neighbour gets "/" in its fields and a disabled result box, so only
            ' rows with real pairs stay enabled.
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
            ' When only row 1 is in use, total is also set to "/" and disabled. One extra row is
            ' enough to keep it enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the shared nombrechiffre followed by " x" goes into the m
            ' labels of every row in use. Row 1 always gets it, because this branch runs only
            ' after a snap.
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
        '//////////////FIN CALCUL DE A+C+E////////////////////////////////////////////////////////////////

        '//////////////DEBUT CALCUL DE B+D+F////////////////////////////////////////////////////////////////

        If trg1 = 0 Then

            ' Second search, tried only when the first found no anchor. The piece snaps 30 to the
            ' left of a placed candidate read through its g key, and couleur 2 or 4 is accepted.
            ' With a candidate at Left 100, Top 200, a drop at Left 67, Top 203 gives differences
            ' -3 and 3 and snaps to Left 70, Top 200.
            For a = 1 To 61
                For B = 2 To 6 Step 2


                    triangle = "triangle" & a & "_" & B
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same height limit against socle1 as in the first search applies
                            ' here, so pieces resting low near socle1 are not anchors.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle44_1.Top - ctrl.Top <= 10 And triangle44_1.Top - ctrl.Top >= -10 And _
                                    triangle44_1.Left - (ctrl.Left - 30) <= 10 And triangle44_1.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g becomes the first value of row 1 and is later
                                        ' paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle44_1.Top = ctrl.Top
                                        triangle44_1.Left = ctrl.Left - 30
                                        triangle44_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' As in the first search, an unaccepted couleur sends the
                                        ' piece back to triangle44_2's Top and Left and ends the
                                        ' handler.
                                        triangle44_1.Top = triangle44_2.Top
                                        triangle44_1.Left = triangle44_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the piece now 30 to the left of its anchor, the other side is checked for a
            ' placed piece exactly 30 further left. It is read through its d key, and every
            ' couleur from 1 to 4 is accepted.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2


                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle44_1.Left - 30 = ctrl2.Left And triangle44_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d holds this neighbour's value for row 2,
                                            ' and trd2 = 1 keeps that row active.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle44_1.Top = triangle44_2.Top
                                            triangle44_1.Left = triangle44_2.Left
                                            triangle44_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' The piece below is checked as in the first search: Top + 53, same Left, couleur 1 or
            ' 4. Its value goes into chiffre4h.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2


                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle44_1.Top + 53 = ctrl3.Top And triangle44_1.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle44_1.Top = triangle44_2.Top
                                            triangle44_1.Left = triangle44_2.Left

                                            triangle44_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If
            ' This is the same overlap rejection as after the first search. It comes before the
            ' window is created, so a refused drop never opens calculseul.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle44_1.Top = ctrl4.Top And triangle44_1.Left = ctrl4.Left And ctrl4.Name <> "triangle44_1" Then

                                    triangle44_1.Enabled = True
                                    triangle44_1.Top = triangle44_2.Top
                                    triangle44_1.Left = triangle44_2.Left
                                    triangle44_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window for the second search: row 1 pairs chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4h with chiffre1b, each under the
            ' operation rules used above.
            If trg2 = 1 Then


                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then
                    'afficher chiffres
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d

                    'afficher operation
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Equal values fall to the Else branch, which puts chiffre1d first.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If


                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then

                    'chiffres multiples

                    Randomize()
                    'chiffres multiples
                    mul = Int((2 * Rnd()) + 1)

                    ' mul 1 keeps chiffre2g first and mul 2 puts chiffre1d first, drawn the same
                    ' way as in the first window.
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If


                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If

                ' Row 2 of this window is filled only when trd2 = 1, that is, when a piece sat
                ' exactly 30 to the left of the snapped position.
                If trd2 = 1 Then

                    If operation = 1 Then
                        'afficher chiffres
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g

                        'afficher operation
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        'chiffres multiples
                        Randomize()
                        ' A fresh draw for row 2, so its order does not depend on the order chosen
                        ' for row 1.
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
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
                ' Row 3 uses the same chiffre4h and chiffre1b pairing as the first window, gated
                ' by trh2.
                If trh2 = 1 Then

                    If operation = 1 Then
                        'afficher chiffres
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b

                        'afficher operation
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

                        'chiffres multiples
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
                ' The blanking rules match the first window: a missing neighbour turns its row
                ' into "/" and disables that row's result box.
                If trd2 = 0 Then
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
                ' total is disabled only when both extra rows are missing.
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' Only the m labels of rows in use get nombrechiffre, so blanked rows keep no
                ' multiplier text from here.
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
        '/////////////fin///////////////
        '//////////////DEBUT CALCUL DE C+H////////////////////////////////////////////////////////////////

        If trg1 = 0 And trg2 = 0 Then


            ' Third search, tried only when neither side search anchored. The candidate is read
            ' through its h key, and the piece snaps 53 above it. With a candidate at Left 120,
            ' Top 300, a drop at Left 124, Top 250 gives 250 - 300 + 53 = 3 and 124 - 120 = 4,
            ' both within 10, so the piece moves to Left 120, Top 247.
            For a = 1 To 61
                For B = 2 To 6 Step 2


                    triangle = "triangle" & a & "_" & B
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle44_1.Top - ctrl.Top + 53 <= 10 And triangle44_1.Top - ctrl.Top + 53 >= -10 And _
                                    triangle44_1.Left - ctrl.Left <= 10 And triangle44_1.Left - ctrl.Left >= -10 Then

                                    ' Only couleur 1 or 4 is accepted here, the same pair required
                                    ' of a piece found below in the other searches.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h becomes row 1's first value and is paired with
                                        ' chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle44_1.Top = ctrl.Top - 53
                                        triangle44_1.Left = ctrl.Left
                                        triangle44_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle44_1.Top = triangle44_2.Top
                                        triangle44_1.Left = triangle44_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' A side neighbour exactly 30 to the left at the same Top is read through its d key,
            ' with couleur 1 to 4 accepted. Its value goes into chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2


                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle44_1.Left - 30 = ctrl2.Left And triangle44_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle44_1.Top = triangle44_2.Top
                                            triangle44_1.Left = triangle44_2.Left
                                            triangle44_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' The side exactly 30 to the right at the same Top is then checked. Its couleur is
            ' read through its g key, and only 2 or 4 is accepted; any other value undoes the snap
            ' and leaves.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2


                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle44_1.Left + 30 = ctrl3.Left And triangle44_1.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle44_1.Top = triangle44_2.Top
                                            triangle44_1.Left = triangle44_2.Left
                                            triangle44_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' The same overlap rejection runs before this search's window, so a piece landing on a
            ' placed one is refused even after a valid snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2


                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle44_1.Top = ctrl4.Top And triangle44_1.Left = ctrl4.Left And ctrl4.Name <> "triangle44_1" Then

                                    triangle44_1.Enabled = True
                                    triangle44_1.Top = triangle44_2.Top
                                    triangle44_1.Left = triangle44_2.Left
                                    triangle44_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'operation
            If trg3 = 1 Then


                ' Row 1 pairs chiffre2h with chiffre1b, and row 2 pairs chiffre3d with chiffre1g,
                ' under the same operation rules as the other windows.
                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then
                    'afficher chiffres
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b

                    'afficher operation
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Equal values fall to the Else branch, which puts chiffre1b first.
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If


                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then

                    'chiffres multiples

                    Randomize()
                    'chiffres multiples
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If

                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = ":"
                End If

                If trd3 = 1 Then

                    If operation = 1 Then
                        'afficher chiffres
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g

                        'afficher operation
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        'chiffres multiples
                        Randomize()
                        ' A new draw for row 2, independent of row 1's order.
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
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
                If trh3 = 1 Then


                    If operation = 1 Then
                        'afficher chiffres
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b

                        'afficher operation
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

                        'chiffres multiples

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
                ' As in the other windows, rows without a neighbour show "/" and their result
                ' boxes are disabled.
                If trd3 = 0 Then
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
                ' The multiplier text goes into the m labels of rows 1 and 2 and, when trh3 is 1,
                ' row 3, mirroring the other windows.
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
        '////////////////fin///////////////
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter rises once for each release that anchored the piece, whichever search
            ' did it. Releases stopped by an Exit Sub above never reach this point.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No search found an anchor, so the piece goes back to triangle44_2's position. It was not
        ' disabled on this path, so it stays movable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle44_1.Top = triangle44_2.Top
            triangle44_1.Left = triangle44_2.Left
        End If

    End Sub
End Class
