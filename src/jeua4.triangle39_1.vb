' Handles the release of the draggable picture triangle39_1 on Panel1: a right click swaps it for
' triangle39_2, and any other release tries to attach it to an already placed piece. Three
' placements are tried in order: with a placed piece to its left, then to its right, then below
' it. A later placement is tried only if the earlier ones did not snap, and the first that matches
' moves the piece, disables it, and then looks for further touching pieces on its other sides.
' Each touching edge is accepted only when the colour code produced through couleur_triangle
' allows it, and its number is read through chiffrage. A refused edge or an overlap sends the
' piece back to triangle39_2's position; a success opens a calculseul form with one arithmetic
' pair per touching edge and raises the placement counter.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle39_1. Buttons 2 and 1 are tested
    ''' separately, so the placement work below runs for every button except 2, and a left release
    ''' also clears the drag flag first.
    ''' </summary>
    Private Sub triangle39_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle39_1.MouseUpEvent
        ' A right click places nothing. It hides this picture, shows triangle39_2 in its place on
        ' top of the other controls, and leaves before any shared state below is touched.
        If e.button = 2 Then ' Clique-Droit
            triangle39_1.Visible = False
            triangle39_2.Visible = True
            triangle39_2.BringToFront() 'Dessus
            Exit Sub
        End If

        If e.button = 1 Then ' Clique gauche
            ' _mouseDown is cleared before the placement checks, so the drag state ends even when
            ' one of those checks leaves early with Exit Sub.
            _mouseDown = False
        End If

        ' At most one of these forms is created per call, because each later placement case runs
        ' only while the flags of the earlier ones are still 0.
        Dim object1 As calculseul
        Dim object2 As calculseul
        Dim object3 As calculseul

        ' These flags are not locals, so they are zeroed on every release. trg1, trg2 and trg3
        ' record which placement case snapped the piece; the trd and trh flags record whether a
        ' second and a third touching piece were found. A 1 left over from an earlier drop would
        ' otherwise open extra rows in the calculation form or skip a case.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers for this piece's three edges. chiffre1g is paired with a neighbour's d
        ' number, chiffre1d with a neighbour's g number, and chiffre1b with a neighbour's h
        ' number. They are set on every call before the forms below read them.
        chiffre1g = 6
        chiffre1d = 9
        chiffre1b = 3

        ' les colonnes
        For a = 1 To 61
            ' Candidates are the pictures named triangle<1..61>_<2|4|6>; the odd-suffixed ones,
            ' this piece included, are checked only later for overlap. Only disabled pictures
            ' count, matching the way this handler disables triangle39_1 once it snaps, and only
            ' those whose Top is above socle1.Top minus one piece height.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Controls are found by comparing names over all of Panel1.Controls, so each of
                ' the 183 generated names costs a full pass over the panel.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the 8-character prefix "triangle" and
                            ' keeps the rest, so "triangle12_4" gives couleur1 = "coul12_4d". The
                            ' test just below relies on couleur_triangle() having turned couleur1
                            ' into the code held in couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' This snap test has a 10-pixel tolerance on each axis and aims for a
                            ' spot 30 pixels right of ctrl at the same height. Example: ctrl at
                            ' Top 100, Left 220 and this piece at Top 108, Left 247 give
                            ' differences 8 and -3, so the test matches and the piece moves to Top
                            ' 100, Left 250.
                            If triangle39_1.Top - ctrl.Top <= 10 And triangle39_1.Top - ctrl.Top >= -10 And triangle39_1.Left - (ctrl.Left + 30) <= 10 And triangle39_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only codes 1 and 4 are accepted on the neighbour's d edge. Any
                                ' other code sends the piece back to triangle39_2's position and
                                ' leaves with no form and no count.
                                If couleur = 1 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage() is called with chiffre set to the same "coul..d"
                                    ' name, and its d result is then taken from chiffred. The call
                                    ' must come before the read because chiffred is shared and
                                    ' still holds the previous result.
                                    chiffrage()
                                    chiffre2d = chiffred

                                    triangle39_1.Top = ctrl.Top
                                    triangle39_1.Left = ctrl.Left + 30

                                    ' Disabling the piece marks it as placed. The overlap loops
                                    ' further down compare it against disabled pieces and exclude
                                    ' it only by its own name.
                                    triangle39_1.Enabled = False
                                    trg1 = 1

                                Else
                                    ' Refusing here puts the piece back and leaves at once, so a
                                    ' later candidate in the scan cannot accept it.
                                    triangle39_1.Top = triangle39_2.Top
                                    triangle39_1.Left = triangle39_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Once snapped, the piece looks for a second placed piece exactly 30 pixels to its right
        ' at the same Top. No tolerance is used here because the piece now holds its snapped
        ' coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle39_1.Left + 30 = ctrl2.Left And triangle39_1.Top = ctrl2.Top Then

                                    ' The right neighbour's g edge must carry code 3 or 4.
                                    ' Otherwise the whole placement is undone, the piece is
                                    ' re-enabled, and the handler leaves.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle39_1.Top = triangle39_2.Top
                                        triangle39_1.Left = triangle39_2.Left
                                        triangle39_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' For the third edge it looks for a placed piece exactly 53 pixels lower at the same Left,
        ' whose h edge must carry code 2 or 4. Its number goes to chiffre4h, and trh1 opens the
        ' third row of the form.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle39_1.Top + 53 = ctrl3.Top And triangle39_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle39_1.Top = triangle39_2.Top
                                        triangle39_1.Left = triangle39_2.Left
                                        triangle39_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' les lignes
        For h = 1 To 61
            ' This overlap check covers the odd-suffixed pictures. If a disabled one sits at
            ' exactly this piece's coordinates, the drop is refused and the piece returns to
            ' triangle39_2's position. The loop runs whether or not case 1 snapped, so it also
            ' tests the raw drop position.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the piece from matching itself, since
                            ' triangle39_1 lies in this same name range and is disabled after
                            ' snapping.
                            If triangle39_1.Top = ctrl4.Top And triangle39_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle39_1" Then

                                ' The piece is re-enabled so that it is no longer treated as
                                ' placed.
                                triangle39_1.Enabled = True
                                triangle39_1.Top = triangle39_2.Top
                                triangle39_1.Left = triangle39_2.Left
                                triangle39_1.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then
            ' calculseul is opened with Show, so the handler does not wait and fills the labels
            ' after the form is visible. Row 1 pairs the left neighbour's d number chiffre2d with
            ' chiffre1g.
            object1 = New calculseul
            object1.Show()

            ' operation picks the sign. With 1 the neighbour's number comes first; with 2 and 4
            ' the larger value goes into chiffre1; with 3 the order is chosen at random.
            If operation = 1 Then
                object1.chiffre1.Text = chiffre2d
                object1.chiffre2.Text = chiffre1g
                object1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example for subtraction: chiffre2d 4 and chiffre1g 6 fail this test, so chiffre1
                ' shows 6 and chiffre2 shows 4.
                If chiffre2d > chiffre1g Then
                    object1.chiffre1.Text = chiffre2d
                    object1.chiffre2.Text = chiffre1g
                Else
                    object1.chiffre1.Text = chiffre1g
                    object1.chiffre2.Text = chiffre2d
                End If
                object1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer. Int(2 * Rnd() + 1) maps Rnd's range [0, 1)
                ' onto [1, 3), so mul is 1 or 2 with even odds and decides which operand is shown
                ' first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    object1.chiffre1.Text = chiffre2d
                    object1.chiffre2.Text = chiffre1g
                Else
                    object1.chiffre1.Text = chiffre1g
                    object1.chiffre2.Text = chiffre2d
                End If
                object1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    object1.chiffre1.Text = chiffre2d
                    object1.chiffre2.Text = chiffre1g
                Else
                    object1.chiffre1.Text = chiffre1g
                    object1.chiffre2.Text = chiffre2d
                End If
                object1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a right-hand neighbour was found. It shows chiffre3g
            ' against chiffre1d under the same ordering rules for each operation.
            If trd1 = 1 Then
                If operation = 1 Then
                    object1.chiffre3.Text = chiffre3g
                    object1.chiffre4.Text = chiffre1d
                    object1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        object1.chiffre3.Text = chiffre3g
                        object1.chiffre4.Text = chiffre1d
                    Else
                        object1.chiffre3.Text = chiffre1d
                        object1.chiffre4.Text = chiffre3g
                    End If
                    object1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        object1.chiffre3.Text = chiffre3g
                        object1.chiffre4.Text = chiffre1d
                    Else
                        object1.chiffre3.Text = chiffre1d
                        object1.chiffre4.Text = chiffre3g
                    End If
                    object1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        object1.chiffre3.Text = chiffre3g
                        object1.chiffre4.Text = chiffre1d
                    Else
                        object1.chiffre3.Text = chiffre1d
                        object1.chiffre4.Text = chiffre3g
                    End If
                    object1.signe2.Text = ":"
                End If
            End If

            ' Row 3 is filled only when a lower neighbour was found. It shows chiffre4h against
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    object1.chiffre5.Text = chiffre4h
                    object1.chiffre6.Text = chiffre1b
                    object1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        object1.chiffre5.Text = chiffre4h
                        object1.chiffre6.Text = chiffre1b
                    Else
                        object1.chiffre5.Text = chiffre1b
                        object1.chiffre6.Text = chiffre4h
                    End If
                    object1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        object1.chiffre5.Text = chiffre4h
                        object1.chiffre6.Text = chiffre1b
                    Else
                        object1.chiffre5.Text = chiffre1b
                        object1.chiffre6.Text = chiffre4h
                    End If
                    object1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        object1.chiffre5.Text = chiffre4h
                        object1.chiffre6.Text = chiffre1b
                    Else
                        object1.chiffre5.Text = chiffre1b
                        object1.chiffre6.Text = chiffre4h
                    End If
                    object1.signe3.Text = ":"
                End If
            End If

            ' A row with no touching neighbour is filled with "/" and its result box is disabled,
            ' so answers can be entered only for edges in use.
            If trd1 = 0 Then
                object1.chiffre3.Text = "/"
                object1.chiffre4.Text = "/"
                object1.resultat2.Text = "/"
                object1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                object1.chiffre5.Text = "/"
                object1.chiffre6.Text = "/"
                object1.resultat3.Text = "/"
                object1.resultat3.Enabled = False
            End If
            ' The total is disabled only when neither the second nor the third row is in use. A
            ' lone first row still leaves the total box as it is.
            If trd1 = 0 And trh1 = 0 Then
                object1.total.Text = "/"
                object1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the operands of each row in use get the prefix
            ' nombrechiffre followed by " x". Rows turned off above keep their m labels unchanged.
            If chiffremultiple = 1 Then
                object1.m1.Text = nombrechiffre & " x"
                object1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    object1.m3.Text = nombrechiffre & " x"
                    object1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    object1.m5.Text = nombrechiffre & " x"
                    object1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Case 2 runs only when case 1 did not snap. Its target is 30 pixels left of a placed
        ' piece, found with the same 10-pixel tolerance and checked against that piece's g edge,
        ' which must carry code 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: ctrl at Top 100, Left 300 and this piece at Top 95,
                                ' Left 265 give differences -5 and 265 - 270 = -5, so the piece
                                ' snaps to Top 100, Left 270.
                                If triangle39_1.Top - ctrl.Top <= 10 And triangle39_1.Top - ctrl.Top >= -10 And triangle39_1.Left - (ctrl.Left - 30) <= 10 And triangle39_1.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle39_1.Top = ctrl.Top
                                        triangle39_1.Left = ctrl.Left - 30

                                        triangle39_1.Enabled = False
                                        trg2 = 1
                                        ' gauche records that case 2 was used; nothing in this
                                        ' handler reads it.
                                        gauche = 1

                                    Else
                                        triangle39_1.Top = triangle39_2.Top
                                        triangle39_1.Left = triangle39_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' For its second edge, case 2 looks for a placed piece exactly 30 pixels to the left,
            ' whose d edge must carry code 1 or 4. It feeds chiffre3d and sets trd2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle39_1.Left - 30 = ctrl2.Left And triangle39_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle39_1.Top = triangle39_2.Top
                                            triangle39_1.Left = triangle39_2.Left
                                            triangle39_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The third edge of case 2 uses the same 53-pixel-lower test as case 1 and writes to
            ' the same chiffre4h field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle39_1.Top + 53 = ctrl3.Top And triangle39_1.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle39_1.Top = triangle39_2.Top
                                            triangle39_1.Left = triangle39_2.Left
                                            triangle39_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The overlap check from case 1 is repeated after the case-2 snap, so a piece moved
            ' onto an occupied spot is sent back.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' As in case 1, the piece is excluded by name because it is itself
                                ' one of the odd-suffixed pictures.
                                If triangle39_1.Top = ctrl4.Top And triangle39_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle39_1" Then
                                    triangle39_1.Enabled = True
                                    triangle39_1.Top = triangle39_2.Top
                                    triangle39_1.Left = triangle39_2.Left
                                    triangle39_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In the case-2 form, row 1 pairs the right neighbour's g number chiffre2g with
            ' chiffre1d. Row 2 pairs the left neighbour's d number chiffre3d with chiffre1g, and
            ' row 3 pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then
                object2 = New calculseul
                object2.Show()

                If operation = 1 Then
                    object2.chiffre1.Text = chiffre2g
                    object2.chiffre2.Text = chiffre1d
                    object2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        object2.chiffre1.Text = chiffre2g
                        object2.chiffre2.Text = chiffre1d
                    Else
                        object2.chiffre1.Text = chiffre1d
                        object2.chiffre2.Text = chiffre2g
                    End If
                    object2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        object2.chiffre1.Text = chiffre2g
                        object2.chiffre2.Text = chiffre1d
                    Else
                        object2.chiffre1.Text = chiffre1d
                        object2.chiffre2.Text = chiffre2g
                    End If
                    object2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        object2.chiffre1.Text = chiffre2g
                        object2.chiffre2.Text = chiffre1d
                    Else
                        object2.chiffre1.Text = chiffre1d
                        object2.chiffre2.Text = chiffre2g
                    End If
                    object2.signe1.Text = ":"
                End If

                ' Row 2 follows the same per-operation rules, with chiffre3d and chiffre1g as
                ' operands.
                If trd2 = 1 Then
                    If operation = 1 Then
                        object2.chiffre3.Text = chiffre3d
                        object2.chiffre4.Text = chiffre1g
                        object2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            object2.chiffre3.Text = chiffre3d
                            object2.chiffre4.Text = chiffre1g
                        Else
                            object2.chiffre3.Text = chiffre1g
                            object2.chiffre4.Text = chiffre3d
                        End If
                        object2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            object2.chiffre3.Text = chiffre3d
                            object2.chiffre4.Text = chiffre1g
                        Else
                            object2.chiffre3.Text = chiffre1g
                            object2.chiffre4.Text = chiffre3d
                        End If
                        object2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            object2.chiffre3.Text = chiffre3d
                            object2.chiffre4.Text = chiffre1g
                        Else
                            object2.chiffre3.Text = chiffre1g
                            object2.chiffre4.Text = chiffre3d
                        End If
                        object2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        object2.chiffre5.Text = chiffre4h
                        object2.chiffre6.Text = chiffre1b
                        object2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            object2.chiffre5.Text = chiffre4h
                            object2.chiffre6.Text = chiffre1b
                        Else
                            object2.chiffre5.Text = chiffre1b
                            object2.chiffre6.Text = chiffre4h
                        End If
                        object2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            object2.chiffre5.Text = chiffre4h
                            object2.chiffre6.Text = chiffre1b
                        Else
                            object2.chiffre5.Text = chiffre1b
                            object2.chiffre6.Text = chiffre4h
                        End If
                        object2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            object2.chiffre5.Text = chiffre4h
                            object2.chiffre6.Text = chiffre1b
                        Else
                            object2.chiffre5.Text = chiffre1b
                            object2.chiffre6.Text = chiffre4h
                        End If
                        object2.signe3.Text = ":"
                    End If
                End If

                ' Unused rows and the total are blanked and disabled exactly as in the case-1
                ' form.
                If trd2 = 0 Then
                    object2.chiffre3.Text = "/"
                    object2.chiffre4.Text = "/"
                    object2.resultat2.Text = "/"
                    object2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    object2.chiffre5.Text = "/"
                    object2.chiffre6.Text = "/"
                    object2.resultat3.Text = "/"
                    object2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    object2.total.Text = "/"
                    object2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    object2.m1.Text = nombrechiffre & " x"
                    object2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        object2.m3.Text = nombrechiffre & " x"
                        object2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        object2.m5.Text = nombrechiffre & " x"
                        object2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Case 3 runs only when neither side case snapped. Here this piece is placed 53 pixels
        ' above a placed piece, using that piece's h edge, which must carry code 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Adding 53 moves the target to ctrl.Top - 53. Example: ctrl at
                                ' Top 200, Left 100 and this piece at Top 150, Left 105 give 150 -
                                ' 200 + 53 = 3 and 5, so the piece snaps to Top 147, Left 100.
                                If triangle39_1.Top - ctrl.Top + 53 <= 10 And triangle39_1.Top - ctrl.Top + 53 >= -10 And triangle39_1.Left - ctrl.Left <= 10 And triangle39_1.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle39_1.Top = ctrl.Top - 53
                                        triangle39_1.Left = ctrl.Left

                                        triangle39_1.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle39_1.Top = triangle39_2.Top
                                        triangle39_1.Left = triangle39_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In case 3 the side neighbours share a single flag. A placed piece exactly 30 pixels
            ' to the left (d edge, code 1 or 4) sets chiffre3d, and one exactly 30 pixels to the
            ' right (g edge, code 3 or 4) sets chiffre3g; either one sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle39_1.Left - 30 = ctrl2.Left And triangle39_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle39_1.Top = triangle39_2.Top
                                            triangle39_1.Left = triangle39_2.Left
                                            triangle39_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This scan runs after the left-hand one, so a refused right edge still undoes a
            ' placement that the left edge had accepted.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()


                                    If triangle39_1.Left + 30 = ctrl3.Left And triangle39_1.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle39_1.Top = triangle39_2.Top
                                            triangle39_1.Left = triangle39_2.Left
                                            triangle39_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Overlap check for the case-3 position, with the same exclusion of this piece by
            ' name.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_1.Top = ctrl4.Top And triangle39_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle39_1" Then
                                    triangle39_1.Enabled = True
                                    triangle39_1.Top = triangle39_2.Top
                                    triangle39_1.Left = triangle39_2.Left
                                    triangle39_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In the case-3 form, row 1 pairs the lower neighbour's h number chiffre2h with
            ' chiffre1b, and row 2 shows chiffre3d with chiffre1g. trh3 is never set to 1 in this
            ' handler, so row 3 always ends up filled with "/" and disabled.
            If trg3 = 1 Then
                object3 = New calculseul
                object3.Show()

                If operation = 1 Then
                    object3.chiffre1.Text = chiffre2h
                    object3.chiffre2.Text = chiffre1b
                    object3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        object3.chiffre1.Text = chiffre2h
                        object3.chiffre2.Text = chiffre1b
                    Else
                        object3.chiffre1.Text = chiffre1b
                        object3.chiffre2.Text = chiffre2h
                    End If
                    object3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The random order works as in the other forms: mul = 1 shows the neighbour's
                    ' number first.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        object3.chiffre1.Text = chiffre2h
                        object3.chiffre2.Text = chiffre1b
                    Else
                        object3.chiffre1.Text = chiffre1b
                        object3.chiffre2.Text = chiffre2h
                    End If
                    object3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        object3.chiffre1.Text = chiffre2h
                        object3.chiffre2.Text = chiffre1b
                    Else
                        object3.chiffre1.Text = chiffre1b
                        object3.chiffre2.Text = chiffre2h
                    End If
                    object3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        object3.chiffre3.Text = chiffre3d
                        object3.chiffre4.Text = chiffre1g
                        object3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            object3.chiffre3.Text = chiffre3d
                            object3.chiffre4.Text = chiffre1g
                        Else
                            object3.chiffre3.Text = chiffre1g
                            object3.chiffre4.Text = chiffre3d
                        End If
                        object3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            object3.chiffre3.Text = chiffre3d
                            object3.chiffre4.Text = chiffre1g
                        Else
                            object3.chiffre3.Text = chiffre1g
                            object3.chiffre4.Text = chiffre3d
                        End If
                        object3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            object3.chiffre3.Text = chiffre3d
                            object3.chiffre4.Text = chiffre1g
                        Else
                            object3.chiffre3.Text = chiffre1g
                            object3.chiffre4.Text = chiffre3d
                        End If
                        object3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        object3.chiffre5.Text = chiffre4h
                        object3.chiffre6.Text = chiffre1b
                        object3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            object3.chiffre5.Text = chiffre4h
                            object3.chiffre6.Text = chiffre1b
                        Else
                            object3.chiffre5.Text = chiffre1b
                            object3.chiffre6.Text = chiffre4h
                        End If
                        object3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            object3.chiffre5.Text = chiffre4h
                            object3.chiffre6.Text = chiffre1b
                        Else
                            object3.chiffre5.Text = chiffre1b
                            object3.chiffre6.Text = chiffre4h
                        End If
                        object3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            object3.chiffre5.Text = chiffre4h
                            object3.chiffre6.Text = chiffre1b
                        Else
                            object3.chiffre5.Text = chiffre1b
                            object3.chiffre6.Text = chiffre4h
                        End If
                        object3.signe3.Text = ":"
                    End If
                End If

                ' Because trh3 stays 0 here, the total is disabled whenever trd3 is also 0.
                If trd3 = 0 Then
                    object3.chiffre3.Text = "/"
                    object3.chiffre4.Text = "/"
                    object3.resultat2.Text = "/"
                    object3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    object3.chiffre5.Text = "/"
                    object3.chiffre6.Text = "/"
                    object3.resultat3.Text = "/"
                    object3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    object3.total.Text = "/"
                    object3.total.Enabled = False
                End If

                ' The m labels are filled for rows 1 and 2 only. Row 3 is never in use in this
                ' case.
                If chiffremultiple = 1 Then
                    object3.m1.Text = nombrechiffre & " x"
                    object3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        object3.m3.Text = nombrechiffre & " x"
                        object3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        object3.m5.Text = nombrechiffre & " x"
                        object3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Any snap counts as one placed piece. compteurtriangle is the running count, and it is
        ' copied into the compteur label.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When no case matched, the piece is returned to triangle39_2's position. Enabled is left
        ' as it is because only a snap disables the piece.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle39_1.Top = triangle39_2.Top
            triangle39_1.Left = triangle39_2.Left
        End If

    End Sub

End Class
