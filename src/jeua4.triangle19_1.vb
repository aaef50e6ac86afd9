' Handles a mouse release on the draggable tile triangle19_1 in Panel1 and tries to snap it beside
' a tile that is already placed, meaning disabled. Three placements are tried in order: right of a
' placed tile, then left of one, then above one. Each is tried only if the earlier ones found no
' anchor. A drop is kept only if the touching edge codes, read through couleur_triangle, match and
' no placed odd-suffix tile sits at the same spot; otherwise the tile returns to triangle19_2's
' position. A kept drop opens a calculseul form filled with one to three number pairs gathered
' through chiffrage, and increments compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    Private Sub triangle19_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle19_1.MouseUpEvent
        ' The right button hides this tile and brings triangle19_2 to the front. The placement
        ' checks below do not run on triangle19_1.
        If e.button = 2 Then
            triangle19_1.Visible = False
            triangle19_2.Visible = True
            triangle19_2.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown, but every button except the right one still runs
        ' the placement checks below.
        If e.button = 1 Then
            Me._mouseDown = False
        End If
        ' The flags are reset on every release because later branches test them for zero.
        ' trg1/trd1/trh1 belong to the right-of placement, trg2/trd2/trh2 to the left-of one, and
        ' trg3/trd3/trh3 to the above one. trg* marks the anchor match; trd* and trh* mark the
        ' extra neighbours.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed values this tile brings to the sums. chiffre1g is paired with a
        ' neighbour's d-side value, chiffre1d with a g-side value and chiffre1b with an h-side
        ' value. Example: with operation 1, a right-of placement beside an anchor whose d value is
        ' 5 shows 5 + 9.
        chiffre1g = 9
        chiffre1d = 2
        chiffre1b = 2
COLONNE:
        ' Row 1, right of a placed tile. Candidate anchors are the even-suffix names triangle1_2
        ' through triangle61_6, 183 names in all, and each name is compared against every control
        ' on Panel1.
        For a = 1 To 61
LIGNE:
            For b = 2 To 6 Step 2
                ' The name comes from the loop counters; for example a = 7 and b = 4 give
                ' triangle7_4.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor counts only if it is disabled and its top lies more than one
                        ' tile height above socle1's top. Tiles whose top is within one tile
                        ' height of socle1, or below it, are ignored.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", and a
                            ' length of 12 takes whatever remains. So triangle7_4 gives coul7_4d.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be set before couleur_triangle runs, and the answer is
                            ' read from couleur afterwards. Both are shared fields, so this order
                            ' must be kept.
                            couleur_triangle()
                            ' This is a ±10 px snap window around the spot 30 px right of the
                            ' anchor at the same top. Example: an anchor at Left 100, Top 200 and
                            ' a release at Left 135, Top 195 give 135 - 130 = 5 and 195 - 200 =
                            ' -5. Both are in range, so the tile snaps to Left 130, Top 200.
                            If triangle19_1.Top - ctrl.Top <= 10 And triangle19_1.Top - ctrl.Top >= -10 And triangle19_1.Left - (ctrl.Left + 30) <= 10 And triangle19_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d-side match accepts codes 2 and 4. Throughout this routine
                                ' code 4 is accepted on every side, alongside 3 for the g side and
                                ' 1 for the h side.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the name in chiffre, and its d-side result
                                    ' is taken from chiffred as the anchor's value for the first
                                    ' pair.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle19_1.Top = ctrl.Top
                                    triangle19_1.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, which is the same state
                                    ' the scans use to recognise other placed tiles. The scan does
                                    ' not stop here, so a later anchor is tested against the
                                    ' snapped position and can move the tile again.
                                    triangle19_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong code on the anchor edge rejects the drop. Enabled is
                                    ' still true at this point because it is only cleared by a
                                    ' successful snap.
                                    triangle19_1.Top = triangle19_2.Top
                                    triangle19_1.Left = triangle19_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' After the snap the positions are exact, so the neighbour test uses equality. A placed
        ' tile exactly 30 px further right on the same top must show a g-side code of 3 or 4.
        If trg1 = 1 Then
COLONNE2:
            For c = 1 To 61
LIGNE2:
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g-side code of each placed candidate is fetched before its
                                ' position is tested, so couleur is overwritten for every
                                ' candidate, not only the one that matches.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle19_1.Left + 30 = ctrl2.Left And triangle19_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the whole snap, including Enabled,
                                        ' which the snap had cleared.
                                        triangle19_1.Top = triangle19_2.Top
                                        triangle19_1.Left = triangle19_2.Left
                                        triangle19_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Neighbour below: a placed tile with the same left and a top exactly 53 px lower is
        ' checked on its h side, with codes 1 or 4. Its value goes to chiffre4h.
        If trg1 = 1 Then
