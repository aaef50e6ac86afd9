' Handles the release of the triangle4_3 tile on Panel1: a right click swaps it for triangle4_4,
' and any other release tries to snap it next to a tile that is already placed and then builds an
' arithmetic exercise from the numbers that meet. Up to three placements are tried in a fixed
' order: to the right of an anchor, then to the left of one, then on top of one. Each later
' attempt runs only when the earlier ones found no anchor. After snapping, the tile's other sides
' are checked against placed tiles exactly 30 pixels across or 53 pixels below, and a colour
' mismatch or an occupied slot sends the tile back to triangle4_2's position and ends the handler.
' The calls share class-level state (the trg/trd/trh flags, couleur, chiffre and the chiffre*
' values) with couleur_triangle and chiffrage. An accepted drop opens a calculseul window filled
' according to operation and adds one to compteurtriangle.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Every result travels through class-level fields rather than return values, so each check
    ''' follows the same order. First couleur1 or chiffre is set, then couleur_triangle or chiffrage
    ''' is called, then couleur or chiffred/chiffreg/chiffreh is read. Changing that order makes a
    ''' check read a value left from the previous tile.
    ''' </summary>
    Private Sub triangle4_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle4_3.MouseUpEvent
        ' Button 2 is the right button: this tile is hidden and triangle4_4 is shown at the front
        ' in its place. Exit Sub follows, so the placement checks below do not run after a right
        ' click.
        If e.button = 2 Then
            triangle4_3.Visible = False
            triangle4_4.Visible = True
            triangle4_4.BringToFront()
            Exit Sub
        End If
        ' Any button other than 2 reaches the placement checks below, but only a button 1 release
        ' clears _mouseDown.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' detection du triangle ( si carrés en dessous occupés )
        ' sinon retour position initiale

        ' test si on peut le placer par dessous 
        trg1 = 0
        ' All nine flags are class fields, so they are reset on every release. A 1 left over from
        ' an earlier drop would otherwise pick the wrong attempt or fill rows of the exercise
        ' window.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed values for this tile. chiffre1g is paired with an anchor's d number,
        ' chiffre1d with a g number and chiffre1b with an h number in the exercise rows.
        chiffre1g = 8
        chiffre1d = 1
        chiffre1b = 6
        ' First attempt: a is 1 to 61 and b is 2, 4 or 6, which gives 183 names from triangle1_2
        ' to triangle61_6. Each name is looked up with a full pass over Panel1.Controls, and a
        ' name with no control simply matches nothing.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Only disabled tiles count as placed anchors, and only those whose Top is
                        ' above socle1.Top minus one tile height. Tiles lower than that line are
                        ' never used as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives couleur1 = "coul12_4d". A length of 12 is
                            ' enough to reach the end of the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The drop counts when this tile is within 10 pixels, both ways, of
                            ' the slot 30 pixels right of the anchor. With the anchor at Left 100,
                            ' Top 50, a drop at Left 137, Top 45 matches (137 - 130 = 7, 45 - 50 =
                            ' -5), while Left 141 gives 11 and does not.
                            If triangle4_3.Top - ctrl.Top <= 10 And triangle4_3.Top - ctrl.Top >= -10 And triangle4_3.Left - (ctrl.Left + 30) <= 10 And triangle4_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' For this slot the anchor's d side is accepted only when couleur
                                ' is 1 or 4. Any other value rejects the whole drop.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage ran with chiffre naming the anchor's d side. Its
                                    ' chiffred result is kept as chiffre2d and becomes the first
                                    ' operand pair with chiffre1g.
                                    chiffre2d = chiffred
                                    ' The tile snaps exactly onto the slot and is disabled, which
                                    ' is the same mark the scans use for placed tiles. The loop
                                    ' does not stop after a match, so a later matching anchor
                                    ' moves the tile again and overwrites chiffre2d.
                                    triangle4_3.Top = ctrl.Top
                                    triangle4_3.Left = ctrl.Left + 30
                                    triangle4_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejected colour returns the tile to where triangle4_2
                                    ' currently sits and exits. No exercise opens and the counter
                                    ' display is not refreshed.
                                    triangle4_3.Top = triangle4_2.Top
                                    triangle4_3.Left = triangle4_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' placer triangle par dessous 
        If trg1 = 1 Then
            ' Second side for the snapped tile: a placed tile exactly 30 pixels to the right at
            ' the same Top must offer a g side with couleur 3 or 4. Positions are compared exactly
            ' here, with no 10-pixel tolerance.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle4_3.Left + 30 = ctrl2.Left And triangle4_3.Top = ctrl2.Top Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the second exercise row, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Unlike the rejection in the first scan, this one also
                                        ' re-enables the tile, undoing the Enabled = False set by
                                        ' the snap.
                                        triangle4_3.Top = triangle4_2.Top
                                        triangle4_3.Left = triangle4_2.Left
                                        triangle4_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'placer triangle à coté
        If trg1 = 1 Then
            ' Third side: a placed tile whose Top is exactly 53 pixels lower at the same Left must
            ' offer an h side with couleur 2 or 4. Its number goes to chiffre4h for the third row.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle4_3.Top + 53 = ctrl3.Top And triangle4_3.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle4_3.Top = triangle4_2.Top
                                        triangle4_3.Left = triangle4_2.Left
                                        triangle4_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over the odd-numbered names (i = 1, 3, 5): a placed tile at exactly this
        ' Top and Left means the slot is taken, so the tile goes back and the handler exits. This
        ' check runs even when no anchor was found. The name test is needed because triangle4_3
        ' itself is in this range (h = 4, i = 3) and, once disabled, would match itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            If triangle4_3.Top = ctrl4.Top And triangle4_3.Left = ctrl4.Left And ctrl4.Name <> "triangle4_3" Then
                                triangle4_3.Enabled = True
                                triangle4_3.Top = triangle4_2.Top
                                triangle4_3.Left = triangle4_2.Left
                                triangle4_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Each accepted first-attempt drop creates a new calculseul window. Show does not wait for
        ' the window to close, so the handler keeps filling its fields after it is visible.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' The first row always pairs chiffre2d with chiffre1g. operation picks the sign: 1
            ' gives "+", 2 "-", 3 "x" and 4 ":".
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first, so chiffre2d = 3 and chiffre1g = 8
                ' give 8 - 3. Equal values take the Else branch and show chiffre1g first.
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
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2. For example, Rnd = 0.7 gives Int(2.4) = 2, and the operands are swapped.
                ' Randomize reseeds from the system timer before each draw.
                mul = Int(((2 * Rnd()) + 1))
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division orders its operands the same way as subtraction, larger first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' The second row is filled only when the side check 30 pixels to the right succeeded,
            ' pairing chiffre3g with chiffre1d under the same ordering rules.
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
                    mul = Int(((2 * Rnd()) + 1))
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
            ' The third row is filled only when the check 53 pixels below succeeded, pairing
            ' chiffre4h with chiffre1b.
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
                    mul = Int(((2 * Rnd()) + 1))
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
            ' A side with no neighbour shows "/" in both operands and in resultat2, and resultat2
            ' is disabled. signe2 keeps whatever calculseul set.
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
            ' With only the first row in use, total is also shown as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, nombrechiffre followed by " x" is written into m1 and m2.
            ' It also goes into m3/m4 and m5/m6, but only for the rows whose side matched.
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

        'placer triangle au dessus

        If trg1 = 0 Then
            ' Second attempt, reached only when the first scan found no anchor. The same 183 names
            ' are scanned, but the slot is now 30 pixels left of the anchor (Left = ctrl.Left -
            ' 30).
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Accepted within 10 pixels of that slot in both directions. An
                                ' anchor at Left 100 puts the slot at 70, so drops from Left 60 to
                                ' 80 qualify if Top is also within 10.
                                If triangle4_3.Top - ctrl.Top <= 10 And triangle4_3.Top - ctrl.Top >= -10 And triangle4_3.Left - (ctrl.Left - 30) <= 10 And triangle4_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Here the anchor's g side must have couleur 3 or 4, and its
                                    ' number becomes chiffre2g, to be paired with chiffre1d.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle4_3.Top = ctrl.Top
                                        triangle4_3.Left = ctrl.Left - 30
                                        triangle4_3.Enabled = False
                                        trg2 = 1
                                    Else
                                        ' As in the first scan, this rejection moves the tile back
                                        ' without touching Enabled.
                                        triangle4_3.Top = triangle4_2.Top
                                        triangle4_3.Left = triangle4_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second side for the left slot: a placed tile exactly 30 pixels further left at the
            ' same Top must offer a d side with couleur 1 or 4. Its number becomes chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle4_3.Left - 30 = ctrl2.Left And triangle4_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle4_3.Top = triangle4_2.Top
                                            triangle4_3.Left = triangle4_2.Left
                                            triangle4_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The check below is the same as in the first attempt: a tile 53 pixels lower at the
            ' same Left, h side with couleur 2 or 4, stored in chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle4_3.Top + 53 = ctrl3.Top And triangle4_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle4_3.Top = triangle4_2.Top
                                            triangle4_3.Left = triangle4_2.Left
                                            triangle4_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap check is repeated for the position this attempt may have set. The
            ' self-name exclusion matters for the same reason as before.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle4_3.Top = ctrl4.Top And triangle4_3.Left = ctrl4.Left And ctrl4.Name <> "triangle4_3" Then
                                    triangle4_3.Enabled = True
                                    triangle4_3.Top = triangle4_2.Top
                                    triangle4_3.Left = triangle4_2.Left
                                    triangle4_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Exercise for the second attempt: chiffre2g pairs with chiffre1d, chiffre3d with
            ' chiffre1g and chiffre4h with chiffre1b. The sign and operand ordering follow the
            ' first attempt.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2g = 9 and chiffre1d = 1 give 9 - 1. Swap the values and
                    ' the row still reads 9 - 1.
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
                    mul = Int(((2 * Rnd()) + 1))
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
                        mul = Int(((2 * Rnd()) + 1))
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
                        mul = Int(((2 * Rnd()) + 1))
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
                ' Sides that found no neighbour are blanked with "/" and their result controls
                ' disabled, exactly as in the first exercise.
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
                ' nombrechiffre markers go only to the rows that are in use, as in the first
                ' exercise.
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
        End If ' trg1=0 and trg2=0
        ' Third attempt, only when neither side scan anchored the tile: it is dropped on top of an
        ' anchor, 53 pixels above it at the same Left.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Adding 53 shifts the target, so Top must lie between ctrl.Top -
                                ' 63 and ctrl.Top - 43. With an anchor at Top 200, a drop at Top
                                ' 150 gives 150 - 200 + 53 = 3 and matches, while Top 130 gives
                                ' -17 and does not.
                                If triangle4_3.Top - ctrl.Top + 53 <= 10 And triangle4_3.Top - ctrl.Top + 53 >= -10 And triangle4_3.Left - ctrl.Left <= 10 And triangle4_3.Left - ctrl.Left >= -10 Then
                                    ' The anchor's h side must have couleur 2 or 4. Its number
                                    ' becomes chiffre2h and is paired with chiffre1b in the first
                                    ' row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The snap places the tile exactly 53 pixels above the
                                        ' anchor, so the exact-equality checks that follow measure
                                        ' from that position.
                                        triangle4_3.Top = ctrl.Top - 53
                                        triangle4_3.Left = ctrl.Left
                                        triangle4_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle4_3.Top = triangle4_2.Top
                                        triangle4_3.Left = triangle4_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side checks for the top slot: a placed tile 30 pixels to the left must offer a d
            ' side with couleur 1 or 4, and its number goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle4_3.Left - 30 = ctrl2.Left And triangle4_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle4_3.Top = triangle4_2.Top
                                            triangle4_3.Left = triangle4_2.Left
                                            triangle4_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' A placed tile 30 pixels to the right must offer a g side with couleur 3 or 4, and
            ' its number goes to chiffre3g. This check also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle4_3.Left + 30 = ctrl3.Left And triangle4_3.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle4_3.Top = triangle4_2.Top
                                            triangle4_3.Left = triangle4_2.Left
                                            triangle4_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap check for the top slot, with the same self-name exclusion as the earlier
            ' two.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle4_3.Top = ctrl4.Top And triangle4_3.Left = ctrl4.Left And ctrl4.Name <> "triangle4_3" Then
                                    triangle4_3.Enabled = True
                                    triangle4_3.Top = triangle4_2.Top
                                    triangle4_3.Left = triangle4_2.Left
                                    triangle4_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Exercise for the third attempt: chiffre2h with chiffre1b on the first row and, when
            ' trd3 is 1, chiffre3d with chiffre1g on the second. Sign and ordering rules match the
            ' other attempts.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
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
                    mul = Int(((2 * Rnd()) + 1))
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
                        mul = Int(((2 * Rnd()) + 1))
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
                        mul = Int(((2 * Rnd()) + 1))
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
                ' Rows whose flag is still 0 are blanked with "/" and their result controls
                ' disabled.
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
                ' nombrechiffre markers follow the same per-row rule as in the other exercises.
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



        ' If no attempt anchored the tile, it returns to triangle4_2's position, whether or not it
        ' had been near any placed tile.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle4_3.Top = triangle4_2.Top
            triangle4_3.Left = triangle4_2.Left
        End If
        ' The counter grows by exactly one per accepted drop, however many sides matched.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
        End If

        ' The counter display is refreshed on every release that gets this far, including drops that
        ' found no anchor.
        compteur.Text = compteurtriangle
    End Sub
End Class
