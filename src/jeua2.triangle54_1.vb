' Handles the release of the draggable triangle tile triangle54_1 on Panel1. It tries to snap the
' tile against a tile already laid, checks that the touching edges are compatible, and opens a
' calculseul form with one arithmetic exercise per touching edge. Laid tiles are found as disabled
' controls whose names follow the triangleN_M pattern, and this tile becomes disabled once it is
' accepted. Edge data passes through shared form fields: couleur1 is set before couleur_triangle
' is called and couleur is read afterwards, and chiffre is set before chiffrage is called and
' chiffred, chiffreg or chiffreh is read afterwards. Three placements are tried in a fixed order
' (to the right of an anchor, to its left, then above it), and each later try runs only when the
' earlier ones matched nothing.
Imports System.Security.Cryptography
Imports System.Media

Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every button except 2 falls through to the placement logic. All the results of a drop come
    ''' from the shared fields set here, so the placement flags are reset at the start of each
    ''' release before anything is tested.
    ''' </summary>
    Private Sub triangle54_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle54_1.MouseUpEvent



        ' Button 2 hides this tile and brings its twin triangle54_2 to the front. The position
        ' checks further on do not run for this tile.
        If e.button = 2 Then
            triangle54_1.Visible = False
            triangle54_2.Visible = True

            ' Raising the twin in the panel's z-order keeps it drawn above any overlapping tile.
            triangle54_2.BringToFront()
            Exit Sub

        End If

        ' Only the left button clears the shared _mouseDown drag state. The placement search below
        ' still runs for any button other than 2.
        If e.button = 1 Then _mouseDown = False

        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's fixed numbers. chiffre1g pairs with a tile on its left, chiffre1d
        ' with a tile on its right and chiffre1b with a tile directly below. They are the second
        ' operands of the exercise rows.
        chiffre1g = 2
        chiffre1d = 3
        chiffre1b = 9

        ' Anchor search for the slot to the right of a laid tile. 61 numbers times the even
        ' suffixes 2, 4 and 6 give 183 candidate names, and each name is matched by scanning every
        ' control of Panel1. Only even suffixes are tried, so this tile's own name never matches
        ' here.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate must be disabled (already laid), and its Top must be above
                        ' socle1.Top minus one tile height. Tiles sitting at or below that line
                        ' are never used as anchors.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid(triangle, 9, 12) drops the eight letters of "triangle" and keeps
                            ' the rest, so triangle12_4 gives the key coul12_4d. The trailing d, g
                            ' or h selects which key of that tile is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every laid candidate before the distance
                            ' test, but the couleur it leaves is only consulted when that
                            ' candidate is close enough.
                            Call couleur_triangle()
                            ' Snap window: the tile must be within 10 px, vertically and
                            ' horizontally, of the slot 30 px right of the candidate. For example,
                            ' a candidate at Left 200, Top 100 and a tile released at Left 236,
                            ' Top 95 give differences of 6 and -5. Both are inside the window, so
                            ' the tile snaps to 230, 100.
                            If triangle54_1.Top - ctrl.Top <= 10 And triangle54_1.Top - ctrl.Top >= -10 And triangle54_1.Left - (ctrl.Left + 30) <= 10 And triangle54_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' Any couleur from 1 to 4 accepts this anchor. Any other value
                                ' rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the key just stored in chiffre and leaves
                                    ' the anchor's number in chiffred. That number is kept as
                                    ' chiffre2d, the first operand of row one.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Exact alignment matters: the neighbour and overlap checks
                                    ' below compare coordinates with = at fixed offsets of 30 and
                                    ' 53 px.
                                    triangle54_1.Top = ctrl.Top
                                    triangle54_1.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as laid, the same state used to
                                    ' recognise anchors. The later reject paths set Enabled back
                                    ' to True.
                                    triangle54_1.Enabled = False
                                    ' trg1 = 1 gates the neighbour checks, the result form and the
                                    ' counter, and it prevents the left and above tries from
                                    ' running.
                                    trg1 = 1
                                Else
                                    ' Incompatible anchor: the tile returns to where triangle54_2
                                    ' sits and leaves the handler, so no form opens and the
                                    ' counter is unchanged.
                                    triangle54_1.Top = triangle54_2.Top
                                    triangle54_1.Left = triangle54_2.Left
                                    Exit Sub
                                End If


                            End If
                        End If
                    End If


                Next
            Next
        Next

        'triangle à droite de triangle54_1
        If trg1 = 1 Then
            ' Second edge, checked only after a snap: a laid tile whose Left is exactly 30 px
            ' further right at the same Top. Its g key supplies chiffre3g for row two.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Exact equality is used here, with no window, so the neighbour
                                ' must already sit on the same 30 px grid the snap produced.
                                If triangle54_1.Left + 30 = ctrl2.Left And triangle54_1.Top = ctrl2.Top Then

                                    ' Only couleur 3 or 4 passes on this side, a narrower set than
                                    ' the 1 to 4 accepted for the anchor.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch here undoes the whole drop even though an
                                        ' anchor matched. The tile goes back to its twin's spot,
                                        ' becomes enabled again, and no exercise form is shown.
                                        triangle54_1.Top = triangle54_2.Top
                                        triangle54_1.Left = triangle54_2.Left
                                        triangle54_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If


        'triangle en dessous de triangle54_1
        If trg1 = 1 Then
            ' Third edge: a laid tile exactly 53 px lower at the same Left. Its h key must give
            ' couleur 1 or 4, and its number becomes chiffre4h for row three.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                If triangle54_1.Top + 53 = ctrl3.Top And triangle54_1.Left = ctrl3.Left Then


                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle54_1.Top = triangle54_2.Top
                                        triangle54_1.Left = triangle54_2.Left
                                        triangle54_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

        End If

        'deuxieme étage
        For h = 1 To 61

            ' Occupied-spot check against the odd suffixes 1, 3 and 5. If a laid one has exactly
            ' the same Top and Left, the drop is undone. The name test stops the tile from
            ' colliding with itself. This check also runs when no anchor matched, and then it
            ' compares the unsnapped position.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle54_1.Top = ctrl4.Top And triangle54_1.Left = ctrl4.Left And ctrl4.Name <> "triangle54_1" Then
                                triangle54_1.Enabled = True
                                triangle54_1.Top = triangle54_2.Top
                                triangle54_1.Left = triangle54_2.Left
                                triangle54_1.Enabled = True
                                Exit Sub


                            End If
                        End If
                    End If
                Next
            Next

        Next

        'résultat
        If trg1 = 1 Then
            ' A new calculseul form is created and shown before its labels are filled, one form
            ' per accepted drop.
            Dim calcul1 As New calculseul()
            calcul1.Show()

            ' operation selects the exercise type: 1 addition, 2 subtraction, 3 multiplication and
            ' 4 division, each written into the matching sign label.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For subtraction the larger number goes first. chiffre2d 5 against chiffre1g 2
                ' gives 5 - 2, while chiffre2d 1 gives 2 - 1. Equal values take the Else order.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g

                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd + 1) is 1 or 2 and decides which
                ' factor is written first. Randomize reseeds from the system timer before each
                ' draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also writes the larger number first; for example, 9 and 3 show as 9 :
                ' 3.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g

                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If

            ' Row two pairs the right neighbour's chiffre3g with this tile's chiffre1d, using the
            ' same ordering rules per operation as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d

                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"

                ElseIf operation = 3 Then


                    Randomize()
                    ' Each row draws its own order, so the two factors of different rows can
                    ' appear in different orders within the same form.
                    mul = Int((2 * Rnd()) + 1)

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
            ' Row three pairs chiffre4h from the tile below with chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b

                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b

                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h

                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If
            ' Rows without a neighbour get / in their operands and answer field, and that answer
            ' field is disabled. Only rows with a real pair keep an enabled answer.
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
            ' With only row one filled, the total field is also set to / and closed.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown operand's m label receives nombrechiffre
            ' followed by " x"; a value of 3 gives "3 x". m3 to m6 are written only for rows that
            ' exist, and the others keep what the form already holds.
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

        ' Second try, reached only if no right-of-anchor slot matched. It runs the same 183-name
        ' scan for the slot 30 px left of a laid tile and tests that tile's g key for couleur 3 or
        ' 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()

                                ' For example, an anchor at Left 200, Top 100 and a tile released
                                ' at Left 165, Top 108 give differences of -5 and 8, so the tile
                                ' snaps to 170, 100.
                                If triangle54_1.Top - ctrl.Top <= 10 And triangle54_1.Top - ctrl.Top >= -10 And triangle54_1.Left - (ctrl.Left - 30) <= 10 And triangle54_1.Left - (ctrl.Left - 30) >= -10 Then



                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' The anchor's number goes to chiffre2g. gauche is set to
                                        ' 1 but is not read again within this handler.
                                        chiffre2g = chiffreg
                                        triangle54_1.Top = ctrl.Top
                                        triangle54_1.Left = ctrl.Left - 30
                                        triangle54_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle54_1.Top = triangle54_2.Top
                                        triangle54_1.Left = triangle54_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the anchor on the right, the other side is looked for exactly 30 px to the
            ' left. Its d key accepts couleur 1 to 4 and supplies chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle54_1.Left - 30 = ctrl2.Left And triangle54_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle54_1.Top = triangle54_2.Top
                                            triangle54_1.Left = triangle54_2.Left
                                            triangle54_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If


            'triangle en dessous de triangle54_1
            If trg2 = 1 Then
                ' The check below is the same as in the first placement. It reuses chiffre4h and
                ' sets trh2.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If triangle54_1.Top + 53 = ctrl3.Top And triangle54_1.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle54_1.Top = triangle54_2.Top
                                            triangle54_1.Left = triangle54_2.Left
                                            triangle54_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next

            End If

            'deuxieme étage
            For h = 1 To 61

                ' Same occupied-spot test as before, now applied at the left-of-anchor position.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle54_1.Top = ctrl4.Top And triangle54_1.Left = ctrl4.Left And ctrl4.Name <> "triangle54_1" Then
                                    triangle54_1.Enabled = True
                                    triangle54_1.Top = triangle54_2.Top
                                    triangle54_1.Left = triangle54_2.Left
                                    triangle54_1.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next

            Next

            'résultat
            If trg2 = 1 Then
                ' The rows mirror the first placement with the sides swapped: the anchor's
                ' chiffre2g pairs with chiffre1d, and a left neighbour's chiffre3d pairs with
                ' chiffre1g.
                Dim calcul2 As New calculseul()
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, with operation 2, chiffre2g 4 and chiffre1d 3 give 4 - 3, while
                    ' chiffre2g 2 gives 3 - 2.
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

                ' Row two here comes from the tile on the left, so chiffre3d is paired with this
                ' tile's left number chiffre1g.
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

                ' Row three is filled exactly as in the first placement, from chiffre4h and
                ' chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b

                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If


                ' The same / placeholder rules as for calcul1 apply, driven by trd2 and trh2.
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
                ' The m labels follow the same rules as in the first form, keyed on trd2 and trh2.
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

        'triangle en dessous de triangle54_1
        If trg1 = 0 And trg2 = 0 Then

            ' Third try, reached only when neither side placement matched: the tile may sit
            ' directly above a laid tile. That tile is tested through its h key for couleur 1 or
            ' 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()

                                ' Top - ctrl.Top + 53 within ±10 means Top is close to ctrl.Top -
                                ' 53. For example, an anchor at Top 300, Left 120 and a tile at
                                ' Top 250, Left 126 give 3 and 6, so the tile snaps to Top 247,
                                ' Left 120.
                                If triangle54_1.Top - ctrl.Top + 53 <= 10 And triangle54_1.Top - ctrl.Top + 53 >= -10 And triangle54_1.Left - ctrl.Left <= 10 And triangle54_1.Left - ctrl.Left >= -10 Then


                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        triangle54_1.Top = ctrl.Top - 53
                                        triangle54_1.Left = ctrl.Left
                                        triangle54_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle54_1.Top = triangle54_2.Top
                                        triangle54_1.Left = triangle54_2.Left
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Once the tile sits above the anchor, a laid tile exactly 30 px to its left is
            ' checked through its d key. If accepted, it supplies chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle54_1.Left - 30 = ctrl2.Left And triangle54_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle54_1.Top = triangle54_2.Top
                                            triangle54_1.Left = triangle54_2.Left
                                            triangle54_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' A laid tile exactly 30 px to the right is then checked through its g key for couleur
            ' 3 or 4. On success, chiffre3g and trd3 are set.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle54_1.Left + 30 = ctrl3.Left And triangle54_1.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle54_1.Top = triangle54_2.Top
                                            triangle54_1.Left = triangle54_2.Left
                                            triangle54_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next

            End If

            'deuxieme étage
            For h = 1 To 61

                ' Same occupied-spot test, now at the position above the anchor.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle54_1.Top = ctrl4.Top And triangle54_1.Left = ctrl4.Left And ctrl4.Name <> "triangle54_1" Then
                                    triangle54_1.Enabled = True
                                    triangle54_1.Top = triangle54_2.Top
                                    triangle54_1.Left = triangle54_2.Left
                                    triangle54_1.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next

            Next

            'résultat
            If trg3 = 1 Then
                ' Row one pairs the anchor's chiffre2h with this tile's bottom number chiffre1b,
                ' because here the anchor lies below the tile.
                Dim calcul3 As New calculseul()
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, with operation 4, chiffre2h 3 and chiffre1b 9 show as 9 : 3.
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b

                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If

                ' Row two uses chiffre3d with chiffre1g and follows the same ordering rules per
                ' operation as the other forms.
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

                If trh3 = 1 Then

                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b

                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If

                ' Rows without a pair get / and disabled answer fields, as in the other two forms.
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
                ' The m labels are filled as in the other forms, keyed on trd3 and trh3.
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
        ' The counter rises by one per accepted drop; for example, 4 becomes 5 and is written to
        ' the compteur label. Rejected drops left the handler earlier and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


        ' No anchor matched in any of the three searches, so the tile returns to its twin's
        ' position and its Enabled state is not changed.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle54_1.Top = triangle54_2.Top
            triangle54_1.Left = triangle54_2.Left


        End If

    End Sub

End Class
