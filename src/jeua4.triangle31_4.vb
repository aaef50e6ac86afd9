' Places a dragged triangle piece, triangle31_4, onto a board of placed pieces and, when it lands,
' opens a calculseul sheet filled with the number pairs that meet along its touching sides. On
' release the handler tries up to three snap positions in turn. For each one it checks the colour
' code of every touching side, then checks that no other placed piece already holds the spot. A
' placed piece is any disabled control in Panel1 whose name follows the "triangleN_M" pattern. The
' side numbers, match flags and the operation value are held in shared fields, which the
' sheet-filling code reads after the scans. Each successful placement raises the piece counter by
' one.
Imports System.Math

Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Handles the release of triangle31_4. The right button swaps it for triangle31_5. Every other
    ''' release then tries three snap positions against placed pieces, in a fixed order: to the
    ''' right of one, to the left of one, then below one. A later attempt runs only if the earlier
    ''' ones found no anchor in range. A colour mismatch or an overlap sends the piece back to
    ''' triangle31_1's position and leaves before any sheet opens or the counter moves.
    ''' </summary>
    Private Sub triangle31_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle31_4.MouseUpEvent
        ' The right button hides this piece and shows triangle31_5 in front. The snap tests below do
        ' not run.
        If e.button = 2 Then
            triangle31_4.Visible = False

            triangle31_5.Visible = True
            triangle31_5.BringToFront()
            Exit Sub

        End If
        ' Only the left button clears _mouseDown. A release with any button other than the right
        ' one still runs the snap tests below, with _mouseDown left as it was.
        If e.button = 1 Then

            _mouseDown = False

        End If
        ' The flags record, for each attempt (1 right of an anchor, 2 left of one, 3 below one),
        ' whether the anchor matched (trg) and whether the pieces for the sheet's second and third
        ' lines matched (trd, trh). Setting them to 0 first means a match from an earlier release
        ' cannot open a sheet or raise the counter on this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own side numbers and are the same on every release. chiffre1g is
        ' paired with whatever touches its left edge, chiffre1d with whatever touches its right
        ' edge, and chiffre1h with the bottom side of a piece above it.
        chiffre1g = 2
        chiffre1d = 2
        chiffre1h = 8


        ' Attempt 1 scans every candidate name from triangle1_1 to triangle61_5 whose second
        ' number is odd (1, 3 or 5), which makes 183 names. For each name it walks Panel1.Controls
        ' looking for a control with that name. A name that no control carries is simply passed
        ' over.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled control counts as a placed piece. The piece is only tested
                        ' when its Top is strictly less than socle1.Top minus the height of
                        ' triangle1_1, so a drop too close to the base never snaps in this
                        ' attempt.
                        If ctrl.Enabled = False And triangle31_4.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid(triangle, 9, 12) drops the eight letters of "triangle" and keeps
                            ' the number part. For "triangle12_3", couleur1 becomes "coul12_3d".
                            ' The trailing letter names the side (d, g or b). couleur is read
                            ' after couleur_triangle runs, so this key must be set before the
                            ' call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop must lie within 10, inclusive, of the slot one step right
                            ' of the anchor (anchor Left + 30, same Top). Example: with the anchor
                            ' at Left 100, Top 200, a drop at Left 137, Top 195 gives 7 and −5, so
                            ' the piece snaps to Left 130, Top 200. A drop at Left 141 gives 11
                            ' and is ignored.
                            If triangle31_4.Top - ctrl.Top <= 10 And triangle31_4.Top - ctrl.Top >= -10 And triangle31_4.Left - (ctrl.Left + 30) <= 10 And triangle31_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' An anchor's right side is accepted with colour code 3 or 4. Code
                                ' 4 is also accepted by the left-side (2) and bottom-side (1)
                                ' checks further down. Any other code sends the piece back to
                                ' triangle31_1's position and ends the handler before the overlap
                                ' scan runs.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre is set to the same side key before chiffrage runs,
                                    ' and chiffred is read right after the call. The anchor's
                                    ' right-side number is then kept in chiffre2d for the sheet's
                                    ' first line.
                                    chiffre = ("coul" & Mid(triangle, 9, 12) & "d")
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved onto the exact slot and disabled. From
                                    ' then on every later scan counts it as a placed piece, the
                                    ' overlap scan included. The loops do not stop at this match;
                                    ' they carry on through the remaining names.
                                    triangle31_4.Top = ctrl.Top
                                    triangle31_4.Left = ctrl.Left + 30
                                    triangle31_4.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle31_4.Top = triangle31_1.Top
                                    triangle31_4.Left = triangle31_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Right-hand neighbour check: once the piece sits on an exact slot, a placed piece exactly
        ' 30 to its right on the same Top must show colour 2 or 4 on its left side. Example: a
        ' piece snapped at Left 130 looks for a neighbour at Left 160. Only exact equality counts
        ' here; there is no ±10 window.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle31_4.Left + 30 = ctrl2.Left And triangle31_4.Top = ctrl2.Top Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle2, 9, 12) & "g")
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatched neighbour undoes the snap. The piece
                                        ' returns to triangle31_1's position and is enabled again,
                                        ' so later scans no longer count it as placed.
                                        triangle31_4.Top = triangle31_1.Top
                                        triangle31_4.Left = triangle31_1.Left
                                        triangle31_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Upper neighbour check: a placed piece exactly 53 above (Top − 53, same Left) must show
        ' colour 1 or 4 on its bottom side. Example: a piece at Top 200 looks for one at Top 147.
        ' Its number goes to chiffre4b for the sheet's third line.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle31_4.Top - 53 = ctrl3.Top And triangle31_4.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle3, 9, 12) & "b")
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle31_4.Top = triangle31_1.Top
                                        triangle31_4.Left = triangle31_1.Left

                                        triangle31_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The overlap scan covers names whose second number is even (2, 4 or 6). Any disabled one
        ' at exactly this piece's Top and Left sends the piece back and ends the handler, so no
        ' sheet opens and the counter stays the same. The scan runs whether or not attempt 1
        ' matched, and it does not look at pieces whose second number is odd.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then


                            ' The name test leaves out this piece itself. It has an even second
                            ' number and, once snapped, is disabled at its own position, so
                            ' without the test every snap would clash with itself.
                            If triangle31_4.Top = ctrl4.Top And triangle31_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle31_4" Then
                                triangle31_4.Enabled = True
                                triangle31_4.Top = triangle31_1.Top
                                triangle31_4.Left = triangle31_1.Left
                                triangle31_4.Enabled = True

                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A matched anchor opens a new calculseul sheet. The sheet is shown first, and its fields
        ' are then filled while it is open.
        If trg1 = 1 Then


            Dim calcul As New calculseul
            calcul.Show()


            ' operation picks the sign for all three lines: 1 is '+', 2 is '-', 3 is 'x' and 4 is
            ' ':'. Any other value leaves the number fields and signs of the filled lines
            ' untouched. For '+' the anchor's number always comes first.
            If operation = 1 Then

                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For '-' the value that compares greater goes first. Example: chiffre2d 5 and
                ' chiffre1g 2 give "5" then "2", while chiffre2d 1 gives "2" then "1". Equal
                ' values take the Else branch and put this piece's number first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For 'x' the order is random. Rnd returns a value in [0, 1), so 2 * Rnd() + 1
                ' lies in [1, 3), and Int gives 1 or 2 with equal chance. Example: Rnd 0.7 gives
                ' 2.4, Int gives 2, and this piece's number comes first. Randomize with no
                ' argument reseeds from the system timer before each draw.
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

                ' ':' uses the same greater-first ordering as '-'.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else

                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If
                calcul.signe1.Text = ":"
            End If
            ' Second line: only when the right-hand neighbour matched, its left-side number
            ' chiffre3g is paired with this piece's right-side chiffre1d. The sign and ordering
            ' rules are the same as on the first line.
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


            ' Third line: only when the upper neighbour matched, its bottom-side number chiffre4b
            ' is paired with this piece's chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = ":"
                End If

            End If
            ' A line with no matched neighbour shows "/" in both number fields and in its result
            ' field, and that result field is disabled.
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
            ' The total is blanked only when both extra lines are missing. A sheet with one extra
            ' line keeps its total open.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each filled line's m labels show nombrechiffre followed
            ' by " x". m1 and m2 are always set because the first line always exists, while m3 to
            ' m6 follow the neighbour flags.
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
        ' Attempt 2 runs only when attempt 1 matched no anchor, and tries the slot one step left
        ' of a placed piece. The window centres on anchor Left − 30 at the same Top, ±10. Example:
        ' an anchor at Left 100 gives a slot at Left 70. A drop at 62 gives −8 and snaps, while a
        ' drop at 59 gives −11 and is ignored.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle31_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle31_4.Top - ctrl.Top <= 10 And triangle31_4.Top - ctrl.Top >= -10 And triangle31_4.Left - (ctrl.Left - 30) <= 10 And triangle31_4.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The anchor's left side must show colour 2 or 4, and its
                                    ' number goes to chiffre2g. gauche is set to 1 only on this
                                    ' path, and this handler never sets it back.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "g")
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle31_4.Top = ctrl.Top
                                        triangle31_4.Left = ctrl.Left - 30
                                        triangle31_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle31_4.Top = triangle31_1.Top
                                        triangle31_4.Left = triangle31_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-hand neighbour check: a placed piece exactly 30 to the left on the same Top
            ' must show colour 3 or 4 on its right side. Its number is kept in chiffre3d for the
            ' second line.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle31_4.Left - 30 = ctrl2.Left And triangle31_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle31_4.Top = triangle31_1.Top
                                            triangle31_4.Left = triangle31_1.Left

                                            triangle31_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Upper neighbour check with the same rule as in attempt 1: exactly 53 above, same
            ' Left, bottom colour 1 or 4, number into chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle31_4.Top - 53 = ctrl3.Top And triangle31_4.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle3, 9, 12) & "b")
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle31_4.Top = triangle31_1.Top
                                            triangle31_4.Left = triangle31_1.Left

                                            triangle31_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap scan repeats for attempt 2's position, with the same self-exclusion. If
            ' attempt 2 did not match, the piece is still where it was dropped, and only an exact
            ' coordinate clash sends it back.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then


                                If triangle31_4.Top = ctrl4.Top And triangle31_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle31_4" Then
                                    triangle31_4.Enabled = True
                                    triangle31_4.Top = triangle31_1.Top
                                    triangle31_4.Left = triangle31_1.Left
                                    triangle31_4.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The sheet for attempt 2 pairs the anchor's left-side number chiffre2g with this
            ' piece's right-side chiffre1d on the first line. The sign and ordering rules match
            ' attempt 1.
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

                ' The second line pairs the left neighbour's right-side number chiffre3d with this
                ' piece's left-side chiffre1g.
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


                ' The third line again pairs the upper neighbour's chiffre4b with chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = ":"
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
        ' Attempt 3 runs only when neither side attempt matched, and tries the slot directly below
        ' an anchor. Subtracting 53 from the vertical gap means the piece's Top must be within 10
        ' of anchor Top + 53, and its Left within 10 of the anchor's Left. Example: with the
        ' anchor at Top 100, Left 40, a drop at Top 160, Left 35 gives 7 and −5, so the piece
        ' snaps to Top 153, Left 40.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle31_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle31_4.Top - ctrl.Top - 53 <= 10 And triangle31_4.Top - ctrl.Top - 53 >= -10 And triangle31_4.Left - (ctrl.Left) <= 10 And triangle31_4.Left - (ctrl.Left) >= -10 Then

                                    ' The anchor's bottom side must show colour 1 or 4. Its number
                                    ' goes to chiffre2b and is paired with this piece's chiffre1h.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "b")
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle31_4.Top = ctrl.Top + 53
                                        triangle31_4.Left = ctrl.Left
                                        triangle31_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle31_4.Top = triangle31_1.Top
                                        triangle31_4.Left = triangle31_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The lowered piece's side neighbours are checked next. First, a placed piece exactly
            ' 30 to the left must show colour 3 or 4 on its right side (trd3, chiffre3d). No upper
            ' check follows, because the anchor itself is the piece above.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle31_4.Left - 30 = ctrl2.Left And triangle31_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle31_4.Top = triangle31_1.Top
                                            triangle31_4.Left = triangle31_1.Left

                                            triangle31_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Then a placed piece exactly 30 to the right must show colour 2 or 4 on its left
            ' side. Its number goes to chiffre4g and fills the third line in place of an upper
            ' neighbour's.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle31_4.Left + 30 = ctrl3.Left And triangle31_4.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle3, 9, 12) & "g")
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle31_4.Top = triangle31_1.Top
                                            triangle31_4.Left = triangle31_1.Left

                                            triangle31_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' The overlap scan runs for attempt 3's position, with the same self-exclusion as
            ' before.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then


                                If triangle31_4.Top = ctrl4.Top And triangle31_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle31_4" Then
                                    triangle31_4.Enabled = True
                                    triangle31_4.Top = triangle31_1.Top
                                    triangle31_4.Left = triangle31_1.Left
                                    triangle31_4.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The sheet for attempt 3 pairs the anchor's bottom number chiffre2b with chiffre1h on
            ' the first line. The left neighbour's chiffre3d pairs with chiffre1g, and the right
            ' neighbour's chiffre4g pairs with chiffre1d.
            If trg3 = 1 Then


                Dim calcul As New calculseul
                calcul.Show()


                If operation = 1 Then

                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else

                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h

                    Else

                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b

                    End If
                    calcul.signe1.Text = ":"
                End If
                ' The second line pairs the left neighbour's right side with this piece's left
                ' side.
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
                ' The third line pairs the right neighbour's left side with this piece's right
                ' side.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' Missing lines are blanked and their result fields disabled, as in the other
                ' attempts.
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
        ' When none of the three attempts matched, the piece returns to triangle31_1's position.
        ' It was never disabled on this path, so it stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle31_4.Top = triangle31_1.Top
            triangle31_4.Left = triangle31_1.Left

        End If
        ' At most one trg flag can be 1, because attempt 2 needs trg1 = 0 and attempt 3 needs both
        ' trg1 and trg2 to be 0. The counter therefore rises by exactly one per placement, and
        ' compteur shows the new value. Any path that left through Exit Sub never reaches here.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
