' Handles a mouse release on the draggable piece triangle37_1 inside Panel1. A right click hides
' it and shows triangle37_2 instead. A release with any other button tries to snap the piece
' beside a disabled piece already on the board, making three attempts in order: to the right of an
' anchor, to its left, then above it. A later attempt runs only if the earlier ones placed
' nothing, and each join is accepted only when couleur, read back after couleur_triangle runs on
' the key in couleur1, allows it. Once snapped, neighbours on the other sides are checked the same
' way, chiffrage supplies their numbers through chiffre and the chiffred/chiffreg/chiffreh fields,
' and a calculseul window opens with one to three arithmetic pairs for the chosen operation. Any
' rejected join or overlap sends the piece back to triangle37_2's position and ends the handler
' early.
Partial Public Class seul
    Inherits Form

    Private Sub triangle37_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle37_1.MouseUpEvent
        ' One calculation window variable per attempt. At most one window is created per call,
        ' because each later attempt requires the earlier anchor flags to still be 0.
        Dim calcul5 As calculseul
        Dim calcul6 As calculseul
        Dim calcul7 As calculseul
        ' Right button (2) hides this piece and brings triangle37_2 to the front, leaving all
        ' placement state untouched.
        If e.button = 2 Then
            triangle37_1.Visible = False
            triangle37_2.Visible = True
            triangle37_2.BringToFront()
            Exit Sub
        End If
        ' Left button (1) clears the drag flag. Other buttons skip this but still run the
        ' placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' Reset every join flag so results from a previous release never leak into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers carried on this piece's own sides. Each is paired with the number
        ' chiffrage yields for the facing side of a neighbour.
        chiffre1g = 7
        chiffre1d = 4
        chiffre1b = 1
        

        ' First attempt: look for a placed anchor among names triangle1_2 to triangle61_6 with
        ' even suffixes. The inner For Each scans every control in Panel1 for each name, so the
        ' work is 183 names times the number of controls.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                ' Built names follow the pattern triangle{a}_{b}, e.g. a = 12, b = 4 gives
                ' triangle12_4.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as placed, and only if their top lies more
                        ' than one triangle1_1 height above socle1's top.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the 8-letter prefix "triangle", so
                            ' triangle12_4 gives coul12_4d. That key goes to couleur_triangle
                            ' through couleur1, and couleur is tested afterwards.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap zone: the drop point must be within 10 pixels, in each axis, of
                            ' the slot 30 pixels right of the anchor. Example: an anchor at Left
                            ' 100, Top 200 and a drop at Left 135, Top 195 give differences 5 and
                            ' -5, so the piece snaps to Left 130, Top 200.
                            If triangle37_1.Top - ctrl.Top <= 10 And triangle37_1.Top - ctrl.Top >= -10 And triangle37_1.Left - (ctrl.Left + 30) <= 10 And triangle37_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 1 and 4 accept the join. Any other code inside the snap
                                ' zone rejects the move outright, even if another anchor further
                                ' on would have fit.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffred is read straight after chiffrage and copied into
                                    ' chiffre2d before later calls reuse the shared fields.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact slot lets the neighbour checks below
                                    ' use exact equality instead of a tolerance.
                                    triangle37_1.Top = ctrl.Top
                                    triangle37_1.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same state the
                                    ' searches use to recognise other placed pieces. The neighbour
                                    ' rejection paths set it back to True.
                                    triangle37_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected join: return to triangle37_2's position. Enabled
                                    ' was not changed on this path, so it is left as it was.
                                    triangle37_1.Top = triangle37_2.Top
                                    triangle37_1.Left = triangle37_2.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right-neighbour check. Because the piece now sits at its snapped position, only a
        ' disabled piece exactly 30 pixels to the right at the same Top counts.
        If trg1 = 1 Then


            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    ' The same 183 even-suffixed names are scanned again, this time as possible
                    ' neighbours rather than anchors.
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the neighbour's g-suffixed key is tested, whereas the
                                ' anchor search used the d key. Codes 3 and 4 accept.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle37_1.Left + 30 = ctrl2.Left And triangle37_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' A matching right neighbour adds a second pair to the
                                        ' calculation. A mismatch undoes the placement completely,
                                        ' including re-enabling the piece.
                                        trd1 = 1


                                    Else
                                        triangle37_1.Top = triangle37_2.Top
                                        triangle37_1.Left = triangle37_2.Left
                                        triangle37_1.Enabled = True

                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' Lower-neighbour check: a disabled piece exactly 53 pixels below at the same Left,
        ' accepted with codes 2 or 4 on its h key. Its number goes to chiffre4h.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle37_1.Top + 53 = ctrl3.Top And triangle37_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1


                                    Else
                                        triangle37_1.Top = triangle37_2.Top
                                        triangle37_1.Left = triangle37_2.Left
                                        triangle37_1.Enabled = True

                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard over the odd-suffixed names (_1, _3, _5). If another placed piece already
        ' occupies exactly this Top and Left, the piece goes back and the handler ends. The name
        ' test stops the piece matching itself, since it is disabled after snapping and its own
        ' name is in this list.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle37_1.Top = ctrl4.Top And triangle37_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle37_1" Then

                                triangle37_1.Enabled = True
                                triangle37_1.Top = triangle37_2.Top
                                triangle37_1.Left = triangle37_2.Left
                                triangle37_1.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next



        ' The right-hand window is built only after every check above passed. Timer2 is started
        ' and valide is set to "1" each time a window opens, in all three attempts.
        If trg1 = 1 Then
            calcul5 = New calculseul
            calcul5.Show()
            Timer2.Enabled = True
            valide.Text = "1"



            ' First pair: the anchor's chiffre2d against this piece's chiffre1g. Addition keeps
            ' that fixed order.
            If operation = 1 Then
                calcul5.chiffre1.Text = chiffre2d
                calcul5.chiffre2.Text = chiffre1g
                calcul5.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first: chiffre2d 3 with chiffre1g 7 shows 7,
                ' then 3. Equal values take the Else branch, which shows the same numbers either
                ' way.
                If chiffre2d > chiffre1g Then
                    calcul5.chiffre1.Text = chiffre2d
                    calcul5.chiffre2.Text = chiffre1g

                Else
                    calcul5.chiffre1.Text = chiffre1g
                    calcul5.chiffre2.Text = chiffre2d
                End If

                calcul5.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' 2 * Rnd() + 1 lies in [1, 3), so Int gives 1 or 2 with equal chance. The result
                ' only decides which factor is shown first. Randomize reseeds from the system
                ' timer before each draw.
                mul = Int((2 - 1 + 1) * Rnd() + 1)
                If mul = 1 Then

                    calcul5.chiffre1.Text = chiffre2d
                    calcul5.chiffre2.Text = chiffre1g
                Else

                    calcul5.chiffre1.Text = chiffre1g
                    calcul5.chiffre2.Text = chiffre2d
                End If
                calcul5.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction.
                If chiffre2d > chiffre1g Then

                    calcul5.chiffre1.Text = chiffre2d
                    calcul5.chiffre2.Text = chiffre1g
                Else

                    calcul5.chiffre1.Text = chiffre1g
                    calcul5.chiffre2.Text = chiffre2d
                End If
                calcul5.signe1.Text = ":"

            End If



            ' Second pair, filled only when a right neighbour matched: the neighbour's chiffre3g
            ' against this piece's chiffre1d, ordered by the same per-operation rules.
            If trd1 = 1 Then



                If operation = 1 Then

                    calcul5.chiffre3.Text = chiffre3g
                    calcul5.chiffre4.Text = chiffre1d
                    calcul5.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul5.chiffre3.Text = chiffre3g
                        calcul5.chiffre4.Text = chiffre1d
                    Else
                        calcul5.chiffre3.Text = chiffre1d
                        calcul5.chiffre4.Text = chiffre3g
                    End If
                    calcul5.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Each pair makes its own draw, so two pairs in one window can be ordered
                    ' differently.
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then

                        calcul5.chiffre3.Text = chiffre3g
                        calcul5.chiffre4.Text = chiffre1d
                    Else

                        calcul5.chiffre3.Text = chiffre1d
                        calcul5.chiffre4.Text = chiffre3g
                    End If
                    calcul5.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        calcul5.chiffre3.Text = chiffre3g
                        calcul5.chiffre4.Text = chiffre1d
                    Else

                        calcul5.chiffre3.Text = chiffre1d
                        calcul5.chiffre4.Text = chiffre3g
                    End If
                    calcul5.signe2.Text = ":"

                End If

            End If

            ' Third pair, from the lower neighbour: chiffre4h against chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then

                    calcul5.chiffre5.Text = chiffre4h
                    calcul5.chiffre6.Text = chiffre1b
                    calcul5.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul5.chiffre5.Text = chiffre4h
                        calcul5.chiffre6.Text = chiffre1b
                    Else
                        calcul5.chiffre5.Text = chiffre1b
                        calcul5.chiffre6.Text = chiffre4h
                    End If
                    calcul5.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then

                        calcul5.chiffre5.Text = chiffre4h
                        calcul5.chiffre6.Text = chiffre1b
                    Else

                        calcul5.chiffre5.Text = chiffre1b
                        calcul5.chiffre6.Text = chiffre4h
                    End If
                    calcul5.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then

                        calcul5.chiffre5.Text = chiffre4h
                        calcul5.chiffre6.Text = chiffre1b
                    Else

                        calcul5.chiffre5.Text = chiffre1b
                        calcul5.chiffre6.Text = chiffre4h
                    End If
                    calcul5.signe3.Text = ":"

                End If

            End If

            ' A pair with no neighbour is blanked with "/" and its answer box is disabled so it
            ' cannot be filled in.
            If trd1 = 0 Then
                calcul5.chiffre3.Text = "/"
                calcul5.chiffre4.Text = "/"
                calcul5.resultat2.Text = "/"
                calcul5.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul5.chiffre5.Text = "/"
                calcul5.chiffre6.Text = "/"
                calcul5.resultat3.Text = "/"
                calcul5.resultat3.Enabled = False
            End If
            ' The total box is blanked and disabled only when both extra pairs are absent, leaving
            ' the single first pair.
            If trd1 = 0 And trh1 = 0 Then
                calcul5.total.Text = "/"
                calcul5.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each operand label of a filled pair gets nombrechiffre
            ' followed by " x". Labels m1 and m2 always belong to the first pair; m3 to m6 are
            ' written only for the pairs present.
            If chiffremultiple = 1 Then

                calcul5.m1.Text = nombrechiffre & " " & "x"
                calcul5.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    calcul5.m3.Text = nombrechiffre & " " & "x"
                    calcul5.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    calcul5.m5.Text = nombrechiffre & " " & "x"
                    calcul5.m6.Text = nombrechiffre & " " & "x"
                End If

            End If
        End If

        ' Second attempt, only if the right-hand one did not snap. The anchor's g key is tested,
        ' and the slot is 30 pixels to the anchor's left.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 100 gives a target of Left 70. A drop
                                ' between Left 60 and 80, and within 10 pixels vertically, snaps
                                ' there.
                                If triangle37_1.Top - ctrl.Top <= 10 And triangle37_1.Top - ctrl.Top >= -10 And triangle37_1.Left - (ctrl.Left - 30) <= 10 And triangle37_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' As in the first attempt, a wrong code on any anchor inside
                                    ' the zone aborts the whole release.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle37_1.Top = ctrl.Top
                                        triangle37_1.Left = ctrl.Left - 30
                                        triangle37_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        triangle37_1.Top = triangle37_2.Top
                                        triangle37_1.Left = triangle37_2.Left

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-neighbour check, the mirror of the right-hand one: a piece exactly 30 pixels to
            ' the left, tested on its d key with codes 1 or 4. Its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle37_1.Left - 30 = ctrl2.Left And triangle37_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1


                                        Else
                                            triangle37_1.Top = triangle37_2.Top
                                            triangle37_1.Left = triangle37_2.Left
                                            triangle37_1.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' Lower-neighbour check, the same as in the first attempt, setting trh2 instead.
            If trg2 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle37_1.Top + 53 = ctrl3.Top And triangle37_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1


                                        Else
                                            triangle37_1.Top = triangle37_2.Top
                                            triangle37_1.Left = triangle37_2.Left
                                            triangle37_1.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap guard runs even if this attempt found no anchor. In that case the piece
            ' has not moved, so it can only trigger on a placed piece sitting exactly at the
            ' dropped position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_1.Top = ctrl4.Top And triangle37_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle37_1" Then

                                    triangle37_1.Enabled = True
                                    triangle37_1.Top = triangle37_2.Top
                                    triangle37_1.Left = triangle37_2.Left
                                    triangle37_1.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next



            ' Window for the left-hand attempt. The first pair is the anchor's chiffre2g against
            ' this piece's chiffre1d; the side pair is chiffre3d against chiffre1g.
            If trg2 = 1 Then
                calcul6 = New calculseul
                calcul6.Show()
                Timer2.Enabled = True
                valide.Text = "1"


                If operation = 1 Then
                    calcul6.chiffre1.Text = chiffre2g
                    calcul6.chiffre2.Text = chiffre1d
                    calcul6.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Same larger-first ordering for subtraction as in the first window.
                    If chiffre2g > chiffre1d Then
                        calcul6.chiffre1.Text = chiffre2g
                        calcul6.chiffre2.Text = chiffre1d
                    Else

                        calcul6.chiffre1.Text = chiffre1d
                        calcul6.chiffre2.Text = chiffre2g
                    End If
                    calcul6.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Independent draw for the first pair's order, as in the first window.
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then

                        calcul6.chiffre1.Text = chiffre2g
                        calcul6.chiffre2.Text = chiffre1d

                    Else

                        calcul6.chiffre1.Text = chiffre1d
                        calcul6.chiffre2.Text = chiffre2g

                    End If
                    calcul6.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        calcul6.chiffre1.Text = chiffre2g
                        calcul6.chiffre2.Text = chiffre1d
                    Else
                        calcul6.chiffre1.Text = chiffre1d
                        calcul6.chiffre2.Text = chiffre2g
                    End If
                    calcul6.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul6.chiffre3.Text = chiffre3d
                        calcul6.chiffre4.Text = chiffre1g
                        calcul6.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul6.chiffre3.Text = chiffre3d
                            calcul6.chiffre4.Text = chiffre1g
                        Else

                            calcul6.chiffre3.Text = chiffre1g
                            calcul6.chiffre4.Text = chiffre3d
                        End If
                        calcul6.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then

                            calcul6.chiffre3.Text = chiffre3d
                            calcul6.chiffre4.Text = chiffre1g
                        Else

                            calcul6.chiffre3.Text = chiffre1g
                            calcul6.chiffre4.Text = chiffre3d
                        End If
                        calcul6.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calcul6.chiffre3.Text = chiffre3d
                            calcul6.chiffre4.Text = chiffre1g
                        Else

                            calcul6.chiffre3.Text = chiffre1g
                            calcul6.chiffre4.Text = chiffre3d
                        End If
                        calcul6.signe2.Text = ":"

                    End If

                End If
                ' The lower pair reads chiffre4h, which is set in this call whenever trh2 is 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul6.chiffre5.Text = chiffre4h
                        calcul6.chiffre6.Text = chiffre1b
                        calcul6.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul6.chiffre5.Text = chiffre4h
                            calcul6.chiffre6.Text = chiffre1b
                        Else

                            calcul6.chiffre5.Text = chiffre1b
                            calcul6.chiffre6.Text = chiffre4h
                        End If
                        calcul6.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then

                            calcul6.chiffre5.Text = chiffre4h
                            calcul6.chiffre6.Text = chiffre1b
                        Else

                            calcul6.chiffre5.Text = chiffre1b
                            calcul6.chiffre6.Text = chiffre4h
                        End If
                        calcul6.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calcul6.chiffre5.Text = chiffre4h
                            calcul6.chiffre6.Text = chiffre1b
                        Else

                            calcul6.chiffre5.Text = chiffre1b
                            calcul6.chiffre6.Text = chiffre4h
                        End If
                        calcul6.signe3.Text = ":"

                    End If

                End If
                ' Same blanking rules as the first window, keyed on trd2 and trh2.
                If trd2 = 0 Then
                    calcul6.chiffre3.Text = "/"
                    calcul6.chiffre4.Text = "/"
                    calcul6.resultat2.Text = "/"
                    calcul6.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul6.chiffre5.Text = "/"
                    calcul6.chiffre6.Text = "/"
                    calcul6.resultat3.Text = "/"
                    calcul6.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul6.total.Text = "/"
                    calcul6.total.Enabled = False
                End If

                ' Operand prefixes follow the same pattern, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then

                    calcul6.m1.Text = nombrechiffre & " " & "x"
                    calcul6.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        calcul6.m3.Text = nombrechiffre & " " & "x"
                        calcul6.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        calcul6.m5.Text = nombrechiffre & " " & "x"
                        calcul6.m6.Text = nombrechiffre & " " & "x"
                    End If

                End If
            End If
        End If

        ' Third attempt, only when neither side join snapped: look for an anchor directly below,
        ' using its h key with codes 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The +53 term shifts the comparison so the target Top is 53
                                ' pixels above the anchor. Example: an anchor at Top 300 gives
                                ' target 247; a drop at Top 250 yields 250 - 300 + 53 = 3, inside
                                ' the window, and the piece snaps to Top 247 at the anchor's Left.
                                If triangle37_1.Top - ctrl.Top + 53 <= 10 And triangle37_1.Top - ctrl.Top + 53 >= -10 And triangle37_1.Left - ctrl.Left <= 10 And triangle37_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        triangle37_1.Top = ctrl.Top - 53
                                        triangle37_1.Left = ctrl.Left
                                        triangle37_1.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle37_1.Top = triangle37_2.Top
                                        triangle37_1.Left = triangle37_2.Left

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbours of a piece placed above an anchor. First, a piece exactly 30 pixels
            ' to the left is tested on its d key with codes 1 or 4.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle37_1.Left - 30 = ctrl2.Left And triangle37_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1


                                        Else
                                            triangle37_1.Top = triangle37_2.Top
                                            triangle37_1.Left = triangle37_2.Left
                                            triangle37_1.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Then a piece exactly 30 pixels to the right is tested on its g key with codes 3 or
            ' 4. Either match sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle37_1.Left + 30 = ctrl3.Left And triangle37_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1


                                        Else
                                            triangle37_1.Top = triangle37_2.Top
                                            triangle37_1.Left = triangle37_2.Left
                                            triangle37_1.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard as in the earlier attempts.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_1.Top = ctrl4.Top And triangle37_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle37_1" Then

                                    triangle37_1.Enabled = True
                                    triangle37_1.Top = triangle37_2.Top
                                    triangle37_1.Left = triangle37_2.Left
                                    triangle37_1.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next



            ' Window for the above-anchor attempt. The first pair is the anchor's chiffre2h
            ' against this piece's chiffre1b.
            If trg3 = 1 Then
                calcul7 = New calculseul
                calcul7.Show()
                Timer2.Enabled = True
                valide.Text = "1"


                If operation = 1 Then
                    calcul7.chiffre1.Text = chiffre2h
                    calcul7.chiffre2.Text = chiffre1b
                    calcul7.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul7.chiffre1.Text = chiffre2h
                        calcul7.chiffre2.Text = chiffre1b
                    Else

                        calcul7.chiffre1.Text = chiffre1b
                        calcul7.chiffre2.Text = chiffre2h
                    End If
                    calcul7.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then

                        calcul7.chiffre1.Text = chiffre2h
                        calcul7.chiffre2.Text = chiffre1b
                    Else

                        calcul7.chiffre1.Text = chiffre1b
                        calcul7.chiffre2.Text = chiffre2h
                    End If
                    calcul7.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then

                        calcul7.chiffre1.Text = chiffre2h
                        calcul7.chiffre2.Text = chiffre1b
                    Else

                        calcul7.chiffre1.Text = chiffre1b
                        calcul7.chiffre2.Text = chiffre2h
                    End If
                    calcul7.signe1.Text = ":"

                End If
                ' The side pair shows chiffre3d against chiffre1g whenever trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then

                        calcul7.chiffre3.Text = chiffre3d
                        calcul7.chiffre4.Text = chiffre1g
                        calcul7.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul7.chiffre3.Text = chiffre3d
                            calcul7.chiffre4.Text = chiffre1g
                        Else

                            calcul7.chiffre3.Text = chiffre1g
                            calcul7.chiffre4.Text = chiffre3d
                        End If
                        calcul7.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then

                            calcul7.chiffre3.Text = chiffre3d
                            calcul7.chiffre4.Text = chiffre1g
                        Else

                            calcul7.chiffre3.Text = chiffre1g
                            calcul7.chiffre4.Text = chiffre3d
                        End If
                        calcul7.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calcul7.chiffre3.Text = chiffre3d
                            calcul7.chiffre4.Text = chiffre1g
                        Else

                            calcul7.chiffre3.Text = chiffre1g
                            calcul7.chiffre4.Text = chiffre3d
                        End If
                        calcul7.signe2.Text = ":"

                    End If

                End If
                ' Third pair, with the same per-operation ordering: chiffre4h against chiffre1b.
                If trh3 = 1 Then

                    If operation = 1 Then

                        calcul7.chiffre5.Text = chiffre4h
                        calcul7.chiffre6.Text = chiffre1b
                        calcul7.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul7.chiffre5.Text = chiffre4h
                            calcul7.chiffre6.Text = chiffre1b
                        Else

                            calcul7.chiffre5.Text = chiffre1b
                            calcul7.chiffre6.Text = chiffre4h
                        End If
                        calcul7.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            calcul7.chiffre5.Text = chiffre4h
                            calcul7.chiffre6.Text = chiffre1b
                        Else
                            calcul7.chiffre5.Text = chiffre1b
                            calcul7.chiffre6.Text = chiffre4h
                        End If
                        calcul7.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calcul7.chiffre5.Text = chiffre4h
                            calcul7.chiffre6.Text = chiffre1b
                        Else

                            calcul7.chiffre5.Text = chiffre1b
                            calcul7.chiffre6.Text = chiffre4h
                        End If
                        calcul7.signe3.Text = ":"

                    End If

                End If
                ' Blanking rules as before, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    calcul7.chiffre3.Text = "/"
                    calcul7.chiffre4.Text = "/"
                    calcul7.resultat2.Text = "/"
                    calcul7.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul7.chiffre5.Text = "/"
                    calcul7.chiffre6.Text = "/"
                    calcul7.resultat3.Text = "/"
                    calcul7.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul7.total.Text = "/"
                    calcul7.total.Enabled = False
                End If

                ' Prefixes as in the other windows, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then

                    calcul7.m1.Text = nombrechiffre & " " & "x"
                    calcul7.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        calcul7.m3.Text = nombrechiffre & " " & "x"
                        calcul7.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        calcul7.m5.Text = nombrechiffre & " " & "x"
                        calcul7.m6.Text = nombrechiffre & " " & "x"
                    End If

                End If
            End If
        End If
        ' Count a successful placement once, whichever attempt produced it. Every rejection left
        ' through Exit Sub, so reaching here with a set flag means all checks passed.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor was within any snap window, so the piece returns to triangle37_2's position.
        ' Enabled is untouched because no snap happened.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle37_1.Top = triangle37_2.Top
            triangle37_1.Left = triangle37_2.Left

        End If
    End Sub

End Class
