' Handles the mouse release over the draggable piece triangle17_3. A right release swaps it for
' triangle17_4, and a left release tries to snap it beside a piece already placed on the board.
' Placement is tried in a fixed order: first to the right of a placed piece, then to its left,
' then above it. Each time a candidate is found by name in Panel1.Controls, its colour is checked
' by setting couleur1, calling couleur_triangle and reading couleur, and its value is read by
' setting chiffre, calling chiffrage and reading chiffreg, chiffred or chiffreh. A placement that
' passes every check disables the piece, opens a calculseul form with one row per matched
' neighbour, and raises a counter; a failed check puts the piece back at triangle17_2's position.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on each mouse release over triangle17_3, whichever button is used. It returns nothing:
    ''' all its results go into class-level fields and onto controls. The early Exit Sub paths below
    ''' leave the piece either hidden or back at triangle17_2's position, and none of them opens a
    ''' calculation form or raises the counter.
    ''' </summary>
    Private Sub triangle17_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle17_3.MouseUpEvent
        ' Button 2 is the right button and 1 the left. The placement checks below do not run after a
        ' right release.
        If e.button = 2 Then
            ' Nothing is moved here. One control is hidden and another is shown, and this
            ' handler's tr flags and operands are left exactly as they were.
            triangle17_3.Visible = False 'quand on clique sur la souris droite, la piece revient à sa place

            triangle17_4.Visible = True
            ' BringToFront raises triangle17_4 above its sibling controls, so it is not drawn
            ' underneath a piece that lies at the same spot.
            triangle17_4.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Any other button value that is neither 1 nor 2
        ' reaches the placement checks with the flag unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine tr flags are not locals, so they must be zeroed on every release. Without that,
        ' a match from an earlier drop would choose a branch or fill a calculation row now. The
        ' digit selects the branch (1 right of a placed piece, 2 left, 3 above). Within a branch,
        ' trg marks the main match and trd and trh mark the second and third rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The piece's own operands are fixed values and are not looked up: chiffre1g is 2,
        ' chiffre1d is 4 and chiffre1b is 5. Each one is paired with a value that chiffrage reads
        ' from a neighbour. For example, a right-side match with operation 1 gives the row
        ' chiffre2d + 2.
        chiffre1g = 2
        chiffre1d = 4
        chiffre1b = 5


        ' Branch 1 looks for a placed piece that triangle17_3 should sit 30 to the right of. Names
        ' are built for a from 1 to 61 and b in 2, 4 and 6, which makes 183 names. Each name is
        ' looked up by a full pass over Panel1.Controls, and names with no matching control are
        ' simply skipped.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' For a = 17 and b = 4 the name is triangle17_4. Only even second indices are
                ' searched here; the overlap guard further down scans the odd ones.
                triangle = "triangle" & a & "_" & b 'on regarde chaques triangles
                For Each ctrl In Panel1.Controls

                    ' ctrl is late-bound, so Name, Enabled, Top and Left are resolved at run time
                    ' on whatever control is found.
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces. This first search also
                        ' requires the candidate's Top to be above socle1.Top minus
                        ' triangle1_1.Height. The neighbour searches below have no such height
                        ' limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid starting at position 9 drops the eight letters of "triangle". A
                            ' length past the end of the string just stops at the end, so
                            ' triangle17_4 gives the key coul17_4d.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 has to be set before this call because the call takes no
                            ' argument; the code then tests couleur.
                            couleur_triangle()

                            ' This is a loose test of ±10 on both axes around the spot 30 to the
                            ' right of the candidate. Example: a candidate at Left 200, Top 100
                            ' and a drop at Left 236, Top 95 give 236 − 230 = 6 and 95 − 100 = −5.
                            ' Both are in range, so the piece snaps to Left 230, Top 100.
                            If triangle17_3.Top - ctrl.Top <= +10 And triangle17_3.Top - ctrl.Top >= -10 And triangle17_3.Left - (ctrl.Left + 30) <= +10 And triangle17_3.Left - (ctrl.Left + 30) >= -10 Then 'si le triangle déplacé se trouve à la bonne position

                                ' Colour codes 1 and 4 are accepted on this side. A position match
                                ' with any other code ends the whole handler at once, even if a
                                ' later candidate would have fitted.
                                If couleur = 1 Or couleur = 4 Then 'si c'est la bonne couleur
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage receives the same key through the shared field
                                    ' chiffre, and its result is read from chiffred.
                                    chiffrage()
                                    ' chiffre2d becomes the neighbour operand of the first
                                    ' calculation row.
                                    chiffre2d = chiffred
                                    ' The piece must snap to exact coordinates because the
                                    ' neighbour and overlap checks below use = with no tolerance.
                                    ' The scan continues after a match, so a later candidate
                                    ' within range of the new spot would overwrite this position
                                    ' and these values.
                                    triangle17_3.Top = ctrl.Top 'à la place du triangle choisit
                                    triangle17_3.Left = ctrl.Left + 30
                                    ' A disabled piece is what all the searches treat as placed,
                                    ' so from here on triangle17_3 counts as lying on the board.
                                    triangle17_3.Enabled = False 'disable
                                    trg1 = 1 'si ce triangle est celui qui est placé, on sait à l'avenir si un triangle d'un rang à gauche a été déposé
                                Else
                                    ' A rejection puts the piece on triangle17_2's coordinates and
                                    ' skips the counter and the calculation form.
                                    triangle17_3.Top = triangle17_2.Top
                                    triangle17_3.Left = triangle17_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next

        'repetition de la boucle pour la première ligne
        If trg1 = 1 Then
            ' This is the second row for branch 1: a placed piece exactly 30 to the right of the
            ' snapped piece, tested with its g key. It runs only after the first search matched,
            ' and it measures from the snapped position, not from the drop point.
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        ' The same name-by-name scan as above, but with no height limit on the
                        ' candidate.
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: a piece snapped at Left 230, Top 100 matches a
                                ' neighbour at Left 260, Top 100. A neighbour at Left 259 would
                                ' not match.
                                If triangle17_3.Left + 30 = ctrl2.Left And triangle17_3.Top = ctrl2.Top Then 'si le triangle déplacé se trouve à la bonne position

                                    ' Codes 2 and 4 pass here. A mismatch undoes the placement
                                    ' made above: the piece goes back, is enabled again, and the
                                    ' handler stops before the form and the counter.
                                    If couleur = 2 Or couleur = 4 Then 'si c'est la bonne couleur
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is the neighbour operand of the second row.
                                        chiffre3g = chiffreg
                                        ' trd1 decides below whether row two is filled or shown as
                                        ' "/".
                                        trd1 = 1
                                    Else
                                        triangle17_3.Top = triangle17_2.Top
                                        triangle17_3.Left = triangle17_2.Left
                                        triangle17_3.Enabled = True

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This is the third row for branch 1: a placed piece directly below, with the same Left
        ' and a Top 53 greater, read with its h key. It is gated on trg1 alone, so it runs whether
        ' or not the side neighbour was found.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: a piece snapped at Top 100, Left 230 needs a placed
                                ' piece at Top 153, Left 230.
                                If triangle17_3.Top + 53 = ctrl3.Top And triangle17_3.Left = ctrl3.Left Then

                                    ' Codes 3 and 4 pass. Any other code reverses the placement,
                                    ' just as the side check does.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is the neighbour operand of the third row.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle17_3.Top = triangle17_2.Top
                                        triangle17_3.Left = triangle17_2.Left
                                        triangle17_3.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap guard scans the odd-indexed names (b = 1, 3, 5) for a disabled control at
        ' exactly the piece's position. The name test excludes triangle17_3, which this scan would
        ' otherwise find. The guard also runs when nothing matched, and a hit sends the piece back
        ' before any form opens.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The guard uses exact equality, so an odd piece even one pixel away
                            ' does not block the drop.
                            If triangle17_3.Top = ctrl4.Top And triangle17_3.Left = ctrl4.Left And ctrl4.Name <> "triangle17_3" Then
                                triangle17_3.Enabled = True
                                triangle17_3.Top = triangle17_2.Top
                                triangle17_3.Left = triangle17_2.Left
                                triangle17_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' The calculation form is built only when a branch-1 match has survived every check above.
        ' The value of operation picks the sign. Any value other than 1 to 4 leaves the operands
        ' and signs untouched.
        If trg1 = 1 Then
            ' A new calculseul is created and shown for each successful drop of this kind. Its
            ' fields are filled after Show, so the values appear on a form that is already
            ' visible.
            Dim calcul As New calculseul 'on crée un form pour effetuer le calcul
            calcul.Show()
            If operation = 1 Then
                ' For addition the neighbour value always comes first: chiffre2d 3 gives the row 3
                ' + 2.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the operand that compares greater is written first, so the row
                ' never takes a larger value from a smaller one. With chiffre2d 3 the row reads 3
                ' − 2; with chiffre2d 1 it reads 2 − 1. When the two are equal, the Else order is
                ' used.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so 2 *
                ' Rnd() + 1 lies in [1, 3) and Int gives 1 or 2. The draw only picks the operand
                ' order, which does not change a product.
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
                ' Division uses the same ordering as subtraction, so the first operand is never
                ' the smaller value.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' The second row is filled only when the side neighbour was found. chiffre3g is paired
            ' with the piece's chiffre1d under the same sign and ordering rules as the first row.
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
                    ' Each row makes its own draw, so the order of one product is independent of
                    ' the others.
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

            ' The third row pairs the value below, chiffre4h, with chiffre1b.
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

            ' A row with no neighbour shows "/" in both operands and in its answer box. The answer
            ' box is also disabled so that it cannot be filled in.
            If trd1 = 0 Then 'au cas ou il n'y a pas une 2ème ligne
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then 'au cas ou il n'y a pas une 3ème ligne
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' With only the first row present, the total box is blanked and disabled as well. With
            ' two or three rows it stays usable.
            If trd1 = 0 And trh1 = 0 Then 'au cas ou il n'y a ni 2ème ni 3ème ligne
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the labels m1 to m6 of each filled row get nombrechiffre
            ' followed by " x"; with nombrechiffre 3 they read "3 x". m1 and m2 are always set
            ' here, while m3/m4 and m5/m6 follow trd1 and trh1.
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
        ' Branch 2 is tried only when no placed piece accepted triangle17_3 on its right. Now the
        ' piece should sit 30 to the left of a placed piece. It mirrors branch 1 with the
        ' candidate's g key, codes 2 or 4, and a snapped Left of ctrl.Left − 30.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b 'on regarde si un triangle est présent, et s'il est enabled=false et de la bonne couleur (pas lourd car il ctrl name=chiffre)
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: a candidate at Left 200, Top 100 and a drop at Left
                                ' 165, Top 108 give 165 − 170 = −5 and 8. Both are within ±10, so
                                ' the piece snaps to Left 170, Top 100.
                                If triangle17_3.Top - ctrl.Top <= +10 And triangle17_3.Top - ctrl.Top >= -10 And triangle17_3.Left - (ctrl.Left - 30) <= +10 And triangle17_3.Left - (ctrl.Left - 30) >= -10 Then 'si le triangle déplacé se trouve à la bonne position

                                    If couleur = 2 Or couleur = 4 Then 'si c'est la bonne couleur
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g becomes the first-row operand for this branch.
                                        chiffre2g = chiffreg
                                        triangle17_3.Top = ctrl.Top 'à la place du triangle choisit
                                        triangle17_3.Left = ctrl.Left - 30
                                        triangle17_3.Enabled = False 'disable
                                        trg2 = 1
                                        ' gauche is set here but is not cleared at the start of
                                        ' this handler, so it stays 1 after later drops that take
                                        ' another branch.
                                        gauche = 1
                                    Else
                                        triangle17_3.Top = triangle17_2.Top
                                        triangle17_3.Left = triangle17_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The side neighbour for branch 2 is a placed piece exactly 30 to the left of the
            ' snapped piece. It is read with its d key and accepted on codes 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Example: snapped at Left 170, Top 100, the piece matches a
                                    ' neighbour at Left 140, Top 100.
                                    If triangle17_3.Left - 30 = ctrl2.Left And triangle17_3.Top = ctrl2.Top Then 'si le triangle déplacé se trouve à la bonne position

                                        If couleur = 1 Or couleur = 4 Then 'si c'est la bonne couleur
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle17_3.Top = triangle17_2.Top
                                            triangle17_3.Left = triangle17_2.Left
                                            triangle17_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The below-neighbour check is the same as in branch 1: same Left, Top 53 greater, h
            ' key, codes 3 or 4. Its value again lands in chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle17_3.Top + 53 = ctrl3.Top And triangle17_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle17_3.Top = triangle17_2.Top
                                            triangle17_3.Left = triangle17_2.Left
                                            triangle17_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap guard as in branch 1. It runs even without a branch-2 match
            ' and sends the piece back only if it sits exactly on a placed odd-indexed piece.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle17_3.Top = ctrl4.Top And triangle17_3.Left = ctrl4.Left And ctrl4.Name <> "triangle17_3" Then
                                    triangle17_3.Enabled = True
                                    triangle17_3.Top = triangle17_2.Top
                                    triangle17_3.Left = triangle17_2.Left
                                    triangle17_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The branch-2 form has up to three rows. The first pairs chiffre2g with the piece's
            ' chiffre1d, the second pairs chiffre3d with chiffre1g, and the third pairs chiffre4h
            ' with chiffre1b. All rows follow the same sign and ordering rules as branch 1.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul 'on crée un form pour effetuer le calcul
                calcul2.Show()
                If operation = 1 Then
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

                ' Row two of this form is filled only when the left-hand neighbour was found
                ' (trd2).
                If trd2 = 1 Then
                    If operation = 1 Then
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


                ' Row three of this form is filled only when the piece below was found (trh2).
                If trh2 = 1 Then
                    If operation = 1 Then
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
                ' Missing rows get "/" and a disabled answer box, as in branch 1.
                If trd2 = 0 Then 'au cas ou il n'y a pas une 2ème ligne
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then 'au cas ou il n'y a pas une 3ème ligne
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then 'au cas ou il n'y a ni 2ème ni 3ème ligne
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' The m labels get the same nombrechiffre prefix as in branch 1, following trd2
                ' and trh2 for rows two and three.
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
        ' Branch 3 runs only when neither side placement worked. Now the piece should sit 53 above
        ' a placed piece with the same Left. The candidate is read with its h key and must have
        ' code 3 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b 'on regarde si un triangle est présent, et s'il est enabled=false et de la bonne couleur (pas lourd car il ctrl name=chiffre)
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Here the offset is folded into the test as Top − ctrl.Top + 53.
                                ' Example: a candidate at Top 200, Left 120 and a drop at Top 150,
                                ' Left 125 give 150 − 200 + 53 = 3 and 5. Both are in range, so
                                ' the piece snaps to Top 147, Left 120.
                                If triangle17_3.Top - ctrl.Top + 53 <= +10 And triangle17_3.Top - ctrl.Top + 53 >= -10 And triangle17_3.Left - ctrl.Left <= +10 And triangle17_3.Left - ctrl.Left >= -10 Then 'si le triangle déplacé se trouve à la bonne position

                                    If couleur = 3 Or couleur = 4 Then 'si c'est la bonne couleur
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h becomes the first-row operand, paired below
                                        ' with chiffre1b.
                                        chiffre2h = chiffreh

                                        triangle17_3.Top = ctrl.Top - 53 'à la place du triangle choisit
                                        triangle17_3.Left = ctrl.Left
                                        triangle17_3.Enabled = False 'disable
                                        trg3 = 1
                                    Else
                                        triangle17_3.Top = triangle17_2.Top
                                        triangle17_3.Left = triangle17_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In branch 3 the side neighbour may be 30 to the left of the snapped piece, read with
            ' its d key and accepted on codes 1 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle17_3.Left - 30 = ctrl2.Left And triangle17_3.Top = ctrl2.Top Then 'si le triangle déplacé se trouve à la bonne position

                                        If couleur = 1 Or couleur = 4 Then 'si c'est la bonne couleur
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle17_3.Top = triangle17_2.Top
                                            triangle17_3.Left = triangle17_2.Left
                                            triangle17_3.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' It may also be 30 to the right, read with its g key and accepted on codes 2 or 4.
            ' Both side searches of this branch set the same flag, trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' Example: a piece snapped at Left 120, Top 147 matches a
                                    ' placed piece at Left 150, Top 147.
                                    If triangle17_3.Left + 30 = ctrl3.Left And triangle17_3.Top = ctrl3.Top Then 'si le triangle déplacé se trouve à la bonne position

                                        If couleur = 2 Or couleur = 4 Then 'si c'est la bonne couleur
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle17_3.Top = triangle17_2.Top
                                            triangle17_3.Left = triangle17_2.Left
                                            triangle17_3.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the overlap guard again, with the same exact-position rule as in the other
            ' branches.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle17_3.Top = ctrl4.Top And triangle17_3.Left = ctrl4.Left And ctrl4.Name <> "triangle17_3" Then
                                    triangle17_3.Enabled = True
                                    triangle17_3.Top = triangle17_2.Top
                                    triangle17_3.Left = triangle17_2.Left
                                    triangle17_3.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The branch-3 form's first row pairs the value under the piece, chiffre2h, with
            ' chiffre1b. The second row, when trd3 is set, pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul 'on crée un form pour effetuer le calcul
                calcul3.Show()
                If operation = 1 Then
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
                    ' This is the same 1-or-2 draw used to order the operands of a product.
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

                ' Missing rows are blanked with "/" and disabled, exactly as in the other two
                ' forms.
                If trd3 = 0 Then 'au cas ou il n'y a pas une 2ème ligne
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then 'au cas ou il n'y a pas une 3ème ligne
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then 'au cas ou il n'y a ni 2ème ni 3ème ligne
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                ' The m labels are prefixed with nombrechiffre as before, following trd3 and trh3
                ' for rows two and three.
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

        ' compteurtriangle counts successful placements from any branch and is shown on the
        ' compteur label. Paths that ended in Exit Sub never reach this point, so a rejected drop
        ' is never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No branch matched, so the piece was neither snapped nor disabled here. It is moved back
        ' to triangle17_2's coordinates, and its Enabled state is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle17_3.Top = triangle17_2.Top
            triangle17_3.Left = triangle17_2.Left

        End If

    End Sub
End Class
