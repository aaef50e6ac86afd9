' Handles the mouse release of tile triangle16_3 on Panel1: a right click swaps it for
' triangle16_4, and any other release tries to attach it to a tile already placed there. Three
' placements are tried in turn, each only when the earlier ones found nothing: 30 px right of a
' placed tile, 30 px left of one, or 53 px above one. Each placement snaps within a 10 px window
' and then looks for exact neighbours on the tile's other sides. couleur_triangle and chiffrage
' take no arguments, so their input and output pass through shared variables (couleur1 and
' couleur, chiffre and chiffred/chiffreg/chiffreh) that are set just before each call. An accepted
' placement opens a new calculseul form with one arithmetic row per matched side and raises the
' placed-tile counter; a colour mismatch or an overlap sends the tile back to triangle16_2's
' position.
Imports quaderen.Module2

Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' e.button holds the released button. Every Exit Sub after the right-click branch first moves
    ''' triangle16_3 to triangle16_2's Top and Left, and it always leaves before the counter and the
    ''' calculseul form are reached.
    ''' </summary>
    Private Sub triangle16_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle16_3.MouseUpEvent
        ' Button 2 is the right button. It hides this tile and shows triangle16_4 in its place, and
        ' the placement checks below do not run for triangle16_3.
        If e.button = 2 Then
            triangle16_3.Visible = False
            triangle16_4.Visible = True
            ' BringToFront puts triangle16_4 on top of its parent's z-order, so no overlapping
            ' tile covers it.
            triangle16_4.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. Any button other than 2 still runs all of the placement
        ' logic below.
        If e.button = 1 Then _mouseDown = False
        'drag et drop -----------------------------------------------------------------------------
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0
        ' These are triangle16_3's own side values. chiffre1g is paired with a d value from the
        ' tile on its left, chiffre1d with a g value from the tile on its right, and chiffre1b
        ' with an h value from the tile 53 px lower. The trg/trd/trh flags above are zeroed on
        ' every release because every later phase is gated on them.
        chiffre1g = 5 : chiffre1d = 2 : chiffre1b = 8
        ' Phase 1 scans the names triangle1_2 to triangle61_6 with even suffixes only. Each name
        ' walks all of Panel1.Controls, so the pass makes 183 full scans, and a name with no
        ' matching control is simply skipped.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' The name is "triangle", then a, an underscore and b, e.g. triangle16_4.
                ' triangle16_3 never comes up here because b is always even.
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then


                        ' Only disabled, that is placed, tiles act as anchors, and only those
                        ' whose Top is above socle1.Top minus one tile height. The neighbour
                        ' passes further down have no such height limit.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                            ' Mid from position 9 drops the 8-character "triangle" prefix, so
                            ' triangle16_4 gives the key coul16_4d. The length 12 only caps the
                            ' tail.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' This runs for every disabled anchor, in range or not. The test below
                            ' reads couleur right after the call.
                            Call couleur_triangle()
                            ' The tile must lie within 10 px, inclusive, of the spot 30 px right
                            ' of the anchor. Example: anchor at Top 100, Left 210 and tile at Top
                            ' 105, Left 242 give differences 5 and 2, so the tile snaps to Top
                            ' 100, Left 240.
                            If (triangle16_3.Top - ctrl.Top <= 10) And (triangle16_3.Top - ctrl.Top >= -10) And (triangle16_3.Left - (ctrl.Left + 30) <= 10) And (triangle16_3.Left - (ctrl.Left + 30) >= -10) Then

                                ' Colour 1 or 4 accepts the anchor's d side. Value 4 is accepted
                                ' by every side test in this handler, so such a side matches in
                                ' any direction.
                                If couleur = 1 Or couleur = 4 Then

                                    ' This uses the same key as couleur1, so chiffrage looks up
                                    ' the value of the side whose colour was just accepted.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    Call chiffrage()
                                    ' The result is copied at once because the next chiffrage call
                                    ' overwrites the shared chiffred/chiffreg/chiffreh variables.
                                    chiffre2d = chiffred
                                    ' The tile moves to the exact offset and is disabled, which
                                    ' marks it as placed. The exact-equality neighbour tests and
                                    ' the overlap test below both depend on this snapped position.
                                    triangle16_3.Top = ctrl.Top : triangle16_3.Left = ctrl.Left + 30 : triangle16_3.Enabled = False
                                    ' The scan goes on after a snap. A later anchor that is in
                                    ' range but has the wrong colour still sends the tile home and
                                    ' ends the handler.
                                    trg1 = 1

                                Else
                                    ' Wrong colour on an anchor in range: the tile goes back to
                                    ' triangle16_2's position and the handler ends before any form
                                    ' or counter change.
                                    triangle16_3.Top = triangle16_2.Top : triangle16_3.Left = triangle16_2.Left : Exit Sub

                                End If
                            End If

                        End If

                    End If
                Next
            Next
        Next
        ' The neighbour passes run only after an anchor snapped the tile. They match exact
        ' positions with no tolerance, so a neighbour off by one pixel is ignored rather than
        ' rejected.
        If trg1 = 1 Then


            ' This is a second full scan of the even-suffix names, now compared with the snapped
            ' position.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls

                        If (ctrl2.Name = triangle2) Then
                            If ctrl2.Enabled = False Then
                                ' The key uses suffix g, for the right-hand neighbour's side that
                                ' faces triangle16_3.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                Call couleur_triangle()

                                ' The right-hand neighbour is a placed tile whose Left is exactly
                                ' 30 px greater, on the same Top.
                                If (triangle16_3.Left + 30) = ctrl2.Left And triangle16_3.Top = ctrl2.Top Then

                                    ' On acceptance, the neighbour's g value becomes row 2's
                                    ' operand. On rejection, the snap is undone and the tile is
                                    ' re-enabled and sent home, so one bad side cancels the whole
                                    ' placement.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1


                                    Else
                                        triangle16_3.Top = triangle16_2.Top : triangle16_3.Left = triangle16_2.Left : triangle16_3.Enabled = True : Exit Sub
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

                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls

                        If (ctrl3.Name = triangle3) Then

                            If ctrl3.Enabled = False Then
                                ' The key uses suffix h, for the side of the tile directly below.
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                Call couleur_triangle()

                                ' The lower neighbour has the same Left and a Top exactly 53 px
                                ' greater. It needs colour 3 or 4.
                                If (triangle16_3.Top + 53) = ctrl3.Top And triangle16_3.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        Call chiffrage()
                                        ' chiffre4h later fills row 3 against chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else

                                        triangle16_3.Top = triangle16_2.Top : triangle16_3.Left = triangle16_2.Left : triangle16_3.Enabled = True : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        ' This overlap check runs whether or not a snap happened. A placed tile with an odd suffix
        ' at exactly the same Top and Left cancels the drop.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                For Each ctrl4 In Panel1.Controls

                    If (ctrl4.Name = triangle4) Then


                        If ctrl4.Enabled = False Then


                            ' The name test leaves out triangle16_3 itself, which has an odd
                            ' suffix and is disabled after a snap, so it would otherwise always
                            ' overlap itself.
                            If (triangle16_3.Top = ctrl4.Top) And (triangle16_3.Left = ctrl4.Left) And ctrl4.Name <> "triangle16_3" Then

                                ' Enabled is restored so the tile can be dragged again. Exiting
                                ' here skips the form and the counter, so an overlap leaves no
                                ' other trace.
                                triangle16_3.Enabled = True
                                triangle16_3.Top = triangle16_2.Top
                                triangle16_3.Left = triangle16_2.Left
                                triangle16_3.Enabled = True

                                Exit Sub

                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' The placement is accepted. A new calculseul form is built for each accepted drop, and
        ' this handler keeps no reference to it once it returns.
        If trg1 = 1 Then

            Dim calculseul1 As New calculseul
            ' Show is non-modal, so the form is filled in below after it is already on screen.
            calculseul1.Show()
            Timer2.Enabled = True
            ' Assigning the number 1 to Text stores the string "1" through implicit conversion.
            valide.Text = 1
            ' Row 1 pairs the anchor's d value with chiffre1g. operation 1 gives "+", 2 gives "-",
            ' 3 gives "x" and 4 gives ":". Any other value leaves the operands and the sign unset.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first, and on a tie the tile's own value
                ' goes first. Example: chiffre2d 3 and chiffre1g 5 give 5 - 3.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd + 1 lies in [1, 3) and Int gives 1 or
                ' 2. The draw only decides the order of the two factors.
                mul = CInt(Int(2 * Rnd() + 1))
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first. Example: an anchor value of 9 against
                ' chiffre1g 5 gives 9 : 5.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If

            ' Row 2 exists only when the right-hand neighbour matched. Its g value is paired with
            ' chiffre1d under the same rules as row 1.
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
                    mul = CInt(Int(2 * Rnd() + 1))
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

            ' Row 3 pairs the lower neighbour's h value with chiffre1b under the same rules.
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
                    mul = CInt(Int(2 * Rnd() + 1))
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

            ' A row with no neighbour shows "/" in its operands and answer box, and the box is
            ' disabled so it cannot be filled in.
            If trd1 = 0 Then

                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False

            End If

            ' Row 3 is blanked the same way when no lower neighbour matched.
            If trh1 = 0 Then

                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False

            End If

            ' The total box is blanked only when rows 2 and 3 are both absent. If either row
            ' exists, it stays usable.
            If trd1 = 0 And trh1 = 0 Then

                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False

            End If
            ' When chiffremultiple is 1, each operand label of a filled row gets the prefix
            ' nombrechiffre followed by " x". Rows shown as "/" keep their labels.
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
        'rotation horaire-------------------------------------------------
        If trg1 = 0 Then


            ' Phase 2 runs only when phase 1 snapped nothing. It repeats the scan, but tries the
            ' tile 30 px left of an anchor against the anchor's g side, with colour 2 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls

                        If (ctrl.Name = triangle) Then

                            If (ctrl.Enabled = False) And (ctrl.Top < (socle1.Top - triangle1_1.Height)) Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                Call couleur_triangle()
                                ' Example: anchor at Top 100, Left 240 and tile at Top 96, Left
                                ' 215 differ by -4 and 5 from the spot at Left 210, so the tile
                                ' snaps to Top 100, Left 210.
                                If (triangle16_3.Top - ctrl.Top <= 10) And (triangle16_3.Top - ctrl.Top >= -10) And (triangle16_3.Left - (ctrl.Left - 30) <= 10) And (triangle16_3.Left - (ctrl.Left - 30) >= -10) Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle16_3.Top = ctrl.Top : triangle16_3.Left = ctrl.Left - 30 : triangle16_3.Enabled = False
                                        ' Only this phase sets gauche. trg2 gates this phase's
                                        ' neighbour passes, the form, and the skip of phase 3.
                                        trg2 = 1 : gauche = 1


                                    Else
                                        triangle16_3.Top = triangle16_2.Top : triangle16_3.Left = triangle16_2.Left : Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The neighbour passes mirror phase 1: first a left neighbour by its d side, then a
            ' lower neighbour by its h side.
            If trg2 = 1 Then


                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls

                            If (ctrl2.Name = triangle2) Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()

                                    ' The left-hand neighbour is a placed tile whose Left is
                                    ' exactly 30 px smaller, on the same Top.
                                    If (triangle16_3.Left - 30) = ctrl2.Left And triangle16_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1


                                        Else
                                            ' Any rejection undoes the snap, re-enables the tile
                                            ' and sends it home.
                                            triangle16_3.Top = triangle16_2.Top : triangle16_3.Left = triangle16_2.Left : triangle16_3.Enabled = True : Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If
            If trg2 = 1 Then


                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls

                            If (ctrl3.Name = triangle3) Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    Call couleur_triangle()

                                    ' The lower neighbour is exactly 53 px down at the same Left,
                                    ' checked against its h side.
                                    If (triangle16_3.Top + 53) = ctrl3.Top And triangle16_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else

                                            triangle16_3.Top = triangle16_2.Top : triangle16_3.Left = triangle16_2.Left : triangle16_3.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' This is the same overlap check as in phase 1. It also runs when this phase found no
            ' anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls

                        If (ctrl4.Name = triangle4) Then


                            If ctrl4.Enabled = False Then


                                If (triangle16_3.Top = ctrl4.Top) And (triangle16_3.Left = ctrl4.Left) And ctrl4.Name <> "triangle16_3" Then

                                    triangle16_3.Enabled = True
                                    triangle16_3.Top = triangle16_2.Top
                                    triangle16_3.Left = triangle16_2.Left
                                    triangle16_3.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Row 1 pairs the anchor's g value with chiffre1d, row 2 pairs the left neighbour's d
            ' value with chiffre1g, and row 3 pairs the lower neighbour's h value with chiffre1b.
            If trg2 = 1 Then

                Dim calculseul2 As New calculseul
                calculseul2.Show()
                Timer2.Enabled = True
                valide.Text = 1
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example with chiffre1d at 2: an anchor value of 7 gives 7 - 2, and a value
                    ' of 1 gives 2 - 1.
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
                    mul = CInt(Int(2 * Rnd() + 1))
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

                ' Row 2 is filled only when the left-hand neighbour matched.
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
                        mul = CInt(Int(2 * Rnd() + 1))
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

                ' Row 3 is filled only when the lower neighbour matched.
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
                        mul = CInt(Int(2 * Rnd() + 1))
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

                ' Rows without a neighbour are blanked and disabled, as in phase 1.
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

                ' The " x" prefixes follow the same rule as in phase 1.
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
        'rotation antihoraire

        If trg1 = 0 And trg2 = 0 Then


            ' Phase 3 runs only when neither earlier phase found an anchor. It tries the tile one
            ' row above an anchor, against the anchor's h side, with colour 3 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls

                        If (ctrl.Name = triangle) Then

                            If (ctrl.Enabled = False) And (ctrl.Top < (socle1.Top - triangle1_1.Height)) Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                Call couleur_triangle()
                                ' The +53 shifts the target up one row. Example: anchor at Top
                                ' 200, Left 90 and tile at Top 150, Left 95 give 150 - 200 + 53 =
                                ' 3 and a Left difference of 5, so the tile snaps to Top 147, Left
                                ' 90.
                                If (triangle16_3.Top - ctrl.Top + 53 <= 10) And (triangle16_3.Top - ctrl.Top + 53 >= -10) And (triangle16_3.Left - ctrl.Left <= 10) And (triangle16_3.Left - ctrl.Left >= -10) Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        ' The tile sits exactly 53 px above the anchor, on the
                                        ' anchor's Left.
                                        triangle16_3.Top = ctrl.Top - 53 : triangle16_3.Left = ctrl.Left : triangle16_3.Enabled = False
                                        trg3 = 1


                                    Else
                                        triangle16_3.Top = triangle16_2.Top : triangle16_3.Left = triangle16_2.Left : Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The neighbour passes on the new row look for a left neighbour by its d side, then a
            ' right neighbour by its g side. Both set trd3 on success.
            If trg3 = 1 Then


                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls

                            If (ctrl2.Name = triangle2) Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()

                                    ' The left-hand neighbour is exactly 30 px further left on the
                                    ' same Top, and needs colour 1 or 4.
                                    If (triangle16_3.Left - 30) = ctrl2.Left And triangle16_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1


                                        Else
                                            triangle16_3.Top = triangle16_2.Top : triangle16_3.Left = triangle16_2.Left : triangle16_3.Enabled = True : Exit Sub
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

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls

                            If (ctrl3.Name = triangle3) Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    Call couleur_triangle()

                                    ' The right-hand neighbour is exactly 30 px further right on
                                    ' the same Top, and needs colour 2 or 4.
                                    If (triangle16_3.Left + 30) = ctrl3.Left And triangle16_3.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else

                                            triangle16_3.Top = triangle16_2.Top : triangle16_3.Left = triangle16_2.Left : triangle16_3.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' This is the same overlap check as in the other phases.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls

                        If (ctrl4.Name = triangle4) Then


                            If ctrl4.Enabled = False Then


                                If (triangle16_3.Top = ctrl4.Top) And (triangle16_3.Left = ctrl4.Left) And ctrl4.Name <> "triangle16_3" Then

                                    triangle16_3.Enabled = True
                                    triangle16_3.Top = triangle16_2.Top
                                    triangle16_3.Left = triangle16_2.Left
                                    triangle16_3.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Row 1 pairs the anchor's h value with chiffre1b, and row 2 pairs chiffre3d with
            ' chiffre1g. Row 3 is filled only when trh3 is 1.
            If trg3 = 1 Then

                Dim calculseul3 As New calculseul
                calculseul3.Show()
                Timer2.Enabled = True
                valide.Text = 1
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
                    mul = CInt(Int(2 * Rnd() + 1))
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

                ' Row 2 follows the same operation rules, with chiffre1g as the tile's own value.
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
                        mul = CInt(Int(2 * Rnd() + 1))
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
                        mul = CInt(Int(2 * Rnd() + 1))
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

                ' Rows without a match are blanked and disabled, as in the other phases.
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

                ' The " x" prefixes follow the same rule as in the other phases.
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
        ' The shared counter grows by one for each accepted placement and is shown in compteur.
        ' Every rejection path above exits before reaching this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        ' No phase found an anchor, so the tile returns to triangle16_2's position. Enabled is
        ' left alone because no snap disabled the tile.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle16_3.Top = triangle16_2.Top : triangle16_3.Left = triangle16_2.Left

        End If
    End Sub
End Class
