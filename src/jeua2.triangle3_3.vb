' Handles a mouse release on the draggable piece triangle3_3 inside Panel1. It tries to snap the
' piece against an already placed piece, checks that every touching side has a compatible colour,
' and on success opens a calculseul window with one arithmetic exercise per touching side. Three
' attempts run in a fixed order: beside a neighbour's right side, beside its left side, then above
' it. Each later attempt runs only if the earlier ones did not snap. The helpers couleur_triangle
' and chiffrage take no arguments, so couleur1 or chiffre is set just before each call, and
' couleur, chiffreg, chiffred or chiffreh is read right after it. A rejected drop sends the piece
' back to where triangle3_2 sits, while a successful one locks the piece by disabling it and
' raises compteurtriangle.
Partial Public Class jeua2
    Inherits Form

    Private Sub triangle3_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle3_3.MouseUpEvent
        ' Button 2 is the right button. It hides this piece and brings triangle3_4 to the front in
        ' its place, and the snap tests below do not run for triangle3_3.
        If e.button = 2 Then
            triangle3_3.Visible = False
            triangle3_4.Visible = True
            triangle3_4.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. Any other button except 2 still falls through to the
        ' snap tests below with the drag flag left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are not declared in this handler, so they keep their values between
        ' releases; zeroing them here stops a match from an earlier drop from being taken as a
        ' match now. The g/d/h letters name the side tested and the digit names which of the three
        ' attempts set it.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The numbers printed on this piece's own three sides: 1 on the left (g), 7 on the right
        ' (d) and 6 on the bottom (b). Each exercise below pairs one of them with the number read
        ' from the matching side of a neighbour.
        chiffre1g = 1
        chiffre1d = 7
        chiffre1b = 6
        ' One calculseul reference per attempt. Only the attempt that snaps creates and shows its
        ' window, so at most one window opens per release.
        Dim calcultriangle As calculseul
        Dim calcultriangle2 As calculseul
        Dim calcultriangle3 As calculseul
        ' Names are built as "triangle" & a & "_" & b with b in 2, 4 and 6, so only even-suffixed
        ' pieces triangle1_2 through triangle61_6 are candidates to snap against. Each name is
        ' then matched by a linear scan of Panel1.Controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled piece is one that has already been dropped and locked. The
                        ' Top test keeps only pieces lying higher than socle1.Top minus the height
                        ' of triangle1_1, so a piece resting on or near that base is ignored as an
                        ' anchor.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' the suffix. For "triangle12_4" that gives "12_4", so couleur1
                            ' becomes "coul12_4d". The length 12 is larger than any suffix built
                            ' here, so nothing is cut.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must hold the side key before this call, because the
                            ' couleur test two lines below depends on it.
                            couleur_triangle()
                            ' Snap window of plus or minus 10 pixels around the spot 30 pixels
                            ' right of the candidate. Example: candidate at Left 100 and Top 200,
                            ' drop at Left 135 and Top 195; 135 − 130 = 5 and 195 − 200 = −5 both
                            ' pass, so the piece is placed at Left 130, Top 200.
                            If triangle3_3.Top - ctrl.Top <= 10 And triangle3_3.Top - ctrl.Top >= -10 And triangle3_3.Left - (ctrl.Left + 30) <= 10 And triangle3_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 1 and 4 on the candidate's right side accept
                                ' this piece. A near miss with any other code is a rejected drop,
                                ' not a skipped candidate.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping sets the exact coordinates. The neighbour checks
                                    ' that follow compare positions with strict equality, so
                                    ' pieces line up only when all of them were placed by this
                                    ' same snapping.
                                    triangle3_3.Top = ctrl.Top
                                    triangle3_3.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. That is what makes
                                    ' other pieces' handlers, and the overlap scans here, treat it
                                    ' as an anchor.
                                    triangle3_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour sends the piece back onto triangle3_2's
                                    ' position and ends the handler before any counter or window
                                    ' work. Enabled has not been changed yet on this path, so it
                                    ' is not reset.
                                    triangle3_3.Top = triangle3_2.Top
                                    triangle3_3.Left = triangle3_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece now placed, it looks for a second neighbour exactly 30 pixels to its
        ' right on the same row. That neighbour's left side (g) must be compatible too.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    ' The same even-suffix name sweep as the first search, but without the socle1
                    ' height limit, so any disabled piece counts as a neighbour.
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The key now ends in "g" because the neighbour sits to the right
                                ' and touches with its left side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact match only: the neighbour's Left must equal this piece's
                                ' Left + 30 and the Tops must be equal. A piece that is a pixel
                                ' off is treated as no neighbour at all.
                                If triangle3_3.Left + 30 = ctrl2.Left And triangle3_3.Top = ctrl2.Top Then
                                    ' Colour codes 3 and 4 are accepted on a left side. Together
                                    ' with the test above, code 4 is the one code that fits on
                                    ' either side.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffrage is run with chiffre set to the neighbour's
                                        ' left-side key, and its chiffreg value becomes the left
                                        ' operand of the second exercise.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was already snapped and disabled, so a clash
                                        ' with a second neighbour has to re-enable it as well as
                                        ' move it back. Otherwise it would stay locked at
                                        ' triangle3_2's position.
                                        triangle3_3.Top = triangle3_2.Top
                                        triangle3_3.Left = triangle3_2.Left
                                        triangle3_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' A third neighbour directly below: same Left and a Top exactly 53 pixels greater. Its
        ' bottom-side key (h) is tested against codes 2 and 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' The 53-pixel step is the vertical spacing used for this pair,
                                ' the same offset the third attempt uses in the opposite
                                ' direction.
                                If triangle3_3.Top + 53 = ctrl3.Top And triangle3_3.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h later pairs with this piece's bottom number
                                        ' chiffre1b in the third exercise slot.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle3_3.Top = triangle3_2.Top
                                        triangle3_3.Left = triangle3_2.Left
                                        triangle3_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard: suffixes 1, 3 and 5 cover the odd-numbered pieces, the group triangle3_3
        ' belongs to. If any other locked odd piece sits at exactly the same Top and Left, the
        ' drop is undone.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps triangle3_3 from matching itself, since it is
                            ' itself disabled and at its own position after a snap.
                            If triangle3_3.Top = ctrl4.Top And triangle3_3.Left = ctrl4.Left And ctrl4.Name <> "triangle3_3" Then
                                ' Enabled is set both before and after the move; either assignment
                                ' alone would already leave the piece free to be dragged again.
                                triangle3_3.Enabled = True
                                triangle3_3.Top = triangle3_2.Top
                                triangle3_3.Left = triangle3_2.Left
                                triangle3_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A snap against a right side was made, so the exercise window is built. The first row
        ' pairs the neighbour's number chiffre2d with this piece's left number chiffre1g.
        If trg1 = 1 Then
            calcultriangle = New calculseul
            ' The window is shown before its fields are filled. The text assignments below update
            ' it in place.
            calcultriangle.Show()
            ' operation selects the exercise type: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division. The signs written are "+", "-", "x" and ":".
            If operation = 1 Then
                calcultriangle.chiffre1.Text = chiffre2d
                calcultriangle.chiffre2.Text = chiffre1g
                calcultriangle.signe1.Text = "+"
                ' The GoTo for operations 1 and 2 jumps over the later operation tests, which
                ' cannot match once one has.
                GoTo operation1
            End If
            If operation = 2 Then
                ' For subtraction and division the greater value is written first. Example:
                ' chiffre2d 4 and chiffre1g 1 give "4 - 1"; chiffre2d 1 would give "1 - 1" from
                ' the Else branch.
                If chiffre2d > chiffre1g Then
                    calcultriangle.chiffre1.Text = chiffre2d
                    calcultriangle.chiffre2.Text = chiffre1g
                Else
                    calcultriangle.chiffre1.Text = chiffre1g
                    calcultriangle.chiffre2.Text = chiffre2d
                End If
                calcultriangle.signe1.Text = "-"
                GoTo operation1
            End If
            If operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies in
                ' [1, 3) and Int gives 1 or 2. This randomly swaps the operand order of the
                ' product.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcultriangle.chiffre1.Text = chiffre2d
                    calcultriangle.chiffre2.Text = chiffre1g
                Else
                    calcultriangle.chiffre1.Text = chiffre1g
                    calcultriangle.chiffre2.Text = chiffre2d
                End If
                calcultriangle.signe1.Text = "x"
            End If
            ' Division follows the subtraction rule, larger value first, so that value is the
            ' dividend.
            If operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcultriangle.chiffre1.Text = chiffre2d
                    calcultriangle.chiffre2.Text = chiffre1g
                Else
                    calcultriangle.chiffre1.Text = chiffre1g
                    calcultriangle.chiffre2.Text = chiffre2d
                End If
                calcultriangle.signe1.Text = ":"
            End If
