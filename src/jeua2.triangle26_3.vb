' Handles the release of one draggable tile on the board panel. The handler tries to snap the tile
' beside or on top of an already placed tile, checks every side that then touches a placed tile,
' and opens an arithmetic dialog built from the numbers on the touching sides. Placement is tried
' in three passes in a fixed order: right of a placed tile, then left of one, then above one. A
' later pass runs only when no earlier pass snapped. Side lookups go through couleur_triangle and
' chiffrage by way of shared form fields. A refused drop sends the tile back to where triangle26_2
' sits.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on mouse release over the tile. Shared fields are written before each helper call and
    ''' read right after it: couleur1 before couleur_triangle with couleur tested next, and chiffre
    ''' before chiffrage with chiffred, chiffreg or chiffreh read next. That assign, call, read
    ''' order must be kept. Every Exit Sub after the right-click branch first moves the tile back to
    ''' triangle26_2's position, so a refused drop never shows a dialog or bumps the counter.
    ''' </summary>
    Private Sub triangle26_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle26_3.MouseUpEvent

        ' Right click hides this tile and brings triangle26_4 to the front in its place. The
        ' placement checks below do not run afterwards.
        If e.button = 2 Then
            triangle26_3.Visible = False
            triangle26_4.Visible = True
            triangle26_4.BringToFront()
            Exit Sub
        End If
        ' A left release ends the drag state. Other buttons that are not a right click still fall
        ' through to the placement checks.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags record, per pass (1 right of a placed tile, 2 left of one, 3 on top of
        ' one), whether the tile snapped (trg) and whether a matching horizontal neighbour was
        ' found (trd). In passes 1 and 2, trh records a matching tile 53 pixels below. They are
        ' cleared on every release so results from a previous drop cannot leak into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers for this tile's sides. chiffre1g is paired with the d number of a tile on
        ' its left, chiffre1d with the g number of a tile on its right, and chiffre1b with the h
        ' number of a tile below. Each exercise row in the dialog combines one of these with the
        ' neighbour's number.
        chiffre1g = 4
        chiffre1d = 8
        chiffre1b = 5




        ' Pass 1 looks at every even-numbered tile name (sections 1 to 61, suffixes _2, _4 and
        ' _6). For each name, the whole panel is scanned for the control of that name. A disabled
        ' control counts as placed, because a successful snap disables the tile.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed tiles whose top is more than triangle1_1's height above
                        ' socle1's top can anchor a snap. The neighbour scans further down have no
                        ' such limit.
                        If ctrl.Enabled = 0 And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle". For
                            ' triangle12_4, couleur1 becomes coul12_4d, naming that tile's d side.
                            ' The length of 12 only caps how much is copied.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap test: the drop point must lie within 10 pixels, both ways, of
                            ' (ctrl.Left + 30, ctrl.Top). Example: ctrl at Left 100, Top 200 and a
                            ' drop at Left 137, Top 205 give 137 - 130 = 7 and 205 - 200 = 5. The
                            ' tile is accepted and moved to exactly Left 130, Top 200.
                            If triangle26_3.Top - ctrl.Top <= 10 And triangle26_3.Top - ctrl.Top >= -10 And triangle26_3.Left - (ctrl.Left + 30) <= 10 And triangle26_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' A d side is accepted only with the value 1 or 4.
                                If couleur = 1 Or couleur = 4 Then


                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage is given the same side name, and the value it
                                    ' leaves in chiffred becomes the neighbour's number for the
                                    ' first exercise row.
                                    chiffre2d = chiffred

                                    triangle26_3.Top = ctrl.Top
                                    triangle26_3.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, which is the test every
                                    ' scan uses. It is also why the overlap check below must
                                    ' exclude the tile by name.
                                    triangle26_3.Enabled = 0
                                    trg1 = 1


                                Else
                                    ' A placed tile within reach whose d side does not match
                                    ' refuses the drop outright. The tile goes back, and neither
                                    ' of the other passes is tried.
                                    triangle26_3.Top = triangle26_2.Top
                                    triangle26_3.Left = triangle26_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Only after a snap in pass 1: look for a placed tile exactly 30 pixels to the right at
        ' the same height and read its g side. The test is exact because the tile now sits on the
        ' grid.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = 0 Then


                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle26_3.Left + 30 = ctrl2.Left And triangle26_3.Top = ctrl2.Top Then

                                    ' A g side must hold 2 or 4. On a mismatch the snap is undone,
                                    ' the tile is re-enabled and the handler leaves, so the drop
                                    ' is refused rather than left touching a side that does not
                                    ' match.
                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 switches on the second exercise row, with chiffre3g
                                        ' as its neighbour number.
                                        trd1 = 1


                                    Else
                                        triangle26_3.Top = triangle26_2.Top
                                        triangle26_3.Left = triangle26_2.Left
                                        triangle26_3.Enabled = 1
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Still pass 1: a placed tile exactly 53 pixels lower, in the same column, must show 3 or
        ' 4 on its h side. Its number goes to chiffre4h for the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = 0 Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle26_3.Top + 53 = ctrl3.Top And triangle26_3.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1


                                    Else
                                        triangle26_3.Top = triangle26_2.Top
                                        triangle26_3.Left = triangle26_2.Left
                                        triangle26_3.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check: if a placed odd-numbered tile (_1, _3 or _5) sits at exactly the tile's
        ' current position, the drop is undone. triangle26_3 is itself odd and is disabled after a
        ' snap, so without the name exclusion it would match itself and every snapped drop would
        ' be refused.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = 0 Then



                            If triangle26_3.Top = ctrl4.Top And triangle26_3.Left = ctrl4.Left And ctrl4.Name <> "triangle26_3" Then

                                triangle26_3.Enabled = 1

                                triangle26_3.Top = triangle26_2.Top
                                triangle26_3.Left = triangle26_2.Left
                                triangle26_3.Enabled = 1
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Pass 1 snapped and no check refused it, so the exercise dialog is built. Show is
        ' non-modal: the handler carries on and fills the fields while the form is already on
        ' screen. Each accepted drop creates a new dialog.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()

            ' operation picks the exercise type. 1 is addition with the neighbour's number first.
            ' 2 is subtraction and 4 is division, both with whichever value compares greater
            ' first. 3 is multiplication in random order. Any other value leaves the first row's
            ' operand and sign fields untouched.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: a chiffre2d of 3 against a chiffre1g of 4 fails this test, so the row
                ' reads 4 - 3.
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd + 1 lies in [1, 3) and Int yields 1 or
                ' 2. For Rnd = 0.7 this is Int(2.4) = 2, and the tile's own number comes first.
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

            ' The second row pairs the right-hand neighbour's g number with chiffre1d, under the
            ' same ordering rules as the first row.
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
            ' The third row pairs the number of the tile below with chiffre1b, under the same
            ' rules.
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
            ' A row with no touching neighbour is filled with "/" and its answer box is disabled,
            ' so the dialog asks only for exercises that exist.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = 0
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = 0
            End If

            ' When only the first row is active, the total field is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = 0
            End If
            ' When chiffremultiple is 1, each active row's operand labels get nombrechiffre
            ' followed by " x". The first row is always active at this point.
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


        ' Pass 2 runs only when pass 1 did not snap. It mirrors pass 1 with the tile on the left
        ' of a placed tile: the target is (ctrl.Left - 30, ctrl.Top), within 10 pixels both ways.
        ' The placed tile's g side must hold 2 or 4, and its number becomes chiffre2g.
        If trg1 = 0 Then


            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The side name is built the same way as in pass 1 but ends in g,
                                ' because the placed tile's left side is the one touched.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle26_3.Top - ctrl.Top <= 10 And triangle26_3.Top - ctrl.Top >= -10 And triangle26_3.Left - (ctrl.Left - 30) <= 10 And triangle26_3.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle26_3.Top = ctrl.Top
                                        triangle26_3.Left = ctrl.Left - 30
                                        triangle26_3.Enabled = 0
                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        triangle26_3.Top = triangle26_2.Top
                                        triangle26_3.Left = triangle26_2.Left
                                        ' A mismatch here refuses the drop and skips pass 3.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a snap in pass 2, a placed tile exactly 30 pixels further left must show 1 or
            ' 4 on its d side. Its number is paired with chiffre1g in the second row.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle26_3.Left - 30 = ctrl2.Left And triangle26_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle26_3.Top = triangle26_2.Top
                                            triangle26_3.Left = triangle26_2.Left
                                            triangle26_3.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next
                    Next
                Next
            End If


            ' The tile-below check works as in pass 1: 53 pixels down, h side 3 or 4, number into
            ' chiffre4h and flag trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle26_3.Top + 53 = ctrl3.Top And triangle26_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1


                                        Else
                                            triangle26_3.Top = triangle26_2.Top
                                            triangle26_3.Left = triangle26_2.Left
                                            triangle26_3.Enabled = 1
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as in pass 1. It runs whether or not pass 2 snapped, and the name
            ' exclusion is needed for the same reason.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then

                                If triangle26_3.Top = ctrl4.Top And triangle26_3.Left = ctrl4.Left And ctrl4.Name <> "triangle26_3" Then

                                    triangle26_3.Enabled = 1


                                    triangle26_3.Top = triangle26_2.Top
                                    triangle26_3.Left = triangle26_2.Left
                                    triangle26_3.Enabled = 1
                                    Exit Sub
                                End If

                            End If
                        End If

                    Next
                Next
            Next

            ' Dialog for pass 2. Row 1 pairs the right neighbour's g number with chiffre1d, row 2
            ' the left neighbour's d number with chiffre1g, and row 3 the lower tile's h number
            ' with chiffre1b.
            If trg2 = 1 Then


                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then

                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"


                ElseIf operation = 2 Then
                    ' Example: a chiffre2g of 7 against a chiffre1d of 8 fails the test, so the
                    ' row reads 8 - 7.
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
                    ' Same draw as in pass 1: Int(2 * Rnd + 1) gives 1 or 2, choosing which
                    ' operand comes first.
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



                ' The second row is filled only when a matching left neighbour was found.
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
                ' Inactive rows are blanked and disabled as in pass 1, and the total goes with
                ' them when neither extra row exists.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = 0
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = 0
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = 0
                End If
                ' Multiple labels follow the same rule as in pass 1, with the pass 2 flags
                ' deciding rows 2 and 3.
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

        ' Pass 3 runs only when neither side pass snapped: it puts the tile on top of a placed
        ' tile. The test centres on Top = ctrl.Top - 53 in the same column. Example: a placed tile
        ' at Top 300 accepts a drop with Top from 237 to 257 and snaps it to 247.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                If triangle26_3.Top - ctrl.Top + 53 <= 10 And triangle26_3.Top - ctrl.Top + 53 >= -10 And triangle26_3.Left - ctrl.Left <= 10 And triangle26_3.Left - ctrl.Left >= -10 Then

                                    ' The lower tile's h side must hold 3 or 4. Its number is
                                    ' paired with chiffre1b in the first row.
                                    If couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        triangle26_3.Top = ctrl.Top - 53
                                        triangle26_3.Left = ctrl.Left
                                        triangle26_3.Enabled = 0
                                        trg3 = 1


                                    Else
                                        triangle26_3.Top = triangle26_2.Top
                                        triangle26_3.Left = triangle26_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next


                Next
            Next

            ' After snapping on top, a placed tile exactly 30 pixels to the left must show 1 or 4
            ' on its d side. Its number becomes chiffre3d for the second row.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle26_3.Left - 30 = ctrl2.Left And triangle26_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle26_3.Top = triangle26_2.Top
                                            triangle26_3.Left = triangle26_2.Left
                                            triangle26_3.Enabled = 1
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
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle26_3.Left + 30 = ctrl3.Left And triangle26_3.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle26_3.Top = triangle26_2.Top
                                            triangle26_3.Left = triangle26_2.Left
                                            triangle26_3.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap check as in the other passes, run whether or not pass 3 snapped.
            For h = 1 To 61
                For i = 1 To 5 Step 2


                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then

                                If triangle26_3.Top = ctrl4.Top And triangle26_3.Left = ctrl4.Left And ctrl4.Name <> "triangle26_3" Then

                                    triangle26_3.Enabled = 1


                                    triangle26_3.Top = triangle26_2.Top
                                    triangle26_3.Left = triangle26_2.Left
                                    triangle26_3.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Dialog for pass 3. Row 1 pairs the lower tile's h number with chiffre1b, and row 2
            ' pairs the left neighbour's d number with chiffre1g.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then


                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"


                ElseIf operation = 2 Then
                    ' Example: a chiffre2h of 9 against a chiffre1b of 5 passes the test, so the
                    ' row reads 9 - 5 for operation 2 or 9 : 5 for operation 4.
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
                    ' Same 1-or-2 draw as the other passes, choosing operand order for the
                    ' multiplication.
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



                ' Row 2 ordering follows the same rules, comparing chiffre3d against chiffre1g.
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
                ' The pass 3 flags decide which rows are blanked and whether the total is
                ' disabled, as in the other passes.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = 0
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = 0
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = 0
                End If
                ' Multiple labels again follow the pass 3 flags.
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


        ' A snap in any pass that survived every check counts one more placed tile, and the new
        ' total is shown in the compteur label. Refused drops leave through an Exit Sub above and
        ' never reach this count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no pass snapped, the tile returns to triangle26_2's position and no dialog is
        ' shown.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle26_3.Top = triangle26_2.Top
            triangle26_3.Left = triangle26_2.Left
        End If

    End Sub

End Class