COLONNE3:
            For f = 1 To 61
LIGNE3:
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle19_1.Top + 53 = ctrl3.Top And triangle19_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' The rejection restores the position and the enabled
                                        ' state in the same way as the right-neighbour check does.
                                        triangle19_1.Top = triangle19_2.Top
                                        triangle19_1.Left = triangle19_2.Left
                                        triangle19_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
' This overlap guard runs whether or not a snap happened. It scans the odd-suffix names _1, _3 and
' _5 and rejects the drop when a placed one sits at exactly the same position.
COLONNE4:
        For h = 1 To 61
LIGNE4:
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle19_1 is itself in this odd-suffix scan and is disabled after
                            ' a snap, so the name test keeps it from matching itself.
                            If triangle19_1.Top = ctrl4.Top And triangle19_1.Left = ctrl4.Left And ctrl4.Name <> "triangle19_1" Then
                                triangle19_1.Enabled = True
                                triangle19_1.Top = triangle19_2.Top
                                triangle19_1.Left = triangle19_2.Left
                                triangle19_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The calculseul form is built only for a right-of placement. It is shown first and then
        ' filled, with three operand pairs that each have their own sign box.
        If trg1 = 1 Then
            Dim calc As New calculseul
            calc.Show()
            ' operation picks the sign. Operation 1 '+' keeps the anchor value first; 2 '-' and 4
            ' ':' put the larger value first; 3 'x' orders the pair at random.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example with operation 2: chiffre2d 5 and chiffre1g 9 fail the test, so the pair
                ' shows 9 - 5.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal odds. A 1 keeps the anchor value first; a 2 swaps the pair.
                mul = Int((2 * Rnd()) + 1)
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
            ' The second pair is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's chiffre3g with chiffre1d, using the same ordering rule for each
            ' operation.
            If trd1 = 1 Then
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' The third pair is filled only when the tile below matched, and it pairs chiffre4h
            ' with chiffre1b.
            If trh1 = 1 Then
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' Pairs with no matching neighbour are filled with "/" and their result boxes are
            ' disabled, so only real pairs can take an answer.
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
            ' total is disabled when only the first pair exists.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each used pair get nombrechiffre followed
            ' by " x". m1/m2 belong to the first pair, m3/m4 to the second and m5/m6 to the third.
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
        ' 2eme rangee 
        If trg1 = 0 Then
            ' This branch runs only when no right-of anchor was found, and it mirrors row 1 toward
            ' the left. The target spot is 30 px left of the anchor, the anchor's g side must be 3
            ' or 4, and its value goes to chiffre2g.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 200, Top 100 and a release at Left
                                ' 178, Top 104 give 178 - 170 = 8 and 4. Both are in range, so the
                                ' tile snaps to Left 170, Top 100.
                                If triangle19_1.Top - ctrl.Top <= 10 And triangle19_1.Top - ctrl.Top >= -10 And triangle19_1.Left - (ctrl.Left - 30) <= 10 And triangle19_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle19_1.Top = ctrl.Top
                                        triangle19_1.Left = ctrl.Left - 30
                                        triangle19_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1   ' pour savoir si le triangle est mis a gauche
                                    Else
                                        triangle19_1.Top = triangle19_2.Top
                                        triangle19_1.Left = triangle19_2.Left
                                        ' The anchor rejection happens before any disable, so only
                                        ' the position needs restoring.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' a gauche
            If trg2 = 1 Then
                ' A placed tile exactly 30 px further left must show a d-side code of 2 or 4. Its
                ' value becomes chiffre3d, which is later paired with chiffre1g.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle19_1.Left - 30 = ctrl2.Left And triangle19_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle19_1.Top = triangle19_2.Top
                                            triangle19_1.Left = triangle19_2.Left
                                            triangle19_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same below-neighbour check as in row 1, recorded in trh2 and chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle19_1.Top + 53 = ctrl3.Top And triangle19_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle19_1.Top = triangle19_2.Top
                                            triangle19_1.Left = triangle19_2.Left
                                            triangle19_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap guard is repeated here because this branch may have moved the tile to a
            ' new spot.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle19_1.Top = ctrl4.Top And triangle19_1.Left = ctrl4.Left And ctrl4.Name <> "triangle19_1" Then
                                    triangle19_1.Enabled = True
                                    triangle19_1.Top = triangle19_2.Top
                                    triangle19_1.Left = triangle19_2.Left
                                    triangle19_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form mirrors row 1 with the sides swapped. The anchor's chiffre2g pairs with
            ' chiffre1d, and a left neighbour's chiffre3d pairs with chiffre1g.
            If trg2 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Operations 2 and 4 again put the larger value first. Example: chiffre2g 7
                    ' and chiffre1d 2 give 7 - 2 or 7 : 2.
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
                    ' This is the same coin flip as above: a 1 keeps chiffre2g first and a 2 swaps
                    ' the pair.
                    mul = Int((2 * Rnd()) + 1)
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
                If trd2 = 1 Then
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' The below pair uses chiffre4h and chiffre1b exactly as row 1 does, keyed here on
                ' trh2.
                If trh2 = 1 Then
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Placeholders for missing pairs follow the same rules as in row 1, keyed on trd2
                ' and trh2.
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
                ' The multiplier labels are filled only for the pairs that were actually used.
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
        ' 3eme rangee 
        If trg1 = 0 And trg2 = 0 Then
            ' This branch runs only when neither side placement found an anchor. The tile snaps 53
            ' px above an anchor with a ±10 px window on both axes, and the anchor's h side must
            ' be code 1 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: an anchor at Top 300, Left 100 and a release at Top
                                ' 250, Left 104 give 250 - 300 + 53 = 3 and 104 - 100 = 4. Both
                                ' are in range, so the tile snaps to Top 247, Left 100.
                                If triangle19_1.Top - ctrl.Top + 53 <= 10 And triangle19_1.Top - ctrl.Top + 53 >= -10 And triangle19_1.Left - ctrl.Left <= 10 And triangle19_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle19_1.Top = ctrl.Top - 53
                                        triangle19_1.Left = ctrl.Left
                                        triangle19_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle19_1.Top = triangle19_2.Top
                                        triangle19_1.Left = triangle19_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour of the snapped tile: a placed tile exactly 30 px to the left must
            ' show a d-side code of 2 or 4. It is stored in chiffre3d and flagged in trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle19_1.Left - 30 = ctrl2.Left And triangle19_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle19_1.Top = triangle19_2.Top
                                            triangle19_1.Left = triangle19_2.Left
                                            triangle19_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A placed tile exactly 30 px to the right is checked on its g side with codes 3 or 4,
            ' and a mismatch rejects the drop.
            If trg3 = 1 Then
                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle19_1.Left + 30 = ctrl3.Left And triangle19_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle19_1.Top = triangle19_2.Top
                                            triangle19_1.Left = triangle19_2.Left
                                            triangle19_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap guard works the same way as in the other rows and runs after this
            ' branch's snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle19_1.Top = ctrl4.Top And triangle19_1.Left = ctrl4.Left And ctrl4.Name <> "triangle19_1" Then
                                    triangle19_1.Enabled = True
                                    triangle19_1.Top = triangle19_2.Top
                                    triangle19_1.Left = triangle19_2.Left
                                    triangle19_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form pairs the anchor's chiffre2h with chiffre1b first, then a left neighbour's
            ' chiffre3d with chiffre1g, then the below pair keyed on trh3.
            If trg3 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2h
                    calc.chiffre2.Text = chiffre1b
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example with operation 4: chiffre2h 8 and chiffre1b 2 pass the test, giving
                    ' 8 : 2.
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
                    ' This coin flip works as in the other rows: a 1 keeps chiffre2h first and a 2
                    ' swaps the pair.
                    mul = Int((2 * Rnd()) + 1)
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
                ' The second pair follows the same ordering rules as row 2's left-neighbour pair.
                If trd3 = 1 Then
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
                        mul = Int((2 * Rnd()) + 1)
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
                If trh3 = 1 Then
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Placeholders and disabled result boxes for missing pairs follow the same rules
                ' as in the other rows.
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
                If trd3 = 0 And trh3 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If
                ' The multiplier labels are set only for the pairs this placement filled.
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

        ' A successful anchor in any of the three rows counts once toward compteurtriangle, which
        ' is shown in compteur. Rejections exit earlier and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        ' When no anchor was within any snap window, the tile goes back to triangle19_2's
        ' position. It stays enabled because nothing disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle19_1.Top = triangle19_2.Top
            triangle19_1.Left = triangle19_2.Left
        End If
    End Sub


End Class
