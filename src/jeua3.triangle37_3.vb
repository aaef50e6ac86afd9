' Handles the mouse-up that ends a drag of the triangle37_3 tile on Panel1: it tries to snap the
' tile next to an already placed, disabled tile, checks that the touching colours are accepted and
' that the spot is free, then opens a calculseul form with one arithmetic row per contact found.
' Three placement modes are tried in order: to the right of, to the left of, or above an
' even-suffixed tile, each only while no earlier mode has snapped. The modes share the form-level
' flags trg/trd/trh and the fields couleur1/couleur and chiffre/chiffreg/chiffred/chiffreh that
' surround the calls to couleur_triangle and chiffrage. Any rejected check sends the tile back to
' triangle37_2's position and leaves the handler. A drop that is not rejected and does snap
' increments compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle37_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle37_3.MouseUpEvent
        ' A right click hides this tile and shows triangle37_4 in front of it. The placement checks
        ' below do not run for triangle37_3.
        If e.button = 2 Then
            triangle37_3.Visible = False
            triangle37_4.Visible = True
            triangle37_4.BringToFront()
            Exit Sub

        End If


        ' Only a left-button release clears _mouseDown. Buttons other than the right one, which
        ' exits above, still fall through to the placement checks below.
        If e.button = 1 Then
            _mouseDown = False

        End If

        ' Reset the flags of all three modes on every release, because the later blocks branch on
        ' them being 0. trgN marks a snap in mode N, and trdN and trhN mark the side and bottom
        ' contacts found for that mode.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed values for this tile's own g, d and b sides. Each arithmetic row pairs one of them
        ' with a number read from a neighbour: chiffre1g with a d value, chiffre1d with a g value,
        ' and chiffre1b with an h value.
        chiffre1g = 1
        chiffre1d = 7
        chiffre1b = 4

        ' Mode 1 walks the even-suffixed names triangle1_2 to triangle61_6 (suffix 2, 4 or 6, so
        ' 183 names). For each name it scans all of Panel1.Controls and tests whether triangle37_3
        ' was dropped near the spot 30 px to the right of that tile.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed (disabled) tiles count. The Top limit keeps tiles lower than
                        ' socle1.Top minus one tile height out of this first snap scan, while the
                        ' later exact-contact scans have no such limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character "triangle" prefix, so
                            ' triangle12_4 gives couleur1 = "coul12_4d". The test below reads
                            ' couleur after couleur_triangle returns.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The window is ±10 px on both axes around (ctrl.Top, ctrl.Left + 30).
                            ' Example: with ctrl at Left 100, Top 200, a drop at Left 137, Top 195
                            ' gives 137 − 130 = 7 and 195 − 200 = −5, both inside, so the tile
                            ' snaps to Left 130, Top 200. A drop at Left 141 gives 11 and misses.
                            If triangle37_3.Top() - ctrl.Top <= 10 And triangle37_3.Top() - ctrl.Top >= -10 And triangle37_3.Left() - (ctrl.Left + 30) <= 10 And triangle37_3.Left() - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 2 or 4 is accepted. Any other value on a tile
                                ' inside the window rejects the drop at once, even if a later tile
                                ' could have matched.
                                If couleur = 2 Or couleur = 4 Then

                                    ' chiffre gets the same coul name, and chiffred is read after
                                    ' chiffrage returns as the neighbour's number for row one.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snap to the exact offset and disable the tile, because the
                                    ' contact scans that follow compare positions with = and only
                                    ' line up after this snap. The loop keeps running, so a later
                                    ' tile inside the window can also match and move the tile
                                    ' again.
                                    triangle37_3.Top = ctrl.Top
                                    triangle37_3.Left = ctrl.Left + 30
                                    triangle37_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On rejection, move the tile back to triangle37_2's spot and
                                    ' leave, so no form opens and the counter is not changed.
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

        ' This is the second contact for mode 1: a disabled even tile exactly 30 px to the right
        ' at the same Top. Its g colour must be 1 or 4, and its number becomes chiffre3g for row
        ' two.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact equality is used here, with no tolerance, because
                                ' triangle37_3 has just been snapped to whole offsets.
                                If triangle37_3.Left() + 30 = ctrl2.Left And triangle37_3.Top() = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Enabled is set back to True because the snap above set
                                        ' it to False. The scans only select disabled tiles, so a
                                        ' returned tile left disabled would be treated as placed.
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

        ' This is the third contact for mode 1: a disabled even tile whose Top is exactly 53 px
        ' lower at the same Left, for example Top 253 under a tile snapped at Top 200. Its h
        ' colour must be 3 or 4, and its number becomes chiffre4h for row three.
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

        ' The occupancy check looks at odd-suffixed tiles (suffix 1, 3 or 5), which the even scans
        ' never see. A disabled one at exactly the same Top and Left means the spot is taken, and
        ' the drop is undone before any form opens. This scan runs even when mode 1 did not snap.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' triangle37_3 has suffix 3 and is disabled after a snap, so without
                            ' excluding its own name it would always match itself and every snap
                            ' would be undone.
                            If triangle37_3.Top() = ctrl4.Top And triangle37_3.Left() = ctrl4.Left And Not ctrl4.Name = "triangle37_3" Then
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


        ' Mode 1 placed the tile, so build the calculation form. Show does not block, which means
        ' the fields are filled after the form is on screen, and this handler ends without waiting
        ' for an answer.
        If trg1 = 1 Then


            Dim calculer As New calculseul()
            Dim resultat As Integer

            calculer.Show()

            ' operation picks the sign: 1 addition, 2 subtraction, 3 multiplication, 4 division
            ' (shown as ':'). For addition, the neighbour's value chiffre2d is always shown first.
            If operation = 1 Then
                calculer.chiffre1.Text = chiffre2d
                calculer.chiffre2.Text = chiffre1g
                calculer.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction and division show first the value that compares greater. With
                ' chiffre2d = 3 and chiffre1g = 1, the row reads 3 - 1; a tie takes the Else
                ' branch, which shows the same two values.
                If chiffre2d > chiffre1g Then
                    calculer.chiffre1.Text = chiffre2d
                    calculer.chiffre2.Text = chiffre1g
                Else
                    calculer.chiffre1.Text = chiffre1g
                    calculer.chiffre2.Text = chiffre2d
                End If
                calculer.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2 with equal chance. A 1 keeps the neighbour's value first and a 2 swaps the
                ' order. Randomize reseeds from the system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calculer.chiffre1.Text = chiffre2d
                    calculer.chiffre2.Text = chiffre1g
                Else
                    calculer.chiffre1.Text = chiffre1g
                    calculer.chiffre2.Text = chiffre2d
                End If

                calculer.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculer.chiffre1.Text = chiffre2d
                    calculer.chiffre2.Text = chiffre1g
                Else
                    calculer.chiffre1.Text = chiffre1g
                    calculer.chiffre2.Text = chiffre2d
                End If

                calculer.signe1.Text = ":"

            End If
            ' Row two applies the same four cases to chiffre3g from the right-hand neighbour and
            ' this tile's chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculer.chiffre3.Text = chiffre3g
                    calculer.chiffre4.Text = chiffre1d
                    calculer.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculer.chiffre3.Text = chiffre3g
                        calculer.chiffre4.Text = chiffre1d
                    Else
                        calculer.chiffre3.Text = chiffre1d
                        calculer.chiffre4.Text = chiffre3g
                    End If
                    calculer.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculer.chiffre3.Text = chiffre3g
                        calculer.chiffre4.Text = chiffre1d
                    Else
                        calculer.chiffre3.Text = chiffre1d
                        calculer.chiffre4.Text = chiffre3g
                    End If

                    calculer.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calculer.chiffre3.Text = chiffre3g
                        calculer.chiffre4.Text = chiffre1d
                    Else
                        calculer.chiffre3.Text = chiffre1d
                        calculer.chiffre4.Text = chiffre3g
                    End If

                    calculer.signe2.Text = ":"
                End If
            End If
            ' Row three pairs chiffre4h from the tile below with this tile's chiffre1b, again by
            ' operation.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculer.chiffre5.Text = chiffre4h
                    calculer.chiffre6.Text = chiffre1b
                    calculer.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculer.chiffre5.Text = chiffre4h
                        calculer.chiffre6.Text = chiffre1b
                    Else
                        calculer.chiffre5.Text = chiffre1b
                        calculer.chiffre6.Text = chiffre4h
                    End If
                    calculer.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculer.chiffre5.Text = chiffre4h
                        calculer.chiffre6.Text = chiffre1b
                    Else
                        calculer.chiffre5.Text = chiffre1b
                        calculer.chiffre6.Text = chiffre4h
                    End If

                    calculer.signe3.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calculer.chiffre5.Text = chiffre4h
                        calculer.chiffre6.Text = chiffre1b
                    Else
                        calculer.chiffre5.Text = chiffre1b
                        calculer.chiffre6.Text = chiffre4h
                    End If

                    calculer.signe3.Text = ":"
                End If

            End If

            ' A row with no contact gets '/' in both operands and in its result. Its result box is
            ' disabled so no answer can be entered there.
            If trd1 = 0 Then
                calculer.chiffre3.Text = "/"
                calculer.chiffre4.Text = "/"
                calculer.resultat2.Text = "/"
                calculer.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculer.chiffre5.Text = "/"
                calculer.chiffre6.Text = "/"
                calculer.resultat3.Text = "/"
                calculer.resultat3.Enabled = False
            End If
            ' When only row one is used, total is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calculer.total.Text = "/"
                calculer.total.Enabled = False
            End If
            ' When chiffremultiple is 1, m1 and m2 show nombrechiffre followed by " x", for
            ' example "3 x" when nombrechiffre is 3. m3 to m6 are filled only for rows that have a
            ' contact.
            If chiffremultiple = 1 Then ''BONUS MULTIPLICATION 

                calculer.m1.Text = nombrechiffre & " x"
                calculer.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calculer.m3.Text = nombrechiffre & " x"
                    calculer.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calculer.m5.Text = nombrechiffre & " x"
                    calculer.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        ' Mode 2 is tried only when mode 1 did not snap. It runs the same search with the drop
        ' spot 30 px to the left of the even tile. The tile's g colour must be 1 or 4, its number
        ' becomes chiffre2g, and gauche is set to 1, which no other mode in this handler does.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The window is ±10 px around (ctrl.Top, ctrl.Left − 30). Example:
                                ' with ctrl at Left 100, Top 200, a drop at Left 65, Top 208 gives
                                ' 65 − 70 = −5 and 8, so the tile snaps to Left 70, Top 200.
                                If triangle37_3.Top() - ctrl.Top <= 10 And triangle37_3.Top() - ctrl.Top >= -10 And triangle37_3.Left() - (ctrl.Left - 30) <= 10 And triangle37_3.Left() - (ctrl.Left - 30) >= -10 Then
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


            ' This is the second contact for mode 2: a disabled even tile exactly 30 px further
            ' left at the same Top. Its d colour must be 2 or 4, and its number becomes chiffre3d
            ' for row two.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle37_3.Left() - 30 = ctrl2.Left And triangle37_3.Top() = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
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

            ' The third contact for mode 2 uses the same 53 px below test as mode 1. It writes the
            ' same chiffre4h field but sets trh2 instead of trh1.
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

            ' Same occupancy check as in mode 1, now against the position mode 2 may have snapped
            ' to. Mode 1's check has already run once by this point.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle37_3.Top() = ctrl4.Top And triangle37_3.Left() = ctrl4.Left And Not ctrl4.Name = "triangle37_3" Then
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

            ' The form for mode 2 pairs chiffre2g with chiffre1d in row one, chiffre3d with
            ' chiffre1g in row two, and chiffre4h with chiffre1b in row three. Each row follows
            ' the same sign and ordering rules as mode 1.
            If trg2 = 1 Then
                Dim calculer As New calculseul()
                Dim resultat As Integer

                calculer.Show()

                If operation = 1 Then
                    calculer.chiffre1.Text = chiffre2g
                    calculer.chiffre2.Text = chiffre1d
                    calculer.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculer.chiffre1.Text = chiffre2g
                        calculer.chiffre2.Text = chiffre1d
                    Else
                        calculer.chiffre1.Text = chiffre1d
                        calculer.chiffre2.Text = chiffre2g
                    End If
                    calculer.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' mul draws 1 or 2 here in the same way as in mode 1, to decide which value
                    ' comes first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculer.chiffre1.Text = chiffre2g
                        calculer.chiffre2.Text = chiffre1d
                    Else
                        calculer.chiffre1.Text = chiffre1d
                        calculer.chiffre2.Text = chiffre2g
                    End If

                    calculer.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculer.chiffre1.Text = chiffre2g
                        calculer.chiffre2.Text = chiffre1d
                    Else
                        calculer.chiffre1.Text = chiffre1d
                        calculer.chiffre2.Text = chiffre2g
                    End If

                    calculer.signe1.Text = ":"

                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculer.chiffre3.Text = chiffre3d
                        calculer.chiffre4.Text = chiffre1g
                        calculer.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculer.chiffre3.Text = chiffre3d
                            calculer.chiffre4.Text = chiffre1g
                        Else
                            calculer.chiffre3.Text = chiffre1g
                            calculer.chiffre4.Text = chiffre3d
                        End If
                        calculer.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculer.chiffre3.Text = chiffre3d
                            calculer.chiffre4.Text = chiffre1g
                        Else
                            calculer.chiffre3.Text = chiffre1g
                            calculer.chiffre4.Text = chiffre3d
                        End If

                        calculer.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculer.chiffre3.Text = chiffre3d
                            calculer.chiffre4.Text = chiffre1g
                        Else
                            calculer.chiffre3.Text = chiffre1g
                            calculer.chiffre4.Text = chiffre3d
                        End If

                        calculer.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculer.chiffre5.Text = chiffre4h
                        calculer.chiffre6.Text = chiffre1b
                        calculer.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculer.chiffre5.Text = chiffre4h
                            calculer.chiffre6.Text = chiffre1b
                        Else
                            calculer.chiffre5.Text = chiffre1b
                            calculer.chiffre6.Text = chiffre4h
                        End If
                        calculer.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculer.chiffre5.Text = chiffre4h
                            calculer.chiffre6.Text = chiffre1b
                        Else
                            calculer.chiffre5.Text = chiffre1b
                            calculer.chiffre6.Text = chiffre4h
                        End If

                        calculer.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculer.chiffre5.Text = chiffre4h
                            calculer.chiffre6.Text = chiffre1b
                        Else
                            calculer.chiffre5.Text = chiffre1b
                            calculer.chiffre6.Text = chiffre4h
                        End If

                        calculer.signe3.Text = ":"
                    End If

                End If

                ' Unused rows, and the total when both extra rows are unused, are set to '/' and
                ' disabled, as in mode 1.
                If trd2 = 0 Then
                    calculer.chiffre3.Text = "/"
                    calculer.chiffre4.Text = "/"
                    calculer.resultat2.Text = "/"
                    calculer.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculer.chiffre5.Text = "/"
                    calculer.chiffre6.Text = "/"
                    calculer.resultat3.Text = "/"
                    calculer.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculer.total.Text = "/"
                    calculer.total.Enabled = False
                End If
                ' The bonus labels follow trd2 and trh2 for rows two and three.
                If chiffremultiple = 1 Then ''BONUS MULTIPLICATION          
                    calculer.m1.Text = nombrechiffre & " x"
                    calculer.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calculer.m3.Text = nombrechiffre & " x"
                        calculer.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculer.m5.Text = nombrechiffre & " x"
                        calculer.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If

        ' Mode 3 is tried only when neither earlier mode snapped, and it places the tile directly
        ' above an even tile. The test reads the tile's h colour (3 or 4 accepted) and stores its
        ' number as chiffre2h, which pairs with this tile's chiffre1b in row one.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The + 53 centres the window 53 px above ctrl, so the expression
                                ' is 0 when the tile sits exactly at ctrl.Top − 53. Example: with
                                ' ctrl at Top 300, Left 90, a drop at Top 250, Left 95 gives 250 −
                                ' 300 + 53 = 3 and 5, so the tile snaps to Top 247, Left 90.
                                If triangle37_3.Top() - ctrl.Top + 53 <= 10 And triangle37_3.Top() - ctrl.Top + 53 >= -10 And triangle37_3.Left() - ctrl.Left <= 10 And triangle37_3.Left() - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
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


            ' Side contacts for mode 3 look for a disabled even tile exactly 30 px to the left (d
            ' colour 2 or 4, stored in chiffre3d). The next block looks for one exactly 30 px to
            ' the right (g colour 1 or 4, stored in chiffre3g). Both set trd3, and row two of the
            ' form is built from chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle37_3.Left() - 30 = ctrl2.Left And triangle37_3.Top() = ctrl2.Top Then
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

            ' A right-hand tile whose g colour is not 1 or 4 rejects the drop in the same way as a
            ' mismatched left-hand tile.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle37_3.Left() + 30 = ctrl3.Left And triangle37_3.Top() = ctrl3.Top Then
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

            ' Occupancy check for the spot mode 3 may have snapped to, run after the checks of
            ' modes 1 and 2.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle37_3.Top() = ctrl4.Top And triangle37_3.Left() = ctrl4.Left And Not ctrl4.Name = "triangle37_3" Then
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
            ' The form for mode 3 pairs chiffre2h with chiffre1b in row one and chiffre3d with
            ' chiffre1g in row two, using the same sign and ordering rules.
            If trg3 = 1 Then
                Dim calculer As New calculseul()
                Dim resultat As Integer

                calculer.Show()

                If operation = 1 Then
                    calculer.chiffre1.Text = chiffre2h
                    calculer.chiffre2.Text = chiffre1b
                    calculer.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculer.chiffre1.Text = chiffre2h
                        calculer.chiffre2.Text = chiffre1b
                    Else
                        calculer.chiffre1.Text = chiffre1b
                        calculer.chiffre2.Text = chiffre2h
                    End If
                    calculer.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculer.chiffre1.Text = chiffre2h
                        calculer.chiffre2.Text = chiffre1b
                    Else
                        calculer.chiffre1.Text = chiffre1b
                        calculer.chiffre2.Text = chiffre2h
                    End If

                    calculer.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculer.chiffre1.Text = chiffre2h
                        calculer.chiffre2.Text = chiffre1b
                    Else
                        calculer.chiffre1.Text = chiffre1b
                        calculer.chiffre2.Text = chiffre2h
                    End If

                    calculer.signe1.Text = ":"

                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculer.chiffre3.Text = chiffre3d
                        calculer.chiffre4.Text = chiffre1g
                        calculer.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculer.chiffre3.Text = chiffre3d
                            calculer.chiffre4.Text = chiffre1g
                        Else
                            calculer.chiffre3.Text = chiffre1g
                            calculer.chiffre4.Text = chiffre3d
                        End If
                        calculer.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculer.chiffre3.Text = chiffre3d
                            calculer.chiffre4.Text = chiffre1g
                        Else
                            calculer.chiffre3.Text = chiffre1g
                            calculer.chiffre4.Text = chiffre3d
                        End If

                        calculer.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculer.chiffre3.Text = chiffre3d
                            calculer.chiffre4.Text = chiffre1g
                        Else
                            calculer.chiffre3.Text = chiffre1g
                            calculer.chiffre4.Text = chiffre3d
                        End If

                        calculer.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculer.chiffre5.Text = chiffre4h
                        calculer.chiffre6.Text = chiffre1b
                        calculer.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculer.chiffre5.Text = chiffre4h
                            calculer.chiffre6.Text = chiffre1b
                        Else
                            calculer.chiffre5.Text = chiffre1b
                            calculer.chiffre6.Text = chiffre4h
                        End If
                        calculer.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculer.chiffre5.Text = chiffre4h
                            calculer.chiffre6.Text = chiffre1b
                        Else
                            calculer.chiffre5.Text = chiffre1b
                            calculer.chiffre6.Text = chiffre4h
                        End If

                        calculer.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculer.chiffre5.Text = chiffre4h
                            calculer.chiffre6.Text = chiffre1b
                        Else
                            calculer.chiffre5.Text = chiffre1b
                            calculer.chiffre6.Text = chiffre4h
                        End If

                        calculer.signe3.Text = ":"
                    End If

                End If
                If trd3 = 0 Then
                    calculer.chiffre3.Text = "/"
                    calculer.chiffre4.Text = "/"
                    calculer.resultat2.Text = "/"
                    calculer.resultat2.Enabled = False
                End If
                ' No block in this mode sets trh3 to 1, so this branch runs here and row three
                ' shows '/'.
                If trh3 = 0 Then
                    calculer.chiffre5.Text = "/"
                    calculer.chiffre6.Text = "/"
                    calculer.resultat3.Text = "/"
                    calculer.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculer.total.Text = "/"
                    calculer.total.Enabled = False
                End If
                ' The bonus labels follow trd3 and trh3 for rows two and three, as in the other
                ' modes.
                If chiffremultiple = 1 Then ''BONUS MULTIPLICATION      

                    calculer.m1.Text = nombrechiffre & " x"
                    calculer.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calculer.m3.Text = nombrechiffre & " x"
                        calculer.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculer.m5.Text = nombrechiffre & " x"
                        calculer.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' This point is reached only when no check above rejected the drop. Each snapped drop adds
        ' one to compteurtriangle and shows the new count in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No mode snapped, so return the tile to triangle37_2's position. It was never disabled on
        ' this path, so it stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle37_3.Top = triangle37_2.Top
            triangle37_3.Left = triangle37_2.Left
        End If

    End Sub

End Class
