' Handles the release of the draggable triangle44_5 on Panel1. It tries to snap the piece beside a
' triangle that is already placed, checks the colour codes of the sides that touch, and opens a
' calculseul form with one row for each touching side. Each row pairs the number on the
' neighbour's side with this piece's own side value. Three placements are tried in turn: to the
' right of a placed triangle, to its left, and above it, and each later attempt runs only when the
' earlier ones found no anchor. The steps share fields of jeua2: the code names a side in couleur1
' or chiffre, calls couleur_triangle or chiffrage, and then reads couleur or chiffreg, chiffred or
' chiffreh. The tr flags record which sides matched. A colour mismatch or an occupied spot sends
' the piece back to triangle44_2's position and ends the handler, while an accepted drop raises
' the on-screen counter.
Imports System.Math

Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over the piece. The right button is handled first and returns at
    ''' once, so everything after it serves the left button and also any other button value.
    ''' </summary>
    Private Sub triangle44_5_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle44_5.MouseUpEvent
        ' At most one of these forms is created per call: calcul1 needs trg1 = 1, calcul2 runs
        ' only when trg1 = 0, and calcul3 only when trg1 and trg2 are both 0.
        Dim calcul1, calcul2, calcul3 As calculseul
        ' The right button hides this control and shows triangle44_6 in front of it. The drop
        ' handling below does not run.
        If e.button = 2 Then
            triangle44_5.Visible = False : triangle44_6.Visible = True : triangle44_6.BringToFront()
            Exit Sub
        End If
        ' Only the left button ends the drag state. Other button values still go through the
        ' placement logic, with _mouseDown left as it was.
        If e.button = 1 Then _mouseDown = False

        ' The flags are shared fields, so they are cleared before any scan; otherwise a side
        ' matched on an earlier drop would reappear in this drop's form. trgN marks the anchor
        ' found by attempt N, and trdN and trhN mark its extra side neighbours.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0
        ' These are the fixed values of this piece's three sides. Each form row pairs one of them
        ' with a neighbour's value; attempt 1, for example, pairs the anchor's d value with
        ' chiffre1g = 3.
        chiffre1g = 3 : chiffre1d = 6 : chiffre1b = 2
        ' Candidate names use a = 1 to 61 and only the even suffixes 2, 4 and 6, so only
        ' even-suffixed triangles can act as anchors. That is 183 names, each compared against
        ' every control in Panel1.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A candidate counts only if it is disabled, which marks it as placed, and
                        ' if its Top is more than one triangle height above socle1's Top. The
                        ' later neighbour scans do not apply the height filter.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives couleur1 = "coul12_4d". The trailing letter
                            ' picks which side of the candidate is read.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called for every placed candidate before the
                            ' distance test, and its result is read back from couleur.
                            couleur_triangle()
                            ' Accepts a drop within 10 pixels on both axes of the spot 30 pixels
                            ' right of the candidate. Example: candidate at Left 200, Top 100 and
                            ' drop at Left 236, Top 95 give 236 - 230 = 6 and 95 - 100 = -5, both
                            ' in range.
                            If triangle44_5.Top - ctrl.Top <= 10 And triangle44_5.Top - ctrl.Top >= -10 And triangle44_5.Left - (ctrl.Left + 30) <= 10 And triangle44_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this anchor's d side only colour codes 2 and 4 are accepted;
                                ' any other code rejects the drop.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from the side named in chiffre, and the
                                    ' value is read back from chiffred on the next line.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snaps the piece exactly onto the grid spot and disables it
                                    ' so that later scans treat it as placed; the exact equality
                                    ' tests below depend on this snap. The scan keeps going after
                                    ' a match, so a later in-range candidate would snap the piece
                                    ' again and overwrite chiffre2d.
                                    triangle44_5.Top = ctrl.Top : triangle44_5.Left = ctrl.Left + 30 : triangle44_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour puts the piece back at triangle44_2's
                                    ' position and leaves at once, so no form opens and the
                                    ' counter does not change.
                                    triangle44_5.Top = triangle44_2.Top : triangle44_5.Left = triangle44_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next
        ' Runs only after a snap, because it compares exact pixel positions against the snapped
        ' piece.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The right neighbour must sit exactly 30 pixels further right at
                                ' the same Top. For a piece at Left 230, that means Left 260.
                                If triangle44_5.Left + 30 = ctrl2.Left And triangle44_5.Top = ctrl2.Top Then
                                    ' The neighbour's g side must carry code 1 or 4 to count.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg : trd1 = 1
                                    Else
                                        ' Unlike the first rejection, this one also re-enables the
                                        ' piece, because the snap above had disabled it.
                                        triangle44_5.Top = triangle44_2.Top : triangle44_5.Left = triangle44_2.Left : triangle44_5.Enabled = True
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
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' The lower neighbour must sit exactly 53 pixels lower at the same
                                ' Left. Any code from 1 to 4 on its h side is accepted, so only a
                                ' code outside that range rejects the drop.
                                If triangle44_5.Top + 53 = ctrl3.Top And triangle44_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh : trh1 = 1
                                    Else
                                        triangle44_5.Top = triangle44_2.Top : triangle44_5.Left = triangle44_2.Left : triangle44_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Looks for a placed triangle with an odd suffix (1, 3 or 5) on exactly the piece's spot.
        ' The name test skips triangle44_5 itself, which has an odd suffix and is now disabled.
        ' This check runs whether or not attempt 1 snapped.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle44_5.Top = ctrl4.Top And triangle44_5.Left = ctrl4.Left And ctrl4.Name <> "triangle44_5" Then
                                ' The spot is already taken: re-enable the piece, send it back to
                                ' triangle44_2's position and stop before any form opens.
                                triangle44_5.Enabled = True : triangle44_5.Top = triangle44_2.Top : triangle44_5.Left = triangle44_2.Left : triangle44_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Each accepted drop opens its own new calculseul instance, filled in after Show.
        If trg1 = 1 Then
            calcul1 = New calculseul
            calcul1.Show()
            ' operation chooses the sign written in the row: 1 gives "+", 2 gives "-", 3 gives "x"
            ' and 4 gives ":". Any other value leaves row 1 unfilled.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d : calcul1.chiffre2.Text = chiffre1g : calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the larger value goes first; for example, chiffre2d = 2 with chiffre1g =
                ' 3 shows 3 - 2. Equal values take the Else branch, which puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d : calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g : calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd lies in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1 or 2, each
                ' about half the time. A result of 1 keeps the anchor's value first and 2 swaps
                ' the operands.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d : calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g : calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' ":" uses the same larger-first order as "-".
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d : calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g : calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's g value with this piece's d value, chiffre1d = 6.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g : calcul1.chiffre4.Text = chiffre1d : calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g : calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d : calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g : calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d : calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g : calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d : calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the lower neighbour's h value with this piece's b value, chiffre1b = 2.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h : calcul1.chiffre6.Text = chiffre1b : calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h : calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b : calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4h : calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b : calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h : calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b : calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If
            ' A missing neighbour row shows "/" in both operands and in its result, and its result
            ' box is disabled.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/" : calcul1.chiffre4.Text = "/" : calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/" : calcul1.chiffre6.Text = "/" : calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If

            ' total is disabled only when both extra rows are missing, that is, when row 1 is the
            ' only row.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/" : calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand label gets nombrechiffre followed by
            ' " x". Rows 2 and 3 get it only if their neighbour matched.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x" : calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x" : calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x" : calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Attempt 2 runs only when attempt 1 found no anchor. It mirrors attempt 1, with the piece
        ' placed to the left of the candidate.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot is 30 pixels left of the candidate. For a
                                ' candidate at Left 200 the target is 170, so a drop at Left 165
                                ' passes with 165 - 170 = -5.
                                If triangle44_5.Top - ctrl.Top <= 10 And triangle44_5.Top - ctrl.Top >= -10 And triangle44_5.Left - (ctrl.Left - 30) <= 10 And triangle44_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Here the anchor's g side is read, and only codes 1 or 4 are
                                    ' accepted.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        ' Same snap as attempt 1; disabling the piece lets the
                                        ' exact-position scans below and the occupancy check skip
                                        ' it by name.
                                        triangle44_5.Top = ctrl.Top : triangle44_5.Left = ctrl.Left - 30 : triangle44_5.Enabled = False
                                        ' gauche is set only in this branch and is not read
                                        ' anywhere in this handler.
                                        trg2 = 1 : gauche = 1
                                    Else
                                        ' As in attempt 1, a colour mismatch on the anchor returns
                                        ' the piece before anything else changes.
                                        triangle44_5.Top = triangle44_2.Top : triangle44_5.Left = triangle44_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The second neighbour is searched only after a snap, because its test uses exact
            ' equality.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The left neighbour must sit exactly 30 pixels further left
                                    ' at the same Top, and its d side must carry code 2 or 4.
                                    If triangle44_5.Left - 30 = ctrl2.Left And triangle44_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle44_5.Top = triangle44_2.Top : triangle44_5.Left = triangle44_2.Left : triangle44_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same lower-neighbour test as attempt 1: exactly 53 pixels down, any code from 1 to
            ' 4. Its value lands in chiffre4h and it sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle44_5.Top + 53 = ctrl3.Top And triangle44_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh : trh2 = 1
                                        Else
                                            triangle44_5.Top = triangle44_2.Top : triangle44_5.Left = triangle44_2.Left : triangle44_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same occupancy check as after attempt 1, applied to the position attempt 2 may have
            ' snapped to.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_5.Top = ctrl4.Top And triangle44_5.Left = ctrl4.Left And ctrl4.Name <> "triangle44_5" Then
                                    triangle44_5.Enabled = True : triangle44_5.Top = triangle44_2.Top : triangle44_5.Left = triangle44_2.Left : triangle44_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form rows for attempt 2: chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4h with chiffre1b. Each side is swapped relative to attempt 1 because the
            ' piece sits on the other side.
            If trg2 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g : calcul2.chiffre2.Text = chiffre1d : calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g : calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d : calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g : calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d : calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g : calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d : calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d : calcul2.chiffre4.Text = chiffre1g : calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d : calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g : calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d : calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g : calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d : calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g : calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h : calcul2.chiffre6.Text = chiffre1b : calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h : calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b : calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h : calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b : calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h : calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b : calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If

                ' Rows with no matched neighbour are blanked and disabled, exactly as for calcul1.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/" : calcul2.chiffre4.Text = "/" : calcul2.resultat2.Text = "/" : calcul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/" : calcul2.chiffre6.Text = "/" : calcul2.resultat3.Text = "/" : calcul2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/" : calcul2.total.Enabled = False
                End If


                ' The multiplier labels follow the same rule as for calcul1: row 1 always, rows 2
                ' and 3 only when matched.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x" : calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x" : calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x" : calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' Attempt 3 runs only when neither side anchor was found. It looks for a placed triangle
        ' directly below the piece.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 makes the test accept a Top within 10 pixels of
                                ' ctrl.Top - 53. Example: candidate at Top 200, Left 300 and drop
                                ' at Top 150, Left 305 give 150 - 200 + 53 = 3 and 305 - 300 = 5,
                                ' so the piece snaps to Top 147, Left 300.
                                If triangle44_5.Top - ctrl.Top + 53 <= 10 And triangle44_5.Top - ctrl.Top + 53 >= -10 And triangle44_5.Left - ctrl.Left <= 10 And triangle44_5.Left - ctrl.Left >= -10 Then
                                    ' The anchor's h side is read here, and any code from 1 to 4
                                    ' is accepted.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle44_5.Top = ctrl.Top - 53 : triangle44_5.Left = ctrl.Left : triangle44_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle44_5.Top = triangle44_2.Top : triangle44_5.Left = triangle44_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The left neighbour must sit exactly 30 pixels left at the same Top with code 2 or 4
            ' on its d side; its value goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle44_5.Left - 30 = ctrl2.Left And triangle44_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle44_5.Top = triangle44_2.Top : triangle44_5.Left = triangle44_2.Left : triangle44_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right neighbour must sit exactly 30 pixels right with code 1 or 4 on its g side.
            ' Its value goes to chiffre3g, and it sets the same trd3 flag as the left neighbour.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle44_5.Left + 30 = ctrl3.Left And triangle44_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle44_5.Top = triangle44_2.Top : triangle44_5.Left = triangle44_2.Left : triangle44_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same occupancy check as the other attempts, run on the position snapped above the
            ' anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_5.Top = ctrl4.Top And triangle44_5.Left = ctrl4.Left And ctrl4.Name <> "triangle44_5" Then
                                    triangle44_5.Enabled = True : triangle44_5.Top = triangle44_2.Top : triangle44_5.Left = triangle44_2.Left : triangle44_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 of calcul3 pairs the anchor's h value chiffre2h with chiffre1b.
            If trg3 = 1 Then
                calcul3 = New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h : calcul3.chiffre2.Text = chiffre1b : calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h : calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b : calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h : calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b : calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h : calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b : calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If
                ' When trd3 is 1, row 2 uses chiffre3d and chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d : calcul3.chiffre4.Text = chiffre1g : calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d : calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g : calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d : calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g : calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d : calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g : calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only when trh3 is 1; the attempt 3 scans set only trg3 and trd3.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h : calcul3.chiffre6.Text = chiffre1b : calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h : calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b : calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h : calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b : calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h : calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b : calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If

                ' Rows without a match get "/" and a disabled result box, and total follows the
                ' same both-missing rule as the other forms.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/" : calcul3.chiffre4.Text = "/" : calcul3.resultat2.Text = "/" : calcul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/" : calcul3.chiffre6.Text = "/" : calcul3.resultat3.Text = "/" : calcul3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/" : calcul3.total.Enabled = False
                End If

                ' The multiplier labels follow the same pattern as in the other two forms.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x" : calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x" : calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x" : calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If


        ' Raises the counter by one for each accepted drop and shows it in compteur. Drops
        ' rejected by an Exit Sub above never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1 : compteur.Text = compteurtriangle
        End If

        ' If no anchor was within range, the piece returns to triangle44_2's position. It was
        ' never disabled in this call, so Enabled is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle44_5.Top = triangle44_2.Top : triangle44_5.Left = triangle44_2.Left
        End If
    End Sub
End Class
