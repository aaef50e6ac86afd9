' Handles the release of the draggable piece triangle12_5 on Panel1: apart from the right-click
' swap, it snaps the piece beside or above an already placed piece, or sends it back to
' triangle12_2's Top and Left. Three placements are tried in order: to the right of a placed
' piece, to its left, then above it. A later try runs only when the earlier ones did not snap, and
' each try is followed by neighbour checks and an overlap check that can cancel it. A successful
' drop opens a new calculseul form with one number pair per matched side, using the sign chosen by
' the shared operation value, starts Timer2 and raises the shared placement counter. State passes
' through class-level fields (the tr* flags, the chiffre* values, couleur, couleur1, chiffre), and
' couleur_triangle and chiffrage are each called only after couleur1 or chiffre has just been set.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Apart from the right-click path, every exit leaves triangle12_5 either snapped and disabled
    ''' or back at triangle12_2's Top and Left. The calculseul form and the counter are touched only
    ''' when the handler reaches the end of a placement block with its flag set, so any Exit Sub on
    ''' the way cancels both.
    ''' </summary>
    Private Sub triangle12_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle12_5.MouseUpEvent
        ' A right click swaps in triangle12_6 and brings it to the front. The handler leaves here,
        ' so the searches below do not run for triangle12_5.
        If e.button = 2 Then
            triangle12_5.Visible = False
            triangle12_6.Visible = True
            triangle12_6.BringToFront()
            Exit Sub

        End If
        ' Only the left button clears _mouseDown; any button other than the right one, the middle
        ' one included, still runs the placement search below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The flags are class-level and later tests read them, so all of them are cleared on every
        ' release. trg1, trg2 and trg3 record which placement snapped, and the trd* and trh* flags
        ' record whether a side or lower neighbour matched for that placement.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0 'trianglegauche
        trd2 = 0  'triangleduche position de base
        trh2 = 0
        trg3 = 0 'triangle duche
        trd3 = 0  'triangleduche position de base
        trh3 = 0
        ' chiffre1g, chiffre1d and chiffre1b are the numbers this piece shows on its left, right
        ' and lower-facing sides. In the form each is paired with the number from the neighbour
        ' side that touches it; for example, chiffre1g = 3 is paired with chiffre2d from a piece
        ' on the left.
        chiffre1g = 3
        chiffre1d = 9

        chiffre1b = 1
        ' First placement: look for a placed piece whose right side the drop is near. Only names
        ' with an even suffix (2, 4, 6) and an index from 1 to 61 are candidates, so 183 names are
        ' built. Each name is compared against every control in Panel1.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                ' Example: a = 12 and b = 4 give the name triangle12_4.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If (ctrl.Name = triangle) Then

                        ' Enabled = False marks a piece that is already in place, since this
                        ' handler disables triangle12_5 when it snaps. An anchor is skipped unless
                        ' its Top is above socle1.Top minus one triangle height. The neighbour
                        ' searches below do not apply this limit.
                        If (ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height)) Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives the key coul12_4d. The trailing letter (d, g or
                            ' h) picks the side whose colour, and later number, is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window: the drop must lie within 10 units, on both axes, of the
                            ' spot 30 to the right of the anchor. Example: an anchor at Left 100,
                            ' Top 200 and a drop at Left 135, Top 195 give 135 - 130 = 5 and 195 -
                            ' 200 = -5. Both are in range, so the piece moves to Left 130, Top
                            ' 200.
                            If (((triangle12_5.Top) - (ctrl.Top) <= 10) And ((triangle12_5.Top) - (ctrl.Top) >= -10) And (triangle12_5.Left - (ctrl.Left + 30) <= 10) And (triangle12_5.Left - (ctrl.Left + 30) >= -10)) Then

                                ' Accepted colours depend on the side looked up: 3 or 4 for a d
                                ' side, 2 or 4 for a g side, 1 or 4 for an h side. A colour of 4
                                ' therefore matches on every side.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' The result is copied out of chiffred into chiffre2d at once,
                                    ' because chiffred is read again after later chiffrage calls
                                    ' for other neighbours.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping copies exact coordinates, so the neighbour and
                                    ' overlap searches below can use exact equality instead of a
                                    ' tolerance.
                                    triangle12_5.Top = ctrl.Top
                                    triangle12_5.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The failing neighbour
                                    ' checks below re-enable it when they send it back.
                                    triangle12_5.Enabled = False

                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece returns to triangle12_2's
                                    ' position and the handler ends, so no form opens and the
                                    ' counter does not change.
                                    triangle12_5.Top = triangle12_2.Top  'trianglegauche
                                    triangle12_5.Left = triangle12_2.Left  'trianglegauche

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next



        ' Right-hand neighbour: a placed piece exactly 30 to the right on the same row must show
        ' an accepted g colour (2 or 4). Its number is then paired with chiffre1d in row two of
        ' the form.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If (ctrl2.Name = triangle2) Then
                            If (ctrl2.Enabled = False) Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The match must be exact. After the snap, triangle12_5.Left is
                                ' the anchor's Left plus 30, so a piece on the far side must sit
                                ' at the anchor's Left plus 60; with the anchor at 100, that is
                                ' Left 160.
                                If (triangle12_5.Left + 30 = ctrl2.Left) And (triangle12_5.Top = ctrl2.Top) Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatched neighbour undoes the snap: the piece
                                        ' returns to triangle12_2's position and is re-enabled,
                                        ' reversing the Enabled = False set when it snapped.
                                        triangle12_5.Top = triangle12_2.Top  'trianglegauche
                                        triangle12_5.Left = triangle12_2.Left  'trianglegauche
                                        triangle12_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Lower neighbour: a placed piece at the same Left and exactly 53 lower is checked on its
        ' h side, with accepted colours 1 or 4. A piece snapped at Top 200 needs one at Top 253.
        ' Its number is paired with chiffre1b in row three.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If (ctrl3.Name = triangle3) Then
                            If (ctrl3.Enabled = False) Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle12_5.Top + 53 = ctrl3.Top) And (triangle12_5.Left = ctrl3.Left) Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is shared by all three placements, since each
                                        ' checks the piece below through the same h lookup.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle12_5.Top = triangle12_2.Top  'trianglegauche
                                        triangle12_5.Left = triangle12_2.Left  'trianglegauche
                                        triangle12_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' Overlap check over the odd-suffix names (1, 3, 5): if another placed odd piece sits at
        ' exactly the same Top and Left, the drop is cancelled. triangle12_5 has an odd suffix and
        ' is disabled when it snaps, so it is excluded by name to stop it matching itself.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If (ctrl4.Name = triangle4) Then
                        If (ctrl4.Enabled = False) Then
                            ' This runs even when nothing snapped. An unsnapped drop is cancelled
                            ' only if it lands exactly on a placed odd piece.
                            If (triangle12_5.Top = ctrl4.Top) And (triangle12_5.Left = ctrl4.Left) And (ctrl4.Name <> "triangle12_5") Then
                                triangle12_5.Enabled = True
                                triangle12_5.Top = triangle12_2.Top  'trianglegauche
                                triangle12_5.Left = triangle12_2.Left  'trianglegauche
                                triangle12_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Reached only when the snap and every neighbour and overlap check have passed. Each
        ' successful drop creates and shows a new calculseul form, which is then filled row by
        ' row.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation selects the sign. With 1, addition keeps the fixed order (neighbour
            ' number, own number); with 2 and 4, subtraction and division put the value that
            ' compares greater first; with 3, multiplication uses a random order. Any other value
            ' leaves row one's numbers and sign unset.
            If operation = 1 Then

                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: with chiffre1g = 3, a neighbour value of 7 gives 7 - 3, while 2 gives 3
                ' - 2. Equal values fall into the Else branch, which puts the own value first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal chance. A result of 1 keeps the neighbour value first; 2 swaps
                ' the order.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"

            End If


            ' Row two is filled only when the right-hand neighbour matched, using the same
            ' operation rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then

                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If

            ' Row three follows the same rules for the piece below, pairing chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then

                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"

                End If
            End If
            ' A row with no matching neighbour shows "/" in its operands and result, and its
            ' result box is disabled.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' When neither extra row applies, the total box is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label gets nombrechiffre followed by " x".
            ' Row one is always labelled; rows two and three are labelled only when their
            ' neighbour matched.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If



        '-----------------------------------------------------------------------------------------------------------------------------------
        If trg1 = 0 Then

            ' Second placement, tried only when the first did not snap. The drop is tested against
            ' the spot 30 to the left of each placed even piece, so triangle12_5 ends up on the
            ' anchor's left and the anchor's g side meets this piece's right side.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If (ctrl.Name = triangle) Then

                            If (ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height)) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 100, Top 200 and a drop at Left 62,
                                ' Top 208 give 62 - 70 = -8 and 208 - 200 = 8. Both are within 10,
                                ' so the piece moves to Left 70, Top 200.
                                If (((triangle12_5.Top) - (ctrl.Top) <= 10) And ((triangle12_5.Top) - (ctrl.Top) >= -10) And (triangle12_5.Left - (ctrl.Left - 30) <= 10) And (triangle12_5.Left - (ctrl.Left - 30) >= -10)) Then

                                    ' The anchor's g side must show colour 2 or 4. Its number,
                                    ' copied into chiffre2g, is later paired with chiffre1d.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle12_5.Top = ctrl.Top
                                        triangle12_5.Left = ctrl.Left - 30
                                        triangle12_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this placement. It is a
                                        ' class-level field and is not reset at the start of this
                                        ' handler.
                                        gauche = 1
                                    Else
                                        triangle12_5.Top = triangle12_2.Top  'trianglegauche
                                        triangle12_5.Left = triangle12_2.Left  'trianglegauche

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Left-hand neighbour for the second placement: a placed piece exactly 30 left of the
            ' snapped position is checked on its d side (colours 3 or 4). Its number is paired
            ' with chiffre1g.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If (ctrl2.Name = triangle2) Then
                                If (ctrl2.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: snapped at Left 70, the neighbour must sit at Left
                                    ' 40 on the same Top.
                                    If (triangle12_5.Left - 30 = ctrl2.Left) And (triangle12_5.Top = ctrl2.Top) Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle12_5.Top = triangle12_2.Top  'trianglegauche
                                            triangle12_5.Left = triangle12_2.Left  'trianglegauche
                                            triangle12_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Lower neighbour, with the same rule as in the first placement: same Left, exactly 53
            ' lower, h side, colours 1 or 4.
            If trg2 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If (ctrl3.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle12_5.Top + 53 = ctrl3.Top) And (triangle12_5.Left = ctrl3.Left) Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle12_5.Top = triangle12_2.Top  'trianglegauche
                                            triangle12_5.Left = triangle12_2.Left  'trianglegauche
                                            triangle12_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' Same overlap test as above. It runs after the second placement's neighbour checks
            ' and before any form is created.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If (ctrl4.Enabled = False) Then
                                If (triangle12_5.Top = ctrl4.Top) And (triangle12_5.Left = ctrl4.Left) And (ctrl4.Name <> "triangle12_5") Then
                                    triangle12_5.Enabled = True
                                    triangle12_5.Top = triangle12_2.Top  'trianglegauche
                                    triangle12_5.Left = triangle12_2.Left  'trianglegauche
                                    triangle12_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form filling mirrors the first placement with the sides swapped. Row one pairs the
            ' anchor's g number with chiffre1d, and row two pairs the left neighbour's d number
            ' with chiffre1g.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then

                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction and division again put the value that compares greater first;
                    ' ties keep the own value first.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If


                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then

                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"

                    End If
                End If
                ' Rows without a matching neighbour are blanked with "/" and their boxes disabled,
                ' as in the first placement.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If


        ' Third placement, tried only when neither side placement snapped. The drop is tested
        ' against the spot 53 above each placed even piece, so the anchor's h side meets this
        ' piece's chiffre1b side.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If (ctrl.Name = triangle) Then

                            If (ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height)) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 to the vertical difference centres the window on the
                                ' anchor's Top minus 53. Example: an anchor at Left 100, Top 300
                                ' and a drop at Left 104, Top 250 give 250 - 300 + 53 = 3 and 104
                                ' - 100 = 4, so the piece moves to Left 100, Top 247.
                                If (((triangle12_5.Top) - (ctrl.Top) + 53 <= 10) And ((triangle12_5.Top) - (ctrl.Top) + 53 >= -10) And (triangle12_5.Left - (ctrl.Left) <= 10) And (triangle12_5.Left - (ctrl.Left) >= -10)) Then

                                    ' The anchor's h side must show colour 1 or 4; its number goes
                                    ' into chiffre2h.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle12_5.Top = ctrl.Top - 53
                                        triangle12_5.Left = ctrl.Left
                                        triangle12_5.Enabled = False

                                        trg3 = 1
                                    Else
                                        triangle12_5.Top = triangle12_2.Top  'trianglegauche
                                        triangle12_5.Left = triangle12_2.Left  'trianglegauche

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Both side neighbours are checked for this placement. First comes a piece exactly 30
            ' to the left, checked on its d side with colours 3 or 4.
            If trg3 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If (ctrl2.Name = triangle2) Then
                                If (ctrl2.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle12_5.Left - 30 = ctrl2.Left) And (triangle12_5.Top = ctrl2.Top) Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle12_5.Top = triangle12_2.Top  'trianglegauche
                                            triangle12_5.Left = triangle12_2.Left  'trianglegauche
                                            triangle12_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Then comes a piece exactly 30 to the right, checked on its g side with colours 2 or
            ' 4. Its number goes into chiffre3g, and it sets the same trd3 flag as the left-hand
            ' check.
            If trg3 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If (ctrl3.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle12_5.Left + 30 = ctrl3.Left) And (triangle12_5.Top = ctrl3.Top) Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle12_5.Top = triangle12_2.Top  'trianglegauche
                                            triangle12_5.Left = triangle12_2.Left  'trianglegauche
                                            triangle12_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap test, run after this placement's neighbour checks and before the form
            ' opens.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If (ctrl4.Enabled = False) Then
                                If (triangle12_5.Top = ctrl4.Top) And (triangle12_5.Left = ctrl4.Left) And (ctrl4.Name <> "triangle12_5") Then
                                    triangle12_5.Enabled = True
                                    triangle12_5.Top = triangle12_2.Top  'trianglegauche
                                    triangle12_5.Left = triangle12_2.Left  'trianglegauche
                                    triangle12_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row one pairs the anchor's h number, chiffre2h, with chiffre1b, under the same
            ' operation rules as the other placements.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"


                If operation = 1 Then

                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = ":"
                End If


                ' Row two is filled whenever either side neighbour matched, using the same
                ' operation rules.
                If trd3 = 1 Then
                    If operation = 1 Then

                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then

                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' Rows without a match are blanked with "/", and the total box is disabled when
                ' rows two and three are both blank.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' The counter rises once per successful drop. Every cancelling Exit Sub above returns
        ' before this point, so cancelled drops are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No placement snapped because the drop was outside every window, so the piece returns to
        ' triangle12_2's position. Enabled is left unchanged, because only a snap disables the
        ' piece.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle12_5.Top = triangle12_2.Top  'trianglegauche
            triangle12_5.Left = triangle12_2.Left  'trianglegauche
        End If
    End Sub

End Class
