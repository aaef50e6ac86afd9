' Handles the mouse release on the triangle32_1 piece inside Panel1: a right-button release swaps
' it for triangle32_2, and any other release tries to attach it to a piece already fixed in the
' panel. Three placements are tried in order: 30 px right of an anchor piece, 30 px left of one,
' then 53 px above one. Each placement first snaps to an anchor, then checks the exact
' neighbouring spots and whether the spot is already occupied. Each candidate is judged by
' building a "coul…" key from the other piece's name, calling couleur_triangle and testing
' couleur, then calling chiffrage to read a number from chiffreg, chiffred or chiffreh. A
' placement that is kept opens a calculseul form with one to three operations that pair those
' numbers with this piece's own. Any failed check puts the piece back at triangle32_2's Top/Left.
Partial Public Class seul
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The result is built entirely in form-level fields shared with couleur_triangle and
    ''' chiffrage. These include the key strings couleur1 and chiffre, the tested couleur, the
    ''' chiffre… operands, the tr… match flags and mul. Each step must therefore set the key string
    ''' immediately before its call and read the field immediately after it. Every rejection ends
    ''' the handler with Exit Sub. When that happens, no result form opens and compteur is left
    ''' unchanged.
    ''' </summary>
    Private Sub triangle32_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle32_1.MouseUpEvent

        ' With button 2, this control is hidden and triangle32_2 is shown and brought forward in
        ' its place. The placement checks below do not run afterwards.
        If e.button = 2 Then
            triangle32_1.Visible = False
            triangle32_2.Visible = True
            triangle32_2.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears _mouseDown. Any button other than 1 or 2 still runs all of the
        ' placement checks below and leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' Each placement n (1 = right of an anchor, 2 = left, 3 = above) has three flags. trgn is
        ' set when an anchor was found and the piece snapped to it. trdn is set when a horizontal
        ' neighbour matched, and trhn when a lower neighbour matched. All nine are cleared on each
        ' release, so matches from an earlier drop cannot add rows to this drop's result form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This piece's own three values are fixed at 1. Each one is paired in the result form with
        ' the number read from whichever piece touches that side.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1b = 1


        ' Anchor search. Candidate names are "triangle" & a & "_" & b for a = 1 to 61 and b = 2,
        ' 4, 6. Each name is compared against every control in Panel1, which gives 183 full passes
        ' over the panel. Only even-suffix controls can be anchors, so triangle32_1 (suffix 1)
        ' never matches itself here.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A control counts only if it is disabled, which is how this handler marks
                        ' triangle32_1 once it is placed. Its Top must also be less than
                        ' socle1.Top minus the height of triangle1_1. Controls at or below that
                        ' line are never used as anchors by this search.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid(triangle, 9, 12) drops the 8-character "triangle" prefix and
                            ' keeps the number part. For example, "triangle5_4" gives "5_4", so
                            ' couleur1 becomes "coul5_4d". couleur_triangle is then called, and
                            ' the value it leaves in couleur is what gets tested.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' The piece counts as touching when it lies within 10 px in both axes
                            ' of the spot 30 px right of the anchor. Example: an anchor at Left
                            ' 100, Top 200 and a release at Left 135, Top 195 give 135 − 130 = 5
                            ' and 195 − 200 = −5. Both are within ±10, so the piece snaps to Left
                            ' 130, Top 200.
                            If triangle32_1.Top - ctrl.Top <= 10 And triangle32_1.Top - ctrl.Top >= -10 And triangle32_1.Left - (ctrl.Left + 30) <= 10 And triangle32_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 2 or 4 is accepted for this side. Any other value
                                ' rejects the whole drop at once, even if another anchor further
                                ' in the scan would have matched.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the key placed in chiffre, and its number is
                                    ' taken from chiffred. chiffre2d is later the anchor's operand
                                    ' on the first row of the result form.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap copies the anchor's coordinates exactly. The
                                    ' neighbour and overlap checks that follow use exact equality
                                    ' with no tolerance, so they only work from snapped
                                    ' coordinates.
                                    triangle32_1.Top = ctrl.Top
                                    triangle32_1.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is the same
                                    ' Enabled = False test this handler applies to other pieces.
                                    ' Setting trg1 = 1 makes the left and above placements below
                                    ' skip entirely.
                                    triangle32_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On rejection the piece goes back to triangle32_2's position
                                    ' and the handler exits. Enabled is not reset here.
                                    triangle32_1.Top = triangle32_2.Top
                                    triangle32_1.Left = triangle32_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The right-hand neighbour check runs only after a snap. A disabled even-suffix control
        ' counts as the neighbour only if its Left is exactly 30 px greater and its Top is equal.
        ' Its "g" key must then give couleur 3 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle32_1.Left + 30 = ctrl2.Left And triangle32_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre3g becomes the neighbour's operand on the second
                                        ' row, where it is paired with this piece's chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle32_1.Top = triangle32_2.Top
                                        triangle32_1.Left = triangle32_2.Left
                                        ' A rejection after the snap must re-enable the piece,
                                        ' because the snap disabled it. Otherwise it would stay
                                        ' marked as placed at triangle32_2's spot.
                                        triangle32_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The lower neighbour must sit exactly 53 px below with the same Left. Its "h" key must
        ' give couleur 1 or 4, and its number goes to chiffre4h for the third row, paired with
        ' chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                If triangle32_1.Top + 53 = ctrl3.Top And triangle32_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle32_1.Top = triangle32_2.Top
                                        triangle32_1.Left = triangle32_2.Left
                                        triangle32_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over odd-suffix names (1, 3, 5). Any disabled one at exactly this piece's
        ' Top and Left means the spot is already taken. This check runs whether or not a snap
        ' happened, and it exits before any result form opens or the counter changes.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is required because triangle32_1 itself is in this
                            ' scan (h = 32, i = 1). After its own snap it is disabled and at its
                            ' own position, so without the test every snap would be rejected.
                            If triangle32_1.Top = ctrl4.Top And triangle32_1.Left = ctrl4.Left And ctrl4.Name <> "triangle32_1" Then
                                triangle32_1.Enabled = True
                                triangle32_1.Top = triangle32_2.Top
                                triangle32_1.Left = triangle32_2.Left
                                triangle32_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul form is created and shown for each kept drop. Timer2 is started and
        ' valide is set to "1". The form's fields are filled after Show, so they change while the
        ' form is already visible.
        If trg1 = 1 Then

            Dim resultsont As New calculseul

            resultsont.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation selects the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":".
            ' Any other value leaves the first row's numbers and sign as calculseul creates them.
            If operation = 1 Then
                ' For "+", the anchor's value always goes first and this piece's value second.
                resultsont.chiffre1.Text = chiffre2d
                resultsont.chiffre2.Text = chiffre1g
                resultsont.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" (and ":" below), the operand that compares greater is put first.
                ' Example: chiffre2d 7 and chiffre1g 1 show as "7 - 1", never "1 - 7". When the
                ' two compare equal, chiffre1g goes first.
                If chiffre2d > chiffre1g Then
                    resultsont.chiffre1.Text = chiffre2d
                    resultsont.chiffre2.Text = chiffre1g
                Else
                    resultsont.chiffre1.Text = chiffre1g
                    resultsont.chiffre2.Text = chiffre2d
                End If
                resultsont.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For "x" the order is random. Rnd returns a value in [0, 1), so 2 * Rnd() + 1
                ' falls in [1, 3) and Int gives 1 or 2 with equal chance. A result of 1 keeps the
                ' anchor's value first. Randomize reseeds the generator each time.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    resultsont.chiffre1.Text = chiffre2d
                    resultsont.chiffre2.Text = chiffre1g
                Else
                    resultsont.chiffre1.Text = chiffre1g
                    resultsont.chiffre2.Text = chiffre2d
                End If
                resultsont.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    resultsont.chiffre1.Text = chiffre2d
                    resultsont.chiffre2.Text = chiffre1g
                Else
                    resultsont.chiffre1.Text = chiffre1g
                    resultsont.chiffre2.Text = chiffre2d
                End If
                resultsont.signe1.Text = ":"
            End If

            ' The second row is filled only when the right-hand neighbour matched. It pairs the
            ' neighbour's chiffre3g with this piece's chiffre1d, using the same sign and ordering
            ' rules as the first row.
            If trd1 = 1 Then


                If operation = 1 Then
                    resultsont.chiffre3.Text = chiffre3g
                    resultsont.chiffre4.Text = chiffre1d
                    resultsont.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        resultsont.chiffre3.Text = chiffre3g
                        resultsont.chiffre4.Text = chiffre1d
                    Else
                        resultsont.chiffre3.Text = chiffre1d
                        resultsont.chiffre4.Text = chiffre3g
                    End If
                    resultsont.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultsont.chiffre3.Text = chiffre3g
                        resultsont.chiffre4.Text = chiffre1d
                    Else
                        resultsont.chiffre3.Text = chiffre1d
                        resultsont.chiffre4.Text = chiffre3g
                    End If
                    resultsont.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        resultsont.chiffre3.Text = chiffre3g
                        resultsont.chiffre4.Text = chiffre1d
                    Else
                        resultsont.chiffre3.Text = chiffre1d
                        resultsont.chiffre4.Text = chiffre3g
                    End If
                    resultsont.signe2.Text = ":"
                End If

            End If


            ' The third row comes from the lower neighbour: chiffre4h paired with chiffre1b,
            ' ordered the same way.
            If trh1 = 1 Then


                If operation = 1 Then
                    resultsont.chiffre5.Text = chiffre4h
                    resultsont.chiffre6.Text = chiffre1b
                    resultsont.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        resultsont.chiffre5.Text = chiffre4h
                        resultsont.chiffre6.Text = chiffre1b
                    Else
                        resultsont.chiffre5.Text = chiffre1b
                        resultsont.chiffre6.Text = chiffre4h
                    End If
                    resultsont.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultsont.chiffre5.Text = chiffre4h
                        resultsont.chiffre6.Text = chiffre1b
                    Else
                        resultsont.chiffre5.Text = chiffre1b
                        resultsont.chiffre6.Text = chiffre4h
                    End If
                    resultsont.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        resultsont.chiffre5.Text = chiffre4h
                        resultsont.chiffre6.Text = chiffre1b
                    Else
                        resultsont.chiffre5.Text = chiffre1b
                        resultsont.chiffre6.Text = chiffre4h
                    End If
                    resultsont.signe3.Text = ":"
                End If

            End If

            ' A row with no matched neighbour shows "/" in both operands and in its answer box,
            ' and that answer box is disabled.
            If trd1 = 0 Then
                resultsont.chiffre3.Text = "/"
                resultsont.chiffre4.Text = "/"
                resultsont.resultat2.Text = "/"
                resultsont.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                resultsont.chiffre5.Text = "/"
                resultsont.chiffre6.Text = "/"
                resultsont.resultat3.Text = "/"
                resultsont.resultat3.Enabled = False
            End If

            ' When only the first row exists, total is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                resultsont.total.Text = "/"
                resultsont.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of a filled row gets the prefix
            ' nombrechiffre & " x". For example, nombrechiffre 3 gives "3 x". m1 and m2 are always
            ' set, while m3 to m6 are set only for rows that exist.
            If chiffremultiple = 1 Then

                resultsont.m1.Text = nombrechiffre & " x"
                resultsont.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    resultsont.m3.Text = nombrechiffre & " x"
                    resultsont.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then

                    resultsont.m5.Text = nombrechiffre & " x"
                    resultsont.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If


        ' The second placement is tried only when no anchor was found to the left. Here the piece
        ' sits 30 px left of the anchor, within ±10 px, and the anchor's "g" key must give couleur
        ' 3 or 4. Example: an anchor at Left 100 snaps the piece to Left 70.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle32_1.Top - ctrl.Top <= 10 And triangle32_1.Top - ctrl.Top >= -10 And triangle32_1.Left - (ctrl.Left - 30) <= 10 And triangle32_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre2g is the anchor's operand on the first row,
                                        ' paired with this piece's chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle32_1.Top = ctrl.Top
                                        triangle32_1.Left = ctrl.Left - 30
                                        triangle32_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this placement. This handler never
                                        ' clears it or reads it.
                                        gauche = 1
                                    Else
                                        triangle32_1.Top = triangle32_2.Top
                                        triangle32_1.Left = triangle32_2.Left
                                        ' As in the first placement, this rejection leaves Enabled
                                        ' untouched and skips the later placements.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The horizontal neighbour now sits exactly 30 px to the left of the snapped piece. It
            ' is checked through its "d" key with couleur 2 or 4, and its number goes to chiffre3d
            ' to pair with chiffre1g.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle32_1.Left - 30 = ctrl2.Left And triangle32_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle32_1.Top = triangle32_2.Top
                                            triangle32_1.Left = triangle32_2.Left
                                            triangle32_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The lower neighbour check is the same as in the first placement: exactly 53 px
            ' below, "h" key, couleur 1 or 4, value in chiffre4h.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If triangle32_1.Top + 53 = ctrl3.Top And triangle32_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle32_1.Top = triangle32_2.Top
                                            triangle32_1.Left = triangle32_2.Left
                                            triangle32_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same exact-position overlap check, applied to the left-hand snapped
            ' position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle32_1.Top = ctrl4.Top And triangle32_1.Left = ctrl4.Left And ctrl4.Name <> "triangle32_1" Then
                                    triangle32_1.Enabled = True
                                    triangle32_1.Top = triangle32_2.Top
                                    triangle32_1.Left = triangle32_2.Left
                                    triangle32_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The result form mirrors the first placement, except the first row pairs chiffre2g
            ' with chiffre1d and the second row pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then

                Dim resultsont1 As New calculseul

                resultsont1.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    resultsont1.chiffre1.Text = chiffre2g
                    resultsont1.chiffre2.Text = chiffre1d
                    resultsont1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        resultsont1.chiffre1.Text = chiffre2g
                        resultsont1.chiffre2.Text = chiffre1d
                    Else
                        resultsont1.chiffre1.Text = chiffre1d
                        resultsont1.chiffre2.Text = chiffre2g
                    End If
                    resultsont1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultsont1.chiffre1.Text = chiffre2g
                        resultsont1.chiffre2.Text = chiffre1d
                    Else
                        resultsont1.chiffre1.Text = chiffre1d
                        resultsont1.chiffre2.Text = chiffre2g
                    End If
                    resultsont1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        resultsont1.chiffre1.Text = chiffre2g
                        resultsont1.chiffre2.Text = chiffre1d
                    Else
                        resultsont1.chiffre1.Text = chiffre1d
                        resultsont1.chiffre2.Text = chiffre2g
                    End If
                    resultsont1.signe1.Text = ":"
                End If

                If trd2 = 1 Then

                    If operation = 1 Then
                        resultsont1.chiffre3.Text = chiffre3d
                        resultsont1.chiffre4.Text = chiffre1g
                        resultsont1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultsont1.chiffre3.Text = chiffre3d
                            resultsont1.chiffre4.Text = chiffre1g
                        Else
                            resultsont1.chiffre3.Text = chiffre1g
                            resultsont1.chiffre4.Text = chiffre3d
                        End If
                        resultsont1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultsont1.chiffre3.Text = chiffre3d
                            resultsont1.chiffre4.Text = chiffre1g
                        Else
                            resultsont1.chiffre3.Text = chiffre1g
                            resultsont1.chiffre4.Text = chiffre3d
                        End If
                        resultsont1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultsont1.chiffre3.Text = chiffre3d
                            resultsont1.chiffre4.Text = chiffre1g
                        Else
                            resultsont1.chiffre3.Text = chiffre1g
                            resultsont1.chiffre4.Text = chiffre3d
                        End If
                        resultsont1.signe2.Text = ":"
                    End If

                End If


                If trh2 = 1 Then

                    If operation = 1 Then
                        resultsont1.chiffre5.Text = chiffre4h
                        resultsont1.chiffre6.Text = chiffre1b
                        resultsont1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            resultsont1.chiffre5.Text = chiffre4h
                            resultsont1.chiffre6.Text = chiffre1b
                        Else
                            resultsont1.chiffre5.Text = chiffre1b
                            resultsont1.chiffre6.Text = chiffre4h
                        End If
                        resultsont1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultsont1.chiffre5.Text = chiffre4h
                            resultsont1.chiffre6.Text = chiffre1b
                        Else
                            resultsont1.chiffre5.Text = chiffre1b
                            resultsont1.chiffre6.Text = chiffre4h
                        End If
                        resultsont1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            resultsont1.chiffre5.Text = chiffre4h
                            resultsont1.chiffre6.Text = chiffre1b
                        Else
                            resultsont1.chiffre5.Text = chiffre1b
                            resultsont1.chiffre6.Text = chiffre4h
                        End If
                        resultsont1.signe3.Text = ":"
                    End If
                End If

                If trd2 = 0 Then
                    resultsont1.chiffre3.Text = "/"
                    resultsont1.chiffre4.Text = "/"
                    resultsont1.resultat2.Text = "/"
                    resultsont1.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    resultsont1.chiffre5.Text = "/"
                    resultsont1.chiffre6.Text = "/"
                    resultsont1.resultat3.Text = "/"
                    resultsont1.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    resultsont1.total.Text = "/"
                    resultsont1.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    resultsont1.m1.Text = nombrechiffre & " x"
                    resultsont1.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        resultsont1.m3.Text = nombrechiffre & " x"
                        resultsont1.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then

                        resultsont1.m5.Text = nombrechiffre & " x"
                        resultsont1.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If

        ' The third placement runs only when neither horizontal placement found an anchor. The
        ' test rearranges to Top ≈ ctrl.Top − 53 with Left within 10 px, which puts the piece
        ' above the anchor. Example: an anchor at Top 300, Left 100 and a release at Top 250, Left
        ' 104 give 250 − 300 + 53 = 3 and 4, so the piece snaps to Top 247, Left 100.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                If triangle32_1.Top - ctrl.Top + 53 <= 10 And triangle32_1.Top - ctrl.Top + 53 >= -10 And triangle32_1.Left - (ctrl.Left) <= 10 And triangle32_1.Left - (ctrl.Left) >= -10 Then
                                    ' The anchor's "h" key must give couleur 1 or 4. Its number
                                    ' goes to chiffre2h, which is paired on the first row with
                                    ' this piece's chiffre1b.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        triangle32_1.Top = ctrl.Top - 53
                                        triangle32_1.Left = ctrl.Left
                                        triangle32_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle32_1.Top = triangle32_2.Top
                                        triangle32_1.Left = triangle32_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In this placement the horizontal neighbours are checked on both sides. The one
            ' exactly 30 px left is tested by its "d" key with couleur 2 or 4 and goes into
            ' chiffre3d. The one exactly 30 px right, checked next, is tested by its "g" key with
            ' couleur 3 or 4. Both set trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle32_1.Left - 30 = ctrl2.Left And triangle32_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle32_1.Top = triangle32_2.Top
                                            triangle32_1.Left = triangle32_2.Left
                                            triangle32_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right-hand neighbour of the raised piece: same Top and exactly 30 px further right.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle32_1.Left + 30 = ctrl3.Left And triangle32_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle32_1.Top = triangle32_2.Top
                                            triangle32_1.Left = triangle32_2.Left
                                            triangle32_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap check for the raised position. A disabled odd-suffix piece already there
            ' sends this one back and re-enables it.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle32_1.Top = ctrl4.Top And triangle32_1.Left = ctrl4.Left And ctrl4.Name <> "triangle32_1" Then
                                    triangle32_1.Enabled = True
                                    triangle32_1.Top = triangle32_2.Top
                                    triangle32_1.Left = triangle32_2.Left
                                    triangle32_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This result form pairs chiffre2h with chiffre1b on the first row. The second row
            ' uses chiffre3d and chiffre1g whenever trd3 is set.
            If trg3 = 1 Then

                Dim resultsont3 As New calculseul

                resultsont3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    resultsont3.chiffre1.Text = chiffre2h
                    resultsont3.chiffre2.Text = chiffre1b
                    resultsont3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        resultsont3.chiffre1.Text = chiffre2h
                        resultsont3.chiffre2.Text = chiffre1b
                    Else
                        resultsont3.chiffre1.Text = chiffre1b
                        resultsont3.chiffre2.Text = chiffre2h
                    End If
                    resultsont3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultsont3.chiffre1.Text = chiffre2h
                        resultsont3.chiffre2.Text = chiffre1b
                    Else
                        resultsont3.chiffre1.Text = chiffre1b
                        resultsont3.chiffre2.Text = chiffre2h
                    End If
                    resultsont3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        resultsont3.chiffre1.Text = chiffre2h
                        resultsont3.chiffre2.Text = chiffre1b
                    Else
                        resultsont3.chiffre1.Text = chiffre1b
                        resultsont3.chiffre2.Text = chiffre2h
                    End If
                    resultsont3.signe1.Text = ":"
                End If

                If trd3 = 1 Then

                    If operation = 1 Then
                        resultsont3.chiffre3.Text = chiffre3d
                        resultsont3.chiffre4.Text = chiffre1g
                        resultsont3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultsont3.chiffre3.Text = chiffre3d
                            resultsont3.chiffre4.Text = chiffre1g
                        Else
                            resultsont3.chiffre3.Text = chiffre1g
                            resultsont3.chiffre4.Text = chiffre3d
                        End If
                        resultsont3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultsont3.chiffre3.Text = chiffre3d
                            resultsont3.chiffre4.Text = chiffre1g
                        Else
                            resultsont3.chiffre3.Text = chiffre1g
                            resultsont3.chiffre4.Text = chiffre3d
                        End If
                        resultsont3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultsont3.chiffre3.Text = chiffre3d
                            resultsont3.chiffre4.Text = chiffre1g
                        Else
                            resultsont3.chiffre3.Text = chiffre1g
                            resultsont3.chiffre4.Text = chiffre3d
                        End If
                        resultsont3.signe2.Text = ":"
                    End If

                End If


                ' The third row uses chiffre4h and chiffre1b and is filled only when trh3 is 1.
                If trh3 = 1 Then

                    If operation = 1 Then
                        resultsont3.chiffre5.Text = chiffre4h
                        resultsont3.chiffre6.Text = chiffre1b
                        resultsont3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            resultsont3.chiffre5.Text = chiffre4h
                            resultsont3.chiffre6.Text = chiffre1b
                        Else
                            resultsont3.chiffre5.Text = chiffre1b
                            resultsont3.chiffre6.Text = chiffre4h
                        End If
                        resultsont3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultsont3.chiffre5.Text = chiffre4h
                            resultsont3.chiffre6.Text = chiffre1b
                        Else
                            resultsont3.chiffre5.Text = chiffre1b
                            resultsont3.chiffre6.Text = chiffre4h
                        End If
                        resultsont3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            resultsont3.chiffre5.Text = chiffre4h
                            resultsont3.chiffre6.Text = chiffre1b
                        Else
                            resultsont3.chiffre5.Text = chiffre1b
                            resultsont3.chiffre6.Text = chiffre4h
                        End If
                        resultsont3.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then
                    resultsont3.chiffre3.Text = "/"
                    resultsont3.chiffre4.Text = "/"
                    resultsont3.resultat2.Text = "/"
                    resultsont3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    resultsont3.chiffre5.Text = "/"
                    resultsont3.chiffre6.Text = "/"
                    resultsont3.resultat3.Text = "/"
                    resultsont3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    resultsont3.total.Text = "/"
                    resultsont3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    resultsont3.m1.Text = nombrechiffre & " x"
                    resultsont3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        resultsont3.m3.Text = nombrechiffre & " x"
                        resultsont3.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then

                        resultsont3.m5.Text = nombrechiffre & " x"
                        resultsont3.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If


        ' Reached only when no check exited early. Any snapped placement counts as one accepted
        ' drop, which is added to compteurtriangle and shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        ' No anchor was within tolerance in any of the three placements, so the piece returns to
        ' triangle32_2's spot. Enabled is not changed, because nothing in this path disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle32_1.Top = triangle32_2.Top
            triangle32_1.Left = triangle32_2.Left

        End If

    End Sub

End Class
