' Handles the drop of one triangle piece on the board in Panel1 and decides whether the piece may
' lock in place and which numbers and operator signs to show. Three placements are tried in order:
' beside a locked piece on one side, then on the other side, then offset vertically. Each
' placement is found by scanning the controls named triangle<n>_<2|4|6> for a disabled piece
' within 10 pixels, then checking colour codes through couleur_triangle and reading edge numbers
' through chiffrage. Both helpers are fed through shared fields: couleur1 or chiffre is set before
' the call, and couleur or chiffreg/chiffred/chiffreh is read after it. The tr* flags record which
' edges matched and decide both the layout of the calculseul form and the final counter update.
Imports System.Math
Imports System.Net.Mail
Imports System.Media
Imports System.Runtime.InteropServices

Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs on every button release over triangle27_3. After a left release it snaps the piece
    ''' beside a locked piece on the board, checks the colours on each touching edge, and opens one
    ''' calculseul window for the matching numbers. Any rejected drop sends the piece back to
    ''' triangle27_2's position.
    ''' </summary>
    Private Sub triangle27_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle27_3.MouseUpEvent
        ' A right-button release swaps which of triangle27_3 and triangle27_4 is visible.
        ' Execution does not fall through to the snapping checks below.
        If e.button = 2 Then
            triangle27_3.Visible = False
            triangle27_4.Visible = True
            triangle27_4.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears the drag flag. Other buttons besides 2 leave _mouseDown
        ' unchanged but still run every placement check below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are shared fields, not locals, so they are zeroed on every drop. Each one
        ' becomes 1 only when its edge matched during this call. Values left over from an earlier
        ' drop would otherwise send the code into the wrong branch or fill rows of the window
        ' wrongly.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own fixed edge values. Each one is paired with the number read from a
        ' neighbour's facing edge. In the first placement, chiffre1g goes with the neighbour's d
        ' value and chiffre1d goes with the g value of a second neighbour. In every placement,
        ' chiffre1b goes with an h value.
        chiffre1g = 7
        chiffre1d = 5
        chiffre1b = 4
        ' Candidate neighbours are looked up by name, with a from 1 to 61 and b in 2, 4, 6, for
        ' 183 names in all. Each name costs a full pass over Panel1.Controls, so the scan grows
        ' with the number of controls on the panel.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled control counts as a locked piece, because this handler
                        ' disables the piece whenever it snaps. Pieces whose Top is not at least
                        ' one piece height above socle1 are skipped, so pieces resting low on the
                        ' panel never act as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 keeps everything after "triangle". For
                            ' "triangle12_4" this yields "12_4", so couleur1 becomes "coul12_4d",
                            ' the key couleur_triangle reads into couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop counts as beside the neighbour when it lies within 10
                            ' pixels of the spot 30 pixels right of it, at the same Top. Example:
                            ' neighbour at Top 100, Left 100; piece at Top 105, Left 138. The
                            ' differences are 5 and 138 - 130 = 8, so the piece snaps to Top 100,
                            ' Left 130.
                            If triangle27_3.Top - ctrl.Top <= 10 And triangle27_3.Top - ctrl.Top >= -10 And triangle27_3.Left - (ctrl.Left + 30) <= 10 And triangle27_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' This edge accepts codes 1 or 4. Code 4 is accepted on every edge
                                ' checked in this handler, while 1, 2 and 3 each belong to one
                                ' edge suffix.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage reads chiffre and leaves its answer in chiffred.
                                    ' The value is copied into chiffre2d straight away because
                                    ' later chiffrage calls reuse the same output fields.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps to exact coordinates so the neighbour tests
                                    ' that follow can compare positions with equality instead of a
                                    ' tolerance. Disabling it marks it as locked for later drops
                                    ' and scans.
                                    triangle27_3.Top = ctrl.Top
                                    triangle27_3.Left = ctrl.Left + 30
                                    triangle27_3.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A colour mismatch returns the piece to triangle27_2's spot
                                    ' and leaves the handler. No window opens and the counter does
                                    ' not change.
                                    triangle27_3.Top = triangle27_2.Top
                                    triangle27_3.Left = triangle27_2.Left
                                    Exit Sub
                                End If
                            End If


                        End If
                    End If

                Next
            Next
        Next
        ' Runs only after the first placement snapped. The piece now sits exactly on the grid, so
        ' the second neighbour is found by exact position, not by a tolerance.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g-suffixed colour of the candidate, which faces this piece
                                ' when the candidate lies to its right.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Matches a locked piece exactly 30 pixels to the right at the
                                ' same Top. Example: a piece snapped at Left 130 matches a
                                ' neighbour at Left 160.
                                If triangle27_3.Left + 30 = ctrl2.Left And triangle27_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Kept for the second row of the window, where it is
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was disabled when it snapped, so this path
                                        ' re-enables it as well as moving it. Without that, the
                                        ' piece could no longer be dragged after the rejection.
                                        triangle27_3.Top = triangle27_2.Top
                                        triangle27_3.Left = triangle27_2.Left
                                        triangle27_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Looks for a locked piece exactly 53 pixels below at the same Left. Its h-suffixed colour
        ' must be 3 or 4, and its number fills the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle27_3.Top + 53 = ctrl3.Top And triangle27_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' Paired with chiffre1b in the third row. The second
                                        ' placement below writes the same field.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle27_3.Top = triangle27_2.Top
                                        triangle27_3.Left = triangle27_2.Left
                                        triangle27_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Rejects the drop when a locked piece with an odd suffix (1, 3 or 5) sits at exactly this
        ' position. triangle27_3 is itself in this scan and is disabled once it snaps. Without the
        ' name exclusion, every successful snap would match itself and be undone.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle27_3.Top = ctrl4.Top And triangle27_3.Left = ctrl4.Left And ctrl4.Name <> "triangle27_3" Then
                                ' Re-enabling restores the piece's draggability after it was
                                ' locked by the snap. It also runs when no snap happened, because
                                ' this scan is reached whatever the placement result.
                                triangle27_3.Enabled = True
                                triangle27_3.Top = triangle27_2.Top
                                triangle27_3.Left = triangle27_2.Left
                                triangle27_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The window is built only after all checks have passed, so a drop rejected at any earlier
        ' Exit Sub never produces one.
        If trg1 = 1 Then
            Dim cs As New calculseul
            cs.Show()
            ' operation picks the sign for all three rows. The value 1 keeps a fixed order: the
            ' neighbour's number first, this piece's number second. Values outside 1 to 4 leave
            ' the operands and sign of the row unset.
            If operation = 1 Then
                cs.chiffre1.Text = chiffre2d
                cs.chiffre2.Text = chiffre1g
                cs.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For signs 2 and 4 the larger number is placed first, so the first operand is
                ' never the smaller one. Example: chiffre2d = 3 and chiffre1g = 7 gives 7 - 3.
                ' Equal values take the Else branch, which gives the same display.
                If chiffre2d > chiffre1g Then
                    cs.chiffre1.Text = chiffre2d
                    cs.chiffre2.Text = chiffre1g
                Else
                    cs.chiffre1.Text = chiffre1g
                    cs.chiffre2.Text = chiffre2d
                End If
                cs.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Initialize the random-number generator.
                Randomize()
                ' Generate random value between 1 and 2.
                mul = CInt(Int((2 * Rnd()) + 1))
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. Example: Rnd 0.7
                ' gives 2.4, then 2, so this piece's number is shown first. Only the order of the
                ' product varies.
                If mul = 1 Then
                    cs.chiffre1.Text = chiffre2d
                    cs.chiffre2.Text = chiffre1g
                Else
                    cs.chiffre1.Text = chiffre1g
                    cs.chiffre2.Text = chiffre2d
                End If

                cs.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    cs.chiffre1.Text = chiffre2d
                    cs.chiffre2.Text = chiffre1g
                Else
                    cs.chiffre1.Text = chiffre1g
                    cs.chiffre2.Text = chiffre2d
                End If
                cs.signe1.Text = ":"
            End If
            ' The second row is filled only when a second neighbour matched. Otherwise its fields
            ' are overwritten with placeholders further down.
            If trd1 = 1 Then
                If operation = 1 Then
                    cs.chiffre3.Text = chiffre3g
                    cs.chiffre4.Text = chiffre1d
                    cs.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        cs.chiffre3.Text = chiffre3g
                        cs.chiffre4.Text = chiffre1d
                    Else
                        cs.chiffre3.Text = chiffre1d
                        cs.chiffre4.Text = chiffre3g
                    End If
                    cs.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Initialize the random-number generator.
                    Randomize()
                    ' Generate random value between 1 and 2.
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        cs.chiffre3.Text = chiffre3g
                        cs.chiffre4.Text = chiffre1d
                    Else
                        cs.chiffre3.Text = chiffre1d
                        cs.chiffre4.Text = chiffre3g
                    End If

                    cs.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        cs.chiffre3.Text = chiffre3g
                        cs.chiffre4.Text = chiffre1d
                    Else
                        cs.chiffre3.Text = chiffre1d
                        cs.chiffre4.Text = chiffre3g
                    End If

                    cs.signe2.Text = ":"
                End If
            End If
            ' The third row uses the number from the neighbour below, paired with this piece's
            ' bottom value.
            If trh1 = 1 Then
                If operation = 1 Then
                    cs.chiffre5.Text = chiffre4h
                    cs.chiffre6.Text = chiffre1b
                    cs.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        cs.chiffre5.Text = chiffre4h
                        cs.chiffre6.Text = chiffre1b
                    Else
                        cs.chiffre5.Text = chiffre1b
                        cs.chiffre6.Text = chiffre4h
                    End If
                    cs.signe3.Text = "-"
                ElseIf operation = 3 Then
                    ' Initialize the random-number generator.
                    Randomize()
                    ' Generate random value between 1 and 2.
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        cs.chiffre5.Text = chiffre4h
                        cs.chiffre6.Text = chiffre1b
                    Else
                        cs.chiffre5.Text = chiffre1b
                        cs.chiffre6.Text = chiffre4h
                    End If

                    cs.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        cs.chiffre5.Text = chiffre4h
                        cs.chiffre6.Text = chiffre1b
                    Else
                        cs.chiffre5.Text = chiffre1b
                        cs.chiffre6.Text = chiffre4h
                    End If
                    cs.signe3.Text = ":"
                End If
            End If


            ' With no second neighbour, the second row shows "/" and its answer box is disabled,
            ' so only the first pair can be answered.
            If trd1 = 0 Then
                cs.chiffre3.Text = "/"
                cs.chiffre4.Text = "/"
                cs.resultat2.Text = "/"
                cs.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                cs.chiffre5.Text = "/"
                cs.chiffre6.Text = "/"
                cs.resultat3.Text = "/"
                cs.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are empty, leaving a single
            ' operation in the window.
            If trd1 = 0 And trh1 = 0 Then
                cs.total.Text = "/"
                cs.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label filled above gets nombrechiffre and "
            ' x" prepended. This happens only for rows that actually received numbers.
            If chiffremultiple = 1 Then
                cs.m1.Text = nombrechiffre & " x"
                cs.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    cs.m3.Text = nombrechiffre & " x"
                    cs.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    cs.m5.Text = nombrechiffre & " x"
                    cs.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If
        ' The second placement is tried only when the first found no matching neighbour. It
        ' mirrors the first: the piece goes 30 pixels left of the locked piece and is checked
        ' against that piece's g edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10-pixel tolerance, measured against a spot 30 pixels left
                                ' of the candidate. Example: candidate at Left 200 and piece at
                                ' Left 165. Then 165 - 170 = -5, so the piece snaps to Left 170.
                                If triangle27_3.Top - ctrl.Top <= 10 And triangle27_3.Top - ctrl.Top >= -10 And triangle27_3.Left - (ctrl.Left - 30) <= 10 And triangle27_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle27_3.Top = ctrl.Top
                                        triangle27_3.Left = ctrl.Left - 30
                                        triangle27_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this branch and is not reset
                                        ' anywhere in this handler, so a value left from an
                                        ' earlier drop stays in place.
                                        gauche = 1

                                    Else
                                        triangle27_3.Top = triangle27_2.Top
                                        triangle27_3.Left = triangle27_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If

                    Next
                Next
            Next

            ' With the piece now on the right, the second neighbour is the locked piece exactly 30
            ' pixels to its left. Its d-suffixed colour must be 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle27_3.Left - 30 = ctrl2.Left And triangle27_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle27_3.Top = triangle27_2.Top
                                            triangle27_3.Left = triangle27_2.Left
                                            triangle27_3.Enabled = True
                                            Exit Sub
                                        End If


                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same below-neighbour test as in the first placement, again storing into
            ' chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle27_3.Top + 53 = ctrl3.Top And triangle27_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle27_3.Top = triangle27_2.Top
                                            triangle27_3.Left = triangle27_2.Left
                                            triangle27_3.Enabled = True
                                            Exit Sub
                                        End If


                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap rejection as above, applied to the second placement's final
            ' position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle27_3.Top = ctrl4.Top And triangle27_3.Left = ctrl4.Left And ctrl4.Name <> "triangle27_3" Then
                                    triangle27_3.Enabled = True
                                    triangle27_3.Top = triangle27_2.Top
                                    triangle27_3.Left = triangle27_2.Left
                                    triangle27_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Here row one pairs chiffre2g with chiffre1d and row two pairs chiffre3d with
            ' chiffre1g. These pairings mirror the first window because the piece sits on the
            ' other side of its anchor.
            If trg2 = 1 Then


                Dim cs3 As New calculseul
                cs3.Show()
                If operation = 1 Then
                    cs3.chiffre1.Text = chiffre2g
                    cs3.chiffre2.Text = chiffre1d
                    cs3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        cs3.chiffre1.Text = chiffre2g
                        cs3.chiffre2.Text = chiffre1d
                    Else
                        cs3.chiffre1.Text = chiffre1d
                        cs3.chiffre2.Text = chiffre2g
                    End If
                    cs3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Initialize the random-number generator.
                    Randomize()
                    ' Generate random value between 1 and 2.
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        cs3.chiffre1.Text = chiffre2g
                        cs3.chiffre2.Text = chiffre1d
                    Else
                        cs3.chiffre1.Text = chiffre1d
                        cs3.chiffre2.Text = chiffre2g
                    End If

                    cs3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        cs3.chiffre1.Text = chiffre2g
                        cs3.chiffre2.Text = chiffre1d
                    Else
                        cs3.chiffre1.Text = chiffre1d
                        cs3.chiffre2.Text = chiffre2g
                    End If
                    cs3.signe1.Text = ":"
                End If
                ' Row two appears only when the left-hand neighbour matched on its d edge.
                If trd2 = 1 Then
                    If operation = 1 Then
                        cs3.chiffre3.Text = chiffre3d
                        cs3.chiffre4.Text = chiffre1g
                        cs3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cs3.chiffre3.Text = chiffre3d
                            cs3.chiffre4.Text = chiffre1g
                        Else
                            cs3.chiffre3.Text = chiffre1g
                            cs3.chiffre4.Text = chiffre3d
                        End If
                        cs3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        ' Initialize the random-number generator.
                        Randomize()
                        ' Generate random value between 1 and 2.
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            cs3.chiffre3.Text = chiffre3d
                            cs3.chiffre4.Text = chiffre1g
                        Else
                            cs3.chiffre3.Text = chiffre1g
                            cs3.chiffre4.Text = chiffre3d
                        End If

                        cs3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cs3.chiffre3.Text = chiffre3d
                            cs3.chiffre4.Text = chiffre1g
                        Else
                            cs3.chiffre3.Text = chiffre1g
                            cs3.chiffre4.Text = chiffre3d
                        End If

                        cs3.signe2.Text = ":"
                    End If
                End If
                ' Row three uses the shared chiffre4h, which the below check in this branch has
                ' just set.
                If trh2 = 1 Then
                    If operation = 1 Then
                        cs3.chiffre5.Text = chiffre4h
                        cs3.chiffre6.Text = chiffre1b
                        cs3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            cs3.chiffre5.Text = chiffre4h
                            cs3.chiffre6.Text = chiffre1b
                        Else
                            cs3.chiffre5.Text = chiffre1b
                            cs3.chiffre6.Text = chiffre4h
                        End If
                        cs3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        ' Initialize the random-number generator.
                        Randomize()
                        ' Generate random value between 1 and 2.
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            cs3.chiffre5.Text = chiffre4h
                            cs3.chiffre6.Text = chiffre1b
                        Else
                            cs3.chiffre5.Text = chiffre1b
                            cs3.chiffre6.Text = chiffre4h
                        End If

                        cs3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            cs3.chiffre5.Text = chiffre4h
                            cs3.chiffre6.Text = chiffre1b
                        Else
                            cs3.chiffre5.Text = chiffre1b
                            cs3.chiffre6.Text = chiffre4h
                        End If
                        cs3.signe3.Text = ":"
                    End If
                End If


                ' Placeholders for sides without a neighbour, as in the first window.
                If trd2 = 0 Then
                    cs3.chiffre3.Text = "/"
                    cs3.chiffre4.Text = "/"
                    cs3.resultat2.Text = "/"
                    cs3.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    cs3.chiffre5.Text = "/"
                    cs3.chiffre6.Text = "/"
                    cs3.resultat3.Text = "/"
                    cs3.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    cs3.total.Text = "/"
                    cs3.total.Enabled = False
                End If
                ' The multiplier prefixes follow the same rules as in the first window, keyed on
                ' this branch's flags.
                If chiffremultiple = 1 Then
                    cs3.m1.Text = nombrechiffre & " x"
                    cs3.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        cs3.m3.Text = nombrechiffre & " x"
                        cs3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        cs3.m5.Text = nombrechiffre & " x"
                        cs3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If
        ' The third placement is reached only when neither side placement found an anchor. The
        ' piece is placed 53 pixels above the locked piece, and the candidate's h edge is checked.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 measures the distance from the spot directly above the
                                ' candidate. Example: candidate Top 200 and piece Top 150 gives
                                ' 150 - 200 + 53 = 3, within tolerance, so the piece snaps to Top
                                ' 147 at the candidate's Left.
                                If triangle27_3.Top - ctrl.Top + 53 <= 10 And triangle27_3.Top - ctrl.Top + 53 >= -10 And triangle27_3.Left - ctrl.Left <= 10 And triangle27_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle27_3.Top = ctrl.Top - 53
                                        triangle27_3.Left = ctrl.Left
                                        triangle27_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle27_3.Top = triangle27_2.Top
                                        triangle27_3.Left = triangle27_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' After the vertical snap, a locked piece exactly 30 pixels to the left is checked on
            ' its d edge and supplies chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle27_3.Left - 30 = ctrl2.Left And triangle27_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle27_3.Top = triangle27_2.Top
                                            triangle27_3.Left = triangle27_2.Left
                                            triangle27_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A locked piece exactly 30 pixels to the right is checked on its g edge. Both this
            ' scan and the one above set trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()


                                    ' Exact match: same Top and a Left 30 pixels greater than the
                                    ' piece's.
                                    If triangle27_3.Left + 30 = ctrl3.Left And triangle27_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle27_3.Top = triangle27_2.Top
                                            triangle27_3.Left = triangle27_2.Left
                                            triangle27_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap rejection, applied after the vertical placement.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle27_3.Top = ctrl4.Top And triangle27_3.Left = ctrl4.Left And ctrl4.Name <> "triangle27_3" Then
                                    triangle27_3.Enabled = True
                                    triangle27_3.Top = triangle27_2.Top
                                    triangle27_3.Left = triangle27_2.Left
                                    triangle27_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row one pairs the anchor's h number with this piece's chiffre1b. Row two pairs
            ' chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim cs2 As New calculseul
                cs2.Show()
                If operation = 1 Then
                    cs2.chiffre1.Text = chiffre2h
                    cs2.chiffre2.Text = chiffre1b
                    cs2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        cs2.chiffre1.Text = chiffre2h
                        cs2.chiffre2.Text = chiffre1b
                    Else
                        cs2.chiffre1.Text = chiffre1b
                        cs2.chiffre2.Text = chiffre2h
                    End If
                    cs2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Initialize the random-number generator.
                    Randomize()
                    ' Generate random value between 1 and 2.
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        cs2.chiffre1.Text = chiffre2h
                        cs2.chiffre2.Text = chiffre1b
                    Else
                        cs2.chiffre1.Text = chiffre1b
                        cs2.chiffre2.Text = chiffre2h
                    End If

                    cs2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        cs2.chiffre1.Text = chiffre2h
                        cs2.chiffre2.Text = chiffre1b
                    Else
                        cs2.chiffre1.Text = chiffre1b
                        cs2.chiffre2.Text = chiffre2h
                    End If
                    cs2.signe1.Text = ":"
                End If
                ' Row two appears when trd3 was set by either of the side scans of this branch.
                If trd3 = 1 Then
                    If operation = 1 Then
                        cs2.chiffre3.Text = chiffre3d
                        cs2.chiffre4.Text = chiffre1g
                        cs2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cs2.chiffre3.Text = chiffre3d
                            cs2.chiffre4.Text = chiffre1g
                        Else
                            cs2.chiffre3.Text = chiffre1g
                            cs2.chiffre4.Text = chiffre3d
                        End If
                        cs2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        ' Initialize the random-number generator.
                        Randomize()
                        ' Generate random value between 1 and 2.
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            cs2.chiffre3.Text = chiffre3d
                            cs2.chiffre4.Text = chiffre1g
                        Else
                            cs2.chiffre3.Text = chiffre1g
                            cs2.chiffre4.Text = chiffre3d
                        End If

                        cs2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cs2.chiffre3.Text = chiffre3d
                            cs2.chiffre4.Text = chiffre1g
                        Else
                            cs2.chiffre3.Text = chiffre1g
                            cs2.chiffre4.Text = chiffre3d
                        End If
                        cs2.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        cs2.chiffre5.Text = chiffre4h
                        cs2.chiffre6.Text = chiffre1b
                        cs2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            cs2.chiffre5.Text = chiffre4h
                            cs2.chiffre6.Text = chiffre1b
                        Else
                            cs2.chiffre5.Text = chiffre1b
                            cs2.chiffre6.Text = chiffre4h
                        End If
                        cs2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        ' Initialize the random-number generator.
                        Randomize()
                        ' Generate random value between 1 and 2.
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            cs2.chiffre5.Text = chiffre4h
                            cs2.chiffre6.Text = chiffre1b
                        Else
                            cs2.chiffre5.Text = chiffre1b
                            cs2.chiffre6.Text = chiffre4h
                        End If

                        cs2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            cs2.chiffre5.Text = chiffre4h
                            cs2.chiffre6.Text = chiffre1b
                        Else
                            cs2.chiffre5.Text = chiffre1b
                            cs2.chiffre6.Text = chiffre4h
                        End If
                        cs2.signe3.Text = ":"
                    End If
                End If

                ' The placeholder rules match the other windows and use this branch's flags.
                If trd3 = 0 Then
                    cs2.chiffre3.Text = "/"
                    cs2.chiffre4.Text = "/"
                    cs2.resultat2.Text = "/"
                    cs2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    cs2.chiffre5.Text = "/"
                    cs2.chiffre6.Text = "/"
                    cs2.resultat3.Text = "/"
                    cs2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    cs2.total.Text = "/"
                    cs2.total.Enabled = False
                End If
                ' The multiplier prefixes match the other windows.
                If chiffremultiple = 1 Then
                    cs2.m1.Text = nombrechiffre & " x"
                    cs2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        cs2.m3.Text = nombrechiffre & " x"
                        cs2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        cs2.m5.Text = nombrechiffre & " x"
                        cs2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If


        End If
        ' The counter advances once per accepted drop. Every rejected path leaves through Exit Sub
        ' before reaching this point, so only successful snaps are counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No placement found an anchor, so the piece returns to triangle27_2's spot. Enabled is
        ' untouched because no snap happened on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle27_3.Top = triangle27_2.Top
            triangle27_3.Left = triangle27_2.Left
        End If


    End Sub
End Class
