' Handles the release of the draggable piece triangle24_1 on Panel1. A right click swaps it for
' its twin triangle24_2, and a left-button drop tries to snap it against a placed triangle whose
' name ends in _2, _4 or _6. Up to three placements are tried in order: to the right of a placed
' triangle, to its left, then above it. Each placement is gated by the color code that
' couleur_triangle yields for the touching edge, and is followed by exact-position checks for
' further neighbors and for overlap with a placed triangle ending in _1, _3 or _5. Any rejection
' puts the piece on its twin's position and leaves the handler. A successful placement opens a
' calculseul window with one exercise per touching edge, built from this piece's own edge numbers
' and the numbers chiffrage yields, then bumps the placed-piece counter; operation,
' chiffremultiple and nombrechiffre shape that exercise.
Imports System.Math
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Runs once per button release on the piece. Every outcome ends in one of three states: the
    ''' piece is swapped for its twin, it is snapped and disabled with an exercise window open, or
    ''' it is moved to the twin's position.
    ''' </summary>
    Private Sub triangle24_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle24_1.MouseUpEvent
        ' Button 2 is the right mouse button. It swaps this piece for its twin triangle24_2 and
        ' brings the twin to the front. The drop logic below does not run afterwards.
        If e.button = 2 Then
            triangle24_1.Visible = False
            triangle24_2.Visible = True
            triangle24_2.BringToFront()
            Exit Sub

        End If
        ' Only button 1 clears the drag state. Button 2 has already left the handler, and any
        ' other button value still runs the drop logic below with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False

        End If

        ' None of these nine flags is declared in this method, so they keep their values between
        ' drops and must be cleared first; the later branches are chosen by them. The digit is the
        ' placement attempt (1 right, 2 left, 3 above); trg marks the first contact, trd a side
        ' neighbor and trh a neighbor below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers on this piece's own edges. chiffre1g is paired with a neighbor's d edge on
        ' the left side, chiffre1d with a neighbor's g edge on the right side, and chiffre1b with
        ' a neighbor's h edge across the bottom.
        chiffre1g = 4
        chiffre1d = 9
        chiffre1b = 6

        ' Only the window for the attempt that finds a contact is created, so at most one of these
        ' three is ever shown per drop.
        Dim calcul1 As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul

        ' a runs 1 to 61 and b takes 2, 4 and 6, giving 183 candidate names. For each name every
        ' control in Panel1 is scanned, so the cost grows with both counts.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. The Top test keeps only
                        ' triangles whose top lies more than one triangle1_1 height above socle1's
                        ' top.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 removes the 8-letter prefix "triangle"; for
                            ' example, triangle12_4 gives couleur1 = "coul12_4d". A length of 12
                            ' covers every suffix up to 61_6. The check below reads couleur right
                            ' after couleur_triangle runs on couleur1, so couleur1 must be set
                            ' first.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window of ±10 px around the slot 30 px right of ctrl at the
                            ' same height. Example: ctrl at Left 100, Top 200 and a drop at Left
                            ' 137, Top 195 gives offsets 7 and -5, so the piece snaps to Left 130,
                            ' Top 200.
                            If triangle24_1.Top - ctrl.Top <= 10 And triangle24_1.Top - ctrl.Top >= -10 And triangle24_1.Left - (ctrl.Left + 30) <= 10 And triangle24_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' The d edge it touches must carry code 2 or 4. Any other code
                                ' rejects the drop at once, before the neighbor and overlap checks
                                ' run.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage reads chiffre and its result is taken from
                                    ' chiffred, so chiffre must be set to the same coul name
                                    ' before the call.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping puts the piece exactly on the grid. That is why the
                                    ' neighbor checks that follow can use exact equality instead
                                    ' of a window.
                                    triangle24_1.Top = ctrl.Top
                                    triangle24_1.Left = ctrl.Left + 30
                                    ' Disabling the piece gives it the same placed state that
                                    ' these scans look for on other triangles.
                                    triangle24_1.Enabled = False
                                    ' The scan goes on after a snap, so any later candidate is
                                    ' tested against the snapped position.
                                    trg1 = 1

                                Else
                                    ' Rejected on color: the piece jumps to triangle24_2's
                                    ' position. Leaving here skips the counter and the exercise
                                    ' window.
                                    triangle24_1.Top = triangle24_2.Top
                                    triangle24_1.Left = triangle24_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Checks for a second contact: a placed triangle exactly 30 px to the right at the same
        ' Top. Its g edge meets this piece's chiffre1g side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d


                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Same naming rule as above, now with suffix "g", for example
                                ' "coul12_4g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()
                                If triangle24_1.Left + 30 = ctrl2.Left And triangle24_1.Top = ctrl2.Top Then
                                    ' The g edge accepts codes 3 or 4. A mismatch undoes the
                                    ' placement completely.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle24_1.Top = triangle24_2.Top
                                        triangle24_1.Left = triangle24_2.Left
                                        ' Re-enabling reverses the placed state set while
                                        ' snapping, so the piece can be dragged again.
                                        triangle24_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Checks for a triangle exactly 53 px below at the same Left. Its h edge must carry code 1
        ' or 4 and supplies chiffre4h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g


                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle24_1.Top + 53 = ctrl3.Top And triangle24_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle24_1.Top = triangle24_2.Top
                                        triangle24_1.Left = triangle24_2.Left
                                        triangle24_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap test over names ending in _1, _3 and _5. That set includes triangle24_1 itself,
        ' hence the name exclusion. It runs even when no contact was found; an exact overlap then
        ' also skips attempts 2 and 3.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' Only an exact match of both Top and Left counts as overlap. A
                            ' partial overlap is not caught here.
                            If triangle24_1.Top = ctrl4.Top And triangle24_1.Left = ctrl4.Left And ctrl4.Name <> "triangle24_1" Then
                                triangle24_1.Enabled = True
                                triangle24_1.Top = triangle24_2.Top
                                triangle24_1.Left = triangle24_2.Left
                                triangle24_1.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' Builds the exercise window for a right-side placement. Row 1 pairs chiffre2d with
        ' chiffre1g, row 2 pairs chiffre3g with chiffre1d, and row 3 pairs chiffre4h with
        ' chiffre1b.
        If trg1 = 1 Then

            ' The window is shown before its fields are filled, and each field is then written
            ' while it is open.
            calcul1 = New calculseul
            calcul1.Show()

            ' operation 1 is addition, with the neighbor's number written first. Values of
            ' operation outside 1 to 4 leave row 1's fields untouched.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            Else
                If operation = 2 Then

                    ' Subtraction puts the larger number first, so the difference is never
                    ' negative. For example, chiffre2d = 3 and chiffre1g = 4 gives "4 - 3". On a
                    ' tie the else branch writes chiffre1g first, with the same value either way.
                    If chiffre2d > chiffre1g Then
                        calcul1.chiffre1.Text = chiffre2d
                        calcul1.chiffre2.Text = chiffre1g
                    Else
                        calcul1.chiffre1.Text = chiffre1g
                        calcul1.chiffre2.Text = chiffre2d
                    End If
                    calcul1.signe1.Text = "-"
                Else
                    If operation = 3 Then

                        ' Randomize reseeds from the system timer. Rnd is in [0, 1), so 2 * Rnd +
                        ' 1 is in [1, 3) and Int gives 1 or 2. The factor order of the product is
                        ' therefore a coin toss.
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            calcul1.chiffre1.Text = chiffre2d
                            calcul1.chiffre2.Text = chiffre1g
                        Else

                            calcul1.chiffre1.Text = chiffre1g
                            calcul1.chiffre2.Text = chiffre2d
                        End If
                        calcul1.signe1.Text = "x"
                    Else
                        ' Division uses ":" and, like subtraction, puts the larger number first.
                        If operation = 4 Then

                            If chiffre2d > chiffre1g Then
                                calcul1.chiffre1.Text = chiffre2d
                                calcul1.chiffre2.Text = chiffre1g
                            Else

                                calcul1.chiffre1.Text = chiffre1g
                                calcul1.chiffre2.Text = chiffre2d
                            End If
                            calcul1.signe1.Text = ":"

                        End If

                    End If

                End If


            End If
            ' Row 2 exists only if the right-hand neighbor was found. It follows the same four-way
            ' operation pattern as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                Else
                    If operation = 2 Then

                        ' Larger first again. For example, chiffre3g = 12 with chiffre1d = 9 gives
                        ' "12 - 9".
                        If chiffre3g > chiffre1d Then
                            calcul1.chiffre3.Text = chiffre3g
                            calcul1.chiffre4.Text = chiffre1d
                        Else
                            calcul1.chiffre3.Text = chiffre1d
                            calcul1.chiffre4.Text = chiffre3g
                        End If
                        calcul1.signe2.Text = "-"

                    Else
                        If operation = 3 Then

                            ' Each row draws its own random order, so the rows of one window can
                            ' differ.
                            Randomize()
                            mul = Int(2 * Rnd() + 1)

                            If mul = 1 Then

                                calcul1.chiffre3.Text = chiffre3g
                                calcul1.chiffre4.Text = chiffre1d
                            Else

                                calcul1.chiffre3.Text = chiffre1d
                                calcul1.chiffre4.Text = chiffre3g
                            End If
                            calcul1.signe2.Text = "x"
                        Else
                            If operation = 4 Then

                                If chiffre3g > chiffre1d Then
                                    calcul1.chiffre3.Text = chiffre3g
                                    calcul1.chiffre4.Text = chiffre1d
                                Else

                                    calcul1.chiffre3.Text = chiffre1d
                                    calcul1.chiffre4.Text = chiffre3g
                                End If

                                calcul1.signe2.Text = ":"

                            End If
                        End If
                    End If
                End If
            End If

            ' Row 3 pairs the number of the triangle below with this piece's bottom number
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"
                Else
                    If operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else

                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If
                        calcul1.signe3.Text = "-"
                    Else
                        If operation = 3 Then

                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then

                                calcul1.chiffre5.Text = chiffre4h
                                calcul1.chiffre6.Text = chiffre1b
                            Else

                                calcul1.chiffre5.Text = chiffre1b
                                calcul1.chiffre6.Text = chiffre4h
                            End If
                            calcul1.signe3.Text = "x"
                        Else
                            If operation = 4 Then

                                If chiffre4h > chiffre1b Then
                                    calcul1.chiffre5.Text = chiffre4h
                                    calcul1.chiffre6.Text = chiffre1b
                                Else

                                    calcul1.chiffre5.Text = chiffre1b
                                    calcul1.chiffre6.Text = chiffre4h
                                End If
                                calcul1.signe3.Text = ":"
                            End If
                        End If
                    End If

                End If

            End If


            ' When there is no side neighbor, row 2 shows "/" everywhere. Its result box is
            ' disabled so nothing can be typed there.
            If trd1 = 0 Then

                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If


            ' The same blanking is applied to row 3 when nothing was found below.
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If

            ' With only row 1 present there is nothing to total, so the total box is blanked and
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False

            End If

            ' When chiffremultiple is 1, every shown operand label gets nombrechiffre and " x" as
            ' a prefix; for example, nombrechiffre = 10 gives "10 x". Rows 2 and 3 get the prefix
            ' only if they exist.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        ' Attempt 2 runs only if attempt 1 found no contact. It looks for a placed triangle to
        ' this piece's right, placing the piece on its left.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the touching edge of the placed triangle is its g edge,
                                ' which meets this piece's chiffre1d side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Window of ±10 px around the slot 30 px left of ctrl. Example:
                                ' ctrl at Left 200 and a drop at Left 164 gives 164 - 170 = -6,
                                ' which is within the window, so the piece snaps to Left 170.
                                If triangle24_1.Top - ctrl.Top <= 10 And triangle24_1.Top - ctrl.Top >= -10 And triangle24_1.Left - (ctrl.Left - 30) <= 10 And triangle24_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The g edge accepts codes 3 or 4, as in attempt 1's second
                                    ' neighbor check.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbor's number goes into chiffre2g, which becomes
                                        ' row 1's first operand in calcul2.
                                        chiffre2g = chiffreg
                                        triangle24_1.Top = ctrl.Top
                                        triangle24_1.Left = ctrl.Left - 30
                                        triangle24_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' Rejected on color: the piece returns to the twin's
                                        ' position. Attempt 3 is skipped as well, because Exit Sub
                                        ' leaves the handler.
                                        triangle24_1.Top = triangle24_2.Top
                                        triangle24_1.Left = triangle24_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a triangle exactly 30 px further left. Its d edge must carry code 2 or 4
            ' and meets this piece's chiffre1g side.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle24_1.Left - 30 = ctrl2.Left And triangle24_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle24_1.Top = triangle24_2.Top
                                            triangle24_1.Left = triangle24_2.Left
                                            triangle24_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' Same check for a triangle below as in attempt 1. It reuses chiffre4h but records the
            ' hit in trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle24_1.Top + 53 = ctrl3.Top And triangle24_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle24_1.Top = triangle24_2.Top
                                            triangle24_1.Left = triangle24_2.Left
                                            triangle24_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' The overlap test is repeated after attempt 2, now against the snapped position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle24_1.Top = ctrl4.Top And triangle24_1.Left = ctrl4.Left And ctrl4.Name <> "triangle24_1" Then
                                    triangle24_1.Enabled = True
                                    triangle24_1.Top = triangle24_2.Top
                                    triangle24_1.Left = triangle24_2.Left
                                    triangle24_1.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' calcul2 rows: chiffre2g with chiffre1d, chiffre3d with chiffre1g, and chiffre4h with
            ' chiffre1b. Each row uses the same operation rules as calcul1.
            If trg2 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                Else
                    If operation = 2 Then

                        ' For example, chiffre2g = 5 and chiffre1d = 9 gives "9 - 5".
                        If chiffre2g > chiffre1d Then
                            calcul2.chiffre1.Text = chiffre2g
                            calcul2.chiffre2.Text = chiffre1d
                        Else

                            calcul2.chiffre1.Text = chiffre1d
                            calcul2.chiffre2.Text = chiffre2g
                        End If
                        calcul2.signe1.Text = "-"

                    Else
                        If operation = 3 Then

                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then

                                calcul2.chiffre1.Text = chiffre2g
                                calcul2.chiffre2.Text = chiffre1d
                            Else

                                calcul2.chiffre1.Text = chiffre1d
                                calcul2.chiffre2.Text = chiffre2g
                            End If
                            calcul2.signe1.Text = "x"
                        Else
                            If operation = 4 Then

                                If chiffre2g > chiffre1d Then
                                    calcul2.chiffre1.Text = chiffre2g
                                    calcul2.chiffre2.Text = chiffre1d
                                Else

                                    calcul2.chiffre1.Text = chiffre1d
                                    calcul2.chiffre2.Text = chiffre2g
                                End If
                                calcul2.signe1.Text = ":"

                            End If
                        End If
                    End If
                End If
                ' Row 2 appears only when the far-left neighbor was found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    Else
                        If operation = 2 Then

                            If chiffre3d > chiffre1g Then
                                calcul2.chiffre3.Text = chiffre3d
                                calcul2.chiffre4.Text = chiffre1g
                            Else

                                calcul2.chiffre3.Text = chiffre1g
                                calcul2.chiffre4.Text = chiffre3d
                            End If
                            calcul2.signe2.Text = "-"

                        Else
                            If operation = 3 Then

                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then

                                    calcul2.chiffre3.Text = chiffre3d
                                    calcul2.chiffre4.Text = chiffre1g
                                Else

                                    calcul2.chiffre3.Text = chiffre1g
                                    calcul2.chiffre4.Text = chiffre3d
                                End If
                                calcul2.signe2.Text = "x"
                            Else
                                If operation = 4 Then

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
                        End If
                    End If
                End If


                ' Row 3 appears only when a triangle lies directly below.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    Else
                        If operation = 2 Then

                            If chiffre4h > chiffre1b Then
                                calcul2.chiffre5.Text = chiffre4h
                                calcul2.chiffre6.Text = chiffre1b
                            Else

                                calcul2.chiffre5.Text = chiffre1b
                                calcul2.chiffre6.Text = chiffre4h
                            End If
                            calcul2.signe3.Text = "-"
                        Else
                            If operation = 3 Then

                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then

                                    calcul2.chiffre5.Text = chiffre4h
                                    calcul2.chiffre6.Text = chiffre1b
                                Else

                                    calcul2.chiffre5.Text = chiffre1b
                                    calcul2.chiffre6.Text = chiffre4h
                                End If
                                calcul2.signe3.Text = "x"
                            Else
                                If operation = 4 Then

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
                        End If

                    End If

                End If


                ' Blanks the missing rows and the total, just as for calcul1.
                If trd2 = 0 Then

                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If


                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False

                End If

                ' Same label prefixing as calcul1, limited to the rows present.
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

        ' Attempt 3 runs only when neither side placement found a contact. It looks for a placed
        ' triangle directly below, putting this piece on top of it.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The h edge of the triangle underneath is the one that meets this
                                ' piece's chiffre1b side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Rearranged, the test asks whether the piece's Top lies within
                                ' ±10 px of ctrl.Top - 53. Example: ctrl at Top 300, Left 120 and
                                ' a drop at Top 250, Left 125 gives 3 and 5, so the piece snaps to
                                ' Top 247, Left 120.
                                If triangle24_1.Top - ctrl.Top + 53 <= 10 And triangle24_1.Top - ctrl.Top + 53 >= -10 And triangle24_1.Left - ctrl.Left <= 10 And triangle24_1.Left - ctrl.Left >= -10 Then
                                    ' The h edge accepts codes 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h becomes row 1's first operand in calcul3.
                                        chiffre2h = chiffreh
                                        triangle24_1.Top = ctrl.Top - 53
                                        triangle24_1.Left = ctrl.Left
                                        triangle24_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' Rejected on color: the piece returns to the twin's
                                        ' position with no window opened.
                                        triangle24_1.Top = triangle24_2.Top
                                        triangle24_1.Left = triangle24_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Looks for a triangle exactly 30 px to the left. Its d edge must carry code 2 or 4
            ' and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle24_1.Left - 30 = ctrl2.Left And triangle24_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle24_1.Top = triangle24_2.Top
                                            triangle24_1.Left = triangle24_2.Left
                                            triangle24_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Also looks for a triangle exactly 30 px to the right, using codes 3 or 4. A hit on
            ' either side sets the same flag trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle24_1.Left + 30 = ctrl3.Left And triangle24_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle24_1.Top = triangle24_2.Top
                                            triangle24_1.Left = triangle24_2.Left
                                            triangle24_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' The overlap test is repeated once more, for the position snapped in attempt 3.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle24_1.Top = ctrl4.Top And triangle24_1.Left = ctrl4.Left And ctrl4.Name <> "triangle24_1" Then
                                    triangle24_1.Enabled = True
                                    triangle24_1.Top = triangle24_2.Top
                                    triangle24_1.Left = triangle24_2.Left
                                    triangle24_1.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' calcul3 row 1 pairs chiffre2h with chiffre1b, and row 2 pairs chiffre3d with
            ' chiffre1g.
            If trg3 = 1 Then
                calcul3 = New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                Else
                    If operation = 2 Then

                        ' For example, chiffre2h = 2 and chiffre1b = 6 gives "6 - 2".
                        If chiffre2h > chiffre1b Then
                            calcul3.chiffre1.Text = chiffre2h
                            calcul3.chiffre2.Text = chiffre1b
                        Else

                            calcul3.chiffre1.Text = chiffre1b
                            calcul3.chiffre2.Text = chiffre2h
                        End If
                        calcul3.signe1.Text = "-"

                    Else
                        If operation = 3 Then

                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then

                                calcul3.chiffre1.Text = chiffre2h
                                calcul3.chiffre2.Text = chiffre1b
                            Else

                                calcul3.chiffre1.Text = chiffre1b
                                calcul3.chiffre2.Text = chiffre2h
                            End If
                            calcul3.signe1.Text = "x"
                        Else
                            If operation = 4 Then

                                If chiffre2h > chiffre1b Then
                                    calcul3.chiffre1.Text = chiffre2h
                                    calcul3.chiffre2.Text = chiffre1b

                                Else
                                    calcul3.chiffre1.Text = chiffre1b
                                    calcul3.chiffre2.Text = chiffre2h
                                End If
                                calcul3.signe1.Text = ":"

                            End If
                        End If
                    End If
                End If
                ' Row 2 is shown whenever trd3 is 1 and is built from chiffre3d and chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    Else
                        If operation = 2 Then

                            If chiffre3d > chiffre1g Then
                                calcul3.chiffre3.Text = chiffre3d
                                calcul3.chiffre4.Text = chiffre1g
                            Else

                                calcul3.chiffre3.Text = chiffre1g
                                calcul3.chiffre4.Text = chiffre3d
                            End If
                            calcul3.signe2.Text = "-"

                        Else
                            If operation = 3 Then

                                Randomize()
                                mul = Int(2 * Rnd() + 1)

                                If mul = 1 Then

                                    calcul3.chiffre3.Text = chiffre3d
                                    calcul3.chiffre4.Text = chiffre1g
                                Else

                                    calcul3.chiffre3.Text = chiffre1g
                                    calcul3.chiffre4.Text = chiffre3d
                                End If
                                calcul3.signe2.Text = "x"
                            Else
                                If operation = 4 Then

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
                        End If
                    End If
                End If


                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    Else
                        If operation = 2 Then

                            If chiffre4h > chiffre1b Then
                                calcul3.chiffre5.Text = chiffre4h
                                calcul3.chiffre6.Text = chiffre1b
                            Else

                                calcul3.chiffre5.Text = chiffre1b
                                calcul3.chiffre6.Text = chiffre4h
                            End If
                            calcul3.signe3.Text = "-"
                        Else
                            If operation = 3 Then

                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then

                                    calcul3.chiffre5.Text = chiffre4h
                                    calcul3.chiffre6.Text = chiffre1b
                                Else

                                    calcul3.chiffre5.Text = chiffre1b
                                    calcul3.chiffre6.Text = chiffre4h
                                End If
                                calcul3.signe3.Text = "x"
                            Else
                                If operation = 4 Then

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
                        End If

                    End If

                End If


                ' Rows that are not present are blanked and disabled, as for the other windows.
                If trd3 = 0 Then

                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If


                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False

                End If
                ' Same label prefixing as the other windows.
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

        ' Exactly one of the three contact flags can be 1 after a drop, since the attempts run one
        ' after another only on failure. The counter therefore goes up by one per accepted drop.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' With no contact in any attempt, the piece returns to the twin's position. It stays
        ' enabled, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle24_1.Top = triangle24_2.Top
            triangle24_1.Left = triangle24_2.Left
        End If
    End Sub
End Class
