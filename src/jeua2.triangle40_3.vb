' Handles the mouse release on the triangle40_3 tile: a right click swaps it for triangle40_4, and
' any other release tries to snap it beside a placed tile in Panel1. Three anchoring attempts run
' in order: to the right of a placed tile, then to its left, then above it, each later one only if
' the earlier ones found no anchor. After an anchor, exact neighbours on the remaining sides
' (right and below, left and below, or left and right) are checked for a matching couleur value. A
' wrong couleur, or landing exactly on another placed tile, sends the tile back onto
' triangle40_2's position and ends the handler. On success a new calculseul form is shown with one
' operand pair per touching edge, built from values read through chiffrage, and the compteur label
' is incremented.
Option Explicit On
Imports System.Media
Imports System.Math
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle40_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle40_3.MouseUpEvent
        ' A right click swaps this tile for triangle40_4 and brings it to the front. The placement
        ' checks below do not run for triangle40_3.
        If e.button = vbRightButton Then
            triangle40_3.Visible = False
            triangle40_4.Visible = True
            triangle40_4.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; a middle or other release leaves it as it was but
        ' still runs all the placement checks below.
        If e.button = vbLeftButton Then
            _mouseDown = False
        End If
        ' trg1, trg2 and trg3 record which of the three anchoring attempts snapped the tile, and
        ' the trd and trh flags record extra neighbours found for that attempt. All are cleared on
        ' every release so values left from an earlier drop cannot select a branch or fill the
        ' form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The tile's own three edge values, reassigned on every release: chiffre1g is paired with
        ' a neighbour on the tile's left, chiffre1d with one on its right, and chiffre1b with one
        ' 53 pixels below it.
        chiffre1g = 8
        chiffre1d = 8
        chiffre1b = 7
        ' Builds the names triangle1_2 to triangle61_6 with even suffixes only, 61 × 3 = 183
        ' names, and scans every control in Panel1 for each one. This tile's own suffix is 3, so
        ' it is not tested against itself here.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2



                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed tiles, which matches this handler
                        ' disabling a tile once it snaps. A placed tile whose Top is not above
                        ' socle1.Top minus triangle1_1.Height cannot serve as the first anchor.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so for
                            ' "triangle12_4" the suffix is "12_4" and couleur1 becomes
                            ' "coul12_4d"; the length 12 just takes the rest of the string.
                            couleur1 = "coul" & (Mid(triangle, 9, 12)) & "d"
                            ' The test below reads couleur after this call, so couleur_triangle is
                            ' expected to leave in couleur the value for the tile and edge named
                            ' by couleur1.
                            Call couleur_triangle()
                            ' Snap window of ±10 pixels around the spot 30 pixels right of the
                            ' placed tile. With ctrl at Left 100, Top 200, a drop at Left 135, Top
                            ' 205 gives 135−130 = 5 and 205−200 = 5, so it snaps to (130, 200); a
                            ' drop at Left 142 gives 12 and is ignored.
                            If triangle40_3.Top - ctrl.Top <= 10 And triangle40_3.Top - ctrl.Top >= -10 And ((triangle40_3.Left) - (ctrl.Left + 30) <= 10 And (triangle40_3.Left) - (ctrl.Left + 30) >= -10) Then
                                ' Only couleur 2 or 4 on the anchor's edge accepts the tile. Any
                                ' other value sends it home and ends the handler at once, even if
                                ' another placed tile in range would have matched.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & (Mid(triangle, 9, 12)) & "d"
                                    ' chiffrage is called with chiffre naming the same tile and
                                    ' edge as couleur1, and its result is read back from chiffred
                                    ' into chiffre2d for the first row of the form.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Moves the tile to the exact anchor coordinates so the later
                                    ' neighbour searches can use strict equality. Disabling it
                                    ' marks it as placed, the same state these searches use to
                                    ' recognise placed tiles.
                                    triangle40_3.Top = ctrl.Top
                                    triangle40_3.Left = ctrl.Left + 30
                                    triangle40_3.Enabled = False
                                    ' The loops keep running after a snap, so any later candidate
                                    ' is tested against the tile's new, snapped position.
                                    trg1 = 1
                                Else
                                    ' Returning onto triangle40_2's position leaves Enabled
                                    ' unchanged here, unlike the neighbour mismatches below, which
                                    ' also re-enable the tile.
                                    triangle40_3.Top = triangle40_2.Top
                                    triangle40_3.Left = triangle40_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Looks for a placed tile exactly 30 pixels to the right of the snapped tile at the same
        ' Top. A tile that is not there simply leaves trd1 at 0.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2



                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                Call couleur_triangle()
                                If triangle40_3.Left + 30 = ctrl2.Left And triangle40_3.Top = ctrl2.Top Then
                                    ' The right neighbour's edge must have couleur 1 or 4. A
                                    ' mismatch undoes the snap completely: position back to
                                    ' triangle40_2 and Enabled restored, so the tile is no longer
                                    ' marked as placed.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                        Call chiffrage()
                                        ' chiffre3g is later paired with the tile's chiffre1d in
                                        ' the second form row.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle40_3.Top = triangle40_2.Top
                                        triangle40_3.Left = triangle40_2.Left
                                        triangle40_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If


        ' Looks for a placed tile directly below: same Left and a Top exactly 53 pixels greater,
        ' for example tile Top 200 and neighbour Top 253.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2



                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                Call couleur_triangle()

                                If triangle40_3.Top + 53 = ctrl3.Top And triangle40_3.Left = ctrl3.Left Then

                                    ' The lower tile's edge must have couleur 3 or 4; its
                                    ' chiffrage result goes to chiffre4h for the third form row.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle40_3.Top = triangle40_2.Top
                                        triangle40_3.Left = triangle40_2.Left
                                        triangle40_3.Enabled = True
                                        Exit Sub


                                    End If
                                End If
                            End If
                        End If
                    Next
                Next


            Next
        End If


        ' Overlap check using the odd suffixes 1, 3 and 5. It runs whether or not trg1 was set,
        ' and it sends the tile home if a placed tile sits at exactly the same Top and Left. The
        ' name test is needed because h = 40, i = 3 produces "triangle40_3", this very tile, which
        ' is disabled once snapped.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle40_3.Top = ctrl4.Top And triangle40_3.Left = ctrl4.Left And ctrl4.Name <> "triangle40_3" Then
                                triangle40_3.Enabled = True
                                triangle40_3.Top = triangle40_2.Top
                                triangle40_3.Left = triangle40_2.Left
                                triangle40_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next


        ' The calculation form appears only when the first attempt anchored the tile. Each
        ' qualifying release creates and shows a fresh calculseul instance.
        If trg1 = 1 Then
            Dim calculseul5 As New calculseul()
            calculseul5.Show()

            ' operation selects the sign, 1 to 4 giving +, −, × and :. For any other value the
            ' three operand rows are not written here.
            If operation = 1 Then
                calculseul5.chiffre1.Text = chiffre2d
                calculseul5.chiffre2.Text = chiffre1g
                calculseul5.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first so the result is not negative. With
                ' chiffre2d = 3 and chiffre1g = 8, 3 > 8 is false and the row reads 8 − 3. On
                ' equal values the Else branch puts the tile's own value first.
                If chiffre2d > chiffre1g Then
                    calculseul5.chiffre1.Text = chiffre2d
                    calculseul5.chiffre2.Text = chiffre1g
                Else
                    calculseul5.chiffre1.Text = chiffre1g
                    calculseul5.chiffre2.Text = chiffre2d
                End If
                calculseul5.signe1.Text = "-"
            ElseIf operation = 3 Then


                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. This picks the order of the two factors at random, reseeded from the timer
                ' on each call.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul5.chiffre1.Text = chiffre2d
                    calculseul5.chiffre2.Text = chiffre1g
                Else
                    calculseul5.chiffre1.Text = chiffre1g
                    calculseul5.chiffre2.Text = chiffre2d
                End If
                calculseul5.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the pair the same way as subtraction, larger value first.
                ' Nothing here checks that the division comes out exact.
                If chiffre2d > chiffre1g Then
                    calculseul5.chiffre1.Text = chiffre2d
                    calculseul5.chiffre2.Text = chiffre1g
                Else
                    calculseul5.chiffre1.Text = chiffre1g
                    calculseul5.chiffre2.Text = chiffre2d
                End If
                calculseul5.signe1.Text = ":"
            End If
            ' The second row is filled only when a right-hand neighbour was matched. Its pair is
            ' that neighbour's chiffre3g against this tile's chiffre1d, with the same ordering
            ' rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul5.chiffre3.Text = chiffre3g
                    calculseul5.chiffre4.Text = chiffre1d
                    calculseul5.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul5.chiffre3.Text = chiffre3g
                        calculseul5.chiffre4.Text = chiffre1d
                    Else
                        calculseul5.chiffre3.Text = chiffre1d
                        calculseul5.chiffre4.Text = chiffre3g
                    End If
                    calculseul5.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul5.chiffre3.Text = chiffre3g
                        calculseul5.chiffre4.Text = chiffre1d
                    Else
                        calculseul5.chiffre3.Text = chiffre1d
                        calculseul5.chiffre4.Text = chiffre3g
                    End If
                    calculseul5.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul5.chiffre3.Text = chiffre3g
                        calculseul5.chiffre4.Text = chiffre1d
                    Else
                        calculseul5.chiffre3.Text = chiffre1d
                        calculseul5.chiffre4.Text = chiffre3g
                    End If
                    calculseul5.signe2.Text = ":"
                End If

            End If

            ' The third row pairs the lower neighbour's chiffre4h with the tile's chiffre1b, again
            ' only when that neighbour was found.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul5.chiffre5.Text = chiffre4h
                    calculseul5.chiffre6.Text = chiffre1b
                    calculseul5.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul5.chiffre5.Text = chiffre4h
                        calculseul5.chiffre6.Text = chiffre1b
                    Else
                        calculseul5.chiffre5.Text = chiffre1b
                        calculseul5.chiffre6.Text = chiffre4h
                    End If
                    calculseul5.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul5.chiffre5.Text = chiffre4h
                        calculseul5.chiffre6.Text = chiffre1b
                    Else
                        calculseul5.chiffre5.Text = chiffre1b
                        calculseul5.chiffre6.Text = chiffre4h
                    End If
                    calculseul5.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul5.chiffre5.Text = chiffre4h
                        calculseul5.chiffre6.Text = chiffre1b
                    Else
                        calculseul5.chiffre5.Text = chiffre1b
                        calculseul5.chiffre6.Text = chiffre4h
                    End If
                    calculseul5.signe3.Text = ":"
                End If
            End If


            ' Rows with no matched neighbour show "/" in both operands and the result box. The box
            ' is disabled so it cannot be filled in.
            If trd1 = 0 Then
                calculseul5.chiffre3.Text = "/"
                calculseul5.chiffre4.Text = "/"
                calculseul5.resultat2.Text = "/"
                calculseul5.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul5.chiffre5.Text = "/"
                calculseul5.chiffre6.Text = "/"
                calculseul5.resultat3.Text = "/"
                calculseul5.resultat3.Enabled = False
            End If
            ' The total box is disabled only when neither extra row is present, leaving just the
            ' first operation.
            If trd1 = 0 And trh1 = 0 Then
                calculseul5.total.Text = "/"
                calculseul5.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each operand present gets the multiplier label
            ' nombrechiffre followed by " x". Rows 2 and 3 get it only if their neighbour was
            ' matched.
            If chiffremultiple = 1 Then
                calculseul5.m1.Text = nombrechiffre & " x"
                calculseul5.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul5.m3.Text = nombrechiffre & " x"
                    calculseul5.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul5.m5.Text = nombrechiffre & " x"
                    calculseul5.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If



        ' Second attempt, tried only when the first did not anchor: snap the tile to the left of a
        ' placed tile, matching against that tile's g-suffixed edge instead of its d edge.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "g"
                                Call couleur_triangle()
                                ' Same ±10 window, centred 30 pixels left of the placed tile. With
                                ' ctrl.Left = 100, a drop at Left 65 gives 65 − 70 = −5 and snaps
                                ' to Left 70.
                                If triangle40_3.Top - ctrl.Top <= 10 And triangle40_3.Top - ctrl.Top >= -10 And ((triangle40_3.Left) - (ctrl.Left - 30) <= 10 And (triangle40_3.Left) - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle40_3.Top = ctrl.Top
                                        triangle40_3.Left = ctrl.Left - 30
                                        triangle40_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this left-side anchor.
                                        gauche = 1
                                    Else
                                        triangle40_3.Top = triangle40_2.Top
                                        triangle40_3.Left = triangle40_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next




            ' The other side is now the left: a placed tile exactly 30 pixels to the left, whose d
            ' edge needs couleur 2 or 4. Its value becomes chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2


                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    Call couleur_triangle()

                                    If triangle40_3.Left - 30 = ctrl2.Left And triangle40_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle40_3.Top = triangle40_2.Top
                                            triangle40_3.Left = triangle40_2.Left
                                            triangle40_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If


            ' Lower neighbour check, identical to the first attempt's but recorded in trh2. It
            ' writes the same chiffre4h field.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2


                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                    Call couleur_triangle()

                                    If triangle40_3.Top + 53 = ctrl3.Top And triangle40_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle40_3.Top = triangle40_2.Top
                                            triangle40_3.Left = triangle40_2.Left
                                            triangle40_3.Enabled = True
                                            Exit Sub


                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If


            ' Same exact-overlap check as after the first attempt, now run after a left-side snap
            ' or with no snap at all.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle40_3.Top = ctrl4.Top And triangle40_3.Left = ctrl4.Left And ctrl4.Name <> "triangle40_3" Then
                                    triangle40_3.Enabled = True
                                    triangle40_3.Top = triangle40_2.Top
                                    triangle40_3.Left = triangle40_2.Left
                                    triangle40_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' The first row pairs the anchor's chiffre2g with the tile's chiffre1d, since the
            ' anchor sits on the tile's right. The second row pairs the left neighbour's chiffre3d
            ' with chiffre1g.
            If trg2 = 1 Then
                Dim calculseul5 As New calculseul()
                calculseul5.Show()

                If operation = 1 Then
                    calculseul5.chiffre1.Text = chiffre2g
                    calculseul5.chiffre2.Text = chiffre1d
                    calculseul5.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul5.chiffre1.Text = chiffre2g
                        calculseul5.chiffre2.Text = chiffre1d
                    Else
                        calculseul5.chiffre1.Text = chiffre1d
                        calculseul5.chiffre2.Text = chiffre2g
                    End If
                    calculseul5.signe1.Text = "-"
                ElseIf operation = 3 Then


                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul5.chiffre1.Text = chiffre2g
                        calculseul5.chiffre2.Text = chiffre1d
                    Else
                        calculseul5.chiffre1.Text = chiffre1d
                        calculseul5.chiffre2.Text = chiffre2g
                    End If
                    calculseul5.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul5.chiffre1.Text = chiffre2g
                        calculseul5.chiffre2.Text = chiffre1d
                    Else
                        calculseul5.chiffre1.Text = chiffre1d
                        calculseul5.chiffre2.Text = chiffre2g
                    End If
                    calculseul5.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul5.chiffre3.Text = chiffre3d
                        calculseul5.chiffre4.Text = chiffre1g
                        calculseul5.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul5.chiffre3.Text = chiffre3d
                            calculseul5.chiffre4.Text = chiffre1g
                        Else
                            calculseul5.chiffre3.Text = chiffre1g
                            calculseul5.chiffre4.Text = chiffre3d
                        End If
                        calculseul5.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul5.chiffre3.Text = chiffre3d
                            calculseul5.chiffre4.Text = chiffre1g
                        Else
                            calculseul5.chiffre3.Text = chiffre1g
                            calculseul5.chiffre4.Text = chiffre3d
                        End If
                        calculseul5.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul5.chiffre3.Text = chiffre3d
                            calculseul5.chiffre4.Text = chiffre1g
                        Else
                            calculseul5.chiffre3.Text = chiffre1g
                            calculseul5.chiffre4.Text = chiffre3d
                        End If
                        calculseul5.signe2.Text = ":"
                    End If

                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul5.chiffre5.Text = chiffre4h
                        calculseul5.chiffre6.Text = chiffre1b
                        calculseul5.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul5.chiffre5.Text = chiffre4h
                            calculseul5.chiffre6.Text = chiffre1b
                        Else
                            calculseul5.chiffre5.Text = chiffre1b
                            calculseul5.chiffre6.Text = chiffre4h
                        End If
                        calculseul5.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul5.chiffre5.Text = chiffre4h
                            calculseul5.chiffre6.Text = chiffre1b
                        Else
                            calculseul5.chiffre5.Text = chiffre1b
                            calculseul5.chiffre6.Text = chiffre4h
                        End If
                        calculseul5.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul5.chiffre5.Text = chiffre4h
                            calculseul5.chiffre6.Text = chiffre1b
                        Else
                            calculseul5.chiffre5.Text = chiffre1b
                            calculseul5.chiffre6.Text = chiffre4h
                        End If
                        calculseul5.signe3.Text = ":"
                    End If
                End If


                ' Placeholder and disabling logic as in the first attempt, driven by trd2 and
                ' trh2.
                If trd2 = 0 Then
                    calculseul5.chiffre3.Text = "/"
                    calculseul5.chiffre4.Text = "/"
                    calculseul5.resultat2.Text = "/"
                    calculseul5.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul5.chiffre5.Text = "/"
                    calculseul5.chiffre6.Text = "/"
                    calculseul5.resultat3.Text = "/"
                    calculseul5.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul5.total.Text = "/"
                    calculseul5.total.Enabled = False

                End If

                If chiffremultiple = 1 Then
                    calculseul5.m1.Text = nombrechiffre & " x"
                    calculseul5.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul5.m3.Text = nombrechiffre & " x"
                        calculseul5.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul5.m5.Text = nombrechiffre & " x"
                        calculseul5.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If

        ' Third attempt, only when neither side anchor worked: snap the tile above a placed tile,
        ' matching against that tile's h-suffixed edge with couleur 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "h"
                                Call couleur_triangle()
                                ' The tile must sit about 53 pixels above the placed tile. With
                                ' ctrl.Top = 300, a drop at Top 250 gives 250 − 300 + 53 = 3,
                                ' which is inside ±10, and Left must also be within ±10.
                                If triangle40_3.Top - ctrl.Top + 53 <= 10 And triangle40_3.Top - ctrl.Top + 53 >= -10 And triangle40_3.Left - ctrl.Left <= 10 And triangle40_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snaps to exactly 53 pixels above and the same Left, e.g.
                                        ' Top 247 for an anchor at Top 300.
                                        triangle40_3.Top = ctrl.Top - 53
                                        triangle40_3.Left = ctrl.Left
                                        triangle40_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle40_3.Top = triangle40_2.Top
                                        triangle40_3.Left = triangle40_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the tile anchored from below, the extra neighbours are on both sides. First
            ' comes a tile 30 pixels to the left, whose d edge needs couleur 2 or 4 and whose
            ' value goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    Call couleur_triangle()
                                    If triangle40_3.Left - 30 = ctrl2.Left And triangle40_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle40_3.Top = triangle40_2.Top
                                            triangle40_3.Left = triangle40_2.Left
                                            triangle40_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Then a tile 30 pixels to the right, whose g edge needs couleur 1 or 4. Its value
            ' goes to chiffre3g, and it sets the same trd3 flag.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                    Call couleur_triangle()

                                    If triangle40_3.Left + 30 = ctrl3.Left And triangle40_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle40_3.Top = triangle40_2.Top
                                            triangle40_3.Left = triangle40_2.Left
                                            triangle40_3.Enabled = True
                                            Exit Sub


                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' Overlap check once more, now for the above-anchor or no-anchor case. A hit still
            ' returns the tile to triangle40_2's position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle40_3.Top = ctrl4.Top And triangle40_3.Left = ctrl4.Left And ctrl4.Name <> "triangle40_3" Then
                                    triangle40_3.Enabled = True
                                    triangle40_3.Top = triangle40_2.Top
                                    triangle40_3.Left = triangle40_2.Left
                                    triangle40_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' The first row pairs the lower anchor's chiffre2h with the tile's chiffre1b. The
            ' remaining rows follow the same operation, ordering and placeholder rules as the
            ' other two attempts.
            If trg3 = 1 Then
                Dim calculseul5 = New calculseul()
                calculseul5.Show()
                If operation = 1 Then
                    calculseul5.chiffre1.Text = chiffre2h
                    calculseul5.chiffre2.Text = chiffre1b
                    calculseul5.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul5.chiffre1.Text = chiffre2h
                        calculseul5.chiffre2.Text = chiffre1b
                    Else
                        calculseul5.chiffre1.Text = chiffre1b
                        calculseul5.chiffre2.Text = chiffre2h
                    End If
                    calculseul5.signe1.Text = "-"
                ElseIf operation = 3 Then


                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul5.chiffre1.Text = chiffre2h
                        calculseul5.chiffre2.Text = chiffre1b
                    Else
                        calculseul5.chiffre1.Text = chiffre1b
                        calculseul5.chiffre2.Text = chiffre2h
                    End If
                    calculseul5.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul5.chiffre1.Text = chiffre2h
                        calculseul5.chiffre2.Text = chiffre1b
                    Else
                        calculseul5.chiffre1.Text = chiffre1b
                        calculseul5.chiffre2.Text = chiffre2h
                    End If
                    calculseul5.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul5.chiffre3.Text = chiffre3d
                        calculseul5.chiffre4.Text = chiffre1g
                        calculseul5.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul5.chiffre3.Text = chiffre3d
                            calculseul5.chiffre4.Text = chiffre1g
                        Else
                            calculseul5.chiffre3.Text = chiffre1g
                            calculseul5.chiffre4.Text = chiffre3d
                        End If
                        calculseul5.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul5.chiffre3.Text = chiffre3d
                            calculseul5.chiffre4.Text = chiffre1g
                        Else
                            calculseul5.chiffre3.Text = chiffre1g
                            calculseul5.chiffre4.Text = chiffre3d
                        End If
                        calculseul5.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul5.chiffre3.Text = chiffre3d
                            calculseul5.chiffre4.Text = chiffre1g
                        Else
                            calculseul5.chiffre3.Text = chiffre1g
                            calculseul5.chiffre4.Text = chiffre3d
                        End If
                        calculseul5.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul5.chiffre5.Text = chiffre4h
                        calculseul5.chiffre6.Text = chiffre1b
                        calculseul5.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul5.chiffre5.Text = chiffre4h
                            calculseul5.chiffre6.Text = chiffre1b
                        Else
                            calculseul5.chiffre5.Text = chiffre1b
                            calculseul5.chiffre6.Text = chiffre4h
                        End If
                        calculseul5.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul5.chiffre5.Text = chiffre4h
                            calculseul5.chiffre6.Text = chiffre1b
                        Else
                            calculseul5.chiffre5.Text = chiffre1b
                            calculseul5.chiffre6.Text = chiffre4h
                        End If
                        calculseul5.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul5.chiffre5.Text = chiffre4h
                            calculseul5.chiffre6.Text = chiffre1b
                        Else
                            calculseul5.chiffre5.Text = chiffre1b
                            calculseul5.chiffre6.Text = chiffre4h
                        End If
                        calculseul5.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    calculseul5.chiffre3.Text = "/"
                    calculseul5.chiffre4.Text = "/"
                    calculseul5.resultat2.Text = "/"
                    calculseul5.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul5.chiffre5.Text = "/"
                    calculseul5.chiffre6.Text = "/"
                    calculseul5.resultat3.Text = "/"
                    calculseul5.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul5.total.Text = "/"
                    calculseul5.total.Enabled = False

                End If
                If chiffremultiple = 1 Then
                    calculseul5.m1.Text = nombrechiffre & " x"
                    calculseul5.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul5.m3.Text = nombrechiffre & " x"
                        calculseul5.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul5.m5.Text = nombrechiffre & " x"
                        calculseul5.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If
        ' The counter grows by one only when some attempt anchored the tile and no early Exit Sub
        ' ran. It is shown in the compteur label.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' With no anchor at all, the tile goes back onto triangle40_2's position. Enabled was not
        ' cleared on this path, so it stays as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle40_3.Top = triangle40_2.Top
            triangle40_3.Left = triangle40_2.Left
        End If

    End Sub

End Class
