' Handles releasing the mouse on the triangle7_3 tile in Panel1. It tries to snap the tile beside
' or above a tile that is already placed, checks the colour codes of each edge that meets another
' tile, and on success opens a calculseul form with up to three arithmetic rows. Three placement
' passes are tried in order, each only when the earlier ones found no anchor: triangle7_3 30 px to
' the right of a placed tile, 30 px to its left, then 53 px above it. Everything flows through
' form-level fields shared with couleur_triangle and chiffrage: a name goes into couleur1 or
' chiffre before the call, and couleur, chiffred, chiffreg or chiffreh is read after it. A
' rejected drop sends the tile back to triangle7_2's position, while a snap increments
' compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every Exit Sub below leaves the tile at triangle7_2's coordinates and skips both the
    ''' calculseul form and the counter, so a drop only counts when it reaches the end of the
    ''' handler with one of trg1, trg2 or trg3 set.
    ''' </summary>
    Private Sub triangle7_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle7_3.MouseUpEvent
        ' Right button (2) swaps triangle7_4 in for this tile. The placement checks below do not run
        ' for triangle7_3.
        If e.button = 2 Then
            triangle7_3.Visible = False
            triangle7_4.Visible = True
            ' Raising triangle7_4 in the z-order keeps it drawn above the other Panel1 controls
            ' that overlap the same spot.
            triangle7_4.BringToFront()
            Exit Sub

        End If

        ' Only the left button clears _mouseDown. Any button other than 2 still falls through to
        ' the placement checks below.
        If e.button = 1 Then
            _mouseDown = False

        End If
        ' These nine flags record, for each pass (1 = right of an anchor, 2 = left of it, 3 =
        ' above it), whether the anchor (trg), a side neighbour (trd) and the tile below (trh)
        ' matched. They must be zeroed on every release because passes 2 and 3 run only while the
        ' earlier trg flags are 0, and the final counter and return-home steps read them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers for this tile's edges. In the calculseul rows, chiffre1g is paired with a
        ' value read from a tile 30 px to its left, chiffre1d with one 30 px to its right, and
        ' chiffre1b with one 53 px below or under it.
        chiffre1g = 2
        chiffre1d = 3
        chiffre1b = 5
        ' Pass 1 builds every name triangle1_2 through triangle61_6 with an even second index (61
        ' × 3 = 183 names) and compares each against every control in Panel1. Only disabled
        ' controls count as placed anchors, and only those whose Top is above socle1.Top minus one
        ' tile height.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the suffix: for triangle12_4 this gives "coul12_4d". The trailing
                            ' letter chooses which edge's code is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle works from the shared couleur1 field, and couleur
                            ' is tested right after it. Every scan in this handler therefore
                            ' assigns couleur1 immediately before the call.
                            couleur_triangle()

                            ' Tolerance window of ±10 px on both axes around the spot 30 px right
                            ' of the anchor. Example: anchor at Left 100, Top 200 gives a target
                            ' of (130, 200); a tile dropped at (137, 195) differs by 7 and -5, so
                            ' it snaps.
                            If (triangle7_3.Top - ctrl.Top <= 10 And triangle7_3.Top - ctrl.Top >= -10 And triangle7_3.Left - (ctrl.Left + 30) <= 10 And triangle7_3.Left - (ctrl.Left + 30) >= -10) Then
                                ' The anchor's d code must be 1 or 4. chiffrage is fed the same
                                ' kind of name through chiffre, and its chiffred result becomes
                                ' the row-1 operand that faces chiffre1g.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle7_3.Top = ctrl.Top
                                    triangle7_3.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, because every scan
                                    ' here treats only Enabled = False controls as tiles on the
                                    ' board. The outer loops keep running after a snap, so any
                                    ' later anchor is tested against the snapped coordinates.
                                    triangle7_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour code sends the tile home before any flag is
                                    ' set. The tile was not disabled in this branch, so it stays
                                    ' enabled.
                                    triangle7_3.Top = triangle7_2.Top
                                    triangle7_3.Left = triangle7_2.Left
                                    Exit Sub
                                End If

                            End If

                        End If
                    End If

                Next ctrl
            Next
        Next

        ' Right-hand neighbour check. Exact coordinate equality is used because triangle7_3 was
        ' just given exact coordinates. A placed tile at Left + 30 must show g code 2 or 4, and
        ' its value becomes chiffre3g, which is paired with chiffre1d.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle7_3.Left + 30 = ctrl2.Left And triangle7_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The tile was disabled when it snapped, so a rejection
                                        ' here must re-enable it as well as send it home. trg1
                                        ' stays 1, but Exit Sub skips the form and the counter.
                                        triangle7_3.Top = triangle7_2.Top
                                        triangle7_3.Left = triangle7_2.Left


                                        triangle7_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' Lower neighbour check: a placed tile exactly 53 px below at the same Left must show h
        ' code 3 or 4. Its value, chiffre4h, is paired with chiffre1b in row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle7_3.Top + 53 = ctrl3.Top And triangle7_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle7_3.Top = triangle7_2.Top
                                        triangle7_3.Left = triangle7_2.Left


                                        triangle7_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' Overlap guard over odd-index names (1, 3, 5). The name test excludes triangle7_3 itself,
        ' because its own index 3 falls in this range and, once snapped, it is disabled at exactly
        ' its own position. Any other placed tile on the same coordinates rejects the drop.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle7_3.Top = ctrl4.Top And triangle7_3.Left = ctrl4.Left And ctrl4.Name <> "triangle7_3" Then
                                triangle7_3.Enabled = True
                                triangle7_3.Top = triangle7_2.Top
                                triangle7_3.Left = triangle7_2.Left
                                triangle7_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next

        Next
        ' Each successful pass-1 drop creates and shows a new calculseul form, enables Timer2 and
        ' writes "1" into valide before filling the form's operand and sign fields.
        If trg1 = 1 Then
            Dim calculv As New calculseul
            calculv.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' Operation codes: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". For 2 and 4 the larger
            ' operand goes first: chiffre2d 7 with chiffre1g 2 gives "7 - 2", while chiffre2d 1
            ' gives "2 - 1". Equal values take the Else branch, so chiffre1g goes first.
            If operation = 1 Then
                calculv.chiffre1.Text = chiffre2d
                calculv.chiffre2.Text = chiffre1g
                calculv.signe1.Text = "+"

            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculv.chiffre1.Text = chiffre2d
                    calculv.chiffre2.Text = chiffre1g

                Else
                    calculv.chiffre1.Text = chiffre1g
                    calculv.chiffre2.Text = chiffre2d
                End If
                calculv.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2. That is a coin flip: 1 puts the neighbour's value first and 2 puts this
                ' tile's value first. Randomize reseeds the generator before each flip.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculv.chiffre1.Text = chiffre2d
                    calculv.chiffre2.Text = chiffre1g
                Else
                    calculv.chiffre1.Text = chiffre1g
                    calculv.chiffre2.Text = chiffre2d
                End If
                calculv.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculv.chiffre1.Text = chiffre2d
                    calculv.chiffre2.Text = chiffre1g

                Else
                    calculv.chiffre1.Text = chiffre1g
                    calculv.chiffre2.Text = chiffre2d
                End If
                calculv.signe1.Text = ":"
            End If

            '------------------------------------------------------------------------------------------------------------------------------------------
            If trd1 = 1 Then
                If operation = 1 Then
                    calculv.chiffre3.Text = chiffre3g
                    calculv.chiffre4.Text = chiffre1d
                    calculv.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculv.chiffre3.Text = chiffre3g
                        calculv.chiffre4.Text = chiffre1d

                    Else
                        calculv.chiffre3.Text = chiffre1d
                        calculv.chiffre4.Text = chiffre3g
                    End If
                    calculv.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculv.chiffre3.Text = chiffre3g


                        calculv.chiffre4.Text = chiffre1d
                    Else
                        calculv.chiffre3.Text = chiffre1d
                        calculv.chiffre4.Text = chiffre3g
                    End If
                    calculv.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculv.chiffre3.Text = chiffre3g
                        calculv.chiffre4.Text = chiffre1d

                    Else
                        calculv.chiffre3.Text = chiffre1d
                        calculv.chiffre4.Text = chiffre3g
                    End If
                    calculv.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when the tile below matched, pairing chiffre4h with chiffre1b
            ' under the same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculv.chiffre5.Text = chiffre4h
                    calculv.chiffre6.Text = chiffre1b
                    calculv.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculv.chiffre5.Text = chiffre4h
                        calculv.chiffre6.Text = chiffre1b
                    Else
                        calculv.chiffre5.Text = chiffre1b
                        calculv.chiffre6.Text = chiffre4h
                    End If
                    calculv.signe3.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then


                        calculv.chiffre5.Text = chiffre4h
                        calculv.chiffre6.Text = chiffre1b
                    Else
                        calculv.chiffre5.Text = chiffre1b
                        calculv.chiffre6.Text = chiffre4h
                    End If
                    calculv.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then


                        calculv.chiffre5.Text = chiffre4h
                        calculv.chiffre6.Text = chiffre1b

                    Else
                        calculv.chiffre5.Text = chiffre1b
                        calculv.chiffre6.Text = chiffre4h
                    End If

                    calculv.signe3.Text = ":"
                End If
            End If
            ' Rows without a neighbour show "/" and have their result box disabled. Row 1 is
            ' always filled in this branch, so the total box is disabled only when rows 2 and 3
            ' are both missing.
            If trd1 = 0 Then
                calculv.chiffre3.Text = "/"
                calculv.chiffre4.Text = "/"
                calculv.resultat2.Text = "/"
                calculv.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                calculv.chiffre5.Text = "/"
                calculv.chiffre6.Text = "/"
                calculv.resultat3.Text = "/"
                calculv.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                calculv.total.Text = "/"
                calculv.total.Enabled = False
            End If
            '-----------------------------------affiche chiffre multiplié-------------------------------------------------------------------------------------
            If chiffremultiple = 1 Then
                calculv.m1.Text = nombrechiffre & " x"
                calculv.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculv.m3.Text = nombrechiffre & " x"
                    calculv.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculv.m5.Text = nombrechiffre & " x"
                    calculv.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        '---------------------------------------------------------------------------------------------------------------
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                If (triangle7_3.Top - ctrl.Top <= 10 And triangle7_3.Top - ctrl.Top >= -10 And triangle7_3.Left - (ctrl.Left - 30) <= 10 And triangle7_3.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle7_3.Top = ctrl.Top
                                        triangle7_3.Left = ctrl.Left - 30
                                        triangle7_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle7_3.Top = triangle7_2.Top
                                        triangle7_3.Left = triangle7_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next ctrl
                Next
            Next
            ' With the tile now left of its anchor, a placed tile exactly 30 px further left must
            ' show d code 1 or 4. Its value, chiffre3d, faces chiffre1g in row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle7_3.Left - 30 = ctrl2.Left And triangle7_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle7_3.Top = triangle7_2.Top
                                            triangle7_3.Left = triangle7_2.Left
                                            triangle7_3.Enabled = True
                                            Exit Sub
                                        End If
                                        '------------------
                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' Same lower-neighbour rule as in pass 1 (53 px below, h code 3 or 4), recorded in
            ' trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle7_3.Top + 53 = ctrl3.Top And triangle7_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle7_3.Top = triangle7_2.Top
                                            triangle7_3.Left = triangle7_2.Left


                                            triangle7_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap guard runs again because pass 2 moved the tile after pass 1's guard had
            ' already run.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle7_3.Top = ctrl4.Top And triangle7_3.Left = ctrl4.Left And ctrl4.Name <> "triangle7_3" Then
                                    triangle7_3.Enabled = True
                                    triangle7_3.Top = triangle7_2.Top
                                    triangle7_3.Left = triangle7_2.Left
                                    triangle7_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Pass-2 form. Row 1 pairs the anchor's chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4h with chiffre1b. The sign and
            ' operand-order rules are the same as in pass 1.
            If trg2 = 1 Then
                Dim calculv2 As New calculseul
                calculv2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculv2.chiffre1.Text = chiffre2g
                    calculv2.chiffre2.Text = chiffre1d
                    calculv2.signe1.Text = "+"


                ElseIf operation = 2 Then
                    ' For "-" and ":" the larger value goes first, and ties go to the Else branch
                    ' with chiffre1d first.
                    If chiffre2g > chiffre1d Then
                        calculv2.chiffre1.Text = chiffre2g
                        calculv2.chiffre2.Text = chiffre1d

                    Else
                        calculv2.chiffre1.Text = chiffre1d
                        calculv2.chiffre2.Text = chiffre2g
                    End If
                    calculv2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculv2.chiffre1.Text = chiffre2g
                        calculv2.chiffre2.Text = chiffre1d
                    Else
                        calculv2.chiffre1.Text = chiffre1d
                        calculv2.chiffre2.Text = chiffre2g
                    End If
                    calculv2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculv2.chiffre1.Text = chiffre2g
                        calculv2.chiffre2.Text = chiffre1d

                    Else
                        calculv2.chiffre1.Text = chiffre1d
                        calculv2.chiffre2.Text = chiffre2g
                    End If
                    calculv2.signe1.Text = ":"
                End If
                '----------------------------------------------------------------------
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculv2.chiffre3.Text = chiffre3d
                        calculv2.chiffre4.Text = chiffre1g
                        calculv2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculv2.chiffre3.Text = chiffre3d
                            calculv2.chiffre4.Text = chiffre1g

                        Else
                            calculv2.chiffre3.Text = chiffre1g
                            calculv2.chiffre4.Text = chiffre3d
                        End If
                        calculv2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        ' The coin flip is the same as in row 1: mul 1 puts the neighbour's
                        ' chiffre3d first.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculv2.chiffre3.Text = chiffre3d
                            calculv2.chiffre4.Text = chiffre1g
                        Else
                            calculv2.chiffre3.Text = chiffre1g
                            calculv2.chiffre4.Text = chiffre3d
                        End If
                        calculv2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculv2.chiffre3.Text = chiffre3d
                            calculv2.chiffre4.Text = chiffre1g

                        Else
                            calculv2.chiffre3.Text = chiffre1g
                            calculv2.chiffre4.Text = chiffre3d
                        End If
                        calculv2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculv2.chiffre5.Text = chiffre4h
                        calculv2.chiffre6.Text = chiffre1b
                        calculv2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculv2.chiffre5.Text = chiffre4h
                            calculv2.chiffre6.Text = chiffre1b
                        Else
                            calculv2.chiffre5.Text = chiffre1b
                            calculv2.chiffre6.Text = chiffre4h
                        End If
                        calculv2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculv2.chiffre5.Text = chiffre4h
                            calculv2.chiffre6.Text = chiffre1b
                        Else
                            calculv2.chiffre5.Text = chiffre1b
                            calculv2.chiffre6.Text = chiffre4h
                        End If
                        calculv2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculv2.chiffre5.Text = chiffre4h
                            calculv2.chiffre6.Text = chiffre1b

                        Else
                            calculv2.chiffre5.Text = chiffre1b
                            calculv2.chiffre6.Text = chiffre4h
                        End If
                        calculv2.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked with "/" and their result boxes disabled. The total box
                ' is disabled only when both optional rows are missing.
                If trd2 = 0 Then
                    calculv2.chiffre3.Text = "/"
                    calculv2.chiffre4.Text = "/"
                    calculv2.resultat2.Text = "/"
                    calculv2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculv2.chiffre5.Text = "/"
                    calculv2.chiffre6.Text = "/"
                    calculv2.resultat3.Text = "/"
                    calculv2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculv2.total.Text = "/"
                    calculv2.total.Enabled = False
                End If
                '-----------------------------------affiche chiffre multiplié-------------------------------------------------------------------------------------
                If chiffremultiple = 1 Then
                    calculv2.m1.Text = nombrechiffre & " x"
                    calculv2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculv2.m3.Text = nombrechiffre & " x"
                        calculv2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculv2.m5.Text = nombrechiffre & " x"
                        calculv2.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If
        End If

        '----------------------------------------------------------------------------------
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                If (triangle7_3.Top - ctrl.Top + 53 <= 10 And triangle7_3.Top - ctrl.Top + 53 >= -10 And triangle7_3.Left - ctrl.Left <= 10 And triangle7_3.Left - ctrl.Left >= -10) Then
                                    ' The anchor below must show h code 3 or 4. Its value,
                                    ' chiffre2h, is paired with this tile's chiffre1b in row 1.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The tile is snapped exactly 53 px above the anchor. The
                                        ' side checks that follow then use exact equality against
                                        ' this position.
                                        triangle7_3.Top = ctrl.Top - 53
                                        triangle7_3.Left = ctrl.Left
                                        triangle7_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle7_3.Top = triangle7_2.Top
                                        triangle7_3.Left = triangle7_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next ctrl
                Next
            Next
            ' Left-side neighbour for pass 3: a placed tile exactly 30 px to the left with d code
            ' 1 or 4 supplies chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle7_3.Left - 30 = ctrl2.Left And triangle7_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred



                                            trd3 = 1
                                        Else
                                            triangle7_3.Top = triangle7_2.Top

                                            triangle7_3.Left = triangle7_2.Left

                                            triangle7_3.Enabled = True
                                            Exit Sub
                                        End If
                                        '------------------
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' Right-side neighbour for pass 3: a placed tile exactly 30 px to the right with g
            ' code 2 or 4 supplies chiffre3g. It sets the same trd3 flag as the left-side check.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle7_3.Left + 30 = ctrl3.Left And triangle7_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"


                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle7_3.Top = triangle7_2.Top

                                            triangle7_3.Left = triangle7_2.Left


                                            ' The tile was disabled at the snap, so a rejection
                                            ' re-enables it before sending it home.
                                            triangle7_3.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap guard is repeated after pass 3 has moved the tile, for the same reason
            ' as after pass 2.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle7_3.Top = ctrl4.Top And triangle7_3.Left = ctrl4.Left And ctrl4.Name <> "triangle7_3" Then
                                    triangle7_3.Enabled = True
                                    triangle7_3.Top = triangle7_2.Top
                                    triangle7_3.Left = triangle7_2.Left
                                    triangle7_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Pass-3 form. Row 1 pairs the lower anchor's chiffre2h with chiffre1b, and row 2 is
            ' built from chiffre3d and chiffre1g when trd3 is 1.
            If trg3 = 1 Then

                Dim calculv3 As New calculseul
                calculv3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                '---------------------------------------
                If operation = 1 Then
                    calculv3.chiffre1.Text = chiffre2h
                    calculv3.chiffre2.Text = chiffre1b
                    calculv3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For "-" and ":" the larger value goes first, and equal values put chiffre1b
                    ' first.
                    If chiffre2h > chiffre1b Then
                        calculv3.chiffre1.Text = chiffre2h
                        calculv3.chiffre2.Text = chiffre1b

                    Else
                        calculv3.chiffre1.Text = chiffre1b
                        calculv3.chiffre2.Text = chiffre2h
                    End If
                    calculv3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculv3.chiffre1.Text = chiffre2h
                        calculv3.chiffre2.Text = chiffre1b
                    Else
                        calculv3.chiffre1.Text = chiffre1b
                        calculv3.chiffre2.Text = chiffre2h
                    End If
                    calculv3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculv3.chiffre1.Text = chiffre2h
                        calculv3.chiffre2.Text = chiffre1b

                    Else
                        calculv3.chiffre1.Text = chiffre1b
                        calculv3.chiffre2.Text = chiffre2h
                    End If
                    calculv3.signe1.Text = ":"
                End If

                '---------------------------------------
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculv3.chiffre3.Text = chiffre3d
                        calculv3.chiffre4.Text = chiffre1g
                        calculv3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculv3.chiffre3.Text = chiffre3d
                            calculv3.chiffre4.Text = chiffre1g

                        Else
                            calculv3.chiffre3.Text = chiffre1g
                            calculv3.chiffre4.Text = chiffre3d
                        End If
                        calculv3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculv3.chiffre3.Text = chiffre3d
                            calculv3.chiffre4.Text = chiffre1g
                        Else
                            calculv3.chiffre3.Text = chiffre1g
                            calculv3.chiffre4.Text = chiffre3d
                        End If
                        calculv3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculv3.chiffre3.Text = chiffre3d
                            calculv3.chiffre4.Text = chiffre1g

                        Else
                            calculv3.chiffre3.Text = chiffre1g
                            calculv3.chiffre4.Text = chiffre3d
                        End If
                        calculv3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculv3.chiffre5.Text = chiffre4h
                        calculv3.chiffre6.Text = chiffre1b
                        calculv3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculv3.chiffre5.Text = chiffre4h
                            calculv3.chiffre6.Text = chiffre1b
                        Else
                            calculv3.chiffre5.Text = chiffre1b
                            calculv3.chiffre6.Text = chiffre4h
                        End If
                        calculv3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculv3.chiffre5.Text = chiffre4h
                            calculv3.chiffre6.Text = chiffre1b
                        Else
                            calculv3.chiffre5.Text = chiffre1b
                            calculv3.chiffre6.Text = chiffre4h
                        End If
                        calculv3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculv3.chiffre5.Text = chiffre4h
                            calculv3.chiffre6.Text = chiffre1b

                        Else
                            calculv3.chiffre5.Text = chiffre1b
                            calculv3.chiffre6.Text = chiffre4h
                        End If
                        calculv3.signe3.Text = ":"
                    End If
                End If
                ' The same blanking rules apply as for the other passes: "/" in missing rows,
                ' disabled result boxes, and a disabled total only when rows 2 and 3 are both
                ' missing.
                If trd3 = 0 Then
                    calculv3.chiffre3.Text = "/"
                    calculv3.chiffre4.Text = "/"
                    calculv3.resultat2.Text = "/"
                    calculv3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculv3.chiffre5.Text = "/"
                    calculv3.chiffre6.Text = "/"
                    calculv3.resultat3.Text = "/"
                    calculv3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculv3.total.Text = "/"
                    calculv3.total.Enabled = False
                End If
                '-----------------------------------affiche chiffre multiplié-------------------------------------------------------------------------------------
                If chiffremultiple = 1 Then
                    calculv3.m1.Text = nombrechiffre & " x"
                    calculv3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculv3.m3.Text = nombrechiffre & " x"
                        calculv3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculv3.m5.Text = nombrechiffre & " x"
                        calculv3.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If


        End If
        ' The counter goes up once per release that reached this point with a snap from any pass.
        ' Its number is written straight into compteur.Text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' No pass found an anchor, so the tile goes back to triangle7_2's position. It was never
        ' disabled on this path, so it stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle7_3.Top = triangle7_2.Top
            triangle7_3.Left = triangle7_2.Left
        End If


    End Sub
End Class
