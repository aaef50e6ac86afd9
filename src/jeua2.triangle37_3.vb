' Handles the release of one draggable triangle piece, triangle37_3, on a board held in Panel1. A
' right-click swaps it for triangle37_4. A left release tries to snap it beside a piece already
' placed, looking first for an anchor on its left, then on its right, then below it; each later
' search runs only if the earlier ones found nothing. Each touching edge is checked with keys
' built from the neighbour's name, and a mismatch sends the piece back to triangle37_2's position.
' On success a calculseul form opens with one arithmetic row per matched edge, and
' compteurtriangle goes up by one. The handler works through form-level fields shared with the
' rest of jeua2: the trg/trd/trh flags, the chiffre digits, operation, chiffremultiple and
' nombrechiffre.
Imports System.Drawing.Drawing2D
Imports System.Media
Imports AxTransPicture

Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Its result is a side effect: the piece ends either snapped and disabled beside an anchor, or
    ''' back at triangle37_2's Top and Left. Enabled = False is what marks a piece as placed,
    ''' because every search in this handler only considers controls whose Enabled is False.
    ''' </summary>
    Private Sub triangle37_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle37_3.MouseUpEvent


        ' A right-click hides this piece and shows triangle37_4 on top. The handler leaves here, so
        ' the placement search below does not run for triangle37_3. In these ActiveX mouse events,
        ' button 1 is the left button and 2 is the right.
        If e.button = 2 Then
            triangle37_3.Visible = False
            triangle37_4.Visible = True
            ' BringToFront raises triangle37_4 above any overlapping controls in Panel1, so the
            ' swapped piece is the one that receives later clicks.
            triangle37_4.BringToFront()
            Exit Sub
        End If

        ' _mouseDown is cleared only on a left release; any other button code besides 2 reaches
        ' the search below with the flag unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' The nine flags record what matched during this release: trg is the anchor, trd a side
        ' neighbour, trh a neighbour below, with suffix 1, 2 or 3 for the left, right and top
        ' searches. They are fields, so they must be zeroed here or values from an earlier call
        ' would open rows in the form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        'chiffre du triangle du milieu qui est au départ
        chiffre1g = 1
        ' These are this piece's digits for its g, d and b edges. Every row of the form pairs one
        ' of them with the digit read from the touching edge of a neighbour.
        chiffre1d = 7
        chiffre1b = 4

        'recherche si triangle gauche
        For a = 1 To 61
            ' Only names with suffix 2, 4 or 6 are anchor candidates. With a from 1 to 61 that
            ' makes 183 names, and for each name the whole Panel1.Controls collection is scanned
            ' to find the control with that Name.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate must already be placed (disabled) and lie above the base.
                        ' For example, with socle1.Top at 500 and triangle1_1.Height at 50, only
                        ' anchors whose Top is under 450 count. VB's And evaluates both sides.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle12_4 yields "12_4" and the key "coul12_4d". A length of 12
                            ' exceeds any suffix here, so the whole remainder is kept. The
                            ' trailing letter selects which edge of the anchor is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set before this call and couleur is tested right after
                            ' it, so this order must be kept.
                            couleur_triangle()
                            ' This is a box of ±10 pixels around the spot 30 pixels right of the
                            ' anchor. Example: with the anchor at Left 100, Top 50 and the piece
                            ' dropped at Left 137, Top 45, the differences are 137 - 130 = 7 and
                            ' 45 - 50 = -5. Both are in range, so the piece snaps to Left 130, Top
                            ' 50.
                            If triangle37_3.Top - ctrl.Top <= 10 And triangle37_3.Top - ctrl.Top >= -10 And triangle37_3.Left - (ctrl.Left + 30) <= 10 And triangle37_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d edge accepts only colour codes 2 and 4. Code 4 is
                                ' accepted by every edge test in this handler.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with the key in chiffre; the digit is
                                    ' then read from chiffred, which matches the d letter used for
                                    ' the key.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle37_3.Top = ctrl.Top
                                    triangle37_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, in the same Enabled
                                    ' = False state that the anchor, neighbour and overlap
                                    ' searches look for.
                                    triangle37_3.Enabled = False
                                    ' The scan does not stop at a match. Any remaining names are
                                    ' still tested, now against the snapped position.
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece returns to triangle37_2's
                                    ' spot and the handler ends, so no form opens and the counter
                                    ' stays as it was.
                                    triangle37_3.Top = triangle37_2.Top
                                    triangle37_3.Left = triangle37_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The second side is checked only after an anchor is accepted. Any placed piece exactly 30
        ' pixels further right, at the same Top, must show a g edge of colour 1 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Unlike the anchor test, this match is exact. Left must equal the
                                ' piece's Left plus 30 and Top must be equal, so a neighbour one
                                ' pixel off is simply ignored.
                                If triangle37_3.Left + 30 = ctrl2.Left And triangle37_3.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g holds the neighbour's digit for row two of the
                                        ' form, where it is paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle37_3.Top = triangle37_2.Top
                                        triangle37_3.Left = triangle37_2.Left
                                        ' Enabled is restored because the anchor stage has already
                                        ' disabled the piece. If it stayed disabled, the searches
                                        ' would treat it as placed at triangle37_2's position.
                                        triangle37_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' The neighbour below must share the piece's Left and sit exactly 53 pixels lower, with an
        ' h edge of colour 3 or 4. Example: a piece at Top 100 matches a control at Top 153.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle37_3.Top + 53 = ctrl3.Top And triangle37_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h feeds row three, where it is paired with
                                        ' chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle37_3.Top = triangle37_2.Top
                                        triangle37_3.Left = triangle37_2.Left
                                        triangle37_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

        End If
        ' This overlap test covers the odd suffixes 1, 3 and 5, which the anchor searches skip.
        ' triangle37_3 has suffix 3 itself, so its own name is excluded; without that, a disabled
        ' triangle37_3 would always collide with itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' If another placed piece already has exactly the snapped Top and
                            ' Left, the whole drop is undone, even though its edges matched.
                            If triangle37_3.Top = ctrl4.Top And triangle37_3.Left = ctrl4.Left And ctrl4.Name <> "triangle37_3" Then
                                triangle37_3.Enabled = True
                                triangle37_3.Top = triangle37_2.Top
                                triangle37_3.Left = triangle37_2.Left
                                triangle37_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If


                Next
            Next
        Next
        ' A new calculseul form is created for each accepted drop and shown before its labels are
        ' filled. Row one pairs the anchor's digit chiffre2d with chiffre1g.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' operation selects the sign: 1 is addition, 2 subtraction, 3 multiplication, and 4
            ' division, shown as ":". Any other value leaves row one unfilled.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The operand that compares greater goes first. With chiffre2d = 3 and chiffre1g =
                ' 1 the row reads 3 - 1. Equal values take the Else branch, which gives the same
                ' display.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the VB random generator from the system timer before each
                ' draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with roughly equal odds. This only decides the order of the two factors.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same ordering as subtraction. With 8 and 2, the operand that
                ' compares greater, 8, is written first as 8 : 2.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row two is filled only when a second side neighbour matched. It follows the same
            ' four operation rules, using chiffre3g and chiffre1d.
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
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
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
            ' Row three pairs chiffre4h from the piece below with chiffre1b, under the same rules.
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' A row with no matching neighbour shows "/" in its operands and result, and its
            ' result box is disabled, so only filled rows take input.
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
            ' With only row one filled, the total box is also shown as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's operand labels are set to nombrechiffre
            ' followed by " x". For example, nombrechiffre 10 gives "10 x". Rows two and three get
            ' this only if their flag is set.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' The right-anchor search runs only when no left anchor was accepted. A left anchor that
        ' was rejected has already left the handler.
        If trg1 = 0 Then
            'recherche si triangle droit
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the anchor's g edge is read, because the piece will sit 30
                                ' pixels to the anchor's left.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot is 30 pixels left of the anchor. With the anchor
                                ' at Left 200, Top 50 and the piece at Left 175, Top 58, the
                                ' differences are 175 - 170 = 5 and 8, both within ±10, so the
                                ' piece snaps to Left 170, Top 50.
                                If triangle37_3.Top - ctrl.Top <= 10 And triangle37_3.Top - ctrl.Top >= -10 And triangle37_3.Left - (ctrl.Left - 30) <= 10 And triangle37_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's g edge accepts only colour 1 or 4. The digit
                                    ' then comes from chiffreg into chiffre2g.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle37_3.Top = ctrl.Top
                                        triangle37_3.Left = ctrl.Left - 30
                                        triangle37_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle37_3.Top = triangle37_2.Top
                                        triangle37_3.Left = triangle37_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The second side check looks a further 30 pixels left of the snapped piece. That
            ' neighbour must show a d edge of colour 2 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle37_3.Left - 30 = ctrl2.Left And triangle37_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d goes to row two, where it is paired with
                                            ' chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle37_3.Top = triangle37_2.Top
                                            triangle37_3.Left = triangle37_2.Left
                                            triangle37_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' This is the same below-neighbour test as in the left-anchor path: same Left, Top
            ' plus 53, and an h edge of colour 3 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle37_3.Top + 53 = ctrl3.Top And triangle37_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle37_3.Top = triangle37_2.Top
                                            triangle37_3.Left = triangle37_2.Left
                                            triangle37_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next

            End If
            ' The overlap test is repeated for the new spot. A hit restores triangle37_2's
            ' position and re-enables the piece before leaving.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_3.Top = ctrl4.Top And triangle37_3.Left = ctrl4.Left And ctrl4.Name <> "triangle37_3" Then
                                    triangle37_3.Enabled = True
                                    triangle37_3.Top = triangle37_2.Top
                                    triangle37_3.Left = triangle37_2.Left
                                    triangle37_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If


                    Next
                Next
            Next
            ' Row one here pairs the right anchor's digit chiffre2g with this piece's chiffre1d.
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
                    mul = Int((2 * Rnd()) + 1)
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
                ' Row two pairs chiffre3d from the left-side neighbour with chiffre1g.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Row three again pairs chiffre4h with chiffre1b.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Missing rows are blanked with "/" and locked, in the same way as in the
                ' left-anchor path.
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
                ' The multiplier prefix is applied only to row one and to whichever of rows two
                ' and three were filled.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' The top-anchor search runs only when neither side search accepted an anchor.
        If trg1 = 0 And trg2 = 0 Then
            'recherche si triangle haut
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's h edge is read, because the piece will be placed 53
                                ' pixels above the anchor at the same Left.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The test Top minus anchor.Top plus 53 within ±10 means the
                                ' piece's Top is near anchor.Top - 53. Example: with the anchor at
                                ' Top 200 and the piece at Top 150, 150 - 200 + 53 = 3, so with
                                ' Left also within ±10 the piece snaps to Top 147 at the anchor's
                                ' Left.
                                If triangle37_3.Top - ctrl.Top + 53 <= 10 And triangle37_3.Top - ctrl.Top + 53 >= -10 And triangle37_3.Left - ctrl.Left <= 10 And triangle37_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h is paired with chiffre1b in row one.
                                        chiffre2h = chiffreh
                                        triangle37_3.Top = ctrl.Top - 53
                                        triangle37_3.Left = ctrl.Left
                                        triangle37_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle37_3.Top = triangle37_2.Top
                                        triangle37_3.Left = triangle37_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This checks for a side neighbour exactly 30 pixels to the left at the same Top,
            ' whose d edge must be colour 2 or 4. A match sets trd3 and chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle37_3.Left - 30 = ctrl2.Left And triangle37_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle37_3.Top = triangle37_2.Top
                                            triangle37_3.Left = triangle37_2.Left
                                            triangle37_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' This checks for a side neighbour exactly 30 pixels to the right at the same Top,
            ' whose g edge must be colour 1 or 4. A match also sets trd3, storing the digit in
            ' chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle37_3.Left + 30 = ctrl3.Left And triangle37_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle37_3.Top = triangle37_2.Top
                                            triangle37_3.Left = triangle37_2.Left
                                            triangle37_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' The overlap check is run once more for the position above the anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_3.Top = ctrl4.Top And triangle37_3.Left = ctrl4.Left And ctrl4.Name <> "triangle37_3" Then
                                    triangle37_3.Enabled = True
                                    triangle37_3.Top = triangle37_2.Top
                                    triangle37_3.Left = triangle37_2.Left
                                    triangle37_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If


                    Next
                Next
            Next
            ' Row one pairs chiffre2h with chiffre1b, using the same ordering and random swap
            ' rules as the other paths.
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
                    mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Rows that received no digits are blanked with "/" and their result boxes
                ' disabled.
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
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' The multiplier prefix follows the same flags that decided which rows were
                ' filled.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' At most one anchor flag can be 1, because each later search is skipped once an earlier
        ' one succeeds. The counter therefore goes up once per accepted drop, and its value is
        ' written to the compteur label.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When no anchor is found, the piece returns to triangle37_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' This is also reached when candidates existed but none was inside the ±10 box.
            triangle37_3.Top = triangle37_2.Top
            triangle37_3.Left = triangle37_2.Left

        End If

    End Sub
End Class
