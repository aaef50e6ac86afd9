' Handles the release of the dragged piece triangle34_1 on Panel1. A right click swaps it for
' triangle34_2; otherwise the piece is tried against placed (disabled) triangles in a fixed order:
' to the right of one, then to the left of one, then above one. It snaps into place when it lands
' within 10 pixels and couleur allows that side. After it is anchored, placed neighbours on its
' other sides are looked up and must also pass a couleur test. Any mismatch or overlap sends the
' piece back to triangle34_2's position. A successful placement opens a calculseul form pairing
' the piece's own chiffre1g, chiffre1d and chiffre1b with the touching pieces' values under the
' current operation, and increments compteurtriangle.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over triangle34_1. Results pass between the blocks through
    ''' class-level flags (the trg, trd and trh sets) and chiffre fields. Each Exit Sub below leaves
    ''' before the counter and the calculseul form are touched, so a rejected drop changes only the
    ''' piece's position and Enabled state.
    ''' </summary>
    Private Sub triangle34_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle34_1.MouseUpEvent

        ' Button 2 is the right button. The piece is swapped for its triangle34_2 twin, which is
        ' brought to the front so other panel controls do not cover it, and no placement check
        ' runs.
        If e.button = 2 Then
            triangle34_1.Visible = False
            triangle34_2.Visible = True
            triangle34_2.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then

            ' A left release ends the drag. The placement checks below run for any button but the
            ' right one.
            _mouseDown = False

        End If

        ' Clears the nine placement flags left by an earlier drop, since they are class fields
        ' read by the later blocks. trg1..trg3 record which anchoring succeeded; the matching trd
        ' and trh flags record a second and third contact for that anchoring.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The piece's own values on its three sides, set on every release. In the calculseul rows
        ' chiffre1g is paired with a piece on its left, chiffre1d with one on its right and
        ' chiffre1b with one below it.
        chiffre1g = 8
        chiffre1d = 3
        chiffre1b = 2

        '***************************

        For a = 1 To 61

            ' Only even-numbered names (_2, _4, _6) are tried as anchors: 61 x 3 = 183 names. Each
            ' name is matched by a full scan of Panel1.Controls, so a name with no control behind
            ' it is simply skipped.
            For b = 2 To 6 Step 2

                ' Builds names such as "triangle12_4" from the two loop counters.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled triangle counts as already placed. Anchors must also have a
                        ' Top above socle1's top minus one triangle1_1 height; with socle1.Top =
                        ' 500 and triangle1_1.Height = 50, only anchors with Top < 450 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle12_4" gives "coul12_4d"; the length 12 covers the longest
                            ' suffix. The trailing letter picks which side entry of the anchor is
                            ' looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur is read right after this call, so couleur1 must be set
                            ' first.
                            couleur_triangle()

                            ' Snap window: the piece's top-left must lie within 10 pixels
                            ' (inclusive) of the spot 30 pixels right of the anchor. With the
                            ' anchor at Left 100, Top 200, a drop at Left 137, Top 195 gives 137 -
                            ' 130 = 7 and 195 - 200 = -5, both in range, so the piece snaps to
                            ' 130, 200.
                            If triangle34_1.Top - ctrl.Top <= 10 And triangle34_1.Top - ctrl.Top >= -10 And triangle34_1.Left - (ctrl.Left + 30) <= 10 And triangle34_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only couleur 1 or 4 accepts a piece on this side. Any other
                                ' value rejects the drop at once and leaves the handler before the
                                ' other blocks run, without touching the counter.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffre names the same anchor entry, so chiffrage fills
                                    ' chiffred, which is copied next as the anchor's value against
                                    ' the piece's left side.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' Snaps to the exact offset so the neighbour checks, which use
                                    ' exact equality, can match. Disabling marks the piece as
                                    ' placed. The scan is not left here, so later names are still
                                    ' checked against the snapped position.
                                    triangle34_1.Top = ctrl.Top
                                    triangle34_1.Left = ctrl.Left + 30
                                    triangle34_1.Enabled = False
                                    trg1 = 1

                                Else

                                    ' Rejected: the piece goes back to triangle34_2's position.
                                    triangle34_1.Top = triangle34_2.Top
                                    triangle34_1.Left = triangle34_2.Left
                                    Exit Sub

                                End If

                            End If

                        End If

                    End If
                Next
            Next

        Next

        '****************************

        If trg1 = 1 Then
            ' Second contact: with the piece anchored, looks for any placed even-numbered triangle
            ' exactly 30 pixels to its right at the same Top. Unlike the anchor search, this
            ' search has no height limit against socle1.
            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' Reads the neighbour's "g" entry.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                ' Exact equality works here because the piece has just been
                                ' snapped to a whole offset from its anchor.
                                If triangle34_1.Left + 30 = ctrl2.Left And triangle34_1.Top = ctrl2.Top Then

                                    ' couleur 3 or 4 accepts. Any other value undoes the whole
                                    ' placement, so no form is opened and the counter does not
                                    ' change.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()

                                        ' chiffre3g becomes an operand of calculseul row 2, paired
                                        ' with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else

                                        ' Undoing also clears the Enabled = False set by the snap,
                                        ' so the piece can be picked up again.
                                        triangle34_1.Top = triangle34_2.Top
                                        triangle34_1.Left = triangle34_2.Left
                                        triangle34_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If
                    Next
                Next

            Next

        End If

        '********************************

        If trg1 = 1 Then
            ' Third contact: a placed even-numbered triangle directly below, 53 pixels lower at
            ' the same Left, checked through its "h" entry.
            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                ' 53 is the vertical step used throughout for a piece directly
                                ' below or above another.
                                If triangle34_1.Top + 53 = ctrl3.Top And triangle34_1.Left = ctrl3.Left Then

                                    ' couleur 2 or 4 accepts; any other value undoes the
                                    ' placement, as for the right neighbour.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        chiffrage()

                                        ' Feeds calculseul row 3, paired with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else

                                        ' Same undo as for the right neighbour: position restored
                                        ' and piece re-enabled.
                                        triangle34_1.Top = triangle34_2.Top
                                        triangle34_1.Left = triangle34_2.Left
                                        triangle34_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If
                    Next
                Next

            Next

        End If

        '*-*-*-*-*-**-***--**-*-**-*

        For h = 1 To 61

            ' Overlap guard over odd-numbered names (_1, _3, _5), e.g. triangle20_3. If a placed
            ' one sits at exactly the piece's position, the drop is undone. The guard runs whether
            ' or not the right-of-anchor placement succeeded, and before any form is opened.
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' The name test excludes the piece itself. After a successful snap its
                            ' Enabled is False and its position matches, so without this test the
                            ' piece would always collide with itself.
                            If triangle34_1.Top = ctrl4.Top And triangle34_1.Left = ctrl4.Left And ctrl4.Name <> "triangle34_1" Then

                                ' Re-enabling lets the piece be dragged again once it is back at
                                ' triangle34_2's position.
                                triangle34_1.Enabled = True
                                triangle34_1.Top = triangle34_2.Top
                                triangle34_1.Left = triangle34_2.Left
                                triangle34_1.Enabled = True

                                Exit Sub

                            End If

                        End If
                    End If

                Next
            Next

        Next

        '***********************************************
        If trg1 = 1 Then

            ' A new calculseul is created for every successful placement; the handler keeps no
            ' reference to it once it ends.
            Dim calcul As New calculseul
            calcul.Show()

            ' Row 1 pairs the anchor's value chiffre2d with the piece's chiffre1g. Operation 1
            ' keeps this order and shows "+".
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d

                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For "-" the larger value goes first. With chiffre2d = 5 and chiffre1g = 8, 5 > 8
                ' is false, so the row reads 8 - 5. Equal values take the Else branch, where order
                ' makes no difference.
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d

                    calcul.chiffre2.Text = chiffre1g

                Else

                    calcul.chiffre1.Text = chiffre1g

                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so Int(2 * Rnd + 1)
                ' is 1 or 2; for example, Rnd = 0.73 gives Int(2.46) = 2. This picks at random
                ' which factor is shown first.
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

                ' Division uses the same larger-first rule as subtraction, so 3 and 8 are shown as
                ' 8 : 3.
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d

                    calcul.chiffre2.Text = chiffre1g

                Else

                    calcul.chiffre1.Text = chiffre1g

                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = ":"
            End If
            '****************************************
            If trd1 = 1 Then

                ' Row 2 pairs the right neighbour's chiffre3g with the piece's chiffre1d, using
                ' the same per-operation ordering as row 1.
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g

                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"

                ElseIf operation = 2 Then

                    ' With chiffre3g = 6 and chiffre1d = 3, 6 > 3, so the row reads 6 - 3.
                    If chiffre3g > chiffre1d Then

                        calcul.chiffre3.Text = chiffre3g

                        calcul.chiffre4.Text = chiffre1d

                    Else

                        calcul.chiffre3.Text = chiffre1d

                        calcul.chiffre4.Text = chiffre3g

                    End If

                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then

                    ' Each row draws its own random order, so factors can appear in different
                    ' orders on different rows.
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
            '******************************************
            If trh1 = 1 Then

                ' Row 3 pairs the lower neighbour's chiffre4h with the piece's chiffre1b.
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h

                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"

                ElseIf operation = 2 Then

                    ' With chiffre4h = 2 and chiffre1b = 2, the test is false, so chiffre1b is
                    ' placed first and the row reads 2 - 2.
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
            '************************************
            If trd1 = 0 Then

                ' A row with no contact shows "/" in both operands and in the result, and its
                ' result box is disabled so nothing can be typed there.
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

            ' When only row 1 is in use, the total box is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then

                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand of a used row gets a "nombrechiffre x"
            ' prefix label; labels m3..m6 of unused rows are left as they are.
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
        '******************************************************************************************************************************************************************************************

        If trg1 = 0 Then

            ' Left-of-anchor attempt, reached only when no anchor took the piece on its right
            ' side. It uses the same 183-name scan and the same socle1 height limit.
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' Reads the anchor's "g" entry.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' Window centred 30 pixels left of the anchor. With the anchor at
                                ' Left 100, Top 200, a drop at Left 62, Top 208 gives 62 - 70 = -8
                                ' and 8, both in range, so the piece snaps to 70, 200.
                                If triangle34_1.Top - ctrl.Top <= 10 And triangle34_1.Top - ctrl.Top >= -10 And triangle34_1.Left - (ctrl.Left - 30) <= 10 And triangle34_1.Left - (ctrl.Left - 30) >= -10 Then

                                    ' couleur 3 or 4 accepts, the same test the first block
                                    ' applies to a "g" entry.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()

                                        ' The anchor's value, paired with chiffre1d in row 1
                                        ' because the anchor sits on the piece's right.
                                        chiffre2g = chiffreg

                                        triangle34_1.Top = ctrl.Top
                                        triangle34_1.Left = ctrl.Left - 30
                                        triangle34_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only here and is not reset by this
                                        ' handler.
                                        gauche = 1

                                    Else

                                        triangle34_1.Top = triangle34_2.Top
                                        triangle34_1.Left = triangle34_2.Left
                                        ' Rejected: back to triangle34_2's position, leaving
                                        ' before the later blocks and the counter.
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If
                    Next
                Next

            Next
            '***********************************************************************
            If trg2 = 1 Then
                ' Second contact for this anchoring: a placed triangle exactly 30 pixels to the
                ' left, checked through its "d" entry with couleur 1 or 4.
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle34_1.Left - 30 = ctrl2.Left And triangle34_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            ' Operand of row 2, paired with chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else

                                            ' A mismatch undoes the snap and re-enables the piece
                                            ' so it can be dragged again.
                                            triangle34_1.Top = triangle34_2.Top
                                            triangle34_1.Left = triangle34_2.Left
                                            triangle34_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If
                        Next
                    Next

                Next

            End If

            '****************************************************************************
            If trg2 = 1 Then
                ' Third contact, with the same rule as in the first block: 53 pixels below, "h"
                ' entry, couleur 2 or 4. chiffre4h is shared by all three blocks, but at most one
                ' trg flag can be set per drop, so only one block uses it.
                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()

                                    If triangle34_1.Top + 53 = ctrl3.Top And triangle34_1.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            chiffrage()

                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else

                                            ' Same undo as for the left neighbour.
                                            triangle34_1.Top = triangle34_2.Top
                                            triangle34_1.Left = triangle34_2.Left
                                            triangle34_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If
                        Next
                    Next

                Next

            End If
            '********************************************************************
            For h = 1 To 61

                ' Same overlap guard as the first block, run again after the left-of-anchor snap.
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle34_1.Top = ctrl4.Top And triangle34_1.Left = ctrl4.Left And ctrl4.Name <> "triangle34_1" Then

                                    triangle34_1.Enabled = True
                                    triangle34_1.Top = triangle34_2.Top
                                    triangle34_1.Left = triangle34_2.Left
                                    triangle34_1.Enabled = True

                                    Exit Sub

                                End If

                            End If
                        End If

                    Next
                Next

            Next

            '*****************************************************************************
            If trg2 = 1 Then

                ' Filled like the first block's form, with the sides swapped: row 1 pairs the
                ' anchor's chiffre2g with the piece's chiffre1d.
                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g

                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' With chiffre2g = 4 and chiffre1d = 3, 4 > 3, so the row reads 4 - 3.
                    If chiffre2g > chiffre1d Then

                        calcul.chiffre1.Text = chiffre2g

                        calcul.chiffre2.Text = chiffre1d

                    Else

                        calcul.chiffre1.Text = chiffre1d

                        calcul.chiffre2.Text = chiffre2g

                    End If

                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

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
                '***********************************************************
                If trd2 = 1 Then

                    ' Row 2 pairs the left neighbour's chiffre3d with the piece's chiffre1g.
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d

                        calcul.chiffre4.Text = chiffre1g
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

                        Randomize()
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
                '******************************************
                If trh2 = 1 Then

                    ' Row 3 is built as in the first block, gated by trh2.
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
                '************************************
                If trd2 = 0 Then

                    ' Unused rows are blanked and their result boxes disabled, as in the first
                    ' block.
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

                If trd2 = 0 And trh2 = 0 Then

                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' Prefix labels are set as in the first block, only on rows in use.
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

        '*********************************************

        If trg1 = 0 And trg2 = 0 Then

            ' Above-anchor attempt, reached only when neither side attempt anchored the piece.
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' Reads the anchor's "h" entry.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()

                                ' Window centred 53 pixels above the anchor at the same Left. With
                                ' the anchor at Top 200, a drop at Top 150 gives 150 - 200 + 53 =
                                ' 3, which is in range, so the piece snaps to Top 147.
                                If triangle34_1.Top - ctrl.Top + 53 <= 10 And triangle34_1.Top - ctrl.Top + 53 >= -10 And triangle34_1.Left - ctrl.Left <= 10 And triangle34_1.Left - ctrl.Left >= -10 Then

                                    ' couleur 2 or 4 accepts, the same test used for "h" entries
                                    ' in the other blocks.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()

                                        ' In this placement, row 1 pairs chiffre2h with the
                                        ' piece's chiffre1b.
                                        chiffre2h = chiffreh

                                        triangle34_1.Top = ctrl.Top - 53
                                        triangle34_1.Left = ctrl.Left
                                        triangle34_1.Enabled = False
                                        trg3 = 1

                                    Else

                                        triangle34_1.Top = triangle34_2.Top
                                        triangle34_1.Left = triangle34_2.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If
                    Next
                Next

            Next
            '***********************************************************************
            If trg3 = 1 Then
                ' Left neighbour search for the above-anchor placement: exactly 30 pixels left,
                ' "d" entry, couleur 1 or 4, stored in chiffre3d.
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle34_1.Left - 30 = ctrl2.Left And triangle34_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else

                                            ' A mismatch undoes the snap and re-enables the piece.
                                            triangle34_1.Top = triangle34_2.Top
                                            triangle34_1.Left = triangle34_2.Left
                                            triangle34_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If
                        Next
                    Next

                Next

            End If

            '****************************************************************************
            If trg3 = 1 Then
                ' Right neighbour search: exactly 30 pixels right, "g" entry, couleur 3 or 4. It
                ' stores chiffre3g and sets the same trd3 flag as the left search.
                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle34_1.Left + 30 = ctrl3.Left And triangle34_1.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()

                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else

                                            triangle34_1.Top = triangle34_2.Top
                                            triangle34_1.Left = triangle34_2.Left
                                            triangle34_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If
                        Next
                    Next

                Next

            End If
            '***********************************************************************
            For h = 1 To 61

                ' Overlap guard once more, after the above-anchor snap.
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle34_1.Top = ctrl4.Top And triangle34_1.Left = ctrl4.Left And ctrl4.Name <> "triangle34_1" Then

                                    triangle34_1.Enabled = True
                                    triangle34_1.Top = triangle34_2.Top
                                    triangle34_1.Left = triangle34_2.Left
                                    triangle34_1.Enabled = True

                                    Exit Sub

                                End If

                            End If
                        End If

                    Next
                Next

            Next

            '***********************************************************************
            If trg3 = 1 Then

                ' Row 1 pairs chiffre2h with chiffre1b. Row 2 reads chiffre3d and chiffre1g when
                ' trd3 is 1, and row 3 is gated by trh3.
                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h

                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' With chiffre2h = 1 and chiffre1b = 2, 1 > 2 is false, so the row reads 2 -
                    ' 1.
                    If chiffre2h > chiffre1b Then

                        calcul.chiffre1.Text = chiffre2h

                        calcul.chiffre2.Text = chiffre1b

                    Else

                        calcul.chiffre1.Text = chiffre1b

                        calcul.chiffre2.Text = chiffre2h

                    End If

                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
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
                '***********************************************************
                If trd3 = 1 Then

                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d

                        calcul.chiffre4.Text = chiffre1g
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

                        Randomize()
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
                '******************************************
                If trh3 = 1 Then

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
                '************************************
                If trd3 = 0 Then

                    ' Unused rows are blanked as before.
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

                ' The total is blanked only when rows 2 and 3 are both unused.
                If trd3 = 0 And trh3 = 0 Then

                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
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

        '******************************************************+

        '**compteurevenementaire*************
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Reached only if no Exit Sub fired. At most one trg flag can be 1, so an accepted
            ' drop adds exactly 1; for example, 4 becomes 5 and compteur shows 5.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            ' No anchor was in range on any side, so the piece returns to triangle34_2's position.
            ' It stays enabled, because only a snap clears Enabled.
            triangle34_1.Top = triangle34_2.Top
            triangle34_1.Left = triangle34_2.Left

        End If

    End Sub

End Class
