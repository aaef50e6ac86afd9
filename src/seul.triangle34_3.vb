' Handles the mouse release on one triangle tile of a puzzle board. A right-button release swaps
' it for its alternate face; any other release tries to snap it beside a disabled tile, which the
' code treats as already placed. Three placement attempts run in turn: 30 px to the right of that
' anchor, 30 px to its left, then 53 px above it. A later attempt runs only when every earlier one
' found no snap. Each snap first checks the couleur value that couleur_triangle produces once
' couleur1 names the anchor's touching edge, then looks for further placed neighbours at exact
' offsets, and any mismatch sends the tile back to where triangle34_2 sits. A successful snap
' opens a new calculseul window holding one number pair per matched edge, laid out according to
' operation, and raises the placed-tile counter. The flags, chiffre values, couleur, chiffre and
' mul used here are declared outside this method and shared with couleur_triangle and chiffrage,
' so they keep their values between releases.
Option Explicit On

Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over the tile. Its result is either a snapped, disabled tile
    ''' with a filled calculseul window, or the tile moved back to triangle34_2's position. Every
    ''' early exit below leaves the counter untouched.
    ''' </summary>
    Private Sub triangle34_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle34_3.MouseUpEvent

        ' A right-button release swaps this tile for triangle34_4. The handler leaves here, so the
        ' drop logic below does not run on that release.
        If e.button = 2 Then
            triangle34_3.Visible = False
            triangle34_4.Visible = True
            triangle34_4.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears the drag flag; a release with another button, such as the
        ' middle one, still runs the drop logic below but leaves _mouseDown as it was.
        If e.button = 1 Then _mouseDown = False

        ' These nine flags are shared fields, so they must be cleared on every release or the
        ' previous drop's matches would leak into this one. trg* records the snap of each attempt,
        ' trd* and trh* its extra neighbours.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0


        ' This tile's own fixed numbers. Each is paired below with a neighbour's number on the
        ' facing edge: chiffre1g with the anchor's d value when the tile sits to the anchor's
        ' right, chiffre1d with a g value or the anchor's g value, and chiffre1b with an h value.
        chiffre1g = 2
        chiffre1d = 8
        chiffre1b = 3
        ' Builds every name triangle1_2 through triangle61_6 with even suffixes, 183 names in all,
        ' and scans all of Panel1's controls for each. If several anchors fall inside the window,
        ' the later ones in this order are also processed and their values overwrite the earlier
        ' ones.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles count as anchors, and only those whose Top is less
                        ' than socle1.Top minus triangle1_1.Height. For example, with socle1.Top
                        ' 500 and a height of 53, an anchor must have Top below 447. The neighbour
                        ' scans further down skip this height test.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-character "triangle" prefix.
                            ' Asking for 12 characters just returns the rest of the string, so
                            ' "triangle12_4" gives "coul12_4d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called right after couleur1 is set, and the
                            ' couleur value it leaves behind is tested next, so these two lines
                            ' must stay in this order.
                            couleur_triangle()
                            ' Snap window: the tile must be within 10 px, inclusive, of the point
                            ' 30 px right of the anchor on both axes. Anchor at Left 100, Top 200
                            ' and drop at Left 137, Top 195: 137−130 = 7 and 195−200 = −5 both
                            ' pass, so the tile lands at Left 130, Top 200.
                            If triangle34_3.Top - ctrl.Top <= 10 And triangle34_3.Top - ctrl.Top >= -10 And triangle34_3.Left - (ctrl.Left + 30) <= 10 And triangle34_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' The d edge accepts couleur 2 or 4. Value 4 is accepted on every
                                ' edge test in this handler, while 1, 2 and 3 pass only on the g,
                                ' d and h edges respectively.
                                If (couleur = 2) Or (couleur = 4) Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with chiffre holding the edge name, and
                                    ' its chiffred result is stored right away as chiffre2d for
                                    ' row 1 of the calculation window.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle34_3.Top = ctrl.Top
                                    triangle34_3.Left = ctrl.Left + 30
                                    ' Disabling marks the snapped tile as placed, so scans like
                                    ' these treat it as an anchor. It is also why the neighbour
                                    ' mismatch branches below set Enabled back to True.
                                    triangle34_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch inside the snap window sends the tile to
                                    ' triangle34_2's position and ends the handler, so no later
                                    ' attempt runs and nothing is counted.
                                    triangle34_3.Top = triangle34_2.Top
                                    triangle34_3.Left = triangle34_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Neighbour scans run only after a snap, because they compare against the exact
        ' coordinates the snap just set.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The right-hand neighbour touches with its g edge, so couleur1 is
                                ' built with the g suffix.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality, with no tolerance: the neighbour must sit
                                ' exactly 30 px right of the snapped tile on the same Top.
                                If triangle34_3.Left + 30 = ctrl2.Left And triangle34_3.Top = ctrl2.Top Then
                                    ' A neighbour is accepted on couleur 1 or 4. Its number, read
                                    ' from chiffreg after chiffrage, becomes chiffre3g for row 2.
                                    If (couleur = 1) Or (couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A wrong colour on a touching neighbour undoes the snap.
                                        ' The tile moves back and is re-enabled, since the snap
                                        ' had disabled it.
                                        triangle34_3.Top = triangle34_2.Top
                                        triangle34_3.Left = triangle34_2.Left
                                        triangle34_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The tile below touches with its h edge. It must sit exactly 53
                                ' px lower at the same Left, and a match on couleur 3 or 4 stores
                                ' chiffre4h for row 3.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle34_3.Top + 53 = ctrl3.Top And triangle34_3.Left = ctrl3.Left Then
                                    If (couleur = 3) Or (couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' Same undo as for the side neighbour: move back,
                                        ' re-enable, and skip the window and the counter.
                                        triangle34_3.Top = triangle34_2.Top
                                        triangle34_3.Left = triangle34_2.Left
                                        triangle34_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap check over the odd-suffixed names triangle1_1 through triangle61_5. It runs
        ' whether or not a snap happened, so it compares the tile's current position, snapped or
        ' as dropped, with each of those disabled tiles.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the tile from matching itself. Only an exact Top
                            ' and Left match counts as an overlap, and it sends the tile back to
                            ' triangle34_2's position.
                            If triangle34_3.Top = ctrl4.Top And triangle34_3.Left = ctrl4.Left And ctrl4.Name <> "triangle34_3" Then
                                triangle34_3.Enabled = True
                                triangle34_3.Top = triangle34_2.Top
                                triangle34_3.Left = triangle34_2.Left
                                triangle34_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A fresh calculseul window is created and shown for each successful snap. Timer2 is
        ' started and valide set to "1" before the fields are filled.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign for row 1; a value outside 1–4 leaves chiffre1, chiffre2
            ' and signe1 untouched by this code. Row 1 pairs the anchor's chiffre2d with this
            ' tile's chiffre1g.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first. With chiffre2d 5 the row reads 5 − 2;
                ' with chiffre2d 1 it reads 2 − 1. A tie takes the Else branch, which shows the
                ' same two digits.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2·Rnd()+1 lies in [1, 3) and Int gives 1 or 2
                ' with about equal odds. That picks which factor is shown first.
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
                ' Division orders the pair the same way as subtraction, larger number first.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a right-hand neighbour matched. It pairs that neighbour's
            ' chiffre3g with this tile's chiffre1d, and uses the same ordering rules per operation
            ' as row 1.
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


            ' Row 3 is filled only when a tile below matched. It pairs chiffre4h with chiffre1b
            ' under the same rules.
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' Rows without a matched neighbour show "/" in their numbers and result, and their
            ' result box is disabled so nothing can be typed there.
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
            ' The total box stays enabled whenever at least one of rows 2 and 3 is filled; it is
            ' blanked and disabled only when row 1 stands alone.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown number gets a "nombrechiffre x" prefix label.
            ' Only the labels of rows that are actually filled are set.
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

        ' Second attempt, reached only when the first found no snap: the tile is tried on the
        ' anchor's other side, with the roles of the g and d edges swapped.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor now touches with its g edge, because the tile is
                                ' meant to sit to its left.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Target point is 30 px left of the anchor. An anchor at Left 100
                                ' gives a target of 70; a drop at Left 62 gives 62−70 = −8, inside
                                ' the ±10 window, so the tile lands at Left 70.
                                If triangle34_3.Top - ctrl.Top <= 10 And triangle34_3.Top - ctrl.Top >= -10 And triangle34_3.Left - (ctrl.Left - 30) <= 10 And triangle34_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If (couleur = 1) Or (couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's number goes to chiffre2g for row 1. gauche
                                        ' is set to 1 here, and this method never resets it.
                                        chiffre2g = chiffreg
                                        triangle34_3.Top = ctrl.Top
                                        triangle34_3.Left = ctrl.Left - 30
                                        triangle34_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' As in the first attempt, a colour mismatch in the window
                                        ' returns the tile and ends the handler.
                                        triangle34_3.Top = triangle34_2.Top
                                        triangle34_3.Left = triangle34_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After a left-side snap, the side neighbour sought is the one exactly 30 px further
            ' left. It touches with its d edge (couleur 2 or 4), and its number becomes chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle34_3.Left - 30 = ctrl2.Left And triangle34_3.Top = ctrl2.Top Then
                                        If (couleur = 2) Or (couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' Undo the snap on a mismatch: move back, re-enable,
                                            ' and skip the window and the counter.
                                            triangle34_3.Top = triangle34_2.Top
                                            triangle34_3.Left = triangle34_2.Left
                                            triangle34_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The tile-below check is identical to the first attempt's, so it fills the same
            ' chiffre4h and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle34_3.Top + 53 = ctrl3.Top And triangle34_3.Left = ctrl3.Left Then
                                        If (couleur = 3) Or (couleur = 4) Then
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
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The same exact-overlap check, run again for the second attempt's position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_3.Top = ctrl4.Top And triangle34_3.Left = ctrl4.Left And ctrl4.Name <> "triangle34_3" Then
                                    triangle34_3.Enabled = True
                                    triangle34_3.Top = triangle34_2.Top
                                    triangle34_3.Left = triangle34_2.Left
                                    triangle34_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window for the second attempt. Row 1 pairs the anchor's chiffre2g with chiffre1d,
            ' row 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4h with chiffre1b, with
            ' the same ordering rules per operation.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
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
                    ' Random order for multiplication, as in the first window.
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
                ' Row 2 here uses the left neighbour's d value against this tile's g value, the
                ' mirror of the first attempt.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Unmatched rows are blanked and disabled exactly as in the first window, keyed on
                ' trd2 and trh2.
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
                ' Prefix labels for rows that are filled, as before.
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

        ' Third attempt, only when neither side snap happened: the tile is placed directly above
        ' an anchor.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor touches with its h edge, and its number is later
                                ' paired with this tile's chiffre1b.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Tile.Top − anchor.Top + 53 measures the distance from the point
                                ' 53 px above the anchor. Anchor Top 200 gives a target of 147; a
                                ' drop at Top 150 gives 150−200+53 = 3, which passes, and Left
                                ' must be within 10 px of the anchor's Left.
                                If triangle34_3.Top - ctrl.Top + 53 <= 10 And triangle34_3.Top - ctrl.Top + 53 >= -10 And triangle34_3.Left - ctrl.Left <= 10 And triangle34_3.Left - ctrl.Left >= -10 Then
                                    If (couleur = 3) Or (couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' A match on couleur 3 or 4 stores chiffre2h, then the
                                        ' tile is snapped to 53 px above the anchor at the same
                                        ' Left and disabled.
                                        chiffre2h = chiffreh
                                        triangle34_3.Top = ctrl.Top - 53
                                        triangle34_3.Left = ctrl.Left
                                        triangle34_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A mismatch in the window returns the tile and stops, as
                                        ' in the other attempts.
                                        triangle34_3.Top = triangle34_2.Top
                                        triangle34_3.Left = triangle34_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left-hand neighbour of the raised tile, exactly 30 px to its left: couleur 2 or 4 on
            ' its d edge stores chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle34_3.Left - 30 = ctrl2.Left And triangle34_3.Top = ctrl2.Top Then
                                        If (couleur = 2) Or (couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' Undo the raised snap on a mismatch, re-enabling the
                                            ' tile.
                                            triangle34_3.Top = triangle34_2.Top
                                            triangle34_3.Left = triangle34_2.Left
                                            triangle34_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right-hand neighbour exactly 30 px to the right, on its g edge with couleur 1 or 4.
            ' A match stores chiffre3g and also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle34_3.Left + 30 = ctrl3.Left And triangle34_3.Top = ctrl3.Top Then
                                        If (couleur = 1) Or (couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            ' Undo on a mismatch, as for the left neighbour.
                                            triangle34_3.Top = triangle34_2.Top
                                            triangle34_3.Left = triangle34_2.Left
                                            triangle34_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Exact-overlap check for the third attempt's position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_3.Top = ctrl4.Top And triangle34_3.Left = ctrl4.Left And ctrl4.Name <> "triangle34_3" Then
                                    triangle34_3.Enabled = True
                                    triangle34_3.Top = triangle34_2.Top
                                    triangle34_3.Left = triangle34_2.Left
                                    triangle34_3.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window for the third attempt. Row 1 pairs the anchor's chiffre2h with this tile's
            ' chiffre1b.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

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
                    mul = Int((2 * Rnd()) + 1)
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


                ' Row 2 pairs chiffre3d with chiffre1g whenever trd3 is set, under the same
                ' operation rules.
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
                ' Row 3 is filled from chiffre4h and chiffre1b when trh3 is 1; otherwise the
                ' blanking step below clears and disables it.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Blanking of unmatched rows and of the total, keyed on trd3 and trh3.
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
                ' Prefix labels for the filled rows of the third window.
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

        ' One successful snap from any attempt adds exactly one to the shared counter, which is
        ' then shown in compteur. The attempts exclude each other, so at most one trg flag is 1.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' No attempt snapped, for example because no disabled anchor lay within 10 px of a target
        ' point, so the tile returns to triangle34_2's position. Paths that already moved the tile
        ' back left the handler earlier.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle34_3.Top = triangle34_2.Top
            triangle34_3.Left = triangle34_2.Left
        End If

    End Sub

End Class
