' Handles the mouse release of the draggable tile triangle57_3 on Panel1. A right click swaps it
' for triangle57_4; any other release tests the tile against placed tiles, which are the ones with
' Enabled = False, in up to three fallback placements. Each placement snaps the tile to one anchor
' found within 10 pixels, then looks for exact neighbours 30 pixels to the side and 53 pixels
' below, reading each tile's couleur through couleur_triangle and its number through chiffrage.
' The tr flags set on the way decide which rows of a new calculseul window get number pairs and
' the operator chosen by operation. A drop with a wrong couleur, an overlap or no anchor sends the
' tile back to triangle57_2's position.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Ends in one of three ways: the tile snaps and the counter goes up, the tile goes back to
    ''' triangle57_2's position, or it stays where it was dropped when an odd button reaches the
    ''' final check. Every reject path puts the tile back at triangle57_2's Top and Left, so that
    ''' tile's position works as this tile's home slot.
    ''' </summary>
    Private Sub triangle57_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle57_3.MouseUpEvent
        ' The right button hides this tile and brings triangle57_4 to the front. The placement
        ' checks below do not run for triangle57_3.
        If e.button = 2 Then
            triangle57_3.Visible = False
            triangle57_4.Visible = True
            ' BringToFront puts triangle57_4 above any sibling in Panel1 that overlaps it.
            ' triangle57_4 is not moved here, so it shows wherever it already sits.
            triangle57_4.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown, but any button other than 2 goes on to the placement
        ' checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are reset on every release so that results from an earlier drop cannot
        ' leak into this one. trg1, trg2 and trg3 select which placement ran. The trd and trh
        ' flags select which calculseul rows are filled.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0
        ' These are this tile's own numbers, one per side. The dialog pairs chiffre1g with the
        ' neighbour value chiffre2d or chiffre3d, chiffre1d with chiffre2g or chiffre3g, and
        ' chiffre1b with chiffre4h or chiffre2h.
        chiffre1g = 3 : chiffre1d = 1 : chiffre1b = 6
        'socle haut gauche vers milieu gauche
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed tiles can serve as anchors, since Enabled = False marks a
                        ' tile as placed. The anchor must also sit above socle1.Top minus the
                        ' height of triangle1_1. The neighbour searches further down do not apply
                        ' this height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid starts at position 9, right after the eight letters of
                            ' "triangle", so it takes the a_b suffix. For example, "triangle12_4"
                            ' gives "12_4", and couleur1 becomes "coul12_4d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be set before couleur_triangle is called, because
                            ' couleur is tested right after the call. The same order is used
                            ' before every couleur test in this handler.
                            couleur_triangle()
                            ' The tile must lie within 10 pixels of the slot at the anchor's Top
                            ' and the anchor's Left + 30. For example, with the anchor at Left 200
                            ' and Top 100, a drop at Left 236 and Top 95 gives 236 - 230 = 6 and
                            ' 95 - 100 = -5, so the tile is accepted.
                            If triangle57_3.Top - ctrl.Top <= 10 And triangle57_3.Top - ctrl.Top >= -10 And triangle57_3.Left - (ctrl.Left + 30) <= 10 And triangle57_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 2 or 4 is accepted for this side. Any other value
                                ' rejects the drop outright, even though the tile was close enough
                                ' to snap.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre is set before chiffrage is called, and chiffred is
                                    ' read right after the call. The value read is stored as
                                    ' chiffre2d for the first dialog row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap is exact, which the neighbour and overlap tests
                                    ' below rely on, because they compare positions with = rather
                                    ' than a tolerance. The loops keep running after a match, so a
                                    ' later anchor that also lies within the window re-snaps the
                                    ' tile and overwrites chiffre2d.
                                    triangle57_3.Top = ctrl.Top
                                    triangle57_3.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed for later drops.
                                    ' Because the tile's own name, triangle57_3, has an odd
                                    ' suffix, this also makes it a candidate in the overlap scan,
                                    ' which is why that scan excludes it by name.
                                    triangle57_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a couleur mismatch the handler leaves at once. No flag is
                                    ' set, no dialog opens and the counter is unchanged.
                                    triangle57_3.Top = triangle57_2.Top
                                    triangle57_3.Left = triangle57_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This neighbour search runs only after a snap, so exact pixel equality can be used. It
        ' does not check the height limit that the anchor search used.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The neighbour must sit exactly 30 pixels further along at the
                                ' same Top. For example, with the tile snapped at Left 230 and Top
                                ' 100, a placed tile at Left 260 and Top 100 qualifies.
                                If triangle57_3.Left + 30 = ctrl2.Left And triangle57_3.Top = ctrl2.Top Then
                                    ' Any couleur from 1 to 4 is accepted on this side. Any other
                                    ' value rejects the whole drop, even though the tile had
                                    ' already snapped to its anchor.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle57_3.Top = triangle57_2.Top
                                        triangle57_3.Left = triangle57_2.Left
                                        ' The tile was disabled by the snap, so it has to be
                                        ' re-enabled here. Without this it would stay marked as
                                        ' placed while sitting at the home position.
                                        triangle57_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This check looks for a placed tile directly below, with Top 53 pixels greater and the
        ' same Left. It uses the h suffix and accepts only couleur 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' For example, with the tile at Top 100 and Left 230, a placed
                                ' tile at Top 153 and Left 230 fills the third row.
                                If triangle57_3.Top + 53 = ctrl3.Top And triangle57_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle57_3.Top = triangle57_2.Top
                                        triangle57_3.Left = triangle57_2.Left
                                        triangle57_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The overlap scan covers only the odd suffixes 1, 3 and 5. It runs whether or not the
        ' first placement snapped, so an exact coincidence with a placed odd-suffixed tile also
        ' rejects an unsnapped drop.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' A match requires an identical Top and Left. A tile offset by even
                            ' one pixel does not count as an overlap.
                            If triangle57_3.Top = ctrl4.Top And triangle57_3.Left = ctrl4.Left And ctrl4.Name <> "triangle57_3" Then
                                triangle57_3.Enabled = True
                                triangle57_3.Top = triangle57_2.Top
                                triangle57_3.Left = triangle57_2.Left
                                triangle57_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' The dialog opens only when the first placement snapped. Its first row always pairs the
        ' anchor's number with this tile's chiffre1g.
        If trg1 = 1 Then
            ' A new calculseul form is created on each successful drop. Show does not block, so
            ' the fields below are filled after the window is already visible.
            Dim calcul_seul As New calculseul()
            calcul_seul.Show()
            ' operation selects the operator. The values 1 to 4 give +, -, x and : respectively.
            ' Any other value leaves every row's numbers and sign as calculseul's defaults.
            If operation = 1 Then 'si on cherche le signe de +
                calcul_seul.chiffre1.Text = chiffre2d
                calcul_seul.chiffre2.Text = chiffre1g
                calcul_seul.signe1.Text = "+"
            ElseIf operation = 2 Then 'si on cherche le signe de -
                ' The larger value, as compared by >, goes first so that the difference is not
                ' negative. For example, with chiffre2d = 2 and chiffre1g = 3, the row shows 3 -
                ' 2.
                If chiffre2d > chiffre1g Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d
                End If
                calcul_seul.signe1.Text = "-"
            ElseIf operation = 3 Then 'si on cherche le signe de x
                Randomize()
                ' Rnd returns a value at least 0 and below 1, so 2 * Rnd() + 1 lies from 1 up to
                ' just under 3. Int of that gives 1 or 2 with equal odds. The result only sets the
                ' order of the factors.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d
                End If
                calcul_seul.signe1.Text = "x"
            ElseIf operation = 4 Then 'si on cherche le signe de :
                ' As with subtraction, the larger operand comes first, so the division reads as
                ' the larger value over the smaller.
                If chiffre2d > chiffre1g Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d
                End If
                calcul_seul.signe1.Text = ":"
            End If
            ' The second row is filled only when a placed tile sits exactly beside the snapped
            ' tile. It pairs that tile's chiffre3g with chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then 'si on cherche le signe de +
                    calcul_seul.chiffre3.Text = chiffre3g
                    calcul_seul.chiffre4.Text = chiffre1d
                    calcul_seul.signe2.Text = "+"
                ElseIf operation = 2 Then 'si on cherche le signe de -
                    If chiffre3g > chiffre1d Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g
                    End If
                    calcul_seul.signe2.Text = "-"
                ElseIf operation = 3 Then 'si on cherche le signe de x
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g
                    End If
                    calcul_seul.signe2.Text = "x"
                ElseIf operation = 4 Then 'si on cherche le signe de :
                    If chiffre3g > chiffre1d Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g
                    End If
                    calcul_seul.signe2.Text = ":"

                End If


            End If

            ' The third row pairs the number of the tile below, chiffre4h, with this tile's
            ' chiffre1b. It is filled only when trh1 was set.
            If trh1 = 1 Then
                If operation = 1 Then 'si on cherche le signe de +
                    calcul_seul.chiffre5.Text = chiffre4h
                    calcul_seul.chiffre6.Text = chiffre1b
                    calcul_seul.signe3.Text = "+"
                ElseIf operation = 2 Then 'si on cherche le signe de -
                    If chiffre4h > chiffre1b Then
                        calcul_seul.chiffre5.Text = chiffre4h
                        calcul_seul.chiffre6.Text = chiffre1b
                    Else
                        calcul_seul.chiffre5.Text = chiffre1b
                        calcul_seul.chiffre6.Text = chiffre4h
                    End If
                    calcul_seul.signe3.Text = "-"
                ElseIf operation = 3 Then 'si on cherche le signe de x
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre5.Text = chiffre4h
                        calcul_seul.chiffre6.Text = chiffre1b
                    Else
                        calcul_seul.chiffre5.Text = chiffre1b
                        calcul_seul.chiffre6.Text = chiffre4h
                    End If
                    calcul_seul.signe3.Text = "x"
                ElseIf operation = 4 Then 'si on cherche le signe de :
                    If chiffre4h > chiffre1b Then
                        calcul_seul.chiffre5.Text = chiffre4h
                        calcul_seul.chiffre6.Text = chiffre1b
                    Else
                        calcul_seul.chiffre5.Text = chiffre1b
                        calcul_seul.chiffre6.Text = chiffre4h
                    End If
                    calcul_seul.signe3.Text = ":"

                End If

            End If

            ' When no second neighbour was found, its operands and result show "/". resultat2 is
            ' also disabled, so that row cannot be answered.
            If trd1 = 0 Then
                calcul_seul.chiffre3.Text = "/"
                calcul_seul.chiffre4.Text = "/"
                calcul_seul.resultat2.Text = "/" 'on cache le total 
                calcul_seul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul_seul.chiffre5.Text = "/"
                calcul_seul.chiffre6.Text = "/"
                calcul_seul.resultat3.Text = "/" 'on cache le total 
                calcul_seul.resultat3.Enabled = False
            End If
            ' The overall total is blanked only when both extra rows are absent, which leaves a
            ' single calculation on the form.
            If trd1 = 0 And trh1 = 0 Then
                calcul_seul.total.Text = "/"
                calcul_seul.total.Enabled = False 'on cache le total 
            End If


            ' When chiffremultiple is 1, each shown operand gets a label made of nombrechiffre
            ' followed by " x". Labels m3 to m6 are set only for the rows that were filled.
            If chiffremultiple = 1 Then
                calcul_seul.m1.Text = nombrechiffre & " " & "x"
                calcul_seul.m2.Text = nombrechiffre & " " & "x"
                ' On a single-line If, every statement after Then, including the one after the
                ' colon, depends on the condition. So m3 and m4 are set together or not at all.
                If trd1 = 1 Then calcul_seul.m3.Text = nombrechiffre & " " & "x" : calcul_seul.m4.Text = nombrechiffre & " " & "x"
                If trh1 = 1 Then calcul_seul.m5.Text = nombrechiffre & " " & "x" : calcul_seul.m6.Text = nombrechiffre & " " & "x"
            End If


        End If
        ' The second placement runs only when the first found no anchor. It mirrors the first: the
        ' tile now snaps 30 pixels before the anchor's Left, the anchor's side is read with the g
        ' suffix and any couleur from 1 to 4 is accepted.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' For example, with the anchor at Left 200 and Top 100, the slot
                                ' is at Left 170. A drop at Left 162 gives 162 - 170 = -8, which
                                ' lies within ±10, so the tile snaps to Left 170.
                                If triangle57_3.Top - ctrl.Top <= 10 And triangle57_3.Top - ctrl.Top >= -10 And triangle57_3.Left - (ctrl.Left - 30) <= 10 And triangle57_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle57_3.Top = ctrl.Top
                                        triangle57_3.Left = ctrl.Left - 30
                                        triangle57_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this placement. This handler
                                        ' does not clear it.
                                        gauche = 1
                                    Else
                                        triangle57_3.Top = triangle57_2.Top
                                        triangle57_3.Left = triangle57_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After the snap, this search looks for a placed tile exactly 30 pixels before this
            ' tile's Left. It reads that tile's side with the d suffix and accepts only couleur 2
            ' or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' For example, with the tile snapped at Left 170 and Top 100,
                                    ' a placed tile at Left 140 and Top 100 qualifies.
                                    If triangle57_3.Left - 30 = ctrl2.Left And triangle57_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle57_3.Top = triangle57_2.Top
                                            triangle57_3.Left = triangle57_2.Left
                                            triangle57_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This below-neighbour check is the same as in the first placement: Top + 53, the same
            ' Left, and couleur 3 or 4. It writes the same chiffre4h field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle57_3.Top + 53 = ctrl3.Top And triangle57_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle57_3.Top = triangle57_2.Top
                                            triangle57_3.Left = triangle57_2.Left
                                            triangle57_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This repeats the overlap scan against the tile's position after the second
            ' placement. A hit returns the tile home and re-enables it before any dialog is
            ' opened.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle57_3.Top = ctrl4.Top And triangle57_3.Left = ctrl4.Left And ctrl4.Name <> "triangle57_3" Then
                                    triangle57_3.Enabled = True
                                    triangle57_3.Top = triangle57_2.Top
                                    triangle57_3.Left = triangle57_2.Left
                                    triangle57_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' The dialog for the second placement pairs chiffre2g with chiffre1d in row one,
            ' chiffre3d with chiffre1g in row two, and chiffre4h with chiffre1b in row three.
            If trg2 = 1 Then
                Dim calcul_seul As New calculseul()
                calcul_seul.Show()
                If operation = 1 Then 'si on cherche le signe de +
                    calcul_seul.chiffre1.Text = chiffre2g
                    calcul_seul.chiffre2.Text = chiffre1d
                    calcul_seul.signe1.Text = "+"
                ElseIf operation = 2 Then 'si on cherche le signe de -
                    ' The larger operand goes first, as compared by >. For example, with chiffre2g
                    ' = 5 and chiffre1d = 1, the row shows 5 - 1.
                    If chiffre2g > chiffre1d Then
                        calcul_seul.chiffre1.Text = chiffre2g
                        calcul_seul.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul.chiffre1.Text = chiffre1d
                        calcul_seul.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul.signe1.Text = "-"
                ElseIf operation = 3 Then 'si on cherche le signe de x
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre1.Text = chiffre2g
                        calcul_seul.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul.chiffre1.Text = chiffre1d
                        calcul_seul.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul.signe1.Text = "x"
                ElseIf operation = 4 Then 'si on cherche le signe de :
                    If chiffre2g > chiffre1d Then
                        calcul_seul.chiffre1.Text = chiffre2g
                        calcul_seul.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul.chiffre1.Text = chiffre1d
                        calcul_seul.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then 'si on cherche le signe de +
                        calcul_seul.chiffre3.Text = chiffre3d
                        calcul_seul.chiffre4.Text = chiffre1g
                        calcul_seul.signe2.Text = "+"
                    ElseIf operation = 2 Then 'si on cherche le signe de -
                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = "-"
                    ElseIf operation = 3 Then 'si on cherche le signe de x
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = "x"
                    ElseIf operation = 4 Then 'si on cherche le signe de :
                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = ":"

                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then 'si on cherche le signe de +
                        calcul_seul.chiffre5.Text = chiffre4h
                        calcul_seul.chiffre6.Text = chiffre1b
                        calcul_seul.signe3.Text = "+"
                    ElseIf operation = 2 Then 'si on cherche le signe de -
                        If chiffre4h > chiffre1b Then
                            calcul_seul.chiffre5.Text = chiffre4h
                            calcul_seul.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul.chiffre5.Text = chiffre1b
                            calcul_seul.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul.signe3.Text = "-"
                    ElseIf operation = 3 Then 'si on cherche le signe de x
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul.chiffre5.Text = chiffre4h
                            calcul_seul.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul.chiffre5.Text = chiffre1b
                            calcul_seul.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul.signe3.Text = "x"
                    ElseIf operation = 4 Then 'si on cherche le signe de :
                        If chiffre4h > chiffre1b Then
                            calcul_seul.chiffre5.Text = chiffre4h
                            calcul_seul.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul.chiffre5.Text = chiffre1b
                            calcul_seul.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul.signe3.Text = ":"
                    End If
                End If


                ' The same blanking rules apply as in the first placement, driven here by trd2 and
                ' trh2.
                If trd2 = 0 Then
                    calcul_seul.chiffre3.Text = "/"
                    calcul_seul.chiffre4.Text = "/"
                    calcul_seul.resultat2.Text = "/" 'on cache le total 
                    calcul_seul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul_seul.chiffre5.Text = "/"
                    calcul_seul.chiffre6.Text = "/"
                    calcul_seul.resultat3.Text = "/" 'on cache le total 
                    calcul_seul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul_seul.total.Text = "/"
                    calcul_seul.total.Enabled = False 'on cache le total 
                End If


                If chiffremultiple = 1 Then
                    calcul_seul.m1.Text = nombrechiffre & " " & "x"
                    calcul_seul.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then calcul_seul.m3.Text = nombrechiffre & " " & "x" : calcul_seul.m4.Text = nombrechiffre & " " & "x"
                    If trh2 = 1 Then calcul_seul.m5.Text = nombrechiffre & " " & "x" : calcul_seul.m6.Text = nombrechiffre & " " & "x"
                End If


            End If
        End If
        ' The third placement runs only when neither earlier placement found an anchor. It places
        ' the tile 53 pixels above a placed anchor at the same Left, reads the anchor with the h
        ' suffix and accepts only couleur 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 compares the tile's Top with the anchor's Top - 53.
                                ' For example, with the anchor at Top 300 and Left 120, a drop at
                                ' Top 250 and Left 125 gives 250 - 300 + 53 = 3 and 125 - 120 = 5,
                                ' so the tile snaps to Top 247 and Left 120.
                                If triangle57_3.Top - ctrl.Top + 53 <= 10 And triangle57_3.Top - ctrl.Top + 53 >= -10 And triangle57_3.Left - ctrl.Left <= 10 And triangle57_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle57_3.Top = ctrl.Top - 53
                                        triangle57_3.Left = ctrl.Left
                                        triangle57_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle57_3.Top = triangle57_2.Top
                                        triangle57_3.Left = triangle57_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This side check looks for a placed tile exactly 30 pixels before this tile's Left,
            ' with the d suffix and couleur 2 or 4. A match stores chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle57_3.Left - 30 = ctrl2.Left And triangle57_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle57_3.Top = triangle57_2.Top
                                            triangle57_3.Left = triangle57_2.Left
                                            triangle57_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This second side check looks for a placed tile exactly 30 pixels further along. A
            ' match also sets trd3, but it stores chiffre3g, while the dialog's second row below
            ' reads chiffre3d.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' For example, with the tile snapped at Left 120 and Top 247,
                                    ' a placed tile at Left 150 and Top 247 matches this check.
                                    If triangle57_3.Left + 30 = ctrl3.Left And triangle57_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle57_3.Top = triangle57_2.Top
                                            triangle57_3.Left = triangle57_2.Left
                                            triangle57_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap scan guards the third placement in the same way as the earlier scans. A
            ' hit ends the handler before the counter update.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle57_3.Top = ctrl4.Top And triangle57_3.Left = ctrl4.Left And ctrl4.Name <> "triangle57_3" Then
                                    triangle57_3.Enabled = True
                                    triangle57_3.Top = triangle57_2.Top
                                    triangle57_3.Left = triangle57_2.Left
                                    triangle57_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The first row pairs the anchor's chiffre2h with this tile's chiffre1b.
            If trg3 = 1 Then
                Dim calcul_seul As New calculseul()
                calcul_seul.Show()
                If operation = 1 Then 'si on cherche le signe de +
                    calcul_seul.chiffre1.Text = chiffre2h
                    calcul_seul.chiffre2.Text = chiffre1b
                    calcul_seul.signe1.Text = "+"
                ElseIf operation = 2 Then 'si on cherche le signe de -
                    If chiffre2h > chiffre1b Then
                        calcul_seul.chiffre1.Text = chiffre2h
                        calcul_seul.chiffre2.Text = chiffre1b
                    Else
                        calcul_seul.chiffre1.Text = chiffre1b
                        calcul_seul.chiffre2.Text = chiffre2h
                    End If
                    calcul_seul.signe1.Text = "-"
                ElseIf operation = 3 Then 'si on cherche le signe de x
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre1.Text = chiffre2h
                        calcul_seul.chiffre2.Text = chiffre1b
                    Else
                        calcul_seul.chiffre1.Text = chiffre1b
                        calcul_seul.chiffre2.Text = chiffre2h
                    End If
                    calcul_seul.signe1.Text = "x"
                ElseIf operation = 4 Then 'si on cherche le signe de :
                    If chiffre2h > chiffre1b Then
                        calcul_seul.chiffre1.Text = chiffre2h
                        calcul_seul.chiffre2.Text = chiffre1b
                    Else
                        calcul_seul.chiffre1.Text = chiffre1b
                        calcul_seul.chiffre2.Text = chiffre2h
                    End If
                    calcul_seul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then 'si on cherche le signe de +
                        calcul_seul.chiffre3.Text = chiffre3d
                        calcul_seul.chiffre4.Text = chiffre1g
                        calcul_seul.signe2.Text = "+"
                    ElseIf operation = 2 Then 'si on cherche le signe de -
                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = "-"
                    ElseIf operation = 3 Then 'si on cherche le signe de x
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = "x"
                    ElseIf operation = 4 Then 'si on cherche le signe de :
                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = ":"

                    End If
                End If
                ' Row three depends on trh3. This handler resets trh3 but sets no value for it
                ' anywhere in the third placement.
                If trh3 = 1 Then
                    If operation = 1 Then 'si on cherche le signe de +
                        calcul_seul.chiffre5.Text = chiffre4h
                        calcul_seul.chiffre6.Text = chiffre1b
                        calcul_seul.signe3.Text = "+"
                    ElseIf operation = 2 Then 'si on cherche le signe de -
                        If chiffre4h > chiffre1b Then
                            calcul_seul.chiffre5.Text = chiffre4h
                            calcul_seul.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul.chiffre5.Text = chiffre1b
                            calcul_seul.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul.signe3.Text = "-"
                    ElseIf operation = 3 Then 'si on cherche le signe de x
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul.chiffre5.Text = chiffre4h
                            calcul_seul.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul.chiffre5.Text = chiffre1b
                            calcul_seul.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul.signe3.Text = "x"
                    ElseIf operation = 4 Then 'si on cherche le signe de :
                        If chiffre4h > chiffre1b Then
                            calcul_seul.chiffre5.Text = chiffre4h
                            calcul_seul.chiffre6.Text = chiffre1b
                        Else
                            calcul_seul.chiffre5.Text = chiffre1b
                            calcul_seul.chiffre6.Text = chiffre4h
                        End If
                        calcul_seul.signe3.Text = ":"
                    End If
                End If

                ' The same blanking rules apply, driven by trd3 and trh3. When both are 0, the
                ' total is blanked as well.
                If trd3 = 0 Then
                    calcul_seul.chiffre3.Text = "/"
                    calcul_seul.chiffre4.Text = "/"
                    calcul_seul.resultat2.Text = "/" 'on cache le total 
                    calcul_seul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul_seul.chiffre5.Text = "/"
                    calcul_seul.chiffre6.Text = "/"
                    calcul_seul.resultat3.Text = "/" 'on cache le total 
                    calcul_seul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul_seul.total.Text = "/"
                    calcul_seul.total.Enabled = False 'on cache le total 
                End If


                If chiffremultiple = 1 Then
                    calcul_seul.m1.Text = nombrechiffre & " " & "x"
                    calcul_seul.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then calcul_seul.m3.Text = nombrechiffre & " " & "x" : calcul_seul.m4.Text = nombrechiffre & " " & "x"
                    If trh3 = 1 Then calcul_seul.m5.Text = nombrechiffre & " " & "x" : calcul_seul.m6.Text = nombrechiffre & " " & "x"
                End If


            End If
        End If
        ' The counter goes up once per successful drop, whichever placement snapped. Both
        ' statements after Then depend on the condition, so compteur is only refreshed when it
        ' changes.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then compteurtriangle = compteurtriangle + 1 : compteur.Text = compteurtriangle
        ' When no placement snapped, all three position assignments run and the tile returns to
        ' triangle57_2's position. It keeps its current Enabled state, because no snap disabled
        ' it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then triangle57_3.Top = triangle57_2.Top : triangle57_3.Left = triangle57_2.Left
    End Sub

End Class
