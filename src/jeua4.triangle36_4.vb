Imports System.Math
Imports System.Drawing.Printing

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' An Enabled value of False marks a piece as placed: every scan below only considers controls
    ''' whose Enabled is False, and a successful snap sets it on this piece too. The handler ends in
    ''' one of three states. The piece is snapped and disabled with the counter raised, or it is at
    ''' triangle36_1's location after an early Exit Sub, or it is at that location because nothing
    ''' matched.
    ''' </summary>
    Private Sub triangle36_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle36_4.MouseUpEvent

        ' Button 2 swaps this piece for triangle36_5, brought to the front. The placement code below
        ' does not run for triangle36_4 after a right release.
        If e.button = 2 Then
            triangle36_4.Visible = False
            triangle36_5.Visible = True
            triangle36_5.BringToFront()
            Exit Sub
        End If



        ' Only a left release clears _mouseDown. A release of any button other than 1 or 2 leaves
        ' the flag as it was but still runs every placement check below.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' These flags are form fields, so they are cleared on every release or a previous drop
        ' would leak into this one. trgN records that attempt N snapped the piece. trdN and trhN
        ' record that attempt N found its second and third touching neighbour and so fill form
        ' rows 2 and 3.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own numbers on its g, d and h edges (6, 3 and 6). Each form row
        ' pairs one of them with the number read from the neighbour edge that touches it.
        chiffre1g = 6
        chiffre1d = 3
        chiffre1h = 6


        ' First attempt: the piece snaps to the right of a placed triangle. The scan covers the
        ' names triangle1_1 to triangle61_5 with odd suffixes only (1, 3, 5). Each name is
        ' compared against every control in Panel1, so the work grows with 183 names times the
        ' control count.
        For a = 1 To 61

            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b



                For Each ctrl In Panel1.Controls
                    If ctrl.name = triangle Then
                        ' The piece may only attach while its top is above a line one triangle1_1
                        ' height above socle1. For example, with socle1.top 500 and a height of
                        ' 50, a drop at top 460 fails this test and the piece falls through to the
                        ' later attempts.
                        If ctrl.enabled = False And triangle36_4.top < socle1.top - triangle1_1.height Then
                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' the suffix. For "triangle12_3" this gives "12_3", so couleur1
                            ' becomes "coul12_3d". The length of 12 is only an upper bound.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle() is relied on to turn the name in couleur1 into
                            ' the numeric code in couleur, which is tested just below.
                            couleur_triangle()

                            ' The drop snaps when both offsets from the target spot (ctrl.top,
                            ' ctrl.left + 30) are within ±10 px. For example, with ctrl at left
                            ' 100 and top 200, a drop at left 137 and top 195 gives offsets 7 and
                            ' -5, so the piece snaps to left 130 and top 200.
                            If triangle36_4.top - ctrl.top <= 10 And triangle36_4.top - ctrl.top >= -10 And triangle36_4.left - (ctrl.left + 30) <= 10 And triangle36_4.left - (ctrl.left + 30) >= -10 Then

                                ' The touching d edge of the placed triangle must have code 3 or
                                ' 4. Any other code sends the piece away at once, even if another
                                ' control would have fitted.
                                If couleur = 3 Or couleur = 4 Then
                                    ' Same name pattern as couleur1. chiffrage() is relied on to
                                    ' put that edge's number into chiffred, which is saved as
                                    ' chiffre2d for form row 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to the exact coordinates is what lets the neighbour
                                    ' and overlap checks below use plain equality instead of a
                                    ' tolerance.
                                    triangle36_4.top = ctrl.top
                                    triangle36_4.left = ctrl.left + 30
                                    ' Disabling marks the piece as placed. Because its own name
                                    ' has the even suffix _4, this also makes it appear in the
                                    ' overlap scans further down, which is why those scans exclude
                                    ' "triangle36_4" by name.
                                    triangle36_4.Enabled = False
                                    ' The scan does not stop here. Names compared after this point
                                    ' are tested against the snapped position.
                                    trg1 = 1
                                Else
                                    ' Rejection on a wrong colour code: the piece goes to
                                    ' triangle36_1's location and the Sub ends before any form or
                                    ' counter update. Enabled is not touched in this branch.
                                    triangle36_4.top = triangle36_1.top
                                    triangle36_4.left = triangle36_1.left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl



            Next b
        Next a


        ' Second neighbour for attempt 1: a placed odd-suffixed triangle exactly 30 px to the
        ' right at the same top. Its g edge must have code 1 or 4, and its number becomes
        ' chiffre3g for form row 2.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.name = triangle2 Then
                            If ctrl2.enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works because the piece was just snapped. For
                                ' example, after a snap to left 130 and top 200, only a triangle
                                ' at left 160 and top 200 matches.
                                If triangle36_4.left + 30 = ctrl2.left And triangle36_4.top = ctrl2.top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle36_4.top = triangle36_1.top
                                        triangle36_4.left = triangle36_1.left
                                        ' The piece was disabled when it snapped, so it is
                                        ' re-enabled here and no longer counts as placed in any
                                        ' scan once it is sent back.
                                        triangle36_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next ctrl2



                Next d
            Next c

        End If

        ' Third neighbour for attempt 1: a placed odd-suffixed triangle exactly 53 px higher at
        ' the same left. Its b edge must have code 2 or 4, and its number becomes chiffre4b for
        ' form row 3. For example, a piece snapped at top 200 needs that triangle at top 147.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g


                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.name = triangle3 Then
                            If ctrl3.enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle36_4.top - 53 = ctrl3.top And triangle36_4.left = ctrl3.left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle36_4.top = triangle36_1.top
                                        triangle36_4.left = triangle36_1.left
                                        triangle36_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next ctrl3



                Next g

            Next f

        End If


        ' Overlap check over even-suffixed names (2, 4, 6). It runs whether or not attempt 1
        ' snapped, using the piece's current position. An exact match with another placed even
        ' piece sends this piece back and ends the Sub.
        For h = 1 To 61

            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.name = triangle4 Then
                        If ctrl4.enabled = False Then
                            ' The name test skips this piece itself, which is disabled after a
                            ' snap and would otherwise always match its own position.
                            If triangle36_4.top = ctrl4.top And triangle36_4.left = ctrl4.left And ctrl4.name <> "triangle36_4" Then
                                triangle36_4.Enabled = True
                                triangle36_4.top = triangle36_1.top
                                triangle36_4.left = triangle36_1.left
                                triangle36_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next ctrl4
            Next i
        Next h


        ' Attempt 1 succeeded, so a new calculseul window is opened for this drop. Row 1 pairs the
        ' neighbour's d number (chiffre2d) with this piece's g number (chiffre1g).
        If trg1 = 1 Then
            Dim calcul_seul As New calculseul
            calcul_seul.Show()

            ' The value of operation picks the sign: 1 is "+", 2 is "-", 3 is "x", 4 is ":". Any
            ' other value leaves the row's digit and sign fields as the form created them.
            If operation = 1 Then
                calcul_seul.chiffre1.text = chiffre2d
                calcul_seul.chiffre2.text = chiffre1g
                calcul_seul.signe1.text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the difference is never
                ' negative. For example, chiffre2d 2 and chiffre1g 6 give "6 - 2". When the
                ' numbers are equal, the else branch puts this piece's number first.
                If chiffre2d > chiffre1g Then
                    calcul_seul.chiffre1.text = chiffre2d
                    calcul_seul.chiffre2.text = chiffre1g
                Else
                    calcul_seul.chiffre1.text = chiffre1g
                    calcul_seul.chiffre2.text = chiffre2d
                End If
                calcul_seul.signe1.text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer. Rnd returns a value in [0, 1), so 2 * Rnd() +
                ' 1 lies in [1, 3) and Int yields 1 or 2. This coin flip only decides which factor
                ' is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul_seul.chiffre1.text = chiffre2d
                    calcul_seul.chiffre2.text = chiffre1g
                Else
                    calcul_seul.chiffre1.text = chiffre1g
                    calcul_seul.chiffre2.text = chiffre2d
                End If
                calcul_seul.signe1.text = "x"

            ElseIf operation = 4 Then
                ' Division also puts the larger number first. For example, 3 and 6 give "6 : 3".
                ' Nothing here checks that the division comes out exact.
                If chiffre2d > chiffre1g Then
                    calcul_seul.chiffre1.text = chiffre2d
                    calcul_seul.chiffre2.text = chiffre1g
                Else
                    calcul_seul.chiffre1.text = chiffre1g
                    calcul_seul.chiffre2.text = chiffre2d
                End If
                calcul_seul.signe1.text = ":"
            End If

            ' Row 2 exists only when the right-hand neighbour matched. It pairs that neighbour's g
            ' number (chiffre3g) with this piece's d number (chiffre1d), using the same sign and
            ' ordering rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then
                    calcul_seul.chiffre3.text = chiffre3g
                    calcul_seul.chiffre4.text = chiffre1d
                    calcul_seul.signe2.text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul_seul.chiffre3.text = chiffre3g
                        calcul_seul.chiffre4.text = chiffre1d
                    Else
                        calcul_seul.chiffre3.text = chiffre1d
                        calcul_seul.chiffre4.text = chiffre3g
                    End If
                    calcul_seul.signe2.text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre3.text = chiffre3g
                        calcul_seul.chiffre4.text = chiffre1d
                    Else
                        calcul_seul.chiffre3.text = chiffre1d
                        calcul_seul.chiffre4.text = chiffre3g
                    End If
                    calcul_seul.signe2.text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul_seul.chiffre3.text = chiffre3g
                        calcul_seul.chiffre4.text = chiffre1d
                    Else
                        calcul_seul.chiffre3.text = chiffre1d
                        calcul_seul.chiffre4.text = chiffre3g
                    End If
                    calcul_seul.signe2.text = ":"
                End If

            End If


            ' Row 3 exists only when the neighbour above matched. It pairs its b number
            ' (chiffre4b) with this piece's h number (chiffre1h).
            If trh1 = 1 Then

                If operation = 1 Then
                    calcul_seul.chiffre5.text = chiffre4b
                    calcul_seul.chiffre6.text = chiffre1h
                    calcul_seul.signe3.text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul_seul.chiffre5.text = chiffre4b
                        calcul_seul.chiffre6.text = chiffre1h
                    Else
                        calcul_seul.chiffre5.text = chiffre1h
                        calcul_seul.chiffre6.text = chiffre4b
                    End If
                    calcul_seul.signe3.text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre5.text = chiffre4b
                        calcul_seul.chiffre6.text = chiffre1h
                    Else
                        calcul_seul.chiffre5.text = chiffre1h
                        calcul_seul.chiffre6.text = chiffre4b
                    End If
                    calcul_seul.signe3.text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul_seul.chiffre5.text = chiffre4b
                        calcul_seul.chiffre6.text = chiffre1h
                    Else
                        calcul_seul.chiffre5.text = chiffre1h
                        calcul_seul.chiffre6.text = chiffre4b
                    End If
                    calcul_seul.signe3.text = ":"
                End If

            End If

            ' Rows without a matching neighbour are shown as "/" and their result box is disabled.
            ' This comes after the fill code, which never writes those rows when their flag is 0.
            If trd1 = 0 Then
                calcul_seul.chiffre3.text = "/"
                calcul_seul.chiffre4.text = "/"
                calcul_seul.resultat2.text = "/"
                calcul_seul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul_seul.chiffre5.text = "/"
                calcul_seul.chiffre6.text = "/"
                calcul_seul.resultat3.text = "/"
                calcul_seul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when row 1 is the sole exercise.
            If trd1 = 0 And trh1 = 0 Then
                calcul_seul.total.text = "/"
                calcul_seul.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each shown number label gets a "nombrechiffre x" prefix.
            ' m3 to m6 are set only for rows that exist, so absent rows keep their "/" look.
            If chiffremultiple = 1 Then

                calcul_seul.m1.text = nombrechiffre & " x"
                calcul_seul.m2.text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul_seul.m3.text = nombrechiffre & " x"
                    calcul_seul.m4.text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul_seul.m5.text = nombrechiffre & " x"
                    calcul_seul.m6.text = nombrechiffre & " x"
                End If


            End If

        End If

        ' Second attempt, tried only when attempt 1 did not snap: the piece snaps to the left of a
        ' placed triangle, at ctrl.left - 30 on the same top. It uses the same height limit and
        ' ±10 px tolerance.
        If trg1 = 0 Then


            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.enabled = False And triangle36_4.top < socle1.top - triangle1_1.height Then
                                ' Here it is the placed triangle's g edge that touches this piece,
                                ' so the code is read with the "g" suffix and must be 1 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' For example, with ctrl at left 100 the target left is 70. A drop
                                ' at left 64 gives 64 - 70 = -6, which is inside the tolerance, so
                                ' the piece snaps to left 70.
                                If triangle36_4.top - ctrl.top <= 10 And triangle36_4.top - ctrl.top >= -10 And triangle36_4.left - (ctrl.left - 30) <= 10 And triangle36_4.left - (ctrl.left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle36_4.top = ctrl.top
                                        triangle36_4.left = ctrl.left - 30
                                        triangle36_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt and is not cleared
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        ' Wrong code: sent back and the Sub ends, as in attempt 1.
                                        ' Enabled is again left unchanged in this branch.
                                        triangle36_4.top = triangle36_1.top
                                        triangle36_4.left = triangle36_1.left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next ctrl


                Next b

            Next a

            ' Second neighbour for attempt 2: a placed triangle exactly 30 px further left at the
            ' same top. Its d edge must have code 3 or 4, and its number becomes chiffre3d for row
            ' 2.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle36_4.left - 30 = ctrl2.left And triangle36_4.top = ctrl2.top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle36_4.top = triangle36_1.top
                                            triangle36_4.left = triangle36_1.left
                                            triangle36_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next ctrl2


                    Next d

                Next c
            End If


            ' Third neighbour for attempt 2 uses the same rule as in attempt 1: 53 px above at the
            ' same left, b edge code 2 or 4, stored in chiffre4b.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle36_4.top - 53 = ctrl3.top And triangle36_4.left = ctrl3.left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle36_4.top = triangle36_1.top
                                            triangle36_4.left = triangle36_1.left
                                            triangle36_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3

                    Next g

                Next f

            End If

            ' Overlap check for the attempt 2 position. It runs even when attempt 2 did not snap,
            ' because it sits only inside the attempt 1 failure branch.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle36_4.top = ctrl4.top And triangle36_4.left = ctrl4.left And ctrl4.name <> "triangle36_4" Then
                                    triangle36_4.Enabled = True
                                    triangle36_4.top = triangle36_1.top
                                    triangle36_4.left = triangle36_1.left
                                    triangle36_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next ctrl4
                Next i
            Next h


            ' Row 1 pairs the neighbour's g number (chiffre2g) with this piece's d number
            ' (chiffre1d). The piece sits to the left, so its d edge is the one touching.
            If trg2 = 1 Then
                Dim calcul_seul As New calculseul
                calcul_seul.Show()

                If operation = 1 Then
                    calcul_seul.chiffre1.text = chiffre2g
                    calcul_seul.chiffre2.text = chiffre1d
                    calcul_seul.signe1.text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul_seul.chiffre1.text = chiffre2g
                        calcul_seul.chiffre2.text = chiffre1d
                    Else
                        calcul_seul.chiffre1.text = chiffre1d
                        calcul_seul.chiffre2.text = chiffre2g
                    End If
                    calcul_seul.signe1.text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre1.text = chiffre2g
                        calcul_seul.chiffre2.text = chiffre1d
                    Else
                        calcul_seul.chiffre1.text = chiffre1d
                        calcul_seul.chiffre2.text = chiffre2g
                    End If
                    calcul_seul.signe1.text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul_seul.chiffre1.text = chiffre2g
                        calcul_seul.chiffre2.text = chiffre1d
                    Else
                        calcul_seul.chiffre1.text = chiffre1d
                        calcul_seul.chiffre2.text = chiffre2g
                    End If
                    calcul_seul.signe1.text = ":"
                End If

                ' Row 2 pairs the left neighbour's d number (chiffre3d) with this piece's g number
                ' (chiffre1g).
                If trd2 = 1 Then

                    If operation = 1 Then
                        calcul_seul.chiffre3.text = chiffre3d
                        calcul_seul.chiffre4.text = chiffre1g
                        calcul_seul.signe2.text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.text = chiffre3d
                            calcul_seul.chiffre4.text = chiffre1g
                        Else
                            calcul_seul.chiffre3.text = chiffre1g
                            calcul_seul.chiffre4.text = chiffre3d
                        End If
                        calcul_seul.signe2.text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul.chiffre3.text = chiffre3d
                            calcul_seul.chiffre4.text = chiffre1g
                        Else
                            calcul_seul.chiffre3.text = chiffre1g
                            calcul_seul.chiffre4.text = chiffre3d
                        End If
                        calcul_seul.signe2.text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.text = chiffre3d
                            calcul_seul.chiffre4.text = chiffre1g
                        Else
                            calcul_seul.chiffre3.text = chiffre1g
                            calcul_seul.chiffre4.text = chiffre3d
                        End If
                        calcul_seul.signe2.text = ":"
                    End If

                End If


                ' Row 3 is the same pairing as in attempt 1: the b number above (chiffre4b) with
                ' this piece's h number (chiffre1h).
                If trh2 = 1 Then

                    If operation = 1 Then
                        calcul_seul.chiffre5.text = chiffre4b
                        calcul_seul.chiffre6.text = chiffre1h
                        calcul_seul.signe3.text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul_seul.chiffre5.text = chiffre4b
                            calcul_seul.chiffre6.text = chiffre1h
                        Else
                            calcul_seul.chiffre5.text = chiffre1h
                            calcul_seul.chiffre6.text = chiffre4b
                        End If
                        calcul_seul.signe3.text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul.chiffre5.text = chiffre4b
                            calcul_seul.chiffre6.text = chiffre1h
                        Else
                            calcul_seul.chiffre5.text = chiffre1h
                            calcul_seul.chiffre6.text = chiffre4b
                        End If
                        calcul_seul.signe3.text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul_seul.chiffre5.text = chiffre4b
                            calcul_seul.chiffre6.text = chiffre1h
                        Else
                            calcul_seul.chiffre5.text = chiffre1h
                            calcul_seul.chiffre6.text = chiffre4b
                        End If
                        calcul_seul.signe3.text = ":"
                    End If

                End If

                ' Absent rows get "/" and a disabled result box, as in attempt 1.
                If trd2 = 0 Then
                    calcul_seul.chiffre3.text = "/"
                    calcul_seul.chiffre4.text = "/"
                    calcul_seul.resultat2.text = "/"
                    calcul_seul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul_seul.chiffre5.text = "/"
                    calcul_seul.chiffre6.text = "/"
                    calcul_seul.resultat3.text = "/"
                    calcul_seul.resultat3.Enabled = False
                End If
                ' The total box is disabled when only row 1 was filled.
                If trd2 = 0 And trh2 = 0 Then
                    calcul_seul.total.text = "/"
                    calcul_seul.total.Enabled = False
                End If


                ' Same multiplier prefix as attempt 1, limited to the rows that exist.
                If chiffremultiple = 1 Then

                    calcul_seul.m1.text = nombrechiffre & " x"
                    calcul_seul.m2.text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul_seul.m3.text = nombrechiffre & " x"
                        calcul_seul.m4.text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then

                        calcul_seul.m5.text = nombrechiffre & " x"
                        calcul_seul.m6.text = nombrechiffre & " x"
                    End If


                End If
            End If

        End If




        ' Third attempt, tried only when neither side snap worked: the piece snaps directly below
        ' a placed triangle, at ctrl.top + 53 with the same left.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.enabled = False And triangle36_4.top < socle1.top - triangle1_1.height Then
                                ' The placed triangle's b edge is the one that touches here, so
                                ' its code must be 2 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' For example, with ctrl at top 200 and left 100, a drop at top
                                ' 258 and left 95 gives 258 - 200 - 53 = 5 and 95 - 100 = -5. Both
                                ' are within ±10, so the piece snaps to top 253 and left 100.
                                If triangle36_4.top - ctrl.top - 53 <= 10 And triangle36_4.top - ctrl.top - 53 >= -10 And triangle36_4.left - ctrl.left <= 10 And triangle36_4.left - ctrl.left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle36_4.top = ctrl.top + 53
                                        triangle36_4.left = ctrl.left
                                        triangle36_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle36_4.top = triangle36_1.top
                                        triangle36_4.left = triangle36_1.left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next ctrl

                Next b

            Next a

            ' Second neighbour for attempt 3: a triangle exactly 30 px to the left at the same
            ' top. Its d edge code must be 3 or 4, and its number becomes chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle36_4.left - 30 = ctrl2.left And triangle36_4.top = ctrl2.top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle36_4.top = triangle36_1.top
                                            triangle36_4.left = triangle36_1.left
                                            triangle36_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next ctrl2

                    Next d
                Next c

            End If
            ' Third neighbour for attempt 3 is a triangle 30 px to the right, not one above. Its g
            ' edge code must be 1 or 4, and its number becomes chiffre4g. This attempt has no
            ' check above the piece.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle36_4.left + 30 = ctrl3.left And triangle36_4.top = ctrl3.top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle36_4.top = triangle36_1.top
                                            triangle36_4.left = triangle36_1.left
                                            triangle36_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next ctrl3

                    Next g
                Next f

            End If

            ' Overlap check for the attempt 3 position, with the same self-exclusion by name.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle36_4.top = ctrl4.top And triangle36_4.left = ctrl4.left And ctrl4.name <> "triangle36_4" Then
                                    triangle36_4.Enabled = True
                                    triangle36_4.top = triangle36_1.top
                                    triangle36_4.left = triangle36_1.left
                                    triangle36_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If

                    Next ctrl4
                Next i
            Next h



            ' Row 1 pairs the b number of the triangle above (chiffre2b) with this piece's h
            ' number (chiffre1h).
            If trg3 = 1 Then
                Dim calcul_seul As New calculseul
                calcul_seul.Show()

                If operation = 1 Then
                    calcul_seul.chiffre1.text = chiffre2b
                    calcul_seul.chiffre2.text = chiffre1h
                    calcul_seul.signe1.text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul_seul.chiffre1.text = chiffre2b
                        calcul_seul.chiffre2.text = chiffre1h
                    Else
                        calcul_seul.chiffre1.text = chiffre1h
                        calcul_seul.chiffre2.text = chiffre2b
                    End If
                    calcul_seul.signe1.text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre1.text = chiffre2b
                        calcul_seul.chiffre2.text = chiffre1h
                    Else
                        calcul_seul.chiffre1.text = chiffre1h
                        calcul_seul.chiffre2.text = chiffre2b
                    End If
                    calcul_seul.signe1.text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul_seul.chiffre1.text = chiffre2b
                        calcul_seul.chiffre2.text = chiffre1h
                    Else
                        calcul_seul.chiffre1.text = chiffre1h
                        calcul_seul.chiffre2.text = chiffre2b
                    End If
                    calcul_seul.signe1.text = ":"
                End If

                ' Row 2 pairs the left neighbour's d number (chiffre3d) with this piece's g number
                ' (chiffre1g).
                If trd3 = 1 Then

                    If operation = 1 Then
                        calcul_seul.chiffre3.text = chiffre3d
                        calcul_seul.chiffre4.text = chiffre1g
                        calcul_seul.signe2.text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.text = chiffre3d
                            calcul_seul.chiffre4.text = chiffre1g
                        Else
                            calcul_seul.chiffre3.text = chiffre1g
                            calcul_seul.chiffre4.text = chiffre3d
                        End If
                        calcul_seul.signe2.text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul.chiffre3.text = chiffre3d
                            calcul_seul.chiffre4.text = chiffre1g
                        Else
                            calcul_seul.chiffre3.text = chiffre1g
                            calcul_seul.chiffre4.text = chiffre3d
                        End If
                        calcul_seul.signe2.text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.text = chiffre3d
                            calcul_seul.chiffre4.text = chiffre1g
                        Else
                            calcul_seul.chiffre3.text = chiffre1g
                            calcul_seul.chiffre4.text = chiffre3d
                        End If
                        calcul_seul.signe2.text = ":"
                    End If

                End If

                ' Row 3 pairs the right neighbour's g number (chiffre4g) with this piece's d
                ' number (chiffre1d).
                If trh3 = 1 Then

                    If operation = 1 Then
                        calcul_seul.chiffre5.text = chiffre4g
                        calcul_seul.chiffre6.text = chiffre1d
                        calcul_seul.signe3.text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul_seul.chiffre5.text = chiffre4g
                            calcul_seul.chiffre6.text = chiffre1d
                        Else
                            calcul_seul.chiffre5.text = chiffre1d
                            calcul_seul.chiffre6.text = chiffre4g
                        End If
                        calcul_seul.signe3.text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul.chiffre5.text = chiffre4g
                            calcul_seul.chiffre6.text = chiffre1d
                        Else
                            calcul_seul.chiffre5.text = chiffre1d
                            calcul_seul.chiffre6.text = chiffre4g
                        End If
                        calcul_seul.signe3.text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul_seul.chiffre5.text = chiffre4g
                            calcul_seul.chiffre6.text = chiffre1d
                        Else
                            calcul_seul.chiffre5.text = chiffre1d
                            calcul_seul.chiffre6.text = chiffre4g

                        End If
                        calcul_seul.signe3.text = ":"
                    End If

                End If

                ' Absent rows get "/" and a disabled result box, as in the other attempts.
                If trd3 = 0 Then
                    calcul_seul.chiffre3.text = "/"
                    calcul_seul.chiffre4.text = "/"
                    calcul_seul.resultat2.text = "/"
                    calcul_seul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul_seul.chiffre5.text = "/"
                    calcul_seul.chiffre6.text = "/"
                    calcul_seul.resultat3.text = "/"
                    calcul_seul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul_seul.total.text = "/"
                    calcul_seul.total.Enabled = False
                End If


                ' Same multiplier prefix as the other attempts, limited to the rows that exist.
                If chiffremultiple = 1 Then

                    calcul_seul.m1.text = nombrechiffre & " x"
                    calcul_seul.m2.text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul_seul.m3.text = nombrechiffre & " x"
                        calcul_seul.m4.text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then

                        calcul_seul.m5.text = nombrechiffre & " x"
                        calcul_seul.m6.text = nombrechiffre & " x"
                    End If


                End If

            End If

        End If


        ' No attempt snapped, so the piece returns to triangle36_1's location. Enabled is not
        ' changed, and the counter below stays as it is.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle36_4.top = triangle36_1.top
            triangle36_4.left = triangle36_1.left
        End If

        ' Reached only when no rejection triggered an Exit Sub. The counter therefore rises by
        ' exactly one per accepted drop, and compteur shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.text = compteurtriangle
        End If

    End Sub

End Class
