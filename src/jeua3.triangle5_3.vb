' Handles the mouse release on the triangle5_3 tile. It tries to snap the tile beside or above a
' tile already fixed on Panel1 and checks that the colours of the touching edges match. On success
' it opens a calculseul window whose arithmetic rows pair numbers from the touching edges. It
' tries three placements in order (right of, left of, then above a fixed tile); the first that
' snaps rules out the rest, and each then probes the other neighbours at exact offsets of 30
' pixels sideways and 53 down. Match flags and edge numbers live in form-level fields, and a
' mismatch or overlap sends the tile back to triangle5_2's position.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Right button hides this tile and shows triangle5_4 on top; the snap checks below do not run
    ''' for triangle5_3.
    ''' </summary>
    Private Sub triangle5_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle5_3.MouseUpEvent
        If e.button = 2 Then
            triangle5_3.Visible = False
            triangle5_4.Visible = True
            triangle5_4.BringToFront()
            ' Leaving here skips the flag reset, every snap check, the calculseul window and the
            ' counter, so a right click never counts as a placement.
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; any other button code still falls through to the
        ' snap checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine match flags are declared outside this method and keep their values between
        ' calls, so they must be zeroed first; otherwise a 1 left over from an earlier drop would
        ' open a window or bump the counter.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed edge numbers of this tile: 7 is paired with a neighbour on its left, 8 with one on
        ' its right and 6 with one below it when the calculseul rows are filled.
        chiffre1g = 7
        chiffre1d = 8
        chiffre1b = 6
        ' First placement: look for a fixed anchor tile that this tile was dropped against on its
        ' right side. Candidate names are triangleN_2, _4 and _6 for N from 1 to 61, and each is
        ' found by scanning every control in Panel1, so only existing even-suffixed tiles can act
        ' as anchors.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' This handler disables a tile when it snaps it, so a disabled control
                        ' counts as placed. The anchor must also have its Top above socle1.Top
                        ' minus one tile height, so tiles lower than that line are never used as
                        ' anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-letter "triangle" prefix: for
                            ' "triangle12_4" it gives "12_4", so couleur1 becomes "coul12_4d". The
                            ' trailing letter selects which edge of that tile is looked up.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"

                            ' couleur is tested right after this call, so the call is relied on to
                            ' leave in couleur the code for the key in couleur1. The accepted
                            ' codes are 1 or 4 for a d edge, 2 or 4 for a g edge and 3 or 4 for an
                            ' h edge.
                            couleur_triangle()

                            ' Snap window of ±10 pixels around the spot 30 pixels right of the
                            ' anchor at the same height. For example, with the anchor at Left 100,
                            ' Top 200 and this tile dropped at Left 137, Top 195, the offsets are
                            ' 137-130 = 7 and 195-200 = -5, both inside, so it snaps.
                            If triangle5_3.Top - ctrl.Top <= 10 And triangle5_3.Top - ctrl.Top >= -10 And triangle5_3.Left - (ctrl.Left + 30) <= 10 And triangle5_3.Left - (ctrl.Left + 30) >= -10 Then
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffrage is called with chiffre set to the same key and
                                    ' chiffred is read straight after; the anchor's number on the
                                    ' touching edge is kept in chiffre2d for the first calculation
                                    ' row.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset lets the neighbour probes below
                                    ' use plain equality. Disabling the tile marks it as placed
                                    ' for later drops.
                                    triangle5_3.Top = ctrl.Top
                                    triangle5_3.Left = ctrl.Left + 30
                                    triangle5_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch returns the tile to triangle5_2's
                                    ' position. Enabled has not been changed on this path, so the
                                    ' tile stays draggable, and Exit Sub skips the window and the
                                    ' counter.
                                    triangle5_3.Top = triangle5_2.Top
                                    triangle5_3.Left = triangle5_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Side probe, run only after a right-side snap: find a fixed tile exactly 30 pixels
        ' further right at the same Top, whose g edge now touches this tile's right edge. Unlike
        ' the first pass, there is no socle1 height filter here.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"

                                couleur_triangle()
                                ' Exact equality is enough because the snap above copied the
                                ' anchor's coordinates, so a neighbour laid out on the same
                                ' 30-pixel grid matches to the pixel.
                                If triangle5_3.Left + 30 = ctrl2.Left And triangle5_3.Top = ctrl2.Top Then
                                    ' On a g-edge mismatch the tile is sent back and re-enabled,
                                    ' because the first pass has already disabled it.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second calculation row, where it is
                                        ' paired with this tile's right-edge number 8.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle5_3.Top = triangle5_2.Top
                                        triangle5_3.Left = triangle5_2.Left
                                        triangle5_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Bottom probe: find a fixed tile exactly 53 pixels lower at the same Left. Its h edge is
        ' checked against codes 3 or 4, and its number goes to chiffre4h for the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"

                                couleur_triangle()
                                If triangle5_3.Top + 53 = ctrl3.Top And triangle5_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' As in the side probe, a wrong colour undoes the snap,
                                        ' re-enables the tile and leaves before any window opens.
                                        triangle5_3.Top = triangle5_2.Top
                                        triangle5_3.Left = triangle5_2.Left
                                        triangle5_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard: if a fixed odd-suffixed tile (_1, _3 or _5) sits exactly where this tile
        ' now is, the drop is undone. The name test is needed because triangle5_3 is itself
        ' odd-suffixed and was just disabled, so it would otherwise collide with itself. The guard
        ' runs after the probes, so neighbour numbers may already be stored when it rejects.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle5_3.Top = ctrl4.Top And triangle5_3.Left = ctrl4.Left And ctrl4.Name <> "triangle5_3" Then
                                triangle5_3.Enabled = True
                                triangle5_3.Top = triangle5_2.Top
                                triangle5_3.Left = triangle5_2.Left
                                triangle5_3.Enabled = True
                                ' Leaving here skips the window and the counter, so a rejected
                                ' drop scores nothing.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Build the exercise window. Row 1 always pairs the anchor's touching number with this
        ' tile's left-edge number 7; rows 2 and 3 are filled only when the side or bottom probe
        ' matched.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' Operation 1 shows an addition in neighbour-then-tile order. Operations 2 and 4 put
            ' the larger value first, and operation 3 picks the order at random. Any other value
            ' leaves row 1's operands and sign untouched by this code.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Larger value first: with chiffre2d 3 and chiffre1g 7 the row reads 7 - 3. Equal
                ' values take the Else branch, which shows the same pair either way.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0,1), so Int(2 * Rnd() + 1) is 1 or 2 with equal chance.
                ' For example, Rnd 0.3 gives Int(1.6) = 1 (neighbour first), and 0.8 gives
                ' Int(2.6) = 2 (tile first).
                Randomize()
                mul = Int((2 - 1 + 1) * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction, so the dividend is
                ' never the smaller of the two shown numbers.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row 2 pairs the right-hand neighbour's g number with this tile's right-edge number
            ' 8, using the same per-operation ordering as row 1.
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
                    ' Each row reseeds and draws its own random order, so the rows of one window
                    ' can come out in different orders.
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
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

            ' Row 3 pairs the lower neighbour's h number with this tile's bottom number 6.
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
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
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

            ' A row with no matching neighbour is filled with "/" and its answer box disabled, so
            ' only active rows can be answered.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both optional rows are empty, that is, when just
            ' the anchor row is active.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active operand label gets nombrechiffre followed by
            ' " x"; with nombrechiffre 3, for example, every m label on a filled row reads "3 x".
            If chiffremultiple = 1 Then
                calcul.m1.Text = CStr(nombrechiffre) + " x"
                calcul.m2.Text = CStr(nombrechiffre) + " x"
                If trd1 = 1 Then
                    calcul.m3.Text = CStr(nombrechiffre) + " x"
                    calcul.m4.Text = CStr(nombrechiffre) + " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = CStr(nombrechiffre) + " x"
                    calcul.m6.Text = CStr(nombrechiffre) + " x"
                End If

            End If

        End If

        ' Second placement, tried only when no right-side snap happened: this tile dropped against
        ' the left side of an anchor. Here the anchor's g edge is checked, since it meets this
        ' tile's right edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"

                                couleur_triangle()

                                ' Same ±10 window, centred 30 pixels left of the anchor. For
                                ' example, an anchor at Left 200 gives a target of 170, so a drop
                                ' at Left 175 (offset 5) snaps.
                                If triangle5_3.Top - ctrl.Top <= 10 And triangle5_3.Top - ctrl.Top >= -10 And triangle5_3.Left - (ctrl.Left - 30) <= 10 And triangle5_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' The anchor's g number goes to chiffre2g and is paired
                                        ' with this tile's right-edge number 8 in row 1.
                                        chiffre2g = chiffreg
                                        triangle5_3.Top = ctrl.Top
                                        triangle5_3.Left = ctrl.Left - 30
                                        triangle5_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path and is not reset
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        ' A mismatch at this stage leaves Enabled untouched,
                                        ' matching the first placement's rejection.
                                        triangle5_3.Top = triangle5_2.Top
                                        triangle5_3.Left = triangle5_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side probe for the left-side placement: a fixed tile exactly 30 pixels further left
            ' whose d edge meets this tile's left edge. Its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"

                                    couleur_triangle()
                                    If triangle5_3.Left - 30 = ctrl2.Left And triangle5_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle5_3.Top = triangle5_2.Top
                                            triangle5_3.Left = triangle5_2.Left
                                            triangle5_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Bottom probe, identical in geometry to the first placement's: 53 pixels down at the
            ' same Left, writing chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"

                                    couleur_triangle()
                                    If triangle5_3.Top + 53 = ctrl3.Top And triangle5_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle5_3.Top = triangle5_2.Top
                                            triangle5_3.Left = triangle5_2.Left
                                            triangle5_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard as before; it rejects a snap onto a spot already held by a fixed
            ' odd-suffixed tile other than this one.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle5_3.Top = ctrl4.Top And triangle5_3.Left = ctrl4.Left And ctrl4.Name <> "triangle5_3" Then
                                    triangle5_3.Enabled = True
                                    triangle5_3.Top = triangle5_2.Top
                                    triangle5_3.Left = triangle5_2.Left
                                    triangle5_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Rows for the left-side placement: the anchor's g number with 8, the left neighbour's
            ' d number with 7, and the lower neighbour's h number with 6.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If

                ' Row 2 here pairs chiffre3d with this tile's left-edge number 7, mirroring the
                ' first placement's right-side row.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If

                End If

                If trh2 = 1 Then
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
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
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

                ' Empty-row handling follows the same rules as in the first placement, keyed on
                ' trd2 and trh2.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul.m1.Text = CStr(nombrechiffre) + " x"
                    calcul.m2.Text = CStr(nombrechiffre) + " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = CStr(nombrechiffre) + " x"
                        calcul.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = CStr(nombrechiffre) + " x"
                        calcul.m6.Text = CStr(nombrechiffre) + " x"
                    End If

                End If
            End If

        End If
        ' Third placement, tried only when neither side snap happened: this tile dropped above an
        ' anchor, checking the anchor's h edge against this tile's bottom number.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"

                                couleur_triangle()

                                ' Top - anchorTop + 53 within ±10 means Top lies within 10 pixels
                                ' of 53 above the anchor. For example, an anchor at Top 300 and
                                ' this tile at Top 250 give 250-300+53 = 3, so it snaps to Top
                                ' 247.
                                If triangle5_3.Top - ctrl.Top + 53 <= 10 And triangle5_3.Top - ctrl.Top + 53 >= -10 And triangle5_3.Left - ctrl.Left <= 10 And triangle5_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snapping 53 pixels above the anchor mirrors the bottom
                                        ' probe's Top + 53 offset, so this tile and the anchor now
                                        ' sit in exact vertical contact.
                                        triangle5_3.Top = ctrl.Top - 53
                                        triangle5_3.Left = ctrl.Left
                                        triangle5_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle5_3.Top = triangle5_2.Top
                                        triangle5_3.Left = triangle5_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left probe for the above placement: a fixed tile 30 pixels to the left whose d edge
            ' meets this tile. Its number goes to chiffre3d and it sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"

                                    couleur_triangle()
                                    If triangle5_3.Left - 30 = ctrl2.Left And triangle5_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle5_3.Top = triangle5_2.Top
                                            triangle5_3.Left = triangle5_2.Left
                                            triangle5_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right probe for the above placement: a fixed tile 30 pixels to the right whose g
            ' edge meets this tile. Its number goes to chiffre3g, and it sets the same flag trd3
            ' as the left probe.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"

                                    couleur_triangle()
                                    If triangle5_3.Left + 30 = ctrl3.Left And triangle5_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle5_3.Top = triangle5_2.Top
                                            triangle5_3.Left = triangle5_2.Left
                                            triangle5_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard, applied to the above placement before any window opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle5_3.Top = ctrl4.Top And triangle5_3.Left = ctrl4.Left And ctrl4.Name <> "triangle5_3" Then
                                    triangle5_3.Enabled = True
                                    triangle5_3.Top = triangle5_2.Top
                                    triangle5_3.Left = triangle5_2.Left
                                    triangle5_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the anchor's h number with this tile's bottom number 6. Row 2 shows
            ' chiffre3d against chiffre1g whenever trd3 is 1, whichever side probe set it.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If

                End If

                ' trh3 has no probe on this path and stays 0 from the reset, so row 3 is always
                ' filled with "/" for the above placement.
                If trh3 = 1 Then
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
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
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

                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                ' Because trh3 is always 0 here, the total box is disabled exactly when neither
                ' side probe matched.
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul.m1.Text = CStr(nombrechiffre) + " x"
                    calcul.m2.Text = CStr(nombrechiffre) + " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = CStr(nombrechiffre) + " x"
                        calcul.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = CStr(nombrechiffre) + " x"
                        calcul.m6.Text = CStr(nombrechiffre) + " x"
                    End If

                End If
            End If

        End If

        ' No placement snapped, so the tile returns to triangle5_2's position. Enabled is left as
        ' it was, since nothing on this path changed it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle5_3.Top = triangle5_2.Top
            triangle5_3.Left = triangle5_2.Left

        End If

        ' Each successful snap adds one to compteurtriangle and shows it in compteur. Drops undone
        ' through an Exit Sub never reach this line, so they are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = CStr(compteurtriangle)
        End If

    End Sub

End Class
