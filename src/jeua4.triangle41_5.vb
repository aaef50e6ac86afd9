' Partial form jeua4 handles the release of the draggable tile triangle41_5 on Panel1. A right
' release swaps it for triangle41_6. Any other release tries to attach it to a tile already placed
' on the board: first to that tile's right, then to its left, then above it. Each match checks
' colour codes through couleur_triangle and reads edge numbers through chiffrage. Both helpers
' share state through fields: couleur1 must be set before couleur_triangle, after which couleur is
' read, and chiffre must be set before chiffrage, after which chiffreg, chiffred or chiffreh is
' read. A rejected drop sends the tile back to triangle41_2's position and stops. An accepted one
' opens a calculseul form showing one to three operations and increments the placed-tile counter.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The three attachment attempts run in order, and each later one runs only when the earlier
    ''' ones found no anchor (trg1, then trg2). Any colour mismatch or overlap leaves through Exit
    ''' Sub, so no form opens and the counter does not change.
    ''' </summary>
    Private Sub triangle41_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle41_5.MouseUpEvent

        ' In the VB6 mouse-button convention, button 2 is the right button; it swaps this tile for
        ' triangle41_6. The placement checks below do not run after a right release.
        If e.button = 2 Then
            triangle41_5.Visible = False
            triangle41_6.Visible = True
            triangle41_6.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown. A release with any button other than 2 still runs
        ' all of the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are not declared here, so they keep their values between calls and must be
        ' reset on every release. trgN marks that an anchor was found in attempt N, trdN marks a
        ' side neighbour, and trhN marks a neighbour 53 pixels below.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed edge numbers of this tile. They are always the second operand paired with a
        ' neighbour's number in the calculseul form: chiffre1g with a tile on its left, chiffre1d
        ' with one on its right, chiffre1b with one below.
        chiffre1g = 5
        chiffre1d = 1
        chiffre1b = 1

        ' First attempt: anchor on a placed tile that lies to the left of the drop point. The
        ' loops build 61 × 3 = 183 names (suffixes 2, 4, 6 only), and for each name the inner For
        ' Each walks every control in Panel1 looking for a control with that name.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is how placed tiles are recognised throughout this
                        ' handler. Anchors must also sit higher than socle1.Top minus one tile
                        ' height; the neighbour scans further down do not apply this limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle". For
                            ' "triangle12_4" it yields "12_4", giving "coul12_4d". The length 12
                            ' only needs to cover the rest of the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 has to be
                            ' assigned first. The call runs for every placed candidate, even those
                            ' out of range.
                            couleur_triangle()
                            ' Accepts a drop within ±10 pixels of the spot 30 pixels right of the
                            ' candidate. For a candidate at Left 100, Top 200, a drop at Left 137,
                            ' Top 195 gives 137 − 130 = 7 and 195 − 200 = −5, so it matches.
                            If ((triangle41_5.Top - ctrl.Top <= 10) And (triangle41_5.Top - ctrl.Top >= -10) And (triangle41_5.Left - (ctrl.Left + 30) <= 10) And (triangle41_5.Left - (ctrl.Left + 30) >= -10)) Then
                                ' Only colour codes 2 or 4 on the candidate's "d" side allow this
                                ' tile to attach there. Any other code rejects the drop outright,
                                ' even if the position matched.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads chiffre, and its result for a "d" key is
                                    ' taken from chiffred. It is kept in chiffre2d so later
                                    ' chiffrage calls cannot overwrite it.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset is what lets the neighbour
                                    ' checks below use strict equality instead of a tolerance.
                                    triangle41_5.Top = ctrl.Top
                                    triangle41_5.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed for every later scan,
                                    ' including the overlap check, which is why that check
                                    ' excludes triangle41_5 by name.
                                    triangle41_5.Enabled = False
                                    trg1 = 1

                                Else
                                    ' Rejection returns the tile to triangle41_2's position. Exit
                                    ' Sub skips the form and the counter.
                                    triangle41_5.Top = triangle41_2.Top
                                    triangle41_5.Left = triangle41_2.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If


                Next


            Next

        Next

        ' With the tile snapped, looks for a placed tile exactly 30 pixels to its right at the
        ' same Top. That tile's "g" side must carry colour 1 or 4.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If ((triangle41_5.Left + 30 = ctrl2.Left) And (triangle41_5.Top = ctrl2.Top)) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's number is kept for row two of the form,
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' Rejection here also re-enables the tile, undoing the
                                        ' placement made during the anchor scan.
                                        triangle41_5.Top = triangle41_2.Top
                                        triangle41_5.Left = triangle41_2.Left
                                        triangle41_5.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If

        ' Looks for a placed tile exactly 53 pixels below at the same Left. Its "h" side accepts
        ' any colour code from 1 to 4.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle41_5.Top + 53 = ctrl3.Top) And (triangle41_5.Left = ctrl3.Left) Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' Stored for row three, paired with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        ' Same rollback as the side-neighbour rejection: original
                                        ' position restored and tile enabled again.
                                        triangle41_5.Top = triangle41_2.Top
                                        triangle41_5.Left = triangle41_2.Left
                                        triangle41_5.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If

        ' Overlap check over the odd-suffix tiles (1, 3, 5). If a placed one occupies exactly the
        ' same Top and Left, the drop is undone. This check runs even when no anchor matched.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' Without the name test, a snapped triangle41_5, which is disabled and
                            ' has suffix 5, would match itself and always be rejected.
                            If (triangle41_5.Top = ctrl4.Top) And (triangle41_5.Left = ctrl4.Left) And ctrl4.Name <> "triangle41_5" Then
                                triangle41_5.Enabled = True
                                triangle41_5.Top = triangle41_2.Top
                                triangle41_5.Left = triangle41_2.Left
                                triangle41_5.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul form is created and shown for each accepted drop; no reference to it is
        ' kept after this handler.
        If trg1 = 1 Then

            Dim frm1 As calculseul = New calculseul
            frm1.Show()

            ' operation selects the sign: 1 "+", 2 "-", 3 "x", 4 ":". Row one pairs the anchor's
            ' chiffre2d with this tile's chiffre1g.
            If operation = 1 Then
                frm1.chiffre1.Text = chiffre2d
                frm1.chiffre2.Text = chiffre1g
                frm1.signe1.Text = "+"


            ElseIf operation = 2 Then

                ' Subtraction puts the larger value first. With chiffre2d = 3 and chiffre1g = 5,
                ' the row reads 5 − 3.
                If chiffre2d > chiffre1g Then
                    frm1.chiffre1.Text = chiffre2d
                    frm1.chiffre2.Text = chiffre1g
                Else
                    frm1.chiffre1.Text = chiffre1g
                    frm1.chiffre2.Text = chiffre2d
                End If
                frm1.signe1.Text = "-"


            ElseIf operation = 3 Then
                Randomize()
                ' Rnd is in [0, 1), so Rnd × 2 + 1 is in [1, 3) and Int gives 1 or 2. This picks
                ' the operand order of the multiplication at random.
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then
                    frm1.chiffre1.Text = chiffre2d
                    frm1.chiffre2.Text = chiffre1g
                Else
                    frm1.chiffre1.Text = chiffre1g
                    frm1.chiffre2.Text = chiffre2d
                End If
                frm1.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division also puts the larger value first, using the same comparison as
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    frm1.chiffre1.Text = chiffre2d
                    frm1.chiffre2.Text = chiffre1g
                Else
                    frm1.chiffre1.Text = chiffre1g
                    frm1.chiffre2.Text = chiffre2d
                End If
                frm1.signe1.Text = ":"

            End If

            ' Row two is filled only when a right-hand neighbour was accepted, using the same
            ' per-operation ordering rules as row one.
            If trd1 = 1 Then

                If operation = 1 Then
                    frm1.chiffre3.Text = chiffre3g
                    frm1.chiffre4.Text = chiffre1d
                    frm1.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        frm1.chiffre3.Text = chiffre3g
                        frm1.chiffre4.Text = chiffre1d
                    Else
                        frm1.chiffre3.Text = chiffre1d
                        frm1.chiffre4.Text = chiffre3g
                    End If
                    frm1.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        frm1.chiffre3.Text = chiffre3g
                        frm1.chiffre4.Text = chiffre1d

                    Else
                        frm1.chiffre3.Text = chiffre1d
                        frm1.chiffre4.Text = chiffre3g

                    End If
                    frm1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        frm1.chiffre3.Text = chiffre3g
                        frm1.chiffre4.Text = chiffre1d
                    Else
                        frm1.chiffre3.Text = chiffre1d
                        frm1.chiffre4.Text = chiffre3g
                    End If
                    frm1.signe2.Text = ":"
                End If
            End If

            ' Row three uses the number of the tile below and chiffre1b, with the same ordering
            ' rules.
            If trh1 = 1 Then

                If operation = 1 Then
                    frm1.chiffre5.Text = chiffre4h
                    frm1.chiffre6.Text = chiffre1b
                    frm1.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        frm1.chiffre5.Text = chiffre4h
                        frm1.chiffre6.Text = chiffre1b
                    Else
                        frm1.chiffre5.Text = chiffre1b
                        frm1.chiffre6.Text = chiffre4h
                    End If
                    frm1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        frm1.chiffre5.Text = chiffre4h
                        frm1.chiffre6.Text = chiffre1b

                    Else
                        frm1.chiffre5.Text = chiffre1b
                        frm1.chiffre6.Text = chiffre4h

                    End If
                    frm1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        frm1.chiffre5.Text = chiffre4h
                        frm1.chiffre6.Text = chiffre1b
                    Else
                        frm1.chiffre5.Text = chiffre1b
                        frm1.chiffre6.Text = chiffre4h
                    End If
                    frm1.signe3.Text = ":"
                End If
            End If

            ' A missing row shows "/" in its operands and result, and its result box is disabled
            ' so no answer can be typed.
            If trd1 = 0 Then
                frm1.chiffre3.Text = "/"
                frm1.chiffre4.Text = "/"
                frm1.resultat2.Text = "/"
                frm1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                frm1.chiffre5.Text = "/"
                frm1.chiffre6.Text = "/"
                frm1.resultat3.Text = "/"
                frm1.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both extra rows are missing, leaving row one
            ' alone.
            If trd1 = 0 And trh1 = 0 Then
                frm1.total.Text = "/"
                frm1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled operand label gets nombrechiffre followed by
            ' " x". Rows two and three are prefixed only if they were filled.
            If chiffremultiple = 1 Then
                frm1.m1.Text = nombrechiffre & " x"
                frm1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    frm1.m3.Text = nombrechiffre & " x"
                    frm1.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    frm1.m5.Text = nombrechiffre & " x"
                    frm1.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        ' Second attempt, run only when no anchor was found on the left: the drop lands 30 pixels
        ' left of a placed tile.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Tolerance is ±10 around Left − 30. For a candidate at Left 100,
                                ' a drop at Left 65 gives 65 − 70 = −5, which matches and snaps to
                                ' 70.
                                If ((triangle41_5.Top - ctrl.Top <= 10) And (triangle41_5.Top - ctrl.Top >= -10) And (triangle41_5.Left - (ctrl.Left - 30) <= 10) And (triangle41_5.Left - (ctrl.Left - 30) >= -10)) Then
                                    ' The candidate's "g" side must carry code 1 or 4, the same
                                    ' rule the right-neighbour check of the first attempt uses.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle41_5.Top = ctrl.Top
                                        triangle41_5.Left = ctrl.Left - 30
                                        triangle41_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path. The first and third
                                        ' attempts do not set or reset it here.
                                        gauche = 1

                                    Else
                                        triangle41_5.Top = triangle41_2.Top
                                        triangle41_5.Left = triangle41_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If


                    Next


                Next

            Next

            ' Looks for a placed tile exactly 30 pixels to the left, whose "d" side must be 2 or
            ' 4. Its number is paired with chiffre1g in row two.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If ((triangle41_5.Left - 30 = ctrl2.Left) And (triangle41_5.Top = ctrl2.Top)) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle41_5.Top = triangle41_2.Top
                                            triangle41_5.Left = triangle41_2.Left
                                            triangle41_5.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' Looks for a tile 53 pixels below, with the same rules as in the first attempt. It
            ' writes the same chiffre4h field.
            If trg2 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle41_5.Top + 53 = ctrl3.Top) And (triangle41_5.Left = ctrl3.Left) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle41_5.Top = triangle41_2.Top
                                            triangle41_5.Left = triangle41_2.Left
                                            triangle41_5.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' Same overlap check as in the first attempt. It runs again because the tile may have
            ' been snapped to a new position here.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If (triangle41_5.Top = ctrl4.Top) And (triangle41_5.Left = ctrl4.Left) And ctrl4.Name <> "triangle41_5" Then
                                    triangle41_5.Enabled = True
                                    triangle41_5.Top = triangle41_2.Top
                                    triangle41_5.Left = triangle41_2.Left
                                    triangle41_5.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row one pairs the anchor's chiffre2g with this tile's chiffre1d. The operand order
            ' follows the same rules as in the first form.
            If trg2 = 1 Then

                Dim frm2 As calculseul = New calculseul
                frm2.Show()

                If operation = 1 Then
                    frm2.chiffre1.Text = chiffre2g
                    frm2.chiffre2.Text = chiffre1d
                    frm2.signe1.Text = "+"


                ElseIf operation = 2 Then

                    ' Larger operand first for subtraction.
                    If chiffre2g > chiffre1d Then
                        frm2.chiffre1.Text = chiffre2g
                        frm2.chiffre2.Text = chiffre1d
                    Else
                        frm2.chiffre1.Text = chiffre1d
                        frm2.chiffre2.Text = chiffre2g
                    End If
                    frm2.signe1.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    ' Random operand order for multiplication, with the same 1-or-2 draw.
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        frm2.chiffre1.Text = chiffre2g
                        frm2.chiffre2.Text = chiffre1d
                    Else
                        frm2.chiffre1.Text = chiffre1d
                        frm2.chiffre2.Text = chiffre2g
                    End If
                    frm2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        frm2.chiffre1.Text = chiffre2g
                        frm2.chiffre2.Text = chiffre1d
                    Else
                        frm2.chiffre1.Text = chiffre1d
                        frm2.chiffre2.Text = chiffre2g
                    End If
                    frm2.signe1.Text = ":"

                End If

                ' Row two pairs the left neighbour's chiffre3d with chiffre1g.
                If trd2 = 1 Then

                    If operation = 1 Then
                        frm2.chiffre3.Text = chiffre3d
                        frm2.chiffre4.Text = chiffre1g
                        frm2.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            frm2.chiffre3.Text = chiffre3d
                            frm2.chiffre4.Text = chiffre1g
                        Else
                            frm2.chiffre3.Text = chiffre1g
                            frm2.chiffre4.Text = chiffre3d
                        End If
                        frm2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            frm2.chiffre3.Text = chiffre3d
                            frm2.chiffre4.Text = chiffre1g

                        Else
                            frm2.chiffre3.Text = chiffre1g
                            frm2.chiffre4.Text = chiffre3d

                        End If
                        frm2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            frm2.chiffre3.Text = chiffre3d
                            frm2.chiffre4.Text = chiffre1g
                        Else
                            frm2.chiffre3.Text = chiffre1g
                            frm2.chiffre4.Text = chiffre3d
                        End If
                        frm2.signe2.Text = ":"
                    End If
                End If

                ' Row three pairs chiffre4h with chiffre1b, as in the first form.
                If trh2 = 1 Then

                    If operation = 1 Then
                        frm2.chiffre5.Text = chiffre4h
                        frm2.chiffre6.Text = chiffre1b
                        frm2.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            frm2.chiffre5.Text = chiffre4h
                            frm2.chiffre6.Text = chiffre1b
                        Else
                            frm2.chiffre5.Text = chiffre1b
                            frm2.chiffre6.Text = chiffre4h
                        End If
                        frm2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            frm2.chiffre5.Text = chiffre4h
                            frm2.chiffre6.Text = chiffre1b

                        Else
                            frm2.chiffre5.Text = chiffre1b
                            frm2.chiffre6.Text = chiffre4h

                        End If
                        frm2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            frm2.chiffre5.Text = chiffre4h
                            frm2.chiffre6.Text = chiffre1b
                        Else
                            frm2.chiffre5.Text = chiffre1b
                            frm2.chiffre6.Text = chiffre4h
                        End If
                        frm2.signe3.Text = ":"
                    End If
                End If

                ' Rows without a matched neighbour are blanked with "/" and their answer boxes
                ' disabled.
                If trd2 = 0 Then
                    frm2.chiffre3.Text = "/"
                    frm2.chiffre4.Text = "/"
                    frm2.resultat2.Text = "/"
                    frm2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    frm2.chiffre5.Text = "/"
                    frm2.chiffre6.Text = "/"
                    frm2.resultat3.Text = "/"
                    frm2.resultat3.Enabled = False
                End If


                ' Total is disabled only if neither extra row was filled.
                If trd2 = 0 And trh2 = 0 Then
                    frm2.total.Text = "/"
                    frm2.total.Enabled = False
                End If

                ' Multiplier prefixes follow the same rule as in the first form.
                If chiffremultiple = 1 Then
                    frm2.m1.Text = nombrechiffre & " x"
                    frm2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        frm2.m3.Text = nombrechiffre & " x"
                        frm2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        frm2.m5.Text = nombrechiffre & " x"
                        frm2.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' Third attempt, run only if neither side attachment matched: the drop lands 53 pixels
        ' above a placed tile.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Top − ctrl.Top + 53 equals Top − (ctrl.Top − 53). For a
                                ' candidate at Top 300, a drop at Top 250 gives 250 − 247 = 3,
                                ' which matches, and the tile snaps to Top 247.
                                If ((triangle41_5.Top - ctrl.Top + 53 <= 10) And (triangle41_5.Top - ctrl.Top + 53 >= -10) And (triangle41_5.Left - ctrl.Left <= 10) And (triangle41_5.Left - ctrl.Left >= -10)) Then
                                    ' Any code from 1 to 4 on the candidate's "h" side is
                                    ' accepted. The number is kept in chiffre2h for row one.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle41_5.Top = ctrl.Top - 53
                                        triangle41_5.Left = ctrl.Left
                                        triangle41_5.Enabled = False
                                        trg3 = 1


                                    Else
                                        triangle41_5.Top = triangle41_2.Top
                                        triangle41_5.Left = triangle41_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If


                    Next


                Next

            Next

            ' Checks for a placed tile exactly 30 pixels to the left, with its "d" side limited to
            ' 2 or 4.
            If trg3 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If ((triangle41_5.Left - 30 = ctrl2.Left) And (triangle41_5.Top = ctrl2.Top)) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle41_5.Top = triangle41_2.Top
                                            triangle41_5.Left = triangle41_2.Left
                                            triangle41_5.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' Checks for a placed tile exactly 30 pixels to the right, with its "g" side limited
            ' to 1 or 4.
            If trg3 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If ((triangle41_5.Left + 30 = ctrl3.Left) And (triangle41_5.Top = ctrl3.Top)) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle41_5.Top = triangle41_2.Top
                                            triangle41_5.Left = triangle41_2.Left
                                            triangle41_5.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If


            ' Overlap check for the position snapped in this attempt.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If (triangle41_5.Top = ctrl4.Top) And (triangle41_5.Left = ctrl4.Left) And ctrl4.Name <> "triangle41_5" Then
                                    triangle41_5.Enabled = True
                                    triangle41_5.Top = triangle41_2.Top
                                    triangle41_5.Left = triangle41_2.Left
                                    triangle41_5.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row one pairs the lower tile's chiffre2h with this tile's chiffre1b.
            If trg3 = 1 Then

                Dim frm3 As calculseul = New calculseul
                frm3.Show()

                If operation = 1 Then
                    frm3.chiffre1.Text = chiffre2h
                    frm3.chiffre2.Text = chiffre1b
                    frm3.signe1.Text = "+"


                ElseIf operation = 2 Then

                    ' Larger operand first for subtraction.
                    If chiffre2h > chiffre1b Then
                        frm3.chiffre1.Text = chiffre2h
                        frm3.chiffre2.Text = chiffre1b
                    Else
                        frm3.chiffre1.Text = chiffre1b
                        frm3.chiffre2.Text = chiffre2h
                    End If
                    frm3.signe1.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    ' Random operand order for multiplication.
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        frm3.chiffre1.Text = chiffre2h
                        frm3.chiffre2.Text = chiffre1b
                    Else
                        frm3.chiffre1.Text = chiffre1b
                        frm3.chiffre2.Text = chiffre2h
                    End If
                    frm3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        frm3.chiffre1.Text = chiffre2h
                        frm3.chiffre2.Text = chiffre1b
                    Else
                        frm3.chiffre1.Text = chiffre1b
                        frm3.chiffre2.Text = chiffre2h
                    End If
                    frm3.signe1.Text = ":"

                End If

                ' Row two reads chiffre3d and chiffre1g when trd3 is set.
                If trd3 = 1 Then

                    If operation = 1 Then
                        frm3.chiffre3.Text = chiffre3d
                        frm3.chiffre4.Text = chiffre1g
                        frm3.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            frm3.chiffre3.Text = chiffre3d
                            frm3.chiffre4.Text = chiffre1g
                        Else
                            frm3.chiffre3.Text = chiffre1g
                            frm3.chiffre4.Text = chiffre3d
                        End If
                        frm3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            frm3.chiffre3.Text = chiffre3d
                            frm3.chiffre4.Text = chiffre1g

                        Else
                            frm3.chiffre3.Text = chiffre1g
                            frm3.chiffre4.Text = chiffre3d

                        End If
                        frm3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            frm3.chiffre3.Text = chiffre3d
                            frm3.chiffre4.Text = chiffre1g
                        Else
                            frm3.chiffre3.Text = chiffre1g
                            frm3.chiffre4.Text = chiffre3d
                        End If
                        frm3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then

                    If operation = 1 Then
                        frm3.chiffre5.Text = chiffre4h
                        frm3.chiffre6.Text = chiffre1b
                        frm3.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            frm3.chiffre5.Text = chiffre4h
                            frm3.chiffre6.Text = chiffre1b
                        Else
                            frm3.chiffre5.Text = chiffre1b
                            frm3.chiffre6.Text = chiffre4h
                        End If
                        frm3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            frm3.chiffre5.Text = chiffre4h
                            frm3.chiffre6.Text = chiffre1b

                        Else
                            frm3.chiffre5.Text = chiffre1b
                            frm3.chiffre6.Text = chiffre4h

                        End If
                        frm3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            frm3.chiffre5.Text = chiffre4h
                            frm3.chiffre6.Text = chiffre1b
                        Else
                            frm3.chiffre5.Text = chiffre1b
                            frm3.chiffre6.Text = chiffre4h
                        End If
                        frm3.signe3.Text = ":"
                    End If
                End If

                ' Blanking rules are the same as in the other two forms.
                If trd3 = 0 Then
                    frm3.chiffre3.Text = "/"
                    frm3.chiffre4.Text = "/"
                    frm3.resultat2.Text = "/"
                    frm3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    frm3.chiffre5.Text = "/"
                    frm3.chiffre6.Text = "/"
                    frm3.resultat3.Text = "/"
                    frm3.resultat3.Enabled = False
                End If


                ' Total disabled only when rows two and three are both unused.
                If trd3 = 0 And trh3 = 0 Then
                    frm3.total.Text = "/"
                    frm3.total.Enabled = False
                End If

                ' Multiplier prefixes are added only when chiffremultiple is 1.
                If chiffremultiple = 1 Then
                    frm3.m1.Text = nombrechiffre & " x"
                    frm3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        frm3.m3.Text = nombrechiffre & " x"
                        frm3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        frm3.m5.Text = nombrechiffre & " x"
                        frm3.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If

        ' The counter grows by one for each accepted drop. A rejected drop returns before reaching
        ' this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' No anchor matched in any of the three attempts, so the tile goes back to triangle41_2's
        ' position. It was never disabled on this path, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle41_5.Top = triangle41_2.Top
            triangle41_5.Left = triangle41_2.Left


        End If

    End Sub


End Class
