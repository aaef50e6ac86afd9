' Handles the release of the triangle25_3 piece on Panel1. It tries to snap the piece against a
' piece already fixed on the board, checks that the touching edges carry compatible colour codes,
' and then opens a calculseul form with one arithmetic row for each matched edge. Three placements
' are tried in order: to the right of a fixed piece, to its left, then above it. Each later
' placement runs only if the earlier ones found nothing. Colour codes and edge values pass through
' the shared routines couleur_triangle and chiffrage, which are fed through couleur1 and chiffre
' and answer in couleur and chiffreg, chiffred or chiffreh, so each call must set the string
' first. A rejected drop puts the piece back at triangle25_2's position, and an accepted one
' increments compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle25_3. Button value 2 is handled first. Value 1 and
    ''' any other value fall through into the same placement logic, and only value 1 also clears
    ''' _mouseDown.
    ''' </summary>
    Private Sub triangle25_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle25_3.MouseUpEvent

        ' Button 2 swaps this piece for triangle25_4 and brings that one to the front. The placement
        ' checks below do not run for triangle25_3.
        If e.button = 2 Then

            triangle25_3.Visible = False

            triangle25_4.Visible = True
            triangle25_4.BringToFront()
            ' Leaving here keeps the flags, the counter and the piece's position untouched for
            ' this release.
            Exit Sub

        End If
        If e.button = 1 Then

            ' _mouseDown is cleared only for the left button. Releases with other buttons still
            ' run the placement checks below with its value unchanged.
            _mouseDown = False

        End If
        ' These flags record which placement succeeded (trg1, trg2, trg3) and which extra edges
        ' matched for it (trd and trh with the same number). They are fields, so they must be
        ' cleared here, or a previous drop would steer this one's decisions and the counter at the
        ' end.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0

        trd3 = 0
        trh3 = 0

        ' These are the values of this piece's own three edges. Each matched neighbour edge is
        ' paired with the opposite one of these in a calculation row; for example, an anchor's
        ' right-edge value chiffre2d is paired with chiffre1g, which is 9.
        chiffre1g = 9
        chiffre1d = 9
        chiffre1b = 4

        ' Builds every name triangleA_B with A from 1 to 61 and B in 2, 4, 6, then walks all of
        ' Panel1's controls to find the one with that name. A name with no matching control simply
        ' produces no match.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only fixed pieces (Enabled False) count as anchors, and only those whose
                        ' Top is above socle1.Top minus one triangle1_1 height. With socle1.Top
                        ' 500 and a height of 53, an anchor needs a Top below 447.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 becomes coul12_4d. The length of 12 only needs to cover
                            ' the longest suffix.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle leaves its answer in couleur, which the colour test
                            ' below reads.
                            couleur_triangle()
                            ' Accepts a drop whose Top is within 10 pixels of the anchor's Top and
                            ' whose Left is within 10 pixels of the anchor's Left plus 30. For an
                            ' anchor at Left 200 and Top 100, a drop at Left 236, Top 95 passes (6
                            ' and -5), but Left 241 fails (11).
                            If triangle25_3.Top - ctrl.Top <= 10 And triangle25_3.Top - ctrl.Top >= -10 And triangle25_3.Left - (ctrl.Left + 30) <= 10 And triangle25_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour code 1 or 4 on the anchor's d edge lets this piece sit
                                ' there. Any other code rejects the whole drop at once, even if a
                                ' later anchor in the scan would have fitted.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage is given the same edge name and leaves the value
                                    ' in chiffred, which becomes the first operand source of row
                                    ' 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to exactly the anchor's Left plus 30 and the same
                                    ' Top is what lets the neighbour checks below use exact
                                    ' equality instead of a tolerance.
                                    triangle25_3.Top = ctrl.Top
                                    triangle25_3.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as fixed, the same state the
                                    ' scans in this handler treat as a placed piece. That is why
                                    ' the overlap scan below has to exclude triangle25_3 by name.
                                    triangle25_3.Enabled = False

                                    ' trg1 gates the two neighbour searches, the calculation form
                                    ' for this branch, and it also stops the other two placement
                                    ' attempts from running.
                                    trg1 = 1

                                Else
                                    ' On a colour mismatch the piece jumps back to triangle25_2's
                                    ' position, and leaving here skips the counter and the form.
                                    triangle25_3.Top = triangle25_2.Top
                                    triangle25_3.Left = triangle25_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If

                    End If
                Next
            Next
        Next

        ' The right-side snap succeeded, so this looks for a second fixed piece directly to the
        ' right, at exactly Left plus 30 and the same Top, whose g edge would touch this piece.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor search, neighbours are not limited by the height
                            ' test against socle1. Any fixed piece at the exact spot counts.
                            If ctrl2.Enabled = False Then
                                ' The g suffix asks couleur_triangle for the colour of the
                                ' neighbour's left edge, the one facing this piece.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle25_3.Left + 30 = ctrl2.Left And triangle25_3.Top = ctrl2.Top Then
                                    ' Codes 2 or 4 are compatible on a g edge.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g together with trd1 fills calculation row 2.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle25_3.Top = triangle25_2.Top
                                        triangle25_3.Left = triangle25_2.Left
                                        ' A mismatch undoes the snap by moving the piece back and
                                        ' re-enabling it, so it is no longer treated as fixed. It
                                        ' then exits before the counter or the form are touched.
                                        triangle25_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' Looks for a fixed piece exactly 53 pixels lower at the same Left whose h edge would
        ' touch this piece. The same 53-pixel step is used by the above-placement attempt further
        ' down.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle25_3.Top + 53 = ctrl3.Top And triangle25_3.Left = ctrl3.Left Then
                                    ' Codes 3 or 4 are compatible on an h edge. The value is
                                    ' stored in chiffre4h for row 3.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle25_3.Top = triangle25_2.Top
                                        triangle25_3.Left = triangle25_2.Left
                                        triangle25_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' This overlap scan runs over odd-numbered names (suffix 1, 3, 5). A fixed piece at the
        ' exact same Top and Left means the spot is already taken, so the drop is undone.
        ' triangle25_3 has an odd suffix and is now disabled, which is why it is excluded by name.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle25_3.Top = ctrl4.Top And triangle25_3.Left = ctrl4.Left And ctrl4.Name <> "triangle25_3" Then
                                triangle25_3.Enabled = True
                                triangle25_3.Top = triangle25_2.Top
                                triangle25_3.Left = triangle25_2.Left
                                triangle25_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Runs after the overlap scan, so a drop rejected there never opens a calculation form.
        ' Each accepted drop creates and shows its own new calculseul instance.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()

            ' Timer2 is started and valide is set to "1" on every accepted drop, the same as in
            ' the other two branches.
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation selects the sign. Value 1 is addition in fixed order. Values 2 and 4 are
            ' subtraction and division with the larger value first. Value 3 is multiplication in
            ' random order. Any other value leaves row 1's operands and sign unset.
            If operation = 1 Then
                ' Row 1 pairs the anchor's d value with this piece's g value, the two edges that
                ' now touch.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger value is shown first. With chiffre2d 3 and chiffre1g 9, the row reads
                ' 9 - 3. Equal values take the Else path, which shows the same numbers either way.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies in
                ' [1, 3). Int turns that into 1 or 2 with about equal odds, which picks the order
                ' of the two operands.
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
                ' As with subtraction, the larger value is placed first as the dividend.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's g value chiffre3g with this piece's own d value
            ' chiffre1d, using the same operation rules as row 1.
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
            ' Row 3 pairs the lower neighbour's h value chiffre4h with this piece's bottom value
            ' chiffre1b.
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
            ' Rows with no matched edge show slashes and have their result box disabled, so only
            ' the filled rows can be answered.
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
            ' total is disabled only when both extra rows are empty, that is, for a single-row
            ' calculation.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand label gets nombrechiffre followed by
            ' " x". m1 and m2 belong to row 1, which is always filled once this block is reached.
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

        ' This is the second attempt, run only when the right-side snap found nothing. It places
        ' this piece to the left of a fixed piece, at the anchor's Left minus 30, and matches the
        ' anchor's g edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The g suffix asks for the colour of the anchor's left edge, the
                                ' one this piece would touch from the left.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Uses the same 10-pixel window as the first attempt, but centred
                                ' on the anchor's Left minus 30. An anchor at Left 200 and Top 100
                                ' accepts drops with Left 160 to 180 and Top 90 to 110.
                                If triangle25_3.Top - ctrl.Top <= 10 And triangle25_3.Top - ctrl.Top >= -10 And triangle25_3.Left - (ctrl.Left - 30) <= 10 And triangle25_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Codes 2 or 4 accept the placement. Any other code sends the
                                    ' piece back and ends the handler.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle25_3.Top = ctrl.Top
                                        ' The exact snap makes the neighbour tests below line up
                                        ' to the pixel.
                                        triangle25_3.Left = ctrl.Left - 30
                                        triangle25_3.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only in this branch and is not cleared
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle25_3.Top = triangle25_2.Top
                                        triangle25_3.Left = triangle25_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Looks for a fixed piece exactly 30 pixels further left whose d edge would touch this
            ' piece's left side. Its value becomes row 2, paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle25_3.Left - 30 = ctrl2.Left And triangle25_3.Top = ctrl2.Top Then
                                        ' Codes 1 or 4 are compatible on a d edge. A mismatch
                                        ' re-enables the piece and returns it, which undoes the
                                        ' snap made just above.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle25_3.Top = triangle25_2.Top
                                            triangle25_3.Left = triangle25_2.Left
                                            triangle25_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The lower-neighbour test is the same as in the first attempt and fills chiffre4h and
            ' trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle25_3.Top + 53 = ctrl3.Top And triangle25_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle25_3.Top = triangle25_2.Top
                                            triangle25_3.Left = triangle25_2.Left
                                            triangle25_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap scan as before, now checked against the left-hand position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle25_3.Top = ctrl4.Top And triangle25_3.Left = ctrl4.Left And ctrl4.Name <> "triangle25_3" Then
                                    triangle25_3.Enabled = True
                                    triangle25_3.Top = triangle25_2.Top
                                    triangle25_3.Left = triangle25_2.Left
                                    triangle25_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Only reached when the left-side snap succeeded and no conflict caused an exit. It
            ' builds a fresh form exactly like the first branch, but with mirrored operands.
            If trg2 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()

                Timer2.Enabled = True
                valide.Text = "1"

                ' Row 1 pairs the anchor's g value chiffre2g with this piece's d value chiffre1d,
                ' the mirror image of the first attempt.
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
                ' Row 2 pairs the left neighbour's d value chiffre3d with this piece's g value
                ' chiffre1g.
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
                ' Row 3 is built the same way as in the first attempt, from chiffre4h and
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
                ' Unused rows are blanked with slashes and their answers disabled, as in the first
                ' branch.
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
                ' The multiplier labels follow the same rule as before: row 1 always, and rows 2
                ' and 3 only when their edge matched.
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

        ' This is the last attempt, run only when both side placements failed. It sits this piece
        ' directly above a fixed piece, 53 pixels higher at the same Left, and matches the
        ' anchor's h edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The anchor filter is the same as in the side attempts: fixed pieces
                            ' above the socle1 limit only.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The expression Top - ctrl.Top + 53 is the distance from the
                                ' target Top, which is ctrl.Top - 53. With an anchor at Top 300,
                                ' any drop Top from 237 to 257, at a Left within 10 pixels of the
                                ' anchor's, passes.
                                If triangle25_3.Top - ctrl.Top + 53 <= 10 And triangle25_3.Top - ctrl.Top + 53 >= -10 And triangle25_3.Left - ctrl.Left <= 10 And triangle25_3.Left - ctrl.Left >= -10 Then
                                    ' Codes 3 or 4 are compatible on the anchor's h edge.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        ' Snapping 53 pixels above the anchor puts the piece at
                                        ' the exact offset that the side-neighbour tests below
                                        ' compare against.
                                        triangle25_3.Top = ctrl.Top - 53
                                        triangle25_3.Left = ctrl.Left
                                        triangle25_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle25_3.Top = triangle25_2.Top
                                        triangle25_3.Left = triangle25_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Both side neighbours are checked for the above placement: the left one at Left minus
            ' 30 via its d edge, and the right one at Left plus 30 via its g edge. Either match
            ' sets trd3, and a match on both leaves both chiffre3d and chiffre3g filled.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle25_3.Left - 30 = ctrl2.Left And triangle25_3.Top = ctrl2.Top Then
                                        ' A left neighbour whose d edge has a code other than 1 or
                                        ' 4 undoes the whole placement.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle25_3.Top = triangle25_2.Top
                                            triangle25_3.Left = triangle25_2.Left
                                            triangle25_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A mismatch on the right neighbour undoes the snap even when the left neighbour
            ' already matched.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle25_3.Left + 30 = ctrl3.Left And triangle25_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle25_3.Top = triangle25_2.Top
                                            triangle25_3.Left = triangle25_2.Left
                                            triangle25_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap scan again, this time against the position above the anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle25_3.Top = ctrl4.Top And triangle25_3.Left = ctrl4.Left And ctrl4.Name <> "triangle25_3" Then
                                    triangle25_3.Enabled = True
                                    triangle25_3.Top = triangle25_2.Top
                                    triangle25_3.Left = triangle25_2.Left
                                    triangle25_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the lower anchor's h value chiffre2h with this piece's bottom value
            ' chiffre1b.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()

                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre2h 7 and chiffre1b 4, subtraction and division both show 7
                    ' first.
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
                ' Row 2 is built from chiffre3d and chiffre1g whenever trd3 is set.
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
                ' No check in this handler sets trh3 to 1, so for an above placement this row is
                ' skipped and row 3 is always shown as slashes.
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
                ' Because trh3 stays 0 here, total is disabled exactly when neither side neighbour
                ' matched.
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


        ' Counts a placed piece once, whichever attempt succeeded, and shows the running total in
        ' compteur. Rejected drops have already left through Exit Sub, so they never reach this
        ' point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


        ' A drop that matched no anchor at all, and took no Exit Sub, is also sent back to
        ' triangle25_2's position. That way a piece released without a match never stays where it
        ' was dropped.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle25_3.Top = triangle25_2.Top
            triangle25_3.Left = triangle25_2.Left
        End If


    End Sub


End Class
