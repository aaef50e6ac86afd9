' Handles the release of the dragged triangle tile on Panel1 and decides whether it snaps next to
' a tile already placed. The tile's own side values are fixed at 1, 6 and 8. The facing side of
' each touching tile is read through the shared couleur1/couleur_triangle and chiffre/chiffrage
' fields. Three placements are tried in turn: 30 px right of an anchor, 30 px left of it, then 53
' px above it. A colour mismatch or overlap sends the tile back to triangle4_2's position and ends
' the handler. A placement that holds opens a calculseul exercise, one row per touching side, and
' increments the placed-tile counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle4_1. Every release except button 2 goes
    ''' through the placement search below. The tile's current Top and Left are therefore the drop
    ''' point that all the snapping tests compare against.
    ''' </summary>
    Private Sub triangle4_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle4_1.MouseUpEvent
        ' Button 2 swaps this tile for triangle4_2 and brings it to the front. The placement checks
        ' below do not run after a right release.
        If e.button = 2 Then
            triangle4_1.Visible = False
            triangle4_2.Visible = True
            triangle4_2.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. A release with another button, other than 2, still runs
        ' the placement checks with the flag unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Each attempt has three flags, where suffix 1 means right of the anchor, 2 means left of
        ' it and 3 means above it. trg records that the anchor matched, trd that a side neighbour
        ' matched and trh that a tile below matched. They must start at 0 on every release because
        ' the later attempts, the form layout and the counter update all test them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are triangle4_1's own side values. chiffre1g (1) is paired with whatever touches
        ' its left side, chiffre1d (6) with its right side, and chiffre1b (8) with the tile below
        ' it or the anchor it is stacked on.
        chiffre1g = 1
        chiffre1d = 6
        chiffre1b = 8

        'debut du gauche
        For a = 1 To 61
            ' Only names with suffix 2, 4 or 6 are built here, so only those tiles can act as
            ' anchors or neighbours. For each name the whole of Panel1.Controls is scanned for a
            ' matching control, which makes 61 x 3 full scans per search loop.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must be disabled, which is the state this handler gives
                        ' triangle4_1 once it snaps. Its Top must also lie more than one tile
                        ' height above socle1's Top. The neighbour lookups further down do not
                        ' apply the socle1 condition.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives "coul12_4d". The trailing letter chooses which
                            ' stored side is looked up. Here it is d, the side later paired with
                            ' the dropped tile's left value chiffre1g.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' No argument is passed. couleur1 is assigned just before this call
                            ' and couleur is read right after it, so the assignment must stay
                            ' above the call.
                            couleur_triangle()
                            ' Snap window: the drop point must be within 10 px, on both axes, of
                            ' the spot 30 px right of the anchor. Example: an anchor at Left 100,
                            ' Top 50 and a drop at Left 135, Top 45 give 135 - 130 = 5 and 45 - 50
                            ' = -5. Both are in range, so the tile snaps to Left 130, Top 50.
                            If triangle4_1.Top - ctrl.Top <= 10 And triangle4_1.Top - ctrl.Top >= -10 And triangle4_1.Left - (ctrl.Left + 30) <= 10 And triangle4_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour is tested only once the position matches, so a disabled
                                ' tile far from the drop point never causes a rejection. Values 3
                                ' or 4 accept this side; any other value is a mismatch.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre gets the same name as couleur1. chiffrage takes no
                                    ' argument, and the value for this side is read from chiffred
                                    ' immediately afterwards.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap copies the anchor's exact Top and its Left + 30.
                                    ' The neighbour and overlap tests below use exact equality and
                                    ' depend on this grid alignment. The neighbour and overlap
                                    ' reset paths later in this attempt set Enabled back to True.
                                    triangle4_1.Top = ctrl.Top
                                    triangle4_1.Left = ctrl.Left + 30
                                    triangle4_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A mismatch puts the tile where triangle4_2 sits and leaves
                                    ' the handler at once. The other two placements are not tried
                                    ' and the counter is not changed.
                                    triangle4_1.Top = triangle4_2.Top
                                    triangle4_1.Left = triangle4_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' These lookups run only after a snap, which is why exact offsets can be used instead of a
        ' tolerance window.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Any disabled even-suffix tile qualifies here, with no socle1
                            ' condition.
                            If ctrl2.Enabled = False Then
                                ' This looks up letter g of the tile touching the snapped tile's
                                ' right side; that value is later paired with chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: with the tile snapped to Left 130, Top 50, a disabled
                                ' tile at exactly Left 160, Top 50 is taken; one at Left 161 is
                                ' ignored.
                                If triangle4_1.Left + 30 = ctrl2.Left And triangle4_1.Top = ctrl2.Top Then
                                    ' Colours 2 or 4 are accepted for this side.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatched side neighbour undoes the snap completely.
                                        ' Enabled must be restored here because the snap disabled
                                        ' the tile, unlike the anchor mismatch above, which
                                        ' happens before any snap.
                                        triangle4_1.Top = triangle4_2.Top
                                        triangle4_1.Left = triangle4_2.Left
                                        triangle4_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This looks for the tile directly underneath: same Left and a Top exactly 53 larger. It
        ' reads letter h and accepts colours 1 or 4; the value is later paired with chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' 53 px is the same vertical step that attempt 3 uses to stack a
                                ' tile above its anchor. Example: a tile at Top 50 matches one at
                                ' Top 103.
                                If triangle4_1.Top + 53 = ctrl3.Top And triangle4_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' This is the same full undo as for a mismatched side
                                        ' neighbour.
                                        triangle4_1.Top = triangle4_2.Top
                                        triangle4_1.Left = triangle4_2.Left
                                        triangle4_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The overlap check runs whether or not attempt 1 snapped. It scans odd-suffix names (1,
        ' 3, 5) for a disabled tile at exactly the same Top and Left. triangle4_1 has suffix 1 and
        ' is disabled after a snap, so its own name is excluded by the last condition. Because the
        ' check comes before the form is created, an overlap cancels the move before any exercise
        ' appears.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle4_1.Top = ctrl4.Top And triangle4_1.Left = ctrl4.Left And ctrl4.Name <> "triangle4_1" Then
                                triangle4_1.Enabled = True
                                triangle4_1.Top = triangle4_2.Top
                                triangle4_1.Left = triangle4_2.Left
                                triangle4_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The exercise is built only for an attempt-1 snap. Row 1 pairs the anchor's value
        ' chiffre2d with the tile's left value chiffre1g.
        If trg1 = 1 Then
            ' A new calculseul instance is created on every successful placement. It is shown
            ' before its controls are filled, and the reference is local, so this handler keeps
            ' nothing after it returns.
            Dim calcul As New calculseul()
            calcul.Show()
            ' operation picks the sign for every row: 1 gives +, 2 gives -, 3 gives x and 4 gives
            ' :. Any other value leaves the operands and sign as the form starts them.
            If operation = 1 Then
                ' Values go straight into Text, relying on implicit conversion to a string.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For - and : the larger operand goes first. Example: chiffre2d 7 against
                ' chiffre1g 1 shows 7 - 1, while chiffre2d 0 fails the test and shows 1 - 0. Equal
                ' values take the Else branch, which gives the same pair.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                    calcul.signe1.Text = "-"
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                    calcul.signe1.Text = "-"
                End If
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so 2 * Rnd() + 1
                ' lies in [1, 3) and Int gives 1 or 2 with equal odds. That decides which factor
                ' is written first; mul is shared and overwritten by each product row.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                    calcul.signe1.Text = "x"
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                    calcul.signe1.Text = "x"
                End If

            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                    calcul.signe1.Text = ":"
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                    calcul.signe1.Text = ":"
                End If

            End If
            ' Row 2 is filled only if the right-hand neighbour matched. chiffre3g is paired with
            ' chiffre1d (6) under the same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre3g 9 shows 9 - 6, while chiffre3g 2 shows 6 - 2.
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                        calcul.signe2.Text = "-"
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                        calcul.signe2.Text = "-"
                    End If

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                        calcul.signe2.Text = "x"
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                        calcul.signe2.Text = "x"
                    End If
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                        calcul.signe2.Text = ":"
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                        calcul.signe2.Text = ":"
                    End If
                End If
            End If
            ' Row 3 pairs the value under the tile, chiffre4h, with chiffre1b (8), larger first
            ' for - and :. Example: chiffre4h 3 gives 8 - 3.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "-"
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                        calcul.signe3.Text = "-"
                    End If
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "x"
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                        calcul.signe3.Text = "x"
                    End If
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = ":"
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                        calcul.signe3.Text = ":"
                    End If
                End If

            End If
            ' A row with no matching neighbour shows "/" in both operands and in its result box,
            ' and that box is disabled.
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
            ' The total box is disabled only when row 1 stands alone. With one or both extra rows
            ' present, it stays usable.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's operand labels get nombrechiffre
            ' followed by " x". Rows shown as "/" keep their labels.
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

        ' Attempt 2 runs only when attempt 1 did not snap. It repeats the search with the tile
        ' placed 30 px left of the anchor, so the anchor's g value (colours 2 or 4) is paired with
        ' the tile's right value chiffre1d.
        If trg1 = 0 Then
            'même alvatra mais opération à droite
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 100, Top 50 and a drop at Left 75,
                                ' Top 58 give 75 - 70 = 5 and 58 - 50 = 8. The tile snaps to Left
                                ' 70, Top 50.
                                If triangle4_1.Top - ctrl.Top <= 10 And triangle4_1.Top - ctrl.Top >= -10 And triangle4_1.Left - (ctrl.Left - 30) <= 10 And triangle4_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle4_1.Top = ctrl.Top
                                        triangle4_1.Left = ctrl.Left - 30
                                        triangle4_1.Enabled = False
                                        trg2 = 1
                                        ' In this handler gauche is set only here and is never
                                        ' read.
                                        gauche = 1
                                    Else
                                        ' A mismatch ends the handler here, so attempt 3 is not
                                        ' tried.
                                        triangle4_1.Top = triangle4_2.Top
                                        triangle4_1.Left = triangle4_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The side neighbour is now the tile exactly 30 px to the left at the same Top. It
            ' reads letter d and accepts colours 3 or 4; the value goes to chiffre3d and is later
            ' paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle4_1.Left - 30 = ctrl2.Left And triangle4_1.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle4_1.Top = triangle4_2.Top
                                            triangle4_1.Left = triangle4_2.Left
                                            triangle4_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The tile below is looked up exactly as in attempt 1, writing chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle4_1.Top + 53 = ctrl3.Top And triangle4_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle4_1.Top = triangle4_2.Top
                                            triangle4_1.Left = triangle4_2.Left
                                            triangle4_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap check as in attempt 1, and it also runs when attempt 2
            ' found no anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle4_1.Top = ctrl4.Top And triangle4_1.Left = ctrl4.Left And ctrl4.Name <> "triangle4_1" Then
                                    triangle4_1.Enabled = True
                                    triangle4_1.Top = triangle4_2.Top
                                    triangle4_1.Left = triangle4_2.Left
                                    triangle4_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form is laid out as in attempt 1 with the sides swapped. Row 1 is chiffre2g
            ' against chiffre1d, row 2 is chiffre3d against chiffre1g, and row 3 is chiffre4h
            ' against chiffre1b.
            If trg2 = 1 Then
                Dim calcul As New calculseul()
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g 9 against chiffre1d 6 shows 9 - 6, while chiffre2g 3
                    ' shows 6 - 3.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                        calcul.signe1.Text = "-"
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                        calcul.signe1.Text = "-"
                    End If
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                        calcul.signe1.Text = "x"
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                        calcul.signe1.Text = "x"
                    End If
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                        calcul.signe1.Text = ":"
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                        calcul.signe1.Text = ":"
                    End If

                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' Example: chiffre3d 4 against chiffre1g 1 shows 4 - 1, while chiffre3d 0
                        ' shows 1 - 0.
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                            calcul.signe2.Text = "-"
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                            calcul.signe2.Text = "-"
                        End If
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                            calcul.signe2.Text = "x"
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                            calcul.signe2.Text = "x"
                        End If
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                            calcul.signe2.Text = ":"
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                            calcul.signe2.Text = ":"
                        End If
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
                            calcul.signe3.Text = "-"
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                            calcul.signe3.Text = "-"
                        End If
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                            calcul.signe3.Text = "x"
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                            calcul.signe3.Text = "x"
                        End If
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                            calcul.signe3.Text = ":"
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                            calcul.signe3.Text = ":"
                        End If
                    End If
                End If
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

        ' Attempt 3 runs only when neither side placement snapped. The tile is stacked 53 px above
        ' the anchor, and the anchor's h value (colours 1 or 4) is paired with chiffre1b.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Each expression measures the distance from the drop point to the
                                ' spot 53 px above the anchor. Example: an anchor at Left 100, Top
                                ' 120 and a drop at Left 104, Top 60 give 60 - 120 + 53 = -7 and
                                ' 4. The tile snaps to Top 67, Left 100.
                                If triangle4_1.Top - ctrl.Top + 53 <= 10 And triangle4_1.Top - ctrl.Top + 53 >= -10 And triangle4_1.Left - ctrl.Left <= 10 And triangle4_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle4_1.Top = ctrl.Top - 53
                                        triangle4_1.Left = ctrl.Left
                                        triangle4_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' The tile has not snapped yet, so Enabled is left
                                        ' unchanged.
                                        triangle4_1.Top = triangle4_2.Top
                                        triangle4_1.Left = triangle4_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This checks the stacked tile's left neighbour: exactly 30 px to the left at the same
            ' Top. It reads letter d, accepts colours 3 or 4 and stores the value in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle4_1.Left - 30 = ctrl2.Left And triangle4_1.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle4_1.Top = triangle4_2.Top
                                            triangle4_1.Left = triangle4_2.Left
                                            triangle4_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This checks the right neighbour: exactly 30 px to the right at the same Top. It
            ' reads letter g and accepts colours 2 or 4, storing the value in chiffre3g. A
            ' mismatch undoes the stacking like the other side does.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle4_1.Left + 30 = ctrl3.Left And triangle4_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle4_1.Top = triangle4_2.Top
                                            triangle4_1.Left = triangle4_2.Left
                                            triangle4_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap check, reached only after attempts 1 and 2 both failed to
            ' snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle4_1.Top = ctrl4.Top And triangle4_1.Left = ctrl4.Left And ctrl4.Name <> "triangle4_1" Then
                                    triangle4_1.Enabled = True
                                    triangle4_1.Top = triangle4_2.Top
                                    triangle4_1.Left = triangle4_2.Left
                                    triangle4_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the anchor's value chiffre2h with chiffre1b (8), larger first for - and
            ' :. Example: chiffre2h 5 gives 8 - 5.
            If trg3 = 1 Then
                Dim calcul As New calculseul()
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                        calcul.signe1.Text = "-"
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                        calcul.signe1.Text = "-"
                    End If
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                        calcul.signe1.Text = "x"
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                        calcul.signe1.Text = "x"
                    End If
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                        calcul.signe1.Text = ":"
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                        calcul.signe1.Text = ":"
                    End If
                End If
                ' Row 2 pairs chiffre3d with the tile's left value chiffre1g, under the same
                ' ordering rules.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                            calcul.signe2.Text = "-"
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                            calcul.signe2.Text = "-"
                        End If
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                            calcul.signe2.Text = "x"
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                            calcul.signe2.Text = "x"
                        End If
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                            calcul.signe2.Text = ":"
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                            calcul.signe2.Text = ":"
                        End If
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
                            calcul.signe3.Text = "-"
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                            calcul.signe3.Text = "-"
                        End If
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                            calcul.signe3.Text = "x"
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                            calcul.signe3.Text = "x"
                        End If
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                            calcul.signe3.Text = ":"
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                            calcul.signe3.Text = ":"
                        End If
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
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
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
        ' No attempt snapped, so the tile goes back to triangle4_2's position. Enabled is not
        ' touched, because in this handler only a snap sets it to False.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle4_1.Top = triangle4_2.Top
            triangle4_1.Left = triangle4_2.Left
        End If

        ' A snap that was not undone increments compteurtriangle and shows it in compteur. Every
        ' undo path above exits before this line, so a cancelled move never counts.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle


        End If

    End Sub

End Class
