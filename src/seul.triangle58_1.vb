' Decides, when the mouse is released over the draggable tile triangle58_1, whether the tile may
' stay where it was dropped on Panel1 and, if so, sets up an arithmetic exercise for it. The tile
' is tried against already placed even-numbered tiles in three ways, in a fixed order: 30 px right
' of one, 30 px left of one, then 53 px above one, each within a 10 px tolerance, after which it
' is snapped exactly into place. Each candidate side is checked for an accepted colour code
' through couleur_triangle() and turned into a number through chiffrage(), both reached only
' through shared fields such as couleur1, couleur, chiffre and chiffred. Once anchored, the tile's
' other sides are matched against exact neighbours, a placed odd-numbered tile already in the same
' slot rejects the drop, and a calculseul window is opened with up to three operand pairs laid out
' for the current operation. Any rejection puts the tile back on triangle58_2's position and
' leaves the handler early.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' The three placement attempts are chained through the flags trg1, trg2 and trg3: the attempt
    ''' with the anchor on the tile's left runs first, the one with the anchor on its right only
    ''' when trg1 stayed 0, and the one with the anchor below only when both stayed 0. Each
    ''' calculator block also needs its own flag, so at most one calculseul window opens per
    ''' release.
    ''' </summary>
    Private Sub triangle58_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle58_1.MouseUpEvent
        ' A right-click swaps to triangle58_2. The handler leaves here, so the snap search below
        ' does not run.
        If e.button = 2 Then
            Me.triangle58_1.Visible = False
            Me.triangle58_2.Visible = True
            Me.triangle58_2.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown; any other button, such as the middle one, still
        ' runs the whole snap search below with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine link flags are class fields that keep their values from the previous drop, so
        ' they are reset on every release; a stale 1 would make a later attempt skip its search or
        ' fill a calculator row that has no neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are triangle58_1's own side values and its operand in each calculator row:
        ' chiffre1g pairs with whatever is found at its left edge, chiffre1d with whatever is
        ' found at its right edge, and chiffre1b with the tile found below it.
        chiffre1g = 1
        chiffre1d = 8
        chiffre1b = 1




        'cote gauche vers le bas
        For a = 1 To 61
            ' Only names ending in _2, _4 or _6 are tried as anchors, for base numbers 1 to 61.
            ' Each name is matched by a full scan of Panel1.Controls, so a name with no control
            ' behind it is simply skipped.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. An anchor must also have
                        ' its Top strictly more than the height of triangle1_1 above socle1's Top,
                        ' so controls lying within that distance of socle1 are never used as
                        ' anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", and the
                            ' length 12 just takes whatever remains, so triangle7_4 gives
                            ' coul7_4d, the anchor's name with the d suffix for this side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle() takes no arguments: couleur1 is set just before
                            ' the call and couleur is tested just after it, which is how this
                            ' handler passes data to and from it.
                            couleur_triangle()
                            ' The drop counts as near when the tile lies within 10 px, in either
                            ' direction and on both axes, of the spot 30 px right of the anchor.
                            ' For example, an anchor at Top 100, Left 200 and a tile dropped at
                            ' Top 105, Left 236 give differences of 5 and 6, so the tile matches
                            ' and is snapped to Top 100, Left 230.
                            If (triangle58_1.Top - ctrl.Top <= 10 And triangle58_1.Top - ctrl.Top >= -10) And (triangle58_1.Left - (ctrl.Left + 30) <= 10 And triangle58_1.Left - (ctrl.Left + 30) >= -10) Then
                                ' On this side any colour code from 1 to 4 is accepted; a near
                                ' anchor with any other code rejects the drop at once.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage() is called with chiffre set to the same side
                                    ' name, and its result is copied out of chiffred straight
                                    ' away, before a later call can overwrite that shared field.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset matters, because the neighbour
                                    ' and occupancy checks below compare positions with = and use
                                    ' no tolerance.
                                    triangle58_1.Top = ctrl.Top
                                    triangle58_1.Left = ctrl.Left + 30
                                    ' Disabling the tile gives it the same placed mark the search
                                    ' uses to recognise other tiles. The loop keeps going after a
                                    ' match, so a later near anchor can still move the tile again.
                                    triangle58_1.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A rejection sends the tile back to triangle58_2's position
                                    ' and ends the handler, so no flag, counter or calculator
                                    ' change follows.
                                    triangle58_1.Top = triangle58_2.Top
                                    triangle58_1.Left = triangle58_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'deplacement global de la somme trg1 de 30 à gauche
        If trg1 = 1 Then
            ' This pass runs only once the tile is anchored. It looks for a placed even-numbered
            ' tile exactly 30 px to its right on the same Top, whose g side faces the tile.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is enough here because the tile was just snapped
                                ' to an exact offset from its anchor.
                                If (triangle58_1.Left + 30 = ctrl2.Left) And (triangle58_1.Top = ctrl2.Top) Then
                                    ' A g side is accepted only with colour code 3 or 4, so a
                                    ' right-hand neighbour with any other code undoes the whole
                                    ' drop.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's number goes into chiffre3g for
                                        ' calculator row 2, and trd1 switches that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Besides being moved back, the tile is re-enabled here,
                                        ' because the snap above disabled it and it must no longer
                                        ' count as placed.
                                        triangle58_1.Top = triangle58_2.Top
                                        triangle58_1.Left = triangle58_2.Left
                                        triangle58_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'deplacement global de la somme trh1 de 50 à gauche
        If trg1 = 1 Then
            ' The second neighbour pass looks exactly 53 px below the tile, at the same Left, for
            ' a placed tile whose h side faces it; for example, a tile at Top 100 pairs with one
            ' at Top 153.
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle58_1.Top + 53 = ctrl3.Top) And (triangle58_1.Left = ctrl3.Left) Then
                                    ' An h side is accepted only with colour code 2 or 4; any
                                    ' other code undoes the drop and re-enables the tile.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h becomes the neighbour's operand in calculator
                                        ' row 3, and trh1 switches that row on.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle58_1.Top = triangle58_2.Top
                                        triangle58_1.Left = triangle58_2.Left
                                        triangle58_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'on debloque la souris
        For h = 1 To 61
            ' This is the occupancy check: a placed odd-numbered tile (_1, _3 or _5) sitting at
            ' exactly the tile's current position means the slot is taken. triangle58_1 itself
            ' fits that pattern for h = 58, i = 1, which is why its own name is excluded.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If (triangle58_1.Top = ctrl4.Top) And (triangle58_1.Left = ctrl4.Left) And (ctrl4.Name <> "triangle58_1") Then
                                ' Enabled is set to True both before and after the move; either
                                ' way the tile ends up enabled on triangle58_2's position, and the
                                ' handler stops before any calculator opens or the counter
                                ' changes.
                                triangle58_1.Enabled = True
                                triangle58_1.Top = triangle58_2.Top
                                triangle58_1.Left = triangle58_2.Left
                                triangle58_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'on declare la calculatrice
        If trg1 = 1 Then
            ' A new calculseul window is created and shown for each accepted drop. Timer2 is
            ' started and valide is set to "1" before the rows are filled in.
            Dim calc As New calculseul
            calc.Show()
            Me.Timer2.Enabled = True
            Me.valide.Text = "1"
            ' operation chooses the layout of row 1. A value of 1 adds the anchor's number and
            ' chiffre1g in that order, 2 and 4 put whichever value compares greater first, and 3
            ' puts them in random order. Any other value leaves row 1's operands and sign
            ' untouched.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction and division the greater value comes first. On a tie the else
                ' branch puts chiffre1g first, which shows the same pair either way.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd() returns a value in [0, 1), so Rnd() * 2 + 1 lies in [1, 3) and Int gives
                ' either 1 or 2. For example, Rnd() = 0.7 gives 2.4, then 2, and chiffre1g is
                ' shown first.
                Randomize()
                mul = Int(Rnd() * 2 + 1)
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
            '2
            If trd1 = 1 Then
                ' Row 2 pairs the right-hand neighbour's chiffre3g with chiffre1d, following the
                ' same ordering rules per operation as row 1.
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
                    mul = Int(Rnd() * 2 + 1)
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
            '3
            If trh1 = 1 Then
                ' Row 3 pairs the lower neighbour's chiffre4h with chiffre1b, again with the same
                ' ordering rules.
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
                    mul = Int(Rnd() * 2 + 1)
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

            ' A row without a neighbour shows "/" in its operands and result, and its result box
            ' is disabled, so answers can only be typed into rows that have a real pair.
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

            ' The total box is disabled only when row 1 is the sole active row; with at least one
            ' more row it stays usable.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If


            ' When chiffremultiple is 1, the m fields of row 1, and of each other active row, show
            ' nombrechiffre followed by " x"; the m fields of rows shown as "/" are left as they
            ' were.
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

        'cote droit vers le bas
        If trg1 = 0 Then
            ' This is the second attempt, reached only when no anchor was taken on the tile's
            ' left: the tile may sit 30 px to the left of a placed tile and use that tile's g
            ' side.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The same Mid step is used with the g suffix; for example,
                                ' triangle12_2 gives coul12_2g.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Near means within 10 px of the spot 30 px left of the anchor.
                                ' For example, an anchor at Left 300 and a tile at Left 265 give
                                ' 265 - 270 = -5, which is accepted, and the tile snaps to Left
                                ' 270.
                                If (triangle58_1.Top - ctrl.Top <= 10 And triangle58_1.Top - ctrl.Top >= -10) And (triangle58_1.Left - (ctrl.Left - 30) <= 10 And triangle58_1.Left - (ctrl.Left - 30) >= -10) Then
                                    ' The anchor's g side accepts only codes 3 or 4, the same rule
                                    ' as the g-side neighbour pass of the first attempt.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle58_1.Top = ctrl.Top
                                        triangle58_1.Left = ctrl.Left - 30
                                        triangle58_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle58_1.Top = triangle58_2.Top
                                        triangle58_1.Left = triangle58_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'deplacement global de la somme trg2 de 30 à gauche
            If trg2 = 1 Then
                ' With the tile now anchored on its right, this pass looks exactly 30 px to its
                ' left for a placed tile whose d side faces it, accepting codes 1 to 4.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle58_1.Left - 30 = ctrl2.Left) And (triangle58_1.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d feeds row 2 of this attempt's calculator,
                                            ' where it is paired with chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle58_1.Top = triangle58_2.Top
                                            triangle58_1.Left = triangle58_2.Left
                                            triangle58_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'deplacement global de la somme trh2 de 50 à droite
            If trg2 = 1 Then
                ' The tile below, exactly 53 px lower at the same Left, is checked just as in the
                ' first attempt and writes the same shared field chiffre4h.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle58_1.Top + 53 = ctrl3.Top) And (triangle58_1.Left = ctrl3.Left) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle58_1.Top = triangle58_2.Top
                                            triangle58_1.Left = triangle58_2.Left
                                            triangle58_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'on debloque la souris
            For h = 1 To 61
                ' The same occupancy check as in the first attempt runs again, because this
                ' attempt may have moved the tile to a new spot.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle58_1.Top = ctrl4.Top) And (triangle58_1.Left = ctrl4.Left) And (ctrl4.Name <> "triangle58_1") Then
                                    triangle58_1.Enabled = True
                                    triangle58_1.Top = triangle58_2.Top
                                    triangle58_1.Left = triangle58_2.Left
                                    triangle58_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'on declare la calculatrice
            If trg2 = 1 Then
                ' The window is built as in the first attempt, but row 1 pairs the anchor's
                ' chiffre2g with chiffre1d.
                Dim calc As New calculseul
                calc.Show()
                Me.Timer2.Enabled = True
                Me.valide.Text = "1"
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For subtraction the greater of the two values goes first; on a tie chiffre1d
                    ' is placed first.
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' As before, Int(Rnd() * 2 + 1) yields 1 or 2; a value of 1 keeps the anchor's
                    ' number first.
                    mul = Int(Rnd() * 2 + 1)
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
                '2
                If trd2 = 1 Then
                    ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g.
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
                        mul = Int(Rnd() * 2 + 1)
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
                '3
                If trh2 = 1 Then
                    ' Row 3 again pairs chiffre4h with chiffre1b, and only when trh2 was set by
                    ' the lower-neighbour pass.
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
                        mul = Int(Rnd() * 2 + 1)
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

                ' Blanking and disabling of rows without a neighbour follow the same rules as in
                ' the first attempt, using trd2 and trh2.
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


                ' The m fields are filled only for rows that are active in this attempt.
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


        ' This is the third attempt, reached only when neither side anchor was taken: the tile may
        ' sit directly above a placed tile, 53 px higher and at the same Left, using that tile's h
        ' side.
        If trg1 = 0 And trg2 = 0 Then
            'partie du haut
            For a = 1 To 61
                ' As in the earlier attempts, only _2, _4 and _6 names above the socle1 limit are
                ' considered as anchors.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 to the Top difference measures the distance from the
                                ' spot just above the anchor. For example, an anchor at Top 200
                                ' and a tile at Top 150 give 150 - 200 + 53 = 3, which is within
                                ' 10 px, so the tile snaps to Top 147 once its Left is also within
                                ' 10 px of the anchor's.
                                If (triangle58_1.Top - ctrl.Top + 53 <= 10 And triangle58_1.Top - ctrl.Top + 53 >= -10) And (triangle58_1.Left - ctrl.Left <= 10 And triangle58_1.Left - ctrl.Left >= -10) Then
                                    ' The anchor's h side accepts only codes 2 or 4; any other
                                    ' code returns the tile to triangle58_2's position without
                                    ' touching Enabled.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle58_1.Top = ctrl.Top - 53
                                        triangle58_1.Left = ctrl.Left
                                        triangle58_1.Enabled = False
                                        ' trg3 alone decides whether this attempt's calculator
                                        ' opens.
                                        trg3 = 1
                                    Else
                                        triangle58_1.Top = triangle58_2.Top
                                        triangle58_1.Left = triangle58_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'deplacement global de la somme trg3 de 30 à gauche
            If trg3 = 1 Then
                ' This pass takes the left neighbour exactly 30 px to the left through its d side,
                ' accepting codes 1 to 4, as in the second attempt; a match sets trd3 for row 2.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle58_1.Left - 30 = ctrl2.Left) And (triangle58_1.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle58_1.Top = triangle58_2.Top
                                            triangle58_1.Left = triangle58_2.Left
                                            triangle58_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'deplacement global de la somme trs3 de 50 à gauche
            If trg3 = 1 Then
                ' This pass takes the right neighbour exactly 30 px to the right through its g
                ' side, accepting codes 3 or 4. A match stores chiffre3g and sets trd3, the same
                ' flag the left-neighbour pass sets.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle58_1.Left + 30 = ctrl3.Left) And (triangle58_1.Top = ctrl3.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle58_1.Top = triangle58_2.Top
                                            triangle58_1.Left = triangle58_2.Left
                                            triangle58_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'on debloque la souris
            For h = 1 To 61
                ' The occupancy check is repeated for the position this attempt may have snapped
                ' the tile to.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle58_1.Top = ctrl4.Top) And (triangle58_1.Left = ctrl4.Left) And (ctrl4.Name <> "triangle58_1") Then
                                    triangle58_1.Enabled = True
                                    triangle58_1.Top = triangle58_2.Top
                                    triangle58_1.Left = triangle58_2.Left
                                    triangle58_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'on declare la calculatrice
            If trg3 = 1 Then
                ' Row 1 here pairs the anchor's chiffre2h with the tile's own bottom value
                ' chiffre1b, following the same ordering rules per operation.
                Dim calc As New calculseul
                calc.Show()
                Me.Timer2.Enabled = True
                Me.valide.Text = "1"
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2h
                    calc.chiffre2.Text = chiffre1b
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = Int(Rnd() * 2 + 1)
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
                '2
                If trd3 = 1 Then
                    ' Row 2 pairs chiffre3d with chiffre1g when trd3 is 1.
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
                        mul = Int(Rnd() * 2 + 1)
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
                '3
                If trh3 = 1 Then
                    ' Row 3 is filled only when trh3 is 1; otherwise the blanking step below shows
                    ' it as "/".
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
                        mul = Int(Rnd() * 2 + 1)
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

                ' When trd3 is 0, row 2 is shown as "/" and its result box is disabled.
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

                ' As in the other attempts, the total box is disabled only when both row 2 and row
                ' 3 are blank.
                If trd3 = 0 And trh3 = 0 Then

                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If


                ' The m fields follow the rows that are active in this attempt.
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
        ' The placement counter grows by one for each drop that got an anchor and passed every
        ' check; drops that ended through an early Exit Sub never reach this point. compteur shows
        ' the running count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' When no anchor was found, the tile returns to triangle58_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' This handler only disables the tile when it also sets one of these flags, so in this
            ' case the tile just needs moving, not re-enabling.
            Me.triangle58_1.Top = Me.triangle58_2.Top
            Me.triangle58_1.Left = Me.triangle58_2.Left
        End If
    End Sub
End Class
