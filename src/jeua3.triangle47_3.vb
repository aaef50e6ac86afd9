' Handles the release of the triangle47_3 piece on Panel1. The right button swaps it for
' triangle47_4. Any other release tries three attachment modes in turn: to the right of a placed
' piece, to its left, and above it. Pieces already placed are recognised by Enabled = False, and a
' touching side is accepted only if couleur_triangle leaves an allowed code in couleur for that
' side; chiffrage then supplies the side's number. On success the piece snaps, is disabled, and
' its neighbours are checked the same way. A new calculseul form then gets one arithmetic row per
' touching side, using the shared operation value, and the placement counter goes up by one; a
' rejected colour or an occupied spot sends the piece back to triangle47_2's coordinates.
Imports System.Math
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' For each test the handler sets couleur1 to a name, calls couleur_triangle and then reads
    ''' couleur; for each number it sets chiffre, calls chiffrage and then reads chiffreg, chiffred
    ''' or chiffreh. Every flag and number it uses is shared with the rest of the class, so the
    ''' order of these assignments and calls matters.
    ''' </summary>
    Private Sub triangle47_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle47_3.MouseUpEvent
        ' Button 2 is the right button. It swaps in triangle47_4 and hides this control, and the
        ' handler returns here, so the placement checks below do not run on triangle47_3.
        If e.button = 2 Then
            triangle47_3.Visible = False
            triangle47_4.Visible = True
            triangle47_4.BringToFront()
            Exit Sub
        End If


        ' Only the left button clears _mouseDown. Buttons other than 1 and 2 skip this and still
        ' go through the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' The tr* flags are reset on every release. trg1, trg2 and trg3 mark which attachment mode
        ' snapped the piece. trd* marks a matching side neighbour and trh* a matching neighbour
        ' below. Without this reset, flags from an earlier drop would add rows to the new form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers on this piece's three sides. chiffre1g is paired with whatever
        ' touches its left side, chiffre1d with its right side, and chiffre1b with the piece
        ' touching its bottom, as the form-filling code below shows.
        chiffre1g = 7
        chiffre1d = 2
        chiffre1b = 3


        ' First mode: look for a placed even-suffix piece that this one can sit directly to the
        ' right of. Each of the 183 candidate names (triangle1_2 to triangle61_6) is compared
        ' against every control in Panel1, so the cost grows with the panel's control count.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls()
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as anchors, because a piece is disabled once
                        ' it snaps. The Top filter also requires the anchor to lie more than one
                        ' triangle height above socle1's top edge.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters "triangle" and keeps the
                            ' rest of the name. For example, "triangle12_4" gives "coul12_4d", the
                            ' name of that piece's right ("d") side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Tolerance is 10 px each way around the spot 30 px right of the
                            ' anchor at the same Top. For an anchor at Left 100, Top 200 and a
                            ' drop at Left 137, Top 195: 137 − 130 = 7 and 195 − 200 = −5, both
                            ' within ±10, so the piece snaps to Left 130, Top 200.
                            If triangle47_3.Top - ctrl.Top <= 10 And triangle47_3.Top - ctrl.Top >= -10 And triangle47_3.Left - (ctrl.Left + 30) <= 10 And triangle47_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' On the anchor's right side only codes 1 and 4 allow attachment.
                                ' Any other code rejects the drop right away.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffre2d keeps the anchor's right-side number for row 1 of
                                    ' the form, where it is paired with chiffre1g.
                                    chiffre2d = chiffred
                                    triangle47_3.Top = ctrl.Top
                                    triangle47_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. The exact-position
                                    ' neighbour scans below rely on the snapped coordinates set
                                    ' just above.
                                    triangle47_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection puts the piece back at triangle47_2's coordinates
                                    ' and leaves the handler. No form is shown and the counter
                                    ' does not change.
                                    triangle47_3.Top = triangle47_2.Top
                                    triangle47_3.Left = triangle47_2.Left
                                    Exit Sub
                                End If


                            End If
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then


            ' The piece now has snapped coordinates, so a right-hand neighbour must sit exactly 30
            ' px further right at the same Top. No tolerance is applied here.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls()
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's left ("g") side is the one touching this piece's
                                ' right side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle47_3.Left + 30 = ctrl2.Left And triangle47_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds row 2 of the form, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle47_3.Top = triangle47_2.Top
                                        triangle47_3.Left = triangle47_2.Left
                                        triangle47_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If

        If trg1 = 1 Then


            ' A neighbour below must be exactly 53 px lower at the same Left. Its top ("h") side
            ' is tested, and only codes 2 and 4 are accepted.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls()
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle47_3.Top + 53 = ctrl3.Top And triangle47_3.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h feeds row 3 of the form, paired with
                                        ' chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle47_3.Top = triangle47_2.Top
                                        triangle47_3.Left = triangle47_2.Left
                                        triangle47_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' This occupancy check runs whether or not the piece snapped. It looks for a placed
        ' odd-suffix piece (triangle*_1, _3, _5) at exactly the same Top and Left. The name test
        ' excludes this piece itself, since it is disabled and ends in _3 once placed.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls()
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle47_3.Top = ctrl4.Top And triangle47_3.Left = ctrl4.Left And ctrl4.Name <> ("triangle47_3") Then
                                ' A piece sitting on an occupied spot is re-enabled and sent back
                                ' to triangle47_2's coordinates before the handler returns, so no
                                ' form is opened.
                                triangle47_3.Enabled = True
                                triangle47_3.Top = triangle47_2.Top
                                triangle47_3.Left = triangle47_2.Left
                                triangle47_3.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next
        Next
        ' One calculseul form is created per successful placement. Row 1 always pairs the anchor's
        ' number with this piece's facing side.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            ' Show opens the form without waiting, so the handler goes on filling its labels after
            ' the window appears.
            calculseul1.Show()
            ' operation selects the sign: 1 for "+", 2 for "-", 3 for "x" and 4 for ":". Any other
            ' value leaves row 1's numbers and sign untouched.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For "-" the larger value is written first so the row never asks for a negative
                ' result. On a tie the else branch runs, but both values are equal. Example:
                ' chiffre2d = 2 and chiffre1g = 7 give "7 - 2".
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the clock. Rnd() returns a value in [0, 1), so 2 * Rnd()
                ' + 1 lies in [1, 3) and Int gives 1 or 2. This randomly chooses which operand of
                ' the product is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division also places the larger value first. This keeps the dividend at least as
                ' large as the divisor.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                calculseul1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a right-hand neighbour matched. It pairs that neighbour's
            ' left-side number with this piece's right-side number, using the same sign rules as
            ' row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If
            End If

            ' Row 3 is filled only when a neighbour below matched. It pairs that neighbour's
            ' top-side number with this piece's bottom number, again with the larger value first
            ' for "-" and ":".
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If

            ' Unused rows get "/" in every box, and their result box is disabled so nothing can be
            ' typed there.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If

            ' The total box is disabled only when row 1 is the sole active row, since there is
            ' nothing to add up.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of an active row gets the prefix
            ' nombrechiffre & " x". With nombrechiffre = 3, each label reads "3 x". Rows shown as
            ' "/" keep their labels unchanged.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second mode, tried only if the first did not snap: the piece sits directly to the left
        ' of a placed even-suffix piece. The anchor filter is the same as in the first mode.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls()
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the anchor's left ("g") side touches this piece's right
                                ' side, so the "g" colour and number are read.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is 30 px left of the anchor at the same Top, with ±10
                                ' px tolerance. For an anchor at Left 160, a drop at Left 125
                                ' gives 125 − 130 = −5, so the piece snaps to Left 130.
                                If triangle47_3.Top - ctrl.Top <= 10 And triangle47_3.Top - ctrl.Top >= -10 And triangle47_3.Left - (ctrl.Left - 30) <= 10 And triangle47_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Codes 1 to 4 are accepted on the anchor's left side, as in
                                    ' the first mode's neighbour check.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle47_3.Top = ctrl.Top
                                        triangle47_3.Left = ctrl.Left - 30
                                        triangle47_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this mode; this handler never
                                        ' reads it.
                                        gauche = 1
                                    Else
                                        triangle47_3.Top = triangle47_2.Top
                                        triangle47_3.Left = triangle47_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' A left-hand neighbour must sit exactly 30 px further left at the same Top. Its right
            ' ("d") side must carry code 1 or 4, otherwise the piece is re-enabled and sent back.
            If trg2 = 1 Then


                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls()
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle47_3.Left - 30 = ctrl2.Left And triangle47_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d feeds row 2 of this form, paired with
                                            ' chiffre1g, the side facing that neighbour.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle47_3.Top = triangle47_2.Top
                                            triangle47_3.Left = triangle47_2.Left
                                            triangle47_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' The check for a piece below is the same as in the first mode: exactly 53 px lower,
            ' same Left, top side code 2 or 4.
            If trg2 = 1 Then


                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls()
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle47_3.Top + 53 = ctrl3.Top And triangle47_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle47_3.Top = triangle47_2.Top
                                            triangle47_3.Left = triangle47_2.Left
                                            triangle47_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' The occupancy check is repeated against the coordinates this mode may have set. A
            ' snap onto a spot already holding a placed odd-suffix piece is undone here.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls()
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_3.Top = ctrl4.Top And triangle47_3.Left = ctrl4.Left And ctrl4.Name <> ("triangle47_3") Then
                                    triangle47_3.Enabled = True
                                    triangle47_3.Top = triangle47_2.Top
                                    triangle47_3.Left = triangle47_2.Left
                                    triangle47_3.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' This form pairs chiffre2g with chiffre1d in row 1, because the anchor is on this
            ' piece's right.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    ' The sign and ordering rules match the first form: "+" keeps the anchor
                    ' first, "-" and ":" put the larger value first, and "x" uses a random order.
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If


                    calculseul2.signe1.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If


                    calculseul2.signe1.Text = ":"
                End If

                ' Row 2 pairs the left neighbour's right-side number with this piece's left-side
                ' value chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If

                End If

                ' Row 3 pairs the top number of the piece below with chiffre1b, as in the first
                ' form.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If

                ' Rows without a matching neighbour are blanked with "/" and their result boxes
                ' disabled. The total is also disabled if only row 1 is active.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If

                ' The nombrechiffre prefix is applied only to active rows, as in the first form.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third mode, tried only when neither side attachment snapped: the piece sits 53 px above
        ' a placed even-suffix piece. The two pieces share the same Left, and this piece's bottom
        ' meets the anchor's top ("h") side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls()
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The expression Top − anchor Top + 53 measures the distance from
                                ' the snap target, and the tolerance is ±10 px on both axes. For
                                ' an anchor at Top 300, Left 90 and a drop at Top 250, Left 95:
                                ' 250 − 300 + 53 = 3 and 95 − 90 = 5, so the piece snaps to Top
                                ' 247, Left 90.
                                If triangle47_3.Top - ctrl.Top + 53 <= 10 And triangle47_3.Top - ctrl.Top + 53 >= -10 And triangle47_3.Left - ctrl.Left <= 10 And triangle47_3.Left - ctrl.Left >= -10 Then
                                    ' On the anchor's top side only codes 2 and 4 allow
                                    ' attachment, the same rule used when checking for a piece
                                    ' below.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h feeds row 1 of this form, paired with
                                        ' chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle47_3.Top = ctrl.Top - 53
                                        triangle47_3.Left = ctrl.Left
                                        triangle47_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle47_3.Top = triangle47_2.Top
                                        triangle47_3.Left = triangle47_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next


            If trg3 = 1 Then


                ' Once snapped above the anchor, a left-hand neighbour must sit exactly 30 px
                ' further left at the same Top. Its right side must carry code 1 or 4.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls()
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle47_3.Left - 30 = ctrl2.Left And triangle47_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle47_3.Top = triangle47_2.Top
                                            triangle47_3.Left = triangle47_2.Left
                                            triangle47_3.Enabled = True
                                            Exit Sub
                                        End If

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
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls()
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle47_3.Left + 30 = ctrl3.Left And triangle47_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle47_3.Top = triangle47_2.Top
                                            triangle47_3.Left = triangle47_2.Left
                                            triangle47_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' The occupancy check runs again against the position set by this mode, with the same
            ' exclusion of this piece's own name.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls()
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_3.Top = ctrl4.Top And triangle47_3.Left = ctrl4.Left And ctrl4.Name <> ("triangle47_3") Then
                                    triangle47_3.Enabled = True
                                    triangle47_3.Top = triangle47_2.Top
                                    triangle47_3.Left = triangle47_2.Left
                                    triangle47_3.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' In this form, row 1 pairs the anchor's top number with this piece's bottom value
            ' chiffre1b.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = ":"
                End If

                ' Row 2 pairs the left neighbour's right-side number chiffre3d with chiffre1g,
                ' using the same sign and ordering rules as the other forms.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If

                ' Unmatched rows are blanked and their result boxes disabled, as in the other two
                ' forms.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If

                ' The nombrechiffre prefix is again applied only to rows that are in use.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The counter goes up once per release that snapped in any mode, however many neighbour
        ' rows were found. compteur shows the running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' If no mode snapped, the piece goes back to triangle47_2's coordinates. It keeps Enabled
        ' = True, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle47_3.Top = triangle47_2.Top
            triangle47_3.Left = triangle47_2.Left
        End If


    End Sub

End Class
