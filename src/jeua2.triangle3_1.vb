' Handles the release of a draggable triangular tile. It decides whether the tile snaps into place
' beside a tile already fixed on Panel1 and, if it does, opens one calculseul form with arithmetic
' between the edge numbers that now touch. Three placements are tried in turn: to the right of an
' anchor, then to its left, then above it. Each later one runs only if the earlier ones found no
' anchor, and each then probes the other neighbours at exact offsets. Matching works through edge
' keys built from control names, written to the shared fields couleur1 and chiffre before calling
' couleur_triangle and chiffrage, whose results are read back from couleur and chiffred, chiffreg
' or chiffreh. A colour mismatch or a clash with an odd-numbered fixed tile sends the tile back to
' where triangle3_2 sits and ends the handler, while a successful placement raises the counter
' shown in compteur.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works only through form-level fields, not parameters. Each probe writes couleur1 or chiffre,
    ''' calls couleur_triangle or chiffrage, and reads the result at once, so those calls must stay
    ''' between the write and the read. Phase 2 runs only when phase 1 found no anchor, and phase 3
    ''' only when neither did, so at most one calculseul form opens per release.
    ''' </summary>
    Private Sub triangle3_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle3_1.MouseUpEvent
        ' One form variable per phase. Because the phases exclude each other, only one of the
        ' three is ever assigned in a given call.
        Dim calcul As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul

        ' Right button (2) hides this tile and shows triangle3_2 on top; the handler leaves here and
        ' skips the tests below.
        If e.button = 2 Then
            triangle3_1.Visible = False
            triangle3_2.Visible = True
            triangle3_2.BringToFront()
            Exit Sub
        End If
        ' Only the left button (1) clears _mouseDown. Any other value that is not the right button
        ' goes on to the placement logic without touching it.
        If e.button = 1 Then
            _mouseDown = False

        End If
        ' Flags cleared on every release. trgN = 1 means phase N found an anchor, trdN a side
        ' neighbour and trhN a bottom neighbour. The form rows, the phase gating and the final
        ' counter test all assume they start at 0.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The tile's own edge numbers: left 7, right 6, bottom 1. Each form row pairs one of them
        ' with the value read from the touching edge of a fixed tile.
        chiffre1g = 7
        chiffre1d = 6
        chiffre1b = 1

        ' Phase 1, placing the tile to the right of an anchor. It builds the even-suffixed names
        ' triangle1_2 through triangle61_6 (61 x 3 = 183 names) and compares each against every
        ' control in Panel1. It does not stop at the first hit, so a later anchor within tolerance
        ' would snap the tile again.
        For a = 1 To 61

            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' An anchor must be disabled, which is the fixed state this handler also
                        ' gives a snapped tile. Its Top must also be less than socle1.Top minus
                        ' one tile height. Only this first scan of each phase applies the height
                        ' test; the neighbour scans check only Enabled.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the 8-letter prefix. For example,
                            ' "triangle12_4" gives "12_4", so the key becomes "coul12_4d". The "d"
                            ' suffix selects the anchor's right-hand edge, which faces this tile
                            ' when it sits to the right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Tolerance of plus or minus 10 px on both axes around the spot 30 px
                            ' right of the anchor. Example: anchor at Left 100, Top 200, tile
                            ' dropped at Left 135, Top 195. Then 135 - 130 = 5 and 195 - 200 = -5,
                            ' both in range, so the tile counts as aimed at that anchor.
                            If (triangle3_1.Top - ctrl.Top <= 10) And (triangle3_1.Top - ctrl.Top >= -10) And (triangle3_1.Left - (ctrl.Left + 30) <= 10) And (triangle3_1.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only colour values 3 or 4 accept the pairing. Any other value
                                ' rejects the drop outright, even though the position was close
                                ' enough, and no later phase gets a try.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre takes the same key as couleur1. After chiffrage, the
                                    ' right-edge value is read from chiffred and kept in chiffre2d
                                    ' for row 1 of the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    Call chiffrage()
                                    chiffre2d = chiffred


                                    ' The snap sets exact coordinates so that the neighbour tests
                                    ' below, which use strict equality at +30, -30 and +53, can
                                    ' match. Disabling marks the tile as fixed, the state the
                                    ' scans look for on other tiles.
                                    triangle3_1.Top = ctrl.Top
                                    triangle3_1.Left = ctrl.Left + 30
                                    triangle3_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Sends the tile back to triangle3_2's position and leaves. No
                                    ' form opens, no other phase runs and the counter is not
                                    ' touched.
                                    triangle3_1.Top = triangle3_2.Top
                                    triangle3_1.Left = triangle3_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next

        'triangle en bas à gauche

        If trg1 = 1 Then

            ' Looks for a right-hand neighbour of the snapped tile. Positions must match exactly,
            ' with no tolerance and no height restriction relative to socle1.
            For c = 1 To 61

                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The "g" key reads the neighbour's left edge, which faces this
                                ' tile's right edge. Colours 2 or 4 are accepted, and the value is
                                ' paired with chiffre1d (6) in row 2.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a tile snapped at Left 130, Top 200 matches only a
                                ' fixed neighbour at exactly Left 160, Top 200.
                                If triangle3_1.Left + 30 = ctrl2.Left And triangle3_1.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        Call chiffrage()

                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' The tile was disabled when it snapped, so a rejection at
                                        ' this point also re-enables it before returning it to
                                        ' triangle3_2's position.
                                        triangle3_1.Top = triangle3_2.Top
                                        triangle3_1.Left = triangle3_2.Left
                                        triangle3_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If


        'triangle en bas à droite

        If trg1 = 1 Then

            ' Looks for a neighbour directly below: same Left, Top exactly 53 greater (for example
            ' 200 becomes 253). It reads that tile's "h" edge, accepts colours 1 or 4, and keeps
            ' the value in chiffre4h for row 3.
            For f = 1 To 61

                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle3_1.Top + 53 = ctrl3.Top And triangle3_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle3_1.Top = triangle3_2.Top
                                        triangle3_1.Left = triangle3_2.Left
                                        triangle3_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' Occupancy check against the odd-suffixed tiles (suffixes 1, 3 and 5). If any fixed one
        ' sits at exactly the same Top and Left, the slot is taken and the tile goes back. The
        ' name test excludes triangle3_1 itself, since it is disabled by now and would always
        ' match its own position. This check runs even when trg1 = 0, against the raw drop
        ' position.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle3_1.Top = ctrl4.Top And triangle3_1.Left = ctrl4.Left And ctrl4.Name <> "triangle3_1" Then
                                triangle3_1.Enabled = True
                                triangle3_1.Top = triangle3_2.Top
                                triangle3_1.Left = triangle3_2.Left
                                triangle3_1.Enabled = True
                                ' Leaving here happens before the form is built, so a clash
                                ' cancels the placement with no form and no counter change.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next i
        Next h

        ' Builds the phase-1 exercise. Row 1 always exists here because the form is only made when
        ' an anchor was found, and it pairs the anchor's right edge (chiffre2d) with the tile's
        ' left edge (chiffre1g).
        If trg1 = 1 Then
            calcul = New calculseul
            calcul.Show()
            ' The operation codes work as follows. Code 1 (addition) keeps a fixed order. Codes 2
            ' and 4 put the larger value first, so subtraction and division are written with the
            ' larger operand on the left. Code 3 (multiplication) picks a random order. Any other
            ' code leaves the row's operands and sign unset.
            If operation = 1 Then
                'addition
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g

                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' Example: chiffre2d = 3 and chiffre1g = 7 fails the test, so the row reads 7 - 3.
                ' Equal values also fall to Else, which puts the tile's value first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so 2 *
                ' Rnd() + 1 lies in [1, 3) and Int yields 1 or 2, each about half the time. A
                ' result of 1 keeps the neighbour's value first.
                Randomize()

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
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If


            ' Row 2 is filled only when a right-hand neighbour was found. It pairs that
            ' neighbour's left edge (chiffre3g) with the tile's right edge (chiffre1d), using the
            ' same operand-order rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    'addition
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




            ' Row 3 is filled only when a neighbour below was found. It pairs its "h" value
            ' (chiffre4h) with the tile's bottom value (chiffre1b).
            If trh1 = 1 Then
                If operation = 1 Then
                    'addition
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


            ' A row without a neighbour shows "/" in both operands and in its result box, and the
            ' box is disabled so no answer can be typed there.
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

            ' The total box is disabled only when both extra rows are absent, leaving a single-row
            ' exercise.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown operand gets a "<nombrechiffre> x" prefix
            ' label; for example, nombrechiffre = 3 gives "3 x". Labels for rows without a
            ' neighbour are left as they are.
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

        ' Phase 2, placing the tile to the left of an anchor. It runs only when phase 1 found no
        ' anchor. The target Left is the anchor's Left minus 30, and the anchor's "g" (left) edge
        ' must carry colour 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: anchor at Left 100, Top 200, tile dropped at Left 65,
                                ' Top 206. Then 65 - 70 = -5 and 206 - 200 = 6, both within 10, so
                                ' the tile snaps to Left 70, Top 200.
                                If (triangle3_1.Top - ctrl.Top <= 10) And (triangle3_1.Top - ctrl.Top >= -10) And (triangle3_1.Left - (ctrl.Left - 30) <= 10) And (triangle3_1.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        Call chiffrage()
                                        ' The anchor's left-edge value goes to chiffre2g. It
                                        ' becomes row 1 of calcul2, paired with the tile's right
                                        ' edge (chiffre1d).
                                        chiffre2g = chiffreg


                                        triangle3_1.Top = ctrl.Top
                                        triangle3_1.Left = ctrl.Left - 30
                                        triangle3_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is written only here and is not read anywhere in
                                        ' this handler.
                                        gauche = 1

                                    Else
                                        triangle3_1.Top = triangle3_2.Top
                                        triangle3_1.Left = triangle3_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Looks for a neighbour exactly 30 px to the left. It reads that tile's "d" (right)
            ' edge, accepts colours 3 or 4, and keeps the value in chiffre3d for row 2, paired
            ' with chiffre1g.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle3_1.Left - 30 = ctrl2.Left And triangle3_1.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            Call chiffrage()

                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle3_1.Top = triangle3_2.Top
                                            triangle3_1.Left = triangle3_2.Left
                                            triangle3_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Looks for a neighbour below, with the same rule as in phase 1, filling the shared
            ' chiffre4h and setting trh2.
            If trg2 = 1 Then
                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle3_1.Top + 53 = ctrl3.Top And triangle3_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"


                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle3_1.Top = triangle3_2.Top
                                            triangle3_1.Left = triangle3_2.Left
                                            triangle3_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same occupancy test as in phase 1. It runs whether or not trg2 was set, against
            ' the snapped position if there was a snap and the drop position otherwise.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_1.Top = ctrl4.Top And triangle3_1.Left = ctrl4.Left And ctrl4.Name <> "triangle3_1" Then
                                    triangle3_1.Enabled = True
                                    triangle3_1.Top = triangle3_2.Top
                                    triangle3_1.Left = triangle3_2.Left
                                    triangle3_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h

            ' Builds the phase-2 exercise, which mirrors phase 1 with the sides swapped. Row 1 is
            ' the anchor's left edge with the tile's right value (6), row 2 the left neighbour's
            ' right edge with the tile's left value (7), and row 3 the lower neighbour with the
            ' bottom value (1).
            If trg2 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()
                If operation = 1 Then
                    'addition
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d

                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' Same larger-first ordering as in phase 1, for example chiffre2g = 9 against
                    ' 6 gives 9 - 6. Equal values put chiffre1d first.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If


                ' Row 2 of calcul2 is filled only when a left-hand neighbour was found (trd2).
                If trd2 = 1 Then
                    If operation = 1 Then
                        'addition
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g

                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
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

                ' Row 3 of calcul2 is filled only when a neighbour below was found (trh2). It
                ' reuses chiffre4h, which is overwritten on each probe that finds one.
                If trh2 = 1 Then
                    If operation = 1 Then
                        'addition
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b

                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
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


                ' Unused rows are blanked and disabled exactly as for the phase-1 form.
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
                ' The multiple-count prefix labels follow the same per-row rule as in phase 1.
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

        ' Phase 3, placing the tile above an anchor. It runs only when neither side placement
        ' found one. The anchor's "h" value must carry colour 1 or 4, and it is paired with the
        ' tile's bottom value (chiffre1b).
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Top - ctrl.Top + 53 in [-10, 10] means the tile's Top lies
                                ' between ctrl.Top - 63 and ctrl.Top - 43. Example: anchor at Top
                                ' 300, Left 100, tile dropped at Top 250, Left 104. Then 250 - 300
                                ' + 53 = 3 and 104 - 100 = 4, so the tile snaps to Top 247, Left
                                ' 100.
                                If (triangle3_1.Top - ctrl.Top + 53 <= 10) And (triangle3_1.Top - ctrl.Top + 53 >= -10) And (triangle3_1.Left - ctrl.Left <= 10) And (triangle3_1.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        Call chiffrage()
                                        chiffre2h = chiffreh


                                        ' The snap places the tile exactly 53 px above the anchor,
                                        ' the same gap the other phases use for a neighbour below.
                                        triangle3_1.Top = ctrl.Top - 53
                                        triangle3_1.Left = ctrl.Left
                                        triangle3_1.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle3_1.Top = triangle3_2.Top
                                        triangle3_1.Left = triangle3_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Looks for a neighbour exactly 30 px to the left, reading its "d" edge with colours 3
            ' or 4 into chiffre3d and setting trd3.
            If trg3 = 1 Then
                'triangle a gauche
                For c = 1 To 61

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle3_1.Left - 30 = ctrl2.Left And triangle3_1.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle3_1.Top = triangle3_2.Top
                                            triangle3_1.Left = triangle3_2.Left
                                            triangle3_1.Enabled = True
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
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle3_1.Left + 30 = ctrl3.Left And triangle3_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle3_1.Top = triangle3_2.Top
                                            triangle3_1.Left = triangle3_2.Left
                                            triangle3_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Occupancy test again, as in the other phases. It runs whether or not trg3 was set.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_1.Top = ctrl4.Top And triangle3_1.Left = ctrl4.Left And ctrl4.Name <> "triangle3_1" Then
                                    triangle3_1.Enabled = True
                                    triangle3_1.Top = triangle3_2.Top
                                    triangle3_1.Left = triangle3_2.Left
                                    triangle3_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h
            ' Builds the phase-3 exercise. Row 1 pairs the anchor's "h" value (chiffre2h) with the
            ' tile's bottom value 1, under the same operand-order rules.
            If trg3 = 1 Then
                calcul3 = New calculseul
                calcul3.Show()
                If operation = 1 Then
                    'addition
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b

                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' Example: chiffre2h = 4 against chiffre1b = 1 gives 4 - 1. If chiffre2h is 1
                    ' or less, the tile's bottom value comes first.
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If


                ' Row 2 pairs the left neighbour's value (chiffre3d) with the tile's left value
                ' (chiffre1g), as in phase 2.
                If trd3 = 1 Then
                    If operation = 1 Then
                        'addition
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g

                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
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

                If trh3 = 1 Then
                    If operation = 1 Then
                        'addition
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b

                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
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


                ' Unused rows of calcul3 are blanked and disabled in the same way as the other
                ' forms.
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
                ' Prefix labels for calcul3 follow the same per-row rule.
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
        ' No phase found an anchor, so no snap happened and Enabled was never changed. Only the
        ' position is restored, to triangle3_2's spot.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle3_1.Top = triangle3_2.Top
            triangle3_1.Left = triangle3_2.Left
        End If
        ' Exactly one phase can succeed per release, so the counter rises by one for each placed
        ' tile. The number is assigned to compteur.Text through VB's implicit conversion.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
