' Fits a dragged piece on Panel1 against pieces already placed there when the mouse is released,
' then opens a calculseul form built from the numbers on the touching edges. Three anchorings are
' tried in order: to the right of a placed piece, to its left, then above it. Each later anchoring
' runs only if no earlier one snapped. After a snap, the other neighbours are checked at exact
' pixel offsets, overlaps are rejected, and the form rows are filled. Form fields carry state
' through couleur_triangle and chiffrage, so the order of set couleur1, call couleur_triangle,
' read couleur, and of set chiffre, call chiffrage, read chiffred/chiffreg/chiffreh, must be kept;
' a rejected or unmatched drop returns the piece to triangle7_2's position.
Imports System.Math

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' e.Button is compared as a number, with 1 and 2 as the only values tested. Any other value
    ''' skips the right-button swap and still runs the whole fitting logic below.
    ''' </summary>
    Private Sub triangle7_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle7_3.MouseUpEvent
        ' 2 is the right button; it swaps this piece for triangle7_4. The placement checks below do
        ' not run.
        If e.Button = 2 Then
            triangle7_3.Visible = False
            triangle7_4.Visible = True
            ' BringToFront raises triangle7_4 in Panel1's z-order, so it is drawn above the now
            ' hidden piece at the same spot.
            triangle7_4.BringToFront()
            Exit Sub
        End If
        If e.Button = 1 Then
            ' _mouseDown is cleared only for the left button. Other non-right buttons fall through
            ' with the flag unchanged.
            _mouseDown = False
        End If
        ' The trg, trd and trh flags are form fields that outlive the call, and every later block
        ' branches on them. They must be zeroed here so a previous drop cannot leak into this one.
        ' The suffix 1, 2 or 3 names the anchoring: right of, left of, above.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own numbers. chiffre1g is always paired with whatever touches its
        ' left side, chiffre1d with its right side, and chiffre1b with the piece below it.
        chiffre1g = 2
        chiffre1d = 3
        chiffre1b = 5

        ' First anchoring, with this piece to the right of a placed piece. The scan covers names
        ' triangle1_2 to triangle61_6 with second index 2, 4 or 6, and compares each name against
        ' every control on Panel1. It does not stop at the first match, so a later matching piece
        ' snaps this one again.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                triangle = "triangle" + a.ToString() + "_" + b.ToString
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Only placed (disabled) pieces sitting higher than socle1.Top minus one
                        ' piece height can serve as anchors. The neighbour scans further down have
                        ' no such height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight characters of "triangle", so
                            ' "triangle12_4" gives "coul12_4d". couleur is read right after
                            ' couleur_triangle runs with this key.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' Accepts a drop within 10 pixels either way of the spot 30 pixels
                            ' right of the anchor. For example, an anchor at Left 100, Top 200
                            ' accepts this piece at Left 120 to 140 and Top 190 to 210.
                            If triangle7_3.Top - ctrl.Top <= 10 And triangle7_3.Top - ctrl.Top >= -10 And triangle7_3.Left - (ctrl.Left + 30) <= 10 And triangle7_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colours 1 and 4 allow the join on this edge. Any other colour
                                ' sends the piece back and ends the handler before the counter
                                ' update. Enabled is not touched because the piece has not yet
                                ' been snapped in this branch.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                Else
                                    triangle7_3.Top = triangle7_2.Top
                                    triangle7_3.Left = triangle7_2.Left
                                    Exit Sub

                                End If
                                ' chiffrage runs with chiffre just set, and its result is taken
                                ' from chiffred. It is copied to chiffre2d at once, because later
                                ' chiffrage calls overwrite the shared result fields.
                                chiffrage()
                                chiffre2d = chiffred
                                ' The snap is exact: the same Top and 30 pixels right. This lets
                                ' the neighbour checks below use whole-pixel equality. Disabling
                                ' the piece marks it as placed, the same state the scans look for
                                ' in other pieces.
                                triangle7_3.Top = ctrl.Top
                                triangle7_3.Left = ctrl.Left + 30
                                triangle7_3.Enabled = False
                                trg1 = 1

                            End If

                        End If

                    End If
                Next
            Next

        Next
        ' Right-neighbour check, run only after a snap. It looks for a placed piece whose Left is
        ' exactly 30 greater at the same Top. That piece's g edge must have colour 2 or 4, and its
        ' number becomes chiffre3g.
        If trg1 = 1 Then
            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" + c.ToString() + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                ' Exact equality, not a tolerance window: a neighbour placed even
                                ' one pixel off is ignored rather than rejected.
                                If triangle7_3.Left + 30 = ctrl2.Left And triangle7_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                    Else
                                        triangle7_3.Top = triangle7_2.Top
                                        triangle7_3.Left = triangle7_2.Left
                                        ' The snap above disabled the piece, so a colour mismatch
                                        ' here must undo that as well as the move. Otherwise the
                                        ' piece would stay locked at its home spot.
                                        triangle7_3.Enabled = True
                                        Exit Sub

                                    End If
                                    chiffrage()
                                    ' chiffre3g is copied straight after chiffrage, before the
                                    ' bottom check calls chiffrage again.
                                    chiffre3g = chiffreg
                                    trd1 = 1

                                End If

                            End If
                        End If
                    Next
                Next

            Next
        End If
        ' Bottom-neighbour check: a placed piece exactly 53 pixels lower at the same Left. Its h
        ' edge needs colour 3 or 4, and its number goes to chiffre4h.
        If trg1 = 1 Then
            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" + f.ToString() + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()

                                If triangle7_3.Top + 53 = ctrl3.Top And triangle7_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                    Else
                                        triangle7_3.Top = triangle7_2.Top
                                        triangle7_3.Left = triangle7_2.Left
                                        triangle7_3.Enabled = True
                                        Exit Sub

                                    End If
                                    chiffrage()
                                    chiffre4h = chiffreh
                                    trh1 = 1

                                End If

                            End If
                        End If
                    Next
                Next

            Next
        End If

        ' Overlap check, run whatever the snap outcome. A placed piece with second index 1, 3 or 5
        ' at exactly this piece's Top and Left forces it back. This piece's own name also has an
        ' odd index, so it is excluded explicitly.
        For h = 1 To 61

            For i = 1 To 5 Step 2

                triangle4 = "triangle" + h.ToString() + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Returning here exits before any form is opened, so an overlapping
                            ' snap produces no exercise and no counter increment.
                            If triangle7_3.Top = ctrl4.Top And triangle7_3.Left = ctrl4.Left And ctrl4.Name <> "triangle7_3" Then
                                triangle7_3.Enabled = True
                                triangle7_3.Top = triangle7_2.Top
                                triangle7_3.Left = triangle7_2.Left
                                triangle7_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next

        Next
        ' Opens a new calculseul form for each successful snap and fills up to three rows. Row 1
        ' pairs the anchor's number with chiffre1g. Row 2 pairs the right neighbour's number with
        ' chiffre1d. Row 3 pairs the bottom neighbour's number with chiffre1b.
        If trg1 = 1 Then
            Dim ver As New calculseul()
            ver.Show()
            ' operation picks the sign. With 1 the order is fixed and the sign is "+". With 2
            ' ("-") and 4 (":") the operand that compares greater goes first. With 3 ("x") the
            ' order is chosen at random.
            If operation = 1 Then
                ver.chiffre1.Text = chiffre2d
                ver.chiffre2.Text = chiffre1g
                ver.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For example, chiffre2d = 7 with chiffre1g = 2 shows 7 and 2. chiffre2d = 1 shows
                ' 2 and 1, so the first operand is never the smaller one.
                If chiffre2d > chiffre1g Then
                    ver.chiffre1.Text = chiffre2d
                    ver.chiffre2.Text = chiffre1g
                Else
                    ver.chiffre1.Text = chiffre1g
                    ver.chiffre2.Text = chiffre2d
                End If
                ver.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with about equal chance. For example, Rnd 0.73 gives 2.46, then 2, which
                ' puts chiffre1g first.
                mul = Int(((2 - 1 + 1) * Rnd()) + 1)
                If mul = 1 Then
                    ver.chiffre1.Text = chiffre2d
                    ver.chiffre2.Text = chiffre1g
                Else
                    ver.chiffre1.Text = chiffre1g
                    ver.chiffre2.Text = chiffre2d
                End If
                ver.signe1.Text = "x"

            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    ver.chiffre1.Text = chiffre2d
                    ver.chiffre2.Text = chiffre1g
                Else
                    ver.chiffre1.Text = chiffre1g
                    ver.chiffre2.Text = chiffre2d
                End If
                ver.signe1.Text = ":"

            End If


            ' Row 2 is filled only when a right neighbour matched. Otherwise the "/" block further
            ' down blanks it.
            If trd1 = 1 Then
                If operation = 1 Then
                    ver.chiffre3.Text = chiffre3g
                    ver.chiffre4.Text = chiffre1d
                    ver.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        ver.chiffre3.Text = chiffre3g
                        ver.chiffre4.Text = chiffre1d
                    Else
                        ver.chiffre3.Text = chiffre1d
                        ver.chiffre4.Text = chiffre3g
                    End If
                    ver.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(((2 - 1 + 1) * Rnd()) + 1)
                    If mul = 1 Then
                        ver.chiffre3.Text = chiffre3g
                        ver.chiffre4.Text = chiffre1d
                    Else
                        ver.chiffre3.Text = chiffre1d
                        ver.chiffre4.Text = chiffre3g
                    End If
                    ver.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        ver.chiffre3.Text = chiffre3g
                        ver.chiffre4.Text = chiffre1d
                    Else
                        ver.chiffre3.Text = chiffre1d
                        ver.chiffre4.Text = chiffre3g
                    End If
                    ver.signe2.Text = ":"

                End If

            End If

            ' Row 3 uses the bottom neighbour's number from chiffre4h, with the same sign rules as
            ' the other rows.
            If trh1 = 1 Then
                If operation = 1 Then
                    ver.chiffre5.Text = chiffre4h
                    ver.chiffre6.Text = chiffre1b
                    ver.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        ver.chiffre5.Text = chiffre4h
                        ver.chiffre6.Text = chiffre1b
                    Else
                        ver.chiffre5.Text = chiffre1b
                        ver.chiffre6.Text = chiffre4h
                    End If
                    ver.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(((2 - 1 + 1) * Rnd()) + 1)
                    If mul = 1 Then
                        ver.chiffre5.Text = chiffre4h
                        ver.chiffre6.Text = chiffre1b
                    Else
                        ver.chiffre5.Text = chiffre1b
                        ver.chiffre6.Text = chiffre4h
                    End If
                    ver.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        ver.chiffre5.Text = chiffre4h
                        ver.chiffre6.Text = chiffre1b
                    Else
                        ver.chiffre5.Text = chiffre1b
                        ver.chiffre6.Text = chiffre4h
                    End If
                    ver.signe3.Text = ":"

                End If

            End If
            ' A row without a neighbour shows "/" in both operands and its answer box, and that
            ' box is disabled so it cannot be filled in.
            If trd1 = 0 Then
                ver.chiffre3.Text = "/"
                ver.chiffre4.Text = "/"
                ver.resultat2.Text = "/"
                ver.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                ver.chiffre5.Text = "/"
                ver.chiffre6.Text = "/"
                ver.resultat3.Text = "/"
                ver.resultat3.Enabled = False
            End If
            ' With neither extra row present, only row 1 remains, and the total box is blanked and
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                ver.total.Text = "/"
                ver.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand shown gets the label nombrechiffre & " x";
            ' for example, nombrechiffre 3 gives "3 x". Labels of rows without a neighbour are
            ' left unchanged.
            If chiffremultiple = 1 Then
                ver.m1.Text = nombrechiffre & " x"
                ver.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    ver.m3.Text = nombrechiffre & " x"
                    ver.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    ver.m5.Text = nombrechiffre & " x"
                    ver.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second anchoring, tried only when the right-side snap found nothing. This piece goes 30
        ' pixels left of an anchor, matched on the anchor's g key with colour 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" + a.ToString() + "_" + b.ToString
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The window is ±10 pixels around (ctrl.Top, ctrl.Left - 30). For
                                ' example, an anchor at Left 100 accepts this piece at Left 60 to
                                ' 80 and snaps it to 70.
                                If triangle7_3.Top - ctrl.Top <= 10 And triangle7_3.Top - ctrl.Top >= -10 And triangle7_3.Left - (ctrl.Left - 30) <= 10 And triangle7_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                    Else
                                        triangle7_3.Top = triangle7_2.Top
                                        triangle7_3.Left = triangle7_2.Left
                                        Exit Sub

                                    End If
                                    chiffrage()
                                    chiffre2g = chiffreg
                                    triangle7_3.Top = ctrl.Top
                                    triangle7_3.Left = ctrl.Left - 30
                                    triangle7_3.Enabled = False
                                    trg2 = 1
                                    ' gauche is set only by this left-side snap, and this handler
                                    ' never reads it back.
                                    gauche = 1

                                End If
                            End If

                        End If
                    Next
                Next

            Next
            ' Here the anchor is 30 pixels to the right, so the sideways check looks the other
            ' way. It wants a placed piece exactly 30 pixels left, matched on its d key with
            ' colour 1 or 4, and its number becomes chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + c.ToString() + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle7_3.Left - 30 = ctrl2.Left And triangle7_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                        Else
                                            triangle7_3.Top = triangle7_2.Top
                                            triangle7_3.Left = triangle7_2.Left
                                            ' Re-enabling undoes the snap's Enabled = False, as in
                                            ' the first anchoring.
                                            triangle7_3.Enabled = True
                                            Exit Sub

                                        End If
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd2 = 1

                                    End If

                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' The bottom check is the same as in the first anchoring and also stores into
            ' chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + f.ToString() + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle7_3.Top + 53 = ctrl3.Top And triangle7_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        Else
                                            triangle7_3.Top = triangle7_2.Top
                                            triangle7_3.Left = triangle7_2.Left
                                            triangle7_3.Enabled = True
                                            Exit Sub

                                        End If
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh2 = 1

                                    End If

                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' Same overlap rule as after the first anchoring; it runs even when no left-side snap
            ' happened.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + h.ToString() + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle7_3.Top = ctrl4.Top And triangle7_3.Left = ctrl4.Left And ctrl4.Name <> "triangle7_3" Then
                                    triangle7_3.Enabled = True
                                    triangle7_3.Top = triangle7_2.Top
                                    triangle7_3.Left = triangle7_2.Left
                                    triangle7_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' Rows mirror the first anchoring with the sides swapped. Row 1 pairs the anchor's g
            ' number with chiffre1d. Row 2 pairs the left neighbour's d number with chiffre1g. Row
            ' 3 again uses chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim ver As New calculseul()
                ver.Show()
                If operation = 1 Then
                    ver.chiffre1.Text = chiffre2g
                    ver.chiffre2.Text = chiffre1d
                    ver.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        ver.chiffre1.Text = chiffre2g
                        ver.chiffre2.Text = chiffre1d
                    Else
                        ver.chiffre1.Text = chiffre1d
                        ver.chiffre2.Text = chiffre2g
                    End If
                    ver.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    ' Same coin flip as in the first anchoring: the result is 1 or 2 and picks the
                    ' operand order for "x".
                    mul = Int(((2 - 1 + 1) * Rnd()) + 1)
                    If mul = 1 Then
                        ver.chiffre1.Text = chiffre2g
                        ver.chiffre2.Text = chiffre1d
                    Else
                        ver.chiffre1.Text = chiffre1d
                        ver.chiffre2.Text = chiffre2g
                    End If
                    ver.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        ver.chiffre1.Text = chiffre2g
                        ver.chiffre2.Text = chiffre1d
                    Else
                        ver.chiffre1.Text = chiffre1d
                        ver.chiffre2.Text = chiffre2g
                    End If
                    ver.signe1.Text = ":"

                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        ver.chiffre3.Text = chiffre3d
                        ver.chiffre4.Text = chiffre1g
                        ver.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            ver.chiffre3.Text = chiffre3d
                            ver.chiffre4.Text = chiffre1g
                        Else
                            ver.chiffre3.Text = chiffre1g
                            ver.chiffre4.Text = chiffre3d
                        End If
                        ver.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(((2 - 1 + 1) * Rnd()) + 1)
                        If mul = 1 Then
                            ver.chiffre3.Text = chiffre3d
                            ver.chiffre4.Text = chiffre1g
                        Else
                            ver.chiffre3.Text = chiffre1g
                            ver.chiffre4.Text = chiffre3d
                        End If
                        ver.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            ver.chiffre3.Text = chiffre3d
                            ver.chiffre4.Text = chiffre1g
                        Else
                            ver.chiffre3.Text = chiffre1g
                            ver.chiffre4.Text = chiffre3d
                        End If
                        ver.signe2.Text = ":"

                    End If

                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        ver.chiffre5.Text = chiffre4h
                        ver.chiffre6.Text = chiffre1b
                        ver.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            ver.chiffre5.Text = chiffre4h
                            ver.chiffre6.Text = chiffre1b
                        Else
                            ver.chiffre5.Text = chiffre1b
                            ver.chiffre6.Text = chiffre4h
                        End If
                        ver.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(((2 - 1 + 1) * Rnd()) + 1)
                        If mul = 1 Then
                            ver.chiffre5.Text = chiffre4h
                            ver.chiffre6.Text = chiffre1b
                        Else
                            ver.chiffre5.Text = chiffre1b
                            ver.chiffre6.Text = chiffre4h
                        End If
                        ver.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            ver.chiffre5.Text = chiffre4h
                            ver.chiffre6.Text = chiffre1b
                        Else
                            ver.chiffre5.Text = chiffre1b
                            ver.chiffre6.Text = chiffre4h
                        End If
                        ver.signe3.Text = ":"

                    End If
                End If
                ' The blanking and disabling rules match the first anchoring but are driven by
                ' trd2 and trh2.
                If trd2 = 0 Then
                    ver.chiffre3.Text = "/"
                    ver.chiffre4.Text = "/"
                    ver.resultat2.Text = "/"
                    ver.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    ver.chiffre5.Text = "/"
                    ver.chiffre6.Text = "/"
                    ver.resultat3.Text = "/"
                    ver.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    ver.total.Text = "/"
                    ver.total.Enabled = False
                End If
                ' Multiplier labels appear only for rows 2 and 3 when their neighbour flags are
                ' set.
                If chiffremultiple = 1 Then
                    ver.m1.Text = nombrechiffre & " x"
                    ver.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        ver.m3.Text = nombrechiffre & " x"
                        ver.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        ver.m5.Text = nombrechiffre & " x"
                        ver.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Third anchoring, tried only when neither side snap happened. This piece goes 53 pixels
        ' above an anchor, matched on the anchor's h key with colour 3 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" + a.ToString() + "_" + b.ToString
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The expression is this Top + 53 minus the anchor's Top. An
                                ' anchor at Top 300 therefore accepts this piece at Top 237 to
                                ' 257, within 10 pixels of the same Left, and the snap puts it at
                                ' Top 247.
                                If triangle7_3.Top - ctrl.Top + 53 <= 10 And triangle7_3.Top - ctrl.Top + 53 >= -10 And triangle7_3.Left - ctrl.Left <= 10 And triangle7_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                    Else
                                        triangle7_3.Top = triangle7_2.Top
                                        triangle7_3.Left = triangle7_2.Left
                                        Exit Sub

                                    End If
                                    chiffrage()
                                    ' chiffre2h holds the anchor's h number, and row 1 later pairs
                                    ' it with chiffre1b, this piece's bottom number.
                                    chiffre2h = chiffreh
                                    triangle7_3.Top = ctrl.Top - 53
                                    triangle7_3.Left = ctrl.Left
                                    triangle7_3.Enabled = False
                                    trg3 = 1

                                End If

                            End If
                        End If
                    Next
                Next

            Next
            ' After the vertical snap, both sides are checked. A piece exactly 30 pixels left (d
            ' key, colour 1 or 4) sets chiffre3d, and one exactly 30 pixels right (g key, colour 2
            ' or 4) sets chiffre3g. Both matches raise trd3.
            If trg3 = 1 Then
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + c.ToString() + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle7_3.Left - 30 = ctrl2.Left And triangle7_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                        Else
                                            triangle7_3.Top = triangle7_2.Top
                                            triangle7_3.Left = triangle7_2.Left
                                            triangle7_3.Enabled = True
                                            ' The piece was disabled by the vertical snap, so a
                                            ' mismatch re-enables it while moving it back.
                                            Exit Sub

                                        End If
                                        chiffrage()
                                        chiffre3d = chiffred

                                        trd3 = 1

                                    End If

                                End If
                            End If
                        Next
                    Next

                Next
            End If
            If trg3 = 1 Then
                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + f.ToString() + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle7_3.Left + 30 = ctrl3.Left And triangle7_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        Else
                                            triangle7_3.Top = triangle7_2.Top
                                            triangle7_3.Left = triangle7_2.Left
                                            triangle7_3.Enabled = True
                                            Exit Sub

                                        End If
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd3 = 1

                                    End If

                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' Same overlap rule as the other anchorings, applied after the vertical snap.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + h.ToString() + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle7_3.Top = ctrl4.Top And triangle7_3.Left = ctrl4.Left And ctrl4.Name <> "triangle7_3" Then
                                    triangle7_3.Enabled = True
                                    triangle7_3.Top = triangle7_2.Top
                                    triangle7_3.Left = triangle7_2.Left
                                    triangle7_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' Row 1 pairs chiffre2h with chiffre1b. Row 2 pairs chiffre3d with chiffre1g whenever
            ' trd3 is set.
            If trg3 = 1 Then
                Dim ver As New calculseul()
                ver.Show()
                If operation = 1 Then
                    ver.chiffre1.Text = chiffre2h
                    ver.chiffre2.Text = chiffre1b
                    ver.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        ver.chiffre1.Text = chiffre2h
                        ver.chiffre2.Text = chiffre1b
                    Else
                        ver.chiffre1.Text = chiffre1b
                        ver.chiffre2.Text = chiffre2h
                    End If
                    ver.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    ' Same 1-or-2 draw as above, deciding which operand leads in the "x" exercise.
                    mul = Int(((2 - 1 + 1) * Rnd()) + 1)
                    If mul = 1 Then
                        ver.chiffre1.Text = chiffre2h
                        ver.chiffre2.Text = chiffre1b
                    Else
                        ver.chiffre1.Text = chiffre1b
                        ver.chiffre2.Text = chiffre2h
                    End If
                    ver.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        ver.chiffre1.Text = chiffre2h
                        ver.chiffre2.Text = chiffre1b
                    Else
                        ver.chiffre1.Text = chiffre1b
                        ver.chiffre2.Text = chiffre2h
                    End If
                    ver.signe1.Text = ":"

                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        ver.chiffre3.Text = chiffre3d
                        ver.chiffre4.Text = chiffre1g
                        ver.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            ver.chiffre3.Text = chiffre3d
                            ver.chiffre4.Text = chiffre1g
                        Else
                            ver.chiffre3.Text = chiffre1g
                            ver.chiffre4.Text = chiffre3d
                        End If
                        ver.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(((2 - 1 + 1) * Rnd()) + 1)
                        If mul = 1 Then
                            ver.chiffre3.Text = chiffre3d
                            ver.chiffre4.Text = chiffre1g
                        Else
                            ver.chiffre3.Text = chiffre1g
                            ver.chiffre4.Text = chiffre3d
                        End If
                        ver.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            ver.chiffre3.Text = chiffre3d
                            ver.chiffre4.Text = chiffre1g
                        Else
                            ver.chiffre3.Text = chiffre1g
                            ver.chiffre4.Text = chiffre3d
                        End If
                        ver.signe2.Text = ":"

                    End If

                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        ver.chiffre5.Text = chiffre4h
                        ver.chiffre6.Text = chiffre1b
                        ver.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            ver.chiffre5.Text = chiffre4h
                            ver.chiffre6.Text = chiffre1b
                        Else
                            ver.chiffre5.Text = chiffre1b
                            ver.chiffre6.Text = chiffre4h
                        End If
                        ver.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(((2 - 1 + 1) * Rnd()) + 1)
                        If mul = 1 Then
                            ver.chiffre5.Text = chiffre4h
                            ver.chiffre6.Text = chiffre1b
                        Else
                            ver.chiffre5.Text = chiffre1b
                            ver.chiffre6.Text = chiffre4h
                        End If
                        ver.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            ver.chiffre5.Text = chiffre4h
                            ver.chiffre6.Text = chiffre1b
                        Else
                            ver.chiffre5.Text = chiffre1b
                            ver.chiffre6.Text = chiffre4h
                        End If
                        ver.signe3.Text = ":"

                    End If
                End If
                ' Rows whose flag is still 0 are blanked with "/" and their answer boxes disabled,
                ' as in the other anchorings.
                If trd3 = 0 Then
                    ver.chiffre3.Text = "/"
                    ver.chiffre4.Text = "/"
                    ver.resultat2.Text = "/"
                    ver.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    ver.chiffre5.Text = "/"
                    ver.chiffre6.Text = "/"
                    ver.resultat3.Text = "/"
                    ver.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    ver.total.Text = "/"
                    ver.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    ver.m1.Text = nombrechiffre & " x"
                    ver.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        ver.m3.Text = nombrechiffre & " x"
                        ver.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        ver.m5.Text = nombrechiffre & " x"
                        ver.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If


        ' Any successful snap increments compteurtriangle and shows it in compteur, whether or not
        ' a neighbour matched. Colour rejections and overlaps exit earlier, so they never count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle


        End If

        ' A drop that matched no anchor in all three attempts goes back to triangle7_2's position.
        ' It stays enabled because no snap disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle7_3.Top = triangle7_2.Top
            triangle7_3.Left = triangle7_2.Left
        End If
    End Sub


End Class
