' Handles the mouse release on the triangle12_3 tile of the seul form. A right click swaps it for
' triangle12_4, and any other release tries to attach it to a tile already placed on Panel1. Three
' anchor spots are tried in turn: right of, left of, and 53 pixels above a placed even-numbered
' tile. On a match the tile snaps into place, and exact neighbours are then checked edge by edge
' through couleur_triangle and chiffrage. A wrong couleur or an overlap with a placed odd-numbered
' tile sends the tile back to triangle12_2's spot and ends the handler. Otherwise a calculseul
' form gets one to three operand rows under the sign chosen by operation, Timer2 starts, and
' compteurtriangle grows by one.
Imports System.IO.File
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Reflection.Emit
Imports AxTransPicture


Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The flags, partner values, couleur, chiffre and operation used here are not declared in this
    ''' handler, so each release overwrites shared state rather than local copies; only the nine tr
    ''' flags are reset on each release.
    ''' </summary>
    Private Sub triangle12_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle12_3.MouseUpEvent
        ' Right button hides this tile and brings the triangle12_4 control forward in its
        ' place. The drop handling below does not run after a right release.
        If e.button = 2 Then
            triangle12_3.Visible = False
            triangle12_4.Visible = True
            triangle12_4.BringToFront()
            ' Leaving here skips the flag reset and all drop checks, so placement state left by an
            ' earlier release stays as it was.
            Exit Sub

        End If
        ' Only the left button ends a drag; the placement check below runs for any button but the
        ' right one.
        If e.button = 1 Then _mouseDown = False 'switch mouse button state to up
        ' Every anchor and neighbour flag is cleared first. Later blocks branch on = 1 and = 0, so
        ' a stale 1 from a previous drop would open a calculation form or count the tile without
        ' any new match.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These fixed values belong to this tile. chiffre1g is paired with a partner on its left
        ' (an anchor it sits right of, or a neighbour at Left - 30). chiffre1d is paired with one
        ' on its right, and chiffre1b with one 53 pixels below.
        chiffre1g = 9
        chiffre1d = 1
        chiffre1b = 3
        ' First anchor search. Each name triangle<a>_<b>, with a from 1 to 61 and b in 2, 4, 6, is
        ' compared with every control on Panel1, so each candidate costs a full pass over the
        ' panel. Names with no matching control are simply never hit.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' Only even-suffixed names are built here, so triangle12_3 itself, with suffix 3,
                ' can never be taken as its own anchor.
                triangle = "triangle" & CStr(a) & "_" & CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled tile counts as already placed. The second test keeps only
                        ' tiles whose Top lies above socle1.Top minus one tile height, so tiles at
                        ' or below that line never serve as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of triangle and keeps
                            ' the index part whatever its length; for example, triangle17_4 gives
                            ' coul17_4d. The suffix d names the anchor edge facing this tile, and
                            ' couleur is tested right after couleur_triangle runs with couleur1
                            ' set.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' A drop is accepted within 10 pixels either way of the spot 30 pixels
                            ' right of the anchor. Example: an anchor at Top 100, Left 200 gives
                            ' the spot 100, 230. A drop at 106, 222 differs by 6 and -8 and
                            ' passes, while one at 112, 230 fails on Top.
                            If triangle12_3.Top - ctrl.Top <= 10 And triangle12_3.Top - ctrl.Top >= -10 And triangle12_3.Left - (ctrl.Left + 30) <= 10 And triangle12_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 2 or 4 lets the tile join an anchor's d side. The
                                ' value 4 is accepted by every edge test in this handler,
                                ' alongside 1 for g sides and 3 for h sides.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre gets the same key as couleur1 before chiffrage runs.
                                    ' The value read back afterwards is chiffred, matching the d
                                    ' suffix, and it becomes the anchor operand of the first row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact spot matters because the neighbour
                                    ' searches below use exact equality on Top and Left. A drop
                                    ' left a few pixels off would find no neighbours.
                                    triangle12_3.Top = ctrl.Top
                                    triangle12_3.Left = ctrl.Left + 30
                                    ' Disabling marks this tile as placed, which is the same state
                                    ' the searches look for in other tiles.
                                    triangle12_3.Enabled = False
                                    ' The loops keep running after a match. If several anchors are
                                    ' within range, the last one in name order overwrites
                                    ' chiffre2d and the position, and a later wrong-couleur anchor
                                    ' can still trigger the return below.
                                    trg1 = 1

                                Else
                                    ' A nearby anchor with the wrong couleur returns the tile to
                                    ' triangle12_2's spot and ends the whole handler. No further
                                    ' search, form or counter step runs, and Enabled is left as it
                                    ' is.
                                    triangle12_3.Top = triangle12_2.Top
                                    triangle12_3.Left = triangle12_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next
        ' Right-neighbour search, run only after a snap to a left anchor. It looks for a placed
        ' even tile exactly 30 pixels to the right on the same Top and reads that tile's g side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The match must be exact: with this tile at Top 100, Left 230,
                                ' the neighbour must sit at Top 100, Left 260.
                                If triangle12_3.Left + 30 = ctrl2.Left And triangle12_3.Top = ctrl2.Top Then
                                    ' The neighbour's g side needs couleur 1 or 4. Its value lands
                                    ' in chiffre3g, and trd1 turns on the second row of the form.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' On a mismatch the tile goes back to triangle12_2's spot
                                        ' and is re-enabled, undoing the placement made by the
                                        ' anchor step, so it is no longer seen as placed by any
                                        ' search.
                                        triangle12_3.Top = triangle12_2.Top
                                        triangle12_3.Left = triangle12_2.Left
                                        triangle12_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Below-neighbour search: a placed even tile with the same Left and a Top exactly 53
        ' larger is compared on its h side. couleur 3 or 4 fills chiffre4h and sets trh1.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: with this tile at Top 100, Left 230, the tile below
                                ' must be at Top 153, Left 230.
                                If triangle12_3.Top + 53 = ctrl3.Top And triangle12_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle12_3.Top = triangle12_2.Top
                                        triangle12_3.Left = triangle12_2.Left
                                        triangle12_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If
        ' Overlap check against placed odd-numbered tiles at exactly this tile's position. It runs
        ' even when no anchor matched, so it tests wherever the tile was dropped.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle12_3 falls inside this odd-numbered range, and the name test
                            ' keeps it from matching its own position.
                            If triangle12_3.Top = ctrl4.Top And triangle12_3.Left = ctrl4.Left And ctrl4.Name <> "triangle12_3" Then
                                ' On overlap the tile is re-enabled and returned to triangle12_2's
                                ' spot. The handler then ends before any form is opened or the
                                ' counter changes, even if an anchor had matched.
                                triangle12_3.Enabled = True
                                triangle12_3.Top = triangle12_2.Top
                                triangle12_3.Left = triangle12_2.Left
                                triangle12_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the left anchor confirmed and no overlap, a new calculseul form is created for this
        ' drop. Each such release opens a separate form instance.
        If trg1 = 1 Then
            Dim calculseul12_1 As New calculseul
            ' Show opens the form without waiting for it, so its fields are filled while it is
            ' already visible, and the handler carries on to the counter.
            calculseul12_1.Show()

            ' Timer2 starts and valide shows 1 for every opened form, whichever rows it ends up
            ' holding.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign. For + the anchor's chiffre2d always comes first and this
            ' tile's chiffre1g second.
            If operation = 1 Then
                calculseul12_1.chiffre1.Text = chiffre2d
                calculseul12_1.chiffre2.Text = chiffre1g
                calculseul12_1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the greater value, by the > test, first. Example: chiffre2d 4
                ' against chiffre1g 9 fails the test, so 9 goes to chiffre1 and 4 to chiffre2.
                ' Equal values take the Else branch and show the same pair.
                If chiffre2d > chiffre1g Then

                    calculseul12_1.chiffre1.Text = chiffre2d
                    calculseul12_1.chiffre2.Text = chiffre1g

                Else

                    calculseul12_1.chiffre1.Text = chiffre1g
                    calculseul12_1.chiffre2.Text = chiffre2d
                End If
                calculseul12_1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. 2 * Rnd() lies in [0, 2), so Int(2 *
                ' Rnd() + 1) is 1 or 2 with equal chance, deciding which factor is shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul12_1.chiffre1.Text = chiffre2d
                    calculseul12_1.chiffre2.Text = chiffre1g
                Else
                    calculseul12_1.chiffre1.Text = chiffre1g
                    calculseul12_1.chiffre2.Text = chiffre2d
                End If
                calculseul12_1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the pair like subtraction, greater value first; only the sign
                ' differs.
                If chiffre2d > chiffre1g Then

                    calculseul12_1.chiffre1.Text = chiffre2d
                    calculseul12_1.chiffre2.Text = chiffre1g

                Else

                    calculseul12_1.chiffre1.Text = chiffre1g
                    calculseul12_1.chiffre2.Text = chiffre2d
                End If
                calculseul12_1.signe1.Text = ":"
            End If
            ' The second row is filled only when a right neighbour matched. It pairs the
            ' neighbour's chiffre3g with this tile's chiffre1d, using the same ordering rules per
            ' operation as the first row.
            If trd1 = 1 Then

                If operation = 1 Then
                    calculseul12_1.chiffre3.Text = chiffre3g
                    calculseul12_1.chiffre4.Text = chiffre1d
                    calculseul12_1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then

                        calculseul12_1.chiffre3.Text = chiffre3g
                        calculseul12_1.chiffre4.Text = chiffre1d
                    Else

                        calculseul12_1.chiffre3.Text = chiffre1d
                        calculseul12_1.chiffre4.Text = chiffre3g
                    End If
                    calculseul12_1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each multiplication row draws its own order, so the rows of one form may be
                    ' shown in different orders.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul12_1.chiffre3.Text = chiffre3g
                        calculseul12_1.chiffre4.Text = chiffre1d
                    Else
                        calculseul12_1.chiffre3.Text = chiffre1d
                        calculseul12_1.chiffre4.Text = chiffre3g
                    End If
                    calculseul12_1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then

                        calculseul12_1.chiffre3.Text = chiffre3g
                        calculseul12_1.chiffre4.Text = chiffre1d
                    Else

                        calculseul12_1.chiffre3.Text = chiffre1d
                        calculseul12_1.chiffre4.Text = chiffre3g
                    End If
                    calculseul12_1.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the below neighbour's chiffre4h with chiffre1b, ordered the same
            ' way.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul12_1.chiffre5.Text = chiffre4h
                    calculseul12_1.chiffre6.Text = chiffre1b
                    calculseul12_1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then

                        calculseul12_1.chiffre5.Text = chiffre4h
                        calculseul12_1.chiffre6.Text = chiffre1b
                    Else

                        calculseul12_1.chiffre5.Text = chiffre1b
                        calculseul12_1.chiffre6.Text = chiffre4h
                    End If
                    calculseul12_1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul12_1.chiffre5.Text = chiffre4h
                        calculseul12_1.chiffre6.Text = chiffre1b
                    Else
                        calculseul12_1.chiffre5.Text = chiffre1b
                        calculseul12_1.chiffre6.Text = chiffre4h
                    End If
                    calculseul12_1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then

                        calculseul12_1.chiffre5.Text = chiffre4h
                        calculseul12_1.chiffre6.Text = chiffre1b
                    Else

                        calculseul12_1.chiffre5.Text = chiffre1b
                        calculseul12_1.chiffre6.Text = chiffre4h
                    End If
                    calculseul12_1.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour shows / in both operands and its result box, and that box
            ' is disabled so it takes no input.
            If trd1 = 0 Then
                calculseul12_1.chiffre3.Text = "/"
                calculseul12_1.chiffre4.Text = "/"
                calculseul12_1.resultat2.Text = "/"
                calculseul12_1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul12_1.chiffre5.Text = "/"
                calculseul12_1.chiffre6.Text = "/"
                calculseul12_1.resultat3.Text = "/"
                calculseul12_1.resultat3.Enabled = False
            End If
            ' When only the first row exists, total is blanked and disabled as well. With at least
            ' one extra row, total keeps its state.
            If trd1 = 0 And trh1 = 0 Then
                calculseul12_1.total.Text = "/"
                calculseul12_1.total.Enabled = False

            End If
            ' When chiffremultiple is 1, each present row's m labels show nombrechiffre followed
            ' by x; for example, 3 becomes "3 x". The m labels of blanked rows are left untouched.
            If chiffremultiple = 1 Then
                calculseul12_1.m1.Text = nombrechiffre & " x"
                calculseul12_1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul12_1.m3.Text = nombrechiffre & " x"
                    calculseul12_1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul12_1.m5.Text = nombrechiffre & " x"
                    calculseul12_1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second anchor search, run only when the first matched nothing. This time the tile must
        ' land near the spot 30 pixels left of a placed even tile, and that tile's g side is read.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Top 100, Left 200 gives the spot 100, 170.
                                ' A drop at 95, 178 differs by -5 and 8 and passes.
                                If triangle12_3.Top - ctrl.Top <= 10 And triangle12_3.Top - ctrl.Top >= -10 And triangle12_3.Left - (ctrl.Left - 30) <= 10 And triangle12_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's g value becomes chiffre2g, which the form
                                        ' later pairs with chiffre1d, this tile's right-side
                                        ' value.
                                        chiffre2g = chiffreg
                                        triangle12_3.Top = ctrl.Top
                                        triangle12_3.Left = ctrl.Left - 30
                                        triangle12_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is never cleared in
                                        ' this handler, so it stays 1 through later releases.
                                        gauche = 1
                                    Else
                                        triangle12_3.Top = triangle12_2.Top
                                        triangle12_3.Left = triangle12_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next

            Next
            ' Neighbour search for this case looks exactly 30 pixels to the left on the same Top.
            ' It reads that tile's d side with couleur 2 or 4 and fills chiffre3d and trd2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle12_3.Left - 30 = ctrl2.Left And triangle12_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle12_3.Top = triangle12_2.Top
                                            triangle12_3.Left = triangle12_2.Left
                                            triangle12_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next

                Next

            End If
            ' The below-neighbour test matches the first case's. It writes the same chiffre4h but
            ' sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle12_3.Top + 53 = ctrl3.Top And triangle12_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle12_3.Top = triangle12_2.Top
                                            triangle12_3.Left = triangle12_2.Left
                                            triangle12_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' The overlap check repeats here because this second search may have snapped the tile
            ' to a new spot. It also runs when no anchor matched.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle12_3.Top = ctrl4.Top And triangle12_3.Left = ctrl4.Left And ctrl4.Name <> "triangle12_3" Then
                                    triangle12_3.Enabled = True
                                    triangle12_3.Top = triangle12_2.Top
                                    triangle12_3.Left = triangle12_2.Left
                                    triangle12_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form for the second case pairs chiffre2g with chiffre1d, chiffre3d with
            ' chiffre1g, and chiffre4h with chiffre1b. Ordering per operation follows the first
            ' form.
            If trg2 = 1 Then
                Dim calculseul12_2 As New calculseul
                calculseul12_2.Show()

                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul12_2.chiffre1.Text = chiffre2g
                    calculseul12_2.chiffre2.Text = chiffre1d
                    calculseul12_2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then

                        calculseul12_2.chiffre1.Text = chiffre2g
                        calculseul12_2.chiffre2.Text = chiffre1d

                    Else

                        calculseul12_2.chiffre1.Text = chiffre1d
                        calculseul12_2.chiffre2.Text = chiffre2g
                    End If
                    calculseul12_2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul12_2.chiffre1.Text = chiffre2g
                        calculseul12_2.chiffre2.Text = chiffre1d
                    Else
                        calculseul12_2.chiffre1.Text = chiffre1d
                        calculseul12_2.chiffre2.Text = chiffre2g
                    End If
                    calculseul12_2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then

                        calculseul12_2.chiffre1.Text = chiffre2g
                        calculseul12_2.chiffre2.Text = chiffre1d

                    Else

                        calculseul12_2.chiffre1.Text = chiffre1d
                        calculseul12_2.chiffre2.Text = chiffre2g
                    End If
                    calculseul12_2.signe1.Text = ":"
                End If
                If trd2 = 1 Then

                    If operation = 1 Then
                        calculseul12_2.chiffre3.Text = chiffre3d
                        calculseul12_2.chiffre4.Text = chiffre1g
                        calculseul12_2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then

                            calculseul12_2.chiffre3.Text = chiffre3d
                            calculseul12_2.chiffre4.Text = chiffre1g
                        Else

                            calculseul12_2.chiffre3.Text = chiffre1g
                            calculseul12_2.chiffre4.Text = chiffre3d
                        End If
                        calculseul12_2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul12_2.chiffre3.Text = chiffre3d
                            calculseul12_2.chiffre4.Text = chiffre1g
                        Else
                            calculseul12_2.chiffre3.Text = chiffre1g
                            calculseul12_2.chiffre4.Text = chiffre3d
                        End If
                        calculseul12_2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then

                            calculseul12_2.chiffre3.Text = chiffre3d
                            calculseul12_2.chiffre4.Text = chiffre1g
                        Else

                            calculseul12_2.chiffre3.Text = chiffre1g
                            calculseul12_2.chiffre4.Text = chiffre3d
                        End If
                        calculseul12_2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul12_2.chiffre5.Text = chiffre4h
                        calculseul12_2.chiffre6.Text = chiffre1b
                        calculseul12_2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then

                            calculseul12_2.chiffre5.Text = chiffre4h
                            calculseul12_2.chiffre6.Text = chiffre1b
                        Else

                            calculseul12_2.chiffre5.Text = chiffre1b
                            calculseul12_2.chiffre6.Text = chiffre4h
                        End If
                        calculseul12_2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul12_2.chiffre5.Text = chiffre4h
                            calculseul12_2.chiffre6.Text = chiffre1b
                        Else
                            calculseul12_2.chiffre5.Text = chiffre1b
                            calculseul12_2.chiffre6.Text = chiffre4h
                        End If
                        calculseul12_2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then

                            calculseul12_2.chiffre5.Text = chiffre4h
                            calculseul12_2.chiffre6.Text = chiffre1b
                        Else

                            calculseul12_2.chiffre5.Text = chiffre1b
                            calculseul12_2.chiffre6.Text = chiffre4h
                        End If
                        calculseul12_2.signe3.Text = ":"
                    End If

                End If

                ' Rows with no matching neighbour are blanked and disabled just as in the first
                ' form.
                If trd2 = 0 Then
                    calculseul12_2.chiffre3.Text = "/"
                    calculseul12_2.chiffre4.Text = "/"
                    calculseul12_2.resultat2.Text = "/"
                    calculseul12_2.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    calculseul12_2.chiffre5.Text = "/"
                    calculseul12_2.chiffre6.Text = "/"
                    calculseul12_2.resultat3.Text = "/"
                    calculseul12_2.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul12_2.total.Text = "/"
                    calculseul12_2.total.Enabled = False

                End If
                If chiffremultiple = 1 Then
                    calculseul12_2.m1.Text = nombrechiffre & " x"
                    calculseul12_2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul12_2.m3.Text = nombrechiffre & " x"
                        calculseul12_2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul12_2.m5.Text = nombrechiffre & " x"
                        calculseul12_2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third anchor search, tried only when neither side search matched. The tile must land
        ' about 53 pixels above a placed even tile, and that tile's h side is compared.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 measures against the spot one row above the anchor.
                                ' Example: an anchor at Top 300, Left 200 gives a target of Top
                                ' 247. A drop at Top 255, Left 195 yields 8 and -5 and passes.
                                If triangle12_3.Top - ctrl.Top + 53 <= 10 And triangle12_3.Top - ctrl.Top + 53 >= -10 And triangle12_3.Left - ctrl.Left <= 10 And triangle12_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snapping exactly 53 pixels above the anchor lines the
                                        ' tile up for the exact left and right neighbour tests
                                        ' that follow.
                                        triangle12_3.Top = ctrl.Top - 53
                                        triangle12_3.Left = ctrl.Left
                                        triangle12_3.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle12_3.Top = triangle12_2.Top
                                        triangle12_3.Left = triangle12_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour for the third case: a placed even tile exactly 30 pixels to the left,
            ' read on its d side with couleur 2 or 4, fills chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle12_3.Left - 30 = ctrl2.Left And triangle12_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle12_3.Top = triangle12_2.Top
                                            triangle12_3.Left = triangle12_2.Left
                                            triangle12_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next

                Next

            End If
            ' Right neighbour for the third case: a placed even tile exactly 30 pixels to the
            ' right is read on its g side, and only couleur 1 or 4 is accepted.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle12_3.Left + 30 = ctrl3.Left And triangle12_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle12_3.Top = triangle12_2.Top
                                            triangle12_3.Left = triangle12_2.Left
                                            triangle12_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' The overlap check runs once more, for the spot chosen by the third search.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle12_3.Top = ctrl4.Top And triangle12_3.Left = ctrl4.Left And ctrl4.Name <> "triangle12_3" Then
                                    triangle12_3.Enabled = True
                                    triangle12_3.Top = triangle12_2.Top
                                    triangle12_3.Left = triangle12_2.Left
                                    triangle12_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form for the third case puts the anchor's chiffre2h against chiffre1b in the
            ' first row and chiffre3d against chiffre1g in the second. Blanking follows the same
            ' rules as the other forms.
            If trg3 = 1 Then
                Dim calculseul12_3 As New calculseul
                calculseul12_3.Show()

                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul12_3.chiffre1.Text = chiffre2h
                    calculseul12_3.chiffre2.Text = chiffre1b
                    calculseul12_3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then

                        calculseul12_3.chiffre1.Text = chiffre2h
                        calculseul12_3.chiffre2.Text = chiffre1b

                    Else

                        calculseul12_3.chiffre1.Text = chiffre1b
                        calculseul12_3.chiffre2.Text = chiffre2h
                    End If
                    calculseul12_3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul12_3.chiffre1.Text = chiffre2h
                        calculseul12_3.chiffre2.Text = chiffre1b
                    Else
                        calculseul12_3.chiffre1.Text = chiffre1b
                        calculseul12_3.chiffre2.Text = chiffre2h
                    End If
                    calculseul12_3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then

                        calculseul12_3.chiffre1.Text = chiffre2h
                        calculseul12_3.chiffre2.Text = chiffre1b

                    Else

                        calculseul12_3.chiffre1.Text = chiffre1b
                        calculseul12_3.chiffre2.Text = chiffre2h
                    End If
                    calculseul12_3.signe1.Text = ":"
                End If
                If trd3 = 1 Then

                    If operation = 1 Then
                        calculseul12_3.chiffre3.Text = chiffre3d
                        calculseul12_3.chiffre4.Text = chiffre1g
                        calculseul12_3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then

                            calculseul12_3.chiffre3.Text = chiffre3d
                            calculseul12_3.chiffre4.Text = chiffre1g
                        Else

                            calculseul12_3.chiffre3.Text = chiffre1g
                            calculseul12_3.chiffre4.Text = chiffre3d
                        End If
                        calculseul12_3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul12_3.chiffre3.Text = chiffre3d
                            calculseul12_3.chiffre4.Text = chiffre1g
                        Else
                            calculseul12_3.chiffre3.Text = chiffre1g
                            calculseul12_3.chiffre4.Text = chiffre3d
                        End If
                        calculseul12_3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then

                            calculseul12_3.chiffre3.Text = chiffre3d
                            calculseul12_3.chiffre4.Text = chiffre1g
                        Else

                            calculseul12_3.chiffre3.Text = chiffre1g
                            calculseul12_3.chiffre4.Text = chiffre3d
                        End If
                        calculseul12_3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul12_3.chiffre5.Text = chiffre4h
                        calculseul12_3.chiffre6.Text = chiffre1b
                        calculseul12_3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then

                            calculseul12_3.chiffre5.Text = chiffre4h
                            calculseul12_3.chiffre6.Text = chiffre1b
                        Else

                            calculseul12_3.chiffre5.Text = chiffre1b
                            calculseul12_3.chiffre6.Text = chiffre4h
                        End If
                        calculseul12_3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul12_3.chiffre5.Text = chiffre4h
                            calculseul12_3.chiffre6.Text = chiffre1b
                        Else
                            calculseul12_3.chiffre5.Text = chiffre1b
                            calculseul12_3.chiffre6.Text = chiffre4h
                        End If
                        calculseul12_3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then

                            calculseul12_3.chiffre5.Text = chiffre4h
                            calculseul12_3.chiffre6.Text = chiffre1b
                        Else

                            calculseul12_3.chiffre5.Text = chiffre1b
                            calculseul12_3.chiffre6.Text = chiffre4h
                        End If
                        calculseul12_3.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    calculseul12_3.chiffre3.Text = "/"
                    calculseul12_3.chiffre4.Text = "/"
                    calculseul12_3.resultat2.Text = "/"
                    calculseul12_3.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    calculseul12_3.chiffre5.Text = "/"
                    calculseul12_3.chiffre6.Text = "/"
                    calculseul12_3.resultat3.Text = "/"
                    calculseul12_3.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul12_3.total.Text = "/"
                    calculseul12_3.total.Enabled = False

                End If
                If chiffremultiple = 1 Then
                    calculseul12_3.m1.Text = nombrechiffre & " x"
                    calculseul12_3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul12_3.m3.Text = nombrechiffre & " x"
                        calculseul12_3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul12_3.m5.Text = nombrechiffre & " x"
                        calculseul12_3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If


        End If
        ' A tile that attached through any one of the three searches is counted once, and compteur
        ' shows the running compteurtriangle. Releases that ended early through Exit Sub never
        ' reach this step.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' With no anchor found, the tile returns to triangle12_2's spot, and Enabled is not
        ' changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle12_3.Top = triangle12_2.Top
            triangle12_3.Left = triangle12_2.Left
        End If
    End Sub
End Class
