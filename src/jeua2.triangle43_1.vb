' Handles the mouse release over the draggable triangle43_1 piece on Panel1. It tries to snap the
' piece beside or above a piece that is already placed, checks that the touching sides have
' compatible colour codes, and collects the numbers on those sides. Three placement modes are
' tried in turn: to the right of a placed piece, to its left, then above it. Each mode runs only
' if the earlier ones did not snap, and each then looks for more neighbours. A successful snap
' opens a calculseul form with one to three operations and raises the placed-piece counter. A
' mismatch, an overlap or a failed snap sends the piece back to triangle43_2's position, which
' serves as its home.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.CompilerServices

Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over triangle43_1. State is shared through class fields. The
    ''' trg, trd and trh flags record which links succeeded in each mode. couleur1 and chiffre are
    ''' set before calling couleur_triangle and chiffrage, and couleur, chiffred, chiffreg and
    ''' chiffreh are read after those calls. Every Exit Sub after the right-click branch first puts
    ''' the piece back at the home position, so no form is shown and the counter is unchanged.
    ''' </summary>
    Private Sub triangle43_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle43_1.MouseUpEvent
        ' Buttons follow the ActiveX convention: 2 is the right button and 1 the left. The rest of
        ' the handler does not run after a right click.
        If (e.button = 2) Then
            ' A right click swaps the visible piece for triangle43_2 instead of trying a
            ' placement. BringToFront keeps the swapped piece above any overlapping controls in
            ' the panel.
            triangle43_1.Visible = False
            triangle43_2.Visible = True
            triangle43_2.BringToFront()
            Exit Sub
        End If
        If (e.button = 1) Then
            ' _mouseDown is cleared only for a left release. With any other button value the
            ' handler still goes on to the placement logic and leaves the flag as it was.
            _mouseDown = False

        End If

        'sub3
        trg1 = 0
        ' Together with the trg1 reset just above, every link flag is cleared on each release, so
        ' results from a previous drop never carry into this one. In each mode the g flag means
        ' the piece snapped, while the d and h flags decide whether rows 2 and 3 of the
        ' calculation form are filled.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        'calcul obligatoire

        chiffre1g = 3
        ' The piece's own side values are fixed: 3 on its left side (g), 4 on its right side (d)
        ' and 3 on its bottom side (b). Each is paired with the value of the neighbouring side it
        ' touches. For example, chiffre1g is paired with a left-hand neighbour's right-side value.
        chiffre1d = 4
        chiffre1b = 3

        ' Mode 1 looks for a placed piece that triangle43_1 can attach to on the right. Only the
        ' even-numbered names triangle1_2 to triangle61_6 are scanned (b = 2, 4, 6). Each name is
        ' compared against every control in Panel1, so one scan makes 183 passes over the panel's
        ' controls.
        For a = 1 To 61
            ' droite
            For b = 2 To 6 Step 2
                ' Names are built as text: a = 12 and b = 4 give "triangle12_4".
                triangle = "triangle" & a & "_" & b
                ' The loop does not stop at the first match, so every qualifying candidate is
                ' examined and a later match can overwrite the fields set by an earlier one.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False marks a piece as already placed. Such pieces are
                        ' candidates only when their Top is above socle1's Top by more than one
                        ' triangle1_1 height.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle12_4" yields "12_4" and couleur1 becomes "coul12_4d". The
                            ' length 12 simply takes the whole suffix. The trailing letter names
                            ' the side of the candidate whose colour is wanted.
                            couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The snap accepts a window of 10 pixels each way around the spot 30
                            ' pixels right of the candidate. Example: a candidate at Left 100, Top
                            ' 200 and a drop at Left 135, Top 205 give offsets of 5 and 5, so the
                            ' piece snaps to Left 130, Top 200.
                            If triangle43_1.Top - ctrl.Top <= 10 And triangle43_1.Top - ctrl.Top >= -10 And triangle43_1.Left - (ctrl.Left + 30) <= 10 And triangle43_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' The right side of a placed piece accepts colour codes 1 to 4.
                                ' Any other code sends the piece home and ends the handler before
                                ' the piece is disabled.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffrage takes its key from chiffre, and the right-side
                                    ' result is read back from chiffred.
                                    chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Moving the piece to exact grid coordinates matters because
                                    ' the neighbour checks below compare positions with = rather
                                    ' than with a tolerance.
                                    triangle43_1.Top = ctrl.Top
                                    triangle43_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, so scans made on
                                    ' later drops of other pieces treat it as occupied.
                                    triangle43_1.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A colour mismatch undoes the drop without touching Enabled,
                                    ' because the piece was not yet disabled in this branch.
                                    triangle43_1.Top = triangle43_2.Top
                                    triangle43_1.Left = triangle43_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'gauche
        If trg1 = 1 Then
            ' Once the piece has snapped, this looks for a placed even piece exactly 30 pixels to
            ' its right, whose left side touches the piece's right side. Its left-side colour must
            ' be 2 or 4.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The positions are compared exactly, e.g. the piece at Left 130
                                ' matches a neighbour at Left 160 with the same Top.
                                If triangle43_1.Left + 30 = ctrl2.Left And triangle43_1.Top = ctrl2.Top Then
                                    'relie bonne case
                                    If couleur = 2 Or couleur = 4 Then
                                        'relie bonne couleur
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' This value becomes the first operand candidate of row 2
                                        ' and is paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' On a mismatch the piece is re-enabled as well as sent
                                        ' home, because the snap above had already disabled it.
                                        triangle43_1.Top = triangle43_2.Top
                                        triangle43_1.Left = triangle43_2.Left
                                        triangle43_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'haut
        If trg1 = 1 Then
            ' This check looks for a placed even piece exactly 53 pixels below at the same Left,
            ' with an h colour of 1 or 4. A match fills chiffre4h for row 3.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' 53 is the vertical step between rows. A piece at Top 200 expects
                                ' the lower piece at Top 253.
                                If triangle43_1.Top + 53 = ctrl3.Top And triangle43_1.Left = ctrl3.Left Then
                                    'relie bonne case
                                    If couleur = 1 Or couleur = 4 Then
                                        'relie bonne couleur
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle43_1.Top = triangle43_2.Top
                                        triangle43_1.Left = triangle43_2.Left
                                        triangle43_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'sans relie sur la droite

        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes the moving piece, which is itself an
                            ' odd-numbered name and, once snapped, is disabled at its own
                            ' position.
                            If triangle43_1.Top = ctrl4.Top And triangle43_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle43_1" Then
                                ' derniere case
                                triangle43_1.Enabled = True
                                ' Enabled is set to True on both sides of the move, so the piece
                                ' is free to drag again from its home spot.
                                triangle43_1.Top = triangle43_2.Top
                                triangle43_1.Left = triangle43_2.Left
                                triangle43_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Each successful drop in this mode opens its own new calculseul form.
        If trg1 = 1 Then
            'ON AFFICHE LES CHIFFRES
            Dim calcul As New calculseul
            calcul.Show()
            'signe1
            If operation = 1 Then

                ' operation selects the sign used for all three rows: 1 is addition, 2
                ' subtraction, 3 multiplication and 4 division. Row 1 pairs the neighbour's value
                ' chiffre2d with the piece's own left value chiffre1g, in a fixed order for
                ' addition.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. With chiffre2d = 2 and chiffre1g =
                ' 3 the row reads 3 - 2, and when the two are equal chiffre1g comes first.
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
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2 with equal odds. This only changes which operand is shown
                ' first.
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the operands larger first, the same way subtraction does.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            'signe2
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
                    mul = Int(2 * Rnd() + 1)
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
            'signe3
            If trh1 = 1 Then
                ' Row 3 pairs the lower piece's value chiffre4h with the piece's bottom value
                ' chiffre1b.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' A row without a matching neighbour shows "/" in both operands and in its result box,
            ' and the result box is disabled so no answer can be typed there.
            If trd1 = 0 Then
                'cacher
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                'cacher
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are absent, which leaves row 1
            ' alone with no total to enter.
            If trd1 = 0 And trh1 = 0 Then
                'cacher
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            'sub4
            If chiffremultiple = 1 Then

                ' When chiffremultiple is 1, labels m1 and m2 always get nombrechiffre followed by
                ' " x", for example "10 x" when nombrechiffre is 10. The labels of rows 2 and 3
                ' get it only when those rows are filled.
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

        'relie sur la droite
        If trg1 = 0 Then
            ' Mode 2 runs only if mode 1 did not snap. It places the piece 30 pixels to the left
            ' of a placed even piece and reads that piece's left-side (g) colour, which must be 2
            ' or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' This uses the same 10-pixel window, centred 30 pixels left of
                                ' the candidate. A candidate at Left 100 and a drop at Left 64
                                ' give 64 - 70 = -6, so the piece snaps to Left 70.
                                If triangle43_1.Top - ctrl.Top <= 10 And triangle43_1.Top - ctrl.Top >= -10 And triangle43_1.Left - (ctrl.Left - 30) <= 10 And triangle43_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle43_1.Top = ctrl.Top
                                        triangle43_1.Left = ctrl.Left - 30
                                        triangle43_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only here, when the piece snaps to the
                                        ' left of another piece.
                                        gauche = 1
                                    Else
                                        triangle43_1.Top = triangle43_2.Top
                                        triangle43_1.Left = triangle43_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The follow-up scans run only after a mode 2 snap, so they compare against the exact
            ' snapped coordinates.
            If trg2 = 1 Then
                ' The side neighbour sought here sits exactly 30 pixels to the left, with its
                ' right side touching the piece's left side. Its d colour must be 1 to 4, and a
                ' match fills chiffre3d.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle43_1.Left - 30 = ctrl2.Left And triangle43_1.Top = ctrl2.Top Then
                                        'relie bonne case
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            'relie bonne couleur
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle43_1.Top = triangle43_2.Top
                                            triangle43_1.Left = triangle43_2.Left
                                            triangle43_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg2 = 1 Then
                ' This is the same below-check as in mode 1 and fills chiffre4h and trh2.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle43_1.Top + 53 = ctrl3.Top And triangle43_1.Left = ctrl3.Left Then
                                        'relie bonne case
                                        If couleur = 1 Or couleur = 4 Then
                                            'relie bonne couleur
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle43_1.Top = triangle43_2.Top
                                            triangle43_1.Left = triangle43_2.Left
                                            triangle43_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check works as in mode 1. It also runs when mode 2 did not snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_1.Top = ctrl4.Top And triangle43_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle43_1" Then
                                    ' derniere case
                                    triangle43_1.Enabled = True
                                    triangle43_1.Top = triangle43_2.Top
                                    triangle43_1.Left = triangle43_2.Left
                                    triangle43_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Mode 2's form mirrors mode 1's form with the sides swapped. Row 1 pairs chiffre2g
            ' with chiffre1d, and row 2 pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then
                'ON AFFICHE LES CHIFFRES
                Dim calcul As New calculseul
                calcul.Show()
                'signe1
                If operation = 1 Then

                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = Int(2 * Rnd() + 1)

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

                'signe2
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
                        mul = Int(2 * Rnd() + 1)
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
                'signe3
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
                        mul = Int(2 * Rnd() + 1)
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
                If trd2 = 0 Then
                    'cacher
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    'cacher
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    'cacher
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                'sub5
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

        'relie en haut
        If trg1 = 0 And trg2 = 0 Then
            ' Mode 3 runs only if neither side mode snapped. It puts the piece directly above a
            ' placed even piece, 53 pixels higher at the same Left. The candidate's h colour must
            ' be 1 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The window is centred on the candidate's Top minus 53. A
                                ' candidate at Top 300 and a drop at Top 250 give 250 - 300 + 53 =
                                ' 3, which is inside ±10, so the piece snaps to Top 247.
                                If triangle43_1.Top - ctrl.Top + 53 <= 10 And triangle43_1.Top - ctrl.Top + 53 >= -10 And triangle43_1.Left - ctrl.Left <= 10 And triangle43_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle43_1.Top = ctrl.Top - 53
                                        triangle43_1.Left = ctrl.Left
                                        triangle43_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle43_1.Top = triangle43_2.Top
                                        triangle43_1.Left = triangle43_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a mode 3 snap, the side checks look both left and right, and either match sets
            ' trd3.
            If trg3 = 1 Then
                ' The left-hand check looks for a piece exactly 30 pixels to the left with a d
                ' colour of 1 to 4. A match fills chiffre3d.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle43_1.Left - 30 = ctrl2.Left And triangle43_1.Top = ctrl2.Top Then
                                        'relie bonne case
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            'relie bonne couleur
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle43_1.Top = triangle43_2.Top
                                            triangle43_1.Left = triangle43_2.Left
                                            triangle43_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg3 = 1 Then
                ' The right-hand check looks for a piece exactly 30 pixels to the right with a g
                ' colour of 2 or 4. A match fills chiffre3g.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle43_1.Left + 30 = ctrl3.Left And triangle43_1.Top = ctrl3.Top Then
                                        'relie bonne case
                                        If couleur = 2 Or couleur = 4 Then
                                            'relie bonne couleur
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle43_1.Top = triangle43_2.Top
                                            triangle43_1.Left = triangle43_2.Left
                                            triangle43_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check works as in the other modes and runs even when nothing snapped.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_1.Top = ctrl4.Top And triangle43_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle43_1" Then
                                    ' derniere case
                                    triangle43_1.Enabled = True
                                    triangle43_1.Top = triangle43_2.Top
                                    triangle43_1.Left = triangle43_2.Left
                                    triangle43_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                'ON AFFICHE LES CHIFFRES
                Dim calcul As New calculseul
                calcul.Show()
                'signe1
                If operation = 1 Then

                    ' Row 1 pairs the supporting piece's value chiffre2h with the piece's bottom
                    ' value chiffre1b. Row 2 uses chiffre3d and chiffre1g when trd3 is set.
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
                    mul = Int(2 * Rnd() + 1)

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

                'signe2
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
                        mul = Int(2 * Rnd() + 1)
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
                'signe3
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Unfilled rows are shown as "/" and disabled, following the same rules as the
                ' other modes.
                If trd3 = 0 Then
                    'cacher
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    'cacher
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    'cacher
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                'sub5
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
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter rises by one per successful drop. At most one mode can snap per release,
            ' because each later mode requires the earlier g flags to be 0.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' When no mode snapped, the piece returns to triangle43_2's position and its Enabled
            ' state is left unchanged.
            triangle43_1.Top = triangle43_2.Top
            triangle43_1.Left = triangle43_2.Left
        End If

    End Sub
End Class
