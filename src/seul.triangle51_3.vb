' Handles the mouse release on the draggable tile triangle51_3 in Panel1, deciding whether it
' lands against an already placed tile and then opening a calculseul form built from the matched
' edges. A right release only swaps the tile for triangle51_4. A left release tries three anchor
' positions in turn: to the right of a placed tile, to its left, then above it. Each anchor snaps
' the tile, checks the other edges by exact pixel offsets and refuses a spot already held by an
' odd-numbered tile. State is shared through form-level fields (couleur1/couleur,
' chiffre/chiffred/chiffreg/chiffreh, the tr flags, operation, chiffremultiple), so couleur1 or
' chiffre must be set just before couleur_triangle or chiffrage is called.
Imports AxTransPicture

Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every rejected drop puts the tile back at triangle51_2's Top and Left and returns early, so
    ''' no form opens and compteurtriangle is not raised; only a drop that reaches the end with one
    ''' anchor flag set is counted.
    ''' </summary>
    Private Sub triangle51_3_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle51_3.MouseUpEvent

        ' Button 2 swaps this tile for triangle51_4 and brings that one to the front. The placement
        ' checks below do not run after a right release.
        If e.button = 2 Then

        ' Hiding this tile before showing triangle51_4 means only one of the pair is visible at a
        ' time.
        triangle51_3.Visible = False
        triangle51_4.Visible = True
            triangle51_4.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown, but the placement logic below also runs for any
        ' button other than 2, so a middle release is tested too.
        If e.button = 1 Then

        _mouseDown = False

        End If
        ' The tr flags are form fields, so they are cleared on each release; otherwise a flag left
        ' at 1 by an earlier drop would open a form or skip an anchor search here.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers carried by this tile's own left, right and bottom edges; each is paired
        ' with the matching number of a touching tile when the operation rows are filled in.
        chiffre1g = 4
        chiffre1d = 1
        chiffre1b = 5


        ' First anchor: the tile sits 30 px to the right of a placed tile. Names triangle1_2 to
        ' triangle61_6 with an even second number are searched, and each name is matched against
        ' every control in Panel1.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Only disabled tiles count as placed, and only those whose Top lies above
                        ' socle1.Top by more than one tile height (triangle1_1.Height) can act as
                        ' the first anchor; the neighbour checks further down have no such limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8 letters of "triangle", so
                            ' "triangle12_4" gives "coul12_4d". The field name is read by
                            ' couleur_triangle, and couleur is read after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop tolerance is 10 px each way. Example: a placed tile at Left
                            ' 200, Top 100 and a drop at Left 236, Top 95 gives 236 - 230 = 6 and
                            ' 95 - 100 = -5, both within range, so it snaps.
                            If triangle51_3.Top - ctrl.Top <= 10 And triangle51_3.Top - ctrl.Top >= -10 And triangle51_3.Left - (ctrl.Left + 30) <= 10 And triangle51_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' On the right-hand anchor only colours 1 and 4 are accepted; any
                                ' other colour within snapping range rejects the whole drop at
                                ' once, even if a later tile would have matched.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffre names the same field as couleur1, and chiffrage
                                    ' leaves the value in chiffred, which is stored in chiffre2d
                                    ' for the form's first row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to exact coordinates is required, because the
                                    ' neighbour and overlap checks that follow compare positions
                                    ' with exact equality, not with the 10 px tolerance.
                                    triangle51_3.Top = ctrl.Top
                                    triangle51_3.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, both for these scans and
                                    ' for any later drop that uses it as a neighbour.
                                    triangle51_3.Enabled = (False)
                                    ' The loops keep going after a snap, so a second tile within
                                    ' range could snap the tile again and overwrite chiffre2d.
                                    trg1 = 1




                                Else

                                    ' The tile is not yet disabled on this path unless an earlier
                                    ' match in the same scan already snapped it.
                                    triangle51_3.Top = triangle51_2.Top
                                    triangle51_3.Left = triangle51_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next ctrl

            Next b
        Next a
        ' Second edge for the first anchor: a placed tile exactly 30 px to the right of the
        ' snapped position supplies the form's second row.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' This neighbour's colour is read from its "g" field, the side
                                ' facing the dropped tile's right edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality only matches because the tile was snapped in the
                                ' first scan; a neighbour offset by even 1 px is ignored, not
                                ' rejected.
                                If triangle51_3.Left + 30 = ctrl2.Left And triangle51_3.Top = ctrl2.Top Then

                                    ' Colours 1 to 4 are accepted here, a wider set than the 1 or
                                    ' 4 used for the anchor itself.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's number goes into chiffre3g and is later
                                        ' paired with this tile's chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1


                                    Else

                                        ' The tile was disabled when it snapped, so it is enabled
                                        ' again on rejection so that it can be dragged once more.
                                        triangle51_3.Top = triangle51_2.Top
                                        triangle51_3.Left = triangle51_2.Left
                                        triangle51_3.Enabled = (True)
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next ctrl2

                Next d
            Next c

        End If

        ' Third edge for the first anchor: a placed tile exactly 53 px below, at the same Left,
        ' supplies the form's third row.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' 53 px is the vertical step between rows, as 30 px is the
                                ' horizontal step between neighbours in a row.
                                If triangle51_3.Top + 53 = ctrl3.Top And triangle51_3.Left = ctrl3.Left Then
                                    ' Only colours 3 and 4 are accepted on the lower neighbour;
                                    ' anything else rejects the drop and re-enables the tile.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is shared by the first and second anchors and
                                        ' is paired with chiffre1b in row three.
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        triangle51_3.Top = triangle51_2.Top
                                        triangle51_3.Left = triangle51_2.Left
                                        triangle51_3.Enabled = (True)
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next ctrl3

                Next g
            Next f

        End If
        ' Overlap check over the odd-numbered names (_1, _3, _5): if a placed one sits exactly
        ' where the tile now is, the drop is refused. It runs before any form opens, so an
        ' overlapping drop never shows a form.
        For h = 1 To 61

            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle51_3 is itself odd-numbered and is disabled at this spot
                            ' once it has snapped, so it is excluded by name; without that test
                            ' every snapped drop would reject itself.
                            If triangle51_3.Top = ctrl4.Top And triangle51_3.Left = ctrl4.Left And ctrl4.Name <> "triangle51_3" Then
                                ' Enabled is set twice on this path; the second assignment makes
                                ' no further change.
                                triangle51_3.Enabled = True

                                triangle51_3.Top = triangle51_2.Top
                                triangle51_3.Left = triangle51_2.Left
                                triangle51_3.Enabled = True
                                Exit Sub


                            End If


                        End If


                    End If

                Next ctrl4
            Next i
        Next h

        ' A form opens only if the first anchor snapped; the neighbour flags only decide which
        ' rows get filled and which are struck out.
        If trg1 = 1 Then

            ' A new calculseul is created on each accepted drop, so several can be open at once.
            Dim calculseu1 As New calculseul()

            calculseu1.Show()
            ' valide.Text is set to "1" and Timer2 is started at the same moment, so both mark a
            ' form as pending; neither is reset in this handler.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign: 1 is "+", 2 is "-", 3 is "x", 4 is ":". Any other value
            ' leaves row one's numbers and sign unset.
            If operation = 1 Then

                calculseu1.chiffre1.Text = chiffre2d
                calculseu1.chiffre2.Text = chiffre1g
                calculseu1.signe1.Text = "+"

            ElseIf operation = 2 Then


                ' For "-" and ":" the larger number goes first. Example: chiffre2d 7 and chiffre1g
                ' 4 gives "7 - 4", while chiffre2d 3 gives "4 - 3". Equal values take the Else
                ' branch, which shows the same pair.
                If chiffre2d > chiffre1g Then
                    calculseu1.chiffre1.Text = chiffre2d
                    calculseu1.chiffre2.Text = chiffre1g
                Else
                    calculseu1.chiffre1.Text = chiffre1g
                    calculseu1.chiffre2.Text = chiffre2d
                End If
                calculseu1.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies in
                ' [1, 3) and Int gives 1 or 2. Example: Rnd 0.7 gives 2.4, then 2, which shows
                ' chiffre1g first.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then

                    calculseu1.chiffre1.Text = chiffre2d
                    calculseu1.chiffre2.Text = chiffre1g
                Else
                    calculseu1.chiffre1.Text = chiffre1g
                    calculseu1.chiffre2.Text = chiffre2d
                End If

                calculseu1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseu1.chiffre1.Text = chiffre2d
                    calculseu1.chiffre2.Text = chiffre1g
                Else
                    calculseu1.chiffre1.Text = chiffre1g
                    calculseu1.chiffre2.Text = chiffre2d
                End If


                calculseu1.signe1.Text = ":"
            End If

            ' Row two uses the same operation rules with the right neighbour's chiffre3g and this
            ' tile's chiffre1d.
            If trd1 = 1 Then

                If operation = 1 Then
                    calculseu1.chiffre3.Text = chiffre3g
                    calculseu1.chiffre4.Text = chiffre1d

                    calculseu1.signe2.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calculseu1.chiffre3.Text = chiffre3g
                        calculseu1.chiffre4.Text = chiffre1d

                    Else

                        calculseu1.chiffre3.Text = chiffre1d
                        calculseu1.chiffre4.Text = chiffre3g

                    End If

                    calculseu1.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseu1.chiffre3.Text = chiffre3g
                        calculseu1.chiffre4.Text = chiffre1d
                    Else
                        calculseu1.chiffre3.Text = chiffre1d
                        calculseu1.chiffre4.Text = chiffre3g
                    End If

                    calculseu1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseu1.chiffre3.Text = chiffre3g
                        calculseu1.chiffre4.Text = chiffre1d
                    Else
                        calculseu1.chiffre3.Text = chiffre1d
                        calculseu1.chiffre4.Text = chiffre3g
                    End If
                    calculseu1.signe2.Text = ":"

                End If
            End If

            ' Row three pairs the lower neighbour's chiffre4h with this tile's chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then
                    calculseu1.chiffre5.Text = chiffre4h
                    calculseu1.chiffre6.Text = chiffre1b

                    calculseu1.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        calculseu1.chiffre5.Text = chiffre4h
                        calculseu1.chiffre6.Text = chiffre1b

                    Else

                        calculseu1.chiffre5.Text = chiffre1b
                        calculseu1.chiffre6.Text = chiffre4h

                    End If

                    calculseu1.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseu1.chiffre5.Text = chiffre4h
                        calculseu1.chiffre6.Text = chiffre1b
                    Else
                        calculseu1.chiffre5.Text = chiffre1b
                        calculseu1.chiffre6.Text = chiffre4h
                    End If

                    calculseu1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseu1.chiffre5.Text = chiffre4h
                        calculseu1.chiffre6.Text = chiffre1b
                    Else
                        calculseu1.chiffre5.Text = chiffre1b
                        calculseu1.chiffre6.Text = chiffre4h
                    End If
                    calculseu1.signe3.Text = ":"

                End If
            End If
            ' A missing neighbour strikes its row out with "/" and disables that row's answer box,
            ' so only matched edges can be answered.
            If trd1 = 0 Then

                calculseu1.chiffre3.Text = "/"
                calculseu1.chiffre4.Text = "/"

                calculseu1.resultat2.Text = "/"
                calculseu1.resultat2.Enabled = False

            End If

            If trh1 = 0 Then

                calculseu1.chiffre5.Text = "/"
                calculseu1.chiffre6.Text = "/"


                calculseu1.resultat3.Text = "/"
                calculseu1.resultat3.Enabled = False

            End If
            ' With neither neighbour found, only row one is left, so the total box is struck out
            ' as well.
            If trd1 = 0 And trh1 = 0 Then

                calculseu1.total.Text = "/"
                calculseu1.total.Enabled = False

            End If
            ' When chiffremultiple is 1, each active operand gets the prefix nombrechiffre & " x".
            ' m1 and m2 are always filled, while m3 to m6 follow the same neighbour flags as the
            ' rows.
            If chiffremultiple = 1 Then

                calculseu1.m1.Text = nombrechiffre & " x"
                calculseu1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseu1.m3.Text = nombrechiffre & " x"
                    calculseu1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseu1.m5.Text = nombrechiffre & " x"
                    calculseu1.m6.Text = nombrechiffre & " x"


                End If

            End If

        End If

        ' Second anchor, tried only when the first did not snap: the tile sits 30 px to the left
        ' of a placed tile, whose colour comes from its "g" field.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The test is as for the first anchor, but the target Left is
                                ' ctrl.Left - 30. Example: placed Left 200, drop Left 165 gives
                                ' 165 - 170 = -5, which is in range.
                                If triangle51_3.Top - ctrl.Top <= 10 And triangle51_3.Top - ctrl.Top >= -10 And triangle51_3.Left - (ctrl.Left - 30) <= 10 And triangle51_3.Left - (ctrl.Left - 30) >= -10 Then


                                    ' Colours 1 to 4 are accepted on this side, where the
                                    ' right-hand anchor accepted only 1 or 4.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g pairs with this tile's chiffre1d in row one of
                                        ' this form.
                                        chiffre2g = chiffreg
                                        triangle51_3.Top = ctrl.Top
                                        triangle51_3.Left = ctrl.Left - 30
                                        triangle51_3.Enabled = (False)
                                        trg2 = 1
                                        ' gauche is set only by this anchor and is never cleared
                                        ' in this handler.
                                        gauche = 1

                                    Else

                                        triangle51_3.Top = triangle51_2.Top
                                        triangle51_3.Left = triangle51_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next ctrl

                Next b
            Next a
            ' Row two for the second anchor: a placed tile exactly 30 px to the left, read through
            ' its "d" field, accepting colours 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle51_3.Left - 30 = ctrl2.Left And triangle51_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' The number goes into chiffre3d, which this form
                                            ' pairs with chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else

                                            triangle51_3.Top = triangle51_2.Top
                                            triangle51_3.Left = triangle51_2.Left
                                            triangle51_3.Enabled = (True)
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next ctrl2

                    Next d
                Next c

            End If
            ' The lower neighbour check is the same as for the first anchor: exactly 53 px below,
            ' colours 3 or 4, result in chiffre4h.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle51_3.Top + 53 = ctrl3.Top And triangle51_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle51_3.Top = triangle51_2.Top
                                            triangle51_3.Left = triangle51_2.Left
                                            triangle51_3.Enabled = (True)
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next ctrl3

                    Next g
                Next f

            End If
            ' The overlap check runs again for this anchor, because the one above ran before the
            ' tile was snapped here.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_3.Top = ctrl4.Top And triangle51_3.Left = ctrl4.Left And ctrl4.Name <> "triangle51_3" Then
                                    triangle51_3.Enabled = True

                                    triangle51_3.Top = triangle51_2.Top
                                    triangle51_3.Left = triangle51_2.Left
                                    triangle51_3.Enabled = True
                                    Exit Sub


                                End If


                            End If


                        End If

                    Next ctrl4
                Next i
            Next h

            ' This form is filled like the first one, but row one is chiffre2g with chiffre1d and
            ' row two is chiffre3d with chiffre1g.
            If trg2 = 1 Then

                Dim calculseu2 As New calculseul()

                calculseu2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then

                    calculseu2.chiffre1.Text = chiffre2g
                    calculseu2.chiffre2.Text = chiffre1d
                    calculseu2.signe1.Text = "+"


                ElseIf operation = 2 Then


                    ' Larger first again for "-": chiffre2g 2 and chiffre1d 1 gives "2 - 1".
                    If chiffre2g > chiffre1d Then
                        calculseu2.chiffre1.Text = chiffre2g
                        calculseu2.chiffre2.Text = chiffre1d
                    Else
                        calculseu2.chiffre1.Text = chiffre1d
                        calculseu2.chiffre2.Text = chiffre2g
                    End If
                    calculseu2.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseu2.chiffre1.Text = chiffre2g
                        calculseu2.chiffre2.Text = chiffre1d
                    Else
                        calculseu2.chiffre1.Text = chiffre1d
                        calculseu2.chiffre2.Text = chiffre2g
                    End If

                    calculseu2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseu2.chiffre1.Text = chiffre2g
                        calculseu2.chiffre2.Text = chiffre1d
                    Else
                        calculseu2.chiffre1.Text = chiffre1d
                        calculseu2.chiffre2.Text = chiffre2g
                    End If
                    calculseu2.signe1.Text = ":"

                End If

                ' Row two is used only when a left neighbour was found while trg2 was set.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calculseu2.chiffre3.Text = chiffre3d
                        calculseu2.chiffre4.Text = chiffre1g

                        calculseu2.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculseu2.chiffre3.Text = chiffre3d
                            calculseu2.chiffre4.Text = chiffre1g

                        Else

                            calculseu2.chiffre3.Text = chiffre1g
                            calculseu2.chiffre4.Text = chiffre3d

                        End If

                        calculseu2.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseu2.chiffre3.Text = chiffre3d
                            calculseu2.chiffre4.Text = chiffre1g
                        Else
                            calculseu2.chiffre3.Text = chiffre1g
                            calculseu2.chiffre4.Text = chiffre3d
                        End If

                        calculseu2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseu2.chiffre3.Text = chiffre3d
                            calculseu2.chiffre4.Text = chiffre1g
                        Else
                            calculseu2.chiffre3.Text = chiffre1g
                            calculseu2.chiffre4.Text = chiffre3d
                        End If
                        calculseu2.signe2.Text = ":"

                    End If
                End If

                ' Row three is identical to the first anchor's, since both use chiffre4h and
                ' chiffre1b.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calculseu2.chiffre5.Text = chiffre4h
                        calculseu2.chiffre6.Text = chiffre1b

                        calculseu2.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculseu2.chiffre5.Text = chiffre4h
                            calculseu2.chiffre6.Text = chiffre1b

                        Else

                            calculseu2.chiffre5.Text = chiffre1b
                            calculseu2.chiffre6.Text = chiffre4h

                        End If

                        calculseu2.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseu2.chiffre5.Text = chiffre4h
                            calculseu2.chiffre6.Text = chiffre1b
                        Else
                            calculseu2.chiffre5.Text = chiffre1b
                            calculseu2.chiffre6.Text = chiffre4h
                        End If

                        calculseu2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseu2.chiffre5.Text = chiffre4h
                            calculseu2.chiffre6.Text = chiffre1b
                        Else
                            calculseu2.chiffre5.Text = chiffre1b
                            calculseu2.chiffre6.Text = chiffre4h
                        End If
                        calculseu2.signe3.Text = ":"

                    End If
                End If
                ' Rows without a neighbour are struck out as in the first form, and total is
                ' struck out when only row one remains.
                If trd2 = 0 Then

                    calculseu2.chiffre3.Text = "/"
                    calculseu2.chiffre4.Text = "/"

                    calculseu2.resultat2.Text = "/"
                    calculseu2.resultat2.Enabled = False

                End If

                If trh2 = 0 Then

                    calculseu2.chiffre5.Text = "/"
                    calculseu2.chiffre6.Text = "/"


                    calculseu2.resultat3.Text = "/"
                    calculseu2.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then

                    calculseu2.total.Text = "/"
                    calculseu2.total.Enabled = False

                End If
                ' The nombrechiffre prefixes follow trd2 and trh2 here.
                If chiffremultiple = 1 Then

                    calculseu2.m1.Text = nombrechiffre & " x"
                    calculseu2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseu2.m3.Text = nombrechiffre & " x"
                        calculseu2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseu2.m5.Text = nombrechiffre & " x"
                        calculseu2.m6.Text = nombrechiffre & " x"


                    End If

                End If

            End If
        End If

        ' Third anchor, tried only when neither side anchor snapped: the tile sits 53 px above a
        ' placed tile at the same Left, and that tile's colour comes from its "h" field.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Here Top - ctrl.Top + 53 must lie within 10 px of zero. Example:
                                ' placed Top 300, drop Top 250 gives 250 - 300 + 53 = 3, so it
                                ' snaps to Top 247.
                                If triangle51_3.Top - ctrl.Top + 53 <= 10 And triangle51_3.Top - ctrl.Top + 53 >= -10 And triangle51_3.Left - ctrl.Left <= 10 And triangle51_3.Left - ctrl.Left >= -10 Then
                                    ' Only colours 3 or 4 are accepted for this anchor.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h pairs with this tile's chiffre1b, since the
                                        ' tile's bottom edge meets the placed tile.
                                        chiffre2h = chiffreh
                                        triangle51_3.Top = ctrl.Top - 53
                                        triangle51_3.Left = ctrl.Left

                                        triangle51_3.Enabled = (False)
                                        trg3 = 1
                                    Else

                                        triangle51_3.Top = triangle51_2.Top
                                        triangle51_3.Left = triangle51_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If

                    Next ctrl

                Next b
            Next a
            ' Left-neighbour check for the third anchor: exactly 30 px to the left, "d" field,
            ' colours 1 or 4, result in chiffre3d, which fills row two.
            If trg3 = 1 Then
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle51_3.Left - 30 = ctrl2.Left And triangle51_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else

                                            triangle51_3.Top = triangle51_2.Top
                                            triangle51_3.Left = triangle51_2.Left
                                            triangle51_3.Enabled = (True)
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next ctrl2

                    Next d
                Next c

            End If
            ' Right-neighbour check for the third anchor: exactly 30 px to the right, colour from
            ' the "g" field, colours 1 to 4 accepted; a match also sets trd3 and stores chiffreg
            ' in chiffre3g.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle51_3.Left + 30 = ctrl3.Left And triangle51_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle51_3.Top = triangle51_2.Top
                                            triangle51_3.Left = triangle51_2.Left
                                            triangle51_3.Enabled = (True)
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next ctrl3

                    Next g
                Next f


            End If
            ' The overlap check is repeated for the position snapped by this anchor.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_3.Top = ctrl4.Top And triangle51_3.Left = ctrl4.Left And ctrl4.Name <> "triangle51_3" Then
                                    triangle51_3.Enabled = True

                                    triangle51_3.Top = triangle51_2.Top
                                    triangle51_3.Left = triangle51_2.Left
                                    triangle51_3.Enabled = True
                                    Exit Sub


                                End If


                            End If


                        End If

                    Next ctrl4
                Next i
            Next h
            ' This form's row one is chiffre2h with chiffre1b, and row two is chiffre3d with
            ' chiffre1g.
            If trg3 = 1 Then

                Dim calculseu3 As New calculseul()
                calculseu3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then

                    calculseu3.chiffre1.Text = chiffre2h
                    calculseu3.chiffre2.Text = chiffre1b
                    calculseu3.signe1.Text = "+"


                ElseIf operation = 2 Then


                    If chiffre2h > chiffre1b Then
                        calculseu3.chiffre1.Text = chiffre2h
                        calculseu3.chiffre2.Text = chiffre1b
                    Else
                        calculseu3.chiffre1.Text = chiffre1b
                        calculseu3.chiffre2.Text = chiffre2h
                    End If
                    calculseu3.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseu3.chiffre1.Text = chiffre2h
                        calculseu3.chiffre2.Text = chiffre1b
                    Else
                        calculseu3.chiffre1.Text = chiffre1b
                        calculseu3.chiffre2.Text = chiffre2h
                    End If

                    calculseu3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseu3.chiffre1.Text = chiffre2h
                        calculseu3.chiffre2.Text = chiffre1b
                    Else
                        calculseu3.chiffre1.Text = chiffre1b
                        calculseu3.chiffre2.Text = chiffre2h
                    End If
                    calculseu3.signe1.Text = ":"

                End If

                ' Row two appears only when trd3 was set by one of the two neighbour scans above.
                If trd3 = 1 Then

                    If operation = 1 Then
                        calculseu3.chiffre3.Text = chiffre3d
                        calculseu3.chiffre4.Text = chiffre1g

                        calculseu3.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculseu3.chiffre3.Text = chiffre3d
                            calculseu3.chiffre4.Text = chiffre1g

                        Else

                            calculseu3.chiffre3.Text = chiffre1g
                            calculseu3.chiffre4.Text = chiffre3d

                        End If

                        calculseu3.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseu3.chiffre3.Text = chiffre3d
                            calculseu3.chiffre4.Text = chiffre1g
                        Else
                            calculseu3.chiffre3.Text = chiffre1g
                            calculseu3.chiffre4.Text = chiffre3d
                        End If

                        calculseu3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseu3.chiffre3.Text = chiffre3d
                            calculseu3.chiffre4.Text = chiffre1g
                        Else
                            calculseu3.chiffre3.Text = chiffre1g
                            calculseu3.chiffre4.Text = chiffre3d
                        End If
                        calculseu3.signe2.Text = ":"

                    End If
                End If

                ' Row three pairs chiffre4h with chiffre1b and depends on trh3, which is cleared
                ' at the start of the handler.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calculseu3.chiffre5.Text = chiffre4h
                        calculseu3.chiffre6.Text = chiffre1b

                        calculseu3.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculseu3.chiffre5.Text = chiffre4h
                            calculseu3.chiffre6.Text = chiffre1b

                        Else

                            calculseu3.chiffre5.Text = chiffre1b
                            calculseu3.chiffre6.Text = chiffre4h

                        End If

                        calculseu3.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseu3.chiffre5.Text = chiffre4h
                            calculseu3.chiffre6.Text = chiffre1b
                        Else
                            calculseu3.chiffre5.Text = chiffre1b
                            calculseu3.chiffre6.Text = chiffre4h
                        End If

                        calculseu3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseu3.chiffre5.Text = chiffre4h
                            calculseu3.chiffre6.Text = chiffre1b
                        Else
                            calculseu3.chiffre5.Text = chiffre1b
                            calculseu3.chiffre6.Text = chiffre4h
                        End If
                        calculseu3.signe3.Text = ":"

                    End If

                End If
                ' Rows are struck out and the total disabled by the same rules as in the other two
                ' forms.
                If trd3 = 0 Then

                    calculseu3.chiffre3.Text = "/"
                    calculseu3.chiffre4.Text = "/"

                    calculseu3.resultat2.Text = "/"
                    calculseu3.resultat2.Enabled = False

                End If

                If trh3 = 0 Then

                    calculseu3.chiffre5.Text = "/"
                    calculseu3.chiffre6.Text = "/"


                    calculseu3.resultat3.Text = "/"
                    calculseu3.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then

                    calculseu3.total.Text = "/"
                    calculseu3.total.Enabled = False

                End If
                ' The nombrechiffre prefixes follow trd3 and trh3.
                If chiffremultiple = 1 Then

                    calculseu3.m1.Text = nombrechiffre & " x"
                    calculseu3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseu3.m3.Text = nombrechiffre & " x"
                        calculseu3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseu3.m5.Text = nombrechiffre & " x"
                        calculseu3.m6.Text = nombrechiffre & " x"


                    End If

                End If
            End If

        End If

        ' Only a drop that snapped and passed every check reaches this point, so compteurtriangle
        ' counts accepted placements and compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' A drop that matched no anchor at all goes back to triangle51_2's position. This differs
        ' from rejections, which returned earlier through Exit Sub.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle51_3.Top = triangle51_2.Top
            triangle51_3.Left = triangle51_2.Left
        End If

    End Sub
End Class
