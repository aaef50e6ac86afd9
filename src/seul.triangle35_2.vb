' Handles the release of the draggable piece triangle35_2 on the seul form. It decides whether the
' piece snaps beside an already placed piece and, if it does, opens a calculseul window holding
' the arithmetic pairs formed by the touching edges. Placed pieces are disabled controls in Panel1
' named triangleN_M: names ending in 1, 3 or 5 are scanned as neighbours, and names ending in 2, 4
' or 6 as occupants of the same slot. Three attachments are tried in turn (right of a neighbour,
' left of one, then below one), each only when the earlier ones found no anchor. Edge checks and
' digits pass through form fields shared with couleur_triangle and chiffrage, and operation picks
' the sign and operand order. A mismatch or collision sends the piece back to triangle35_1's
' position; a success disables it and raises compteurtriangle.
Option Explicit On
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic

Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every exit path either leaves the piece disabled at a snapped position, or moves it back
    ''' onto triangle35_1's coordinates. The counter and the calculseul window are touched only when
    ''' an anchor was found and no later check rejected the drop.
    ''' </summary>
    Private Sub triangle35_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle35_2.MouseUpEvent
        ' In this ActiveX mouse event, 2 is the right button and 1 the left. A right-click hides
        ' this piece and shows triangle35_3 in its place, and the placement checks below do not run.
        If e.button = 2 Then
            triangle35_2.Visible = False
            triangle35_3.Visible = True
            ' BringToFront puts triangle35_3 above the overlapping pictures in the panel, so the
            ' swapped piece is the one that receives the next clicks.
            triangle35_3.BringToFront()
            Exit Sub
        End If
        ' Any other button value, such as the middle button, skips this reset and leaves
        ' _mouseDown as it was, but still runs the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The trg, trd and trh flags are not declared in this handler, so they are cleared on
        ' every drop. Without this reset, a neighbour found on an earlier drop would make this
        ' drop look attached and fill the calculation window with stale digits. The suffix 1, 2 or
        ' 3 marks which attachment (right, left, below) found the anchor; g, d and h record that
        ' attachment's anchor and its two extra neighbours.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the digits printed on this piece's own edges: 9 on the left (g), 3 on the
        ' right (d) and 4 on the top (h). Each one is paired with the digit on the touching edge
        ' of a neighbour.
        chiffre1g = 9
        chiffre1d = 3
        chiffre1h = 4
        ' The first attachment tries to place the piece immediately to the right of a placed
        ' piece. Every name triangle1_1 to triangle61_5 with an odd suffix is built, and all
        ' controls in Panel1 are searched for it, so names that do not exist simply never match.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces. The height test also
                        ' rejects drops too close to socle1: with socle1.Top 600 and
                        ' triangle1_1.Height 50, the piece's Top must be below 550.
                        If ctrl.Enabled = False And triangle35_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the "N_M" part. For triangle12_3 this gives "coul12_3d", the key for
                            ' that piece's right edge. couleur_triangle then leaves the edge's
                            ' colour code in couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop snaps when it lands within 10 pixels, in both directions,
                            ' of the slot 30 pixels to the right of the neighbour. For example, a
                            ' neighbour at Left 120, Top 200 and a drop at Left 148, Top 205 give
                            ' differences of -2 and 5, so the piece snaps to Left 150, Top 200.
                            If triangle35_2.Top - ctrl.Top <= 10 And triangle35_2.Top - ctrl.Top >= -10 And triangle35_2.Left - (ctrl.Left + 30) <= 10 And triangle35_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' A neighbour's right edge fits only colour code 2 or 4. Code 4 is
                                ' accepted by the left-edge and bottom-edge tests too.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the key in chiffre and leaves that edge's
                                    ' digit in chiffred, which is copied here before the next call
                                    ' overwrites it.
                                    chiffrage()
                                    chiffre2d = chiffred

                                    triangle35_2.Top = ctrl.Top
                                    triangle35_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, so later scans,
                                    ' including those made when other pieces are dropped, treat it
                                    ' as a neighbour.
                                    triangle35_2.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A colour mismatch aborts the whole drop: the piece is moved
                                    ' onto triangle35_1's position and none of the other
                                    ' attachments are tried.
                                    triangle35_2.Top = triangle35_1.Top
                                    triangle35_2.Left = triangle35_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' With the piece anchored, a second placed piece sitting exactly 30 pixels further right
        ' is looked for. Exact equality is used here because the piece's position has already been
        ' set to whole-slot coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' For a piece on this piece's right, its left edge (g) is the one
                                ' that touches, so the "g" key is looked up.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle35_2.Left + 30 = ctrl2.Left And triangle35_2.Top = ctrl2.Top Then
                                    ' The touching left edge must have colour code 3 or 4.
                                    ' Otherwise the anchored piece is re-enabled and sent back,
                                    ' because it had already been disabled when it snapped.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg is copied into chiffre3g so that it pairs later
                                        ' with this piece's right digit, chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle35_2.Top = triangle35_1.Top
                                        triangle35_2.Left = triangle35_1.Left
                                        triangle35_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If


        ' A placed piece exactly 53 pixels above the anchored piece, at the same Left, touches
        ' this piece's top edge with its bottom edge (b).
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle35_2.Top - 53 = ctrl3.Top And triangle35_2.Left = ctrl3.Left Then
                                    ' The bottom edge must have colour code 1 or 4. Otherwise the
                                    ' drop is undone in the same way as for the other edges.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b pairs later with this piece's top digit,
                                        ' chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle35_2.Top = triangle35_1.Top
                                        triangle35_2.Left = triangle35_1.Left
                                        triangle35_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


        End If

        ' Collision check: if a disabled piece whose name ends in 2, 4 or 6 already sits at
        ' exactly this position, the drop is refused and the piece returns to triangle35_1. This
        ' check runs even when no anchor was found; a collision at the unsnapped drop position
        ' then also ends the handler before the other attachments are tried.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Excluding triangle35_2 by name keeps the piece from colliding with
                            ' itself, since its own name ends in 2 and it is now disabled.
                            If triangle35_2.Top = ctrl4.Top And triangle35_2.Left = ctrl4.Left And ctrl4.Name <> "triangle35_2" Then
                                triangle35_2.Enabled = True
                                triangle35_2.Top = triangle35_1.Top
                                triangle35_2.Left = triangle35_1.Left
                                triangle35_2.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next


        ' Only an anchored drop opens a calculation window. Each drop opens a new calculseul
        ' instance, sets valide to "1" and starts Timer2.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation chooses the sign. Values 1 to 4 give +, -, x and :, and any other value
            ' leaves the first row's operands and sign unset.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the larger digit is put first. For example, a neighbour digit 5
                ' against this piece's 9 shows 9 - 5. On a tie the Else branch runs, which shows
                ' the same values either way.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so Int(2 * Rnd + 1)
                ' is always 1 or 2, and either operand order is equally likely for multiplication.
                Randomize()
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
                ' Division also puts the larger digit first, for example 6 against 3 shows 6 : 3.
                ' The order is the same as for subtraction, with no check that the division is
                ' exact.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' The second row is filled only when a right-hand neighbour was found. It pairs that
            ' neighbour's left digit with this piece's right digit, 3, using the same sign and
            ' ordering rules as the first row.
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


            ' The third row pairs the digit of the piece above with this piece's top digit, 4,
            ' under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If

            ' Rows without a neighbour show "/" and their result box is disabled, so only rows
            ' backed by a real contact can be answered.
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

            ' The total box is disabled only when both extra rows are empty. With at least one
            ' extra row, the total stays editable.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled operand label gets nombrechiffre followed by
            ' " x". Labels of empty rows keep their defaults.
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
        ' The second attachment is tried only when no right-side anchor was found. It places the
        ' piece immediately to the left of a placed piece.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle35_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The snap target is 30 pixels left of the neighbour, again with
                                ' 10 pixels of tolerance on each axis. The neighbour's left edge
                                ' (g) touches this piece, so only colour code 3 or 4 fits.
                                If triangle35_2.Top - ctrl.Top <= 10 And triangle35_2.Top - ctrl.Top >= -10 And triangle35_2.Left - (ctrl.Left - 30) <= 10 And triangle35_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g later pairs with this piece's right digit,
                                        ' chiffre1d (3). The mirrored attachment swaps which own
                                        ' edge is used.
                                        chiffre2g = chiffreg
                                        triangle35_2.Top = ctrl.Top
                                        triangle35_2.Left = ctrl.Left - 30
                                        triangle35_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path. It is not reset at the
                                        ' start of this handler.
                                        gauche = 1
                                    Else
                                        triangle35_2.Top = triangle35_1.Top
                                        triangle35_2.Left = triangle35_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Once anchored on the left of its neighbour, the piece checks for a placed piece
            ' exactly 30 pixels to its own left, whose right edge (d) must be colour code 2 or 4.
            ' That digit pairs with this piece's left digit, 9.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle35_2.Left - 30 = ctrl2.Left And triangle35_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle35_2.Top = triangle35_1.Top
                                            triangle35_2.Left = triangle35_1.Left
                                            triangle35_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' The piece exactly 53 pixels above is checked as in the first attachment, with its
            ' bottom digit paired with this piece's top digit.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle35_2.Top - 53 = ctrl3.Top And triangle35_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle35_2.Top = triangle35_1.Top
                                            triangle35_2.Left = triangle35_1.Left
                                            triangle35_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' This is the same collision check against pieces ending in 2, 4 or 6, run for the
            ' second attachment's position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle35_2.Top = ctrl4.Top And triangle35_2.Left = ctrl4.Left And ctrl4.Name <> "triangle35_2" Then
                                    triangle35_2.Enabled = True
                                    triangle35_2.Top = triangle35_1.Top
                                    triangle35_2.Left = triangle35_1.Left
                                    triangle35_2.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next





            ' This calculation window mirrors the first one. Its first row pairs chiffre2g with
            ' this piece's right digit 3, and its second row pairs chiffre3d with the left digit
            ' 9.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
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

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If

                ' chiffre3d comes from a piece on the left and so meets this piece's left digit,
                ' 9. The sign and ordering rules are unchanged.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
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
                    ElseIf operation = 4 Then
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

                ' The row for the piece above is filled exactly as in the first attachment.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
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
                    ElseIf operation = 4 Then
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

                ' Missing neighbours are blanked with "/" and their inputs disabled, as in the
                ' first window.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                ' The same nombrechiffre labelling applies, limited to rows that were filled.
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
        ' The third attachment runs only when neither side anchor was found. It hangs the piece
        ' directly below a placed piece.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle35_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target is 53 pixels below the neighbour at the same Left,
                                ' with 10 pixels of tolerance. For example, a neighbour at Top 100
                                ' and a drop at Top 160 give 160 - 100 - 53 = 7, so the piece
                                ' snaps to Top 153.
                                If triangle35_2.Top - ctrl.Top - 53 <= 10 And triangle35_2.Top - ctrl.Top - 53 >= -10 And triangle35_2.Left - ctrl.Left <= 10 And triangle35_2.Left - ctrl.Left >= -10 Then
                                    ' The neighbour's bottom edge must have colour code 1 or 4.
                                    ' Its digit, chiffre2b, later pairs with this piece's top
                                    ' digit, 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        triangle35_2.Top = ctrl.Top + 53
                                        triangle35_2.Left = ctrl.Left
                                        triangle35_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle35_2.Top = triangle35_1.Top
                                        triangle35_2.Left = triangle35_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Below a neighbour, a placed piece exactly 30 pixels to the left is checked through
            ' its right edge. Its digit pairs with this piece's left digit, 9.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle35_2.Left - 30 = ctrl2.Left And triangle35_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle35_2.Top = triangle35_1.Top
                                            triangle35_2.Left = triangle35_1.Left
                                            triangle35_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' A placed piece exactly 30 pixels to the right is checked through its left edge
            ' (colour code 3 or 4). Its digit, chiffre4g, pairs with this piece's right digit, 3,
            ' and the result is recorded in trh3 even though the neighbour lies to the side.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle35_2.Left + 30 = ctrl3.Left And triangle35_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle35_2.Top = triangle35_1.Top
                                            triangle35_2.Left = triangle35_1.Left
                                            triangle35_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' This is the collision check for the third attachment's position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle35_2.Top = ctrl4.Top And triangle35_2.Left = ctrl4.Left And ctrl4.Name <> "triangle35_2" Then
                                    triangle35_2.Enabled = True
                                    triangle35_2.Top = triangle35_1.Top
                                    triangle35_2.Left = triangle35_1.Left
                                    triangle35_2.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' In this window the first row uses the top-edge pair, the second row the left-side
            ' pair, and the third row the right-side pair.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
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
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = ":"
                End If

                ' chiffre3d meets this piece's left digit, 9, under the usual sign and ordering
                ' rules.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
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
                    ElseIf operation = 4 Then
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

                ' In this attachment the third row holds the right-hand neighbour's left digit,
                ' chiffre4g, paired with this piece's right digit, 3.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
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
                    ElseIf operation = 4 Then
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

                ' Missing neighbours are blanked and disabled as in the other two windows.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                ' The nombrechiffre labelling covers only filled rows, as before.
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

        ' No attachment found an anchor, so the piece returns to triangle35_1's position. It was
        ' never disabled on this path, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle35_2.Top = triangle35_1.Top
            triangle35_2.Left = triangle35_1.Left
        End If

        ' Each accepted drop raises the counter by exactly one, however many neighbours it
        ' touches, and shows the new value in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
