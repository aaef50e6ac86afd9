' Handles releasing the mouse over the triangle52_5 piece on Panel1. A right click swaps it for
' triangle52_6. Otherwise the code tries three placements in turn, each against an already placed,
' disabled triangle: to that triangle's right, then to its left, then above it. Each placement
' checks colour codes through couleur_triangle and reads edge values through chiffrage, passing
' data through the shared couleur1/couleur and chiffre/chiffre* fields, so each key field must be
' set before its helper is called. A successful placement opens a calculseul form with up to three
' operand rows and increments compteurtriangle; a colour mismatch or an overlap sends the piece
' back to triangle52_2's coordinates.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Every Exit Sub below the right-click branch first moves the piece to triangle52_2's
    ''' coordinates. Because each one returns before the counter update at the end, only a pass that
    ''' finishes with at least one trg flag set counts a triangle.
    ''' </summary>
    Private Sub triangle52_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle52_5.MouseUpEvent
        ' Button 2 only swaps the visible control and returns before any placement logic, so none
        ' of the flags below are touched.
        If e.button = 2 Then
            Me.triangle52_5.Visible = False
            Me.triangle52_6.Visible = True
            Me.triangle52_6.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only for button 1. Any other button value still runs the placement
        ' code with _mouseDown left as it was.
        If e.button = 1 Then _mouseDown = False
        ' These flags persist between events, so they are zeroed on every release. trg1, trg2 and
        ' trg3 record which of the three anchor placements matched, and the trd and trh flags
        ' record the extra side and lower neighbours found for that placement.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge values. chiffre1g is paired with a triangle on its left,
        ' chiffre1d with one on its right, and chiffre1b with one below it, as the form rows
        ' further down show.
        chiffre1g = 4
        chiffre1d = 6
        chiffre1b = 2
        ' First placement: look for a placed triangle whose right side the piece sits against.
        ' That gives 61 × 3 = 183 candidate names, and each name lookup walks the whole
        ' Panel1.Controls collection.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' Only even suffixes 2, 4 and 6 are tried here, giving names such as
                ' "triangle12_4".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must be disabled and must lie above socle1.Top minus one
                        ' triangle height. The neighbour scans further down do not apply this
                        ' height test.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' The name is 8 letters long, so Mid from position 9 keeps the rest:
                            ' "triangle12_4" gives "12_4", and couleur1 becomes "coul12_4d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set before this call because the test below reads
                            ' couleur once the call returns.
                            couleur_triangle()
                            ' The piece must be within 10 pixels in both axes of the spot 30
                            ' pixels right of the anchor. For example, with the anchor at Left 100
                            ' and the piece at Left 137, 137 − 130 = 7, which is inside the
                            ' window, so the piece snaps to Left 130.
                            If triangle52_5.Top - ctrl.Top <= 10 And triangle52_5.Top - ctrl.Top >= -10 And triangle52_5.Left - (ctrl.Left + 30) <= 10 And triangle52_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' For this "d" key only codes 3 and 4 are accepted.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre carries the key into chiffrage, and chiffred is read
                                    ' afterwards as the anchor's value.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap sets exact coordinates, and the neighbour and
                                    ' overlap scans below rely on that because they compare with
                                    ' strict equality.
                                    triangle52_5.Top = ctrl.Top
                                    triangle52_5.Left = ctrl.Left + 30
                                    ' Disabling the piece gives it the same state the scans use to
                                    ' recognise placed triangles. The loop is not left on a match,
                                    ' so a later control inside the window can still move the
                                    ' piece again.
                                    triangle52_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch sends the piece back and ends the handler
                                    ' before a form is opened or the counter changes.
                                    triangle52_5.Top = triangle52_2.Top
                                    triangle52_5.Left = triangle52_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next

            Next
        Next
        ' Look for a placed triangle directly to the right, at exactly Left + 30 on the same Top.
        ' For example, a piece snapped to Left 130 pairs with a control at Left 160.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's left side is the one touching this piece, so its
                                ' key ends in "g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle52_5.Left + 30 = ctrl2.Left And triangle52_5.Top = ctrl2.Top Then
                                    ' Only codes 1 and 4 are accepted on a "g" key.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' The piece has already been snapped and disabled here, so
                                        ' rejecting it restores both its position and Enabled.
                                        ' Exiting also keeps the trg1 = 1 already set from
                                        ' reaching the form or the counter.
                                        triangle52_5.Top = triangle52_2.Top

                                        triangle52_5.Left = triangle52_2.Left
                                        triangle52_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Look for a triangle directly below, exactly 53 pixels lower with the same Left. Its "h"
        ' key may carry any code from 1 to 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle52_5.Top + 53 = ctrl3.Top And triangle52_5.Left = ctrl3.Left Then
                                    ' Any other code from couleur_triangle rejects the placement,
                                    ' just as a side mismatch does.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle52_5.Top = triangle52_2.Top

                                        triangle52_5.Left = triangle52_2.Left
                                        triangle52_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over the odd-numbered controls (suffixes 1, 3 and 5). It runs whether or
        ' not trg1 was set, and rejects the piece if any other disabled one sits at exactly its
        ' coordinates.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle52_5 itself has an odd suffix and, once snapped, is disabled
                            ' at its own spot, so its name has to be excluded or it would always
                            ' collide with itself.
                            If triangle52_5.Top = ctrl4.Top And triangle52_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle52_5" Then


                                ' Both Enabled resets before and after the move leave the piece
                                ' enabled at triangle52_2's position.
                                triangle52_5.Enabled = True

                                triangle52_5.Top = triangle52_2.Top

                                triangle52_5.Left = triangle52_2.Left
                                triangle52_5.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next

            Next
        Next
        ' Fill a fresh calculseul form for the first placement. Row 1 always pairs the anchor
        ' value chiffre2d with chiffre1g.
        If trg1 = 1 Then

            ' A new form instance is created and shown on every successful placement; its fields
            ' are filled after Show.
            Dim test As New calculseul
            test.Show()
            ' operation picks the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":".
            If operation = 1 Then

                test.chiffre1.Text = chiffre2d
                test.chiffre2.Text = chiffre1g
                test.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction the larger value goes first, so the difference is never
                ' negative. For example, 7 and 4 show as 7 - 4. When the values are equal the Else
                ' branch is taken, which yields the same numbers.
                If chiffre2d > chiffre1g Then
                    test.chiffre1.Text = chiffre2d
                    test.chiffre2.Text = chiffre1g
                Else
                    test.chiffre1.Text = chiffre1g
                    test.chiffre2.Text = chiffre2d
                End If
                test.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Rnd is in [0, 1), so 2 × Rnd + 1 is in [1, 3) and Int gives 1 or 2. That chooses
                ' either operand order with about even chance, reseeded from the timer each time.
                Randomize()
                mul = Int(((2 * Rnd) + 1))
                If mul = 1 Then
                    test.chiffre1.Text = chiffre2d
                    test.chiffre2.Text = chiffre1g
                Else
                    test.chiffre1.Text = chiffre1g
                    test.chiffre2.Text = chiffre2d
                End If
                test.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' For division the larger value also goes first. For example, 2 and 6 show as 6 :
                ' 2.
                If chiffre2d > chiffre1g Then
                    test.chiffre1.Text = chiffre2d
                    test.chiffre2.Text = chiffre1g
                Else
                    test.chiffre1.Text = chiffre1g
                    test.chiffre2.Text = chiffre2d
                End If
                test.signe1.Text = ":"
            End If
            ' Row 2 is filled only when a right neighbour was found. It pairs that neighbour's
            ' chiffre3g with this piece's chiffre1d, using the same operand ordering rules as row
            ' 1.
            If trd1 = 1 Then
                If operation = 1 Then

                    test.chiffre3.Text = chiffre3g
                    test.chiffre4.Text = chiffre1d
                    test.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        test.chiffre3.Text = chiffre3g
                        test.chiffre4.Text = chiffre1d
                    Else
                        test.chiffre3.Text = chiffre1d
                        test.chiffre4.Text = chiffre3g
                    End If
                    test.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(((2 * Rnd) + 1))
                    If mul = 1 Then
                        test.chiffre3.Text = chiffre3g
                        test.chiffre4.Text = chiffre1d
                    Else
                        test.chiffre3.Text = chiffre1d
                        test.chiffre4.Text = chiffre3g
                    End If
                    test.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        test.chiffre3.Text = chiffre3g
                        test.chiffre4.Text = chiffre1d
                    Else
                        test.chiffre3.Text = chiffre1d
                        test.chiffre4.Text = chiffre3g
                    End If
                    test.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower neighbour's chiffre4h with chiffre1b under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then

                    test.chiffre5.Text = chiffre4h
                    test.chiffre6.Text = chiffre1b
                    test.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        test.chiffre5.Text = chiffre4h
                        test.chiffre6.Text = chiffre1b
                    Else
                        test.chiffre5.Text = chiffre1b
                        test.chiffre6.Text = chiffre4h
                    End If
                    test.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(((2 * Rnd) + 1))
                    If mul = 1 Then
                        test.chiffre5.Text = chiffre4h
                        test.chiffre6.Text = chiffre1b
                    Else
                        test.chiffre5.Text = chiffre1b
                        test.chiffre6.Text = chiffre4h
                    End If
                    test.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        test.chiffre5.Text = chiffre4h
                        test.chiffre6.Text = chiffre1b
                    Else
                        test.chiffre5.Text = chiffre1b
                        test.chiffre6.Text = chiffre4h
                    End If
                    test.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in every cell, and its result box is disabled so
            ' it cannot be filled in.
            If trd1 = 0 Then
                test.chiffre3.Text = "/"
                test.chiffre4.Text = "/"
                test.resultat2.Text = "/"
                test.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                test.chiffre5.Text = "/"
                test.chiffre6.Text = "/"
                test.resultat3.Text = "/"
                test.resultat3.Enabled = False
            End If
            ' When only row 1 is active there is nothing to sum, so the total box is disabled as
            ' well.
            If trd1 = 0 And trh1 = 0 Then
                test.total.Text = "/"
                test.total.Enabled = False
            End If
            ' With chiffremultiple set to 1, the m labels show nombrechiffre followed by " x". m1
            ' and m2 always get it; the other pairs get it only for active rows.
            If chiffremultiple = 1 Then

                test.m1.Text = nombrechiffre & " x"
                test.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    test.m3.Text = nombrechiffre & " x"
                    test.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    test.m5.Text = nombrechiffre & " x"
                    test.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second placement, tried only when no anchor was found on the left: look for a placed
        ' triangle whose left side the piece sits against. The piece's target is 30 pixels left of
        ' the anchor, within 10 pixels. For example, with the anchor at Left 200, a piece at Left
        ' 165 gives 165 − 170 = −5 and snaps to 170.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's left side touches the piece, so the key ends in "g"
                                ' and accepts codes 1 and 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle52_5.Top - ctrl.Top <= 10 And triangle52_5.Top - ctrl.Top >= -10 And triangle52_5.Left - (ctrl.Left - 30) <= 10 And triangle52_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle52_5.Top = ctrl.Top
                                        triangle52_5.Left = ctrl.Left - 30
                                        triangle52_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only here and is not cleared anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle52_5.Top = triangle52_2.Top
                                        triangle52_5.Left = triangle52_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next
            ' Look for a placed neighbour exactly 30 pixels to the left. Its right side ("d" key,
            ' codes 3 or 4) supplies chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle52_5.Left - 30 = ctrl2.Left And triangle52_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle52_5.Top = triangle52_2.Top
                                            triangle52_5.Left = triangle52_2.Left
                                            triangle52_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same lower-neighbour test as in the first placement, now recorded in trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle52_5.Top + 53 = ctrl3.Top And triangle52_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle52_5.Top = triangle52_2.Top
                                            triangle52_5.Left = triangle52_2.Left
                                            triangle52_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check runs again after this placement, whether or not trg2 was set.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle52_5.Top = ctrl4.Top And triangle52_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle52_5" Then

                                    triangle52_5.Enabled = True

                                    triangle52_5.Top = triangle52_2.Top
                                    triangle52_5.Left = triangle52_2.Left
                                    triangle52_5.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The rows mirror the first placement with sides swapped: row 1 is chiffre2g against
            ' chiffre1d, and row 2 is chiffre3d against chiffre1g.
            If trg2 = 1 Then
                Dim test As New calculseul
                test.Show()
                If operation = 1 Then

                    test.chiffre1.Text = chiffre2g
                    test.chiffre2.Text = chiffre1d
                    test.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        test.chiffre1.Text = chiffre2g
                        test.chiffre2.Text = chiffre1d
                    Else
                        test.chiffre1.Text = chiffre1d
                        test.chiffre2.Text = chiffre2g
                    End If
                    test.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(((2 * Rnd) + 1))
                    If mul = 1 Then
                        test.chiffre1.Text = chiffre2g
                        test.chiffre2.Text = chiffre1d
                    Else
                        test.chiffre1.Text = chiffre1d
                        test.chiffre2.Text = chiffre2g
                    End If
                    test.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        test.chiffre1.Text = chiffre2g
                        test.chiffre2.Text = chiffre1d
                    Else
                        test.chiffre1.Text = chiffre1d
                        test.chiffre2.Text = chiffre2g
                    End If
                    test.signe1.Text = ":"
                End If
                ' Row 2 uses the left neighbour's value against chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then

                        test.chiffre3.Text = chiffre3d
                        test.chiffre4.Text = chiffre1g
                        test.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            test.chiffre3.Text = chiffre3d
                            test.chiffre4.Text = chiffre1g
                        Else
                            test.chiffre3.Text = chiffre1g
                            test.chiffre4.Text = chiffre3d
                        End If
                        test.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(((2 * Rnd) + 1))
                        If mul = 1 Then
                            test.chiffre3.Text = chiffre3d
                            test.chiffre4.Text = chiffre1g
                        Else
                            test.chiffre3.Text = chiffre1g
                            test.chiffre4.Text = chiffre3d
                        End If
                        test.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            test.chiffre3.Text = chiffre3d
                            test.chiffre4.Text = chiffre1g
                        Else
                            test.chiffre3.Text = chiffre1g
                            test.chiffre4.Text = chiffre3d
                        End If
                        test.signe2.Text = ":"
                    End If
                End If
                ' Row 3 again pairs the lower neighbour's chiffre4h with chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then

                        test.chiffre5.Text = chiffre4h
                        test.chiffre6.Text = chiffre1b
                        test.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            test.chiffre5.Text = chiffre4h
                            test.chiffre6.Text = chiffre1b
                        Else
                            test.chiffre5.Text = chiffre1b
                            test.chiffre6.Text = chiffre4h
                        End If
                        test.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(((2 * Rnd) + 1))
                        If mul = 1 Then
                            test.chiffre5.Text = chiffre4h
                            test.chiffre6.Text = chiffre1b
                        Else
                            test.chiffre5.Text = chiffre1b
                            test.chiffre6.Text = chiffre4h
                        End If
                        test.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            test.chiffre5.Text = chiffre4h
                            test.chiffre6.Text = chiffre1b
                        Else
                            test.chiffre5.Text = chiffre1b
                            test.chiffre6.Text = chiffre4h
                        End If
                        test.signe3.Text = ":"
                    End If
                End If

                ' Same placeholder and disabling rules as in the first form, driven by trd2 and
                ' trh2.
                If trd2 = 0 Then
                    test.chiffre3.Text = "/"
                    test.chiffre4.Text = "/"
                    test.resultat2.Text = "/"
                    test.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    test.chiffre5.Text = "/"
                    test.chiffre6.Text = "/"
                    test.resultat3.Text = "/"
                    test.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    test.total.Text = "/"
                    test.total.Enabled = False
                End If
                ' The m labels follow the active rows of this placement.
                If chiffremultiple = 1 Then

                    test.m1.Text = nombrechiffre & " x"
                    test.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        test.m3.Text = nombrechiffre & " x"
                        test.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        test.m5.Text = nombrechiffre & " x"
                        test.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' Third placement, tried only when neither side anchor matched: look for a placed triangle
        ' directly below. The test keeps the piece's Top within 10 pixels of the anchor's Top
        ' minus 53. For example, with the anchor at Top 200 and the piece at Top 150, 150 − 200 +
        ' 53 = 3, so the piece snaps to Top 147 with the anchor's Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's "h" key is used here, and any code from 1 to 4 is
                                ' accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle52_5.Top - ctrl.Top + 53 <= 10 And triangle52_5.Top - ctrl.Top + 53 >= -10 And triangle52_5.Left - ctrl.Left <= 10 And triangle52_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle52_5.Top = ctrl.Top - 53
                                        triangle52_5.Left = ctrl.Left
                                        triangle52_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle52_5.Top = triangle52_2.Top
                                        triangle52_5.Left = triangle52_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next
            ' Look for a left neighbour at exactly Left − 30, whose "d" key supplies chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle52_5.Left - 30 = ctrl2.Left And triangle52_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle52_5.Top = triangle52_2.Top
                                            triangle52_5.Left = triangle52_2.Left
                                            triangle52_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Look for a right neighbour at exactly Left + 30, whose "g" key supplies chiffre3g.
            ' This scan sets trd3 too, so either side neighbour turns on row 2.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle52_5.Left + 30 = ctrl3.Left And triangle52_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle52_5.Top = triangle52_2.Top
                                            triangle52_5.Left = triangle52_2.Left
                                            triangle52_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check runs a third time, with the same rules as before.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle52_5.Top = ctrl4.Top And triangle52_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle52_5" Then


                                    triangle52_5.Enabled = True

                                    triangle52_5.Top = triangle52_2.Top
                                    triangle52_5.Left = triangle52_2.Left
                                    triangle52_5.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Row 1 pairs the anchor's chiffre2h with this piece's chiffre1b.
            If trg3 = 1 Then

                Dim test As New calculseul
                test.Show()
                If operation = 1 Then

                    test.chiffre1.Text = chiffre2h
                    test.chiffre2.Text = chiffre1b
                    test.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        test.chiffre1.Text = chiffre2h
                        test.chiffre2.Text = chiffre1b
                    Else
                        test.chiffre1.Text = chiffre1b
                        test.chiffre2.Text = chiffre2h
                    End If
                    test.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(((2 * Rnd) + 1))
                    If mul = 1 Then
                        test.chiffre1.Text = chiffre2h
                        test.chiffre2.Text = chiffre1b
                    Else
                        test.chiffre1.Text = chiffre1b
                        test.chiffre2.Text = chiffre2h
                    End If
                    test.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        test.chiffre1.Text = chiffre2h
                        test.chiffre2.Text = chiffre1b
                    Else
                        test.chiffre1.Text = chiffre1b
                        test.chiffre2.Text = chiffre2h
                    End If
                    test.signe1.Text = ":"
                End If
                ' Row 2 always shows chiffre3d against chiffre1g, whichever side neighbour set
                ' trd3.
                If trd3 = 1 Then
                    If operation = 1 Then

                        test.chiffre3.Text = chiffre3d
                        test.chiffre4.Text = chiffre1g
                        test.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            test.chiffre3.Text = chiffre3d
                            test.chiffre4.Text = chiffre1g
                        Else
                            test.chiffre3.Text = chiffre1g
                            test.chiffre4.Text = chiffre3d
                        End If
                        test.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(((2 * Rnd) + 1))
                        If mul = 1 Then
                            test.chiffre3.Text = chiffre3d
                            test.chiffre4.Text = chiffre1g
                        Else
                            test.chiffre3.Text = chiffre1g
                            test.chiffre4.Text = chiffre3d
                        End If
                        test.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            test.chiffre3.Text = chiffre3d
                            test.chiffre4.Text = chiffre1g
                        Else
                            test.chiffre3.Text = chiffre1g
                            test.chiffre4.Text = chiffre3d
                        End If
                        test.signe2.Text = ":"
                    End If
                End If
                ' No scan in this placement sets trh3, so it keeps the 0 from the reset and the
                ' trh3 = 0 block below fills row 3 with "/".
                If trh3 = 1 Then
                    If operation = 1 Then

                        test.chiffre5.Text = chiffre4h
                        test.chiffre6.Text = chiffre1b
                        test.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            test.chiffre5.Text = chiffre4h
                            test.chiffre6.Text = chiffre1b
                        Else
                            test.chiffre5.Text = chiffre1b
                            test.chiffre6.Text = chiffre4h
                        End If
                        test.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(((2 * Rnd) + 1))
                        If mul = 1 Then
                            test.chiffre5.Text = chiffre4h
                            test.chiffre6.Text = chiffre1b
                        Else
                            test.chiffre5.Text = chiffre1b
                            test.chiffre6.Text = chiffre4h
                        End If
                        test.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            test.chiffre5.Text = chiffre4h
                            test.chiffre6.Text = chiffre1b
                        Else
                            test.chiffre5.Text = chiffre1b
                            test.chiffre6.Text = chiffre4h
                        End If
                        test.signe3.Text = ":"
                    End If
                End If
                ' The placeholder rules match the other two forms.
                If trd3 = 0 Then
                    test.chiffre3.Text = "/"
                    test.chiffre4.Text = "/"
                    test.resultat2.Text = "/"
                    test.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    test.chiffre5.Text = "/"
                    test.chiffre6.Text = "/"
                    test.resultat3.Text = "/"
                    test.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    test.total.Text = "/"
                    test.total.Enabled = False
                End If
                ' The m labels follow trd3 and trh3.
                If chiffremultiple = 1 Then

                    test.m1.Text = nombrechiffre & " x"
                    test.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        test.m3.Text = nombrechiffre & " x"
                        test.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        test.m5.Text = nombrechiffre & " x"
                        test.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Reaching this point with any anchor flag set means no Exit Sub fired, so the placement
        ' is counted and shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' With no anchor found the piece goes back to triangle52_2's coordinates. Enabled is left
        ' alone because it is only cleared on a successful snap.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle52_5.Top = triangle52_2.Top
            triangle52_5.Left = triangle52_2.Left
        End If
    End Sub
End Class
