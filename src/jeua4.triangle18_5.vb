' Handles the mouse release on the draggable triangle18_5 piece in Panel1 and tries to dock it
' against pieces already fixed there. It tries three placements in turn: just right of, just left
' of, or just above a fixed piece, each within a 10-pixel snap window. After a snap it checks the
' neighbouring sides for an accepted couleur value through couleur_triangle. It collects edge
' numbers through chiffrage, pairs them with this piece's own numbers and writes the pairs into a
' new calculseul form according to operation. A rejected drop sends the piece back to
' triangle18_2's position, and an accepted one increments compteurtriangle.
Imports AxTransPicture.__TransPictureCtl_MouseMoveEvent
Imports AxTransPicture.__TransPictureCtl_MouseUpEvent
Imports System.Drawing.Drawing2D

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on each mouse-button release over triangle18_5 and works only through class-level
    ''' state. The tr* flags record which placement and which neighbours were accepted, and the
    ''' chiffre* variables carry edge numbers into the calculseul form. Every early Exit Sub happens
    ''' before the form of its own branch is created and before the counter update at the end. A
    ''' rejected drop therefore never opens a form or advances compteurtriangle.
    ''' </summary>
    Private Sub triangle18_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle18_5.MouseUpEvent
        ' The right button hides this piece, shows triangle18_6 and brings it to the front. The
        ' left button only ends the drag. The placement code below does not run after a right
        ' release.
        If e.button = 2 Then
            Me.triangle18_5.Visible = False
            Me.triangle18_6.Visible = True
            Me.triangle18_6.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any button other than the right one, which
        ' returns above, still falls through to the placement code below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are cleared on each release so that results from an earlier drop cannot
        ' carry over. trg1, trg2 and trg3 mark which of the three placements (right of, left of,
        ' above) succeeded. trd* marks a matching side neighbour for that placement, and trh1 and
        ' trh2 mark a matching piece directly below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own numbers, as the form filling below shows. chiffre1g is paired
        ' with the piece on its left (chiffre2d), chiffre1d with the piece on its right
        ' (chiffre3g) and chiffre1b with the piece 53 pixels below (chiffre4h) or above
        ' (chiffre2h).
        chiffre1g = 9
        chiffre1d = 9
        chiffre1b = 3

        ' First placement: look for a fixed piece that triangle18_5 can sit just to the right of.
        ' Only names with an even suffix (_2, _4, _6) and an index from 1 to 61 are candidates.
        ' Each name is built and then compared against every control in Panel1, so this search
        ' makes 61 × 3 = 183 full passes over Panel1.Controls.
        For a = 1 To 61

            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False marks a piece already fixed in place; this method sets
                        ' it on triangle18_5 when the piece snaps. The Top test skips any piece
                        ' whose Top is not above socle1.Top minus the height of triangle1_1, and
                        ' only this docking search applies that limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-character prefix "triangle", so
                            ' triangle7_4 gives "7_4" and couleur1 becomes "coul7_4d". The
                            ' trailing letter picks the side of that piece being asked about.
                            ' couleur1 is set before couleur_triangle is called, and couleur is
                            ' read after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' Snap test: triangle18_5 must lie within 10 pixels, both vertically
                            ' and horizontally, of the slot 30 pixels right of ctrl. With ctrl at
                            ' Left 200 and Top 100, a drop at Left 236 and Top 95 passes (236 -
                            ' 230 = 6, 95 - 100 = -5). Left 241 fails (difference 11).
                            If triangle18_5.Top - ctrl.Top <= 10 And triangle18_5.Top - ctrl.Top >= -10 And triangle18_5.Left - (ctrl.Left + 30) <= 10 And triangle18_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' A "d" side is accepted with couleur 3. In all three searches
                                ' couleur 4 is accepted on any side, alongside 1 for "g" sides and
                                ' 2 for "h" sides.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre is set to the same side name before chiffrage is
                                    ' called. The result is then read from chiffred here, and from
                                    ' chiffreg or chiffreh in the other searches.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact slot lets the neighbour tests below
                                    ' use exact equality. Disabling the piece also makes later
                                    ' scans treat it as fixed.
                                    triangle18_5.Top = ctrl.Top
                                    triangle18_5.Left = ctrl.Left + 30
                                    triangle18_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A couleur mismatch returns the piece to triangle18_2's
                                    ' position and abandons the drop, with no form and no counter
                                    ' update.
                                    triangle18_5.Top = triangle18_2.Top
                                    triangle18_5.Left = triangle18_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Right-hand neighbour: with the piece snapped, a fixed even-suffix piece exactly 30
        ' pixels further right must show couleur 1 or 4 on its "g" side. Exact equality works
        ' because both pieces sit on snapped positions. No socle1 limit is applied to neighbours.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle18_5.Left + 30 = ctrl2.Left And triangle18_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejecting here also re-enables triangle18_5, undoing the
                                        ' Enabled = False set when it snapped, so it can be
                                        ' dragged again from triangle18_2's position.
                                        triangle18_5.Top = triangle18_2.Top
                                        triangle18_5.Left = triangle18_2.Left
                                        triangle18_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Neighbour below: a fixed piece with the same Left and a Top exactly 53 pixels greater
        ' must show couleur 2 or 4 on its "h" side. Its number goes into chiffre4h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                ' Every check for a piece directly above or below in this method
                                ' uses the same 53-pixel vertical offset.
                                If triangle18_5.Top + 53 = ctrl3.Top And triangle18_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle18_5.Top = triangle18_2.Top
                                        triangle18_5.Left = triangle18_2.Left
                                        triangle18_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over the odd-suffix pieces (_1, _3, _5). triangle18_5 has an odd suffix
        ' itself and is disabled once snapped, so the name test stops it matching itself. If
        ' another fixed odd piece has exactly the same Top and Left, the drop is undone even
        ' though the neighbour checks passed. The check also runs when the first placement failed,
        ' and an exact overlap then skips the other two placements.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle18_5.Top = ctrl4.Top And triangle18_5.Left = ctrl4.Left And ctrl4.Name <> "triangle18_5" Then
                                triangle18_5.Enabled = True
                                triangle18_5.Top = triangle18_2.Top
                                triangle18_5.Left = triangle18_2.Left
                                triangle18_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        '-------------------------calcul------------------------------
        If trg1 = 1 Then

            ' One calculseul form is created for each accepted drop and shown before its labels
            ' are filled. Row 1 (chiffre1, chiffre2, signe1) always pairs the docked side with
            ' this piece. Rows 2 and 3 are filled only when their neighbour flag is set.
            Dim calcul As New calculseul()
            calcul.Show()

            '-------------trg-----------------
            If operation = 1 Then
                ' operation 1 is addition with the docked piece's number first: with chiffre2d = 4
                ' the row reads 4 + 9.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction and division put whichever operand compares greater first. On a tie
                ' the Else branch puts chiffre1g first. With chiffre2d = 4 the row reads 9 - 4.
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
                ' Rnd returns a value in [0, 1), so 2 * Rnd + 1 lies in [1, 3) and Int gives 1 or
                ' 2 with equal odds. This only decides which operand of the product is shown
                ' first. Randomize without an argument reseeds from the system timer before each
                ' draw.
                mul = Int((2 * Rnd) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same ordering as subtraction, so with 4 and 9 the row reads 9
                ' : 4.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            '-------------trd------------------
            If trd1 = 1 Then
                ' Row 2 pairs the right-hand neighbour's "g" number, chiffre3g, with this piece's
                ' chiffre1d under the same four operation rules.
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
                    mul = Int((2 * Rnd) + 1)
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
            '-----------trh-----------------
            If trh1 = 1 Then
                ' Row 3 pairs the number of the piece below, chiffre4h, with chiffre1b under the
                ' same rules.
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
                    mul = Int((2 * Rnd) + 1)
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

            ' A row without a neighbour is filled with "/" and its result field is disabled, so
            ' only rows with real operands stay editable.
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

            ' The total field is disabled only when neither extra row is present, that is when row
            ' 1 holds the only operation.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label in use gets nombrechiffre followed by
            ' " x" as a prefix; with nombrechiffre = 3 a label reads "3 x". The m labels of rows
            ' marked "/" are left unchanged.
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
        'SUITE

        'triangle3_2
        If trg1 = 0 Then
            ' Second placement, tried only when the first did not dock: triangle18_5 must lie
            ' within 10 pixels of the slot 30 pixels left of a fixed piece. That piece's "g" side
            ' must show couleur 1 or 4. Its number goes into chiffre2g, and this placement is the
            ' one that sets gauche.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' For the left-hand slot, ctrl at Left 200 gives a target of 170,
                                ' so any Left from 160 to 180 passes. Top uses the same ±10 window
                                ' as before.
                                If triangle18_5.Top - ctrl.Top <= 10 And triangle18_5.Top - ctrl.Top >= -10 And triangle18_5.Left - (ctrl.Left - 30) <= 10 And triangle18_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle18_5.Top = ctrl.Top
                                        triangle18_5.Left = ctrl.Left - 30
                                        triangle18_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle18_5.Top = triangle18_2.Top
                                        triangle18_5.Left = triangle18_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'trd2
            If trg2 = 1 Then
                ' Neighbour further left: a fixed piece exactly 30 pixels to the left must show
                ' couleur 3 or 4 on its "d" side; it supplies chiffre3d and sets trd2. A rejection
                ' re-enables the piece, as in the first placement.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle18_5.Left - 30 = ctrl2.Left And triangle18_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle18_5.Top = triangle18_2.Top
                                            triangle18_5.Left = triangle18_2.Left
                                            triangle18_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'trh2
            If trg2 = 1 Then
                ' The piece-below check is the same as in the first placement and writes the same
                ' chiffre4h.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If triangle18_5.Top + 53 = ctrl3.Top And triangle18_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle18_5.Top = triangle18_2.Top
                                            triangle18_5.Left = triangle18_2.Left
                                            triangle18_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same exact-overlap check as after the first placement. An overlap here also skips
            ' the third placement.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle18_5.Top = ctrl4.Top And triangle18_5.Left = ctrl4.Left And ctrl4.Name <> "triangle18_5" Then
                                    triangle18_5.Enabled = True
                                    triangle18_5.Top = triangle18_2.Top
                                    triangle18_5.Left = triangle18_2.Left
                                    triangle18_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '--------------calcul triangle3_2----------------------------
            If trg2 = 1 Then

                ' In this form row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with
                ' chiffre1g, and row 3 pairs chiffre4h with chiffre1b. The operators, operand
                ' order, "/" rows and prefixes follow the same rules as in the first placement's
                ' form.
                Dim calcul As New calculseul()
                calcul.Show()

                '---------------trg2------------------
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre2g = 12 and chiffre1d = 9, operation 2 gives 12 - 9 and
                    ' operation 4 gives 12 : 9. With chiffre2g = 5 the order flips to 9 - 5.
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
                    mul = Int((2 * Rnd) + 1)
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
                '--------------trd2----------------
                If trd2 = 1 Then
                    ' Row 2 here is keyed on trd2 and shows the left neighbour's "d" number
                    ' against this piece's chiffre1g.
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
                        mul = Int((2 * Rnd) + 1)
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

                '-----------trh2-----------------
                If trh2 = 1 Then
                    ' Row 3 is keyed on trh2 and uses the same chiffre4h and chiffre1b pairing as
                    ' the first placement.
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
                        mul = Int((2 * Rnd) + 1)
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
                ' The blank rows and the disabled total follow the same rule as before, keyed on
                ' trd2 and trh2.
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
                ' The prefix labels are set as in the first placement, keyed on trd2 and trh2.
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
        'triangle 4_2
        If trg1 = 0 And trg2 = 0 Then
            ' Third placement, tried only if neither side placement docked: the piece goes
            ' directly above a fixed piece. It is matched against that piece's "h" side, which
            ' must show couleur 2 or 4, and that number goes into chiffre2h.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                ' The test works on triangle18_5.Top - (ctrl.Top - 53), so the
                                ' target Top is 53 pixels above ctrl. With ctrl.Top = 300 the
                                ' target is 247, so any Top from 237 to 257 passes, and Left must
                                ' be within 10 of ctrl.Left.
                                If triangle18_5.Top - ctrl.Top + 53 <= 10 And triangle18_5.Top - ctrl.Top + 53 >= -10 And triangle18_5.Left - ctrl.Left <= 10 And triangle18_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snapping 53 pixels above the fixed piece uses the same
                                        ' offset as the piece-below checks, so later exact
                                        ' comparisons line up.
                                        triangle18_5.Top = ctrl.Top - 53
                                        triangle18_5.Left = ctrl.Left
                                        triangle18_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle18_5.Top = triangle18_2.Top
                                        triangle18_5.Left = triangle18_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left neighbour: a fixed piece at exactly Left - 30 showing couleur 3 or 4 on its "d"
            ' side supplies chiffre3d and sets trd3.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle18_5.Left - 30 = ctrl2.Left And triangle18_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle18_5.Top = triangle18_2.Top
                                            triangle18_5.Left = triangle18_2.Left
                                            triangle18_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right neighbour: a fixed piece at exactly Left + 30 showing couleur 1 or 4 on its
            ' "g" side supplies chiffre3g. It sets the same trd3 flag, so trd3 = 1 alone does not
            ' tell which side matched.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle18_5.Left + 30 = ctrl3.Left And triangle18_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle18_5.Top = triangle18_2.Top
                                            triangle18_5.Left = triangle18_2.Left
                                            triangle18_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Exact-overlap check again, run after both neighbour searches and before this
            ' placement's form is built.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle18_5.Top = ctrl4.Top And triangle18_5.Left = ctrl4.Left And ctrl4.Name <> "triangle18_5" Then
                                    triangle18_5.Enabled = True
                                    triangle18_5.Top = triangle18_2.Top
                                    triangle18_5.Left = triangle18_2.Left
                                    triangle18_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 of this form pairs chiffre2h, the fixed piece's "h" number, with chiffre1b.
            ' Row 2 shows chiffre3d against chiffre1g whenever trd3 is set, and row 3 is keyed on
            ' trh3.
            If trg3 = 1 Then
                '--------------calcul 4_2------------------
                Dim calcul As New calculseul()
                calcul.Show()

                '----------trg3-------------
                If operation = 1 Then
                    ' With chiffre2h = 5 and chiffre1b = 3, operation 1 gives 5 + 3 and operation
                    ' 2 gives 5 - 3. Operation 3 gives either 5 x 3 or 3 x 5.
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
                    mul = Int((2 * Rnd) + 1)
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
                '--------trd3------------------------
                If trd3 = 1 Then
                    ' Row 2 follows the same four operation rules as row 1, with chiffre3d against
                    ' chiffre1g.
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
                        mul = Int((2 * Rnd) + 1)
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
                '-----------trh3-----------------
                If trh3 = 1 Then
                    ' Row 3 follows the same rules as in the other two forms, with chiffre4h
                    ' against chiffre1b.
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
                        mul = Int((2 * Rnd) + 1)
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

                ' As in the other forms, a row without its flag shows "/" and its result field is
                ' disabled. The total is disabled only when both rows are missing.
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

        '------------et on sauvegarde------------
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Any accepted placement of the three kinds adds one to compteurtriangle and shows it
            ' in the compteur label. This happens after the form has been shown.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' A drop that found no slot within the snap window returns the piece to triangle18_2's
        ' position. Enabled is left as it is, because no placement in this call disabled the
        ' piece.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle18_5.Top = triangle18_2.Top
            triangle18_5.Left = triangle18_2.Left
        End If
    End Sub
End Class
