' Handles the release of the draggable piece triangle34_3 on Panel1. A right click swaps it for
' triangle34_4; any other release tries to snap it against a piece already fixed on the board,
' then builds an exercise from the numbers on the edges that touch. Three placements are tried in
' turn: right of a fixed anchor, left of one, then 53 px above one, each only when the earlier
' ones found no anchor. A placement stands only when couleur, read after couleur_triangle, fits
' the anchor edge and every neighbour it finds. chiffrage supplies the edge numbers, which go into
' a new calculseul form laid out by the shared operation setting; a rejected drop sends the piece
' back to triangle34_2's position.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over triangle34_3. e.button 2 is the right button and 1 the
    ''' left; any other value still runs the placement checks, but without clearing _mouseDown.
    ''' </summary>
    Private Sub triangle34_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle34_3.MouseUpEvent
        ' The right button swaps this piece for triangle34_4 and brings that one to the front. The
        ' placement checks below do not run after a right release.
        If e.button = 2 Then
            triangle34_3.Visible = False
            triangle34_4.Visible = True
            triangle34_4.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Ends the drag that _mouseDown tracks. The placement logic below runs whether or not
            ' the left button was the one released.
            _mouseDown = False
        End If
        ' All nine flags start at 0 on each release. trg1, trg2 and trg3 record which of the three
        ' anchor placements succeeded; the trd and trh flags record whether a side or lower
        ' neighbour also matched. Later stages and the final counter read only these flags, so
        ' values left from an earlier drop would open a calculator for a piece that did not
        ' attach.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers on this piece's own edges. As the calculator blocks show, chiffre1g is
        ' paired with a neighbour's 'd' value, chiffre1d with a 'g' value and chiffre1b with an
        ' 'h' value.
        chiffre1g = 2
        chiffre1d = 8
        chiffre1b = 3
        ' First attempt: place this piece to the right of a fixed anchor. Candidate names run from
        ' triangle1_2 to triangle61_6 with only the even suffixes 2, 4 and 6, giving 183 names,
        ' and each name is looked up by scanning every control on Panel1.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' The unary plus leaves the integer unchanged, so concatenation turns a = 12, b =
                ' 4 into "triangle12_4".
                triangle = "triangle" & +a & "_" & +b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must be disabled, the state this method gives a piece once it
                        ' is placed. Its Top must also be above socle1.Top minus one piece height,
                        ' so pieces at or below that line are never used as anchors.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives couleur1 = "coul12_4d". couleur1 is set before
                            ' couleur_triangle is called, and couleur is tested right after that
                            ' call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap tolerance is ±10 px on both axes, around the spot 30 px right
                            ' of the anchor at the same Top. Example: an anchor at Left 100, Top
                            ' 200 and a release at Left 135, Top 205 give 135 - 130 = 5 and 205 -
                            ' 200 = 5, so the piece is accepted and moved to Left 130, Top 200.
                            If triangle34_3.Top - ctrl.Top <= 10 And triangle34_3.Top - ctrl.Top >= -10 And triangle34_3.Left - (ctrl.Left + 30) <= 10 And triangle34_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 2 or 4 is accepted for the anchor's 'd' edge. Other
                                ' checks accept 1 or 4 for 'g' and 3 or 4 for 'h', so the value 4
                                ' fits every edge.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre names the same entry as couleur1 before chiffrage is
                                    ' called. Its chiffred result is copied to chiffre2d straight
                                    ' away because the later calls reuse the shared variables.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle34_3.Top = ctrl.Top
                                    triangle34_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same state the
                                    ' anchor scan looks for. The scan carries on after a match, so
                                    ' any later anchor is tested against the new snapped position.
                                    triangle34_3.Enabled = False
                                    trg1 = 1

                                Else
                                    ' An anchor in range with the wrong colour rejects the drop at
                                    ' once. The piece returns to triangle34_2's position, and
                                    ' neither the counter nor a calculator is touched.
                                    triangle34_3.Top = triangle34_2.Top
                                    triangle34_3.Left = triangle34_2.Left
                                    Exit Sub
                                End If
                            Else
                            End If
                        Else
                        End If
                    End If
                Next
            Next
        Next
        ' After a right-side snap, look for a fixed piece whose 'g' edge touches this one. This
        ' test uses exact equality instead of the ±10 px tolerance, and it skips the socle1 height
        ' filter.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & +c & "_" & +d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: with this piece snapped to Left 130, Top 200, a
                                ' neighbour counts only at exactly Left 160, Top 200.
                                If triangle34_3.Left + 30 = ctrl2.Left And triangle34_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatching neighbour undoes the snap. The piece goes
                                        ' back to triangle34_2's position and is re-enabled,
                                        ' because the anchor step had disabled it.
                                        triangle34_3.Top = triangle34_2.Top
                                        triangle34_3.Left = triangle34_2.Left
                                        triangle34_3.Enabled = True
                                        Exit Sub
                                    End If
                                Else
                                End If
                            Else
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Same kind of search for a fixed piece directly below, whose 'h' edge must be colour 3 or
        ' 4; its number is stored in chiffre4h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & +f & "_" & +g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: snapped at Top 200, Left 130, the piece below must sit
                                ' at exactly Top 253, Left 130.
                                If triangle34_3.Top + 53 = ctrl3.Top And triangle34_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle34_3.Top = triangle34_2.Top
                                        triangle34_3.Left = triangle34_2.Left
                                        triangle34_3.Enabled = True
                                        Exit Sub
                                    End If
                                Else
                                End If
                            Else
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check on the odd-suffixed pieces (_1, _3, _5): if any disabled one sits at
        ' exactly this piece's Top and Left, the drop is rejected. It runs even when no anchor was
        ' found. The name test stops triangle34_3 from matching itself, since its own suffix 3 is
        ' in the list.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & +h & "_" & +i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle34_3.Top = ctrl4.Top And triangle34_3.Left = ctrl4.Left And ctrl4.Name <> ("triangle34_3") Then
                                ' Enabled is restored before returning so the piece can be dragged
                                ' again. The counter and the calculator below are skipped.
                                triangle34_3.Enabled = True
                                triangle34_3.Top = triangle34_2.Top
                                triangle34_3.Left = triangle34_2.Left
                                triangle34_3.Enabled = True
                                Exit Sub
                            Else
                            End If
                        Else
                        End If
                    Else
                    End If
                Next
            Next
        Next
        ' With a right-side placement, fill the three rows of an exercise. Row 1 pairs the
        ' anchor's number with this piece's edge; rows 2 and 3 hold the side and lower neighbours
        ' when they were found.
        If trg1 = 1 Then
            ' A new calculseul form is created and shown on every accepted drop, and only then are
            ' its boxes filled.
            Dim calc As New calculseul
            calc.Show()
            ' operation picks the layout. 1 writes the pair as found with "+"; 2 and 4 put the
            ' greater value first with "-" or ":"; 3 picks a random order with "x".
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example with operation 2: chiffre2d = 5 against chiffre1g = 2 gives 5 - 2. With
                ' chiffre2d = 2 the test fails, chiffre1g is written first, and the row reads 2 -
                ' 2.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Randomize reseeds before each draw. Rnd returns a value in [0, 1), so 2 * Rnd()
                ' + 1 lies in [1, 3) and Int gives 1 or 2, choosing either operand order with
                ' equal odds.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's chiffre3g with this piece's chiffre1d, using the
            ' same operation rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower neighbour's chiffre4h with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4h
                    calc.chiffre6.Text = chiffre1b
                    calc.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = ":"
                End If
            End If

            ' A row without a neighbour shows "/" in both operand boxes and in its result box. The
            ' result box is disabled so it cannot be filled in.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"

                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"

                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If
            ' When neither neighbour matched, only row 1 can be worked, so the total box is also
            ' marked "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active row's two labels get nombrechiffre followed
            ' by " x". Rows blanked with "/" above get no such labels.
            If chiffremultiple = 1 Then
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt, run only when no right-side anchor was found: place this piece 30 px to
        ' the left of a fixed anchor. The anchor's 'g' edge must be colour 1 or 4, and its number
        ' pairs with chiffre1d.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & +a & "_" & +b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: for an anchor at Left 100, Top 200 the target is Left
                                ' 70. A release at Left 62, Top 195 gives -8 and -5, both within
                                ' ±10, so the piece snaps to Left 70, Top 200.
                                If triangle34_3.Top - ctrl.Top <= 10 And triangle34_3.Top - ctrl.Top >= -10 And triangle34_3.Left - (ctrl.Left - 30) <= 10 And triangle34_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle34_3.Top = ctrl.Top
                                        triangle34_3.Left = ctrl.Left - 30
                                        triangle34_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set here and nowhere else in this method.
                                        gauche = 1

                                    Else
                                        triangle34_3.Top = triangle34_2.Top
                                        triangle34_3.Left = triangle34_2.Left
                                        Exit Sub
                                    End If
                                Else
                                End If
                            Else
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a neighbour exactly 30 px to the left at the same Top, whose 'd' edge must
            ' be colour 2 or 4. Its number goes to chiffre3d and pairs with chiffre1g in row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & +c & "_" & +d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle34_3.Left - 30 = ctrl2.Left And triangle34_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle34_3.Top = triangle34_2.Top
                                            triangle34_3.Left = triangle34_2.Left
                                            triangle34_3.Enabled = True
                                            Exit Sub
                                        End If
                                    Else
                                    End If
                                Else
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Looks for a neighbour directly below, checked exactly as in the first attempt and
            ' stored in the same chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & +f & "_" & +g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle34_3.Top + 53 = ctrl3.Top And triangle34_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle34_3.Top = triangle34_2.Top
                                            triangle34_3.Left = triangle34_2.Left
                                            triangle34_3.Enabled = True
                                            Exit Sub
                                        End If
                                    Else
                                    End If
                                Else
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as after the first attempt, run on the position this attempt may
            ' have set.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & +h & "_" & +i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_3.Top = ctrl4.Top And triangle34_3.Left = ctrl4.Left And ctrl4.Name <> ("triangle34_3") Then
                                    triangle34_3.Enabled = True
                                    triangle34_3.Top = triangle34_2.Top
                                    triangle34_3.Left = triangle34_2.Left
                                    triangle34_3.Enabled = True
                                    Exit Sub
                                Else
                                End If
                            Else
                            End If
                        Else
                        End If
                    Next
                Next
            Next
            ' Calculator for the left-side placement. Row 1 pairs chiffre2g with chiffre1d, row 2
            ' pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example with operation 4: chiffre2g = 6 against chiffre1d = 8 fails the
                    ' test, so 8 is written first and the row reads 8 : 6.
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Same equal-odds order draw as in the first calculator.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = ":"
                    End If
                End If

                ' Rows without a neighbour are blanked with "/" and disabled, as for the first
                ' placement.
                If trd2 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"

                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"

                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, run only when both side placements failed: place this piece 53 px above a
        ' fixed anchor. The anchor's 'h' edge must be colour 3 or 4, and its number pairs with
        ' chiffre1b.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & +a & "_" & +b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The ±10 px window is centred on Top = anchor Top - 53 and on the
                                ' anchor's Left. Example: an anchor at Top 200, Left 100 and a
                                ' release at Top 150, Left 105 give 150 - 200 + 53 = 3 and 105 -
                                ' 100 = 5, so the piece snaps to Top 147, Left 100.
                                If triangle34_3.Top - ctrl.Top + 53 <= 10 And triangle34_3.Top - ctrl.Top + 53 >= -10 And triangle34_3.Left - ctrl.Left <= 10 And triangle34_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle34_3.Top = ctrl.Top - 53
                                        triangle34_3.Left = ctrl.Left
                                        triangle34_3.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle34_3.Top = triangle34_2.Top
                                        triangle34_3.Left = triangle34_2.Left
                                        Exit Sub
                                    End If
                                Else
                                End If
                            Else
                            End If
                        End If
                    Next

                Next


            Next
            ' Side neighbour for this placement: a piece exactly 30 px to the left whose 'd' edge
            ' is colour 2 or 4 fills chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & +c & "_" & +d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle34_3.Left - 30 = ctrl2.Left And triangle34_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle34_3.Top = triangle34_2.Top
                                            triangle34_3.Left = triangle34_2.Left
                                            triangle34_3.Enabled = True
                                            Exit Sub
                                        End If
                                    Else
                                    End If
                                Else
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A piece exactly 30 px to the right is also checked, with its 'g' edge in colour 1 or
            ' 4, and it sets the same trd3 flag.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & +f & "_" & +g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle34_3.Left + 30 = ctrl3.Left And triangle34_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle34_3.Top = triangle34_2.Top
                                            triangle34_3.Left = triangle34_2.Left
                                            triangle34_3.Enabled = True
                                            Exit Sub
                                        End If
                                    Else
                                    End If
                                Else
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap check repeated for the position above the anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & +h & "_" & +i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_3.Top = ctrl4.Top And triangle34_3.Left = ctrl4.Left And ctrl4.Name <> ("triangle34_3") Then
                                    triangle34_3.Enabled = True
                                    triangle34_3.Top = triangle34_2.Top
                                    triangle34_3.Left = triangle34_2.Left
                                    triangle34_3.Enabled = True
                                    Exit Sub
                                Else
                                End If
                            Else
                            End If
                        Else
                        End If
                    Next
                Next
            Next
            ' Calculator for the placement above an anchor. Row 1 pairs chiffre2h with chiffre1b,
            ' and row 2 pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2h
                    calc.chiffre2.Text = chiffre1b
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example with operation 2: chiffre2h = 1 against chiffre1b = 3 fails the
                    ' test, so the row reads 3 - 1.
                    If chiffre2h > chiffre1b Then
                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b
                    Else
                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b
                    Else
                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b
                    Else
                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h
                    End If
                    calc.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = ":"
                    End If
                End If

                ' Blank rows are marked "/" and disabled, as in the other two calculators.
                If trd3 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"

                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"

                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' compteurtriangle goes up by one for each accepted drop, whichever of the three attempts
        ' succeeded, and compteur shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' With no anchor found, the piece returns to triangle34_2's position. This path leaves
        ' Enabled unchanged, because none of the attempts disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle34_3.Top = triangle34_2.Top
            triangle34_3.Left = triangle34_2.Left
        End If


    End Sub
End Class
