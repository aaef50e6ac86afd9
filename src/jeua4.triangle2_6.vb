' Handles the release of the piece triangle2_6 on the board. A right click swaps it for
' triangle2_1. Any other release tries to snap it beside an already placed (disabled) odd-suffixed
' piece: first to that piece's right, then to its left, then below it. Each snap checks the
' couleur value read after calling couleur_triangle, and reads side numbers through chiffrage. It
' then checks this piece's other two sides against placed neighbours, and an exact overlap with a
' placed even-suffixed piece undoes the move. A successful snap opens a calculseul form holding up
' to three arithmetic pairs and bumps the placement counter.
Partial Public Class jeua4
    Inherits Form

''' <summary>
''' Talks to couleur_triangle and chiffrage only through form fields. couleur1 or chiffre is set to
''' a name such as coul12_3d just before each call, and couleur, chiffreg, chiffred or chiffreb is
''' read right after. Each assignment must therefore stay immediately before its call. Every early
''' return sends the piece back to triangle2_1's position, so no partial placement is counted.
''' </summary>
Private Sub triangle2_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle2_6.MouseUpEvent
        ' Button 2 (right) hides this piece and shows triangle2_1 in front of it instead, skipping
        ' all placement logic.
        If e.button = 2 Then
            triangle2_6.Visible = False
            triangle2_1.Visible = True
            triangle2_1.BringToFront()
            Exit Sub
        End If
        ' Button 1 ends the drag; other button values still fall through to the placement attempt
        ' below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Per-release flags. trgN marks that group N found an anchor; trdN and trhN mark that the
        ' second and third sides also touched a neighbour. Groups 2 and 3 run only while the
        ' earlier trg flags are 0, so every flag must start at 0 here.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers on this piece's g, d and h sides. Each is paired with the touching side of
        ' a neighbour when the calculseul form is filled; for example, chiffre1g = 8 is set
        ' against the anchor's d number in group 1.
        chiffre1g = 8
        chiffre1d = 5
        chiffre1h = 2

        ' Group 1 looks for a placed anchor on the left, so that this piece lands 30 px to its
        ' right. Names are built for every index 1 to 61 with the odd suffixes 1, 3 and 5. For
        ' each name the whole Panel1.Controls collection is scanned, so the cost is 183 full scans
        ' per pass.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False marks a piece already fixed on the board. The height
                        ' test only accepts drops whose top lies above socle1's top by more than
                        ' one triangle1_1 height.
                        If ctrl.Enabled = False And triangle2_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character prefix "triangle", so
                            ' triangle12_3 gives coul12_3d, naming the anchor's d side. The length
                            ' 12 simply reaches past the end of any such name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call. The test that follows
                            ' accepts a drop within ±10 px of (anchor Left + 30, anchor Top); an
                            ' anchor at Left 100, Top 40 accepts Left 120 to 140 and Top 30 to 50.
                            couleur_triangle()
                            ' Interface
                            If triangle2_6.Top - ctrl.Top <= 10 And triangle2_6.Top - ctrl.Top >= -10 And
                                triangle2_6.Left - (ctrl.Left + 30) <= 10 And triangle2_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 3 and 4 are accepted on a d side. Code 4 is also accepted
                                ' on g and b sides below, so it fits any side. A drop inside the
                                ' window with another code is rejected outright rather than
                                ' skipped.
                                If couleur = 3 Or couleur = 4 Then
                                    ' Chiffrage du triangle sur lequel il a été déplacé
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the name placed in chiffre; the d-side
                                    ' number is then taken from chiffred.
                                    chiffrage()

                                    ' Kept for the first form row, where it is paired with
                                    ' chiffre1g.
                                    chiffre2d = chiffred

                                    ' Snap exactly to the anchor's row and 30 px to its right, so
                                    ' the neighbour tests below can use exact equality instead of
                                    ' a window.
                                    triangle2_6.Top = ctrl.Top
                                    triangle2_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. It is also why the
                                    ' overlap scan further down has to exclude triangle2_6 by
                                    ' name.
                                    triangle2_6.Enabled = False

                                    ' trg1 = 1 skips groups 2 and 3 and lets the second- and
                                    ' third-side checks run.
                                    trg1 = 1

                                Else
                                    ' Wrong colour: the piece returns to triangle2_1's position
                                    ' and the handler stops, leaving the counter untouched and
                                    ' opening no form.
                                    triangle2_6.Top = triangle2_1.Top
                                    triangle2_6.Left = triangle2_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second side: a placed piece exactly 30 px further right on the same row touches this
        ' piece's d side. Its g side must carry colour 1 or 4; any other colour undoes the snap.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Name for the neighbour's g side; triangle5_1 gives coul5_1g.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Interface
                                If triangle2_6.Left + 30 = ctrl2.Left And triangle2_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        ' Paired with chiffre1d (5) in the form's second row.
                                        chiffre3g = chiffreg

                                        ' Enables the second row of the form instead of the "/"
                                        ' placeholders.
                                        trd1 = 1


                                    Else
                                        ' A mismatching neighbour undoes the snap. The piece goes
                                        ' back to triangle2_1's spot and is re-enabled so it can
                                        ' be dragged again. trg1 stays 1, but the handler exits
                                        ' before any form or counter update.
                                        triangle2_6.Top = triangle2_1.Top
                                        triangle2_6.Left = triangle2_1.Left
                                        triangle2_6.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third side: a placed piece 53 px higher in the same column touches this piece's h side
        ' with its b side. That b side must have colour 2 or 4.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' Name for the upper neighbour's b side, built the same way as
                                ' above.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Interface Backroud
                                If triangle2_6.Top - 53 = ctrl3.Top And triangle2_6.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()


                                        ' chiffre4b is also written by group 2; it is read when
                                        ' this group's form is filled below.
                                        chiffre4b = chiffreb

                                        ' Enables the form's third row.
                                        trh1 = 1

                                    Else
                                        ' Mismatch on the upper side undoes the snap in the same
                                        ' way as the second-side check.
                                        triangle2_6.Top = triangle2_1.Top
                                        triangle2_6.Left = triangle2_1.Left
                                        triangle2_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The overlap test runs even when nothing was snapped. Any placed piece with an even
        ' suffix 2, 4 or 6 sitting exactly at this piece's Left and Top sends it back. triangle2_6
        ' itself has suffix 6 and may just have been disabled, so it is excluded by name.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle2_6.Top = ctrl4.Top And triangle2_6.Left = ctrl4.Left And ctrl4.Name <> "triangle2_6" Then
                                triangle2_6.Enabled = True
                                triangle2_6.Top = triangle2_1.Top
                                triangle2_6.Left = triangle2_1.Left
                                triangle2_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' One calculseul form is built for a group 1 snap. The first row is always filled; rows 2
        ' and 3 only when trd1 or trh1 was set, and otherwise they show "/".
        If trg1 = 1 Then

            Dim calculseul1 As calculseul = New calculseul()
            ' A new instance is created on every successful release and shown before its labels
            ' are set.
            calculseul1.Show()

            ' operation selects the sign. 1 is addition in the found order; 2 is subtraction and 4
            ' is division, both with the larger number first; 3 is multiplication with a random
            ' order.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Larger number first: chiffre2d 3 against chiffre1g 8 shows as 8 - 3.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns values in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2 and each factor order is equally likely.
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
                ' Division follows the same larger-first rule; 5 and 8 show as 8 : 5.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If

            ' Second row: the right neighbour's g number chiffre3g against this piece's d number
            ' chiffre1d, with the same four operation rules.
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
                    ' Separate random draw, so row 2's factor order is independent of row 1's.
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

            ' Third row: the upper neighbour's b number chiffre4b against this piece's h number
            ' chiffre1h (2).
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If

            ' Missing second side: row 2 shows "/" and its answer box resultat2 is disabled so it
            ' takes no input.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If

            ' Same placeholder treatment for a missing third side.
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If

            ' When neither extra row is used, total is also shown as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' chiffremultiple = 1 prefixes each used row's number labels with nombrechiffre and "
            ' x"; nombrechiffre 3 gives "3 x". Unused rows keep their labels.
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


        ' Groupe2

        If trg1 = 0 Then
            ' Group 2 runs only when group 1 found no anchor. The scan is the same, but this piece
            ' lands 30 px left of the anchor and faces its g side. The window is centred on
            ' (anchor Left - 30, anchor Top) and colour 1 or 4 is required.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle2_6.Top < socle1.Top - triangle1_1.Height Then
                                ' Name for the anchor's g side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Interface
                                If triangle2_6.Top - ctrl.Top <= 10 And triangle2_6.Top - ctrl.Top >= -10 And
                                triangle2_6.Left - (ctrl.Left - 30) <= 10 And triangle2_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' Kept for the first row, where it is paired with
                                        ' chiffre1d.
                                        chiffre2g = chiffreg

                                        triangle2_6.Top = ctrl.Top
                                        ' Snap to the anchor's row, 30 px to its left.
                                        triangle2_6.Left = ctrl.Left - 30
                                        triangle2_6.Enabled = False

                                        trg2 = 1

                                        ' gauche is set only here in this handler and is not read
                                        ' within it.
                                        gauche = 1

                                    Else
                                        ' Wrong colour on the anchor's g side: back to
                                        ' triangle2_1's position and stop.
                                        triangle2_6.Top = triangle2_1.Top
                                        triangle2_6.Left = triangle2_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second side now lies to the left. A placed piece exactly 30 px further left touches
            ' this piece's g side with its d side, which needs colour 3 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Interface
                                    If triangle2_6.Left - 30 = ctrl2.Left And triangle2_6.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' Paired with chiffre1g in row 2.
                                            chiffre3d = chiffred

                                            trd2 = 1


                                        Else
                                            triangle2_6.Top = triangle2_1.Top
                                            triangle2_6.Left = triangle2_1.Left
                                            triangle2_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Third side is checked exactly as in group 1: a piece 53 px above, with its b side
            ' colour 2 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' Interface Backroud
                                    If triangle2_6.Top - 53 = ctrl3.Top And triangle2_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()


                                            ' Same shared field group 1 writes; group 1's form is
                                            ' never opened when this group runs.
                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            triangle2_6.Top = triangle2_1.Top
                                            triangle2_6.Left = triangle2_1.Left
                                            triangle2_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap test as group 1, run here even when group 2 found no anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_6.Top = ctrl4.Top And triangle2_6.Left = ctrl4.Left And ctrl4.Name <> "triangle2_6" Then
                                    triangle2_6.Enabled = True
                                    triangle2_6.Top = triangle2_1.Top
                                    triangle2_6.Left = triangle2_1.Left
                                    triangle2_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Group 2 form with mirrored pairs: chiffre2g with chiffre1d, chiffre3d with
            ' chiffre1g, and chiffre4b with chiffre1h.
            If trg2 = 1 Then

                Dim calculseul2 As calculseul = New calculseul()
                calculseul2.Show()

                ' Row 1 follows the same operation rules, with the anchor's g number first in the
                ' found order.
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

                ' Row 2 compares the left neighbour's d number with this piece's g number (8).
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


                ' Row 3 compares the upper neighbour's b number with this piece's h number (2).
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If

                ' Unused rows get "/" and disabled answer boxes, as in group 1.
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

                ' Multiplier prefixes are applied only to rows that were filled.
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

        ' Groupe3

        If trg1 = 0 And trg2 = 0 Then

            ' Group 3 runs only when neither side group found an anchor. This piece goes 53 px
            ' below the anchor, whose b side must have colour 2 or 4. The window is ±10 px around
            ' (anchor Left, anchor Top + 53); an anchor at Top 40 accepts Top 83 to 103.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle2_6.Top < socle1.Top - triangle1_1.Height Then
                                ' Name for the anchor's b side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Interface
                                If triangle2_6.Top - ctrl.Top - 53 <= 10 And triangle2_6.Top - ctrl.Top - 53 >= -10 And
                                triangle2_6.Left - ctrl.Left <= 10 And triangle2_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' Kept for row 1, where it is paired with chiffre1h, since
                                        ' this piece's h side faces the anchor.
                                        chiffre2b = chiffreb
                                        ' Snap exactly 53 px below the anchor in the same column.
                                        triangle2_6.Top = ctrl.Top + 53
                                        triangle2_6.Left = ctrl.Left
                                        triangle2_6.Enabled = False

                                        trg3 = 1

                                    Else
                                        triangle2_6.Top = triangle2_1.Top
                                        triangle2_6.Left = triangle2_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left neighbour at exactly 30 px: its d side (colour 3 or 4) meets this piece's g
            ' side and sets trd3 and chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Interface
                                    If triangle2_6.Left - 30 = ctrl2.Left And triangle2_6.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1


                                        Else
                                            triangle2_6.Top = triangle2_1.Top
                                            triangle2_6.Left = triangle2_1.Left
                                            triangle2_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right neighbour at exactly 30 px: its g side (colour 1 or 4) meets this piece's d
            ' side. In this group trh3 marks that side neighbour, not an upper one, because the h
            ' side already faces the anchor.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Interface
                                    If triangle2_6.Left + 30 = ctrl3.Left And triangle2_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' Paired with chiffre1d in row 3.
                                            chiffre4g = chiffreg

                                            trh3 = 1


                                        Else
                                            triangle2_6.Top = triangle2_1.Top
                                            triangle2_6.Left = triangle2_1.Left
                                            triangle2_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap test, run even when group 3 found no anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_6.Top = ctrl4.Top And triangle2_6.Left = ctrl4.Left And ctrl4.Name <> "triangle2_6" Then
                                    triangle2_6.Enabled = True
                                    triangle2_6.Top = triangle2_1.Top
                                    triangle2_6.Left = triangle2_1.Left
                                    triangle2_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Group 3 form: anchor's chiffre2b with chiffre1h, left neighbour's chiffre3d with
            ' chiffre1g, and right neighbour's chiffre4g with chiffre1d.
            If trg3 = 1 Then

                Dim calculseul3 As calculseul = New calculseul()
                calculseul3.Show()

                ' Row 1 follows the same operation rules as the other groups.
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If

                ' Row 2 is filled only when the left neighbour matched.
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


                ' Row 3 holds the right neighbour's g number against this piece's d number (5).
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If

                ' Unused rows show "/" with disabled answer boxes.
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

                ' Multiplier prefixes go on filled rows only.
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

        ' No anchor in any group: the piece returns to triangle2_1's position. Early exits above
        ' skip both this reset and the counter.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle2_6.Top = triangle2_1.Top
            triangle2_6.Left = triangle2_1.Left
        End If
        ' At most one trg flag can be 1, because each later group runs only when the earlier ones
        ' found nothing. compteurtriangle therefore rises by exactly one per successful placement
        ' and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