' Jump target for operations 1 and 2. The second and third rows are filled the same way for every
' operation.
operation1:
            ' The second row pairs the right neighbour's left number chiffre3g with this piece's
            ' right number chiffre1d. Example for operation 4 with chiffre3g 3 and chiffre1d 7: 3
            ' > 7 fails, so the row shows "7 : 3".
            If trd1 = 1 Then
                If operation = 1 Then
                    calcultriangle.chiffre3.Text = chiffre3g
                    calcultriangle.chiffre4.Text = chiffre1d
                    calcultriangle.signe2.Text = "+"
                End If
                If operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcultriangle.chiffre3.Text = chiffre3g
                        calcultriangle.chiffre4.Text = chiffre1d
                    Else
                        calcultriangle.chiffre3.Text = chiffre1d
                        calcultriangle.chiffre4.Text = chiffre3g
                    End If
                    calcultriangle.signe2.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcultriangle.chiffre3.Text = chiffre3g
                        calcultriangle.chiffre4.Text = chiffre1d
                    Else
                        calcultriangle.chiffre3.Text = chiffre1d
                        calcultriangle.chiffre4.Text = chiffre3g
                    End If
                    calcultriangle.signe2.Text = "x"
                End If
                If operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcultriangle.chiffre3.Text = chiffre3g
                        calcultriangle.chiffre4.Text = chiffre1d
                    Else
                        calcultriangle.chiffre3.Text = chiffre1d
                        calcultriangle.chiffre4.Text = chiffre3g
                    End If
                    calcultriangle.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the lower neighbour's number chiffre4h with this piece's bottom
            ' number chiffre1b, using the same ordering rules per operation.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcultriangle.chiffre5.Text = chiffre4h
                    calcultriangle.chiffre6.Text = chiffre1b
                    calcultriangle.signe3.Text = "+"
                End If
                If operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcultriangle.chiffre5.Text = chiffre4h
                        calcultriangle.chiffre6.Text = chiffre1b
                    Else
                        calcultriangle.chiffre5.Text = chiffre1b
                        calcultriangle.chiffre6.Text = chiffre4h
                    End If
                    calcultriangle.signe3.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcultriangle.chiffre5.Text = chiffre4h
                        calcultriangle.chiffre6.Text = chiffre1b
                    Else
                        calcultriangle.chiffre5.Text = chiffre1b
                        calcultriangle.chiffre6.Text = chiffre4h
                    End If
                    calcultriangle.signe3.Text = "x"
                End If
                If operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcultriangle.chiffre5.Text = chiffre4h
                        calcultriangle.chiffre6.Text = chiffre1b
                    Else
                        calcultriangle.chiffre5.Text = chiffre1b
                        calcultriangle.chiffre6.Text = chiffre4h
                    End If
                    calcultriangle.signe3.Text = ":"
                End If
            End If
            ' Rows with no matching neighbour are filled with "/" and their answer box is
            ' disabled, so only the rows that were built can be answered.
            If trd1 = 0 Then
                calcultriangle.chiffre3.Text = "/"
                calcultriangle.chiffre4.Text = "/"
                calcultriangle.resultat2.Text = "/"
                calcultriangle.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcultriangle.chiffre5.Text = "/"
                calcultriangle.chiffre6.Text = "/"
                calcultriangle.resultat3.Text = "/"
                calcultriangle.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing, leaving the first
            ' exercise alone to answer.
            If trd1 = 0 And trh1 = 0 Then
                calcultriangle.total.Text = "/"
                calcultriangle.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each built operand gets nombrechiffre & " x" as its
            ' label. The first pair always receives it, and the other pairs only when their
            ' neighbour was found.
            If chiffremultiple = 1 Then
                calcultriangle.m1.Text = nombrechiffre & " x"
                calcultriangle.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcultriangle.m3.Text = nombrechiffre & " x"
                    calcultriangle.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcultriangle.m5.Text = nombrechiffre & " x"
                    calcultriangle.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' The second attempt runs only if no right-side snap happened. It mirrors the first but
        ' places the piece 30 pixels to the left of a candidate and tests the candidate's left
        ' side (g).
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same plus or minus 10 pixel window, now around ctrl.Left − 30.
                                ' Example: candidate at Left 200, drop at Left 165; 165 − 170 = −5
                                ' passes, and the piece lands at Left 170.
                                If triangle3_3.Top - ctrl.Top <= 10 And triangle3_3.Top - ctrl.Top >= -10 And triangle3_3.Left - (ctrl.Left - 30) <= 10 And triangle3_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle3_3.Top = ctrl.Top
                                        triangle3_3.Left = ctrl.Left - 30
                                        triangle3_3.Enabled = False
                                        trg2 = 1
                                        ' gauche records that this placement was to the left of
                                        ' the anchor. It is only set here; nothing in this handler
                                        ' reads it.
                                        gauche = 1
                                    Else
                                        triangle3_3.Top = triangle3_2.Top
                                        triangle3_3.Left = triangle3_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a left-side snap, the piece exactly 30 pixels further left must show a
            ' compatible right side (codes 1 or 4). Its number chiffre3d is paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Strict equality again: Left must be this piece's Left − 30
                                    ' and the Tops equal.
                                    If triangle3_3.Left - 30 = ctrl2.Left And triangle3_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle3_3.Top = triangle3_2.Top
                                            triangle3_3.Left = triangle3_2.Left
                                            triangle3_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The downward neighbour check is the same as in the first attempt: Top + 53, same
            ' Left, bottom codes 2 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle3_3.Top + 53 = ctrl3.Top And triangle3_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle3_3.Top = triangle3_2.Top
                                            triangle3_3.Left = triangle3_2.Left
                                            triangle3_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap guard as the first attempt, run even when this attempt did not
            ' snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_3.Top = ctrl4.Top And triangle3_3.Left = ctrl4.Left And ctrl4.Name <> "triangle3_3" Then
                                    triangle3_3.Enabled = True
                                    triangle3_3.Top = triangle3_2.Top
                                    triangle3_3.Left = triangle3_2.Left
                                    triangle3_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This window's first row pairs the anchor's left number chiffre2g with this piece's
            ' right number chiffre1d, the two numbers that touch along the shared edge.
            If trg2 = 1 Then
                calcultriangle2 = New calculseul
                calcultriangle2.Show()
                If operation = 1 Then
                    ' Field filling follows the same operation rules as the first window: larger
                    ' first for "-" and ":", random order for "x".
                    calcultriangle2.chiffre1.Text = chiffre2g
                    calcultriangle2.chiffre2.Text = chiffre1d
                    calcultriangle2.signe1.Text = "+"
                    GoTo operation2
                End If
                If operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcultriangle2.chiffre1.Text = chiffre2g
                        calcultriangle2.chiffre2.Text = chiffre1d
                    Else
                        calcultriangle2.chiffre1.Text = chiffre1d
                        calcultriangle2.chiffre2.Text = chiffre2g
                    End If
                    calcultriangle2.signe1.Text = "-"
                    GoTo operation2
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcultriangle2.chiffre1.Text = chiffre2g
                        calcultriangle2.chiffre2.Text = chiffre1d
                    Else
                        calcultriangle2.chiffre1.Text = chiffre1d
                        calcultriangle2.chiffre2.Text = chiffre2g
                    End If
                    calcultriangle2.signe1.Text = "x"
                End If
                If operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcultriangle2.chiffre1.Text = chiffre2g
                        calcultriangle2.chiffre2.Text = chiffre1d
                    Else
                        calcultriangle2.chiffre1.Text = chiffre1d
                        calcultriangle2.chiffre2.Text = chiffre2g
                    End If
                    calcultriangle2.signe1.Text = ":"
                End If
