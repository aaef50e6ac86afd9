' Handles releasing the piece triangle24_5 in Panel1 by trying to snap it beside a placed piece.
' It tries first 30 pixels right of one, then 30 pixels left of one, then 53 pixels above one,
' each tried only if the previous attempt found no piece within 10 pixels. Once snapped, the other
' sides are checked for exactly aligned pieces, and any touching side with an unaccepted colour
' code sends the piece back to triangle24_2's position. Lookups share class fields: couleur1 is
' set before couleur_triangle() and couleur read after, and chiffre is set before chiffrage(). A
' successful drop opens one calculseul window and increments compteurtriangle.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Every exit before the end leaves compteurtriangle unchanged and opens no calculseul window.
    ''' The window and the count are reached only when a snap attempt succeeded and neither the
    ''' later side checks nor the occupancy check rejected the drop.
    ''' </summary>
    Private Sub triangle24_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle24_5.MouseUpEvent
        ' Only one of these three windows can be created per release, because the second attempt
        ' runs only when trg1 is 0 and the third only when both trg1 and trg2 are 0.
        Dim calculseul1, calculseul2, calculseul3 As calculseul
        ' Button 2 is the right button. It hides this piece and brings triangle24_6 to the front,
        ' and the drop checks below do not run for triangle24_5.
        If e.button = 2 Then
            triangle24_5.Visible = False
            triangle24_6.Visible = True
            triangle24_6.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown here; a button code other than 1 or 2 skips this
        ' and still runs every drop check below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine side flags start at 0 on each release. The later blocks branch on them, so a
        ' value left from an earlier drop would select the wrong attempt or form rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These three fixed values are this piece's own numbers. Each form row pairs one of them
        ' with a neighbour's number read through chiffrage(), for example chiffre2d against
        ' chiffre1g (9) in the first attempt.
        chiffre1g = 9
        chiffre1d = 6
        chiffre1b = 4
        ' First attempt: the name loops build triangle1_2, triangle1_4, triangle1_6, triangle2_2
        ' and so on up to triangle61_6, so only even-suffixed pieces can be the anchor this piece
        ' snaps beside.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each generated name triggers a full pass over Panel1.Controls, so every scan
                ' walks the control list once for each of its 183 names (61 numbers times 3
                ' suffixes).
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled piece counts as placed, matching the way this handler
                        ' disables triangle24_5 once snapped. Its Top must also be above socle1's
                        ' Top by more than triangle1_1.Height, which excludes pieces lower than
                        ' that limit.
                        If Not ctrl.Enabled And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives the key coul12_4d. A length of 12 is more than
                            ' any suffix here needs; the longest is 61_6.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be assigned before this call and couleur is tested
                            ' after it; the same three-step order is repeated at every colour
                            ' lookup in this handler.
                            couleur_triangle()
                            ' The snap window is 10 pixels around a spot 30 pixels right of the
                            ' anchor. With the anchor at Top 100, Left 200 and the piece dropped
                            ' at Top 95, Left 236, the differences are -5 and 6, both inside, so
                            ' the piece snaps to Top 100, Left 230.
                            If (triangle24_5.Top - ctrl.Top <= 10) And (triangle24_5.Top - ctrl.Top >= -10) And (triangle24_5.Left - (ctrl.Left + 30) <= 10) And (triangle24_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' Codes 3 and 4 are accepted on this side. Any other code for a
                                ' piece inside the window rejects the drop at once, before the
                                ' other sides are looked at.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre gets the same key as couleur1. After the call, this
                                    ' block reads chiffred and assigns it to chiffre2d for the
                                    ' first form row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle24_5.Top = ctrl.Top
                                    triangle24_5.Left = ctrl.Left + 30
                                    ' Because triangle24_5 is now disabled and sits at its own
                                    ' position, the occupancy check further down has to exclude it
                                    ' by name.
                                    triangle24_5.Enabled = False
                                    ' trg1 = 1 enables the right-side and below checks and the
                                    ' first form, and keeps the second and third attempts from
                                    ' running.
                                    trg1 = 1
                                Else
                                    ' Rejection puts the piece back at triangle24_2's position and
                                    ' leaves before any window or count.
                                    triangle24_5.Top = triangle24_2.Top
                                    triangle24_5.Left = triangle24_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'position droite
        If trg1 = 1 Then
            ' After the snap, the neighbour checks use exact equality rather than a window, since
            ' the piece now sits at an exact offset from the anchor.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then
                                ' This side reads the neighbour's key with suffix g (coul40_2g for
                                ' triangle40_2, for instance), whereas the anchor was read with d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Matches a placed piece exactly 30 pixels further right on the
                                ' same row. With this piece at Left 230, Top 100, only a neighbour
                                ' at Left 260, Top 100 qualifies.
                                If (triangle24_5.Left + 30) = ctrl2.Left And triangle24_5.Top = ctrl2.Top Then
                                    ' Codes 1 and 4 are accepted here. Code 4 is accepted on every
                                    ' side checked in this handler.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second form row, where it is paired
                                        ' with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle24_5.Top = triangle24_2.Top
                                        triangle24_5.Left = triangle24_2.Left
                                        ' The piece was already disabled by the snap, so this
                                        ' rejection also re-enables it before sending it back to
                                        ' triangle24_2's position.
                                        triangle24_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' position bas
        If trg1 = 1 Then
            ' Below check: a placed piece must sit exactly 53 pixels lower in the same column.
            ' With this piece at Top 100, Left 230, that means Top 153, Left 230.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle24_5.Top + 53) = ctrl3.Top And triangle24_5.Left = ctrl3.Left Then
                                    ' Codes 2 and 4 are accepted on this side. chiffre4h then
                                    ' feeds the third form row, paired with chiffre1b.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle24_5.Top = triangle24_2.Top
                                        triangle24_5.Left = triangle24_2.Left
                                        triangle24_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'elimination triangles utilisés
        For h = 1 To 61
            ' Occupancy check over the odd-suffixed names (1, 3, 5). A disabled odd piece at
            ' exactly this spot means the place is taken, so the drop is undone.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            ' The name test is needed because this loop reaches triangle24_5
                            ' itself at h = 24, i = 5, and that piece is disabled and at its own
                            ' position.
                            If triangle24_5.Top = ctrl4.Top And triangle24_5.Left = ctrl4.Left And ctrl4.Name <> "triangle24_5" Then
                                ' The undo happens after the side flags were set but before any
                                ' window opens, so this drop shows no calculation and is not
                                ' counted.
                                triangle24_5.Enabled = True
                                triangle24_5.Top = triangle24_2.Top
                                triangle24_5.Left = triangle24_2.Left
                                triangle24_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then
            ' A new calculseul window is created and shown for each accepted drop. Its boxes are
            ' filled after Show, and the local variable is the only reference this handler keeps.
            calculseul1 = New calculseul
            calculseul1.Show()
            ' operation selects the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :. For any
            ' other value, no operands or sign are written to row 1.
            If operation = 1 Then
                ' Addition keeps the neighbour's number first, so chiffre2d 3 and chiffre1g 9 show
                ' as 3 + 9.
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the operand that compares greater first. chiffre2d 3 with
                ' chiffre1g 9 takes the Else branch and shows 9 - 3; equal values also take the
                ' Else branch.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) yields 1 or 2
                ' because Rnd returns at least 0 and below 1; Rnd 0.7 gives Int(2.4) = 2, so
                ' chiffre1g is shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first order as subtraction, so chiffre1g 9 and
                ' chiffre2d 3 give 9 : 3.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' Row 2 is filled only when a right-side neighbour matched. It pairs chiffre3g with
            ' chiffre1d using the same per-operation ordering as row 1.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' Row 3 is filled only when a neighbour below matched; chiffre4h is paired with
            ' chiffre1b.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' A row with no matched neighbour gets "/" in every box and its answer box disabled,
            ' so only formed rows can be answered.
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
            ' With only row 1 formed there is nothing to total, so the total box is also blanked
            ' with "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each formed row's labels show nombrechiffre followed by "
            ' x", giving "3 x" for nombrechiffre 3. Rows 2 and 3 get these labels only if they
            ' were formed.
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
        ' Second attempt, reached only when no even-suffixed placed piece lay within the first
        ' window: the anchor is now looked for 30 pixels to the right of this piece.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The anchor's key now ends in g and codes 1 or 4 are accepted,
                                ' the reverse of the first attempt.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is around ctrl.Left - 30. With the anchor at Top 100,
                                ' Left 200, a drop at Top 104, Left 163 gives differences 4 and
                                ' -7, and the piece snaps to Top 100, Left 170.
                                If (triangle24_5.Top - ctrl.Top <= 10) And (triangle24_5.Top - ctrl.Top >= -10) And (triangle24_5.Left - (ctrl.Left - 30) <= 10) And (triangle24_5.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle24_5.Top = ctrl.Top
                                        triangle24_5.Left = ctrl.Left - 30
                                        triangle24_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set here and nowhere else in this handler, and
                                        ' this handler does not read it.
                                        gauche = 1
                                    Else
                                        triangle24_5.Top = triangle24_2.Top
                                        triangle24_5.Left = triangle24_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'position droite
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    ' In this attempt the other side's neighbour is looked for 30
                                    ' pixels to the left, read with suffix d and accepted on codes
                                    ' 3 or 4, mirroring the first attempt's right-side check.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' With this piece at Left 170, Top 100, only a placed piece at
                                    ' Left 140, Top 100 qualifies.
                                    If (triangle24_5.Left - 30) = ctrl2.Left And triangle24_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle24_5.Top = triangle24_2.Top
                                            triangle24_5.Left = triangle24_2.Left
                                            triangle24_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' position bas
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' This below check is identical to the first attempt's and
                                    ' writes the same chiffre4h field.
                                    If (triangle24_5.Top + 53) = ctrl3.Top And triangle24_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle24_5.Top = triangle24_2.Top
                                            triangle24_5.Left = triangle24_2.Left
                                            triangle24_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'elimination triangles utilisés
            For h = 1 To 61
                ' Same occupancy check as in the first attempt; it runs here whether or not this
                ' attempt snapped.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle24_5.Top = ctrl4.Top And triangle24_5.Left = ctrl4.Left And ctrl4.Name <> "triangle24_5" Then
                                    triangle24_5.Enabled = True
                                    triangle24_5.Top = triangle24_2.Top
                                    triangle24_5.Left = triangle24_2.Left
                                    triangle24_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 of this window pairs chiffre2g with chiffre1d; the ordering per operation
            ' matches the first window.
            If trg2 = 1 Then
                calculseul2 = New calculseul
                calculseul2.Show()
                If operation = 1 Then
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
                    mul = Int(2 * Rnd() + 1)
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
                ' Row 2 here pairs chiffre3d, the number of the neighbour 30 pixels to the left,
                ' with chiffre1g.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Row 3 pairs chiffre4h with chiffre1b, as in the first window.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Rows without a matched neighbour get the same "/" placeholders and disabled
                ' answer boxes as in the first window.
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
        ' Third attempt, reached only when neither horizontal attempt found an anchor: the piece
        ' is placed 53 pixels above a placed even-suffixed piece.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The anchor is read with suffix h and accepted on codes 2 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The window is around ctrl.Top - 53. With the anchor at Top 200,
                                ' Left 230, a drop at Top 150, Left 235 gives 150 - 200 + 53 = 3
                                ' and a difference of 5, so the piece snaps to Top 147, Left 230.
                                If (triangle24_5.Top - ctrl.Top + 53 <= 10) And (triangle24_5.Top - ctrl.Top + 53 >= -10) And (triangle24_5.Left - ctrl.Left <= 10) And (triangle24_5.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle24_5.Top = ctrl.Top - 53
                                        triangle24_5.Left = ctrl.Left
                                        triangle24_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle24_5.Top = triangle24_2.Top
                                        triangle24_5.Left = triangle24_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'position droite
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    ' After this snap, a placed piece 30 pixels to the left is
                                    ' checked with suffix d and codes 3 or 4.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle24_5.Left - 30) = ctrl2.Left And triangle24_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle24_5.Top = triangle24_2.Top
                                            triangle24_5.Left = triangle24_2.Left
                                            triangle24_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' position bas
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' This block looks for a placed piece 30 pixels to the right,
                                    ' reads suffix g and accepts codes 1 or 4; on a match it
                                    ' stores chiffre3g and sets trd3.
                                    If (triangle24_5.Left + 30) = ctrl3.Left And triangle24_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle24_5.Top = triangle24_2.Top
                                            triangle24_5.Left = triangle24_2.Left
                                            triangle24_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'elimination triangles utilisés
            For h = 1 To 61
                ' The same occupancy check runs again, after both side checks of this attempt.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle24_5.Top = ctrl4.Top And triangle24_5.Left = ctrl4.Left And ctrl4.Name <> "triangle24_5" Then
                                    triangle24_5.Enabled = True
                                    triangle24_5.Top = triangle24_2.Top
                                    triangle24_5.Left = triangle24_2.Left
                                    triangle24_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' affichage calcul
            If trg3 = 1 Then
                ' Row 1 here pairs chiffre2h, the anchor's number, with chiffre1b.
                calculseul3 = New calculseul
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
                    mul = Int(2 * Rnd() + 1)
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
                ' Row 2 pairs chiffre3d with chiffre1g when trd3 is 1.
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
                        mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Rows without a matched neighbour are blanked with "/" and their answer boxes
                ' disabled, as in the other windows.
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
        ' At most one of trg1, trg2 and trg3 can be 1, so an accepted drop adds exactly 1 to
        ' compteurtriangle, which is then shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' If no attempt snapped, the piece returns to triangle24_2's position and nothing is
        ' counted.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle24_5.Top = triangle24_2.Top
            triangle24_5.Left = triangle24_2.Left
        End If
    End Sub
End Class
