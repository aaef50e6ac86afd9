' Handles the release of the draggable piece triangle38_5 on Panel1. A right-button release swaps
' it for triangle38_6. Any other release tries to fit it against triangles already placed, using
' its own fixed side values 4, 8 and 9 and three anchoring strategies tried in turn: to the right
' of, to the left of, then above a placed piece. Each strategy finds an anchor within 10 pixels,
' checks the colour code in couleur for the touching side, snaps the piece, probes exact neighbour
' positions and reads their values through chiffrage, then runs an overlap scan. A colour mismatch
' or an overlap puts the piece back at triangle38_2's position and ends the handler; a successful
' fit opens a new calculseul form with one arithmetic pair per touching side and raises the shared
' compteurtriangle counter.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs once per mouse release on triangle38_5. The trg, trd and trh flags, the chiffre fields,
    ''' couleur, couleur1 and chiffre are all shared state, overwritten on every call. The order is
    ''' always anchor scan, neighbour probes, overlap scan, then the exercise form, and any Exit Sub
    ''' on the way skips the form and the counter.
    ''' </summary>
    Private Sub triangle38_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle38_5.MouseUpEvent
        ' Button value 2 is the right button. The piece is hidden and triangle38_6 is shown and
        ' raised above its siblings, and the handler leaves before any placement logic, so a right
        ' release never moves, checks or counts anything.
        If e.button = 2 Then
            triangle38_5.Visible = False
            triangle38_6.Visible = True
            triangle38_6.BringToFront()
            Exit Sub
        End If
        ' A left release clears _mouseDown. The placement checks below run for any button but the
        ' right one.
        If e.button = 1 Then _mouseDown = False
        ' après la gestion des clics  
        ' résolution


        trg1 = 0
        ' All nine flags are cleared on every release, so nothing from an earlier drop leaks in.
        ' Per strategy, trg marks that an anchor was found, trd that a side neighbour was found,
        ' and trh that a lower neighbour was found.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the dragged piece's own values for its left, right and bottom sides. Each is
        ' used as the fixed partner of a neighbour's value when the exercise pairs are built, e.g.
        ' chiffre1g = 4 is paired with the value read on the anchor's right side.
        chiffre1g = 4
        chiffre1d = 8

        chiffre1b = 9

        'gauche
        For a = 1 To 61
            ' Only names ending in _2, _4 or _6 are probed as anchors, over rows 1 to 61. Each
            ' name is looked up by a full pass over Panel1's controls, which makes 183 passes per
            ' scan.
            For b = 2 To 6 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as an already placed piece. The Top limit
                        ' keeps only pieces whose top lies more than one piece height above
                        ' socle1; for example, with socle1.Top 500 and a height of 50, only pieces
                        ' with Top below 450 can serve as anchors.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 drops the 8-letter "triangle" prefix, so
                            ' "triangle12_4" gives "coul12_4d", the key for that piece's right
                            ' side.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur_triangle runs for every disabled candidate, before the
                            ' distance test. Only the couleur value left behind by a candidate
                            ' that passes the distance test is acted on.
                            Call couleur_triangle()
                            ' The drop must lie within 10 pixels, in both axes, of the spot 30
                            ' pixels right of the candidate. With the candidate at Left 200, Top
                            ' 100, a drop at Left 235, Top 95 gives differences of 5 and -5 and is
                            ' accepted.
                            If triangle38_5.Top - ctrl.Top <= 10 And triangle38_5.Top - ctrl.Top >= -10 And (triangle38_5.Left - (ctrl.Left + 30)) <= 10 And (triangle38_5.Left - (ctrl.Left + 30)) >= -10 Then
                                ' Codes 3 and 4 are accepted for the anchor's right side. Any
                                ' other code rejects the drop at once, even though the piece was
                                ' close enough.
                                If couleur = 3 Or couleur = 4 Then ' droite
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage is called with chiffre naming the side, and its
                                    ' result is then read from chiffred. That value becomes the
                                    ' first operand of the first exercise pair.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact grid position matters because every
                                    ' later neighbour probe compares coordinates with strict
                                    ' equality. In the example above, the piece lands at Left 230,
                                    ' Top 100.
                                    triangle38_5.Top = ctrl.Top
                                    triangle38_5.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. It then passes the
                                    ' Enabled = False filters in the overlap scan, which is why
                                    ' that scan excludes triangle38_5 by name.
                                    triangle38_5.Enabled = False
                                    trg1 = 1

                                Else
                                    ' On a colour mismatch the piece goes back to triangle38_2's
                                    ' position. Leaving the sub here skips the form and the
                                    ' counter, so a rejected drop is never counted.
                                    triangle38_5.Top = triangle38_2.Top
                                    triangle38_5.Left = triangle38_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next

            Next
        Next
        ' These probes run only once an anchor was accepted, and they look for a placed piece
        ' exactly 30 pixels to the right of the snapped position.
        If trg1 = 1 Then
            'droite
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour touches the dragged piece with its left side, so
                                ' its "g" key is the one looked up.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                Call couleur_triangle()
                                ' Exact equality only: with the piece snapped at Left 230, Top
                                ' 100, a neighbour counts only at Left 260, Top 100.
                                If (triangle38_5.Left + 30) = ctrl2.Left And triangle38_5.Top = ctrl2.Top Then
                                    ' Codes 2 and 4 are accepted for the neighbour's left side.
                                    ' Its value goes to chiffre3g, which is later paired with
                                    ' chiffre1d, the dragged piece's right value 8.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was disabled by the snap, so it is re-enabled
                                        ' on rejection to make it draggable again. The early exit
                                        ' also skips the remaining probes, the form and the
                                        ' counter.
                                        triangle38_5.Top = triangle38_2.Top
                                        triangle38_5.Left = triangle38_2.Left
                                        triangle38_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        ' This probes for a placed piece exactly 53 pixels below the snapped position in the same
        ' column. For a piece at Left 230, Top 100, that means Left 230, Top 153.
        If trg1 = 1 Then
            'haut
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                Call couleur_triangle()
                                If (triangle38_5.Top + 53) = ctrl3.Top And triangle38_5.Left = ctrl3.Left Then
                                    ' Codes 1 and 4 are accepted for the lower piece's "h" side.
                                    ' Its value in chiffre4h is later paired with chiffre1b, the
                                    ' dragged piece's bottom value 9.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle38_5.Top = triangle38_2.Top
                                        triangle38_5.Left = triangle38_2.Left
                                        triangle38_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        ' The overlap scan covers names ending in _1, _3 or _5. If any placed one sits at exactly
        ' the same position as triangle38_5, the drop is undone.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' triangle38_5 itself fits the _1/_3/_5 pattern, as row 38, suffix 5.
                            ' Once the snap has disabled it, it would match its own position
                            ' without this name test.
                            If triangle38_5.Top = ctrl4.Top And triangle38_5.Left = ctrl4.Left And ctrl4.Name <> "triangle38_5" Then
                                ' The piece ends up enabled and back at triangle38_2's spot. The
                                ' exit means an overlapping drop opens no form and raises no
                                ' counter, even if an anchor was found.
                                triangle38_5.Enabled = True
                                triangle38_5.Top = triangle38_2.Top
                                triangle38_5.Left = triangle38_2.Left
                                triangle38_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This branch is reached only when an anchor was accepted and no overlap was found. It
        ' builds the exercise from the values collected by the scans.
        If trg1 = 1 Then
            ' Each successful drop creates and shows a new, non-modal calculseul form. Its fields
            ' are filled right after Show, while it is already visible.
            Dim frm2 As New calculseul
            frm2.Show()

            ' The first pair always joins the anchor's value (chiffre2d) with the dragged piece's
            ' left value. The operation code picks the sign: 1 keeps a fixed order with "+".
            If operation = 1 Then
                frm2.chiffre1.Text = chiffre2d
                frm2.chiffre2.Text = chiffre1g
                frm2.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, whichever operand wins the > comparison is written first, so
                ' the difference is taken from the larger one. On a tie, chiffre1g is written
                ' first.
                If chiffre2d > chiffre1g Then
                    frm2.chiffre1.Text = chiffre2d
                    frm2.chiffre2.Text = chiffre1g
                Else
                    frm2.chiffre1.Text = chiffre1g
                    frm2.chiffre2.Text = chiffre2d
                End If
                frm2.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so 2 *
                ' Rnd() + 1 lies in [1, 3), and Int yields 1 or 2 with about equal odds, which
                ' picks the operand order for multiplication.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    frm2.chiffre1.Text = chiffre2d
                    frm2.chiffre2.Text = chiffre1g
                Else
                    frm2.chiffre1.Text = chiffre1g
                    frm2.chiffre2.Text = chiffre2d
                End If
                frm2.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction, shown with ":" as its
                ' sign.
                If chiffre2d > chiffre1g Then
                    frm2.chiffre1.Text = chiffre2d
                    frm2.chiffre2.Text = chiffre1g
                Else
                    frm2.chiffre1.Text = chiffre1g
                    frm2.chiffre2.Text = chiffre2d
                End If
                frm2.signe1.Text = ":"
            End If

            ' The second pair exists only when a right neighbour was found. It joins that
            ' neighbour's left value with the dragged piece's right value, using the same four
            ' operation rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    frm2.chiffre3.Text = chiffre3g
                    frm2.chiffre4.Text = chiffre1d
                    frm2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        frm2.chiffre3.Text = chiffre3g
                        frm2.chiffre4.Text = chiffre1d
                    Else
                        frm2.chiffre3.Text = chiffre1d
                        frm2.chiffre4.Text = chiffre3g
                    End If
                    frm2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        frm2.chiffre3.Text = chiffre3g
                        frm2.chiffre4.Text = chiffre1d
                    Else
                        frm2.chiffre3.Text = chiffre1d
                        frm2.chiffre4.Text = chiffre3g
                    End If
                    frm2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        frm2.chiffre3.Text = chiffre3g
                        frm2.chiffre4.Text = chiffre1d
                    Else
                        frm2.chiffre3.Text = chiffre1d
                        frm2.chiffre4.Text = chiffre3g
                    End If
                    frm2.signe2.Text = ":"
                End If
            End If

            ' The third pair exists only when a lower neighbour was found. It joins that piece's
            ' "h" value with the dragged piece's bottom value.
            If trh1 = 1 Then
                If operation = 1 Then
                    frm2.chiffre5.Text = chiffre4h
                    frm2.chiffre6.Text = chiffre1b
                    frm2.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        frm2.chiffre5.Text = chiffre4h
                        frm2.chiffre6.Text = chiffre1b
                    Else
                        frm2.chiffre5.Text = chiffre1b
                        frm2.chiffre6.Text = chiffre4h
                    End If
                    frm2.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        frm2.chiffre5.Text = chiffre4h
                        frm2.chiffre6.Text = chiffre1b
                    Else
                        frm2.chiffre5.Text = chiffre1b
                        frm2.chiffre6.Text = chiffre4h
                    End If
                    frm2.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        frm2.chiffre5.Text = chiffre4h
                        frm2.chiffre6.Text = chiffre1b
                    Else
                        frm2.chiffre5.Text = chiffre1b
                        frm2.chiffre6.Text = chiffre4h
                    End If
                    frm2.signe3.Text = ":"
                End If
            End If

            ' A missing pair shows "/" in its operand and result boxes. The result box is disabled
            ' so nothing can be typed into it.
            If trd1 = 0 Then
                frm2.chiffre3.Text = "/"
                frm2.chiffre4.Text = "/"
                frm2.resultat2.Text = "/"
                frm2.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                frm2.chiffre5.Text = "/"
                frm2.chiffre6.Text = "/"
                frm2.resultat3.Text = "/"
                frm2.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra pairs are missing, which leaves only
            ' the first pair.
            If trd1 = 0 And trh1 = 0 Then
                frm2.total.Text = "/"
                frm2.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label gets nombrechiffre followed by " x".
            ' m1 and m2 are always labelled; m3 to m6 are labelled only for the pairs that exist.
            If chiffremultiple = 1 Then
                frm2.m1.Text = nombrechiffre & " x"
                frm2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    frm2.m3.Text = nombrechiffre & " x"
                    frm2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    frm2.m5.Text = nombrechiffre & " x"
                    frm2.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' The second strategy runs only when no right-of-anchor fit was found. It tries to place
        ' the piece 30 pixels to the left of a placed piece instead.
        If trg1 = 0 Then
            'petit triangle bleu gauche
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                ' Here the dragged piece touches the anchor's left side, so the
                                ' anchor's "g" key is used.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                Call couleur_triangle()
                                ' The target spot is 30 pixels left of the candidate. With the
                                ' candidate at Left 200, Top 100, a drop at Left 165, Top 104
                                ' gives differences of -5 and 4 and is accepted, then snapped to
                                ' Left 170, Top 100.
                                If triangle38_5.Top - ctrl.Top <= 10 And triangle38_5.Top - ctrl.Top >= -10 And triangle38_5.Left - (ctrl.Left - 30) <= 10 And triangle38_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Codes 2 and 4 are accepted. The value read goes to chiffre2g
                                    ' and is later paired with chiffre1d, since the piece's right
                                    ' side meets the anchor.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle38_5.Top = ctrl.Top
                                        triangle38_5.Left = ctrl.Left - 30
                                        triangle38_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path. Nothing in this
                                        ' handler resets it.
                                        gauche = 1
                                    Else
                                        triangle38_5.Top = triangle38_2.Top
                                        triangle38_5.Left = triangle38_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next
            ' This probes for a placed piece exactly 30 pixels to the left of the snapped
            ' position, checked on its "d" side. With the piece at Left 170, Top 100, that means
            ' Left 140, Top 100.
            If trg2 = 1 Then
                'droite
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If (triangle38_5.Left - 30) = ctrl2.Left And triangle38_5.Top = ctrl2.Top Then
                                        ' Codes 3 and 4 are accepted. The neighbour's value goes
                                        ' to chiffre3d and is later paired with chiffre1g, the
                                        ' dragged piece's left value 4.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The snapped piece is re-enabled and returned to
                                            ' triangle38_2's spot. The exit skips the rest of the
                                            ' handler.
                                            triangle38_5.Top = triangle38_2.Top
                                            triangle38_5.Left = triangle38_2.Left
                                            triangle38_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' This is the same lower-neighbour probe as in the first strategy: exactly 53 pixels
            ' below, same Left, "h" codes 1 or 4, value in chiffre4h.
            If trg2 = 1 Then
                'haut
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    Call couleur_triangle()
                                    If (triangle38_5.Top + 53) = ctrl3.Top And triangle38_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle38_5.Top = triangle38_2.Top
                                            triangle38_5.Left = triangle38_2.Left
                                            triangle38_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' The same overlap scan as before. It must run after the snap so the piece's final
            ' position is the one that is compared.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle38_5.Top = ctrl4.Top And triangle38_5.Left = ctrl4.Left And ctrl4.Name <> "triangle38_5" Then
                                    triangle38_5.Enabled = True
                                    triangle38_5.Top = triangle38_2.Top
                                    triangle38_5.Left = triangle38_2.Left
                                    triangle38_5.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' The exercise for a left-of-anchor fit pairs chiffre2g with chiffre1d, then chiffre3d
            ' with chiffre1g, then chiffre4h with chiffre1b. It uses the same operation rules as
            ' the first strategy.
            If trg2 = 1 Then
                Dim frm2 As New calculseul
                frm2.Show()

                If operation = 1 Then
                    frm2.chiffre1.Text = chiffre2g
                    frm2.chiffre2.Text = chiffre1d
                    frm2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        frm2.chiffre1.Text = chiffre2g
                        frm2.chiffre2.Text = chiffre1d
                    Else
                        frm2.chiffre1.Text = chiffre1d
                        frm2.chiffre2.Text = chiffre2g
                    End If
                    frm2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        frm2.chiffre1.Text = chiffre2g
                        frm2.chiffre2.Text = chiffre1d
                    Else
                        frm2.chiffre1.Text = chiffre1d
                        frm2.chiffre2.Text = chiffre2g
                    End If
                    frm2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        frm2.chiffre1.Text = chiffre2g
                        frm2.chiffre2.Text = chiffre1d
                    Else
                        frm2.chiffre1.Text = chiffre1d
                        frm2.chiffre2.Text = chiffre2g
                    End If
                    frm2.signe1.Text = ":"
                End If

                ' The second pair exists only when a piece was found 30 pixels to the left, so
                ' trd2 is 1.
                If trd2 = 1 Then
                    If operation = 1 Then
                        frm2.chiffre3.Text = chiffre3d
                        frm2.chiffre4.Text = chiffre1g
                        frm2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            frm2.chiffre3.Text = chiffre3d
                            frm2.chiffre4.Text = chiffre1g
                        Else
                            frm2.chiffre3.Text = chiffre1g
                            frm2.chiffre4.Text = chiffre3d
                        End If
                        frm2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            frm2.chiffre3.Text = chiffre3d
                            frm2.chiffre4.Text = chiffre1g
                        Else
                            frm2.chiffre3.Text = chiffre1g
                            frm2.chiffre4.Text = chiffre3d
                        End If
                        frm2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            frm2.chiffre3.Text = chiffre3d
                            frm2.chiffre4.Text = chiffre1g
                        Else
                            frm2.chiffre3.Text = chiffre1g
                            frm2.chiffre4.Text = chiffre3d
                        End If
                        frm2.signe2.Text = ":"
                    End If
                End If

                ' The third pair exists only when a lower piece was found, so trh2 is 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        frm2.chiffre5.Text = chiffre4h
                        frm2.chiffre6.Text = chiffre1b
                        frm2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            frm2.chiffre5.Text = chiffre4h
                            frm2.chiffre6.Text = chiffre1b
                        Else
                            frm2.chiffre5.Text = chiffre1b
                            frm2.chiffre6.Text = chiffre4h
                        End If
                        frm2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            frm2.chiffre5.Text = chiffre4h
                            frm2.chiffre6.Text = chiffre1b
                        Else
                            frm2.chiffre5.Text = chiffre1b
                            frm2.chiffre6.Text = chiffre4h
                        End If
                        frm2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            frm2.chiffre5.Text = chiffre4h
                            frm2.chiffre6.Text = chiffre1b
                        Else
                            frm2.chiffre5.Text = chiffre1b
                            frm2.chiffre6.Text = chiffre4h
                        End If
                        frm2.signe3.Text = ":"
                    End If
                End If

                ' Missing pairs are shown as "/" with disabled result boxes, exactly as in the
                ' first strategy.
                If trd2 = 0 Then
                    frm2.chiffre3.Text = "/"
                    frm2.chiffre4.Text = "/"
                    frm2.resultat2.Text = "/"
                    frm2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    frm2.chiffre5.Text = "/"
                    frm2.chiffre6.Text = "/"
                    frm2.resultat3.Text = "/"
                    frm2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    frm2.total.Text = "/"
                    frm2.total.Enabled = False
                End If
                ' The nombrechiffre labels follow the same rule: m1 and m2 always, and the others
                ' only for pairs that exist.
                If chiffremultiple = 1 Then
                    frm2.m1.Text = nombrechiffre & " x"
                    frm2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        frm2.m3.Text = nombrechiffre & " x"
                        frm2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        frm2.m5.Text = nombrechiffre & " x"
                        frm2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' The third strategy runs only when neither side fit succeeded. It tries to place the
        ' piece directly above a placed piece, in the same column.
        If trg1 = 0 And trg2 = 0 Then
            'petit triangle bleu haut
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The dragged piece's bottom meets the anchor's top, so the
                                ' anchor's "h" key is used.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                Call couleur_triangle()
                                ' The test keeps the piece's Top within 10 of a spot 53 above the
                                ' candidate. With the candidate at Top 300 and the piece at Top
                                ' 250, the expression gives 250 - 300 + 53 = 3 and the drop is
                                ' accepted.
                                If triangle38_5.Top - ctrl.Top + 53 <= 10 And triangle38_5.Top - ctrl.Top + 53 >= -10 And triangle38_5.Left - ctrl.Left <= 10 And triangle38_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then ' haut
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        ' The snap puts the piece exactly 53 above the anchor, so
                                        ' the exact-equality probes that follow can match.
                                        triangle38_5.Top = ctrl.Top - 53
                                        triangle38_5.Left = ctrl.Left
                                        triangle38_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle38_5.Top = triangle38_2.Top
                                        triangle38_5.Left = triangle38_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next
            ' This probes for a piece exactly 30 pixels to the left, on its "d" side, with codes 3
            ' or 4. Its value goes to chiffre3d and trd3 is set.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If (triangle38_5.Left - 30) = ctrl2.Left And triangle38_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle38_5.Top = triangle38_2.Top
                                            triangle38_5.Left = triangle38_2.Left
                                            triangle38_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next

            End If
            ' This probes for a piece exactly 30 pixels to the right, on its "g" side, with codes
            ' 2 or 4. Its value goes to chiffre3g and trd3 is set, the same flag as the left
            ' probe.
            If trg3 = 1 Then
                'gauche
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    Call couleur_triangle()
                                    If (triangle38_5.Left + 30) = ctrl3.Left And triangle38_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle38_5.Top = triangle38_2.Top
                                            triangle38_5.Left = triangle38_2.Left
                                            triangle38_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next

            End If
            ' The same overlap scan, run against the position above the anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle38_5.Top = ctrl4.Top And triangle38_5.Left = ctrl4.Left And ctrl4.Name <> "triangle38_5" Then
                                    triangle38_5.Enabled = True
                                    triangle38_5.Top = triangle38_2.Top
                                    triangle38_5.Left = triangle38_2.Left
                                    triangle38_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The first pair for an above-anchor fit joins the anchor's top value chiffre2h with
            ' the dragged piece's bottom value chiffre1b.
            If trg3 = 1 Then
                Dim frm2 As New calculseul
                frm2.Show()

                If operation = 1 Then
                    frm2.chiffre1.Text = chiffre2h
                    frm2.chiffre2.Text = chiffre1b
                    frm2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        frm2.chiffre1.Text = chiffre2h
                        frm2.chiffre2.Text = chiffre1b
                    Else
                        frm2.chiffre1.Text = chiffre1b
                        frm2.chiffre2.Text = chiffre2h
                    End If
                    frm2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        frm2.chiffre1.Text = chiffre2h
                        frm2.chiffre2.Text = chiffre1b
                    Else
                        frm2.chiffre1.Text = chiffre1b
                        frm2.chiffre2.Text = chiffre2h
                    End If
                    frm2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        frm2.chiffre1.Text = chiffre2h
                        frm2.chiffre2.Text = chiffre1b
                    Else
                        frm2.chiffre1.Text = chiffre1b
                        frm2.chiffre2.Text = chiffre2h
                    End If
                    frm2.signe1.Text = ":"
                End If

                ' The second pair is built from chiffre3d and chiffre1g whenever trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        frm2.chiffre3.Text = chiffre3d
                        frm2.chiffre4.Text = chiffre1g
                        frm2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            frm2.chiffre3.Text = chiffre3d
                            frm2.chiffre4.Text = chiffre1g
                        Else
                            frm2.chiffre3.Text = chiffre1g
                            frm2.chiffre4.Text = chiffre3d
                        End If
                        frm2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            frm2.chiffre3.Text = chiffre3d
                            frm2.chiffre4.Text = chiffre1g
                        Else
                            frm2.chiffre3.Text = chiffre1g
                            frm2.chiffre4.Text = chiffre3d
                        End If
                        frm2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            frm2.chiffre3.Text = chiffre3d
                            frm2.chiffre4.Text = chiffre1g
                        Else
                            frm2.chiffre3.Text = chiffre1g
                            frm2.chiffre4.Text = chiffre3d
                        End If
                        frm2.signe2.Text = ":"
                    End If
                End If

                ' The third pair is built only when trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        frm2.chiffre5.Text = chiffre4h
                        frm2.chiffre6.Text = chiffre1b
                        frm2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            frm2.chiffre5.Text = chiffre4h
                            frm2.chiffre6.Text = chiffre1b
                        Else
                            frm2.chiffre5.Text = chiffre1b
                            frm2.chiffre6.Text = chiffre4h
                        End If
                        frm2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            frm2.chiffre5.Text = chiffre4h
                            frm2.chiffre6.Text = chiffre1b
                        Else
                            frm2.chiffre5.Text = chiffre1b
                            frm2.chiffre6.Text = chiffre4h
                        End If
                        frm2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            frm2.chiffre5.Text = chiffre4h
                            frm2.chiffre6.Text = chiffre1b
                        Else
                            frm2.chiffre5.Text = chiffre1b
                            frm2.chiffre6.Text = chiffre4h
                        End If
                        frm2.signe3.Text = ":"
                    End If
                End If

                ' Missing pairs are shown as "/" with disabled boxes, as in the other strategies.
                If trd3 = 0 Then
                    frm2.chiffre3.Text = "/"
                    frm2.chiffre4.Text = "/"
                    frm2.resultat2.Text = "/"
                    frm2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    frm2.chiffre5.Text = "/"
                    frm2.chiffre6.Text = "/"
                    frm2.resultat3.Text = "/"
                    frm2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    frm2.total.Text = "/"
                    frm2.total.Enabled = False
                End If
                ' The nombrechiffre labels are set only for the pairs that are shown.
                If chiffremultiple = 1 Then
                    frm2.m1.Text = nombrechiffre & " x"
                    frm2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        frm2.m3.Text = nombrechiffre & " x"
                        frm2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        frm2.m5.Text = nombrechiffre & " x"
                        frm2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' The counter rises by one for each accepted placement and is shown in compteur. Every
        ' rejection path leaves the sub before reaching this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            Me.compteur.Text = compteurtriangle
        End If
        ' When no anchor lay within reach, the piece returns to triangle38_2's spot. No snap
        ' happened in this case, so its Enabled state is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle38_5.Top = triangle38_2.Top
            triangle38_5.Left = triangle38_2.Left
        End If
    End Sub

End Class