operation2:
                ' The second row pairs chiffre3d, from the piece to the left, with chiffre1g, this
                ' piece's left number.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calcultriangle2.chiffre3.Text = chiffre3d
                        calcultriangle2.chiffre4.Text = chiffre1g
                        calcultriangle2.signe2.Text = "+"
                    End If
                    If operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcultriangle2.chiffre3.Text = chiffre3d
                            calcultriangle2.chiffre4.Text = chiffre1g
                        Else
                            calcultriangle2.chiffre3.Text = chiffre1g
                            calcultriangle2.chiffre4.Text = chiffre3d
                        End If
                        calcultriangle2.signe2.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcultriangle2.chiffre3.Text = chiffre3d
                            calcultriangle2.chiffre4.Text = chiffre1g
                        Else
                            calcultriangle2.chiffre3.Text = chiffre1g
                            calcultriangle2.chiffre4.Text = chiffre3d
                        End If
                        calcultriangle2.signe2.Text = "x"
                    End If
                    If operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcultriangle2.chiffre3.Text = chiffre3d
                            calcultriangle2.chiffre4.Text = chiffre1g
                        Else
                            calcultriangle2.chiffre3.Text = chiffre1g
                            calcultriangle2.chiffre4.Text = chiffre3d
                        End If
                        calcultriangle2.signe2.Text = ":"
                    End If
                End If
                ' The third row again uses chiffre4h from a lower neighbour against chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcultriangle2.chiffre5.Text = chiffre4h
                        calcultriangle2.chiffre6.Text = chiffre1b
                        calcultriangle2.signe3.Text = "+"
                    End If
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcultriangle2.chiffre5.Text = chiffre4h
                            calcultriangle2.chiffre6.Text = chiffre1b
                        Else
                            calcultriangle2.chiffre5.Text = chiffre1b
                            calcultriangle2.chiffre6.Text = chiffre4h
                        End If
                        calcultriangle2.signe3.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcultriangle2.chiffre5.Text = chiffre4h
                            calcultriangle2.chiffre6.Text = chiffre1b
                        Else
                            calcultriangle2.chiffre5.Text = chiffre1b
                            calcultriangle2.chiffre6.Text = chiffre4h
                        End If
                        calcultriangle2.signe3.Text = "x"
                    End If
                    If operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcultriangle2.chiffre5.Text = chiffre4h
                            calcultriangle2.chiffre6.Text = chiffre1b
                        Else
                            calcultriangle2.chiffre5.Text = chiffre1b
                            calcultriangle2.chiffre6.Text = chiffre4h
                        End If
                        calcultriangle2.signe3.Text = ":"
                    End If
                End If
                ' Missing rows and the total are blanked and disabled exactly as in the first
                ' window.
                If trd2 = 0 Then
                    calcultriangle2.chiffre3.Text = "/"
                    calcultriangle2.chiffre4.Text = "/"
                    calcultriangle2.resultat2.Text = "/"
                    calcultriangle2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcultriangle2.chiffre5.Text = "/"
                    calcultriangle2.chiffre6.Text = "/"
                    calcultriangle2.resultat3.Text = "/"
                    calcultriangle2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcultriangle2.total.Text = "/"
                    calcultriangle2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcultriangle2.m1.Text = nombrechiffre & " x"
                    calcultriangle2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcultriangle2.m3.Text = nombrechiffre & " x"
                        calcultriangle2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcultriangle2.m5.Text = nombrechiffre & " x"
                        calcultriangle2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The third attempt runs only if neither side snap happened. It places the piece directly
        ' above a candidate and tests the candidate's bottom side (h).
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 turns the test into "Top within 10 pixels of ctrl.Top
                                ' − 53". Example: candidate Top 300, drop at Top 250: 250 − 300 +
                                ' 53 = 3 passes, and the piece lands at Top 247 with the
                                ' candidate's Left.
                                If triangle3_3.Top - ctrl.Top + 53 <= 10 And triangle3_3.Top - ctrl.Top + 53 >= -10 And triangle3_3.Left - ctrl.Left <= 10 And triangle3_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece sits 53 pixels above the anchor, the reverse
                                        ' of the Top + 53 step used when looking for a lower
                                        ' neighbour.
                                        triangle3_3.Top = ctrl.Top - 53
                                        triangle3_3.Left = ctrl.Left
                                        triangle3_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle3_3.Top = triangle3_2.Top
                                        triangle3_3.Left = triangle3_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbours of the piece placed on top: first one 30 pixels to the left, whose
            ' right side (d) must be code 1 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact equality, as in the other neighbour checks, so only
                                    ' pieces placed by snapping line up.
                                    If triangle3_3.Left - 30 = ctrl2.Left And triangle3_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle3_3.Top = triangle3_2.Top
                                            triangle3_3.Left = triangle3_2.Left
                                            triangle3_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Then one 30 pixels to the right, whose left side (g) must be code 3 or 4.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle3_3.Left + 30 = ctrl3.Left And triangle3_3.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle3_3.Top = triangle3_2.Top
                                            triangle3_3.Left = triangle3_2.Left
                                            triangle3_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap guard again for this attempt's final position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_3.Top = ctrl4.Top And triangle3_3.Left = ctrl4.Left And ctrl4.Name <> "triangle3_3" Then
                                    triangle3_3.Enabled = True
                                    triangle3_3.Top = triangle3_2.Top
                                    triangle3_3.Left = triangle3_2.Left
                                    triangle3_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The first row pairs the lower anchor's number chiffre2h with this piece's bottom
            ' number chiffre1b.
            If trg3 = 1 Then
                calcultriangle3 = New calculseul
                calcultriangle3.Show()
                If operation = 1 Then
                    calcultriangle3.chiffre1.Text = chiffre2h
                    calcultriangle3.chiffre2.Text = chiffre1b
                    calcultriangle3.signe1.Text = "+"
                    GoTo operation3
                End If
                If operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcultriangle3.chiffre1.Text = chiffre2h
                        calcultriangle3.chiffre2.Text = chiffre1b
                    Else
                        calcultriangle3.chiffre1.Text = chiffre1b
                        calcultriangle3.chiffre2.Text = chiffre2h
                    End If
                    calcultriangle3.signe1.Text = "-"
                    GoTo operation3
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcultriangle3.chiffre1.Text = chiffre2h
                        calcultriangle3.chiffre2.Text = chiffre1b
                    Else
                        calcultriangle3.chiffre1.Text = chiffre1b
                        calcultriangle3.chiffre2.Text = chiffre2h
                    End If
                    calcultriangle3.signe1.Text = "x"
                End If
                If operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcultriangle3.chiffre1.Text = chiffre2h
                        calcultriangle3.chiffre2.Text = chiffre1b
                    Else
                        calcultriangle3.chiffre1.Text = chiffre1b
                        calcultriangle3.chiffre2.Text = chiffre2h
                    End If
                    calcultriangle3.signe1.Text = ":"
                End If
