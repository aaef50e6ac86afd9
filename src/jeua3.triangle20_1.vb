' Handles the release of the draggable triangle triangle20_1 on Panel1. It tries to snap the piece
' next to a piece already placed and checks the colour of every edge that touches another piece.
' If the checks pass, the piece is locked in place; if not, it goes back to the position of
' triangle20_2. Placed pieces are recognised by Enabled = False, and each edge's colour and number
' are looked up through the shared couleur1/couleur_triangle and chiffre/chiffrage pairs, whose
' results are read back from couleur, chiffreg, chiffred and chiffreh. Three snap attempts are
' tried in order: to the right of a piece, to its left, then above it. A later attempt runs only
' when the earlier ones found no anchor, and each attempt is followed by neighbour checks and an
' overlap check. A successful placement opens a calculseul form with one arithmetic line per
' matched edge, built from the form-level operation, chiffremultiple and nombrechiffre settings,
' and raises the placed-piece counter.
Imports AxTransPicture
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle20_1_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle20_1.MouseUpEvent
        ' Button value 2 is the right button: the piece is swapped for triangle20_2, which is
        ' brought to the front so other controls do not hide it. The handler leaves here, so the
        ' placement checks below do not run.
        If e.button = 2 Then
            triangle20_1.Visible = False
            triangle20_2.Visible = True
            triangle20_2.BringToFront()
            Exit Sub


        End If
        ' Only a left-button release clears _mouseDown; a release with any other non-right button
        ' value still runs all the placement checks below.
        If e.button = 1 Then
            Me._mouseDown = False
        End If
        ' All nine match flags are cleared on every release. The trg flags record which snap
        ' attempt found an anchor, and the trd and trh flags record extra neighbours found by that
        ' attempt; the form-building blocks read them to decide which lines to fill.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's own edge numbers. chiffre1g is paired with a piece on its left,
        ' chiffre1d with one on its right and chiffre1b with one below it.
        chiffre1g = 1
        chiffre1d = 7
        chiffre1b = 7
        ' First attempt: look for a placed piece whose right side the drop landed next to. Each
        ' pass builds 183 names (triangle1_2 to triangle61_6, even suffixes only) and scans every
        ' control in Panel1 for each, so only those names can act as anchors.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as placed. Only those whose Top is above
                        ' socle1.Top minus one piece height can anchor a new piece; the neighbour
                        ' searches further down do not apply this height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 skips the eight letters of "triangle", so for
                            ' triangle20_2 the key becomes "coul20_2d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur is read right after this call, so couleur1 must be set
                            ' first; chiffre and chiffrage follow the same set-then-call order.
                            couleur_triangle()
                            ' The drop snaps when it is within 10 pixels on both axes of the slot
                            ' 30 pixels right of ctrl. Example: ctrl at Left 100, Top 200 and a
                            ' drop at Left 137, Top 195 give 137 - 130 = 7 and 195 - 200 = -5,
                            ' both in range.
                            If triangle20_1.Top - ctrl.Top <= 10 And triangle20_1.Top - ctrl.Top >= -10 And triangle20_1.Left - (ctrl.Left + 30) <= 10 And triangle20_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' Colour code 2 or 4 on the anchor's "d" edge allows the join. Any
                                ' other code sends the piece back to triangle20_2's position and
                                ' ends the handler at once.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' The anchor's number for this edge is kept in chiffre2d and
                                    ' later paired with chiffre1g on the first line of the
                                    ' calculation form.
                                    chiffre2d = chiffred
                                    triangle20_1.Top = ctrl.Top
                                    triangle20_1.Left = ctrl.Left + 30

                                    ' Disabling marks the piece as placed, which is the same test
                                    ' these loops apply to other pieces. The loops keep running,
                                    ' so any later name is compared against the snapped position.
                                    triangle20_1.Enabled = False
                                    trg1 = 1

                                Else
                                    triangle20_1.Top = triangle20_2.Top
                                    triangle20_1.Left = triangle20_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' With an anchor on the left, look for a placed piece exactly 30 pixels to the right at
        ' the same Top. Unlike the snap, this test is an exact match with no tolerance.
        If trg1 = 1 Then


            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    ' The neighbour search scans the same 183 even-suffix names but without the
                    ' height limit used for anchors.
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle20_1.Left + 30 = ctrl2.Left And triangle20_1.Top = ctrl2.Top Then
                                    ' The neighbour's "g" edge must carry colour 3 or 4; otherwise
                                    ' the piece is sent back and the snap made above is undone.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with chiffre1d on the second
                                        ' line of the form.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' Enabled is set back to True because the snap disabled
                                        ' the piece; leaving it False would keep it marked as
                                        ' placed at its old spot.
                                        triangle20_1.Top = triangle20_2.Top
                                        triangle20_1.Left = triangle20_2.Left
                                        triangle20_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next


        End If



        ' Then look for a placed piece exactly 53 pixels lower at the same Left. Its "h" edge must
        ' carry colour 1 or 4, and its number goes to chiffre4h for the third line.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' Example: with the piece at Top 200, Left 130, only a placed
                                ' piece at exactly Top 253, Left 130 qualifies.
                                If triangle20_1.Top + 53 = ctrl3.Top And triangle20_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle20_1.Top = triangle20_2.Top
                                        triangle20_1.Left = triangle20_2.Left
                                        triangle20_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap check: if a placed piece with an odd suffix (_1, _3, _5) already sits at exactly
        ' this position, the move is rejected. triangle20_1 is excluded by name because after
        ' snapping it is disabled and would otherwise match itself.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle20_1.Top = ctrl4.Top And triangle20_1.Left = ctrl4.Left And ctrl4.Name <> "triangle20_1" Then


                                triangle20_1.Enabled = True
                                triangle20_1.Top = triangle20_2.Top
                                triangle20_1.Left = triangle20_2.Left
                                triangle20_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next


        ' A new calculseul is created and shown on every successful first-attempt placement. Its
        ' first line pairs the anchor's chiffre2d with chiffre1g.
        If trg1 = 1 Then

            Dim f2 As New calculseul
            f2.Show()
            ' operation picks the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :. Any other
            ' value leaves the first line's fields untouched by this handler.
            If operation = 1 Then
                f2.chiffre1.Text = chiffre2d
                f2.chiffre2.Text = chiffre1g
                f2.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For subtraction, whichever value compares greater is put first, so the line
                ' reads greater minus smaller; with chiffre2d 3 and chiffre1g 1 it shows 3 - 1.
                If chiffre2d > chiffre1g Then
                    f2.chiffre1.Text = chiffre2d
                    f2.chiffre2.Text = chiffre1g

                Else

                    f2.chiffre1.Text = chiffre1g
                    f2.chiffre2.Text = chiffre2d
                End If
                f2.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer and Rnd returns a value in [0, 1), so
                ' Int(2 * Rnd() + 1) is 1 or 2. This randomly picks which factor is shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    f2.chiffre1.Text = chiffre2d
                    f2.chiffre2.Text = chiffre1g
                Else
                    f2.chiffre1.Text = chiffre1g
                    f2.chiffre2.Text = chiffre2d
                End If
                f2.signe1.Text = "x"
            ElseIf operation = 4 Then

                ' Division uses the same ordering as subtraction, putting the value that compares
                ' greater first as the dividend.
                If chiffre2d > chiffre1g Then
                    f2.chiffre1.Text = chiffre2d
                    f2.chiffre2.Text = chiffre1g
                Else

                    f2.chiffre1.Text = chiffre1g
                    f2.chiffre2.Text = chiffre2d
                End If
                f2.signe1.Text = ":"

            End If
            ' The second line is filled only if the right-hand neighbour matched, pairing
            ' chiffre3g with chiffre1d under the same operation rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    f2.chiffre3.Text = chiffre3g
                    f2.chiffre4.Text = chiffre1d
                    f2.signe2.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        f2.chiffre3.Text = chiffre3g
                        f2.chiffre4.Text = chiffre1d
                    Else
                        f2.chiffre3.Text = chiffre1d
                        f2.chiffre4.Text = chiffre3g

                    End If

                    f2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each line draws its own random order, so factors on different lines can come
                    ' out flipped independently of each other.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        f2.chiffre3.Text = chiffre3g
                        f2.chiffre4.Text = chiffre1d
                    Else
                        f2.chiffre3.Text = chiffre1d
                        f2.chiffre4.Text = chiffre3g
                    End If

                    f2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        f2.chiffre3.Text = chiffre3g
                        f2.chiffre4.Text = chiffre1d
                    Else
                        f2.chiffre3.Text = chiffre1d
                        f2.chiffre4.Text = chiffre3g
                    End If

                    f2.signe2.Text = ":"

                End If


            End If


            ' The third line pairs the lower neighbour's chiffre4h with chiffre1b, again only when
            ' that neighbour matched.
            If trh1 = 1 Then
                If operation = 1 Then
                    f2.chiffre5.Text = chiffre4h
                    f2.chiffre6.Text = chiffre1b
                    f2.signe3.Text = "+"
                ElseIf operation = 2 Then


                    If chiffre4h > chiffre1b Then
                        f2.chiffre5.Text = chiffre4h
                        f2.chiffre6.Text = chiffre1b
                    Else
                        f2.chiffre5.Text = chiffre1b
                        f2.chiffre6.Text = chiffre4h
                    End If
                    f2.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        f2.chiffre5.Text = chiffre4h
                        f2.chiffre6.Text = chiffre1b
                    Else
                        f2.chiffre5.Text = chiffre1b
                        f2.chiffre6.Text = chiffre4h
                    End If
                    f2.signe3.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        f2.chiffre5.Text = chiffre4h
                        f2.chiffre6.Text = chiffre1b
                    Else
                        f2.chiffre5.Text = chiffre1b
                        f2.chiffre6.Text = chiffre4h
                    End If

                    f2.signe3.Text = ":"
                End If
            End If
            ' For a missing neighbour, both operand fields show "/" and the matching result box is
            ' disabled, so the form asks for answers only on matched edges.
            If trd1 = 0 Then
                f2.chiffre3.Text = "/"
                f2.chiffre4.Text = "/"

                f2.resultat2.Text = "/"
                f2.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                f2.chiffre5.Text = "/"
                f2.chiffre6.Text = "/"

                f2.resultat3.Text = "/"
                f2.resultat3.Enabled = False
            End If

            ' With neither a side nor a lower neighbour, the total box is also filled with "/" and
            ' disabled, leaving only the first line to answer.
            If trd1 = 0 And trh1 = 0 Then
                f2.total.Text = "/"
                f2.total.Enabled = False
            End If

            ' When chiffremultiple is 1, operand labels get nombrechiffre followed by " x". m1 and
            ' m2 always get it; the other labels get it only for lines whose neighbour matched.
            If chiffremultiple = 1 Then
                f2.m1.Text = nombrechiffre & " x"
                f2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    f2.m3.Text = nombrechiffre & " x"
                    f2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    f2.m5.Text = nombrechiffre & " x"
                    f2.m6.Text = nombrechiffre & " x"
                End If


            End If


        End If


        ' Second attempt, run only when the first found no anchor. The drop is tested against the
        ' slot 30 pixels left of each placed piece, using that piece's "g" edge (colour 3 or 4),
        ' and the piece's number is stored in chiffre2g.
        If trg1 = 0 Then




            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()
                                ' The same 10-pixel tolerance applies, mirrored: with ctrl at Left
                                ' 100, a drop at Left 64 gives 64 - 70 = -6 and snaps to Left 70.
                                If triangle20_1.Top - ctrl.Top <= 10 And triangle20_1.Top - ctrl.Top >= -10 And triangle20_1.Left - (ctrl.Left - 30) <= 10 And triangle20_1.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle20_1.Top = ctrl.Top
                                        triangle20_1.Left = ctrl.Left - 30

                                        triangle20_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this second-attempt snap within
                                        ' this handler and is not cleared here.
                                        gauche = 1
                                    Else
                                        triangle20_1.Top = triangle20_2.Top
                                        triangle20_1.Left = triangle20_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next
                Next
            Next

            ' With the anchor on the right, the other side is checked at exactly 30 pixels left.
            ' That piece's "d" edge must be colour 2 or 4, and its number, chiffre3d, is later
            ' paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: a piece snapped to Left 70 accepts only a placed
                                    ' piece at exactly Left 40 on the same Top.
                                    If triangle20_1.Left - 30 = ctrl2.Left And triangle20_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle20_1.Top = triangle20_2.Top
                                            triangle20_1.Left = triangle20_2.Left
                                            triangle20_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The lower-neighbour check is the same as in the first attempt, here setting
            ' chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle20_1.Top + 53 = ctrl3.Top And triangle20_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle20_1.Top = triangle20_2.Top
                                            triangle20_1.Left = triangle20_2.Left
                                            triangle20_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The overlap rejection from the first attempt is applied again to the second
            ' attempt's position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle20_1.Top = ctrl4.Top And triangle20_1.Left = ctrl4.Left And ctrl4.Name <> "triangle20_1" Then


                                    triangle20_1.Enabled = True
                                    triangle20_1.Top = triangle20_2.Top
                                    triangle20_1.Left = triangle20_2.Left
                                    triangle20_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' This form pairs chiffre2g with chiffre1d on the first line, chiffre3d with chiffre1g
            ' on the second and chiffre4h with chiffre1b on the third. The ordering, random and
            ' "/" rules are the same as for the first form.
            If trg2 = 1 Then

                Dim f6 As New calculseul
                f6.Show()
                If operation = 1 Then
                    f6.chiffre1.Text = chiffre2g
                    f6.chiffre2.Text = chiffre1d
                    f6.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        f6.chiffre1.Text = chiffre2g
                        f6.chiffre2.Text = chiffre1d

                    Else

                        f6.chiffre1.Text = chiffre1d
                        f6.chiffre2.Text = chiffre2g
                    End If
                    f6.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        f6.chiffre1.Text = chiffre2g
                        f6.chiffre2.Text = chiffre1d
                    Else
                        f6.chiffre1.Text = chiffre1d
                        f6.chiffre2.Text = chiffre2g
                    End If
                    f6.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        f6.chiffre1.Text = chiffre2g
                        f6.chiffre2.Text = chiffre1d

                    Else

                        f6.chiffre1.Text = chiffre1d
                        f6.chiffre2.Text = chiffre2g
                    End If
                    f6.signe1.Text = ":"

                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        f6.chiffre3.Text = chiffre3d
                        f6.chiffre4.Text = chiffre1g
                        f6.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            f6.chiffre3.Text = chiffre3d
                            f6.chiffre4.Text = chiffre1g
                        Else
                            f6.chiffre3.Text = chiffre1g
                            f6.chiffre4.Text = chiffre3d

                        End If

                        f6.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            f6.chiffre3.Text = chiffre3d
                            f6.chiffre4.Text = chiffre1g
                        Else
                            f6.chiffre3.Text = chiffre1g
                            f6.chiffre4.Text = chiffre3d
                        End If

                        f6.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            f6.chiffre3.Text = chiffre3d
                            f6.chiffre4.Text = chiffre1g
                        Else
                            f6.chiffre3.Text = chiffre1g
                            f6.chiffre4.Text = chiffre3d
                        End If

                        f6.signe2.Text = ":"

                    End If


                End If


                If trh2 = 1 Then
                    If operation = 1 Then
                        f6.chiffre5.Text = chiffre4h
                        f6.chiffre6.Text = chiffre1b
                        f6.signe3.Text = "+"
                    ElseIf operation = 2 Then


                        If chiffre4h > chiffre1b Then
                            f6.chiffre5.Text = chiffre4h
                            f6.chiffre6.Text = chiffre1b
                        Else
                            f6.chiffre5.Text = chiffre1b
                            f6.chiffre6.Text = chiffre4h
                        End If
                        f6.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            f6.chiffre5.Text = chiffre4h
                            f6.chiffre6.Text = chiffre1b
                        Else
                            f6.chiffre5.Text = chiffre1b
                            f6.chiffre6.Text = chiffre4h
                        End If
                        f6.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            f6.chiffre5.Text = chiffre4h
                            f6.chiffre6.Text = chiffre1b
                        Else
                            f6.chiffre5.Text = chiffre1b
                            f6.chiffre6.Text = chiffre4h
                        End If

                        f6.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    f6.chiffre3.Text = "/"
                    f6.chiffre4.Text = "/"

                    f6.resultat2.Text = "/"
                    f6.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    f6.chiffre5.Text = "/"
                    f6.chiffre6.Text = "/"

                    f6.resultat3.Text = "/"
                    f6.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    f6.total.Text = "/"
                    f6.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    f6.m1.Text = nombrechiffre & " x"
                    f6.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        f6.m3.Text = nombrechiffre & " x"
                        f6.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        f6.m5.Text = nombrechiffre & " x"
                        f6.m6.Text = nombrechiffre & " x"
                    End If


                End If


            End If


        End If


        ' Third attempt, run only when neither side snap worked. The piece is placed 53 pixels
        ' above a placed piece and matched against that piece's "h" edge with colour 1 or 4; the
        ' number goes to chiffre2h, to be paired with chiffre1b.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()
                                ' The test is Top within 10 of ctrl.Top - 53 and Left within 10 of
                                ' ctrl.Left. Example: ctrl at Top 300 and a drop at Top 250 give
                                ' 250 - 300 + 53 = 3, so the piece snaps to Top 247 in ctrl's
                                ' column.
                                If triangle20_1.Top - ctrl.Top + 53 <= 10 And triangle20_1.Top - ctrl.Top + 53 >= -10 And triangle20_1.Left - ctrl.Left <= 10 And triangle20_1.Left - ctrl.Left >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle20_1.Top = ctrl.Top - 53
                                        triangle20_1.Left = ctrl.Left

                                        triangle20_1.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle20_1.Top = triangle20_2.Top
                                        triangle20_1.Left = triangle20_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' Next, a placed piece exactly 30 pixels to the left is checked through its "d" edge
            ' (colour 2 or 4), with its number going to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle20_1.Left - 30 = ctrl2.Left And triangle20_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle20_1.Top = triangle20_2.Top
                                            triangle20_1.Left = triangle20_2.Left
                                            triangle20_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A placed piece exactly 30 pixels to the right is then checked through its "g" edge
            ' (colour 3 or 4), with its number going to chiffre3g. This check also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle20_1.Left + 30 = ctrl3.Left And triangle20_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle20_1.Top = triangle20_2.Top
                                            triangle20_1.Left = triangle20_2.Left
                                            triangle20_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The overlap rejection is applied again to the raised position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle20_1.Top = ctrl4.Top And triangle20_1.Left = ctrl4.Left And ctrl4.Name <> "triangle20_1" Then


                                    triangle20_1.Enabled = True
                                    triangle20_1.Top = triangle20_2.Top
                                    triangle20_1.Left = triangle20_2.Left
                                    triangle20_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next


            ' The third form's first line pairs chiffre2h with chiffre1b. When trd3 is set, the
            ' second line uses chiffre3d and chiffre1g under the same operation rules.
            If trg3 = 1 Then

                Dim f10 As New calculseul
                f10.Show()
                If operation = 1 Then
                    f10.chiffre1.Text = chiffre2h
                    f10.chiffre2.Text = chiffre1b
                    f10.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        f10.chiffre1.Text = chiffre2h
                        f10.chiffre2.Text = chiffre1b

                    Else

                        f10.chiffre1.Text = chiffre1b
                        f10.chiffre2.Text = chiffre2h
                    End If
                    f10.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        f10.chiffre1.Text = chiffre2h
                        f10.chiffre2.Text = chiffre1b
                    Else
                        f10.chiffre1.Text = chiffre1b
                        f10.chiffre2.Text = chiffre2h
                    End If
                    f10.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        f10.chiffre1.Text = chiffre2h
                        f10.chiffre2.Text = chiffre1b

                    Else

                        f10.chiffre1.Text = chiffre1b
                        f10.chiffre2.Text = chiffre2h
                    End If
                    f10.signe1.Text = ":"

                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        f10.chiffre3.Text = chiffre3d
                        f10.chiffre4.Text = chiffre1g
                        f10.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            f10.chiffre3.Text = chiffre3d
                            f10.chiffre4.Text = chiffre1g
                        Else
                            f10.chiffre3.Text = chiffre1g
                            f10.chiffre4.Text = chiffre3d

                        End If

                        f10.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            f10.chiffre3.Text = chiffre3d
                            f10.chiffre4.Text = chiffre1g
                        Else
                            f10.chiffre3.Text = chiffre1g
                            f10.chiffre4.Text = chiffre3d
                        End If

                        f10.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            f10.chiffre3.Text = chiffre3d
                            f10.chiffre4.Text = chiffre1g
                        Else
                            f10.chiffre3.Text = chiffre1g
                            f10.chiffre4.Text = chiffre3d
                        End If

                        f10.signe2.Text = ":"

                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        f10.chiffre5.Text = chiffre4h
                        f10.chiffre6.Text = chiffre1b
                        f10.signe3.Text = "+"
                    ElseIf operation = 2 Then


                        If chiffre4h > chiffre1b Then
                            f10.chiffre5.Text = chiffre4h
                            f10.chiffre6.Text = chiffre1b
                        Else
                            f10.chiffre5.Text = chiffre1b
                            f10.chiffre6.Text = chiffre4h
                        End If
                        f10.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            f10.chiffre5.Text = chiffre4h
                            f10.chiffre6.Text = chiffre1b
                        Else
                            f10.chiffre5.Text = chiffre1b
                            f10.chiffre6.Text = chiffre4h
                        End If
                        f10.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            f10.chiffre5.Text = chiffre4h
                            f10.chiffre6.Text = chiffre1b
                        Else
                            f10.chiffre5.Text = chiffre1b
                            f10.chiffre6.Text = chiffre4h
                        End If

                        f10.signe3.Text = ":"
                    End If
                End If
                ' The same "/" handling applies to lines whose neighbour did not match.
                If trd3 = 0 Then
                    f10.chiffre3.Text = "/"
                    f10.chiffre4.Text = "/"

                    f10.resultat2.Text = "/"
                    f10.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    f10.chiffre5.Text = "/"
                    f10.chiffre6.Text = "/"

                    f10.resultat3.Text = "/"
                    f10.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    f10.total.Text = "/"
                    f10.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    f10.m1.Text = nombrechiffre & " x"
                    f10.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        f10.m3.Text = nombrechiffre & " x"
                        f10.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        f10.m5.Text = nombrechiffre & " x"
                        f10.m6.Text = nombrechiffre & " x"
                    End If


                End If


            End If


        End If

        ' Any successful snap raises compteurtriangle and copies it into the compteur label.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' With no anchor at all, the piece returns to triangle20_2's position. It stays enabled,
        ' so it can be picked up again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle20_1.Top = triangle20_2.Top
            triangle20_1.Left = triangle20_2.Left
        End If
    End Sub
End Class
