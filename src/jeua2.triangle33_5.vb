' Handles the release of the draggable triangle33_5 piece on Panel1. A right-button release swaps
' it for triangle33_6. Any other release tries to snap it beside a piece already placed, then
' builds an arithmetic exercise from the matching edges. Placed pieces are the disabled triangle
' controls, found by building names of the form triangleN_M and scanning Panel1.Controls. Each
' edge's colour and number come from calls to couleur_triangle and chiffrage, driven through the
' shared fields couleur1, couleur, chiffre, chiffred, chiffreg and chiffreh. Three placements are
' tried in order (anchor on the left, anchor on the right, anchor below), and a later one runs
' only if the earlier ones found nothing.
Imports System.Math

Imports System.Drawing.Drawing2D
Imports Microsoft.Win32
Imports System.Data.OleDb
Imports System.Media


Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle33_5; e.button holds the button code, read
    ''' as 2 for the right button and 1 for the left. Every Exit Sub after the right-button branch
    ''' first puts the piece back on triangle33_2's spot, so the counter and the exercise window are
    ''' only reached after a full successful pass.
    ''' </summary>
    Private Sub triangle33_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle33_5.MouseUpEvent
        ' Form, Form2 and Form3 belong to the left-anchor, right-anchor and lower-anchor cases. A
        ' case is tried only while the earlier ones failed, so at most one calculseul window opens
        ' per release.
        Dim Form As calculseul
        Dim Form2 As calculseul
        Dim Form3 As calculseul


        ' The right button swaps triangle33_5 for triangle33_6 by hiding one and bringing the
        ' other to the front. The handler leaves here, so the placement logic below does not run for
        ' triangle33_5.
        If e.button = 2 Then

            triangle33_5.Visible = False
            triangle33_6.Visible = True
            triangle33_6.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown, a field that is not local to this handler; other
        ' non-right buttons still go on to placement.
        If e.button = 1 Then _mouseDown = False

        ' The nine flags are not declared here, so they keep their values between calls, and they
        ' are cleared first so a previous drop cannot make a case look matched. A trg flag marks a
        ' snapped anchor, trd a side neighbour and trh a neighbour 53 px lower; the digit names
        ' the placement case.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' Fixed numbers for triangle33_5's own edges. chiffre1g is paired with a neighbour's right
        ' edge, chiffre1d with a neighbour's left edge, and chiffre1b with the top edge of the
        ' piece 53 px lower.
        chiffre1g = 6
        chiffre1d = 9
        chiffre1b = 9

        ' Case 1 scan: a runs over 1 to 61 and b over 2, 4, 6. Each of the 183 even-suffixed
        ' names, triangle1_2 to triangle61_6, is looked up by walking every control in Panel1.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                ' triangle is not declared locally; it holds the name currently searched for, such
                ' as triangle33_4.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed, since this handler disables
                        ' triangle33_5 when it snaps. The Top test keeps as anchors only pieces
                        ' lying above socle1 by more than one triangle height; the neighbour scans
                        ' below do not apply this limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 strips the eight letters of triangle, so
                            ' triangle12_4 gives coul12_4d. The trailing d selects that piece's
                            ' right edge for couleur_triangle, and couleur is read after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            couleur_triangle()

                            ' Snap test: the drop must lie within 10 px, on both axes, of the spot
                            ' 30 px right of the anchor. Example: an anchor at Left 200, Top 100
                            ' and a drop at Left 236, Top 95 give differences of 6 and -5, so the
                            ' piece snaps to Left 230, Top 100.
                            If triangle33_5.Top - ctrl.Top <= 10 And triangle33_5.Top - ctrl.Top >= -10 And triangle33_5.Left - (ctrl.Left + 30) <= 10 And triangle33_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only couleur 3 or 4 on the anchor's right edge allows the join.
                                ' Any other value ends the handler at once, even if an anchor
                                ' later in the scan would have matched.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre is set to the same edge key before chiffrage runs,
                                    ' and the right-edge number is then taken from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping sets the exact anchor offset. The later neighbour
                                    ' and overlap scans compare positions for equality with no
                                    ' tolerance, so they depend on this.
                                    triangle33_5.Top = ctrl.Top
                                    triangle33_5.Left = ctrl.Left + 30
                                    'La couleur de droite est identifiée et son chiffre de droite connu (chiffre2d), le triangle33_5 a été placé à la bonne position

                                    triangle33_5.Enabled = False
                                    trg1 = 1

                                Else
                                    ' Colour mismatch: the piece is moved onto triangle33_2's
                                    ' position and nothing is counted.
                                    triangle33_5.Top = triangle33_2.Top
                                    triangle33_5.Left = triangle33_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Neighbour scans run only after a snap, because their exact position checks assume
        ' triangle33_5 sits at the snapped offset.
        If trg1 = 1 Then

            'triangle2 a gauche

            For c = 1 To 61

                ' Same even-suffix name scan as the anchor search, but with no height limit
                ' against socle1.
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g key reads the neighbour's left edge, the side that faces
                                ' triangle33_5 when the neighbour sits to its right.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' The neighbour must sit exactly 30 px to the right on the same
                                ' row; pieces within tolerance but off by a pixel are ignored.
                                If triangle33_5.Left + 30 = ctrl2.Left And triangle33_5.Top = ctrl2.Top Then


                                    ' The left edge must be couleur 2 or 4. A mismatch undoes the
                                    ' snap, re-enabling the piece because the anchor step disabled
                                    ' it, and ends without opening a window or counting.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()
                                        chiffre3g = chiffreg
                                        'La couleur t2 de gauche est identifiée et son chiffre de gauche connu (chiffre3g)
                                        trd1 = 1
                                    Else
                                        triangle33_5.Top = triangle33_2.Top
                                        triangle33_5.Left = triangle33_2.Left
                                        triangle33_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Lower-neighbour scan for case 1, also only after a snap.
        If trg1 = 1 Then

            'triangle3 en haut

            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                ' The piece 53 px lower at the same Left meets triangle33_5 with
                                ' its top edge (h key). It must be couleur 1 or 4, and its number
                                ' goes to chiffre4h.
                                If triangle33_5.Top + 53 = ctrl3.Top And triangle33_5.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()

                                        chiffre4h = chiffreh

                                        'La couleur t3 du haut est identifiée et son chiffre du haut connu (chiffre4h)

                                        trh1 = 1
                                    Else
                                        ' Mismatch on the lower edge undoes the snap in the same
                                        ' way as for the side neighbour.
                                        triangle33_5.Top = triangle33_2.Top
                                        triangle33_5.Left = triangle33_2.Left
                                        triangle33_5.Enabled = True

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap scan over the odd suffixes 1, 3, 5. If another placed piece of that set already
        ' sits at exactly triangle33_5's current spot, the piece is returned and re-enabled. It
        ' runs whether or not case 1 snapped, and before any window opens.
        For h = 1 To 61

            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name check skips triangle33_5 itself, which is disabled after
                            ' snapping and would otherwise always match its own position.
                            If triangle33_5.Top = ctrl4.Top And triangle33_5.Left = ctrl4.Left And ctrl4.Name <> "triangle33_5" Then
                                triangle33_5.Enabled = True
                                triangle33_5.Top = triangle33_2.Top
                                triangle33_5.Left = triangle33_2.Left
                                triangle33_5.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Case 1 window: the bottom row always pairs the anchor's right number chiffre2d with
        ' chiffre1g, and operation 1 to 4 picks +, -, x or : as the sign.
        If trg1 = 1 Then
            Form = New calculseul()
            Form.Show()

            ' Each operand written to a Text property is converted to its string form by the
            ' assignment.
            If operation = 1 Then
                Form.chiffre1.Text = chiffre2d
                Form.chiffre2.Text = chiffre1g
                Form.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. A chiffre2d of 7 against chiffre1g
                ' 6 shows 7 - 6, and a 4 shows 6 - 4; equal values take the Else branch, which
                ' gives the same pair.
                If chiffre2d > chiffre1g Then
                    Form.chiffre1.Text = chiffre2d
                    Form.chiffre2.Text = chiffre1g
                Else
                    Form.chiffre1.Text = chiffre1g
                    Form.chiffre2.Text = chiffre2d
                End If


                Form.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer and Rnd returns a value in [0, 1), so
                ' Int(2 * Rnd() + 1) is 1 or 2 and decides which factor of the product is written
                ' first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    Form.chiffre1.Text = chiffre2d
                    Form.chiffre2.Text = chiffre1g
                Else
                    Form.chiffre1.Text = chiffre1g
                    Form.chiffre2.Text = chiffre2d
                End If

                Form.signe1.Text = "x"
            ElseIf operation = 4 Then


                ' Division also puts the larger value first, so 9 and 3 show as 9 : 3.
                If chiffre2d > chiffre1g Then
                    Form.chiffre1.Text = chiffre2d
                    Form.chiffre2.Text = chiffre1g
                Else
                    Form.chiffre1.Text = chiffre1g
                    Form.chiffre2.Text = chiffre2d
                End If

                Form.signe1.Text = ":"
            End If

            'Operation du haut
            If trd1 = 1 Then
                ' Second row, only when a right-hand neighbour matched: its left number chiffre3g
                ' pairs with chiffre1d under the same sign and ordering rules.
                If operation = 1 Then
                    Form.chiffre3.Text = chiffre3g
                    Form.chiffre4.Text = chiffre1d
                    Form.signe2.Text = "+"
                ElseIf operation = 2 Then


                    If chiffre3g > chiffre1d Then
                        Form.chiffre3.Text = chiffre3g
                        Form.chiffre4.Text = chiffre1d
                    Else
                        Form.chiffre3.Text = chiffre1d
                        Form.chiffre4.Text = chiffre3g
                    End If

                    Form.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        Form.chiffre3.Text = chiffre3g
                        Form.chiffre4.Text = chiffre1d
                    Else
                        Form.chiffre3.Text = chiffre1d
                        Form.chiffre4.Text = chiffre3g
                    End If

                    Form.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        Form.chiffre3.Text = chiffre3g
                        Form.chiffre4.Text = chiffre1d
                    Else
                        Form.chiffre3.Text = chiffre1d
                        Form.chiffre4.Text = chiffre3g
                    End If

                    Form.signe2.Text = ":"
                End If
            End If


            'Opération de droite'
            If trh1 = 1 Then
                ' Third row, only with a matched lower neighbour: chiffre4h pairs with chiffre1b,
                ' with the same four sign branches.
                If operation = 1 Then
                    Form.chiffre5.Text = chiffre4h
                    Form.chiffre6.Text = chiffre1b
                    Form.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        Form.chiffre5.Text = chiffre4h
                        Form.chiffre6.Text = chiffre1b
                    Else
                        Form.chiffre5.Text = chiffre1b
                        Form.chiffre6.Text = chiffre4h
                    End If

                    Form.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        Form.chiffre5.Text = chiffre4h
                        Form.chiffre6.Text = chiffre1b
                    Else
                        Form.chiffre5.Text = chiffre1b
                        Form.chiffre6.Text = chiffre4h
                    End If

                    Form.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        Form.chiffre5.Text = chiffre4h
                        Form.chiffre6.Text = chiffre1b
                    Else
                        Form.chiffre5.Text = chiffre1b
                        Form.chiffre6.Text = chiffre4h
                    End If

                    Form.signe3.Text = ":"
                End If
            End If

            ' A missing neighbour fills its row with slashes and disables the matching result box,
            ' so only rows with real operands can be answered.
            If trd1 = 0 Then
                Form.chiffre3.Text = "/"
                Form.chiffre4.Text = "/"
                Form.resultat2.Text = "/"
                Form.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                Form.chiffre5.Text = "/"
                Form.chiffre6.Text = "/"
                Form.resultat3.Text = "/"
                Form.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both extra rows are missing, leaving just the
            ' bottom operation.
            If trd1 = 0 And trh1 = 0 Then
                Form.total.Text = "/"
                Form.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown operand gets a label of nombrechiffre followed
            ' by x. Rows filled with slashes get no label.
            If chiffremultiple = 1 Then
                Form.m1.Text = nombrechiffre & " x"
                Form.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    Form.m3.Text = nombrechiffre & " x"
                    Form.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    Form.m5.Text = nombrechiffre & " x"
                    Form.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        ' Case 2, tried only when no left anchor was found. The anchor now lies to the right, and
        ' its left edge (g key) is tested.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b


                    ' The anchor rules match case 1: disabled, and above socle1 by more than one
                    ' triangle height.
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The snap target is 30 px left of the anchor, within 10 px.
                                ' Example: an anchor at Left 300, Top 120 and a drop at Left 265,
                                ' Top 128 give 265 - 270 = -5 and 8, so the piece moves to Left
                                ' 270, Top 120.
                                If triangle33_5.Top - ctrl.Top <= 10 And triangle33_5.Top - ctrl.Top >= -10 And triangle33_5.Left - (ctrl.Left - 30) <= 10 And triangle33_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's left edge must be couleur 2 or 4, and its
                                    ' number becomes chiffre2g. Any other value returns the piece
                                    ' and ends the handler.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle33_5.Top = ctrl.Top
                                        triangle33_5.Left = ctrl.Left - 30
                                        triangle33_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this case and is not read in this
                                        ' handler.
                                        gauche = 1

                                    Else
                                        triangle33_5.Top = triangle33_2.Top
                                        triangle33_5.Left = triangle33_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Neighbour 30 px to the left on the same row, tested on its right edge (d key) for
            ' couleur 3 or 4; its number is stored in chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle33_5.Left - 30 = ctrl2.Left And triangle33_5.Top = ctrl2.Top Then

                                        ' A wrong colour here undoes the snap and re-enables the
                                        ' piece, as in case 1.
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle33_5.Top = triangle33_2.Top
                                            triangle33_5.Left = triangle33_2.Left
                                            triangle33_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'triangle3 en haut

            If trg2 = 1 Then
                ' Lower-neighbour check identical to case 1's, except that it sets trh2.
                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle33_5.Top + 53 = ctrl3.Top And triangle33_5.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()


                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle33_5.Top = triangle33_2.Top
                                            triangle33_5.Left = triangle33_2.Left
                                            triangle33_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same overlap scan as in case 1, repeated here because this case may have moved the
            ' piece.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' Only an exact Top and Left match with another disabled
                                ' odd-suffixed piece counts as an overlap.
                                If triangle33_5.Top = ctrl4.Top And triangle33_5.Left = ctrl4.Left And ctrl4.Name <> "triangle33_5" Then
                                    triangle33_5.Enabled = True
                                    triangle33_5.Top = triangle33_2.Top
                                    triangle33_5.Left = triangle33_2.Left
                                    triangle33_5.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'Menu calcul seule

            If trg2 = 1 Then

                ' The case 2 window mirrors case 1 with the sides swapped: the bottom row pairs
                ' chiffre2g with chiffre1d, and the second row pairs chiffre3d with chiffre1g.
                Form2 = New calculseul()
                Form2.Show()


                'operation du bas

                If operation = 1 Then
                    Form2.chiffre1.Text = chiffre2g
                    Form2.chiffre2.Text = chiffre1d
                    Form2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction and division put the larger value first, as in case 1.
                    If chiffre2g > chiffre1d Then
                        Form2.chiffre1.Text = chiffre2g
                        Form2.chiffre2.Text = chiffre1d
                    Else
                        Form2.chiffre1.Text = chiffre1d
                        Form2.chiffre2.Text = chiffre2g
                    End If


                    Form2.signe1.Text = "-"
                ElseIf operation = 3 Then

                    ' For products the order of the two factors is random, exactly as in case 1.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        Form2.chiffre1.Text = chiffre2g
                        Form2.chiffre2.Text = chiffre1d
                    Else
                        Form2.chiffre1.Text = chiffre1d
                        Form2.chiffre2.Text = chiffre2g
                    End If
                    Form2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        Form2.chiffre1.Text = chiffre2g
                        Form2.chiffre2.Text = chiffre1d
                    Else
                        Form2.chiffre1.Text = chiffre1d
                        Form2.chiffre2.Text = chiffre2g
                    End If
                    Form2.signe1.Text = ":"

                End If


                'operation du haut

                If trd2 = 1 Then

                    ' The second row is filled only when the left neighbour matched.
                    If operation = 1 Then
                        Form2.chiffre3.Text = chiffre3d
                        Form2.chiffre4.Text = chiffre1g
                        Form2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            Form2.chiffre3.Text = chiffre3d
                            Form2.chiffre4.Text = chiffre1g
                        Else
                            Form2.chiffre3.Text = chiffre1g
                            Form2.chiffre4.Text = chiffre3d
                        End If

                        Form2.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            Form2.chiffre3.Text = chiffre3d
                            Form2.chiffre4.Text = chiffre1g
                        Else
                            Form2.chiffre3.Text = chiffre1g
                            Form2.chiffre4.Text = chiffre3d

                        End If

                        Form2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            Form2.chiffre3.Text = chiffre3d
                            Form2.chiffre4.Text = chiffre1g
                        Else
                            Form2.chiffre3.Text = chiffre1g
                            Form2.chiffre4.Text = chiffre3d
                        End If

                        Form2.signe2.Text = ":"

                    End If

                End If

                'opération à droite

                If trh2 = 1 Then

                    ' The third row uses the same chiffre4h and chiffre1b as in case 1.
                    If operation = 1 Then
                        Form2.chiffre5.Text = chiffre4h
                        Form2.chiffre6.Text = chiffre1b

                        Form2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            Form2.chiffre5.Text = chiffre4h
                            Form2.chiffre6.Text = chiffre1b
                        Else
                            Form2.chiffre5.Text = chiffre1b
                            Form2.chiffre6.Text = chiffre4h
                        End If

                        Form2.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            Form2.chiffre5.Text = chiffre4h
                            Form2.chiffre6.Text = chiffre1b
                        Else
                            Form2.chiffre5.Text = chiffre1b
                            Form2.chiffre6.Text = chiffre4h
                        End If


                        Form2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            Form2.chiffre5.Text = chiffre4h
                            Form2.chiffre6.Text = chiffre1b
                        Else
                            Form2.chiffre5.Text = chiffre1b
                            Form2.chiffre6.Text = chiffre4h
                        End If


                        Form2.signe3.Text = ":"

                    End If
                End If
                ' Slash filling and disabling follow the case 1 rules, keyed on trd2 and trh2.
                If trd2 = 0 Then
                    Form2.chiffre3.Text = "/"
                    Form2.chiffre4.Text = "/"
                    Form2.resultat2.Text = "/"
                    Form2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    Form2.chiffre5.Text = "/"
                    Form2.chiffre6.Text = "/"
                    Form2.resultat3.Text = "/"
                    Form2.resultat3.Enabled = False
                End If

                ' total is disabled only if neither extra row has operands.
                If trd2 = 0 And trh2 = 0 Then
                    Form2.total.Text = "/"
                    Form2.total.Enabled = False
                End If
                'operation multiple
                If chiffremultiple = 1 Then
                    ' Operand labels follow the case 1 rules.
                    Form2.m1.Text = nombrechiffre & " x"
                    Form2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        Form2.m3.Text = nombrechiffre & " x"
                        Form2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        Form2.m5.Text = nombrechiffre & " x"
                        Form2.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' Case 3, tried only when neither side anchor matched. triangle33_5 is placed 53 px above
        ' an anchor and meets the anchor's top edge (h key).
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The anchor filter is the same as in the two side cases.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The tolerance applies to Top - ctrl.Top + 53, so the drop should
                                ' sit about 53 px above the anchor. Example: an anchor at Top 300,
                                ' Left 150 and a drop at Top 250, Left 155 give 3 and 5, so the
                                ' piece snaps to Top 247, Left 150.
                                If triangle33_5.Top - ctrl.Top + 53 <= 10 And triangle33_5.Top - ctrl.Top + 53 >= -10 And triangle33_5.Left - ctrl.Left <= 10 And triangle33_5.Left - ctrl.Left >= -10 Then

                                    ' The anchor's top edge must be couleur 1 or 4, and its number
                                    ' becomes chiffre2h.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        triangle33_5.Top = ctrl.Top - 53
                                        triangle33_5.Left = ctrl.Left
                                        triangle33_5.Enabled = False


                                        trg3 = 1


                                    Else
                                        triangle33_5.Top = triangle33_2.Top
                                        triangle33_5.Left = triangle33_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next


            ' Left neighbour in case 3: it must sit exactly 30 px left on the same row, with its
            ' right edge couleur 3 or 4. Its number goes to chiffre3d and flag trd3 is set.
            If trg3 = 1 Then

                'triangle2 a destination de  triangle33_5 à gauche

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle33_5.Left - 30 = ctrl2.Left And triangle33_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle33_5.Top = triangle33_2.Top
                                            triangle33_5.Left = triangle33_2.Left
                                            triangle33_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right neighbour in case 3: its left edge must be couleur 2 or 4 and its number goes
            ' to chiffre3g. It sets the same trd3 flag as the left neighbour.
            If trg3 = 1 Then

                'triangle3 a destination de  triangle33_5 à droite

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' Both side checks use exact equality against the snapped
                                    ' position, with no tolerance.
                                    If triangle33_5.Left + 30 = ctrl3.Left And triangle33_5.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle33_5.Top = triangle33_2.Top
                                            triangle33_5.Left = triangle33_2.Left
                                            triangle33_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap scan again, this time for case 3's snapped spot.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle33_5.Top = ctrl4.Top And triangle33_5.Left = ctrl4.Left And ctrl4.Name <> "triangle33_5" Then
                                    triangle33_5.Enabled = True
                                    triangle33_5.Top = triangle33_2.Top
                                    triangle33_5.Left = triangle33_2.Left
                                    triangle33_5.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'Menu calcul seule

            If trg3 = 1 Then

                ' Case 3 window: the bottom row pairs the anchor's top number chiffre2h with
                ' chiffre1b, and the second row uses chiffre3d with chiffre1g.
                Form3 = New calculseul()
                Form3.Show()


                'operation du bas

                If operation = 1 Then
                    Form3.chiffre1.Text = chiffre2h
                    Form3.chiffre2.Text = chiffre1b
                    Form3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction puts the larger value first, the same rule as in the other
                    ' cases.
                    If chiffre2h > chiffre1b Then
                        Form3.chiffre1.Text = chiffre2h
                        Form3.chiffre2.Text = chiffre1b
                    Else
                        Form3.chiffre1.Text = chiffre1b
                        Form3.chiffre2.Text = chiffre2h
                    End If

                    Form3.signe1.Text = "-"
                ElseIf operation = 3 Then

                    ' For products a random 1 or 2 picks which factor is shown first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        Form3.chiffre1.Text = chiffre2h
                        Form3.chiffre2.Text = chiffre1b
                    Else
                        Form3.chiffre1.Text = chiffre1b
                        Form3.chiffre2.Text = chiffre2h
                    End If
                    Form3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        Form3.chiffre1.Text = chiffre2h
                        Form3.chiffre2.Text = chiffre1b
                    Else
                        Form3.chiffre1.Text = chiffre1b
                        Form3.chiffre2.Text = chiffre2h
                    End If
                    Form3.signe1.Text = ":"
                End If



                'opération du haut

                If trd3 = 1 Then

                    ' The second row is filled only when trd3 was set by either side neighbour.
                    If operation = 1 Then
                        Form3.chiffre3.Text = chiffre3d
                        Form3.chiffre4.Text = chiffre1g
                        Form3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            Form3.chiffre3.Text = chiffre3d
                            Form3.chiffre4.Text = chiffre1g
                        Else
                            Form3.chiffre3.Text = chiffre1g
                            Form3.chiffre4.Text = chiffre3d
                        End If

                        Form3.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            Form3.chiffre3.Text = chiffre3d
                            Form3.chiffre4.Text = chiffre1g
                        Else
                            Form3.chiffre3.Text = chiffre1g
                            Form3.chiffre4.Text = chiffre3d
                        End If
                        Form3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            Form3.chiffre3.Text = chiffre3d
                            Form3.chiffre4.Text = chiffre1g
                        Else
                            Form3.chiffre3.Text = chiffre1g
                            Form3.chiffre4.Text = chiffre3d
                        End If
                        Form3.signe2.Text = ":"
                    End If

                End If



                'operation à droite

                If trh3 = 1 Then

                    If operation = 1 Then
                        Form3.chiffre5.Text = chiffre4h
                        Form3.chiffre6.Text = chiffre1b
                        Form3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            Form3.chiffre5.Text = chiffre4h
                            Form3.chiffre6.Text = chiffre1b
                        Else
                            Form3.chiffre5.Text = chiffre1b
                            Form3.chiffre6.Text = chiffre4h
                        End If

                        Form3.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            Form3.chiffre5.Text = chiffre4h
                            Form3.chiffre6.Text = chiffre1b
                        Else
                            Form3.chiffre5.Text = chiffre1b
                            Form3.chiffre6.Text = chiffre4h
                        End If
                        Form3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            Form3.chiffre5.Text = chiffre4h
                            Form3.chiffre6.Text = chiffre1b
                        Else
                            Form3.chiffre5.Text = chiffre1b
                            Form3.chiffre6.Text = chiffre4h
                        End If

                        Form3.signe3.Text = ":"

                    End If
                End If
                ' Slash rules are the same as in the other cases, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    Form3.chiffre3.Text = "/"
                    Form3.chiffre4.Text = "/"
                    Form3.resultat2.Text = "/"
                    Form3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    Form3.chiffre5.Text = "/"
                    Form3.chiffre6.Text = "/"
                    Form3.resultat3.Text = "/"
                    Form3.resultat3.Enabled = False
                End If

                ' total is disabled only when both extra rows show slashes.
                If trd3 = 0 And trh3 = 0 Then
                    Form3.total.Text = "/"
                    Form3.total.Enabled = False
                End If

                'operation multiple
                If chiffremultiple = 1 Then
                    ' Operand labels follow the same rules as in the other two windows.
                    Form3.m1.Text = nombrechiffre & " x"
                    Form3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        Form3.m3.Text = nombrechiffre & " x"
                        Form3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        Form3.m5.Text = nombrechiffre & " x"
                        Form3.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If
        ' A successful snap in any case reaches here without an Exit Sub, so the shared
        ' compteurtriangle goes up by one and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle

        End If

        ' No anchor was within tolerance: the piece goes back to triangle33_2's position. Enabled
        ' is left unchanged, since no snap disabled it in this call.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle33_5.Top = triangle33_2.Top
            triangle33_5.Left = triangle33_2.Left
        End If

    End Sub

End Class