operation3:
                ' The second row uses chiffre3d against chiffre1g, with the same ordering rules
                ' per operation as the other windows.
                If trd3 = 1 Then

                    If operation = 1 Then
                        calcultriangle3.chiffre3.Text = chiffre3d
                        calcultriangle3.chiffre4.Text = chiffre1g
                        calcultriangle3.signe2.Text = "+"
                    End If
                    If operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcultriangle3.chiffre3.Text = chiffre3d
                            calcultriangle3.chiffre4.Text = chiffre1g
                        Else
                            calcultriangle3.chiffre3.Text = chiffre1g
                            calcultriangle3.chiffre4.Text = chiffre3d
                        End If
                        calcultriangle3.signe2.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcultriangle3.chiffre3.Text = chiffre3d
                            calcultriangle3.chiffre4.Text = chiffre1g
                        Else
                            calcultriangle3.chiffre3.Text = chiffre1g
                            calcultriangle3.chiffre4.Text = chiffre3d
                        End If
                        calcultriangle3.signe2.Text = "x"
                    End If
                    If operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcultriangle3.chiffre3.Text = chiffre3d
                            calcultriangle3.chiffre4.Text = chiffre1g
                        Else
                            calcultriangle3.chiffre3.Text = chiffre1g
                            calcultriangle3.chiffre4.Text = chiffre3d
                        End If
                        calcultriangle3.signe2.Text = ":"
                    End If
                End If
                ' The third row is filled only when trh3 is 1; it uses chiffre4h against
                ' chiffre1b.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcultriangle3.chiffre5.Text = chiffre4h
                        calcultriangle3.chiffre6.Text = chiffre1b
                        calcultriangle3.signe3.Text = "+"
                    End If
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcultriangle3.chiffre5.Text = chiffre4h
                            calcultriangle3.chiffre6.Text = chiffre1b
                        Else
                            calcultriangle3.chiffre5.Text = chiffre1b
                            calcultriangle3.chiffre6.Text = chiffre4h
                        End If
                        calcultriangle3.signe3.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcultriangle3.chiffre5.Text = chiffre4h
                            calcultriangle3.chiffre6.Text = chiffre1b
                        Else
                            calcultriangle3.chiffre5.Text = chiffre1b
                            calcultriangle3.chiffre6.Text = chiffre4h
                        End If
                        calcultriangle3.signe3.Text = "x"
                    End If
                    If operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcultriangle3.chiffre5.Text = chiffre4h
                            calcultriangle3.chiffre6.Text = chiffre1b
                        Else
                            calcultriangle3.chiffre5.Text = chiffre1b
                            calcultriangle3.chiffre6.Text = chiffre4h
                        End If
                        calcultriangle3.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour are blanked and their answer boxes disabled, the same
                ' as in the other two windows.
                If trd3 = 0 Then
                    calcultriangle3.chiffre3.Text = "/"
                    calcultriangle3.chiffre4.Text = "/"
                    calcultriangle3.resultat2.Text = "/"
                    calcultriangle3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcultriangle3.chiffre5.Text = "/"
                    calcultriangle3.chiffre6.Text = "/"
                    calcultriangle3.resultat3.Text = "/"
                    calcultriangle3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcultriangle3.total.Text = "/"
                    calcultriangle3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcultriangle3.m1.Text = nombrechiffre & " x"
                    calcultriangle3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcultriangle3.m3.Text = nombrechiffre & " x"
                        calcultriangle3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcultriangle3.m5.Text = nombrechiffre & " x"
                        calcultriangle3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No attempt snapped, either because no candidate was within range or because the drop
        ' fell outside every window, so the piece returns to triangle3_2's position. Rejected
        ' colours have already returned it and exited.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle3_3.Top = triangle3_2.Top
            triangle3_3.Left = triangle3_2.Left
        End If


        ' The counter rises by one for each accepted placement, whichever attempt made it. Drops
        ' undone by a colour clash or an overlap exit earlier and are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
