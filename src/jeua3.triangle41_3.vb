' Handles the release of the draggable piece triangle41_3 and tries to dock it against a piece
' already placed in Panel1, which the code recognises by Enabled = False. It tries three docks in
' a fixed order: to the right of an anchor, then to its left, then above it. Each dock tests
' colour codes through couleur_triangle and reads edge numbers through chiffrage, with names
' passed in the shared fields couleur1 and chiffre. A successful dock checks the neighbouring
' edges and rejects an occupied spot, then opens a calculseul form with up to three operations and
' increments compteurtriangle. A bad colour, an occupied spot or no dock at all puts the piece
' back on triangle41_2's coordinates.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs when any mouse button is released over triangle41_3, after the piece has been dragged.
    ''' The piece's final position decides whether it docks. Each exit path either leaves it docked
    ''' and disabled or moves it back onto triangle41_2's coordinates. Results pass through
    ''' class-level fields, not a return value, so the order of the three attempts below matters.
    ''' The second attempt runs only if the first set no flag, and the third only if neither of the
    ''' first two did.
    ''' </summary>
    Private Sub triangle41_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle41_3.MouseUpEvent

        ' There is one form variable per docking attempt. Because the later attempts run only when
        ' the earlier flags are still 0, at most one calculseul form opens on each release.
        Dim frmcalculseul As calculseul
        Dim frmcalculseul2 As calculseul
        Dim frmcalculseul3 As calculseul
        ' The right button swaps this piece for triangle41_4, and BringToFront draws it above
        ' overlapping controls in the panel. The checks below do not run.
        If e.button = 2 Then
            triangle41_3.Visible = False
            triangle41_4.Visible = True

            triangle41_4.BringToFront()
            Exit Sub
        End If


        ' Only a left release clears the drag flag. Any other button except the right one skips
        ' this line but still runs all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are cleared on every release, so matches from an earlier drop cannot open
        ' a form or bump the counter now. The digit in each name tells the attempt: 1 is docking
        ' to the right of an anchor, 2 to its left, 3 above it. The letters g, d and h record the
        ' main dock, the side neighbour and the neighbour below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own fixed values. Each row of the form pairs one of them with a
        ' value read from a neighbour. For example, with operation = 1 and a matched chiffre2d of
        ' 4, the first row reads 4 + 1.
        chiffre1g = 1 ' Pose l'addition en posant le chiffre au dessus de la case
        chiffre1d = 1
        chiffre1b = 5

        ' First attempt. It builds the names triangle1_2 to triangle61_6 with even suffixes only
        ' (2, 4, 6), 183 names in all. For each name it walks every control in Panel1 to find it.
        ' Only disabled controls whose Top is above socle1.Top minus one piece height count as
        ' anchors.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each CTRL In Panel1.Controls
                    If CTRL.Name = triangle Then
                        If CTRL.Enabled = False And CTRL.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", and the
                            ' length 12 simply takes the rest of the name. So triangle12_4 gives
                            ' couleur1 = "coul12_4d". couleur_triangle is called with no arguments
                            ' and couleur is tested right after, so couleur1 must be set before
                            ' the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is a ±10 pixel window around the spot 30 pixels right of the
                            ' anchor. Example: anchor at Left 100, Top 200 and piece released at
                            ' Left 135, Top 205. Then 135 - 130 = 5 and 205 - 200 = 5, both in
                            ' range, so the piece snaps to Left 130, Top 200.
                            If triangle41_3.Top - CTRL.Top <= 10 And triangle41_3.Top - CTRL.Top >= -10 And triangle41_3.Left - (CTRL.Left + 30) <= 10 And triangle41_3.Left - (CTRL.Left + 30) >= -10 Then
                                ' Only colour codes 1 and 4 allow a dock on this side. Any other
                                ' code sends the piece back and leaves the handler before any form
                                ' or count.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre gets the same edge name as couleur1, because
                                    ' chiffrage works from chiffre and its result is read back
                                    ' from chiffred on the next line.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()
                                    chiffre2d = chiffred ' Pose l'addition en posant le chiffre au dessus de la case

                                    ' Snapping to exact coordinates lets the neighbour checks
                                    ' below use exact equality instead of a tolerance. Disabling
                                    ' the piece marks it as placed, which is the same Enabled =
                                    ' False test this handler uses to pick anchors.
                                    triangle41_3.Top = CTRL.Top
                                    triangle41_3.Left = CTRL.Left + 30
                                    triangle41_3.Enabled = False
                                    trg1 = 1

                                Else
                                    ' Rejected dock: the piece returns to triangle41_2's position.
                                    ' Exiting here also skips the counter update at the end of the
                                    ' handler.
                                    triangle41_3.Top = triangle41_2.Top
                                    triangle41_3.Left = triangle41_2.Left

                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next CTRL

            Next b

        Next a

        ' Tique le bon nombre ( cote droit)
        '********************************************************************************************************************************************************************

        If trg1 = 1 Then
            ' Runs only after a right-of dock. It looks for a second placed piece on the same row,
            ' 30 pixels further right than the new position, and tests that piece's g edge.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each CTRL2 In Panel1.Controls
                        If CTRL2.Name = triangle2 Then
                            If CTRL2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' This match is exact, with no tolerance. With the piece snapped
                                ' to Left 130, Top 200, only a control at Left 160, Top 200
                                ' qualifies.
                                If triangle41_3.Left + 30 = CTRL2.Left And triangle41_3.Top = CTRL2.Top Then
                                    ' Colour codes 1 to 4 are all accepted here. Any other code
                                    ' undoes the dock, re-enables the piece and exits, so no form
                                    ' appears even though trg1 is already 1.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()
                                        chiffre3g = chiffreg ' Pose l'addition en posant le chiffre au dessus de la case
                                        trd1 = 1

                                    Else
                                        triangle41_3.Top = triangle41_2.Top
                                        triangle41_3.Left = triangle41_2.Left

                                        triangle41_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next CTRL2

                Next d

            Next c
        End If

        ' Tique le bon nombre ( cote bas)
        '********************************************************************************************************************************************************************

        If trg1 = 1 Then

            ' Same check for a placed piece directly below, in the same column and 53 pixels
            ' lower. It tests that piece's h edge and accepts only codes 2 and 4.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each CTRL3 In Panel1.Controls
                        If CTRL3.Name = triangle3 Then
                            If CTRL3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' Example: with the piece at Left 130, Top 200, only a control at
                                ' Left 130, Top 253 matches.
                                If triangle41_3.Top + 53 = CTRL3.Top And triangle41_3.Left = CTRL3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh ' Pose l'addition en posant le chiffre au dessus de la case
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
                    Next CTRL3

                Next g

            Next f

        End If


        ' Occupancy test, run even when no dock happened. It scans the odd-suffixed names (1, 3,
        ' 5) for a disabled control at exactly the piece's current position. The name check leaves
        ' out triangle41_3 itself: it has an odd suffix and the dock disabled it, so it would
        ' always match its own coordinates.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each CTRL4 In Panel1.Controls
                    If CTRL4.Name = triangle4 Then
                        If CTRL4.Enabled = False Then
                            If triangle41_3.Top = CTRL4.Top And triangle41_3.Left = CTRL4.Left And CTRL4.Name <> "triangle41_3" Then
                                ' An overlap undoes the placement before any form is built. trg1
                                ' stays 1, but the exit means neither the form nor the counter
                                ' update is reached.
                                triangle41_3.Enabled = True
                                triangle41_3.Top = triangle41_2.Top
                                triangle41_3.Left = triangle41_2.Left
                                triangle41_3.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next CTRL4
            Next i
        Next h


        ' Builds the form for a right-of dock. operation picks the sign: 1 is "+", 2 is "-", 3 is
        ' "x" and 4 is ":". Any other value leaves the first row's operands and sign as the form
        ' sets them.
        If trg1 = 1 Then
            frmcalculseul = New calculseul
            frmcalculseul.Show()
            If operation = 1 Then
                frmcalculseul.chiffre1.Text = chiffre2d
                frmcalculseul.chiffre2.Text = chiffre1g
                frmcalculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value is shown first, so the expected answer is not
                ' negative. On a tie the else branch runs and shows the same two numbers.
                If chiffre2d > chiffre1g Then
                    frmcalculseul.chiffre1.Text = chiffre2d
                    frmcalculseul.chiffre2.Text = chiffre1g
                Else
                    frmcalculseul.chiffre1.Text = chiffre1g
                    frmcalculseul.chiffre2.Text = chiffre2d
                End If
                frmcalculseul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd() lies in [0, 1), so 2 * Rnd() + 1
                ' lies in [1, 3) and Int gives 1 or 2. That makes the order of the two factors a
                ' coin toss.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    frmcalculseul.chiffre1.Text = chiffre2d
                    frmcalculseul.chiffre2.Text = chiffre1g
                Else
                    frmcalculseul.chiffre1.Text = chiffre1g
                    frmcalculseul.chiffre2.Text = chiffre2d
                End If
                frmcalculseul.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division also puts the larger value first. For example, values 5 and 1 always
                ' show as 5 : 1, whichever side each came from.
                If chiffre2d > chiffre1g Then
                    frmcalculseul.chiffre1.Text = chiffre2d
                    frmcalculseul.chiffre2.Text = chiffre1g
                Else
                    frmcalculseul.chiffre1.Text = chiffre1g
                    frmcalculseul.chiffre2.Text = chiffre2d
                End If
                frmcalculseul.signe1.Text = ":"
            End If
            ' The second row is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's chiffre3g with the piece's chiffre1d and uses the same ordering rules as
            ' the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    frmcalculseul.chiffre3.Text = chiffre3g
                    frmcalculseul.chiffre4.Text = chiffre1d
                    frmcalculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        frmcalculseul.chiffre3.Text = chiffre3g
                        frmcalculseul.chiffre4.Text = chiffre1d
                    Else
                        frmcalculseul.chiffre3.Text = chiffre1d
                        frmcalculseul.chiffre4.Text = chiffre3g
                    End If
                    frmcalculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        frmcalculseul.chiffre3.Text = chiffre3g
                        frmcalculseul.chiffre4.Text = chiffre1d
                    Else
                        frmcalculseul.chiffre3.Text = chiffre1d
                        frmcalculseul.chiffre4.Text = chiffre3g
                    End If
                    frmcalculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        frmcalculseul.chiffre3.Text = chiffre3g
                        frmcalculseul.chiffre4.Text = chiffre1d
                    Else
                        frmcalculseul.chiffre3.Text = chiffre1d
                        frmcalculseul.chiffre4.Text = chiffre3g
                    End If
                    frmcalculseul.signe2.Text = ":"
                End If
            End If
            ' The third row is filled only for a matched piece below. It pairs chiffre4h with the
            ' piece's chiffre1b, so with operation = 1 and chiffre4h = 2 it reads 2 + 5.
            If trh1 = 1 Then
                If operation = 1 Then
                    frmcalculseul.chiffre5.Text = chiffre4h
                    frmcalculseul.chiffre6.Text = chiffre1b
                    frmcalculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        frmcalculseul.chiffre5.Text = chiffre4h
                        frmcalculseul.chiffre6.Text = chiffre1b
                    Else
                        frmcalculseul.chiffre5.Text = chiffre1b
                        frmcalculseul.chiffre6.Text = chiffre4h
                    End If
                    frmcalculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        frmcalculseul.chiffre5.Text = chiffre4h
                        frmcalculseul.chiffre6.Text = chiffre1b
                    Else
                        frmcalculseul.chiffre5.Text = chiffre1b
                        frmcalculseul.chiffre6.Text = chiffre4h
                    End If
                    frmcalculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        frmcalculseul.chiffre5.Text = chiffre4h
                        frmcalculseul.chiffre6.Text = chiffre1b
                    Else
                        frmcalculseul.chiffre5.Text = chiffre1b
                        frmcalculseul.chiffre6.Text = chiffre4h
                    End If
                    frmcalculseul.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour shows "/" in both operands and its answer box, and the
            ' answer box is disabled so nothing can be entered there.
            If trd1 = 0 Then
                frmcalculseul.chiffre3.Text = "/"
                frmcalculseul.chiffre4.Text = "/"
                frmcalculseul.resultat2.Text = "/"
                frmcalculseul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                frmcalculseul.chiffre5.Text = "/"
                frmcalculseul.chiffre6.Text = "/"
                frmcalculseul.resultat3.Text = "/"
                frmcalculseul.resultat3.Enabled = False
            End If

            ' When only the first row is in use there is nothing to add up, so the total box is
            ' blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                frmcalculseul.total.Text = "/"
                frmcalculseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand in a used row gets a prefix label. With
            ' nombrechiffre = 3 the labels read "3 x". Labels of unused rows are left unchanged.
            If chiffremultiple = 1 Then
                frmcalculseul.m1.Text = nombrechiffre & " x"
                frmcalculseul.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    frmcalculseul.m3.Text = nombrechiffre & " x"
                    frmcalculseul.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    frmcalculseul.m5.Text = nombrechiffre & " x"
                    frmcalculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        '///////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////

        If trg1 = 0 Then
            ' Second attempt, run only when no right-of dock happened. The target is 30 pixels
            ' left of an anchor, and the anchor's g edge is tested against all four codes.
            ' Example: anchor at Left 100 and piece at Left 65 gives 65 - 70 = -5, which is in
            ' range, so the piece snaps to Left 70.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each CTRL In Panel1.Controls
                        If CTRL.Name = triangle Then
                            If CTRL.Enabled = False And CTRL.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle41_3.Top - CTRL.Top <= 10 And triangle41_3.Top - CTRL.Top >= -10 And triangle41_3.Left - (CTRL.Left - 30) <= 10 And triangle41_3.Left - (CTRL.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()
                                        chiffre2g = chiffreg ' Pose l'addition en posant le chiffre au dessus de la case

                                        triangle41_3.Top = CTRL.Top
                                        triangle41_3.Left = CTRL.Left - 30
                                        triangle41_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and this handler
                                        ' never clears it.
                                        gauche = 1

                                    Else
                                        ' Unlike the neighbour rejections below, this path does
                                        ' not set Enabled back to True before exiting.
                                        triangle41_3.Top = triangle41_2.Top
                                        triangle41_3.Left = triangle41_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next CTRL

                Next b

            Next a


            '****************************************************************************************


            If trg2 = 1 Then
                ' After a left-of dock, this looks for a placed piece 30 pixels further left on
                ' the same row. It tests that piece's d edge, accepting codes 1 and 4, and a match
                ' fills chiffre3d.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each CTRL2 In Panel1.Controls
                            If CTRL2.Name = triangle2 Then
                                If CTRL2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle41_3.Left - 30 = CTRL2.Left And triangle41_3.Top = CTRL2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred ' Pose l'addition en posant le chiffre au dessus de la case
                                            trd2 = 1

                                        Else
                                            triangle41_3.Top = triangle41_2.Top
                                            triangle41_3.Left = triangle41_2.Left
                                            triangle41_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next CTRL2

                    Next d

                Next c

            End If


            '****************************************************************************************

            If trg2 = 1 Then
                ' Checks the piece below, exactly as in the first attempt, and writes to the same
                ' chiffre4h field used by that path.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each CTRL3 In Panel1.Controls
                            If CTRL3.Name = triangle3 Then
                                If CTRL3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle41_3.Top + 53 = CTRL3.Top And triangle41_3.Left = CTRL3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            chiffrage()
                                            chiffre4h = chiffreh ' Pose l'addition en posant le chiffre au dessus de la case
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

                        Next CTRL3

                    Next g

                Next f

            End If

            '****************************************************************************************

            For h = 1 To 61
                ' Same occupancy test as after the first attempt. Because it sits inside the trg1
                ' = 0 branch, it runs only when the first attempt did not dock.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each CTRL4 In Panel1.Controls
                        If CTRL4.Name = triangle4 Then
                            If CTRL4.Enabled = False Then

                                If triangle41_3.Top = CTRL4.Top And triangle41_3.Left = CTRL4.Left And CTRL4.Name <> "triangle41_3" Then
                                    triangle41_3.Enabled = True
                                    triangle41_3.Top = triangle41_2.Top
                                    triangle41_3.Left = triangle41_2.Left
                                    triangle41_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next CTRL4
                Next i
            Next h


            '****************************************************************************************

            If trg2 = 1 Then
                ' Form for a left-of dock. The first row pairs chiffre2g with chiffre1d, the
                ' second chiffre3d with chiffre1g, and the third chiffre4h with chiffre1b. The
                ' sign and order rules match the first form's.
                frmcalculseul2 = New calculseul
                frmcalculseul2.Show()

                If operation = 1 Then
                    frmcalculseul2.chiffre1.Text = chiffre2g
                    frmcalculseul2.chiffre2.Text = chiffre1d
                    frmcalculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        frmcalculseul2.chiffre1.Text = chiffre2g
                        frmcalculseul2.chiffre2.Text = chiffre1d
                    Else
                        frmcalculseul2.chiffre1.Text = chiffre1d
                        frmcalculseul2.chiffre2.Text = chiffre2g
                    End If
                    frmcalculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' This is the same coin toss as in the first form, drawn again for this row.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        frmcalculseul2.chiffre1.Text = chiffre2g
                        frmcalculseul2.chiffre2.Text = chiffre1d
                    Else
                        frmcalculseul2.chiffre1.Text = chiffre1d
                        frmcalculseul2.chiffre2.Text = chiffre2g
                    End If
                    frmcalculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        frmcalculseul2.chiffre1.Text = chiffre2g
                        frmcalculseul2.chiffre2.Text = chiffre1d
                    Else
                        frmcalculseul2.chiffre1.Text = chiffre1d
                        frmcalculseul2.chiffre2.Text = chiffre2g
                    End If
                    frmcalculseul2.signe1.Text = ":"
                End If
                ' The second row is filled only when the far-left neighbour matched in the check
                ' above.
                If trd2 = 1 Then
                    If operation = 1 Then
                        frmcalculseul2.chiffre3.Text = chiffre3d
                        frmcalculseul2.chiffre4.Text = chiffre1g
                        frmcalculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            frmcalculseul2.chiffre3.Text = chiffre3d
                            frmcalculseul2.chiffre4.Text = chiffre1g
                        Else
                            frmcalculseul2.chiffre3.Text = chiffre1g
                            frmcalculseul2.chiffre4.Text = chiffre3d
                        End If
                        frmcalculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frmcalculseul2.chiffre3.Text = chiffre3d
                            frmcalculseul2.chiffre4.Text = chiffre1g
                        Else
                            frmcalculseul2.chiffre3.Text = chiffre1g
                            frmcalculseul2.chiffre4.Text = chiffre3d
                        End If
                        frmcalculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            frmcalculseul2.chiffre3.Text = chiffre3d
                            frmcalculseul2.chiffre4.Text = chiffre1g
                        Else
                            frmcalculseul2.chiffre3.Text = chiffre1g
                            frmcalculseul2.chiffre4.Text = chiffre3d
                        End If
                        frmcalculseul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        frmcalculseul2.chiffre5.Text = chiffre4h
                        frmcalculseul2.chiffre6.Text = chiffre1b
                        frmcalculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            frmcalculseul2.chiffre5.Text = chiffre4h
                            frmcalculseul2.chiffre6.Text = chiffre1b
                        Else
                            frmcalculseul2.chiffre5.Text = chiffre1b
                            frmcalculseul2.chiffre6.Text = chiffre4h
                        End If
                        frmcalculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frmcalculseul2.chiffre5.Text = chiffre4h
                            frmcalculseul2.chiffre6.Text = chiffre1b
                        Else
                            frmcalculseul2.chiffre5.Text = chiffre1b
                            frmcalculseul2.chiffre6.Text = chiffre4h
                        End If
                        frmcalculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            frmcalculseul2.chiffre5.Text = chiffre4h
                            frmcalculseul2.chiffre6.Text = chiffre1b
                        Else
                            frmcalculseul2.chiffre5.Text = chiffre1b
                            frmcalculseul2.chiffre6.Text = chiffre4h
                        End If
                        frmcalculseul2.signe3.Text = ":"
                    End If
                End If
                ' Unused rows and their answer boxes get "/" and are disabled, as in the first
                ' form.
                If trd2 = 0 Then
                    frmcalculseul2.chiffre3.Text = "/"
                    frmcalculseul2.chiffre4.Text = "/"
                    frmcalculseul2.resultat2.Text = "/"
                    frmcalculseul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    frmcalculseul2.chiffre5.Text = "/"
                    frmcalculseul2.chiffre6.Text = "/"
                    frmcalculseul2.resultat3.Text = "/"
                    frmcalculseul2.resultat3.Enabled = False
                End If

                ' The total box is blanked only when both extra rows are unused.
                If trd2 = 0 And trh2 = 0 Then
                    frmcalculseul2.total.Text = "/"
                    frmcalculseul2.total.Enabled = False
                End If

                ' The prefix labels follow the same rule as in the first form.
                If chiffremultiple = 1 Then
                    frmcalculseul2.m1.Text = nombrechiffre & " x"
                    frmcalculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then

                        frmcalculseul2.m3.Text = nombrechiffre & " x"
                        frmcalculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        frmcalculseul2.m5.Text = nombrechiffre & " x"
                        frmcalculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        '================================================================================================================================================================
        If trg1 = 0 And trg2 = 0 Then

            ' Tique le bon nombre ( HAUT)
            '********************************************************************************************************************************************************************

            For a = 1 To 61
                ' Third attempt, run only when neither side dock happened. The target is 53 pixels
                ' above an anchor, and the anchor's h edge is tested, accepting codes 2 and 4.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each CTRL In Panel1.Controls
                        If CTRL.Name = triangle Then
                            If CTRL.Enabled = False And CTRL.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Top - CTRL.Top + 53 is the offset from the spot CTRL.Top - 53.
                                ' Example: anchor at Top 300, Left 100 and piece at Top 250, Left
                                ' 104 give offsets 3 and 4, both within ±10. The piece then snaps
                                ' to Top 247, Left 100.
                                If triangle41_3.Top - CTRL.Top + 53 <= 10 And triangle41_3.Top - CTRL.Top + 53 >= -10 And triangle41_3.Left - CTRL.Left <= 10 And triangle41_3.Left - CTRL.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()
                                        chiffre2h = chiffreh ' Pose l'addition en posant le chiffre au dessus de la case

                                        triangle41_3.Top = CTRL.Top - 53
                                        triangle41_3.Left = CTRL.Left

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
                    Next CTRL

                Next b

            Next a

            ' Tique le bon nombre ( cote droit)
            '********************************************************************************************************************************************************************
            If trg3 = 1 Then
                ' After an above dock, this looks for a placed piece 30 pixels to the left on the
                ' same row. It tests that piece's d edge with codes 1 and 4, and a match fills
                ' chiffre3d and sets trd3.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each CTRL2 In Panel1.Controls
                            If CTRL2.Name = triangle2 Then
                                If CTRL2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle41_3.Left - 30 = CTRL2.Left And triangle41_3.Top = CTRL2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred ' Pose l'addition en posant le chiffre au dessus de la case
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
                        Next CTRL2
                    Next d
                Next c
            End If

            ' Tique le bon nombre ( cote gauche)
            '********************************************************************************************************************************************************************

            If trg3 = 1 Then
                ' Also looks for a placed piece 30 pixels to the right, testing its g edge with
                ' any code from 1 to 4. A match also sets trd3 and fills chiffre3g.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each CTRL3 In Panel1.Controls
                            If CTRL3.Name = triangle3 Then
                                If CTRL3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle41_3.Left + 30 = CTRL3.Left And triangle41_3.Top = CTRL3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg ' Pose l'addition en posant le chiffre au dessus de la case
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

                        Next CTRL3

                    Next g

                Next f

            End If

            '*******************************************************************************************************

            For h = 1 To 61
                ' Occupancy test once more, reached only when neither earlier attempt docked.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each CTRL4 In Panel1.Controls
                        If CTRL4.Name = triangle4 Then
                            If CTRL4.Enabled = False Then

                                If triangle41_3.Top = CTRL4.Top And triangle41_3.Left = CTRL4.Left And CTRL4.Name <> "triangle41_3" Then
                                    triangle41_3.Enabled = True
                                    triangle41_3.Top = triangle41_2.Top
                                    triangle41_3.Left = triangle41_2.Left

                                    triangle41_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next CTRL4
                Next i
            Next h

            '***************************************************

            If trg3 = 1 Then
                ' Form for an above dock. The first row pairs chiffre2h with chiffre1b, and the
                ' second row shows chiffre3d with chiffre1g.
                frmcalculseul3 = New calculseul
                frmcalculseul3.Show()
                If operation = 1 Then
                    frmcalculseul3.chiffre1.Text = chiffre2h
                    frmcalculseul3.chiffre2.Text = chiffre1b
                    frmcalculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        frmcalculseul3.chiffre1.Text = chiffre2h
                        frmcalculseul3.chiffre2.Text = chiffre1b
                    Else
                        frmcalculseul3.chiffre1.Text = chiffre1b
                        frmcalculseul3.chiffre2.Text = chiffre2h
                    End If
                    frmcalculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        frmcalculseul3.chiffre1.Text = chiffre2h
                        frmcalculseul3.chiffre2.Text = chiffre1b
                    Else
                        frmcalculseul3.chiffre1.Text = chiffre1b
                        frmcalculseul3.chiffre2.Text = chiffre2h
                    End If
                    frmcalculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        frmcalculseul3.chiffre1.Text = chiffre2h
                        frmcalculseul3.chiffre2.Text = chiffre1b
                    Else
                        frmcalculseul3.chiffre1.Text = chiffre1b
                        frmcalculseul3.chiffre2.Text = chiffre2h
                    End If
                    frmcalculseul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        frmcalculseul3.chiffre3.Text = chiffre3d
                        frmcalculseul3.chiffre4.Text = chiffre1g
                        frmcalculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            frmcalculseul3.chiffre3.Text = chiffre3d
                            frmcalculseul3.chiffre4.Text = chiffre1g
                        Else
                            frmcalculseul3.chiffre3.Text = chiffre1g
                            frmcalculseul3.chiffre4.Text = chiffre3d
                        End If
                        frmcalculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frmcalculseul3.chiffre3.Text = chiffre3d
                            frmcalculseul3.chiffre4.Text = chiffre1g
                        Else
                            frmcalculseul3.chiffre3.Text = chiffre1g
                            frmcalculseul3.chiffre4.Text = chiffre3d
                        End If
                        frmcalculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            frmcalculseul3.chiffre3.Text = chiffre3d
                            frmcalculseul3.chiffre4.Text = chiffre1g
                        Else
                            frmcalculseul3.chiffre3.Text = chiffre1g
                            frmcalculseul3.chiffre4.Text = chiffre3d
                        End If
                        frmcalculseul3.signe2.Text = ":"
                    End If
                End If

                ' The third row is filled only while trh3 is 1. Otherwise the block further down
                ' blanks it with "/".
                If trh3 = 1 Then
                    If operation = 1 Then
                        frmcalculseul3.chiffre5.Text = chiffre4h
                        frmcalculseul3.chiffre6.Text = chiffre1b
                        frmcalculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            frmcalculseul3.chiffre5.Text = chiffre4h
                            frmcalculseul3.chiffre6.Text = chiffre1b
                        Else
                            frmcalculseul3.chiffre5.Text = chiffre1b
                            frmcalculseul3.chiffre6.Text = chiffre4h
                        End If
                        frmcalculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frmcalculseul3.chiffre5.Text = chiffre4h
                            frmcalculseul3.chiffre6.Text = chiffre1b
                        Else
                            frmcalculseul3.chiffre5.Text = chiffre1b
                            frmcalculseul3.chiffre6.Text = chiffre4h
                        End If
                        frmcalculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            frmcalculseul3.chiffre5.Text = chiffre4h
                            frmcalculseul3.chiffre6.Text = chiffre1b
                        Else
                            frmcalculseul3.chiffre5.Text = chiffre1b
                            frmcalculseul3.chiffre6.Text = chiffre4h
                        End If
                        frmcalculseul3.signe3.Text = ":"
                    End If
                End If
                ' The blanking and total rules are the same as in the other two forms.
                If trd3 = 0 Then
                    frmcalculseul3.chiffre3.Text = "/"
                    frmcalculseul3.chiffre4.Text = "/"
                    frmcalculseul3.resultat2.Text = "/"
                    frmcalculseul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    frmcalculseul3.chiffre5.Text = "/"
                    frmcalculseul3.chiffre6.Text = "/"
                    frmcalculseul3.resultat3.Text = "/"
                    frmcalculseul3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    frmcalculseul3.total.Text = "/"
                    frmcalculseul3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    frmcalculseul3.m1.Text = nombrechiffre & " x"
                    frmcalculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then

                        frmcalculseul3.m3.Text = nombrechiffre & " x"
                        frmcalculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        frmcalculseul3.m5.Text = nombrechiffre & " x"
                        frmcalculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' A dock in any attempt adds one to compteurtriangle and shows the new value in compteur.
        ' Rejected colours and occupied spots exit earlier and never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No attempt docked, for example after a release far from any anchor. The piece goes back
        ' to triangle41_2's coordinates, and this handler has not disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle41_3.Top = triangle41_2.Top
            triangle41_3.Left = triangle41_2.Left
        End If
    End Sub
End Class
