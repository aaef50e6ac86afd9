' Handles the release of the draggable tile triangle44_6 on Panel1 by trying to fit it against a
' placed odd-numbered tile: first with this tile to that tile's right, then to its left, then
' below it, keeping the first fit. A fit needs the touching side's colour code, read through
' couleur_triangle, to be in an accepted set. The tile then snaps to an exact offset, is disabled
' to mark it placed, and its other two sides are tested against tiles already touching them. A
' refused colour, or a spot already held by a placed even-numbered tile, sends it back to
' triangle44_1's position. On success a new calculseul form lists each touching pair of numbers
' under the sign chosen by operation, and the placement counter rises by one; state moves through
' fields shared with other code, such as couleur1/couleur, chiffre/chiffred/chiffreg/chiffreb and
' the tr* flags.
Imports quaderen.Module2
Imports System.Media
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.ApplicationServices

Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The three placement branches below are gated so that at most one of them runs to completion:
    ''' the second needs trg1 = 0 and the third needs both trg1 and trg2 at 0. So one release fills
    ''' at most one form and adds at most one to the counter.
    ''' </summary>
    Private Sub triangle44_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle44_6.MouseUpEvent

        ' Each of these is used by a single branch (calcul1 right-side fit, calcul2 left-side fit,
        ' calcul3 fit below). A new form is built on every successful release rather than reusing
        ' an open one.
        Dim calcul1 As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul

        ' A right click hides this tile and brings triangle44_1 to the front. The handler leaves
        ' here, so the snapping code below does not run.
        If e.button = 2 Then
            triangle44_6.Visible = False
            triangle44_1.Visible = True
            triangle44_1.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown; a release with any other button value except 2
        ' still goes through the snapping code with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed edge numbers of this tile: 2 for the left side, 6 for the right side and 3 for the
        ' side that meets the "b" side of a tile 53 px above. They are the partner numbers in
        ' every form row.
        chiffre1g = 2
        chiffre1d = 6
        chiffre1h = 3


        ' First placement: walk the names triangle1_1 to triangle61_5 with odd suffixes 1, 3 and
        ' 5, looking for a placed tile that this one was dropped just to the right of. For every
        ' name the whole Panel1.Controls collection is scanned, so a name with no control simply
        ' produces no match.
        For a = 1 To 61 Step 1

            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled control is one already fixed on the board, which is the same
                        ' state this tile is put in when it snaps. The height test allows snapping
                        ' only while this tile's Top is above socle1 by at least triangle1_1's
                        ' height.
                        If ctrl.Enabled = False And triangle44_6.Top < socle1.Top - triangle1_1.Height Then

                            ' "triangle" is eight characters long, so Mid from position 9 returns
                            ' the suffix. For example, "triangle12_3" gives "12_3" and couleur1
                            ' becomes "coul12_3d". couleur_triangle takes no argument: the name
                            ' goes in through couleur1 and couleur is tested right after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' Tolerance window of ±10 px around the spot 30 px right of ctrl.
                            ' Example: ctrl at Top 100, Left 200 and this tile dropped at Top 95,
                            ' Left 236 gives differences of -5 and 236-230 = 6, so it snaps.
                            If triangle44_6.Top - ctrl.Top <= 10 And triangle44_6.Top - ctrl.Top >= -10 And _
                              triangle44_6.Left - (ctrl.Left + 30) <= 10 And triangle44_6.Left - (ctrl.Left + 30) >= -10 Then

                                ' The touched side here is the placed tile's "d" side, and colour
                                ' codes 1 to 4 are accepted. Any other value sends this tile home
                                ' and ends the handler without showing a form or counting.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                    ' chiffrage follows the same pattern as couleur_triangle: the
                                    ' name goes in through chiffre and the number is read back
                                    ' from chiffred for a "d" side.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred


                                    ' Snapping to the exact offset matters because the neighbour
                                    ' and overlap checks below compare coordinates with strict
                                    ' equality (+30, -30, -53), not with the ±10 window.
                                    triangle44_6.Top = ctrl.Top
                                    triangle44_6.Left = ctrl.Left + 30
                                    ' Marking the tile disabled fixes it in place. The later
                                    ' refusal paths set Enabled back to True because of this line.
                                    triangle44_6.Enabled = False

                                    trg1 = 1

                                Else
                                    ' On a refused colour the tile returns to triangle44_1's
                                    ' position. Enabled is not changed here because the tile has
                                    ' not been disabled by this match.
                                    triangle44_6.Top = triangle44_1.Top
                                    triangle44_6.Left = triangle44_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' Right-neighbour check, run only after a right-side snap: a placed odd tile must sit
        ' exactly 30 px further right at the same Top. Example: with this tile at Left 230, the
        ' neighbour must be at Left 260.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1

                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls


                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the neighbour's left ("g") side is read, because it faces
                                ' this tile's right side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle44_6.Left + 30 = ctrl2.Left And triangle44_6.Top = ctrl2.Top Then

                                    ' A left side is accepted only with colour 1 or 4, a narrower
                                    ' set than the 1 to 4 allowed for a "d" side.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the partner of chiffre1d in row two of
                                        ' the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' Refusal after a snap undoes it: the tile goes home and
                                        ' is re-enabled. Exit Sub also skips the overlap check,
                                        ' the form and the counter.
                                        triangle44_6.Top = triangle44_1.Top
                                        triangle44_6.Left = triangle44_1.Left
                                        triangle44_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Upward check: a placed odd tile whose Top is exactly 53 px smaller at the same Left.
        ' Example: with this tile at Top 100, the tile above must have Top 47.
        If trg1 = 1 Then


            For f = 1 To 61 Step 1

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls


                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The upper tile's "b" side is the one that meets this tile, so
                                ' its colour and number are read with the "b" suffix.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle44_6.Top - 53 = ctrl3.Top And triangle44_6.Left = ctrl3.Left Then

                                    ' A "b" side is accepted only with colour 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b holds the upper tile's number for row three.
                                        ' The left-side branch writes to the same field.
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        ' Same undo as the right-neighbour refusal: the tile goes
                                        ' home, is re-enabled and the handler ends.
                                        triangle44_6.Top = triangle44_1.Top
                                        triangle44_6.Left = triangle44_1.Left
                                        triangle44_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' code résultat
        For h = 1 To 61 Step 1

            ' Overlap check over the even-suffixed names triangle1_2 to triangle61_6. A placed one
            ' at exactly this tile's coordinates means the spot is taken, so the tile is
            ' re-enabled, sent home and the handler ends. The check runs even when trg1 is 0,
            ' using the drop coordinates, and the name test keeps this tile, which is disabled
            ' after a snap, from matching itself.
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls


                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle44_6.Top = ctrl4.Top And triangle44_6.Left = ctrl4.Left And ctrl4.Name <> "triangle44_6" Then

                                triangle44_6.Enabled = True
                                triangle44_6.Top = triangle44_1.Top
                                triangle44_6.Left = triangle44_1.Left
                                triangle44_6.Enabled = True

                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next



        ' Form for a right-side fit. Row one pairs the placed tile's right number chiffre2d with
        ' this tile's left number chiffre1g.
        If trg1 = 1 Then

            calcul1 = New calculseul()
            calcul1.Show()

            ' operation picks the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":". For
            ' any other value, row one's numbers and sign are not set here.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For "-" the larger number is put first, so the shown difference is never
                ' negative. Example: chiffre2d 5 and chiffre1g 2 give 5 - 2, while 1 and 2 give 2
                ' - 1.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2 and the order of the two factors is a coin toss. Randomize reseeds the
                ' generator first.
                Randomize()
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' For ":" the larger number is put first, the same rule as for "-".
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If


            ' Row two is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's left number chiffre3g with this tile's right number chiffre1d.
            If trd1 = 1 Then

                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    ' The larger number goes first, as in row one.
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"

                ElseIf operation = 3 Then
                    ' Coin-toss order of the factors, as in row one.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)


                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"

                ElseIf operation = 4 Then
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

            ' Row three is filled only when the tile above matched. It pairs that tile's bottom
            ' number chiffre4b with this tile's chiffre1h.
            If trh1 = 1 Then

                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    ' Coin-toss order of the factors, as in row one.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "x"

                ElseIf operation = 4 Then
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

            ' A row with no neighbour is shown with "/" in its number boxes and its answer box,
            ' and the answer box is disabled so it cannot be filled in.
            If trd1 = 0 Then

                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If

            ' With neither extra row present there is nothing to add up, so the total box is
            ' blanked with "/" and disabled, leaving only row one to answer.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled number gets a prefix label of nombrechiffre
            ' followed by " x". m1/m2 belong to row one, m3/m4 to row two and m5/m6 to row three,
            ' and they are labelled only for rows that were filled.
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
        ' code résultat pour les triangles de droite

        If trg1 = 0 Then 'sinon, on enclanche la suite

            ' Second placement, reached only when the right-side fit did not snap: the same scan,
            ' but with this tile dropped just to the left of a placed odd tile. The window is
            ' centred on (ctrl.Top, ctrl.Left - 30).
            For a = 1 To 61 Step 1

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle44_6.Top < socle1.Top - triangle1_1.Height Then

                                ' The placed tile's left ("g") side is the one this tile touches,
                                ' so its colour is read with the "g" suffix.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: ctrl at Top 100, Left 200 and this tile dropped at Top
                                ' 104, Left 165 give 4 and 165-170 = -5, so it snaps to Top 100,
                                ' Left 170.
                                If triangle44_6.Top - ctrl.Top <= 10 And triangle44_6.Top - ctrl.Top >= -10 And _
                                  triangle44_6.Left - (ctrl.Left - 30) <= 10 And triangle44_6.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Left sides again accept only colour 1 or 4. Any other value
                                    ' sends the tile home without changing Enabled.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle44_6.Top = ctrl.Top
                                        triangle44_6.Left = ctrl.Left - 30

                                        triangle44_6.Enabled = False

                                        trg2 = 1
                                        ' gauche is set to 1 only in this branch, after a
                                        ' left-side snap. Nothing in this handler reads it back.
                                        gauche = 1


                                    Else
                                        triangle44_6.Top = triangle44_1.Top
                                        triangle44_6.Left = triangle44_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left-neighbour check: a placed odd tile exactly 30 px to the left at the same Top,
            ' whose "d" side faces this tile's left side. Its colour must be 1 to 4, and its
            ' number chiffre3d is paired with chiffre1g.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle44_6.Left - 30 = ctrl2.Left And triangle44_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            ' Refusal undoes the snap: the tile goes home, is
                                            ' re-enabled and the handler ends.
                                            triangle44_6.Top = triangle44_1.Top
                                            triangle44_6.Left = triangle44_1.Left
                                            triangle44_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Upward check, identical to the one in the first branch: 53 px above, a "b" colour of
            ' 2 or 4, and the number stored in chiffre4b.
            If trg2 = 1 Then

                For f = 1 To 61 Step 1

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle44_6.Top - 53 = ctrl3.Top And triangle44_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            ' Refusal undoes the snap, as in the first branch.
                                            triangle44_6.Top = triangle44_1.Top
                                            triangle44_6.Left = triangle44_1.Left
                                            triangle44_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' code résultat pour les triangles de gauche
            For h = 1 To 61 Step 1

                ' The same overlap check with the placed even tiles, now using the left-side snap
                ' position or the unchanged drop position.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_6.Top = ctrl4.Top And triangle44_6.Left = ctrl4.Left And ctrl4.Name <> "triangle44_6" Then

                                    triangle44_6.Enabled = True
                                    triangle44_6.Top = triangle44_1.Top
                                    triangle44_6.Left = triangle44_1.Left
                                    triangle44_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' Form for a left-side fit. Its rows are chiffre2g with chiffre1d, chiffre3d with
            ' chiffre1g, and chiffre4b with chiffre1h, all following the same sign and ordering
            ' rules as calcul1.
            If trg2 = 1 Then
                calcul2 = New calculseul()
                calcul2.Show()


                If operation = 1 Then

                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"


                ElseIf operation = 2 Then
                    ' For "-" the larger number is put first, so the difference is never negative.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"

                ElseIf operation = 3 Then

                    ' Coin-toss order of the factors: Int(2 * Rnd() + 1) is 1 or 2.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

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

                ' Row two is filled only when a left-hand neighbour matched.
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

                        ' Coin-toss order of the factors, as in row one.
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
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

                ' Row three is filled only when the tile above matched.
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

                        ' Coin-toss order of the factors, as in row one.
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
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

                ' Unmatched rows are blanked with "/" and their answer boxes disabled, as in
                ' calcul1.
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

                ' With neither extra row present, the total box is blanked and disabled.
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                ' Multiplier labels appear only for filled rows, as in calcul1.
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
        ' fin code calcul
        If trg1 = 0 And trg2 = 0 Then
            ' Third placement, reached only when neither side fit snapped: this tile dropped just
            ' below a placed odd tile. The window is centred 53 px below ctrl at the same Left.
            For a = 1 To 61 Step 1

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle44_6.Top < socle1.Top - triangle1_1.Height Then

                                ' The placed tile's bottom ("b") side is the one touched, so its
                                ' colour and number come from the "b" names.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Example: ctrl at Top 100, Left 200 and this tile dropped at Top
                                ' 158, Left 205 give 158-100-53 = 5 and 5, so it snaps to Top 153,
                                ' Left 200.
                                If triangle44_6.Top - ctrl.Top - 53 <= 10 And triangle44_6.Top - ctrl.Top - 53 >= -10 And _
                                  triangle44_6.Left - ctrl.Left <= 10 And triangle44_6.Left - ctrl.Left >= -10 Then

                                    ' Bottom sides accept only colour 2 or 4. Any other value
                                    ' sends the tile home and ends the handler.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b is paired with this tile's chiffre1h in row
                                        ' one of calcul3.
                                        chiffre2b = chiffreb

                                        triangle44_6.Top = ctrl.Top + 53
                                        triangle44_6.Left = ctrl.Left
                                        triangle44_6.Enabled = False

                                        trg3 = 1

                                    Else
                                        triangle44_6.Top = triangle44_1.Top
                                        triangle44_6.Left = triangle44_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next


            ' Left-neighbour check for the fit below: a placed odd tile 30 px to the left whose
            ' "d" colour is 1 to 4. Its number chiffre3d is paired with chiffre1g.
            If trg3 = 1 Then

                For c = 1 To 61 Step 1

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle44_6.Left - 30 = ctrl2.Left And triangle44_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            ' Refusal undoes the snap: the tile goes home, is
                                            ' re-enabled and the handler ends.
                                            triangle44_6.Top = triangle44_1.Top
                                            triangle44_6.Left = triangle44_1.Left
                                            triangle44_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next

            End If

            ' Right-neighbour check for the fit below: a placed odd tile 30 px to the right whose
            ' "g" colour is 1 or 4. Its number goes to chiffre4g and sets trh3, so in this branch
            ' trh3 marks the right neighbour, not a tile above.
            If trg3 = 1 Then

                For f = 1 To 61 Step 1

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle44_6.Left + 30 = ctrl3.Left And triangle44_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else
                                            ' Refusal undoes the snap, as in the other branches.
                                            triangle44_6.Top = triangle44_1.Top
                                            triangle44_6.Left = triangle44_1.Left
                                            triangle44_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'code resultat trois

            For h = 1 To 61 Step 1

                ' The same overlap check with the placed even tiles, using the position after the
                ' fit below or the unchanged drop position.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_6.Top = ctrl4.Top And triangle44_6.Left = ctrl4.Left And ctrl4.Name <> "triangle44_6" Then

                                    triangle44_6.Enabled = True
                                    triangle44_6.Top = triangle44_1.Top
                                    triangle44_6.Left = triangle44_1.Left
                                    triangle44_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' code calcul

            If trg3 = 1 Then

                ' Form for the fit below. Its rows are chiffre2b with chiffre1h, chiffre3d with
                ' chiffre1g, and chiffre4g with chiffre1d.
                calcul3 = New calculseul()
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' For "-" the larger number is put first, so the difference is never negative.
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' Coin-toss order of the factors: Int(2 * Rnd() + 1) is 1 or 2.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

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

                ' Row two is filled only when the left-hand neighbour matched.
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

                        ' Coin-toss order of the factors, as in row one.
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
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

                ' Row three comes from the right-hand neighbour here, pairing chiffre4g with this
                ' tile's right number chiffre1d.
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

                        ' Coin-toss order of the factors, as in row one.
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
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

                ' Unmatched rows are blanked with "/" and their answer boxes disabled, as in the
                ' other forms.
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

                ' With neither extra row present, the total box is blanked and disabled.
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                ' Multiplier labels appear only for filled rows, as in the other forms.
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
        ' fin code resultat trois
        ' fin code calcul
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No placement snapped, so the tile goes back to triangle44_1's position. It was never
            ' disabled on this path, so Enabled is left as it is.
            triangle44_6.Top = triangle44_1.Top
            triangle44_6.Left = triangle44_1.Left
        End If
        ' The counter counts successful placements. Since at most one of trg1, trg2 and trg3 can
        ' be 1, each release adds at most one, and every earlier Exit Sub (refused colour, taken
        ' spot) leaves the counter unchanged.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
