' Handles the release of the draggable piece triangle23_6 on Panel1. It tries to snap the piece
' beside or below a placed piece, checks that the touching edges have compatible colour codes,
' then opens a calculseul window with one arithmetic question per touching edge. Three placements
' are tried in order (right of a placed piece, left of it, below it), and each later one runs only
' if the earlier ones did not snap. Placed pieces are the disabled controls named triangle{n}_{m}.
' The helpers couleur_triangle and chiffrage are driven through the shared fields couleur1/couleur
' and chiffre/chiffreg/chiffred/chiffreb.
Imports System.Math, System.IO, System.Text
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Partial Public Class seul
    Inherits Form

    Private Sub triangle23_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle23_6.MouseUpEvent


        ' The right button swaps the shown piece for triangle23_1. The snap search below does not
        ' run afterwards.
        If e.button = 2 Then
            triangle23_6.Visible = False
            triangle23_1.Visible = True
            triangle23_1.BringToFront()
            Exit Sub
        End If
        ' Button value 1 clears _mouseDown. Any other value except 2 leaves it unchanged but still
        ' goes through the snap search below.
        If e.button = 1 Then _mouseDown = False
      
        ' All placement and edge flags are zeroed on every call, because the later blocks test
        ' them with = 0 and = 1 and would otherwise see results from an earlier drop.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the numbers on this piece's own edges, as the pairings below show. chiffre1g
        ' meets a left-hand neighbour's d edge, chiffre1d meets a right-hand neighbour's g edge,
        ' and chiffre1h meets an upper neighbour's b edge.
        chiffre1g = 7
        chiffre1d = 3
        chiffre1h = 8

        ' Placement 1, piece to the right of a placed piece. The loops scan the 183 names
        ' triangle1_1 to triangle61_5 with an odd second index, and for each name walk all of
        ' Panel1.Controls to find the control with that name. Only disabled controls count, and
        ' only while the piece is above socle1 by at least the height of triangle1_1.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And triangle23_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the 8-character prefix "triangle", so
                            ' triangle23_1 gives "coul23_1d"; the length 12 only has to cover the
                            ' rest of the name. couleur_triangle runs for every placed control
                            ' found, before the distance test, and the value it leaves in couleur
                            ' is what is tested below.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop must lie within 10 px in both directions of the slot 30 px
                            ' to the right of the control, at the same Top. Example: a control at
                            ' Left 100, Top 200 and a drop at Left 135, Top 205 give 135 - 130 = 5
                            ' and 205 - 200 = 5, so the piece snaps to Left 130, Top 200.
                            If triangle23_6.Top - ctrl.Top <= 10 And triangle23_6.Top - ctrl.Top >= -10 And triangle23_6.Left - (ctrl.Left + 30) <= 10 And triangle23_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 2 and 4 are accepted on this edge; code 4 is
                                ' accepted on every edge checked in this handler. Any other code
                                ' sends the piece back to where triangle23_1 sits and ends the
                                ' handler. No re-enable is needed here because the piece has not
                                ' been disabled yet.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage receives the same coul name through chiffre, and
                                    ' its result is read from chiffred. That result is kept in
                                    ' chiffre2d, which row 1 of the question window shows later.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle23_6.Top = ctrl.Top
                                    triangle23_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same state the
                                    ' searches require of other pieces.
                                    triangle23_6.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle23_6.Top = triangle23_1.Top
                                    triangle23_6.Left = triangle23_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Still under placement 1, this looks for a placed piece exactly 30 px further right at
        ' the same Top. Exact equality is used here rather than a window, and there is no socle1
        ' test. That piece's g edge must be colour 1 or 4, and its number goes to chiffre3g.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle23_6.Left + 30 = ctrl2.Left And triangle23_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A clash found after the snap undoes it. The piece
                                        ' returns to triangle23_1's position and is re-enabled, so
                                        ' it no longer counts as a placed piece.
                                        triangle23_6.Top = triangle23_1.Top
                                        triangle23_6.Left = triangle23_1.Left
                                        triangle23_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Upper neighbour for placement 1: a placed piece whose Top is exactly 53 px smaller at
        ' the same Left. For example, a piece at Top 253 matches a control at Top 200. Its b edge
        ' needs colour 3 or 4, and its number goes to chiffre4b.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle23_6.Top - 53 = ctrl3.Top And triangle23_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle23_6.Top = triangle23_1.Top
                                        triangle23_6.Left = triangle23_1.Left
                                        triangle23_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The overlap test runs whether or not anything snapped. If a disabled piece with an even
        ' second index (2, 4 or 6) sits at exactly the same Top and Left, the drop is undone.
        ' triangle23_6 itself is excluded because, once snapped, it is disabled and would always
        ' match its own position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle23_6.Top = ctrl4.Top And triangle23_6.Left = ctrl4.Left And Not (ctrl4.Name = "triangle23_6") Then
                                ' Whichever order the two Enabled assignments run in, the piece
                                ' ends up enabled at triangle23_1's position. Exit Sub then skips
                                ' the question window and the counter.
                                triangle23_6.Enabled = True
                                triangle23_6.Top = triangle23_1.Top
                                triangle23_6.Left = triangle23_1.Left
                                triangle23_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A successful placement opens one calculseul window with up to three rows. Row 1 is the
        ' snapped edge, row 2 the right-hand neighbour and row 3 the upper neighbour. Timer2 is
        ' enabled and valide.Text set to "1" each time a window is opened.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation chooses the sign: 1 is addition with the neighbour's number first, 2
            ' subtraction, 3 multiplication and 4 division. Subtraction and division put the
            ' larger number first, so a subtraction never goes below zero. For example, chiffre2d
            ' = 5 with chiffre1g = 7 fails the > test and shows 7 - 5. Other values of operation
            ' leave row 1 untouched.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            Else
                If operation = 2 Then
                    If chiffre2d > chiffre1g Then
                        calcul.chiffre1.Text = chiffre2d
                        calcul.chiffre2.Text = chiffre1g
                    Else
                        calcul.chiffre1.Text = chiffre1g
                        calcul.chiffre2.Text = chiffre2d
                    End If
                    calcul.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Randomize reseeds from the system timer and Rnd is in [0, 1), so Int(2 *
                        ' Rnd() + 1) is 1 or 2 with equal odds. That choice decides which factor
                        ' is shown first.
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
                    Else
                        If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                calcul.chiffre1.Text = chiffre2d
                                calcul.chiffre2.Text = chiffre1g
                            Else
                                calcul.chiffre1.Text = chiffre1g
                                calcul.chiffre2.Text = chiffre2d
                            End If
                            calcul.signe1.Text = ":"
                        End If
                    End If
                End If
            End If

            ' Row 2 pairs the right-hand neighbour's chiffre3g with this piece's chiffre1d, under
            ' the same sign rules as row 1, including a fresh random order for multiplication.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calcul.chiffre3.Text = chiffre3g
                            calcul.chiffre4.Text = chiffre1d
                        Else
                            calcul.chiffre3.Text = chiffre1d
                            calcul.chiffre4.Text = chiffre3g
                        End If
                        calcul.signe2.Text = "-"
                    Else
                        If operation = 3 Then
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
                        Else
                            If operation = 4 Then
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
                    End If
                End If
            End If

            ' Row 3 pairs the upper neighbour's bottom-edge number chiffre4b with this piece's
            ' top-edge number chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"
                    Else
                        If operation = 3 Then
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
                        Else
                            If operation = 4 Then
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
                    End If
                End If
            End If

            ' A row with no neighbour shows "/" in its number labels and its resultat box is
            ' disabled. When both rows 2 and 3 are missing, total is disabled as well, leaving
            ' only row 1.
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

            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each used row gets nombrechiffre followed by " x" in its
            ' m labels. Row 1 always gets them; rows 2 and 3 get them only when their neighbour
            ' was found.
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

        ' Placement 2, tried only when placement 1 did not snap. The piece goes to the slot 30 px
        ' left of a placed piece, so its right edge meets that piece's g edge, which must be
        ' colour 1 or 4. Example: a control at Left 100 and a drop at Left 62 give 62 - 70 = -8,
        ' inside the window, so the piece snaps to Left 70.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle23_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle23_6.Top - ctrl.Top <= 10 And triangle23_6.Top - ctrl.Top >= -10 And triangle23_6.Left - (ctrl.Left - 30) <= 10 And triangle23_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle23_6.Top = ctrl.Top
                                        triangle23_6.Left = ctrl.Left - 30
                                        triangle23_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle23_6.Top = triangle23_1.Top
                                        triangle23_6.Left = triangle23_1.Left
                                        ' This rejection comes before any snap in this placement,
                                        ' so the piece is moved back without being re-enabled.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' Left-hand neighbour of the placement-2 piece: a placed piece exactly 30 px further
            ' left at the same Top. Its d edge must be colour 2 or 4, and its number goes to
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle23_6.Left - 30 = ctrl2.Left And triangle23_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' This undoes the placement-2 snap, re-enabling the
                                            ' piece that the snap had disabled.
                                            triangle23_6.Top = triangle23_1.Top
                                            triangle23_6.Left = triangle23_1.Left
                                            triangle23_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Upper neighbour for placement 2, with the same rule as placement 1: exactly 53 px
            ' up, b edge colour 3 or 4, number into chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle23_6.Top - 53 = ctrl3.Top And triangle23_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle23_6.Top = triangle23_1.Top
                                            triangle23_6.Left = triangle23_1.Left
                                            triangle23_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap test is repeated here because placement 2 may have moved the piece since
            ' the first test ran.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle23_6.Top = ctrl4.Top And triangle23_6.Left = ctrl4.Left And Not (ctrl4.Name = "triangle23_6") Then
                                    triangle23_6.Enabled = True
                                    triangle23_6.Top = triangle23_1.Top
                                    triangle23_6.Left = triangle23_1.Left
                                    triangle23_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the snapped-to piece's chiffre2g with this piece's right-edge number
            ' chiffre1d. Row 2 pairs the left-hand neighbour's chiffre3d with chiffre1g, and row 3
            ' is built as in placement 1.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            calcul.chiffre1.Text = chiffre2g
                            calcul.chiffre2.Text = chiffre1d
                        Else
                            calcul.chiffre1.Text = chiffre1d
                            calcul.chiffre2.Text = chiffre2g
                        End If
                        calcul.signe1.Text = "-"
                    Else
                        If operation = 3 Then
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
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calcul.chiffre1.Text = chiffre2g
                                    calcul.chiffre2.Text = chiffre1d
                                Else
                                    calcul.chiffre1.Text = chiffre1d
                                    calcul.chiffre2.Text = chiffre2g
                                End If
                                calcul.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If
                            calcul.signe2.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calcul.chiffre5.Text = chiffre4b
                                calcul.chiffre6.Text = chiffre1h
                            Else
                                calcul.chiffre5.Text = chiffre1h
                                calcul.chiffre6.Text = chiffre4b
                            End If
                            calcul.signe3.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If

                ' Missing rows are blanked and disabled the same way as in placement 1, keyed here
                ' on trd2 and trh2.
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

        ' Placement 3, tried only when neither side placement snapped. The piece goes 53 px below
        ' a placed piece at the same Left, so its top edge meets that piece's b edge. For a
        ' control at Top 200, a drop at Top 260 gives 260 - 200 - 53 = 7, inside the window, and
        ' the piece snaps to Top 253.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle23_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle23_6.Top - ctrl.Top - 53 <= 10 And triangle23_6.Top - ctrl.Top - 53 >= -10 And triangle23_6.Left - ctrl.Left <= 10 And triangle23_6.Left - ctrl.Left >= -10 Then
                                    ' The upper piece's b edge must be colour 3 or 4. Otherwise
                                    ' the piece goes back to triangle23_1's position before any
                                    ' snap, so it stays enabled.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle23_6.Top = ctrl.Top + 53
                                        triangle23_6.Left = ctrl.Left
                                        triangle23_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle23_6.Top = triangle23_1.Top
                                        triangle23_6.Left = triangle23_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left-hand neighbour of the placement-3 piece: exactly 30 px left at the same Top, d
            ' edge colour 2 or 4, number into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle23_6.Left - 30 = ctrl2.Left And triangle23_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle23_6.Top = triangle23_1.Top
                                            triangle23_6.Left = triangle23_1.Left
                                            triangle23_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right-hand neighbour of the placement-3 piece: exactly 30 px right at the same Top,
            ' g edge colour 1 or 4, number into chiffre4g. Here trh3 marks this side edge, so row
            ' 3 holds a side pairing rather than a top one.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle23_6.Left + 30 = ctrl3.Left And triangle23_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle23_6.Top = triangle23_1.Top
                                            triangle23_6.Left = triangle23_1.Left
                                            triangle23_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap test is repeated for the position placement 3 may have produced.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle23_6.Top = ctrl4.Top And triangle23_6.Left = ctrl4.Left And Not (ctrl4.Name = "triangle23_6") Then
                                    triangle23_6.Enabled = True
                                    triangle23_6.Top = triangle23_1.Top
                                    triangle23_6.Left = triangle23_1.Left
                                    triangle23_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Row 1 pairs the upper piece's chiffre2b with this piece's top number chiffre1h. Row
            ' 2 pairs the left-hand neighbour's chiffre3d with chiffre1g, and row 3 pairs the
            ' right-hand neighbour's chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            calcul.chiffre1.Text = chiffre2b
                            calcul.chiffre2.Text = chiffre1h
                        Else
                            calcul.chiffre1.Text = chiffre1h
                            calcul.chiffre2.Text = chiffre2b
                        End If
                        calcul.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul.chiffre1.Text = chiffre2b
                                calcul.chiffre2.Text = chiffre1h
                            Else
                                calcul.chiffre1.Text = chiffre1h
                                calcul.chiffre2.Text = chiffre2b
                            End If
                            calcul.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calcul.chiffre1.Text = chiffre2b
                                    calcul.chiffre2.Text = chiffre1h
                                Else
                                    calcul.chiffre1.Text = chiffre1h
                                    calcul.chiffre2.Text = chiffre2b
                                End If
                                calcul.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If
                            calcul.signe2.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calcul.chiffre5.Text = chiffre4g
                                calcul.chiffre6.Text = chiffre1d
                            Else
                                calcul.chiffre5.Text = chiffre1d
                                calcul.chiffre6.Text = chiffre4g
                            End If
                            calcul.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calcul.chiffre5.Text = chiffre4g
                                    calcul.chiffre6.Text = chiffre1d
                                Else
                                    calcul.chiffre5.Text = chiffre1d
                                    calcul.chiffre6.Text = chiffre4g
                                End If
                                calcul.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        calcul.chiffre5.Text = chiffre4g
                                        calcul.chiffre6.Text = chiffre1d
                                    Else
                                        calcul.chiffre5.Text = chiffre1d
                                        calcul.chiffre6.Text = chiffre4g
                                    End If
                                    calcul.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Blanking of missing rows follows the same pattern, keyed on trd3 and trh3.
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

        ' Reached with all three flags at 0 only when nothing snapped and no rejection ended the
        ' handler early; the piece is then put back at triangle23_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle23_6.Top = triangle23_1.Top
            triangle23_6.Left = triangle23_1.Left
        End If

        ' At most one of trg1, trg2 and trg3 can be 1, since each later placement needs the
        ' earlier flags at 0. compteurtriangle therefore rises by exactly one per successful drop
        ' and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If


    End Sub

   


End Class
