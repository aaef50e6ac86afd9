' Snaps a dragged triangle piece onto the board when its mouse button is released, checks that the
' edges it touches carry matching colour codes, and opens a calculseul window built from the edge
' numbers. The handler tries three anchor positions in order: 30 pixels right of a placed piece,
' 30 pixels left of one, then 53 pixels above one, each within a 10-pixel tolerance and each tried
' only when the earlier ones found nothing. After an anchor it looks for exact-position neighbours
' beside and below. Colour codes come from couleur_triangle through the shared fields couleur1 and
' couleur, and edge numbers come from chiffrage through chiffre and chiffred, chiffreg or
' chiffreh, so each input field must be set just before its call. A rejected drop returns the
' piece to triangle24_2's position without opening a window, while an accepted one increments
' compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every branch that rejects the drop moves triangle24_1 onto triangle24_2's Top and Left and
    ''' returns at once. Any window is opened only after all neighbour and overlap checks of the
    ''' chosen path have passed. The flags trg, trd and trh (suffix 1, 2 or 3 for the path) record,
    ''' in order, that an anchor matched, that a side neighbour matched, and that a neighbour below
    ''' matched.
    ''' </summary>
    Private Sub triangle24_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle24_1.MouseUpEvent
        ' One window variable per anchor path. The three paths exclude each other through the trg
        ' flags, so a single release creates at most one calculseul form, and none of these
        ' references outlives the handler.
        Dim calcul1, calcul2, calcul3 As calculseul

        'retourne un position
        If e.button = 2 Then
            ' The right button swaps to triangle24_2, whose position is also where every rejected
            ' drop sends triangle24_1 back. The snap checks below do not run after the swap.
            triangle24_1.Visible = False
            triangle24_2.Visible = True
            triangle24_2.BringToFront()
            ' Returning here also skips the flag reset below, so trg1 to trh3 keep whatever the
            ' previous release left in them.
            Exit Sub
        End If
        If e.button = 1 Then
            ' Releasing the left button ends the drag. The snap logic below runs for any button but
            ' the right one.
            _mouseDown = False
        End If

        ' These nine flags are not declared in this method, so they persist between releases; each
        ' must be zeroed here, or a 1 from an earlier drop would steer control into the wrong path
        ' or add a stale row to the window.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The piece's own edge numbers are fixed here on each release. chiffre1g is paired with a
        ' piece on the left, chiffre1d with a piece on the right, and chiffre1b with a piece 53
        ' pixels below.
        chiffre1g = 4
        chiffre1d = 9
        chiffre1b = 6

        ' First anchor search. Names triangle1_2 to triangle61_6 are built with even suffixes
        ' only. For each name, every control in Panel1 is compared, so a name with no matching
        ' control is skipped silently, and only even-suffixed pieces can act as an anchor.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In (Panel1.Controls)
                    If ctrl.name = triangle Then
                        ' A candidate counts only if it is placed (disabled) and its Top lies more
                        ' than one triangle1_1 height above socle1's Top. For example, with
                        ' socle1.Top 500 and a height of 50, a piece at Top 449 qualifies and one
                        ' at 450 does not.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle24_2 gives couleur1 = "coul24_2d". Across this handler, the
                            ' letter d is used when the other piece lies left of triangle24_1, g
                            ' when it lies right, and h when it lies below.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested after this call, so couleur1 must be assigned
                            ' first; reordering these lines would test the previous candidate's
                            ' colour.
                            couleur_triangle()
                            ' Tolerance test against the spot 30 pixels right of the candidate.
                            ' For a candidate at Top 100, Left 200 the target is (100, 230); a
                            ' drop at (107, 222) gives differences 7 and -8, both within ±10, so
                            ' it is accepted.
                            If triangle24_1.Top - ctrl.Top <= 10 And triangle24_1.Top - ctrl.Top >= -10 And triangle24_1.Left - (ctrl.Left + 30) <= 10 And triangle24_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' On a d edge the accepted codes are 2 and 4. The g edges below
                                ' accept 3 or 4 and the h edges accept 1 or 4, so code 4 passes on
                                ' every side.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is handed the same key through chiffre; for a d
                                    ' key its number is read back from chiffred on the next line,
                                    ' so that read must follow the call directly.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved to the exact offset rather than left at
                                    ' the drop point, because the neighbour searches below compare
                                    ' positions with strict equality.
                                    triangle24_1.Top = ctrl.Top
                                    triangle24_1.Left = ctrl.Left + 30
                                    ' Disabled is what every scan in this handler treats as
                                    ' "placed", so from here on triangle24_1 counts as a board
                                    ' piece. The rejection branches further down re-enable it.
                                    triangle24_1.Enabled = False
                                    ' The loops do not stop after this match, so any further
                                    ' candidate still within tolerance of the snapped position is
                                    ' also examined, and a wrong colour on it can still reject the
                                    ' drop.
                                    trg1 = 1

                                Else
                                    ' A wrong colour within reach rejects the drop outright.
                                    ' Leaving here means no flag, counter or window is touched by
                                    ' this release.
                                    triangle24_1.Top = triangle24_2.Top
                                    triangle24_1.Left = triangle24_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next

        Next
        ' The side neighbour is searched only after an anchor is found, because the search is
        ' relative to the snapped position.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In (Panel1.Controls)
                        If ctrl2.name = triangle2 Then
                            ' Unlike the anchor search, neighbours need only be placed; the socle1
                            ' height limit does not apply to them.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact match, with no tolerance. A piece snapped at Left 230, Top
                                ' 100 looks for a neighbour at Left 260, Top 100.
                                If triangle24_1.Left + 30 = ctrl2.Left And triangle24_1.Top = ctrl2.Top Then
                                    ' This neighbour's g edge touches triangle24_1's right side;
                                    ' codes 3 and 4 are accepted.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg is read right after chiffrage, and chiffre3g is
                                        ' later paired with chiffre1d in the window's second row.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle24_1.Top = triangle24_2.Top
                                        triangle24_1.Left = triangle24_2.Left
                                        ' The piece was disabled when it snapped, so Enabled must
                                        ' be restored with the position. Otherwise later scans
                                        ' would treat it as a placed piece at triangle24_2's spot.
                                        triangle24_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '------------------------------------------------------------
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In (Panel1.Controls)
                        If ctrl3.name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' The neighbour below must sit exactly 53 pixels lower in the same
                                ' column. A piece snapped at Top 100, Left 230 looks for one at
                                ' Top 153, Left 230.
                                If triangle24_1.Top + 53 = ctrl3.Top And triangle24_1.Left = ctrl3.Left Then
                                    ' This neighbour's h edge touches triangle24_1's bottom; codes
                                    ' 1 and 4 are accepted.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is shared by all three paths and is paired
                                        ' with chiffre1b in the third row.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' Same rollback as the side check: position and Enabled
                                        ' are both restored before leaving.
                                        triangle24_1.Top = triangle24_2.Top
                                        triangle24_1.Left = triangle24_2.Left
                                        triangle24_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '---------------------------------------------
        'efface le chiffre si triangle non empiler

        For h = 1 To 61
            ' Overlap check on the odd-suffixed pieces 1, 3 and 5. It runs whether or not an
            ' anchor was found, so even an unsnapped drop is rejected if it lands exactly on a
            ' placed odd piece.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In (Panel1.Controls)
                    If ctrl4.name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle24_1 itself has an odd
                            ' suffix and is disabled after a snap; without it, the piece would
                            ' always match its own position and be rejected.
                            If triangle24_1.Top = ctrl4.Top And triangle24_1.Left = ctrl4.Left And ctrl4.name <> "triangle24_1" Then
                                triangle24_1.Enabled = True
                                triangle24_1.Top = triangle24_2.Top
                                triangle24_1.Left = triangle24_2.Left
                                triangle24_1.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next
        '-----------------------lancement du calcul

        If trg1 = 1 Then
            ' A fresh calculseul form is built and shown on every accepted drop, and its fields
            ' are filled after Show.
            calcul1 = New calculseul
            calcul1.Show()
            ' Timer2 is started and valide set to "1" each time a window opens; the other two
            ' paths repeat this.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the sign: 1 gives +, 2 gives -, 3 gives x, 4 gives :. Any other
            ' value leaves chiffre1, chiffre2 and signe1 as the new form created them. The first
            ' row pairs the anchor's d number with this piece's left number.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
                ', il faut trier que les grand nombre arrivent en 1er.
            ElseIf operation = 2 Then
                ' The larger number is placed first. For example, 7 and 4 give "7 - 4", while 3
                ' and 4 give "4 - 3". On a tie the Else branch puts chiffre1g first, which shows
                ' the same digits.
                If chiffre2d > chiffre1g Then

                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g

                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d

                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer before each draw.
                Randomize()
                ' Rnd lies in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1 or 2 with
                ' roughly equal odds. For example, Rnd 0.73 gives 2.46, which becomes 2 and puts
                ' this piece's number first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands the same way as subtraction, larger first, with
                ' ties taking the Else branch.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g

                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d

                End If
                calcul1.signe1.Text = ":"
            End If
            ' The second row is filled only if a side neighbour matched; otherwise the block after
            ' the third row blanks it.
            If trd1 = 1 Then
                If operation = 1 Then
                    ' The neighbour's g number is paired with this piece's right number chiffre1d,
                    ' using the same ordering rules as the first row.
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d

                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g

                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If
            ' The third row appears only when a neighbour below matched, and pairs chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b

                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h

                    End If
                    calcul1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    ' Each row draws its own random order, so two multiplication rows in one
                    ' window can put this piece's number on different sides.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b

                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If
            ' An unused row shows "/" in both operands and its result, and that result field is
            ' disabled.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False

            End If
            ' The total is disabled only when the first row is the only one in use.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label in a used row gets nombrechiffre and "
            ' x" as a prefix; for example, nombrechiffre 3 gives "3 x". Rows 2 and 3 get the
            ' prefix only when their neighbour matched.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"

                End If

            End If
        End If
        '-----------------------------------------------------
        If trg1 = 0 Then ' droite
            'triangle gauche
            For a = 1 To 61
                ' Second anchor search, reached only when no piece took triangle24_1 on its right.
                ' The piece is now tested 30 pixels to the left of each candidate.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In (Panel1.Controls)
                        If ctrl.name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For a candidate at Top 100, Left 200 the target is (100, 170); a
                                ' drop at (95, 178) gives differences -5 and 8, so it snaps.
                                If triangle24_1.Top - ctrl.Top <= 10 And triangle24_1.Top - ctrl.Top >= -10 And triangle24_1.Left - (ctrl.Left - 30) <= 10 And triangle24_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The candidate lies to the right, so its g edge is used and
                                    ' codes 3 or 4 are accepted.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle24_1.Top = ctrl.Top
                                        triangle24_1.Left = ctrl.Left - 30
                                        triangle24_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not reset
                                        ' anywhere in this method, so it stays 1 across later
                                        ' releases.
                                        gauche = 1
                                    Else
                                        triangle24_1.Top = triangle24_2.Top
                                        triangle24_1.Left = triangle24_2.Left
                                        ' The piece was not disabled on this route before the
                                        ' mismatch, so only its position is restored.
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next

            Next

            'triangle droite
            If trg2 = 1 Then
                ' Exact-position side neighbour, this time 30 pixels to the left of the snapped
                ' piece. Its d edge is used with codes 2 or 4.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In (Panel1.Controls)
                            If ctrl2.name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' For a piece snapped at Left 170, Top 100, the neighbour must
                                    ' be at Left 140, Top 100.
                                    If triangle24_1.Left - 30 = ctrl2.Left And triangle24_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is paired with chiffre1g in this window's
                                            ' second row.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle24_1.Top = triangle24_2.Top
                                            triangle24_1.Left = triangle24_2.Left
                                            ' As in the first path, a rejected neighbour also
                                            ' re-enables the already placed piece.
                                            triangle24_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '------------------------------------------------------------
            If trg2 = 1 Then
                ' The neighbour-below search is the same as in the first path and writes the same
                ' chiffre4h and an h key.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In (Panel1.Controls)
                            If ctrl3.name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' Exact match only: the same Left and a Top 53 pixels lower.
                                    If triangle24_1.Top + 53 = ctrl3.Top And triangle24_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle24_1.Top = triangle24_2.Top
                                            triangle24_1.Left = triangle24_2.Left
                                            triangle24_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'efface le chiffre si triangle non empiler

            For h = 1 To 61
                ' Overlap check repeated for this path; it still runs when trg2 stayed 0, so an
                ' unsnapped drop onto a placed odd piece returns here.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In (Panel1.Controls)
                        If ctrl4.name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' The name test again keeps the snapped, disabled triangle24_1
                                ' from matching itself.
                                If triangle24_1.Top = ctrl4.Top And triangle24_1.Left = ctrl4.Left And ctrl4.name <> "triangle24_1" Then
                                    triangle24_1.Enabled = True
                                    triangle24_1.Top = triangle24_2.Top
                                    triangle24_1.Left = triangle24_2.Left
                                    triangle24_1.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '-----------------------lancement du calcul

            If trg2 = 1 Then

                ' The window is built only after this path's overlap check, so a rejected overlap
                ' never opens one.
                calcul2 = New calculseul
                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    ' The first row pairs the anchor's g number with this piece's right number
                    ' chiffre1d, since the anchor lies on that side.
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Same two-way draw as in the first path: the result is 1 or 2.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d

                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        ' The second row pairs the left neighbour's d number with this piece's
                        ' left number chiffre1g.
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g

                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d

                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        ' The third row is the same as in the first path: the lower neighbour's
                        ' number against chiffre1b.
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b

                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If

                ' Blanking and disabling of unused rows follow the same rules as in the first
                ' path.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' The prefix logic for chiffremultiple mirrors the first path, keyed on trd2 and
                ' trh2.
                If chiffremultiple = 1 Then

                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"

                    End If
                End If

            End If
        End If
        'si le triangle est vide
        If trg1 = 0 And trg2 = 0 Then
            '----------------------------------------------------------------------
            For a = 1 To 61
                ' Third anchor search, reached only when neither side anchor matched. triangle24_1
                ' must sit 53 pixels above a candidate in the same column.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In (Panel1.Controls)
                        If ctrl.name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The sum Top - ctrl.Top + 53 is the distance from the spot 53
                                ' pixels above ctrl. For a candidate at Top 300, Left 200, a drop
                                ' at (255, 205) gives 8 and 5, so the piece snaps to (247, 200).
                                If triangle24_1.Top - ctrl.Top + 53 <= 10 And triangle24_1.Top - ctrl.Top + 53 >= -10 And triangle24_1.Left - ctrl.Left <= 10 And triangle24_1.Left - ctrl.Left >= -10 Then
                                    ' The candidate lies below, so its h edge is used and codes 1
                                    ' or 4 are accepted.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()
                                        ' chiffre2h fills the first row, paired with chiffre1b,
                                        ' because the touching edges are this piece's bottom and
                                        ' the candidate's top.
                                        chiffre2h = chiffreh
                                        ' Snapping to exactly 53 pixels above lets the side
                                        ' searches below use strict equality on Top.
                                        triangle24_1.Top = ctrl.Top - 53
                                        triangle24_1.Left = ctrl.Left
                                        triangle24_1.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle24_1.Top = triangle24_2.Top
                                        triangle24_1.Left = triangle24_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
            'triangle droite
            If trg3 = 1 Then
                ' Left neighbour: exactly 30 pixels left at the same Top, using its d edge with
                ' codes 2 or 4.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In (Panel1.Controls)
                            If ctrl2.name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle24_1.Left - 30 = ctrl2.Left And triangle24_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' This branch and the right-neighbour branch below
                                            ' both set trd3, so either match turns on the second
                                            ' row.
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle24_1.Top = triangle24_2.Top
                                            triangle24_1.Left = triangle24_2.Left
                                            triangle24_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '----------------------------------------------------------------------
            If trg3 = 1 Then


                ' Right neighbour: exactly 30 pixels right at the same Top, using its g edge with
                ' codes 3 or 4.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In (Panel1.Controls)
                            If ctrl3.name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' For a piece snapped at Left 200, Top 247, this neighbour
                                    ' must be at Left 230, Top 247.
                                    If triangle24_1.Left + 30 = ctrl3.Left And triangle24_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle24_1.Top = triangle24_2.Top
                                            triangle24_1.Left = triangle24_2.Left
                                            triangle24_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '----------------------------------------------------------------
            'efface le chiffre si triangle non empiler
            For h = 1 To 61
                ' Overlap check for the third path, with the same self-exclusion by name.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In (Panel1.Controls)
                        If ctrl4.name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle24_1.Top = ctrl4.Top And triangle24_1.Left = ctrl4.Left And ctrl4.name <> "triangle24_1" Then
                                    triangle24_1.Enabled = True
                                    triangle24_1.Top = triangle24_2.Top
                                    triangle24_1.Left = triangle24_2.Left
                                    triangle24_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '----------------------------------------------------------------


            '-------------------lancement de l'operatuion
            If trg3 = 1 Then

                ' The window opens only if the above-anchor matched.
                calcul3 = New calculseul
                calcul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    ' chiffre2h against chiffre1b, with the same ordering rules as the other
                    ' paths.
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If

                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h

                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b

                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If
                ' The second row shows chiffre3d paired with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If

                ' The third row is filled only when trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' Blanking and disabling of unused rows follow the same rules as in the other two
                ' paths.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                ' The chiffremultiple prefixes follow the same row rules, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then

                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' The counter increases once per accepted drop, whichever path accepted it; rejected drops
        ' have already returned and never get here.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor matched on any side, so the piece returns to triangle24_2's position. It was
        ' never disabled on this route, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle24_1.Top = triangle24_2.Top
            triangle24_1.Left = triangle24_2.Left
        End If

    End Sub

End Class
