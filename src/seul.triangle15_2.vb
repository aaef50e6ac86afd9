' Handles the mouse release on the draggable piece triangle15_2 and tries to snap it next to a
' disabled (placed) odd-numbered triangle on Panel1. Three layouts are tried in turn: beside an
' anchor's d side, beside its g side, then below its b side. A layout is accepted only when the
' side's couleur matches, and a later layout is tried only if no earlier one snapped. After a snap
' the piece is disabled, and its other sides are checked against neighbours at exact offsets of 30
' pixels across or 53 pixels up. Each matched side pairs one of the piece's numbers (chiffre1g,
' chiffre1d, chiffre1h) with a neighbour number obtained through the shared fields couleur1,
' couleur, chiffre and chiffreg/chiffred/chiffreb, and these pairs fill up to three rows of a new
' calculseul form. A colour mismatch or an overlap with a disabled even-numbered triangle sends
' the piece back to triangle15_1's position and leaves at once.
Partial Public Class seul
    Inherits Form

    Private Sub triangle15_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle15_2.MouseUpEvent
        ' The right button swaps this control for triangle15_3. The placement checks below do not
        ' run after a right release.
        If e.button = 2 Then
            triangle15_2.Visible = False
            triangle15_3.Visible = True
            ' BringToFront puts triangle15_3 at the top of its parent's z-order so the swapped-in
            ' piece is not drawn under other controls.
            triangle15_3.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' Only a left release clears _mouseDown; a middle release leaves it as it was but
            ' still runs all the placement logic below.
            _mouseDown = False
        End If

        ' These nine flags record which layout snapped (trg1, trg2, trg3) and which extra
        ' neighbour rows matched (trd, trh). Zeroing them on every release keeps a previous drop
        ' from leaking into the row building and the final counter test.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are the piece's own numbers, each paired with one neighbour number per row:
        ' chiffre1g with chiffre2d or chiffre3d, chiffre1d with chiffre3g, chiffre2g or chiffre4g,
        ' and chiffre1h with chiffre4b or chiffre2b.
        chiffre1g = 4 'réinitialisé les variables
        chiffre1d = 5
        chiffre1h = 4

        ' Layout 1 puts the piece 30 pixels right of an anchor. Names from triangle1_1 to
        ' triangle61_5 with odd suffixes 1, 3 and 5 are built and looked up by name in
        ' Panel1.Controls, and a name with no control simply never matches.
        For a = 1 To 61 'bonne position bas gauche haut
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Only disabled controls count as anchors, since a snapped piece is
                        ' disabled below. The piece's Top must also be more than one triangle1_1
                        ' height above socle1's Top, so a drop down at the base never snaps.
                        If ctrl.Enabled = False And triangle15_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives couleur1 = "coul12_3d". This colour lookup runs
                            ' for every disabled odd anchor, before the distance test.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle gets its input only through the shared field
                            ' couleur1, and the test below reads the shared field couleur after
                            ' this call, so the assignment and the call must stay in this order.
                            Call couleur_triangle()

                            ' The snap window is plus or minus 10 pixels on both axes around the
                            ' spot 30 pixels right of the anchor. For example, an anchor at Left
                            ' 100, Top 200 and a piece at Left 135, Top 195 give 5 and -5, both
                            ' inside, so the piece snaps to Left 130, Top 200.
                            If triangle15_2.Top - ctrl.Top <= 10 And triangle15_2.Top - ctrl.Top >= -10 And triangle15_2.Left - (ctrl.Left + 30) <= 10 And triangle15_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' A d side is accepted when couleur is 2 or 4. A d side can be
                                ' accepted by two values, g by 3 or 4, and b by 1 or 4, so 4
                                ' passes every side test.
                                If couleur = 2 Or couleur = 4 Then

                                    ' The name goes to chiffrage through the shared field chiffre,
                                    ' and for a d side the result is read back from chiffred; the
                                    ' g and b branches read chiffreg and chiffreb the same way.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset is required, because the
                                    ' neighbour and overlap checks further down compare positions
                                    ' with = rather than with a tolerance.
                                    triangle15_2.Top = ctrl.Top
                                    triangle15_2.Left = ctrl.Left + 30
                                    ' Disabling the piece is what later scans test for, and it
                                    ' means the piece now matches its own position in the overlap
                                    ' scan.
                                    triangle15_2.Enabled = False

                                    trg1 = 1
                                Else
                                    ' A mismatched colour in range rejects the drop. Exit Sub
                                    ' skips the later layouts and the counter, so a rejected drop
                                    ' is never counted.
                                    triangle15_2.Top = triangle15_1.Top
                                    triangle15_2.Left = triangle15_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the piece locked, a second neighbour is sought exactly 30 pixels to its right. Its
        ' g side must have couleur 3 or 4, and a match supplies chiffre3g for row 2.
        If trg1 = 1 Then
            For c = 1 To 61 'bonne positon droite
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' This is exact equality, not a window: a piece at Left 130, Top
                                ' 200 matches only a control at Left 160, Top 200.
                                If triangle15_2.Left + 30 = ctrl2.Left And triangle15_2.Top = ctrl2.Top Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()

                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' A wrong colour here undoes the whole placement. The
                                        ' piece goes back to triangle15_1 and is re-enabled,
                                        ' because the snap above had disabled it.
                                        triangle15_2.Top = triangle15_1.Top
                                        triangle15_2.Left = triangle15_1.Left
                                        triangle15_2.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If


                    Next
                Next
            Next
        End If

        ' The third side looks for a disabled odd control exactly 53 pixels above at the same
        ' Left. Its b side must have couleur 1 or 4, and a match supplies chiffre4b for row 3.
        If trg1 = 1 Then
            For f = 1 To 61 'bonne position bas haut milieu
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                ' For example, a piece at Top 253, Left 130 matches only a control
                                ' at Top 200, Left 130.
                                If triangle15_2.Top - 53 = ctrl3.Top And triangle15_2.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle15_2.Top = triangle15_1.Top
                                        triangle15_2.Left = triangle15_1.Left
                                        triangle15_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next

            Next
        End If

        ' Overlap check: a disabled even-numbered control (suffix 2, 4 or 6) at exactly the
        ' piece's Top and Left undoes the drop. This scan runs whether or not anything snapped.
        For h = 1 To 61 'chiffre statique quand impossible
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle15_2 itself. It is even-numbered and
                            ' has just been disabled at this very spot, so without the test every
                            ' successful snap would reject itself.
                            If triangle15_2.Top = ctrl4.Top And triangle15_2.Left = ctrl4.Left And ctrl4.Name <> "triangle15_2" Then
                                triangle15_2.Enabled = True
                                triangle15_2.Top = triangle15_1.Top
                                triangle15_2.Left = triangle15_1.Left
                                triangle15_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This runs only when no rejection exited above. A fresh calculseul form is created for
        ' each successful drop, and Show is non-modal, so its labels can be filled right after it
        ' appears.
        If trg1 = 1 Then
            Dim calculseul As New calculseul
            calculseul.Show()

            Timer2.Enabled = True 'temps pour dire réussite si correct
            valide.Text = "1"

            ' Row 1 pairs the anchor's chiffre2d with chiffre1g. For + the anchor number goes
            ' first, so operation 1 with chiffre2d = 7 shows 7 + 4.
            If operation = 1 Then '1 2 3 4 modifie addition soustraction multiplication division surlignement 
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For -, the value that the > comparison finds larger goes first, so chiffre2d = 3
                ' against chiffre1g = 4 shows 4 - 3. On a tie the Else branch puts chiffre1g
                ' first.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Because Rnd lies in [0, 1), Int(2 *
                ' Rnd() + 1) is 1 or 2, and the two cases put the operands in opposite orders.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If

                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands like subtraction, larger first by the > test, and
                ' shows ':' as the sign.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour matched. It pairs chiffre3g with
            ' chiffre1d under the same per-operation ordering as row 1.
            If trd1 = 1 Then 'idem
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row draws its own random order, so rows 1, 2 and 3 can show their
                    ' factors in different orders on the same form.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If

            End If

            ' Row 3 pairs the upper neighbour's chiffre4b with chiffre1h, and again only when that
            ' neighbour matched.
            If trh1 = 1 Then 'idem
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4b
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = ":"
                End If

            End If


            ' A row whose neighbour was not found shows "/" in both operands and in its result
            ' box. The box is also disabled, so nothing can be typed into it.
            If trd1 = 0 Then '/ non apparaiarition chiffre2 ligne
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then '/ non apparaiarition chiffre3 ligne
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If

            ' The total box is blanked and disabled only when neither extra row formed; one of row
            ' 2 or row 3 is enough to keep it usable.
            If trd1 = 0 And trh1 = 0 Then '/ non apparaiarition chiffre1 total
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, nombrechiffre followed by " x" is written into m1 and m2
            ' for row 1, and into m3 to m6 only for the rows that were formed.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Layout 2 runs only if layout 1 did not snap, and puts the piece 30 pixels left of an
        ' anchor. The anchor's g side is tested and must have couleur 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61 'bonne position bas gauche haut
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle15_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()

                                ' This is the same plus or minus 10 window, centred 30 pixels left
                                ' of the anchor. For example, an anchor at Left 100 and a piece at
                                ' Left 62 give 62 - 70 = -8, which is inside, so the piece snaps
                                ' to Left 70.
                                If triangle15_2.Top - ctrl.Top <= 10 And triangle15_2.Top - ctrl.Top >= -10 And triangle15_2.Left - (ctrl.Left - 30) <= 10 And triangle15_2.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle15_2.Top = ctrl.Top
                                        triangle15_2.Left = ctrl.Left - 30
                                        triangle15_2.Enabled = False

                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle15_2.Top = triangle15_1.Top
                                        ' As in layout 1, a rejection here returns the piece and
                                        ' ends the handler, so layout 3 is never tried after a
                                        ' colour mismatch in this layout.
                                        triangle15_2.Left = triangle15_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The next neighbour is sought exactly 30 pixels to the left of the snapped piece. Its
            ' d side must have couleur 2 or 4, and a match supplies chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61 'bonne positon droite
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    ' For example, a piece at Left 70 matches only a control at
                                    ' Left 40 with the same Top.
                                    If triangle15_2.Left - 30 = ctrl2.Left And triangle15_2.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()

                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle15_2.Top = triangle15_1.Top
                                            triangle15_2.Left = triangle15_1.Left
                                            triangle15_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' As in layout 1, the third side looks 53 pixels straight up at the b side. A match
            ' supplies chiffre4b for row 3.
            If trg2 = 1 Then
                For f = 1 To 61 'bonne position bas haut milieu
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()

                                    If triangle15_2.Top - 53 = ctrl3.Top And triangle15_2.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle15_2.Top = triangle15_1.Top
                                            triangle15_2.Left = triangle15_1.Left
                                            triangle15_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If
                        Next
                    Next

                Next
            End If

            ' This repeats layout 1's overlap scan, because this branch can only be reached when
            ' layout 1 did not snap, so that scan ran before the piece moved here.
            For h = 1 To 61 'chiffre statique quand impossible
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_2.Top = ctrl4.Top And triangle15_2.Left = ctrl4.Left And ctrl4.Name <> "triangle15_2" Then
                                    triangle15_2.Enabled = True
                                    triangle15_2.Top = triangle15_1.Top
                                    triangle15_2.Left = triangle15_1.Left
                                    triangle15_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Here row 1 pairs the anchor's chiffre2g with chiffre1d, row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 keeps the chiffre4b and chiffre1h pairing.
            If trg2 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()

                Timer2.Enabled = True 'temps pour dire réussite si correct
                valide.Text = "1"

                If operation = 1 Then '1 2 3 4 modifie addition soustraction multiplication division surlignement 
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If

                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"
                End If

                If trd2 = 1 Then 'idem
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If

                End If

                If trh2 = 1 Then 'idem
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = ":"
                    End If

                End If


                If trd2 = 0 Then '/ non apparaiarition chiffre2 ligne
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then '/ non apparaiarition chiffre3 ligne
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then '/ non apparaiarition chiffre1 total
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Layout 3 runs only when neither side layout snapped, and puts the piece 53 pixels below
        ' an anchor. The anchor's b side is tested and must have couleur 1 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 'bonne position bas gauche haut
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle15_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()

                                ' The window is plus or minus 10 around the spot 53 pixels below
                                ' the anchor. For example, an anchor at Top 200, Left 100 and a
                                ' piece at Top 260, Left 95 give 7 and -5, so the piece snaps to
                                ' Top 253, Left 100.
                                If triangle15_2.Top - ctrl.Top - 53 <= 10 And triangle15_2.Top - ctrl.Top - 53 >= -10 And triangle15_2.Left - ctrl.Left <= 10 And triangle15_2.Left - ctrl.Left >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        ' Top + 53 is the same vertical step that the upward
                                        ' neighbour checks in layouts 1 and 2 test with exact
                                        ' equality.
                                        triangle15_2.Top = ctrl.Top + 53
                                        triangle15_2.Left = ctrl.Left
                                        triangle15_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle15_2.Top = triangle15_1.Top
                                        triangle15_2.Left = triangle15_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In this layout both extra neighbours sit side by side with the piece. Row 2 comes
            ' from the control exactly 30 pixels to the left, through its d side, giving
            ' chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 'bonne positon droite
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle15_2.Left - 30 = ctrl2.Left And triangle15_2.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle15_2.Top = triangle15_1.Top
                                            triangle15_2.Left = triangle15_1.Left
                                            triangle15_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Row 3 comes from the control exactly 30 pixels to the right, through its g side with
            ' couleur 3 or 4, giving chiffre4g, rather than from an upper neighbour.
            If trg3 = 1 Then
                For f = 1 To 61 'bonne positon gauche
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle15_2.Left + 30 = ctrl3.Left And triangle15_2.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()

                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle15_2.Top = triangle15_1.Top
                                            triangle15_2.Left = triangle15_1.Left
                                            triangle15_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This overlap scan is needed again here because the piece has just moved to a new
            ' spot 53 pixels below its anchor.
            For h = 1 To 61 'chiffre statique quand impossible
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_2.Top = ctrl4.Top And triangle15_2.Left = ctrl4.Left And ctrl4.Name <> "triangle15_2" Then
                                    triangle15_2.Enabled = True
                                    triangle15_2.Top = triangle15_1.Top
                                    triangle15_2.Left = triangle15_1.Left
                                    triangle15_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Here row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d with chiffre1g, and
            ' row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()

                Timer2.Enabled = True 'temps pour dire réussite si correct
                valide.Text = "1"

                If operation = 1 Then '1 2 3 4 modifie addition soustraction multiplication division surlignement 
                    calculseul.chiffre1.Text = chiffre2b
                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If

                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = ":"
                End If

                If trd3 = 1 Then 'idem
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If

                End If

                If trh3 = 1 Then 'idem
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4g
                        calculseul.chiffre6.Text = chiffre1d
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = ":"
                    End If

                End If

                ' The blanking and total rules match the other layouts, driven here by trd3 and
                ' trh3.
                If trd3 = 0 Then '/ non apparaiarition chiffre2 ligne
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then '/ non apparaiarition chiffre3 ligne
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then '/ non apparaiarition chiffre1 total
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If
        ' Nothing snapped and no rejection exited, so the piece is put back at triangle15_1's
        ' position without opening a form.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle15_2.Top = triangle15_1.Top
            triangle15_2.Left = triangle15_1.Left
        End If

        ' Every rejection leaves through Exit Sub, so the counter counts only drops that snapped
        ' and passed every neighbour and overlap check. compteur then shows the running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then 'compteur
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
