' Handles the mouse release on the draggable piece triangle41_3 of form jeua2. It snaps the piece
' beside an already placed (disabled) piece in Panel1, then opens a calculseul window whose
' exercises are built from the numbers on the edges that touch. Three attachment modes are tried
' in a fixed order: to the right of an anchor, to its left, then above it. A later mode runs only
' when the earlier ones found no anchor. State is shared through form-level fields: the tr* flags,
' the chiffre* values read after chiffrage, couleur read after couleur_triangle, and operation,
' which picks +, -, x or :. A rejected drop puts the piece back on triangle41_2's position, and an
' accepted one increments the placed-piece counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the whole placement pipeline for one release. Each mode first snaps to an anchor, then
    ''' looks for exact neighbours, then checks for overlap, and only then builds the exercise
    ''' window. Every Exit Sub before the window code therefore leaves no window open and the
    ''' counter untouched.
    ''' </summary>
    Private Sub triangle41_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle41_3.MouseUpEvent
        ' There is one window variable per attachment mode (right, left, above), and at most one
        ' of them is created per release.
        Dim nouvelle_fenetre_cal As calculseul
        Dim nouvelle_fenetre_cal2 As calculseul
        Dim nouvelle_fenetre_cal3 As calculseul

        ' A right button release hides this piece and shows triangle41_4 in front. The placement
        ' logic below does not run for triangle41_3.
        If e.button = 2 Then
            triangle41_3.Visible = False
            triangle41_4.Visible = True
            triangle41_4.BringToFront()
            Exit Sub

        End If
        ' Only a left-button release clears _mouseDown. Any other button that is neither 1 nor 2
        ' still runs the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags record what this release found, so they must be reset on every call. trg1,
        ' trg2 and trg3 mark which attachment mode succeeded. trd* and trh* mark an extra
        ' neighbour found on the side or below in that mode.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers on this piece's own edges. Each is paired with a neighbour's
        ' edge number in the exercises: the first with a right-hand anchor, the second with a
        ' left-hand one, and the last with pieces above or below.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1b = 5
        a = 1
        ' Mode 1 builds every candidate name from triangle1_2 to triangle61_6, with the second
        ' index taking only the values 2, 4 and 6. It then looks each name up in Panel1, so the
        ' cost is 183 names times the number of controls.
        Do While a <= 61
            b = 2
            Do While b <= 6
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                ' The name is matched by scanning the panel's controls. A name with no control is
                ' simply skipped, so gaps in the numbering do no harm.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed anchors. Their Top must also lie
                        ' above socle1 by at least one triangle1_1 height, which excludes pieces
                        ' at base level.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the index suffix. For example, triangle5_2 gives the key coul5_2d,
                            ' where the d suffix selects the anchor's right edge.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur_triangle is called with couleur1 set to that key, and the
                            ' couleur value tested below is read after this call.
                            couleur_triangle()
                            ' The piece must be within 10 px of the spot one slot (30 px) to the
                            ' right of the anchor. Example: anchor at Left 100, Top 200 and a drop
                            ' at Left 137, Top 195 give 137-130=7 and 195-200=-5, both inside ±10,
                            ' so the piece snaps to Left 130, Top 200.
                            If triangle41_3.Top - ctrl.Top <= 10 And triangle41_3.Top - ctrl.Top >= -10 _
                                And triangle41_3.Left - (ctrl.Left + 30) <= 10 And triangle41_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 1 or 4 accepts a right-hand attachment. Any other
                                ' value on an anchor inside the snap zone rejects the drop at
                                ' once.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    ' After chiffrage runs with chiffre set to the anchor's
                                    ' right-edge key, chiffred is kept as chiffre2d. It becomes
                                    ' the first operand of row 1 in window 1.
                                    chiffre2d = chiffred
                                    triangle41_3.Top = ctrl.Top
                                    triangle41_3.Left = ctrl.Left + 30
                                    ' The piece is disabled so that it matches the Enabled = False
                                    ' test used for placed pieces. The later scans keep looping,
                                    ' so they compare against this snapped position.
                                    triangle41_3.Enabled = False
                                    trg1 = 1

                                Else
                                    ' If the colour is rejected, the piece is returned to
                                    ' triangle41_2's position and the handler stops. No window
                                    ' opens and the counter is not updated.
                                    triangle41_3.Top = triangle41_2.Top
                                    triangle41_3.Left = triangle41_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
                b = b + 2
            Loop
            a = a + 1
        Loop

        ' Once snapped, the piece looks for a second placed piece touching its right side, using
        ' that piece's left-edge key (suffix g).
        If trg1 = 1 Then
            c = 1
            Do While c <= 61
                d = 2
                Do While d <= 6
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' The test uses exact equality with no tolerance, because the
                                ' piece already sits on the 30 px grid of its anchor.
                                If triangle41_3.Left + 30 = ctrl2.Left And triangle41_3.Top = ctrl2.Top Then
                                    ' Any couleur from 1 to 4 accepts this neighbour. Any other
                                    ' value undoes the snap.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' The neighbour's left-edge number is kept as chiffre3g
                                        ' and paired with this piece's right edge in row 2.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' Enabled must be set back to True here, because the snap
                                        ' had disabled the piece. Otherwise it would stay marked
                                        ' as placed at triangle41_2's position.
                                        triangle41_3.Top = triangle41_2.Top
                                        triangle41_3.Left = triangle41_2.Left
                                        triangle41_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    d = d + 2
                Loop
                c = c + 1
            Loop
        End If

        ' This looks for a placed piece directly below, one row (53 px) lower, and reads its
        ' h-suffixed key.
        If trg1 = 1 Then
            f = 1
            Do While f <= 61
                g = 2
                Do While g <= 6
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                ' Example: with the piece at Top 200, a piece at Top 253 on the
                                ' same Left is taken as the lower neighbour.
                                If triangle41_3.Top + 53 = ctrl3.Top And triangle41_3.Left = ctrl3.Left Then
                                    ' Only couleur 2 or 4 accepts the lower neighbour. Its number
                                    ' is kept as chiffre4h and paired with this piece's bottom
                                    ' edge in row 3.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle41_3.Top = triangle41_2.Top
                                        triangle41_3.Left = triangle41_2.Left
                                        triangle41_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    g = g + 2
                Loop
                f = f + 1
            Loop
        End If

        ' The overlap check runs whether or not mode 1 found an anchor. A drop that lands exactly
        ' on a placed piece is therefore rejected before the left and above modes are tried.
        h = 1
        Do While h <= 61
            i = 1
            Do While i <= 5
                ' Here the second index takes only the odd values 1, 3 and 5. That range includes
                ' this piece's own name, which the name test below excludes.
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The check uses exact Top/Left equality with another placed piece.
                            ' Enabled is restored before the piece is returned to triangle41_2.
                            If triangle41_3.Top = ctrl4.Top And triangle41_3.Left = ctrl4.Left And ctrl4.Name <> "triangle41_3" Then
                                triangle41_3.Enabled = True
                                triangle41_3.Top = triangle41_2.Top
                                triangle41_3.Left = triangle41_2.Left
                                triangle41_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
                i = i + 2
            Loop
            h = h + 1
        Loop

        ' The window is created and shown only after every rejection check has passed. Its fields
        ' are filled in after Show.
        If trg1 = 1 Then
            nouvelle_fenetre_cal = New calculseul
            nouvelle_fenetre_cal.Show()

            ' operation selects the exercise type: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division. Any other value leaves row 1's operands and sign unset.
            If operation = 1 Then
                nouvelle_fenetre_cal.chiffre1.Text = chiffre2d
                nouvelle_fenetre_cal.chiffre2.Text = chiffre1g
                nouvelle_fenetre_cal.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. Example: chiffre2d 3 and chiffre1g
                ' 1 give "3 - 1". When the values are equal, the else branch puts chiffre1g first,
                ' which shows the same numbers.
                If chiffre2d > chiffre1g Then
                    nouvelle_fenetre_cal.chiffre1.Text = chiffre2d
                    nouvelle_fenetre_cal.chiffre2.Text = chiffre1g
                Else
                    nouvelle_fenetre_cal.chiffre1.Text = chiffre1g
                    nouvelle_fenetre_cal.chiffre2.Text = chiffre2d
                End If
                nouvelle_fenetre_cal.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Int(2*Rnd()+1) is 1 or 2 because Rnd returns a value in [0,1). This picks the
                ' operand order for multiplication at random.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    nouvelle_fenetre_cal.chiffre1.Text = chiffre2d
                    nouvelle_fenetre_cal.chiffre2.Text = chiffre1g
                Else
                    nouvelle_fenetre_cal.chiffre1.Text = chiffre1g
                    nouvelle_fenetre_cal.chiffre2.Text = chiffre2d
                End If
                nouvelle_fenetre_cal.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' For division the larger value also goes first, so the display reads larger ":"
                ' smaller.
                If chiffre2d > chiffre1g Then
                    nouvelle_fenetre_cal.chiffre1.Text = chiffre2d
                    nouvelle_fenetre_cal.chiffre2.Text = chiffre1g
                Else
                    nouvelle_fenetre_cal.chiffre1.Text = chiffre1g
                    nouvelle_fenetre_cal.chiffre2.Text = chiffre2d
                End If
                nouvelle_fenetre_cal.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a right-hand neighbour was found. It pairs that
            ' neighbour's left edge with this piece's right edge, using the same four rules as row
            ' 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    nouvelle_fenetre_cal.chiffre3.Text = chiffre3g
                    nouvelle_fenetre_cal.chiffre4.Text = chiffre1d
                    nouvelle_fenetre_cal.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        nouvelle_fenetre_cal.chiffre3.Text = chiffre3g
                        nouvelle_fenetre_cal.chiffre4.Text = chiffre1d
                    Else
                        nouvelle_fenetre_cal.chiffre3.Text = chiffre1d
                        nouvelle_fenetre_cal.chiffre4.Text = chiffre3g
                    End If
                    nouvelle_fenetre_cal.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        nouvelle_fenetre_cal.chiffre3.Text = chiffre3g
                        nouvelle_fenetre_cal.chiffre4.Text = chiffre1d
                    Else
                        nouvelle_fenetre_cal.chiffre3.Text = chiffre1d
                        nouvelle_fenetre_cal.chiffre4.Text = chiffre3g
                    End If
                    nouvelle_fenetre_cal.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        nouvelle_fenetre_cal.chiffre3.Text = chiffre3g
                        nouvelle_fenetre_cal.chiffre4.Text = chiffre1d
                    Else
                        nouvelle_fenetre_cal.chiffre3.Text = chiffre1d
                        nouvelle_fenetre_cal.chiffre4.Text = chiffre3g
                    End If

                    nouvelle_fenetre_cal.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower neighbour's number with this piece's bottom value 5, ordered
            ' by the same rules.
            If trh1 = 1 Then

                If operation = 1 Then
                    nouvelle_fenetre_cal.chiffre5.Text = chiffre4h
                    nouvelle_fenetre_cal.chiffre6.Text = chiffre1b
                    nouvelle_fenetre_cal.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        nouvelle_fenetre_cal.chiffre5.Text = chiffre4h
                        nouvelle_fenetre_cal.chiffre6.Text = chiffre1b
                    Else
                        nouvelle_fenetre_cal.chiffre5.Text = chiffre1b
                        nouvelle_fenetre_cal.chiffre6.Text = chiffre4h
                    End If
                    nouvelle_fenetre_cal.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        nouvelle_fenetre_cal.chiffre5.Text = chiffre4h
                        nouvelle_fenetre_cal.chiffre6.Text = chiffre1b
                    Else
                        nouvelle_fenetre_cal.chiffre5.Text = chiffre1b
                        nouvelle_fenetre_cal.chiffre6.Text = chiffre4h
                    End If
                    nouvelle_fenetre_cal.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        nouvelle_fenetre_cal.chiffre5.Text = chiffre4h
                        nouvelle_fenetre_cal.chiffre6.Text = chiffre1b
                    Else
                        nouvelle_fenetre_cal.chiffre5.Text = chiffre1b
                        nouvelle_fenetre_cal.chiffre6.Text = chiffre4h
                    End If
                    nouvelle_fenetre_cal.signe3.Text = ":"
                End If
            End If

            ' A missing neighbour blanks its row with "/" and disables that row's result control.
            If trd1 = 0 Then
                nouvelle_fenetre_cal.chiffre3.Text = "/"
                nouvelle_fenetre_cal.chiffre4.Text = "/"
                nouvelle_fenetre_cal.resultat2.Text = "/"
                nouvelle_fenetre_cal.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                nouvelle_fenetre_cal.chiffre5.Text = "/"
                nouvelle_fenetre_cal.chiffre6.Text = "/"
                nouvelle_fenetre_cal.resultat3.Text = "/"
                nouvelle_fenetre_cal.resultat3.Enabled = False
            End If

            ' The total is disabled only when both extra rows are missing, leaving row 1 as the
            ' whole exercise.
            If trd1 = 0 And trh1 = 0 Then
                nouvelle_fenetre_cal.total.Text = "/"
                nouvelle_fenetre_cal.total.Enabled = False
            End If

            ' When chiffremultiple is 1, nombrechiffre followed by " x" is written into the m
            ' labels. This is done for row 1 and for each row that has a neighbour.
            If chiffremultiple = 1 Then
                nouvelle_fenetre_cal.m1.Text = nombrechiffre & " x"
                nouvelle_fenetre_cal.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    nouvelle_fenetre_cal.m3.Text = nombrechiffre & " x"
                    nouvelle_fenetre_cal.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    nouvelle_fenetre_cal.m5.Text = nombrechiffre & " x"
                    nouvelle_fenetre_cal.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Mode 2 runs only when mode 1 found no right-hand anchor. It tries to attach the piece to
        ' the left of a placed piece, using that piece's left-edge key (suffix g).
        If trg1 = 0 Then
            a = 1
            Do While a <= 61
                b = 2
                Do While b <= 6
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The target spot is 30 px left of the anchor. Example: anchor at
                                ' Left 160, Top 200 and a drop at Left 124, Top 204 give
                                ' 124-130=-6 and 4, so the piece snaps to Left 130, Top 200.
                                If triangle41_3.Top - ctrl.Top <= 10 And triangle41_3.Top - ctrl.Top >= -10 _
                                    And triangle41_3.Left - (ctrl.Left - 30) <= 10 And triangle41_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Any couleur from 1 to 4 accepts a left attachment. The
                                    ' anchor's left-edge number is kept as chiffre2g.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle41_3.Top = ctrl.Top
                                        triangle41_3.Left = ctrl.Left - 30
                                        triangle41_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only when this left attachment
                                        ' succeeds. It is not reset at the start of the handler.
                                        gauche = 1

                                    Else
                                        triangle41_3.Top = triangle41_2.Top
                                        triangle41_3.Left = triangle41_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop
                a = a + 1
            Loop
            ' This looks for a placed piece exactly 30 px to the left on the same row and reads
            ' its right-edge key (suffix d).
            If trg2 = 1 Then
                c = 1
                Do While c <= 61
                    d = 2
                    Do While d <= 6
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle41_3.Left - 30 = ctrl2.Left And triangle41_3.Top = ctrl2.Top Then
                                        ' Only couleur 1 or 4 accepts this neighbour. Its number
                                        ' becomes chiffre3d for row 2.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' This rejection undoes the snap and clears the
                                            ' disabled state set in the mode 2 scan.
                                            triangle41_3.Top = triangle41_2.Top
                                            triangle41_3.Left = triangle41_2.Left
                                            triangle41_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop
                    c = c + 1
                Loop
            End If
            ' This looks for a lower neighbour exactly 53 px below, using the same colour rule (2
            ' or 4) and field (chiffre4h) as in mode 1.
            If trg2 = 1 Then
                f = 1
                Do While f <= 61
                    g = 2
                    Do While g <= 6
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle41_3.Top + 53 = ctrl3.Top And triangle41_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle41_3.Top = triangle41_2.Top
                                            triangle41_3.Left = triangle41_2.Left
                                            triangle41_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop
                    f = f + 1
                Loop
            End If
            ' The overlap check is repeated after the mode 2 scans. It also runs when mode 2 found
            ' nothing, so an exact overlap is rejected before mode 3.
            h = 1
            Do While h <= 61
                i = 1
                Do While i <= 5
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle41_3.Top = ctrl4.Top And triangle41_3.Left = ctrl4.Left And ctrl4.Name <> "triangle41_3" Then
                                    triangle41_3.Enabled = True
                                    triangle41_3.Top = triangle41_2.Top
                                    triangle41_3.Left = triangle41_2.Left
                                    triangle41_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop
                h = h + 1
            Loop

            ' Window 2 mirrors window 1. The anchor is now on the right, so row 1 pairs chiffre2g
            ' with this piece's right-edge value chiffre1d.
            If trg2 = 1 Then
                nouvelle_fenetre_cal2 = New calculseul
                nouvelle_fenetre_cal2.Show()
                If operation = 1 Then
                    nouvelle_fenetre_cal2.chiffre1.Text = chiffre2g
                    nouvelle_fenetre_cal2.chiffre2.Text = chiffre1d
                    nouvelle_fenetre_cal2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        nouvelle_fenetre_cal2.chiffre1.Text = chiffre2g
                        nouvelle_fenetre_cal2.chiffre2.Text = chiffre1d
                    Else
                        nouvelle_fenetre_cal2.chiffre1.Text = chiffre1d
                        nouvelle_fenetre_cal2.chiffre2.Text = chiffre2g
                    End If
                    nouvelle_fenetre_cal2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        nouvelle_fenetre_cal2.chiffre1.Text = chiffre2g
                        nouvelle_fenetre_cal2.chiffre2.Text = chiffre1d
                    Else
                        nouvelle_fenetre_cal2.chiffre1.Text = chiffre1d
                        nouvelle_fenetre_cal2.chiffre2.Text = chiffre2g
                    End If
                    nouvelle_fenetre_cal2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        nouvelle_fenetre_cal2.chiffre1.Text = chiffre2g
                        nouvelle_fenetre_cal2.chiffre2.Text = chiffre1d
                    Else
                        nouvelle_fenetre_cal2.chiffre1.Text = chiffre1d
                        nouvelle_fenetre_cal2.chiffre2.Text = chiffre2g
                    End If

                    nouvelle_fenetre_cal2.signe1.Text = ":"
                End If
                ' Row 2 pairs the left neighbour's right edge (chiffre3d) with this piece's
                ' left-edge value chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        nouvelle_fenetre_cal2.chiffre3.Text = chiffre3d
                        nouvelle_fenetre_cal2.chiffre4.Text = chiffre1g
                        nouvelle_fenetre_cal2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nouvelle_fenetre_cal2.chiffre3.Text = chiffre3d
                            nouvelle_fenetre_cal2.chiffre4.Text = chiffre1g
                        Else
                            nouvelle_fenetre_cal2.chiffre3.Text = chiffre1g
                            nouvelle_fenetre_cal2.chiffre4.Text = chiffre3d
                        End If
                        nouvelle_fenetre_cal2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            nouvelle_fenetre_cal2.chiffre3.Text = chiffre3d
                            nouvelle_fenetre_cal2.chiffre4.Text = chiffre1g
                        Else
                            nouvelle_fenetre_cal2.chiffre3.Text = chiffre1g
                            nouvelle_fenetre_cal2.chiffre4.Text = chiffre3d
                        End If
                        nouvelle_fenetre_cal2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nouvelle_fenetre_cal2.chiffre3.Text = chiffre3d
                            nouvelle_fenetre_cal2.chiffre4.Text = chiffre1g
                        Else
                            nouvelle_fenetre_cal2.chiffre3.Text = chiffre1g
                            nouvelle_fenetre_cal2.chiffre4.Text = chiffre3d
                        End If

                        nouvelle_fenetre_cal2.signe2.Text = ":"
                    End If
                End If
                ' Row 3 uses the lower neighbour's chiffre4h and bottom value chiffre1b, as in
                ' window 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        nouvelle_fenetre_cal2.chiffre5.Text = chiffre4h
                        nouvelle_fenetre_cal2.chiffre6.Text = chiffre1b
                        nouvelle_fenetre_cal2.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            nouvelle_fenetre_cal2.chiffre5.Text = chiffre4h
                            nouvelle_fenetre_cal2.chiffre6.Text = chiffre1b
                        Else
                            nouvelle_fenetre_cal2.chiffre5.Text = chiffre1b
                            nouvelle_fenetre_cal2.chiffre6.Text = chiffre4h
                        End If
                        nouvelle_fenetre_cal2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            nouvelle_fenetre_cal2.chiffre5.Text = chiffre4h
                            nouvelle_fenetre_cal2.chiffre6.Text = chiffre1b
                        Else
                            nouvelle_fenetre_cal2.chiffre5.Text = chiffre1b
                            nouvelle_fenetre_cal2.chiffre6.Text = chiffre4h
                        End If
                        nouvelle_fenetre_cal2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            nouvelle_fenetre_cal2.chiffre5.Text = chiffre4h
                            nouvelle_fenetre_cal2.chiffre6.Text = chiffre1b
                        Else
                            nouvelle_fenetre_cal2.chiffre5.Text = chiffre1b
                            nouvelle_fenetre_cal2.chiffre6.Text = chiffre4h
                        End If
                        nouvelle_fenetre_cal2.signe3.Text = ":"
                    End If
                End If

                ' Rows with no neighbour are shown as "/" and their result controls are disabled,
                ' as in window 1.
                If trd2 = 0 Then
                    nouvelle_fenetre_cal2.chiffre3.Text = "/"
                    nouvelle_fenetre_cal2.chiffre4.Text = "/"
                    nouvelle_fenetre_cal2.resultat2.Text = "/"
                    nouvelle_fenetre_cal2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    nouvelle_fenetre_cal2.chiffre5.Text = "/"
                    nouvelle_fenetre_cal2.chiffre6.Text = "/"
                    nouvelle_fenetre_cal2.resultat3.Text = "/"
                    nouvelle_fenetre_cal2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    nouvelle_fenetre_cal2.total.Text = "/"
                    nouvelle_fenetre_cal2.total.Enabled = False
                End If

                ' The multiple-number labels follow the same rule: row 1 always gets them, and
                ' rows 2 and 3 only when their neighbour exists.
                If chiffremultiple = 1 Then
                    nouvelle_fenetre_cal2.m1.Text = nombrechiffre & " x"
                    nouvelle_fenetre_cal2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        nouvelle_fenetre_cal2.m3.Text = nombrechiffre & " x"
                        nouvelle_fenetre_cal2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        nouvelle_fenetre_cal2.m5.Text = nombrechiffre & " x"
                        nouvelle_fenetre_cal2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Mode 3 runs only when neither side attachment succeeded. It tries to place the piece one
        ' row above a placed piece, using that piece's h-suffixed key.
        If trg1 = 0 And trg2 = 0 Then
            a = 1
            Do While a <= 61
                b = 2
                Do While b <= 6
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The piece's Top must be within 10 px of 53 px above the anchor,
                                ' and its Left within 10 px of the anchor's. Example: anchor at
                                ' Top 300, Left 120 and a drop at Top 250, Left 125 give
                                ' 250-300+53=3 and 5, so the piece snaps to Top 247, Left 120.
                                If triangle41_3.Top - ctrl.Top + 53 <= 10 And triangle41_3.Top - ctrl.Top + 53 >= -10 _
                                    And triangle41_3.Left - ctrl.Left <= 10 And triangle41_3.Left - ctrl.Left >= -10 Then
                                    ' Only couleur 2 or 4 accepts an attachment above. The
                                    ' anchor's number is kept as chiffre2h and paired with the
                                    ' bottom value chiffre1b in row 1.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle41_3.Top = ctrl.Top - 53
                                        triangle41_3.Left = ctrl.Left
                                        triangle41_3.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle41_3.Top = triangle41_2.Top
                                        triangle41_3.Left = triangle41_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop
                a = a + 1
            Loop

            ' After snapping above, this looks for a placed piece exactly 30 px to the left on the
            ' same row. It uses the d key and couleur 1 or 4, and stores chiffre3d.
            If trg3 = 1 Then
                c = 1
                Do While c <= 61
                    d = 2
                    Do While d <= 6
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle41_3.Left - 30 = ctrl2.Left And triangle41_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle41_3.Top = triangle41_2.Top
                                            triangle41_3.Left = triangle41_2.Left
                                            triangle41_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop
                    c = c + 1
                Loop
            End If

            ' This looks for a placed piece exactly 30 px to the right on the same row, accepting
            ' couleur 1 to 4. Any other colour undoes the snap.
            If trg3 = 1 Then
                f = 1
                Do While f <= 61
                    g = 2
                    Do While g <= 6
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle41_3.Left + 30 = ctrl3.Left And triangle41_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else
                                            triangle41_3.Top = triangle41_2.Top
                                            triangle41_3.Left = triangle41_2.Left
                                            triangle41_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop
                    f = f + 1
                Loop
            End If

            ' A final exact-overlap check, like those in modes 1 and 2, runs before window 3 is
            ' built.
            h = 1
            Do While h <= 61
                i = 1
                Do While i <= 5
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle41_3.Top = ctrl4.Top And triangle41_3.Left = ctrl4.Left And ctrl4.Name <> "triangle41_3" Then
                                    triangle41_3.Enabled = True
                                    triangle41_3.Top = triangle41_2.Top
                                    triangle41_3.Left = triangle41_2.Left
                                    triangle41_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop
                h = h + 1
            Loop

            ' Window 3 pairs the upper-anchor value chiffre2h with chiffre1b in row 1, using the
            ' same ordering rules for each operation.
            If trg3 = 1 Then
                nouvelle_fenetre_cal3 = New calculseul
                nouvelle_fenetre_cal3.Show()
                If operation = 1 Then
                    nouvelle_fenetre_cal3.chiffre1.Text = chiffre2h
                    nouvelle_fenetre_cal3.chiffre2.Text = chiffre1b
                    nouvelle_fenetre_cal3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        nouvelle_fenetre_cal3.chiffre1.Text = chiffre2h
                        nouvelle_fenetre_cal3.chiffre2.Text = chiffre1b
                    Else
                        nouvelle_fenetre_cal3.chiffre1.Text = chiffre1b
                        nouvelle_fenetre_cal3.chiffre2.Text = chiffre2h
                    End If
                    nouvelle_fenetre_cal3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        nouvelle_fenetre_cal3.chiffre1.Text = chiffre2h
                        nouvelle_fenetre_cal3.chiffre2.Text = chiffre1b
                    Else
                        nouvelle_fenetre_cal3.chiffre1.Text = chiffre1b
                        nouvelle_fenetre_cal3.chiffre2.Text = chiffre2h
                    End If
                    nouvelle_fenetre_cal3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        nouvelle_fenetre_cal3.chiffre1.Text = chiffre2h
                        nouvelle_fenetre_cal3.chiffre2.Text = chiffre1b
                    Else
                        nouvelle_fenetre_cal3.chiffre1.Text = chiffre1b
                        nouvelle_fenetre_cal3.chiffre2.Text = chiffre2h
                    End If

                    nouvelle_fenetre_cal3.signe1.Text = ":"
                End If

                ' Row 2 of window 3 is filled when trd3 is 1. It pairs chiffre3d with this piece's
                ' left-edge value chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        nouvelle_fenetre_cal3.chiffre3.Text = chiffre3d
                        nouvelle_fenetre_cal3.chiffre4.Text = chiffre1g
                        nouvelle_fenetre_cal3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nouvelle_fenetre_cal3.chiffre3.Text = chiffre3d
                            nouvelle_fenetre_cal3.chiffre4.Text = chiffre1g
                        Else
                            nouvelle_fenetre_cal3.chiffre3.Text = chiffre1g
                            nouvelle_fenetre_cal3.chiffre4.Text = chiffre3d
                        End If
                        nouvelle_fenetre_cal3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            nouvelle_fenetre_cal3.chiffre3.Text = chiffre3d
                            nouvelle_fenetre_cal3.chiffre4.Text = chiffre1g
                        Else
                            nouvelle_fenetre_cal3.chiffre3.Text = chiffre1g
                            nouvelle_fenetre_cal3.chiffre4.Text = chiffre3d
                        End If
                        nouvelle_fenetre_cal3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nouvelle_fenetre_cal3.chiffre3.Text = chiffre3d
                            nouvelle_fenetre_cal3.chiffre4.Text = chiffre1g
                        Else
                            nouvelle_fenetre_cal3.chiffre3.Text = chiffre1g
                            nouvelle_fenetre_cal3.chiffre4.Text = chiffre3d
                        End If

                        nouvelle_fenetre_cal3.signe2.Text = ":"
                    End If
                End If
                ' Row 3 of window 3 is filled only when trh3 is 1, using chiffre4h and chiffre1b.
                If trh3 = 1 Then
                    If operation = 1 Then
                        nouvelle_fenetre_cal3.chiffre5.Text = chiffre4h
                        nouvelle_fenetre_cal3.chiffre6.Text = chiffre1b
                        nouvelle_fenetre_cal3.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            nouvelle_fenetre_cal3.chiffre5.Text = chiffre4h
                            nouvelle_fenetre_cal3.chiffre6.Text = chiffre1b
                        Else
                            nouvelle_fenetre_cal3.chiffre5.Text = chiffre1b
                            nouvelle_fenetre_cal3.chiffre6.Text = chiffre4h
                        End If
                        nouvelle_fenetre_cal3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            nouvelle_fenetre_cal3.chiffre5.Text = chiffre4h
                            nouvelle_fenetre_cal3.chiffre6.Text = chiffre1b
                        Else
                            nouvelle_fenetre_cal3.chiffre5.Text = chiffre1b
                            nouvelle_fenetre_cal3.chiffre6.Text = chiffre4h
                        End If
                        nouvelle_fenetre_cal3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            nouvelle_fenetre_cal3.chiffre5.Text = chiffre4h
                            nouvelle_fenetre_cal3.chiffre6.Text = chiffre1b
                        Else
                            nouvelle_fenetre_cal3.chiffre5.Text = chiffre1b
                            nouvelle_fenetre_cal3.chiffre6.Text = chiffre4h
                        End If

                        nouvelle_fenetre_cal3.signe3.Text = ":"
                    End If
                End If

                ' The "/" placeholders and disabled result controls follow the trd3 and trh3
                ' flags, as in the other windows.
                If trd3 = 0 Then
                    nouvelle_fenetre_cal3.chiffre3.Text = "/"
                    nouvelle_fenetre_cal3.chiffre4.Text = "/"
                    nouvelle_fenetre_cal3.resultat2.Text = "/"
                    nouvelle_fenetre_cal3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    nouvelle_fenetre_cal3.chiffre5.Text = "/"
                    nouvelle_fenetre_cal3.chiffre6.Text = "/"
                    nouvelle_fenetre_cal3.resultat3.Text = "/"
                    nouvelle_fenetre_cal3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    nouvelle_fenetre_cal3.total.Text = "/"
                    nouvelle_fenetre_cal3.total.Enabled = False
                End If

                ' In window 3 the multiple-number labels follow the same row rules as in windows 1
                ' and 2.
                If chiffremultiple = 1 Then
                    nouvelle_fenetre_cal3.m1.Text = nombrechiffre & " x"
                    nouvelle_fenetre_cal3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        nouvelle_fenetre_cal3.m3.Text = nombrechiffre & " x"
                        nouvelle_fenetre_cal3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        nouvelle_fenetre_cal3.m5.Text = nombrechiffre & " x"
                        nouvelle_fenetre_cal3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The counter goes up by one for each accepted placement. At most one mode succeeds per
        ' release, so it increments at most once.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' If no mode found an anchor, the piece goes back to triangle41_2's position. Its Enabled
        ' state is not touched, because no mode had disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle41_3.Top = triangle41_2.Top
            triangle41_3.Left = triangle41_2.Left
        End If
    End Sub
End Class
