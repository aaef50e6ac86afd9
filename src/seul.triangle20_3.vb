' Handles the release of the triangle20_3 piece on Panel1. It first tries to snap the piece beside
' a placed anchor piece: to the right of it, then to the left, then on top, each later case
' running only when the earlier match flags stayed 0. After a snap it looks for more placed
' neighbours and opens a calculseul window filled with number pairs and an operation sign. The
' side keys are handed to couleur_triangle() and chiffrage() through couleur1 and chiffre, and
' their answers are read back from couleur and from chiffred, chiffreg or chiffreh. A drop that is
' rejected sends the piece back to triangle20_2's Top and Left. A drop that is accepted leaves the
' piece disabled at the snapped point and adds one to compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle20_3. Apart from the right-button swap, each path
    ''' ends in one of two ways: the piece stays at a snapped position and a calculseul window is
    ''' shown, or the piece is put back at triangle20_2's Top and Left.
    ''' </summary>
    Private Sub triangle20_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle20_3.MouseUpEvent

        ' One window variable per attach case. At most one is created per call, because case 2
        ' runs only when case 1 found no anchor, and case 3 only when neither did.
        Dim inst2 As calculseul
        Dim inst1 As calculseul
        Dim inst3 As calculseul

        ' The right button swaps the visible piece for triangle20_4 where that control already
        ' stands. The handler leaves here, so the snap tests below do not run for triangle20_3.
        If e.button = 2 Then
            triangle20_3.Visible = 0
            triangle20_4.Visible = 1
            triangle20_4.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. A middle-button release skips this line but
        ' still goes through all the snap tests below.
        If e.button = 1 Then _mouseDown = 0


        ' All nine match flags start at 0 on every release, so results from an earlier drop cannot
        ' carry over. trg1 to trg3 record which attach case found an anchor; the trd and trh flags
        ' record the extra neighbours on the side and below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers on this piece's three sides. chiffre1g is paired with a piece on its left,
        ' chiffre1d with one on its right, and chiffre1b with one below. They are this piece's
        ' half of every pair sent to calculseul.
        chiffre1g = 7
        chiffre1d = 1
        chiffre1b = 7
        ' Case 1 searches for an anchor to the left of the dropped piece. Names triangle<a>_<b>
        ' are built with a from 1 to 61 and b in 2, 4, 6, and each name is matched by scanning all
        ' of Panel1's controls. Only even-suffixed pieces can serve as anchors or neighbours.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' With a = 12 and b = 4 this builds "triangle12_4".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must be disabled, meaning already placed. Its Top must also
                        ' lie above socle1.Top by more than one triangle1_1 height; lower pieces
                        ' are never used as anchors. The neighbour passes further down do not
                        ' apply this height rule.
                        If ctrl.Enabled = 0 And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            'séparation triangle avec 3 chiffres , 1 chiffres , 1chiffre, deux carrés (1 x5)
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' Mid from position 9 drops the leading "triangle", so triangle12_4
                            ' gives the key coul12_4d. couleur_triangle() is called with that key
                            ' in couleur1, and couleur is read afterwards. The call happens for
                            ' every placed candidate, before the distance test.
                            couleur_triangle()
                            ' Allows 10 pixels either way around the point 30 pixels to the right
                            ' of the anchor. Example: anchor at Left 200, Top 100, piece released
                            ' at Left 236, Top 95. The differences 236 - 230 = 6 and 95 - 100 = -5
                            ' are both in range.
                            If triangle20_3.Top - ctrl.Top <= 10 And triangle20_3.Top - ctrl.Top >= -10 And triangle20_3.Left - (ctrl.Left + 30) <= 10 And triangle20_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only couleur 1 or 4 lets the anchor accept a piece on this side.
                                ' Any other value rejects the drop immediately and no further
                                ' anchors are tried.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage() is called with the slot key in chiffre, and its
                                    ' answer is read from chiffred. That value becomes chiffre2d,
                                    ' the anchor's number facing this piece's chiffre1g.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snaps the piece to the exact point (Left 230, Top 100 in the
                                    ' example above) and disables it to mark it as placed. The
                                    ' neighbour passes below compare exact coordinates, so they
                                    ' depend on this snap.
                                    triangle20_3.Top = ctrl.Top
                                    triangle20_3.Left = ctrl.Left + 30
                                    triangle20_3.Enabled = 0
                                    trg1 = 1

                                Else
                                    ' Rejected: the piece returns to triangle20_2's Top and Left,
                                    ' and the handler ends without opening any window.
                                    triangle20_3.Top = triangle20_2.Top
                                    triangle20_3.Left = triangle20_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Right-hand neighbour pass, run only after a case 1 snap. A placed even-suffixed piece
        ' counts only if its Left is exactly 30 more and its Top is equal. There is no tolerance
        ' here, because both pieces sit on snapped coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = 0 Then
                                ' Uses the neighbour's "g" slot, the side that meets this piece's
                                ' chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle20_3.Left + 30 = ctrl2.Left And triangle20_3.Top = ctrl2.Top Then

                                    ' couleur 2 or 4 accepts the neighbour. Otherwise the snap is
                                    ' undone: the piece goes back to triangle20_2, is enabled
                                    ' again and the handler ends. So a piece that fits its anchor
                                    ' but clashes with a neighbour is not placed.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()
                                        ' chiffre3g becomes the first number of the second pair,
                                        ' and trd1 switches that row on in the window.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle20_3.Top = triangle20_2.Top
                                        triangle20_3.Left = triangle20_2.Left
                                        triangle20_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If


        ' Lower neighbour pass: an exact match 53 pixels down at the same Left, using the
        ' neighbour's "h" slot with couleur 3 or 4. Example: a piece snapped at Left 230, Top 100
        ' needs a neighbour at Left 230, Top 153.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = 0 Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle20_3.Top + 53 = ctrl3.Top And triangle20_3.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        chiffrage()
                                        ' chiffre4h is paired with chiffre1b in the third row.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle20_3.Top = triangle20_2.Top
                                        triangle20_3.Left = triangle20_2.Left
                                        triangle20_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check, run whether or not case 1 found an anchor. It scans odd suffixes 1, 3 and
        ' 5, and any placed piece at exactly the same Top and Left rejects the drop. triangle20_3
        ' is excluded by name because, once snapped, it is disabled itself and would otherwise
        ' match.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = 0 Then
                            If triangle20_3.Top = ctrl4.Top And triangle20_3.Left = ctrl4.Left And ctrl4.Name <> "triangle20_3" Then
                                ' Enabled again so the returned piece can be dragged once more.
                                triangle20_3.Enabled = 1
                                triangle20_3.Top = triangle20_2.Top
                                triangle20_3.Left = triangle20_2.Left
                                triangle20_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A case 1 snap opens a calculseul window and fills its first row from chiffre2d and
        ' chiffre1g. Timer2 is started and valide.Text is set to 1 at the same moment.
        If trg1 = 1 Then
            ' A new window is created for every accepted drop, and this handler keeps no reference
            ' to it after returning.
            inst1 = New calculseul()
            inst1.Show()
            Timer2.Enabled = 1
            valide.Text = 1

            ' operation picks the sign. With 1, the neighbour's number goes first and the sign is
            ' +. With 2 and 4, whichever number wins the > comparison goes first, giving - and :.
            ' With 3, the order is random and the sign is x. Example with operation 2, chiffre2d =
            ' 3 and chiffre1g = 7: chiffre1 shows 7 and chiffre2 shows 3.
            If operation = 1 Then
                inst1.chiffre1.Text = chiffre2d
                inst1.chiffre2.Text = chiffre1g
                inst1.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    inst1.chiffre1.Text = chiffre2d
                    inst1.chiffre2.Text = chiffre1g

                Else
                    inst1.chiffre1.Text = chiffre1g
                    inst1.chiffre2.Text = chiffre2d
                End If
                inst1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd() returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. A result of 1
                ' keeps the neighbour's number first and 2 swaps the pair. Randomize() reseeds
                ' from the system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    inst1.chiffre1.Text = chiffre2d
                    inst1.chiffre2.Text = chiffre1g
                Else
                    inst1.chiffre1.Text = chiffre1g
                    inst1.chiffre2.Text = chiffre2d
                End If
                inst1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    inst1.chiffre1.Text = chiffre2d
                    inst1.chiffre2.Text = chiffre1g

                Else
                    inst1.chiffre1.Text = chiffre1g
                    inst1.chiffre2.Text = chiffre2d
                End If
                inst1.signe1.Text = ":"


            End If

            ' Second row, only when a right-hand neighbour matched: its chiffre3g is paired with
            ' this piece's chiffre1d under the same operation rules.
            If trd1 = 1 Then


                If operation = 1 Then
                    inst1.chiffre3.Text = chiffre3g
                    inst1.chiffre4.Text = chiffre1d
                    inst1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        inst1.chiffre3.Text = chiffre3g
                        inst1.chiffre4.Text = chiffre1d

                    Else
                        inst1.chiffre3.Text = chiffre1d
                        inst1.chiffre4.Text = chiffre3g
                    End If

                    inst1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        inst1.chiffre3.Text = chiffre3g
                        inst1.chiffre4.Text = chiffre1d
                    Else
                        inst1.chiffre3.Text = chiffre1d
                        inst1.chiffre4.Text = chiffre3g
                    End If
                    inst1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        inst1.chiffre3.Text = chiffre3g
                        inst1.chiffre4.Text = chiffre1d
                    Else
                        inst1.chiffre3.Text = chiffre1d
                        inst1.chiffre4.Text = chiffre3g
                    End If

                    inst1.signe2.Text = ":"

                End If

            End If

            ' Third row, only when the lower neighbour matched: chiffre4h is paired with
            ' chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then
                    inst1.chiffre5.Text = chiffre4h
                    inst1.chiffre6.Text = chiffre1b
                    inst1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        inst1.chiffre5.Text = chiffre4h
                        inst1.chiffre6.Text = chiffre1b

                    Else
                        inst1.chiffre5.Text = chiffre1b
                        inst1.chiffre6.Text = chiffre4h
                    End If

                    inst1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        inst1.chiffre5.Text = chiffre4h
                        inst1.chiffre6.Text = chiffre1b
                    Else
                        inst1.chiffre5.Text = chiffre1b
                        inst1.chiffre6.Text = chiffre4h
                    End If
                    inst1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        inst1.chiffre5.Text = chiffre4h
                        inst1.chiffre6.Text = chiffre1b

                    Else
                        inst1.chiffre5.Text = chiffre1b
                        inst1.chiffre6.Text = chiffre4h
                    End If

                    inst1.signe3.Text = ":"

                End If

            End If

            ' Rows without a neighbour show "/" in every cell, and their result box is disabled.
            If trd1 = 0 Then
                inst1.chiffre3.Text = "/"
                inst1.chiffre4.Text = "/"
                inst1.resultat2.Text = "/"
                inst1.resultat2.Enabled = 0
            End If

            If trh1 = 0 Then
                inst1.chiffre5.Text = "/"
                inst1.chiffre6.Text = "/"
                inst1.resultat3.Text = "/"
                inst1.resultat3.Enabled = 0
            End If

            ' With neither extra row present, the total box is disabled as well, leaving only the
            ' first pair.
            If trd1 = 0 And trh1 = 0 Then
                inst1.total.Text = "/"
                inst1.total.Enabled = 0
            End If

            ' When chiffremultiple is 1, m1 and m2 always get nombrechiffre followed by " x".
            ' m3/m4 and m5/m6 get it only when their row is filled. Example: nombrechiffre = 2
            ' gives "2 x".
            If chiffremultiple = 1 Then

                inst1.m1.Text = nombrechiffre & " x"
                inst1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    inst1.m3.Text = nombrechiffre & " x"
                    inst1.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    inst1.m5.Text = nombrechiffre & " x"
                    inst1.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        ' Case 2, tried only when case 1 found no anchor. The piece attaches to the left of an
        ' anchor, at a Left 30 pixels smaller, and the anchor's "g" slot must have couleur 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                'séparation triangle avec 3 chiffres , 1 chiffres , 1chiffre, deux carrés (1 x5)
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: anchor at Left 200, Top 100, piece released at Left
                                ' 165, Top 104. The differences 165 - 170 = -5 and 4 are inside
                                ' the 10-pixel window, so the piece snaps to Left 170, Top 100.
                                If triangle20_3.Top - ctrl.Top <= 10 And triangle20_3.Top - ctrl.Top >= -10 And triangle20_3.Left - (ctrl.Left - 30) <= 10 And triangle20_3.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is the anchor's number facing this piece's
                                        ' chiffre1d. gauche is set to 1 only in this case and is
                                        ' not reset anywhere in this handler.
                                        chiffre2g = chiffreg
                                        triangle20_3.Top = ctrl.Top
                                        triangle20_3.Left = ctrl.Left - 30
                                        triangle20_3.Enabled = 0
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' Clashing colour: the piece goes back to triangle20_2
                                        ' without opening a window.
                                        triangle20_3.Top = triangle20_2.Top
                                        triangle20_3.Left = triangle20_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left-hand neighbour for case 2: exactly 30 pixels less at the same Top, checked on
            ' its "d" slot with couleur 1 or 4. A match fills chiffre3d and sets trd2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle20_3.Left - 30 = ctrl2.Left And triangle20_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1


                                        Else
                                            ' The snap is undone on a clashing neighbour, exactly
                                            ' as in case 1.
                                            triangle20_3.Top = triangle20_2.Top
                                            triangle20_3.Left = triangle20_2.Left
                                            triangle20_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' Lower neighbour for case 2 under the same rules as case 1 (Top + 53, "h" slot,
            ' couleur 3 or 4). It writes the same shared chiffre4h field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle20_3.Top + 53 = ctrl3.Top And triangle20_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1


                                        Else
                                            triangle20_3.Top = triangle20_2.Top
                                            triangle20_3.Left = triangle20_2.Left
                                            triangle20_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check as in case 1. It has to run again because case 2 may have moved
            ' the piece after the first check.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then
                                If triangle20_3.Top = ctrl4.Top And triangle20_3.Left = ctrl4.Left And ctrl4.Name <> "triangle20_3" Then
                                    triangle20_3.Enabled = 1
                                    triangle20_3.Top = triangle20_2.Top
                                    triangle20_3.Left = triangle20_2.Left
                                    triangle20_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window for case 2. The first row pairs chiffre2g with chiffre1d, the second row
            ' chiffre3d with chiffre1g, and the third chiffre4h with chiffre1b.
            If trg2 = 1 Then
                inst2 = New calculseul()
                inst2.Show()
                Timer2.Enabled = 1
                valide.Text = 1


                If operation = 1 Then
                    inst2.chiffre1.Text = chiffre2g
                    inst2.chiffre2.Text = chiffre1d
                    inst2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger-first order for subtraction. Example: chiffre2g = 5 and chiffre1d = 1
                    ' gives 5 - 1.
                    If chiffre2g > chiffre1d Then
                        inst2.chiffre1.Text = chiffre2g
                        inst2.chiffre2.Text = chiffre1d
                    Else
                        inst2.chiffre1.Text = chiffre1d
                        inst2.chiffre2.Text = chiffre2g
                    End If
                    inst2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        inst2.chiffre1.Text = chiffre2g
                        inst2.chiffre2.Text = chiffre1d
                    Else
                        inst2.chiffre1.Text = chiffre1d
                        inst2.chiffre2.Text = chiffre2g
                    End If
                    inst2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        inst2.chiffre1.Text = chiffre2g
                        inst2.chiffre2.Text = chiffre1d
                    Else
                        inst2.chiffre1.Text = chiffre1d
                        inst2.chiffre2.Text = chiffre2g

                    End If
                    inst2.signe1.Text = ":"

                End If

                ' The second row is filled only if the left-hand neighbour matched.
                If trd2 = 1 Then

                    If operation = 1 Then

                        inst2.chiffre3.Text = chiffre3d
                        inst2.chiffre4.Text = chiffre1g
                        inst2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            inst2.chiffre3.Text = chiffre3d
                            inst2.chiffre4.Text = chiffre1g

                        Else
                            inst2.chiffre3.Text = chiffre1g
                            inst2.chiffre4.Text = chiffre3d
                        End If

                        inst2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            inst2.chiffre3.Text = chiffre3d
                            inst2.chiffre4.Text = chiffre1g
                        Else
                            inst2.chiffre3.Text = chiffre1g
                            inst2.chiffre4.Text = chiffre3d
                        End If
                        inst2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            inst2.chiffre3.Text = chiffre3d
                            inst2.chiffre4.Text = chiffre1g

                        Else
                            inst2.chiffre3.Text = chiffre1g
                            inst2.chiffre4.Text = chiffre3d
                        End If

                        inst2.signe2.Text = ":"

                    End If

                End If

                If trh2 = 1 Then

                    If operation = 1 Then
                        inst2.chiffre5.Text = chiffre4h
                        inst2.chiffre6.Text = chiffre1b
                        inst2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            inst2.chiffre5.Text = chiffre4h
                            inst2.chiffre6.Text = chiffre1b

                        Else
                            inst2.chiffre5.Text = chiffre1b
                            inst2.chiffre6.Text = chiffre4h
                        End If

                        inst2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            inst2.chiffre5.Text = chiffre4h
                            inst2.chiffre6.Text = chiffre1b
                        Else
                            inst2.chiffre5.Text = chiffre1b
                            inst2.chiffre6.Text = chiffre4h
                        End If
                        inst2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            inst2.chiffre5.Text = chiffre4h
                            inst2.chiffre6.Text = chiffre1b

                        Else
                            inst2.chiffre5.Text = chiffre1b
                            inst2.chiffre6.Text = chiffre4h
                        End If

                        inst2.signe3.Text = ":"

                    End If

                End If

                ' Empty rows are blanked to "/" and their result boxes disabled, as for inst1.
                If trd2 = 0 Then
                    inst2.chiffre3.Text = "/"
                    inst2.chiffre4.Text = "/"
                    inst2.resultat2.Text = "/"
                    inst2.resultat2.Enabled = 0
                End If

                If trh2 = 0 Then
                    inst2.chiffre5.Text = "/"
                    inst2.chiffre6.Text = "/"
                    inst2.resultat3.Text = "/"
                    inst2.resultat3.Enabled = 0
                End If

                If trd2 = 0 And trh2 = 0 Then
                    inst2.total.Text = "/"
                    inst2.total.Enabled = 0
                End If

                ' nombrechiffre labels follow the same per-row rule as in case 1.
                If chiffremultiple = 1 Then

                    inst2.m1.Text = nombrechiffre & " x"
                    inst2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        inst2.m3.Text = nombrechiffre & " x"
                        inst2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        inst2.m5.Text = nombrechiffre & " x"
                        inst2.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If


        End If


        ' Case 3, only when neither side attach worked. The piece goes on top of an anchor, 53
        ' pixels higher at the same Left, using the anchor's "h" slot with couleur 3 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                'séparation triangle avec 3 chiffres , 1 chiffres , 1chiffre, deux carrés (1 x5)
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' A value of Top - anchor.Top + 53 near zero means the piece's Top
                                ' is within 10 of anchor.Top - 53. Example: anchor at Left 100,
                                ' Top 200, piece released at Left 104, Top 150. The values 150 -
                                ' 200 + 53 = 3 and 104 - 100 = 4 both pass, and the piece snaps to
                                ' Left 100, Top 147.
                                If triangle20_3.Top - ctrl.Top + 53 <= 10 And triangle20_3.Top - ctrl.Top + 53 >= -10 And triangle20_3.Left - ctrl.Left <= 10 And triangle20_3.Left - ctrl.Left >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h, the anchor's number under this piece, is
                                        ' paired with chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle20_3.Top = ctrl.Top - 53
                                        triangle20_3.Left = ctrl.Left
                                        triangle20_3.Enabled = 0
                                        trg3 = 1


                                    Else
                                        triangle20_3.Top = triangle20_2.Top
                                        triangle20_3.Left = triangle20_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left-hand neighbour for case 3, using the same test as in case 2. A match fills
            ' chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle20_3.Left - 30 = ctrl2.Left And triangle20_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1


                                        Else
                                            triangle20_3.Top = triangle20_2.Top
                                            triangle20_3.Left = triangle20_2.Left
                                            triangle20_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' Right-hand neighbour for case 3: Left + 30 at the same Top, "g" slot with couleur 2
            ' or 4. A match stores chiffreg in chiffre3g and sets trd3, the same flag used by the
            ' left-hand pass.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle20_3.Left + 30 = ctrl3.Left And triangle20_3.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1


                                        Else
                                            triangle20_3.Top = triangle20_2.Top
                                            triangle20_3.Left = triangle20_2.Left
                                            triangle20_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The overlap check is repeated for the position case 3 may have set.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then
                                If triangle20_3.Top = ctrl4.Top And triangle20_3.Left = ctrl4.Left And ctrl4.Name <> "triangle20_3" Then
                                    triangle20_3.Enabled = 1
                                    triangle20_3.Top = triangle20_2.Top
                                    triangle20_3.Left = triangle20_2.Left
                                    triangle20_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window for case 3. The first row pairs chiffre2h with chiffre1b, and the second row
            ' pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                inst3 = New calculseul()
                inst3.Show()
                Timer2.Enabled = 1
                valide.Text = 1


                If operation = 1 Then

                    inst3.chiffre1.Text = chiffre2h
                    inst3.chiffre2.Text = chiffre1b
                    inst3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        inst3.chiffre1.Text = chiffre2h
                        inst3.chiffre2.Text = chiffre1b
                    Else
                        inst3.chiffre1.Text = chiffre1b
                        inst3.chiffre2.Text = chiffre2h
                    End If
                    inst3.signe1.Text = "-"

                ElseIf operation = 3 Then

                    ' The order for x is random here too, as in the other cases.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        inst3.chiffre1.Text = chiffre2h
                        inst3.chiffre2.Text = chiffre1b
                    Else
                        inst3.chiffre1.Text = chiffre1b
                        inst3.chiffre2.Text = chiffre2h
                    End If
                    inst3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        inst3.chiffre1.Text = chiffre2h
                        inst3.chiffre2.Text = chiffre1b
                    Else
                        inst3.chiffre1.Text = chiffre1b
                        inst3.chiffre2.Text = chiffre2h

                    End If
                    inst3.signe1.Text = ":"

                End If

                If trd3 = 1 Then

                    If operation = 1 Then

                        inst3.chiffre3.Text = chiffre3d
                        inst3.chiffre4.Text = chiffre1g
                        inst3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            inst3.chiffre3.Text = chiffre3d
                            inst3.chiffre4.Text = chiffre1g

                        Else
                            inst3.chiffre3.Text = chiffre1g
                            inst3.chiffre4.Text = chiffre3d
                        End If

                        inst3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            inst3.chiffre3.Text = chiffre3d
                            inst3.chiffre4.Text = chiffre1g
                        Else
                            inst3.chiffre3.Text = chiffre1g
                            inst3.chiffre4.Text = chiffre3d
                        End If
                        inst3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            inst3.chiffre3.Text = chiffre3d
                            inst3.chiffre4.Text = chiffre1g

                        Else
                            inst3.chiffre3.Text = chiffre1g
                            inst3.chiffre4.Text = chiffre3d
                        End If

                        inst3.signe2.Text = ":"

                    End If

                End If

                ' The third row is filled only when trh3 is 1, and it reads the chiffre4h field
                ' shared with the other cases.
                If trh3 = 1 Then

                    If operation = 1 Then
                        inst3.chiffre5.Text = chiffre4h
                        inst3.chiffre6.Text = chiffre1b
                        inst3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            inst3.chiffre5.Text = chiffre4h
                            inst3.chiffre6.Text = chiffre1b

                        Else
                            inst3.chiffre5.Text = chiffre1b
                            inst3.chiffre6.Text = chiffre4h
                        End If

                        inst3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            inst3.chiffre5.Text = chiffre4h
                            inst3.chiffre6.Text = chiffre1b
                        Else
                            inst3.chiffre5.Text = chiffre1b
                            inst3.chiffre6.Text = chiffre4h
                        End If
                        inst3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            inst3.chiffre5.Text = chiffre4h
                            inst3.chiffre6.Text = chiffre1b

                        Else
                            inst3.chiffre5.Text = chiffre1b
                            inst3.chiffre6.Text = chiffre4h
                        End If

                        inst3.signe3.Text = ":"

                    End If

                End If

                ' Missing rows are blanked to "/" with their result boxes disabled, as for the
                ' other windows.
                If trd3 = 0 Then
                    inst3.chiffre3.Text = "/"
                    inst3.chiffre4.Text = "/"
                    inst3.resultat2.Text = "/"
                    inst3.resultat2.Enabled = 0
                End If

                If trh3 = 0 Then
                    inst3.chiffre5.Text = "/"
                    inst3.chiffre6.Text = "/"
                    inst3.resultat3.Text = "/"
                    inst3.resultat3.Enabled = 0
                End If

                If trd3 = 0 And trh3 = 0 Then
                    inst3.total.Text = "/"
                    inst3.total.Enabled = 0
                End If

                ' Operand labels get the nombrechiffre text under the same rules as inst1 and
                ' inst2.
                If chiffremultiple = 1 Then

                    inst3.m1.Text = nombrechiffre & " x"
                    inst3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        inst3.m3.Text = nombrechiffre & " x"
                        inst3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        inst3.m5.Text = nombrechiffre & " x"
                        inst3.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If


        End If

        ' Any accepted attach, in whichever case, adds one to compteurtriangle and shows the new
        ' count in compteur. Drops rejected by an Exit Sub never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No anchor was found in any case: the piece returns to triangle20_2's position, and its
        ' Enabled state is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle20_3.Top = triangle20_2.Top
            triangle20_3.Left = triangle20_2.Left

        End If


    End Sub
End Class
