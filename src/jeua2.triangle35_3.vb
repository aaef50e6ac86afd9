' Handles the mouse release of one draggable triangle piece on Panel1. It tries to snap the piece
' next to an already-placed piece, checks the colour and overlap of its new neighbours, then opens
' a calculseul form filled with arithmetic pairs built from neighbour values and this piece's
' three fixed values. Three snap positions are tried in turn, each only if the earlier ones
' failed. The flags trg1–trg3, trd1–trd3 and trh1–trh3 carry which matches succeeded into the
' form-filling code. Placed pieces are recognised only by Enabled = False, and the shared fields
' operation, chiffremultiple and nombrechiffre decide the signs and labels written.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle35_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle35_3.MouseUpEvent
        ' Right-click (button 2) does no placement at all: it swaps this piece for triangle35_4 by
        ' visibility and returns at once. A left-button release clears _mouseDown before
        ' placement. Any other button goes straight to placement with _mouseDown untouched.
        If e.button = 2 Then
            triangle35_3.Visible = False
            triangle35_4.Visible = True
            triangle35_4.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Every flag is cleared on each release, so results from an earlier drop never leak into
        ' this one. Below, a flag of 1 means the match was found during this call.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This piece's own three values are fixed here. Each calculation row later pairs one of
        ' them with a value read from a matching neighbour.
        chiffre1g = 9
        chiffre1d = 4
        chiffre1b = 3

        ' First snap attempt. It builds every name from triangle1_2 to triangle61_6 using even
        ' suffixes only (183 names) and compares each against every control in Panel1, so the cost
        ' grows with both counts.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed piece. Only pieces lying more than
                        ' one triangle height above socle1 can be snapped against; the later
                        ' neighbour scans drop this height test.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 strips the 8-letter prefix "triangle", so
                            ' triangle12_4 gives couleur1 = "coul12_4d". couleur_triangle is then
                            ' called, and couleur is tested after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap tolerance is ±10 pixels around the spot 30 pixels right of the
                            ' placed piece. Example: a placed piece at Left 200, Top 100 and a
                            ' drop at Left 236, Top 95 give differences 6 and -5, so the piece
                            ' snaps to Left 230, Top 100.
                            If triangle35_3.Top - ctrl.Top <= 10 And triangle35_3.Top - ctrl.Top >= -10 And triangle35_3.Left - (ctrl.Left + 30) <= 10 And triangle35_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 2 or 4 accepts this side. chiffrage is run on the
                                ' same "coul…d" name, and its chiffred result becomes chiffre2d.
                                ' Disabling the piece marks it as placed, the same test these
                                ' scans use to find placed pieces.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle35_3.Top = ctrl.Top
                                    triangle35_3.Left = ctrl.Left + 30
                                    triangle35_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour puts the piece back at triangle35_2's
                                    ' position and ends the call, so neither the form nor the
                                    ' counter is reached.
                                    triangle35_3.Top = triangle35_2.Top
                                    triangle35_3.Left = triangle35_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Runs only after a first-attempt snap. A placed even-suffix piece exactly 30 pixels to
        ' the right at the same Top must accept through couleur 1 or 4. Equality is exact here
        ' because the snap has just aligned this piece; the match stores chiffre3g and sets trd1.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle35_3.Left + 30 = ctrl2.Left And triangle35_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch here also re-enables the piece, undoing the
                                        ' snap's Enabled = False so it can be dragged again. trg1
                                        ' stays 1, but Exit Sub skips the form and the counter.
                                        triangle35_3.Top = triangle35_2.Top
                                        triangle35_3.Left = triangle35_2.Left
                                        triangle35_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Checks for a placed piece exactly 53 pixels below at the same Left, which must accept
        ' through couleur 3 or 4. Its value goes to chiffre4h, and trh1 is set.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle35_3.Top + 53 = ctrl3.Top And triangle35_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle35_3.Top = triangle35_2.Top
                                        triangle35_3.Left = triangle35_2.Left
                                        triangle35_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard. It scans the odd-suffix names (_1, _3, _5) and rejects the drop if a
        ' disabled one sits at exactly the same Top and Left. The name test is needed because this
        ' piece has suffix 3 and may itself be disabled after snapping. The guard runs even when
        ' trg1 is 0.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle35_3.Top = ctrl4.Top And triangle35_3.Left = ctrl4.Left And ctrl4.Name <> "triangle35_3" Then
                                ' Enabled is set True both before and after the move, so the piece
                                ' always ends up enabled at triangle35_2's position.
                                triangle35_3.Enabled = True
                                triangle35_3.Top = triangle35_2.Top
                                triangle35_3.Left = triangle35_2.Left
                                triangle35_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A first-attempt snap opens a new calculseul form. Show is non-modal, so this handler
        ' keeps running and fills the form's labels while it is already visible.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()


            ' Operation 1 adds in a fixed order, 2 and 4 put the larger value first, and 3 picks
            ' the order at random. Any other value leaves row one's operands and sign unset.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger value goes first, so the subtraction shown is never negative.
                ' chiffre2d 3 against chiffre1g 9 gives "9 - 3". Equal values take the Else
                ' branch, which shows the same numbers.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g

                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with equal
                ' chance. Randomize reseeds from the system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction. Nothing here checks
                ' that the division comes out even.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g

                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If


            ' Row two appears only if the right-hand neighbour matched. Its chiffre3g is paired
            ' with chiffre1d under the same per-operation rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d

                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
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

            ' Row three appears only if the lower neighbour matched, pairing chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b

                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b

                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If

            ' A row with no matching neighbour is filled with "/", and its answer box is disabled
            ' so nothing can be typed there.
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

            ' With neither extra row present, the total box is also shown as "/" and disabled,
            ' leaving only row one's answer.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active row's operand labels get nombrechiffre
            ' followed by " x"; with nombrechiffre 2 a label reads "2 x". Rows already set to "/"
            ' get no prefix.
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
        ' Second snap attempt, tried only when the first found nothing. The target spot is 30
        ' pixels left of the placed piece, the colour comes from its "g" name, and couleur 1 or 4
        ' accepts. Example: a placed piece at Left 200 and a drop at Left 175 give 175 - 170 = 5,
        ' inside tolerance, so the piece snaps to Left 170.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle35_3.Top - ctrl.Top <= 10 And triangle35_3.Top - ctrl.Top >= -10 And triangle35_3.Left - (ctrl.Left - 30) <= 10 And triangle35_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle35_3.Top = ctrl.Top
                                        triangle35_3.Left = ctrl.Left - 30
                                        triangle35_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path; nothing in this
                                        ' handler reads it.
                                        gauche = 1
                                    Else
                                        triangle35_3.Top = triangle35_2.Top
                                        triangle35_3.Left = triangle35_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After a second-attempt snap, a piece exactly 30 pixels further left at the same Top
            ' must accept through couleur 2 or 4. The match gives chiffre3d and sets trd2.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle35_3.Left - 30 = ctrl2.Left And triangle35_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle35_3.Top = triangle35_2.Top
                                            triangle35_3.Left = triangle35_2.Left
                                            triangle35_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same below-neighbour check as in the first attempt, this time setting trh2. It
            ' writes the same shared chiffre4h field.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle35_3.Top + 53 = ctrl3.Top And triangle35_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle35_3.Top = triangle35_2.Top
                                            triangle35_3.Left = triangle35_2.Left
                                            triangle35_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap guard as after the first attempt. It is needed again because this piece
            ' may just have been disabled at a new spot.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle35_3.Top = ctrl4.Top And triangle35_3.Left = ctrl4.Left And ctrl4.Name <> "triangle35_3" Then
                                    triangle35_3.Enabled = True
                                    triangle35_3.Top = triangle35_2.Top
                                    triangle35_3.Left = triangle35_2.Left
                                    triangle35_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form filling mirrors the first attempt with the sides swapped: row one pairs
            ' chiffre2g with chiffre1d, and row two pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()


                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d

                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d

                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g

                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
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

                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b

                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b

                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If

                ' Unmatched rows get "/" placeholders and disabled answer boxes, exactly as in the
                ' first attempt's form.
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

                ' Applies the same nombrechiffre " x" prefix rule, limited to rows whose neighbour
                ' matched.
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

        ' Third attempt, only if neither side attempt snapped. The target spot is 53 pixels above
        ' a placed piece, read through its "h" name, and couleur 3 or 4 accepts. Example: a piece
        ' at Top 300 and a drop at Top 250 give 250 - 300 + 53 = 3, inside tolerance, so the piece
        ' snaps to Top 247.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle35_3.Top - ctrl.Top + 53 <= 10 And triangle35_3.Top - ctrl.Top + 53 >= -10 And triangle35_3.Left - ctrl.Left <= 10 And triangle35_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle35_3.Top = ctrl.Top - 53
                                        triangle35_3.Left = ctrl.Left
                                        triangle35_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle35_3.Top = triangle35_2.Top
                                        triangle35_3.Left = triangle35_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After the vertical snap, a piece exactly 30 pixels left through "d" (couleur 2 or 4)
            ' and one exactly 30 pixels right through "g" (couleur 1 or 4) are checked in turn.
            ' Either match sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle35_3.Left - 30 = ctrl2.Left And triangle35_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle35_3.Top = triangle35_2.Top
                                            triangle35_3.Left = triangle35_2.Left
                                            triangle35_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle35_3.Left + 30 = ctrl3.Left And triangle35_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle35_3.Top = triangle35_2.Top
                                            triangle35_3.Left = triangle35_2.Left
                                            triangle35_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap guard once more, rejecting the drop if another disabled odd-suffix piece now
            ' shares this exact Top and Left.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle35_3.Top = ctrl4.Top And triangle35_3.Left = ctrl4.Left And ctrl4.Name <> "triangle35_3" Then
                                    triangle35_3.Enabled = True
                                    triangle35_3.Top = triangle35_2.Top
                                    triangle35_3.Left = triangle35_2.Left
                                    triangle35_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row one pairs chiffre2h with chiffre1b, and row two, shown when trd3 is 1, pairs
            ' chiffre3d with chiffre1g, under the same per-operation ordering rules.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()


                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b

                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b

                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g

                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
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

                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b

                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b

                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If

                ' Same placeholder rule: each row whose flag is still 0 shows "/" with its answer
                ' box disabled.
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

                ' Same multiplier-label rule as the other two forms, driven by trd3 and trh3.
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

        ' The counter grows by one per accepted drop. Every rejection exits earlier, so a snap
        ' followed by a failed neighbour or overlap check is never counted. compteur shows the
        ' running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' With no snap at all, the piece goes back to triangle35_2's position. Enabled is not
        ' changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle35_3.Top = triangle35_2.Top
            triangle35_3.Left = triangle35_2.Left
        End If
    End Sub

End Class
