' Handles the release of the draggable piece triangle27_2 on Panel1. A right release swaps it for
' triangle27_3; any other release tries to snap it next to a placed piece and, if it fits, opens a
' calculseul form with the operations it forms with its neighbours. Placement is tried in a fixed
' order: to the right of a placed piece (flags trg1/trd1/trh1), then to its left (trg2/trd2/trh2),
' then below it (trg3/trd3/trh3). Each later attempt runs only while every earlier first-contact
' flag is still 0. Each neighbour lookup builds a control name, finds the disabled control of that
' name in Panel1.Controls, and calls couleur_triangle for the colour code of the touching side and
' chiffrage for its number. A colour mismatch, or a placed piece with suffix _2, _4 or _6 already
' on the snapped spot, sends the piece back onto triangle27_1's position and leaves early.
Imports System.Windows.Forms.ToolTip
Imports Microsoft.VisualBasic.Devices
Imports System.Environment
Imports System.Drawing.Printing
Imports System.Drawing.Graphics
Imports AxTransPicture


Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle27_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle27_2.MouseUpEvent

        ' The right button swaps this piece for triangle27_3, brought to front so it is the one
        ' seen. The placement checks below do not run after a right release.
        If e.button = 2 Then
            triangle27_2.Visible = False
            triangle27_3.Visible = True
            triangle27_3.BringToFront()
            Exit Sub
        End If


        ' Only a left release clears _mouseDown. A release with any button other than left or
        ' right still runs all the placement checks below and leaves _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False


        End If

        ' All nine flags are reset on every release so a previous drop cannot leak into this one.
        ' trgN records the first contact of attempt N, and trdN and trhN the two further
        ' neighbours found after the snap. The calculseul filling, the return home and the counter
        ' at the end read only these flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0


        trg3 = 0
        trd3 = 0
        trh3 = 0

        'verification mouse move triangle

        chiffre1g = 7
        ' chiffre1g, chiffre1d and chiffre1h are this piece's own three numbers. In every attempt
        ' chiffre1g is paired with a neighbour's "d" number, chiffre1d with a "g" number, and
        ' chiffre1h with a "b" number. These pairs are what the calculseul rows display.
        chiffre1d = 4
        chiffre1h = 5

        ' gauche
        For a = 1 To 61
            ' Candidate neighbours are only controls named with suffix _1, _3 or _5 for indices 1
            ' to 61, which is 183 names. Each name is compared against every control in Panel1, so
            ' the whole panel is walked 183 times. The loops do not stop at a match, so every
            ' matching control is processed in turn.
            For b = 1 To 5 Step 2

                ' The colour and number keys below strip the 8-character "triangle" prefix with
                ' Mid(name, 9, 12). For a = 12 and b = 3 the name is "triangle12_3", Mid gives
                ' "12_3", and the key becomes "coul12_3d".
                triangle = ("triangle" & a & "_" & b)


                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces. The height test requires
                        ' the piece's top to lie more than one triangle1_1 height above socle1's
                        ' top. A piece released on or near the socle therefore never makes first
                        ' contact here, and unless a later check exits first, it ends up sent
                        ' home.
                        If ctrl.Enabled = False And triangle27_2.Top < (socle1.Top - triangle1_1.Height) Then

                            couleur1 = ("coul" & Mid(triangle, 9, 12) & "d")
                            ' couleur_triangle reads couleur1 and leaves its result in couleur.
                            ' The position test comes afterwards, so the call runs for every
                            ' placed candidate, however far away.
                            couleur_triangle()

                            ' Snap window: the piece's top must be within 10 px of the control's
                            ' top, and its left within 10 px of the control's left plus 30.
                            ' Example: control at Top 200, Left 100 and piece released at Top 207,
                            ' Left 123. The differences are 7 and -7, both in range, so the piece
                            ' snaps to Top 200, Left 130.
                            If triangle27_2.Top - ctrl.Top <= 10 And triangle27_2.Top - ctrl.Top >= -10 And (triangle27_2.Left - (ctrl.Left + 30) <= 10 And triangle27_2.Left - (ctrl.Left + 30) >= -10) Then

                                ' The placed control's "d" side must have colour code 1 or 4. Any
                                ' other code is a mismatch: the piece goes back onto triangle27_1
                                ' and the handler ends with no form and no count.
                                If couleur = 1 Or couleur = 4 Then

                                    chiffre = ("coul" & Mid(triangle, 9, 12) & "d")
                                    ' chiffrage reads the key in chiffre and leaves the number in
                                    ' chiffred. That number is kept in chiffre2d for the first
                                    ' calculation row.
                                    chiffrage()

                                    chiffre2d = chiffred


                                    triangle27_2.Top = ctrl.Top
                                    triangle27_2.Left = (ctrl.Left + 30)
                                    ' Disabling the snapped piece marks it as placed, which is the
                                    ' same test the neighbour scans apply to other pieces. The
                                    ' revert paths further down set Enabled back to True.
                                    triangle27_2.Enabled = False
                                    trg1 = 1
                                Else

                                    triangle27_2.Top = triangle27_1.Top
                                    triangle27_2.Left = triangle27_1.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next


        ' droit

        If trg1 = 1 Then

            ' This scan runs only after a snap because it compares against the snapped
            ' coordinates. It looks for a placed odd-suffix control exactly 30 px to the right of
            ' the piece at the same top.
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = ("triangle" & c & "_" & d)


                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = ("coul" & Mid(triangle2, 9, 12) & "g")
                                couleur_triangle()


                                ' This is an exact pixel match, unlike the ±10 px first-contact
                                ' window. A neighbour that is even one pixel off is ignored and
                                ' leaves trd1 at 0 instead of causing a revert.
                                If triangle27_2.Left + 30 = ctrl2.Left And triangle27_2.Top = ctrl2.Top Then

                                    ' The neighbour's "g" side must have code 3 or 4. Code 4 is
                                    ' accepted on every side in this handler.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = ("coul" & Mid(triangle2, 9, 12) & "g")
                                        chiffrage()

                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        triangle27_2.Top = triangle27_1.Top
                                        triangle27_2.Left = triangle27_1.Left
                                        ' A mismatch here undoes the snap. The piece moves back to
                                        ' triangle27_1 and is re-enabled so it no longer counts as
                                        ' placed. The handler ends before any calculseul form is
                                        ' shown or the counter moves.
                                        triangle27_2.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' top haut 
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = ("triangle" & f & "_" & g)


                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = ("coul" & Mid(triangle3, 9, 12) & "b")
                                couleur_triangle()


                                ' The piece above must be a placed control exactly 53 px higher at
                                ' the same left. 53 is also the vertical offset the third attempt
                                ' uses when snapping below a control.
                                If triangle27_2.Top - 53 = ctrl3.Top And triangle27_2.Left = ctrl3.Left Then

                                    ' The "b" side of the piece above must have code 2 or 4. Its
                                    ' number is stored in chiffre4b, which the second attempt
                                    ' fills the same way.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = ("coul" & Mid(triangle3, 9, 12) & "b")
                                        chiffrage()

                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else
                                        triangle27_2.Top = triangle27_1.Top
                                        triangle27_2.Left = triangle27_1.Left
                                        triangle27_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        For h = 1 To 61
            ' The occupancy test covers names with suffix _2, _4 or _6, a set that includes
            ' triangle27_2 itself. Because the snapped piece is now disabled, only the name
            ' comparison keeps it from matching itself.
            For i = 2 To 6 Step 2

                triangle4 = ("triangle" & h & "_" & i)

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' An exact top and left match with another placed piece means the spot
                            ' is taken. The piece is re-enabled and sent home. This runs after the
                            ' neighbour scans, so any flags they set are discarded with the exit.
                            If triangle27_2.Top = ctrl4.Top And triangle27_2.Left = ctrl4.Left And ctrl4.Name <> "triangle27_2" Then
                                triangle27_2.Enabled = True
                                triangle27_2.Top = triangle27_1.Top
                                triangle27_2.Left = triangle27_1.Left
                                triangle27_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next

        If trg1 = 1 Then

            ' A new calculseul form is created and shown for each successful drop. chiffre1,
            ' chiffre2 and signe1 hold the first-contact pair; chiffre3, chiffre4 and signe2 the
            ' trd1 pair; chiffre5, chiffre6 and signe3 the trh1 pair.
            Dim calcul1 As New calculseul
            calcul1.Show()

            ' operation picks plus, moins, multiplication or division for the values 1 to 4. Any
            ' other value leaves the operand boxes and sign of every row unfilled.
            If operation = 1 Then ' plus

                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"

            ElseIf operation = 2 Then ' moins

                ' For subtraction the larger number goes first. With chiffre2d = 9 and chiffre1g =
                ' 7 the row reads 9 - 7. With equal numbers the Else branch runs, and both orders
                ' look the same.
                If chiffre2d > chiffre1g Then

                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d

                End If

                calcul1.signe1.Text = "-"

            ElseIf operation = 3 Then ' multiplication
                ' Randomize reseeds from the system timer, then Int(2 * Rnd() + 1) yields 1 or 2
                ' because Rnd returns a value in [0, 1). Rnd = 0.73 gives Int(2.46) = 2, which
                ' puts chiffre1g first. Only the order is random; the product does not change.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = "x"

            ElseIf operation = 4 Then ' division

                ' Division orders the pair like subtraction, larger first. With chiffre2d = 2 and
                ' chiffre1g = 7 the row reads 7 : 2.
                If chiffre2d > chiffre1g Then

                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = ":"

            End If


            ' The second row pairs the right neighbour's chiffre3g with chiffre1d and uses the
            ' same ordering rules as the first row.
            If trd1 = 1 Then

                If operation = 1 Then ' plus
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"

                ElseIf operation = 2 Then ' moins

                    If chiffre3g > chiffre1d Then

                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If

                    calcul1.signe2.Text = "-"

                ElseIf operation = 3 Then ' multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"

                ElseIf operation = 4 Then ' division

                    If chiffre3g > chiffre1d Then

                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If

                    calcul1.signe2.Text = ":"

                End If
            End If

            ' The third row pairs chiffre4b from the piece above with chiffre1h, again with the
            ' same ordering rules.
            If trh1 = 1 Then

                If operation = 1 Then ' plus
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"

                ElseIf operation = 2 Then ' moins

                    If chiffre4b > chiffre1h Then

                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If

                    calcul1.signe3.Text = "-"

                ElseIf operation = 3 Then ' multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If

                    calcul1.signe3.Text = "x"

                ElseIf operation = 4 Then ' division

                    If chiffre4b > chiffre1h Then

                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If

                    calcul1.signe3.Text = ":"

                End If
            End If

            ' With no right neighbour, the second row shows "/" in every box. Its result box is
            ' disabled so it cannot be answered.
            If trd1 = 0 Then ' ajonction cases du bas
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False

            End If

            ' The same blanking applies to the third row when no piece above matched.
            If trh1 = 0 Then ' ajonction cases du haut

                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False

            End If

            ' total is disabled only when both extra rows are absent. A drop with only the
            ' first-contact pair therefore has no total to fill in.
            If trd1 = 0 And trh1 = 0 Then ' ajonction cases verticales
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels beside the first row always get
            ' nombrechiffre followed by " x". The labels of the other rows get it only when that
            ' row holds a pair; the labels of absent rows are left unchanged.
            If chiffremultiple = 1 Then

                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If

        ' fin verification mouve triangle

        If trg1 = 0 Then

            ' droit

            For a = 1 To 61
                ' Second attempt, reached only when the right-side snap did not happen. The piece
                ' is tried to the left of a placed odd-suffix control, with the same height rule
                ' as the first attempt.
                For b = 1 To 5 Step 2

                    triangle = ("triangle" & a & "_" & b)


                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle27_2.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = ("coul" & Mid(triangle, 9, 12) & "g")
                                couleur_triangle()

                                ' Window: top within 10 px of the control's top, left within 10 px
                                ' of the control's left minus 30. Example: control at Top 200,
                                ' Left 100 and piece at Top 195, Left 62. The differences from
                                ' (200, 70) are -5 and -8, so the piece snaps to Top 200, Left 70.
                                If triangle27_2.Top - ctrl.Top <= 10 And triangle27_2.Top - ctrl.Top >= -10 And triangle27_2.Left - (ctrl.Left - 30) <= 10 And triangle27_2.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The touching side is now the control's "g" side, which
                                    ' accepts code 3 or 4. Its number is paired with chiffre1d.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "g")
                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle27_2.Top = ctrl.Top
                                        triangle27_2.Left = (ctrl.Left - 30)
                                        triangle27_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path and is not read
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else

                                        triangle27_2.Top = triangle27_1.Top
                                        triangle27_2.Left = triangle27_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Far-side neighbour: a placed control exactly 30 px left of the snapped piece at the
            ' same top. Its "d" side must have code 1 or 4, and its number is stored in chiffre3d
            ' with trd2 set.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = ("triangle" & c & "_" & d)

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()

                                    ' Exact equality again, so only a perfectly aligned piece
                                    ' counts as this neighbour.
                                    If triangle27_2.Left - 30 = ctrl2.Left And triangle27_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle27_2.Top = triangle27_1.Top
                                            triangle27_2.Left = triangle27_1.Left
                                            triangle27_2.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next


                Next
            End If


            ' top haut 
            If trg2 = 1 Then
                ' The above check matches the first attempt's: exactly 53 px higher at the same
                ' left, code 2 or 4, and the number goes into chiffre4b with trh2 set.
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = ("triangle" & f & "_" & g)


                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "b")
                                    couleur_triangle()


                                    If triangle27_2.Top - 53 = ctrl3.Top And triangle27_2.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = ("coul" & Mid(triangle3, 9, 12) & "b")
                                            chiffrage()

                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            triangle27_2.Top = triangle27_1.Top
                                            triangle27_2.Left = triangle27_1.Left
                                            triangle27_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If


            'fin top haut

            For h = 1 To 61
                ' This occupancy test sits outside the trg2 check. It also runs when the second
                ' attempt found nothing, comparing the piece's unsnapped release position exactly
                ' against the placed even-suffix pieces.
                For i = 2 To 6 Step 2

                    triangle4 = ("triangle" & h & "_" & i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle27_2.Top = ctrl4.Top And triangle27_2.Left = ctrl4.Left And ctrl4.Name <> "triangle27_2" Then
                                    triangle27_2.Enabled = True
                                    triangle27_2.Top = triangle27_1.Top
                                    triangle27_2.Left = triangle27_1.Left
                                    triangle27_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' The calculseul form for the second attempt uses the same row layout and blanking
            ' rules as the first.
            If trg2 = 1 Then

                Dim calcul2 As New calculseul
                calcul2.Show()

                If operation = 1 Then ' plus

                    ' The first row pairs chiffre2g from the piece the drop snapped beside with
                    ' chiffre1d.
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d


                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then ' moins

                    ' Subtraction puts the larger number first, as in every row.
                    If chiffre2g > chiffre1d Then


                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d

                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g

                    End If
                    calcul2.signe1.Text = "-"

                ElseIf operation = 3 Then ' multiplication

                    ' Same 1-or-2 draw as before, choosing which number is written first in the
                    ' multiplication row.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = "x"

                ElseIf operation = 4 Then ' division

                    If chiffre2g > chiffre1d Then

                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = ":"
                End If


                ' The second row pairs chiffre3d from the far-side neighbour with chiffre1g.
                If trd2 = 1 Then

                    If operation = 1 Then ' plus

                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g


                        calcul2.signe2.Text = "+"

                    ElseIf operation = 2 Then ' moins
                        If chiffre3d > chiffre1g Then

                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If


                        calcul2.signe2.Text = "-"

                    ElseIf operation = 3 Then ' multiplication

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If



                        calcul2.signe2.Text = "x"

                    ElseIf operation = 4 Then ' division
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If


                        calcul2.signe2.Text = ":"
                    End If
                End If

                ' The third row pairs chiffre4b from the piece above with chiffre1h.
                If trh2 = 1 Then


                    If operation = 1 Then ' plus

                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h


                        calcul2.signe3.Text = "+"

                    ElseIf operation = 2 Then ' moins
                        If chiffre4b > chiffre1h Then

                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If

                        calcul2.signe3.Text = "-"

                    ElseIf operation = 3 Then ' multiplication

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If


                        calcul2.signe3.Text = "x"

                    ElseIf operation = 4 Then ' division

                        If chiffre4b > chiffre1h Then

                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If


                        calcul2.signe3.Text = ":"
                    End If
                End If

                ' Rows without a neighbour are blanked with "/" and their result boxes disabled,
                ' as in the first attempt.
                If trd2 = 0 Then ' ajonction cases du bas
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False

                End If

                If trh2 = 0 Then ' ajonction cases du haut

                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then ' ajonction cases verticales
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If


                ' The multiplier labels follow the same rule as in the first attempt: the first
                ' row's always, the others only for rows holding a pair.
                If chiffremultiple = 1 Then

                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' Third attempt, reached only when neither side snap happened. The piece is tried directly
        ' below a placed odd-suffix control.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = ("triangle" & a & "_" & b)


                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle27_2.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = ("coul" & Mid(triangle, 9, 12) & "b")
                                couleur_triangle()

                                ' Window: the piece's top minus 53 must be within 10 px of the
                                ' control's top, and its left within 10 px of the control's left.
                                ' Example: control at Top 200, Left 100 and piece at Top 258, Left
                                ' 96. 258 - 200 - 53 = 5 and the left difference is -4, so the
                                ' piece snaps to Top 253, Left 100.
                                If triangle27_2.Top - ctrl.Top - 53 <= 10 And triangle27_2.Top - ctrl.Top - 53 >= -10 And (triangle27_2.Left - ctrl.Left <= 10 And triangle27_2.Left - ctrl.Left >= -10) Then

                                    ' The control's "b" side must have code 2 or 4. Its number is
                                    ' stored in chiffre2b and paired with chiffre1h.
                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "b")
                                        chiffrage()

                                        chiffre2b = chiffreb

                                        triangle27_2.Top = (ctrl.Top + 53)
                                        triangle27_2.Left = ctrl.Left
                                        triangle27_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle27_2.Top = triangle27_1.Top
                                        triangle27_2.Left = triangle27_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' gauche
            If trg3 = 1 Then

                ' Left neighbour of the snapped piece: a placed control exactly 30 px to the left
                ' at the same top. Its "d" side must have code 1 or 4, its number goes into
                ' chiffre3d, and trd3 is set.
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = ("triangle" & c & "_" & d)

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()


                                    If triangle27_2.Left - 30 = ctrl2.Left And triangle27_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle27_2.Top = triangle27_1.Top
                                            triangle27_2.Left = triangle27_1.Left
                                            triangle27_2.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next


                Next
            End If


            ' droit
            If trg3 = 1 Then

                ' Right neighbour: a placed control exactly 30 px to the right at the same top,
                ' "g" side code 3 or 4. Its number goes into chiffre4g, but the flag set is trh3,
                ' so in this attempt the third row holds a side pair.
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = ("triangle" & f & "_" & g)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "g")
                                    couleur_triangle()


                                    If triangle27_2.Left + 30 = ctrl3.Left And triangle27_2.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = ("coul" & Mid(triangle3, 9, 12) & "g")
                                            chiffrage()

                                            chiffre4g = chiffreg


                                            trh3 = 1
                                        Else
                                            triangle27_2.Top = triangle27_1.Top
                                            triangle27_2.Left = triangle27_1.Left
                                            triangle27_2.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next


                Next
            End If

            ' Same occupancy test as before: another placed even-suffix piece at exactly the
            ' piece's position sends it home.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = ("triangle" & h & "_" & i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle27_2.Top = ctrl4.Top And triangle27_2.Left = ctrl4.Left And ctrl4.Name <> "triangle27_2" Then
                                    triangle27_2.Enabled = True
                                    triangle27_2.Top = triangle27_1.Top
                                    triangle27_2.Left = triangle27_1.Left
                                    triangle27_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Form for the third attempt. Its first row is the vertical pair, and its other two
            ' rows are the side pairs.
            If trg3 = 1 Then

                Dim calcul3 As New calculseul
                calcul3.Show()

                If operation = 1 Then ' plus



                    ' chiffre2b from the piece above pairs with chiffre1h.
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h


                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then ' moins

                    If chiffre2b > chiffre1h Then

                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b

                    End If


                    calcul3.signe1.Text = "-"

                ElseIf operation = 3 Then ' multiplication

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)


                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b

                    End If

                    calcul3.signe1.Text = "x"

                ElseIf operation = 4 Then ' division

                    If chiffre2b > chiffre1h Then

                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b

                    End If

                    calcul3.signe1.Text = ":"
                End If


                If trd3 = 1 Then

                    If operation = 1 Then ' plus

                        ' The second row pairs chiffre3d from the left neighbour with chiffre1g.
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g


                        calcul3.signe2.Text = "+"

                    ElseIf operation = 2 Then ' moins

                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If


                        calcul3.signe2.Text = "-"

                    ElseIf operation = 3 Then ' multiplication

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If


                        calcul3.signe2.Text = "x"

                    ElseIf operation = 4 Then ' division
                        If chiffre3d > chiffre1g Then

                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If


                        calcul3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then


                    If operation = 1 Then ' plus

                        ' The third row pairs chiffre4g from the right neighbour with chiffre1d.
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d


                        calcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then ' moins


                        If chiffre4g > chiffre1d Then

                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If


                        calcul3.signe3.Text = "-"

                    ElseIf operation = 3 Then ' multiplication

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)


                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If

                        calcul3.signe3.Text = "x"

                    ElseIf operation = 4 Then ' division
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If

                        calcul3.signe3.Text = ":"
                    End If
                End If

                ' Blanking of absent rows works as in the other attempts.
                If trd3 = 0 Then ' ajonction cases du bas
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False

                End If

                If trh3 = 0 Then ' ajonction cases du haut

                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then ' ajonction cases verticales
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If


                ' The multiplier labels follow the same rule as in the other attempts.
                If chiffremultiple = 1 Then

                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' The piece returns home only when no attempt made first contact. Every revert inside the
        ' attempts has already exited before reaching this point.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then ' retourne l'objet déplacé à sa place si n'est pas rapproché

            triangle27_2.Top = triangle27_1.Top
            triangle27_2.Left = triangle27_1.Left
        End If

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' This is reached only by drops that did not exit early. The count grows once per
            ' successful drop, however many neighbours it touched, and compteur shows the new
            ' value.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
