' Handles the release of the draggable triangle2_1 piece on Panel1. A right click swaps it for
' triangle2_2; any other release tries to snap it against an already placed even-numbered triangle
' in three ways: just right of it, just left of it, then just above it. A snap holds only if the
' colour code of the touching side fits and every exactly aligned neighbour also fits. A misfit,
' or an overlap with a placed odd-numbered triangle, sends the piece back to triangle2_2's
' position and ends the handler. After a snap, a calculseul window is filled with one to three
' operand pairs and the piece counter goes up. couleur_triangle and chiffrage take no arguments:
' couleur1 or chiffre is set before each call, and couleur or chiffreg/chiffred/chiffreh is read
' right after, so that order must be kept.
Imports AxTransPicture
Imports System.IO.File
Imports System.Drawing.Imaging
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per mouse release on the piece. Every placement attempt below works on pixel
    ''' positions (Left/Top) of controls in Panel1, so it needs triangle2_1 to have already been
    ''' dragged to its drop position.
    ''' </summary>
    Private Sub triangle2_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle2_1.MouseUpEvent
        ' Button code 2 is the right button. The piece is not placed: it is hidden and triangle2_2
        ' is shown on top instead. None of the flags or counters below are touched.
        If e.button = 2

            triangle2_1.Visible = False
            triangle2_2.Visible = True
            triangle2_2.BringToFront()
            Exit Sub


        End If

        ' Only a left release clears _mouseDown. Releases with other button codes still go through
        ' the placement logic below.
        If e.button = 1 Then
            _mouseDown = False


        End If


        ' These flags are not declared in this handler, so they keep their values from the
        ' previous release. All nine must start at 0 here, because every later branch and the
        ' final counter update test them. The three groups are trg/trd/trh1 (snap to the right of
        ' an anchor), group 2 (snap to its left) and group 3 (snap above it).
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers on this piece's own left (g), right (d) and bottom (b) sides. Each is the
        ' second operand paired with a neighbour's number in the calculseul rows.
        chiffre1g = 8
        chiffre1d = 2
        chiffre1b = 5


        ' First attempt, snap to the right of an anchor. It builds every name triangle1_2 …
        ' triangle61_6 with an even second index and checks each control in Panel1 against it.
        ' Several anchors can match in one pass, and the last accepted one decides the final
        ' position.
        For a = 1 To 61
            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must be disabled, which is how placed pieces are marked (see
                        ' the snap below). Its Top must also lie more than one triangle1_1 height
                        ' above socle1's top. Example: socle1.Top 500 and height 53 accept only
                        ' anchors with Top < 447.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 strips the eight letters of "triangle". For
                            ' example, "triangle12_4" gives "coul12_4d", the key for the anchor's
                            ' right side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Tolerance box of ±10 px around the spot 30 px right of the anchor.
                            ' Example: anchor at Left 100, Top 200 and piece at Left 137, Top 195
                            ' give 137−130 = 7 and 195−200 = −5, both within range, so it snaps.
                            If triangle2_1.Top - ctrl.Top <= 10 And triangle2_1.Top - ctrl.Top >= -10 And triangle2_1.Left - (ctrl.Left + 30) <= 10 And triangle2_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' On a right side, colour codes 3 and 4 count as a fit. The same
                                ' pattern follows below: left sides accept 2 or 4 and lower sides
                                ' accept 1 or 4, so 4 fits every side.
                                If couleur = 3 Or couleur = 4 Then
                                    ' Same key as couleur1. chiffrage is read through chiffred,
                                    ' which becomes the first operand of calculseul row 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred


                                    ' Snapping to the exact offset (+30 horizontally) is what lets
                                    ' the neighbour checks below use strict equality instead of a
                                    ' tolerance.
                                    triangle2_1.Top = ctrl.Top
                                    triangle2_1.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The scans here treat
                                    ' only disabled controls as pieces on the board, and it is
                                    ' also why every later rejection sets Enabled back to True.
                                    triangle2_1.Enabled = False
                                    trg1 = 1


                                Else

                                    ' The colour does not fit: the piece jumps back to
                                    ' triangle2_2's position and the whole handler stops, so no
                                    ' other attempt is tried.
                                    triangle2_1.Top = triangle2_2.Top
                                    triangle2_1.Left = triangle2_2.Left

                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next
            Next

        Next
        ' With the piece snapped, it checks for a placed even triangle sitting exactly 30 px to
        ' its right on the same row. Its left side must fit this piece's right side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact equality works only because placed pieces were snapped to
                                ' whole offsets. A neighbour off by even 1 px is ignored rather
                                ' than checked.
                                If triangle2_1.Left + 30 = ctrl2.Left And triangle2_1.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's left-side number is kept for calculseul
                                        ' row 2, paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else

                                        triangle2_1.Top = triangle2_2.Top
                                        triangle2_1.Left = triangle2_2.Left
                                        ' Re-enabling is needed here, unlike the first rejection,
                                        ' because the piece was already disabled by the snap
                                        ' above.
                                        triangle2_1.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If


                        End If

                    Next
                Next

            Next
        End If
        ' It looks for a placed even triangle exactly 53 px lower in the same column. Its upper
        ' side (h key) must fit, and its number feeds row 3 paired with chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle2_1.Top + 53 = ctrl3.Top And triangle2_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else

                                        triangle2_1.Top = triangle2_2.Top
                                        triangle2_1.Left = triangle2_2.Left
                                        triangle2_1.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If


                        End If

                    Next
                Next

            Next
        End If


        ' Overlap test against placed odd-numbered triangles (second index 1, 3 or 5). A piece
        ' that lands on exactly the same spot as one of them is undone even after the colour
        ' checks passed.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle2_1 itself has an odd index and is disabled after a snap, so
                            ' without the name test it would always match its own position and
                            ' reject every placement.
                            If triangle2_1.Top = ctrl4.Top And triangle2_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle2_1" Then

                                triangle2_1.Enabled = True
                                triangle2_1.Top = triangle2_2.Top
                                triangle2_1.Left = triangle2_2.Left
                                triangle2_1.Enabled = True
                                Exit Sub


                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Only reached when the snap survived all checks. A new calculseul window is opened for
        ' each successful placement, and its rows are filled after Show is called.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' operation selects the exercise. With 1 (addition) the neighbour's number always
            ' comes first; for example, chiffre2d 3 and chiffre1g 8 show "3 + 8".
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' With 2 (subtraction) the larger number is put first, so the difference is never
                ' negative. For example, chiffre2d 3 and chiffre1g 8 give "8 − 3".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else

                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns values in [0, 1), so 2*Rnd()+1 lies in [1, 3) and Int gives 1 or 2
                ' with equal odds. This picks which factor is shown first. Randomize reseeds the
                ' generator each time.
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
                ' With 4 (division) the larger number is placed first as the dividend, using the
                ' same comparison as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else

                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = ":"


            End If
            ' Row 2 is filled only when an aligned right-hand neighbour was found and its colour
            ' fit (trd1). It pairs that neighbour's left number with this piece's right value.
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

            ' Row 3 is filled only when a fitting piece sits directly below (trh1). It pairs that
            ' piece's upper number with this piece's bottom value.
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
            ' Rows with no neighbour get "/" in every box, and their answer field is disabled so
            ' it cannot be filled in.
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
            ' When only row 1 exists, the total box is blanked and disabled as well. With at least
            ' one extra row it stays open.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand gets the text of nombrechiffre
            ' followed by " x" in its m label. Rows left blank above keep their m labels
            ' unchanged.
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
        'signe gauche
        If trg1 = 0 Then


            ' Second attempt, reached only if the first did not snap: the piece is tried just left
            ' of an anchor. Here the anchor's left side (g key) must fit, and its number is paired
            ' with chiffre1d.
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot is now 30 px left of the anchor. Example: anchor
                                ' at Left 100 gives a target of 70, so a piece at Left 62
                                ' (difference −8) still snaps.
                                If triangle2_1.Top - ctrl.Top <= 10 And triangle2_1.Top - ctrl.Top >= -10 And triangle2_1.Left - (ctrl.Left - 30) <= 10 And triangle2_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle2_1.Top = ctrl.Top
                                        triangle2_1.Left = ctrl.Left - 30


                                        triangle2_1.Enabled = False
                                        trg2 = 1

                                        ' gauche is set only on this branch. The first and third
                                        ' attempts do not touch it, so it can keep a value from an
                                        ' earlier release.
                                        gauche = 1
                                    Else

                                        triangle2_1.Top = triangle2_2.Top
                                        triangle2_1.Left = triangle2_2.Left

                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next

            Next
            ' The neighbour check is mirrored: a placed piece exactly 30 px further left whose
            ' right side (d key) must fit. Its number is stored in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle2_1.Left - 30 = ctrl2.Left And triangle2_1.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else

                                            triangle2_1.Top = triangle2_2.Top
                                            triangle2_1.Left = triangle2_2.Left
                                            triangle2_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next

                Next
            End If
            ' Same lower-neighbour rule as in the first attempt. It reuses chiffre4h, so only the
            ' branch that actually snapped decides its value for this release.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle2_1.Top + 53 = ctrl3.Top And triangle2_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else

                                            triangle2_1.Top = triangle2_2.Top
                                            triangle2_1.Left = triangle2_2.Left

                                            triangle2_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next

                Next
            End If
            ' The same overlap test against placed odd triangles, with the piece itself excluded
            ' by name, now applied to the left-side position.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_1.Top = ctrl4.Top And triangle2_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle2_1" Then


                                    triangle2_1.Enabled = True
                                    triangle2_1.Top = triangle2_2.Top
                                    triangle2_1.Left = triangle2_2.Left

                                    triangle2_1.Enabled = True
                                    Exit Sub


                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Rows are built as in the first attempt, but the pairs are mirrored. Row 1 pairs the
            ' anchor's left number with this piece's right value (chiffre1d = 2), and row 2 pairs
            ' the left neighbour's right number with chiffre1g (8).
            If trg2 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d

                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                ' Row 2 exists only when a left neighbour fit (trd2). Operand order follows the
                ' same rules as above: fixed for + , larger first for − and :, random for x.
                If trd2 = 1 Then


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

                ' Row 3 is built as in the first attempt, driven by trh2 and using chiffre4h with
                ' chiffre1b.
                If trh2 = 1 Then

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
                ' Blanking rules are the same as in the first attempt, applied to this attempt's
                ' flags.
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
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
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
        ' Third attempt, only when neither side snap happened: the piece is tried directly above
        ' an anchor. The anchor's upper side (h key) must fit, and the piece's bottom value
        ' chiffre1b is used for row 1.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Target Top is the anchor's Top minus 53, in the same column.
                                ' Example: anchor Top 300 and piece Top 250 give 250−300+53 = 3,
                                ' within ±10; the Left difference must also stay within ±10.
                                If triangle2_1.Top - ctrl.Top + 53 <= 10 And triangle2_1.Top - ctrl.Top + 53 >= -10 And triangle2_1.Left - ctrl.Left <= 10 And triangle2_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then



                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        ' Snapped exactly 53 px above the anchor, which keeps the
                                        ' exact-offset neighbour checks below valid.
                                        triangle2_1.Top = ctrl.Top - 53
                                        triangle2_1.Left = ctrl.Left


                                        triangle2_1.Enabled = False
                                        trg3 = 1

                                    Else

                                        triangle2_1.Top = triangle2_2.Top
                                        triangle2_1.Left = triangle2_2.Left

                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next

            Next
            ' A placed piece exactly 30 px to the left whose right side fits sets trd3 and
            ' chiffre3d, the numbers used for row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle2_1.Left - 30 = ctrl2.Left And triangle2_1.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else

                                            triangle2_1.Top = triangle2_2.Top
                                            triangle2_1.Left = triangle2_2.Left
                                            triangle2_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next

                Next
            End If
            ' It also checks a placed piece exactly 30 px to the right. On a fit it sets trd3 and
            ' chiffre3g; on a misfit it undoes the placement like the other checks.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle2_1.Left + 30 = ctrl3.Left And triangle2_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else

                                            triangle2_1.Top = triangle2_2.Top
                                            triangle2_1.Left = triangle2_2.Left

                                            triangle2_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' The same overlap test as before, for the position above the anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_1.Top = ctrl4.Top And triangle2_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle2_1" Then


                                    triangle2_1.Enabled = True
                                    triangle2_1.Top = triangle2_2.Top
                                    triangle2_1.Left = triangle2_2.Left

                                    triangle2_1.Enabled = True
                                    Exit Sub


                                End If
                            End If
                        End If


                    Next
                Next
            Next
            ' Row 1 pairs the anchor's upper number chiffre2h with this piece's bottom value
            ' chiffre1b. The operand-order rules are the same as in the other attempts.
            If trg3 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                ' Row 2 uses chiffre3d with chiffre1g whenever trd3 is set.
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
                ' Blanking uses this attempt's flags, in the same way as the earlier attempts.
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
        ' No attempt snapped: the piece goes back to triangle2_2's position. The rejection paths
        ' above have already done this and returned, so this line covers drops near no anchor.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle2_1.Top = triangle2_2.Top
            triangle2_1.Left = triangle2_2.Left
        End If
        ' compteurtriangle goes up once per successful placement, even when several neighbour rows
        ' were filled. The label compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
