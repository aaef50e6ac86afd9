' Handles the release of the draggable triangle28_5 piece on Panel1. A right click swaps it for
' triangle28_6. Otherwise the piece tries to snap against a piece already placed, and if it fits,
' it opens a calculseul form of arithmetic exercises built from the values on the touching edges.
' Attachment is tried in a fixed order: to the right of a placed even-numbered piece, else to its
' left, else above it. After a snap, the remaining sides are checked against further placed
' pieces. Colour and value lookups work through shared fields: couleur1 or chiffre is set,
' couleur_triangle or chiffrage is called, and couleur or chiffreg/chiffred/chiffreh is read back.
' A colour mismatch or an exact overlap sends the piece back to triangle28_2's position and leaves
' without opening the form or counting the piece.
Partial Public Class seul
    Inherits Form

    Private Sub triangle28_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle28_5.MouseUpEvent
        ' Button 2 hides this piece and shows triangle28_6, and the rest of the handler does not run
        ' for triangle28_5.
        If e.button = 2 Then
            triangle28_5.Visible = False
            triangle28_6.Visible = True
            triangle28_6.BringToFront()
            Exit Sub
        End If
        ' Releasing the left button ends the drag kept in _mouseDown; other buttons besides 2
        ' still go through the snapping logic without touching that flag.
        If e.button = 1 Then
            _mouseDown = False
        End If
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This piece's own edge values: chiffre1g is paired with a piece touching its left side,
        ' chiffre1d with one touching its right side, and chiffre1b with one 53 pixels below it.
        chiffre1g = 1
        chiffre1d = 8
        chiffre1b = 7
        ' Walks the names triangle1_2 to triangle61_6 with even suffixes only (2, 4, 6); each name
        ' is found by scanning all of Panel1.Controls, so this search makes 183 full passes over
        ' the panel.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must already be placed (Enabled = False) and sit higher than
                        ' socle1.Top minus one piece height; the neighbour scans further down do
                        ' not apply this height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 drops the "triangle" prefix, so triangle28_4
                            ' yields "coul28_4d"; a length of 12 is more than remains, so Mid
                            ' returns the whole suffix.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called only after couleur1 is set for this
                            ' candidate, and the test below reads couleur straight after, so this
                            ' order must be kept for every candidate.
                            couleur_triangle()

                            ' Accepts a drop within 10 pixels in each direction of the slot 30
                            ' pixels right of the anchor. For example, an anchor at Left 200, Top
                            ' 100 and the piece at Left 237, Top 95 give offsets 7 and -5, so the
                            ' piece snaps to Left 230, Top 100.
                            If triangle28_5.Top - ctrl.Top <= 10 And triangle28_5.Top - ctrl.Top >= -10 And triangle28_5.Left - (ctrl.Left + 30) <= 10 And triangle28_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' On the anchor's "d" side, couleur 3 or 4 is accepted; any other
                                ' value rejects the drop at once, even if another anchor might
                                ' have fitted.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage works from chiffre, and the anchor's right-side
                                    ' value is taken from chiffred afterwards for the first
                                    ' exercise line.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact anchor offset matters: the neighbour
                                    ' and overlap scans below compare positions with strict
                                    ' equality, not tolerance.
                                    triangle28_5.Top = ctrl.Top
                                    triangle28_5.Left = ctrl.Left + 30
                                    ' Disabling is how placed pieces are recognised by every scan
                                    ' here. The For Each is not left after a match, so a later
                                    ' anchor within tolerance would be tested against the new
                                    ' position.
                                    triangle28_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The piece has not been disabled on this path, so only its
                                    ' position is reset to triangle28_2's before leaving.
                                    triangle28_5.Top = triangle28_2.Top
                                    triangle28_5.Left = triangle28_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' After a snap, looks for a placed even-numbered piece exactly 30 pixels to the right on
        ' the same row.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle28_5.Left + 30 = ctrl2.Left And triangle28_5.Top = ctrl2.Top Then

                                    ' The right neighbour's "g" side must have couleur 1 or 4,
                                    ' mirroring the 3-or-4 rule used for a "d" side.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The right neighbour's value is kept in chiffre3g for the
                                        ' second exercise line, paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The snap already disabled the piece, so it is re-enabled
                                        ' as it returns; otherwise the later scans would treat it
                                        ' as a placed piece at triangle28_2's position.
                                        triangle28_5.Top = triangle28_2.Top
                                        triangle28_5.Left = triangle28_2.Left
                                        triangle28_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Looks for a placed piece exactly 53 pixels lower at the same Left. Its "h" side must
        ' have couleur 2 or 4, and its value goes to chiffre4h for pairing with chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle28_5.Top + 53 = ctrl3.Top And triangle28_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle28_5.Top = triangle28_2.Top
                                        triangle28_5.Left = triangle28_2.Left
                                        triangle28_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check against placed odd-numbered pieces (suffixes 1, 3, 5). That set includes
        ' this piece's own name, hence the Name test. The check runs even when trg1 is 0, so an
        ' exact overlap stops the method before the other modes are tried.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle28_5.Top = ctrl4.Top And triangle28_5.Left = ctrl4.Left And ctrl4.Name <> "triangle28_5" Then
                                ' Enabled is set both before and after the move; either assignment
                                ' alone leaves the piece enabled at triangle28_2's position.
                                triangle28_5.Enabled = True
                                triangle28_5.Top = triangle28_2.Top
                                triangle28_5.Left = triangle28_2.Left
                                triangle28_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' The form is opened only for a successful right-of-anchor attachment that passed every
        ' check above. Timer2 is started and valide.Text set to "1" at the same moment.
        If trg1 = 1 Then
            ' Each successful drop creates and shows a new calculseul instance; its labels are
            ' filled after Show, with numeric values converted implicitly to Text.
            Dim calculeur = New calculseul
            calculeur.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the exercise: 1 is addition in fixed order, 2 subtraction and 4
            ' division with the larger value first, and 3 multiplication in random order. In this
            ' mode the first line pairs the anchor's chiffre2d with chiffre1g.
            If operation = 1 Then
                calculeur.chiffre1.Text = chiffre2d
                calculeur.chiffre2.Text = chiffre1g
                calculeur.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The greater value by the > comparison is shown first. For example, chiffre2d 3
                ' and chiffre1g 1 display 3 - 1 rather than 1 - 3.
                If chiffre2d > chiffre1g Then
                    calculeur.chiffre1.Text = chiffre2d
                    calculeur.chiffre2.Text = chiffre1g
                Else
                    calculeur.chiffre1.Text = chiffre1g
                    calculeur.chiffre2.Text = chiffre2d
                End If
                calculeur.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 and picks which
                ' operand comes first; Randomize reseeds from the system timer before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculeur.chiffre1.Text = chiffre2d
                    calculeur.chiffre2.Text = chiffre1g
                Else
                    calculeur.chiffre1.Text = chiffre1g
                    calculeur.chiffre2.Text = chiffre2d
                End If

                calculeur.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculeur.chiffre1.Text = chiffre2d
                    calculeur.chiffre2.Text = chiffre1g
                Else
                    calculeur.chiffre1.Text = chiffre1g
                    calculeur.chiffre2.Text = chiffre2d
                End If
                calculeur.signe1.Text = ":"
            End If
            ' The second exercise line is filled only when a right neighbour matched, pairing its
            ' chiffre3g with this piece's chiffre1d under the same operation rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculeur.chiffre3.Text = chiffre3g
                    calculeur.chiffre4.Text = chiffre1d
                    calculeur.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculeur.chiffre3.Text = chiffre3g
                        calculeur.chiffre4.Text = chiffre1d
                    Else
                        calculeur.chiffre3.Text = chiffre1d
                        calculeur.chiffre4.Text = chiffre3g
                    End If
                    calculeur.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculeur.chiffre3.Text = chiffre3g
                        calculeur.chiffre4.Text = chiffre1d
                    Else
                        calculeur.chiffre3.Text = chiffre1d
                        calculeur.chiffre4.Text = chiffre3g
                    End If
                    calculeur.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculeur.chiffre3.Text = chiffre3g
                        calculeur.chiffre4.Text = chiffre1d
                    Else
                        calculeur.chiffre3.Text = chiffre1d
                        calculeur.chiffre4.Text = chiffre3g
                    End If
                    calculeur.signe2.Text = ":"
                End If
            End If
            ' The third line pairs the lower neighbour's chiffre4h with chiffre1b, again ordering
            ' by size for subtraction and division.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculeur.chiffre5.Text = chiffre4h
                    calculeur.chiffre6.Text = chiffre1b
                    calculeur.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculeur.chiffre5.Text = chiffre4h
                        calculeur.chiffre6.Text = chiffre1b
                    Else
                        calculeur.chiffre5.Text = chiffre1b
                        calculeur.chiffre6.Text = chiffre4h
                    End If
                    calculeur.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculeur.chiffre5.Text = chiffre4h
                        calculeur.chiffre6.Text = chiffre1b
                    Else
                        calculeur.chiffre5.Text = chiffre1b
                        calculeur.chiffre6.Text = chiffre4h
                    End If
                    calculeur.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculeur.chiffre5.Text = chiffre4h
                        calculeur.chiffre6.Text = chiffre1b
                    Else
                        calculeur.chiffre5.Text = chiffre1b
                        calculeur.chiffre6.Text = chiffre4h
                    End If
                    calculeur.signe3.Text = ":"
                End If
            End If


            ' A line without a matching neighbour shows "/" in its operands and answer, and its
            ' answer box is disabled. When both extra lines are unused, the total box is disabled
            ' too.
            If trd1 = 0 Then
                calculeur.chiffre3.Text = "/"
                calculeur.chiffre4.Text = "/"
                calculeur.resultat2.Text = "/"
                calculeur.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculeur.chiffre5.Text = "/"
                calculeur.chiffre6.Text = "/"
                calculeur.resultat3.Text = "/"
                calculeur.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                calculeur.total.Text = "/"
                calculeur.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand in use gets a label of nombrechiffre
            ' followed by " x". m3 to m6 are set only for lines whose neighbour matched.
            If chiffremultiple = 1 Then
                calculeur.m1.Text = nombrechiffre & " x"
                calculeur.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculeur.m3.Text = nombrechiffre & " x"
                    calculeur.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculeur.m5.Text = nombrechiffre & " x"
                    calculeur.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If
        ' Second mode, tried only when the piece did not attach to the right of an anchor: it may
        ' sit 30 pixels to the left of one instead.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Same 10-pixel tolerance, now centred on the slot at the anchor's
                                ' Left minus 30. For example, an anchor at Left 200 accepts a
                                ' piece Left from 160 to 180.
                                If triangle28_5.Top - ctrl.Top <= 10 And triangle28_5.Top - ctrl.Top >= -10 And triangle28_5.Left - (ctrl.Left - 30) <= 10 And triangle28_5.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The anchor's "g" side now touches the piece, so couleur 1 or
                                    ' 4 is required, and its value chiffre2g is later paired with
                                    ' chiffre1d.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle28_5.Top = ctrl.Top
                                        triangle28_5.Left = ctrl.Left - 30
                                        triangle28_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this mode, and nothing in
                                        ' this method resets it.
                                        gauche = 1
                                    Else
                                        triangle28_5.Top = triangle28_2.Top
                                        triangle28_5.Left = triangle28_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a placed piece exactly 30 pixels further left on the same row. Its "d"
            ' side needs couleur 3 or 4, and its value chiffre3d pairs with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle28_5.Left - 30 = ctrl2.Left And triangle28_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' As in the first mode, a mismatch after the snap
                                            ' re-enables the piece while sending it back.
                                            triangle28_5.Top = triangle28_2.Top
                                            triangle28_5.Left = triangle28_2.Left
                                            triangle28_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same lower-neighbour rule as in the first mode (53 pixels down, "h" side, couleur 2
            ' or 4), recorded in trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle28_5.Top + 53 = ctrl3.Top And triangle28_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle28_5.Top = triangle28_2.Top
                                            triangle28_5.Left = triangle28_2.Left
                                            triangle28_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same exact-position overlap check as in the first mode; it undoes the snap and skips
            ' the form and the counter.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle28_5.Top = ctrl4.Top And triangle28_5.Left = ctrl4.Left And ctrl4.Name <> "triangle28_5" Then
                                    triangle28_5.Enabled = True

                                    triangle28_5.Top = triangle28_2.Top
                                    triangle28_5.Left = triangle28_2.Left
                                    triangle28_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Builds the form for the left-of-anchor mode. The first line is chiffre2g with
            ' chiffre1d, the second chiffre3d with chiffre1g, and the third chiffre4h with
            ' chiffre1b, all under the same operation rules.
            If trg2 = 1 Then
                Dim calculeur = New calculseul
                calculeur.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculeur.chiffre1.Text = chiffre2g
                    calculeur.chiffre2.Text = chiffre1d
                    calculeur.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculeur.chiffre1.Text = chiffre2g
                        calculeur.chiffre2.Text = chiffre1d
                    Else
                        calculeur.chiffre1.Text = chiffre1d
                        calculeur.chiffre2.Text = chiffre2g
                    End If
                    calculeur.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Same coin flip as in the first mode, choosing which of chiffre2g and
                    ' chiffre1d is shown first.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculeur.chiffre1.Text = chiffre2g
                        calculeur.chiffre2.Text = chiffre1d
                    Else
                        calculeur.chiffre1.Text = chiffre1d
                        calculeur.chiffre2.Text = chiffre2g
                    End If
                    calculeur.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculeur.chiffre1.Text = chiffre2g
                        calculeur.chiffre2.Text = chiffre1d
                    Else
                        calculeur.chiffre1.Text = chiffre1d
                        calculeur.chiffre2.Text = chiffre2g
                    End If
                    calculeur.signe1.Text = ":"
                End If
                ' Filled only when a left neighbour matched; the "/" placeholders below cover the
                ' case where none did.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculeur.chiffre3.Text = chiffre3d
                        calculeur.chiffre4.Text = chiffre1g
                        calculeur.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculeur.chiffre3.Text = chiffre3d
                            calculeur.chiffre4.Text = chiffre1g
                        Else
                            calculeur.chiffre3.Text = chiffre1g
                            calculeur.chiffre4.Text = chiffre3d
                        End If
                        calculeur.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculeur.chiffre3.Text = chiffre3d
                            calculeur.chiffre4.Text = chiffre1g
                        Else
                            calculeur.chiffre3.Text = chiffre1g
                            calculeur.chiffre4.Text = chiffre3d
                        End If
                        calculeur.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculeur.chiffre3.Text = chiffre3d
                            calculeur.chiffre4.Text = chiffre1g
                        Else
                            calculeur.chiffre3.Text = chiffre1g
                            calculeur.chiffre4.Text = chiffre3d
                        End If
                        calculeur.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculeur.chiffre5.Text = chiffre4h
                        calculeur.chiffre6.Text = chiffre1b
                        calculeur.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculeur.chiffre5.Text = chiffre4h
                            calculeur.chiffre6.Text = chiffre1b
                        Else
                            calculeur.chiffre5.Text = chiffre1b
                            calculeur.chiffre6.Text = chiffre4h
                        End If
                        calculeur.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculeur.chiffre5.Text = chiffre4h
                            calculeur.chiffre6.Text = chiffre1b
                        Else
                            calculeur.chiffre5.Text = chiffre1b
                            calculeur.chiffre6.Text = chiffre4h
                        End If
                        calculeur.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculeur.chiffre5.Text = chiffre4h
                            calculeur.chiffre6.Text = chiffre1b
                        Else
                            calculeur.chiffre5.Text = chiffre1b
                            calculeur.chiffre6.Text = chiffre4h
                        End If
                        calculeur.signe3.Text = ":"
                    End If
                End If

                ' Placeholder and disabling rules identical to the first mode, keyed on trd2 and
                ' trh2.
                If trd2 = 0 Then
                    calculeur.chiffre3.Text = "/"
                    calculeur.chiffre4.Text = "/"
                    calculeur.resultat2.Text = "/"
                    calculeur.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculeur.chiffre5.Text = "/"
                    calculeur.chiffre6.Text = "/"
                    calculeur.resultat3.Text = "/"
                    calculeur.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculeur.total.Text = "/"
                    calculeur.total.Enabled = False
                End If
                ' Prefix labels follow the same rule as the first mode, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    calculeur.m1.Text = nombrechiffre & " x"
                    calculeur.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculeur.m3.Text = nombrechiffre & " x"
                        calculeur.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculeur.m5.Text = nombrechiffre & " x"
                        calculeur.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If
        ' Third mode, tried only when neither side attachment succeeded: the piece may sit
        ' directly above an anchor.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Adding 53 measures the piece against the slot 53 pixels above
                                ' the anchor. For example, an anchor at Top 300 and the piece at
                                ' Top 250 give 250 - 300 + 53 = 3, within tolerance, so the piece
                                ' snaps to Top 247 at the anchor's Left.
                                If triangle28_5.Top - ctrl.Top + 53 <= 10 And triangle28_5.Top - ctrl.Top + 53 >= -10 And triangle28_5.Left - ctrl.Left <= 10 And triangle28_5.Left - ctrl.Left >= -10 Then

                                    ' The anchor's "h" side must have couleur 2 or 4, and its
                                    ' value chiffre2h pairs with this piece's chiffre1b on the
                                    ' first line.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle28_5.Top = ctrl.Top - 53
                                        triangle28_5.Left = ctrl.Left
                                        triangle28_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle28_5.Top = triangle28_2.Top
                                        triangle28_5.Left = triangle28_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' After snapping above the anchor, checks for a placed piece exactly 30 pixels to the
            ' left. Its "d" side needs couleur 3 or 4, and a match stores chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle28_5.Left - 30 = ctrl2.Left And triangle28_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle28_5.Top = triangle28_2.Top
                                            triangle28_5.Left = triangle28_2.Left
                                            triangle28_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Also checks a placed piece exactly 30 pixels to the right. Its "g" side needs
            ' couleur 1 or 4, and a match sets the same trd3 flag and stores chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle28_5.Left + 30 = ctrl3.Left And triangle28_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle28_5.Top = triangle28_2.Top
                                            triangle28_5.Left = triangle28_2.Left
                                            triangle28_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same exact-position overlap check as in the other modes, run after the neighbour
            ' checks.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle28_5.Top = ctrl4.Top And triangle28_5.Left = ctrl4.Left And ctrl4.Name <> "triangle28_5" Then
                                    triangle28_5.Enabled = True

                                    triangle28_5.Top = triangle28_2.Top
                                    triangle28_5.Left = triangle28_2.Left
                                    triangle28_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Builds the form for the above-anchor mode. The first line pairs chiffre2h with
            ' chiffre1b, and the second line shows chiffre3d against chiffre1g whenever trd3 is 1.
            If trg3 = 1 Then
                Dim calculeur = New calculseul
                calculeur.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculeur.chiffre1.Text = chiffre2h
                    calculeur.chiffre2.Text = chiffre1b
                    calculeur.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculeur.chiffre1.Text = chiffre2h
                        calculeur.chiffre2.Text = chiffre1b
                    Else
                        calculeur.chiffre1.Text = chiffre1b
                        calculeur.chiffre2.Text = chiffre2h
                    End If
                    calculeur.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculeur.chiffre1.Text = chiffre2h
                        calculeur.chiffre2.Text = chiffre1b
                    Else
                        calculeur.chiffre1.Text = chiffre1b
                        calculeur.chiffre2.Text = chiffre2h
                    End If
                    calculeur.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculeur.chiffre1.Text = chiffre2h
                        calculeur.chiffre2.Text = chiffre1b
                    Else
                        calculeur.chiffre1.Text = chiffre1b
                        calculeur.chiffre2.Text = chiffre2h
                    End If
                    calculeur.signe1.Text = ":"
                End If
                ' The second line uses the same ordering rules as the other modes: larger first
                ' for "-" and ":", a coin flip for "x".
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculeur.chiffre3.Text = chiffre3d
                        calculeur.chiffre4.Text = chiffre1g
                        calculeur.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculeur.chiffre3.Text = chiffre3d
                            calculeur.chiffre4.Text = chiffre1g
                        Else
                            calculeur.chiffre3.Text = chiffre1g
                            calculeur.chiffre4.Text = chiffre3d
                        End If
                        calculeur.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculeur.chiffre3.Text = chiffre3d
                            calculeur.chiffre4.Text = chiffre1g
                        Else
                            calculeur.chiffre3.Text = chiffre1g
                            calculeur.chiffre4.Text = chiffre3d
                        End If
                        calculeur.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculeur.chiffre3.Text = chiffre3d
                            calculeur.chiffre4.Text = chiffre1g
                        Else
                            calculeur.chiffre3.Text = chiffre1g
                            calculeur.chiffre4.Text = chiffre3d
                        End If
                        calculeur.signe2.Text = ":"
                    End If
                End If
                ' The third line pairs chiffre4h with chiffre1b whenever trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculeur.chiffre5.Text = chiffre4h
                        calculeur.chiffre6.Text = chiffre1b
                        calculeur.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculeur.chiffre5.Text = chiffre4h
                            calculeur.chiffre6.Text = chiffre1b
                        Else
                            calculeur.chiffre5.Text = chiffre1b
                            calculeur.chiffre6.Text = chiffre4h
                        End If
                        calculeur.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculeur.chiffre5.Text = chiffre4h
                            calculeur.chiffre6.Text = chiffre1b
                        Else
                            calculeur.chiffre5.Text = chiffre1b
                            calculeur.chiffre6.Text = chiffre4h
                        End If
                        calculeur.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculeur.chiffre5.Text = chiffre4h
                            calculeur.chiffre6.Text = chiffre1b
                        Else
                            calculeur.chiffre5.Text = chiffre1b
                            calculeur.chiffre6.Text = chiffre4h
                        End If
                        calculeur.signe3.Text = ":"
                    End If
                End If

                ' Placeholder and disabling rules identical to the other modes, keyed on trd3 and
                ' trh3.
                If trd3 = 0 Then
                    calculeur.chiffre3.Text = "/"
                    calculeur.chiffre4.Text = "/"
                    calculeur.resultat2.Text = "/"
                    calculeur.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculeur.chiffre5.Text = "/"
                    calculeur.chiffre6.Text = "/"
                    calculeur.resultat3.Text = "/"
                    calculeur.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculeur.total.Text = "/"
                    calculeur.total.Enabled = False
                End If
                ' Prefix labels as in the other modes, with m3 and m4 tied to trd3 and m5 and m6
                ' to trh3.
                If chiffremultiple = 1 Then
                    calculeur.m1.Text = nombrechiffre & " x"
                    calculeur.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculeur.m3.Text = nombrechiffre & " x"
                        calculeur.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculeur.m5.Text = nombrechiffre & " x"
                        calculeur.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If
        ' The counter advances only when an attachment survived every check, since each rejection
        ' above exits before reaching this point; compteur shows the running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' With no attachment in any mode, the piece returns to triangle28_2's position and stays
        ' enabled, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle28_5.Top = triangle28_2.Top
            triangle28_5.Left = triangle28_2.Left

        End If
    End Sub


End Class
