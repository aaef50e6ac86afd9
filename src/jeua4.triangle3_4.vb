' Handles the release of the draggable tile triangle3_4 in Panel1. Button code 2 swaps it for
' triangle3_5. Otherwise the code looks for a placed anchor tile in three tries, in this order: an
' anchor on the tile's left, then on its right, then above it. A drop counts only if it lands
' within 10 pixels of the slot next to a placed anchor and the anchor's facing edge colour fits
' (the name goes in couleur1, couleur_triangle runs, and couleur is read back). The tile then
' snaps into place, is disabled, and its other two edges are checked against exact neighbours.
' Matched edge numbers come back through chiffre, chiffrage and chiffreg, chiffred or chiffreb,
' are paired with this tile's own numbers, and are shown in a new calculseul window; any clash or
' overlap sends the tile back to triangle3_1's position and leaves early.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Media
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' None of the working variables are declared in this handler, so values such as chiffre2d or
    ''' chiffre4b persist between drops and keep whatever an earlier drop left in them until
    ''' overwritten.
    ''' </summary>
    Private Sub triangle3_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle3_4.MouseUpEvent
        ' Button 2 swaps this tile for triangle3_5. The rest of the handler does not run for
        ' triangle3_4.
        If e.button = 2 Then
            ' Hiding this tile and raising triangle3_5 puts the other tile in its place on screen;
            ' no placement flag, number or position is changed on this path.
            triangle3_4.Visible = False
            triangle3_5.Visible = True
            triangle3_5.BringToFront()
            Exit Sub
        End If
        ' Only button code 1 clears the drag flag; codes other than 1 and 2 skip this but still
        ' run all the placement checks below with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' For each of the three tries, trg records whether the anchor matched, trd the first extra
        ' neighbour and trh the second; all must start at 0 because each try and the final counter
        ' test read them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This tile's own numbers: 6 is always paired with a neighbour on its left, 7 with one on
        ' its right and 1 with the tile above it, whichever try places it.
        chiffre1g = 6
        chiffre1d = 7
        chiffre1h = 1

        'RECHERCHE SI AU MOINS UN OPERATEUR LACHE EST SOUS LA MULTITABLE ET ENSUITE VERIFIE SI LA BONNE COULEUR Y EST APPOSEE ET ENCLENCHE LE CHIFFRAGE POUR A PARTIR D UNE COULEUR LEUR ATTRIBUER UN CHIFFRE


        'TROUVER LE OU LES OPERATEURS POSES GAUCHE
        For a = 1 To 61 Step 1
            ' Only odd second indices 1, 3 and 5 are tried as anchors; names with even indices are
            ' scanned separately, for overlap only.
            For b = 1 To 5 Step 2
                ' For a = 12 and b = 3 the name is triangle12_3; Mid from position 9 skips the
                ' eight letters of triangle and yields 12_3, and length 12 is more than any suffix
                ' here needs.
                triangle = "triangle" & CStr(a) & "_" & CStr(b)
                ' Every control in Panel1 is compared by name for every generated name, so a name
                ' with no control simply matches nothing; Name and Enabled are read late-bound,
                ' which Option Strict Off permits.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles, the ones already fixed on the board, can anchor,
                        ' and only while this tile sits higher than socle1's top by at least one
                        ' tile height; a lower drop finds no anchor in any try and ends in the
                        ' return near the bottom.
                        If ctrl.Enabled = False And triangle3_4.Top < socle1.Top - triangle1_1.Height Then
                            ' couleur_triangle takes its input from the name in couleur1, and
                            ' couleur is read right after the call; for triangle12_3 the name is
                            ' coul12_3d, the anchor edge facing this tile.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The slot is 30 pixels right of the anchor, with 10 pixels of play
                            ' each way. Example: anchor at Left 100, Top 200 and drop at Left 135,
                            ' Top 195 give differences 5 and -5, so the tile snaps to Left 130,
                            ' Top 200; a drop at Left 145 gives 15 and is not a match.
                            If triangle3_4.Top - ctrl.Top <= 10 And triangle3_4.Top - ctrl.Top >= -10 And triangle3_4.Left - (ctrl.Left + 30) <= 10 And triangle3_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour codes 2 and 4 fit this edge; code 4 fits every edge
                                ' tested in this handler.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage takes the edge name from chiffre, and the number
                                    ' for this edge is then read from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Copying the exact slot coordinates is what lets the
                                    ' exact-equality neighbour tests below line up pixel for
                                    ' pixel.
                                    triangle3_4.Top = ctrl.Top
                                    triangle3_4.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, which is the state the
                                    ' anchor, neighbour and overlap scans look for on the board.
                                    triangle3_4.Enabled = False
                                    ' The scan keeps going after a match, so any later anchor also
                                    ' in range repeats this branch with its own number and
                                    ' position.
                                    trg1 = 1
                                Else
                                    ' A colour clash within snap range returns the tile to
                                    ' triangle3_1's position and ends the handler, so the other
                                    ' two anchor tries never run for this drop; Enabled is left
                                    ' alone because it has not been changed yet.
                                    triangle3_4.Top = triangle3_1.Top
                                    triangle3_4.Left = triangle3_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a

        ' Right-hand neighbour: a placed tile exactly 30 pixels further right at the same Top,
        ' with no 10-pixel play, tested on its g edge; for triangle14_1 the name is coul14_1g.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle3_4.Left + 30 = ctrl2.Left And triangle3_4.Top = ctrl2.Top Then
                                    ' Colour codes 3 and 4 fit a g edge.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' On a clash the tile goes back to triangle3_1 and is
                                        ' enabled again, since the snap above disabled it, and the
                                        ' handler ends without a window or a count.
                                        triangle3_4.Top = triangle3_1.Top
                                        triangle3_4.Left = triangle3_1.Left
                                        triangle3_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        ' Upper neighbour: a placed tile exactly 53 pixels higher at the same Left, tested on its
        ' b edge; a tile at Top 200 needs one at Top 147.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle3_4.Top - 53 = ctrl3.Top And triangle3_4.Left = ctrl3.Left Then
                                    ' Colour codes 1 and 4 fit a b edge.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle3_4.Top = triangle3_1.Top
                                        triangle3_4.Left = triangle3_1.Left
                                        triangle3_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If

        ' Overlap scan over second indices 2, 4 and 6. If another placed tile already sits at this
        ' exact spot, the drop is undone. The name test excludes triangle3_4, which has an even
        ' index and, once snapped and disabled, would otherwise match its own position.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle3_4.Top = ctrl4.Top And triangle3_4.Left = ctrl4.Left And ctrl4.Name <> "triangle3_4" Then
                                ' Leaving here also skips the window and the counter, although
                                ' chiffre2d, chiffre3g and chiffre4b may already hold values from
                                ' this drop.
                                triangle3_4.Enabled = True
                                triangle3_4.Top = triangle3_1.Top
                                triangle3_4.Left = triangle3_1.Left
                                triangle3_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        ' Each accepted drop opens its own new calculseul window; row 1 pairs the left anchor's
        ' number with this tile's 6.
        If trg1 = 1 Then
            Dim calculseul_aff As New calculseul
            ' Show does not wait for the window to close, so the labels are filled right after it
            ' appears.
            calculseul_aff.Show()
            ' operation selects the sign written: 1 gives +, 2 gives -, 3 gives x and 4 gives :;
            ' any other value leaves row 1's numbers and sign as the form created them.
            If operation = 1 Then
                calculseul_aff.chiffre1.Text = CStr(chiffre2d)
                calculseul_aff.chiffre2.Text = CStr(chiffre1g)
                calculseul_aff.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For - and : the larger number goes first: chiffre2d 3 and chiffre1g 6 give 6 -
                ' 3; on a tie the Else branch writes the same value in both places.
                If chiffre2d > chiffre1g Then
                    calculseul_aff.chiffre1.Text = CStr(chiffre2d)
                    calculseul_aff.chiffre2.Text = CStr(chiffre1g)
                Else
                    calculseul_aff.chiffre1.Text = CStr(chiffre1g)
                    calculseul_aff.chiffre2.Text = CStr(chiffre2d)
                End If
                calculseul_aff.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns values from 0 up to but not including 1, so Int(2 * Rnd() + 1) gives
                ' only 1 or 2 and picks the factor order at random; Randomize reseeds from the
                ' system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul_aff.chiffre1.Text = CStr(chiffre2d)
                    calculseul_aff.chiffre2.Text = CStr(chiffre1g)
                Else
                    calculseul_aff.chiffre1.Text = CStr(chiffre1g)
                    calculseul_aff.chiffre2.Text = CStr(chiffre2d)
                End If
                calculseul_aff.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul_aff.chiffre1.Text = CStr(chiffre2d)
                    calculseul_aff.chiffre2.Text = CStr(chiffre1g)
                Else
                    calculseul_aff.chiffre1.Text = CStr(chiffre1g)
                    calculseul_aff.chiffre2.Text = CStr(chiffre2d)
                End If
                calculseul_aff.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's number with this tile's 7, using the same sign and
            ' ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul_aff.chiffre3.Text = CStr(chiffre3g)
                    calculseul_aff.chiffre4.Text = CStr(chiffre1d)
                    calculseul_aff.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul_aff.chiffre3.Text = CStr(chiffre3g)
                        calculseul_aff.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calculseul_aff.chiffre3.Text = CStr(chiffre1d)
                        calculseul_aff.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calculseul_aff.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row draws its own order, so the rows of one window can show their
                    ' factors in different orders.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul_aff.chiffre3.Text = CStr(chiffre3g)
                        calculseul_aff.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calculseul_aff.chiffre3.Text = CStr(chiffre1d)
                        calculseul_aff.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calculseul_aff.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul_aff.chiffre3.Text = CStr(chiffre3g)
                        calculseul_aff.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calculseul_aff.chiffre3.Text = CStr(chiffre1d)
                        calculseul_aff.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calculseul_aff.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's number with this tile's 1.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul_aff.chiffre5.Text = CStr(chiffre4b)
                    calculseul_aff.chiffre6.Text = CStr(chiffre1h)
                    calculseul_aff.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul_aff.chiffre5.Text = CStr(chiffre4b)
                        calculseul_aff.chiffre6.Text = CStr(chiffre1h)
                    Else
                        calculseul_aff.chiffre5.Text = CStr(chiffre1h)
                        calculseul_aff.chiffre6.Text = CStr(chiffre4b)
                    End If
                    calculseul_aff.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul_aff.chiffre5.Text = CStr(chiffre4b)
                        calculseul_aff.chiffre6.Text = CStr(chiffre1h)
                    Else
                        calculseul_aff.chiffre5.Text = CStr(chiffre1h)
                        calculseul_aff.chiffre6.Text = CStr(chiffre4b)
                    End If
                    calculseul_aff.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul_aff.chiffre5.Text = CStr(chiffre4b)
                        calculseul_aff.chiffre6.Text = CStr(chiffre1h)
                    Else
                        calculseul_aff.chiffre5.Text = CStr(chiffre1h)
                        calculseul_aff.chiffre6.Text = CStr(chiffre4b)
                    End If
                    calculseul_aff.signe3.Text = ":"
                End If
            End If
            ' A row with no matched neighbour is filled with / and its answer box is disabled, so
            ' no input can be entered there.
            If trd1 = 0 Then
                calculseul_aff.chiffre3.Text = "/"
                calculseul_aff.chiffre4.Text = "/"
                calculseul_aff.resultat2.Text = "/"
                calculseul_aff.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul_aff.chiffre5.Text = "/"
                calculseul_aff.chiffre6.Text = "/"
                calculseul_aff.resultat3.Text = "/"
                calculseul_aff.resultat3.Enabled = False
            End If
            ' With only row 1 present, the total box is blanked and disabled too.
            If trd1 = 0 And trh1 = 0 Then
                calculseul_aff.total.Text = "/"
                calculseul_aff.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each present row show nombrechiffre
            ' followed by x, e.g. 3 x; blanked rows keep their labels as the form created them.
            If chiffremultiple = 1 Then
                calculseul_aff.m1.Text = CStr(nombrechiffre) & " x"
                calculseul_aff.m2.Text = CStr(nombrechiffre) & " x"
                If trd1 = 1 Then
                    calculseul_aff.m3.Text = CStr(nombrechiffre) & " x"
                    calculseul_aff.m4.Text = CStr(nombrechiffre) & " x"
                End If
                If trh1 = 1 Then
                    calculseul_aff.m5.Text = CStr(nombrechiffre) & " x"
                    calculseul_aff.m6.Text = CStr(nombrechiffre) & " x"
                End If
            End If
        End If
        ' Second try, reached only when no left anchor placed the tile: the anchor now lies to the
        ' tile's right, so the slot is 30 pixels left of the anchor and the anchor's g edge must
        ' have colour 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle3_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: anchor at Left 200, Top 100 and drop at Left 178, Top
                                ' 104 give differences 8 and 4, so the tile snaps to Left 170, Top
                                ' 100.
                                If triangle3_4.Top - ctrl.Top <= 10 And triangle3_4.Top - ctrl.Top >= -10 And triangle3_4.Left - (ctrl.Left - 30) <= 10 And triangle3_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle3_4.Top = ctrl.Top
                                        triangle3_4.Left = ctrl.Left - 30
                                        triangle3_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this try and is not read
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        ' Same clash rule as in the first try: the tile goes back
                                        ' to triangle3_1's spot and the handler ends before the
                                        ' third try can run.
                                        triangle3_4.Top = triangle3_1.Top
                                        triangle3_4.Left = triangle3_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' The extra neighbours for this try are the tile exactly 30 pixels to the left, tested
            ' on its d edge, and the tile 53 pixels above, tested on its b edge.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle3_4.Left - 30 = ctrl2.Left And triangle3_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is also written by the third try, where it
                                            ' plays the same left-neighbour role.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle3_4.Top = triangle3_1.Top
                                            triangle3_4.Left = triangle3_1.Left
                                            triangle3_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle3_4.Top - 53 = ctrl3.Top And triangle3_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            ' chiffre4b is the same field the first try fills for
                                            ' the upper neighbour.
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle3_4.Top = triangle3_1.Top
                                            triangle3_4.Left = triangle3_1.Left
                                            triangle3_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' Same overlap rule as after the first try; it runs whether or not this try snapped,
            ' and it matches only when the tile's exact spot is already taken.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_4.Top = ctrl4.Top And triangle3_4.Left = ctrl4.Left And ctrl4.Name <> "triangle3_4" Then
                                    triangle3_4.Enabled = True
                                    triangle3_4.Top = triangle3_1.Top
                                    triangle3_4.Left = triangle3_1.Left
                                    triangle3_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' Row 1 pairs the right anchor's g number with this tile's 7, row 2 pairs the left
            ' neighbour with 6, and row 3 pairs the upper neighbour with 1.
            If trg2 = 1 Then
                Dim calculseul_aff As New calculseul
                calculseul_aff.Show()
                If operation = 1 Then
                    calculseul_aff.chiffre1.Text = CStr(chiffre2g)
                    calculseul_aff.chiffre2.Text = CStr(chiffre1d)
                    calculseul_aff.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first again: chiffre2g 9 and chiffre1d 7 give 9 - 7 or 9 : 7.
                    If chiffre2g > chiffre1d Then
                        calculseul_aff.chiffre1.Text = CStr(chiffre2g)
                        calculseul_aff.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calculseul_aff.chiffre1.Text = CStr(chiffre1d)
                        calculseul_aff.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calculseul_aff.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' As in the first try, the factor order is drawn afresh for this row.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul_aff.chiffre1.Text = CStr(chiffre2g)
                        calculseul_aff.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calculseul_aff.chiffre1.Text = CStr(chiffre1d)
                        calculseul_aff.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calculseul_aff.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul_aff.chiffre1.Text = CStr(chiffre2g)
                        calculseul_aff.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calculseul_aff.chiffre1.Text = CStr(chiffre1d)
                        calculseul_aff.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calculseul_aff.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul_aff.chiffre3.Text = CStr(chiffre3d)
                        calculseul_aff.chiffre4.Text = CStr(chiffre1g)
                        calculseul_aff.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul_aff.chiffre3.Text = CStr(chiffre3d)
                            calculseul_aff.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculseul_aff.chiffre3.Text = CStr(chiffre1g)
                            calculseul_aff.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calculseul_aff.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul_aff.chiffre3.Text = CStr(chiffre3d)
                            calculseul_aff.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculseul_aff.chiffre3.Text = CStr(chiffre1g)
                            calculseul_aff.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calculseul_aff.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul_aff.chiffre3.Text = CStr(chiffre3d)
                            calculseul_aff.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculseul_aff.chiffre3.Text = CStr(chiffre1g)
                            calculseul_aff.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calculseul_aff.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul_aff.chiffre5.Text = CStr(chiffre4b)
                        calculseul_aff.chiffre6.Text = CStr(chiffre1h)
                        calculseul_aff.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul_aff.chiffre5.Text = CStr(chiffre4b)
                            calculseul_aff.chiffre6.Text = CStr(chiffre1h)
                        Else
                            calculseul_aff.chiffre5.Text = CStr(chiffre1h)
                            calculseul_aff.chiffre6.Text = CStr(chiffre4b)
                        End If
                        calculseul_aff.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul_aff.chiffre5.Text = CStr(chiffre4b)
                            calculseul_aff.chiffre6.Text = CStr(chiffre1h)
                        Else
                            calculseul_aff.chiffre5.Text = CStr(chiffre1h)
                            calculseul_aff.chiffre6.Text = CStr(chiffre4b)
                        End If
                        calculseul_aff.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul_aff.chiffre5.Text = CStr(chiffre4b)
                            calculseul_aff.chiffre6.Text = CStr(chiffre1h)
                        Else
                            calculseul_aff.chiffre5.Text = CStr(chiffre1h)
                            calculseul_aff.chiffre6.Text = CStr(chiffre4b)
                        End If
                        calculseul_aff.signe3.Text = ":"
                    End If
                End If
                ' Blanking follows the first try's rules, keyed on trd2 and trh2.
                If trd2 = 0 Then
                    calculseul_aff.chiffre3.Text = "/"
                    calculseul_aff.chiffre4.Text = "/"
                    calculseul_aff.resultat2.Text = "/"
                    calculseul_aff.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul_aff.chiffre5.Text = "/"
                    calculseul_aff.chiffre6.Text = "/"
                    calculseul_aff.resultat3.Text = "/"
                    calculseul_aff.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul_aff.total.Text = "/"
                    calculseul_aff.total.Enabled = False
                End If
                ' The m labels follow the same rule, keyed on this try's flags.
                If chiffremultiple = 1 Then
                    calculseul_aff.m1.Text = CStr(nombrechiffre) & " x"
                    calculseul_aff.m2.Text = CStr(nombrechiffre) & " x"
                    If trd2 = 1 Then
                        calculseul_aff.m3.Text = CStr(nombrechiffre) & " x"
                        calculseul_aff.m4.Text = CStr(nombrechiffre) & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul_aff.m5.Text = CStr(nombrechiffre) & " x"
                        calculseul_aff.m6.Text = CStr(nombrechiffre) & " x"
                    End If
                End If
            End If
        End If
        ' Third try, reached only when neither side anchor placed the tile: the anchor must be a
        ' placed tile about 53 pixels above, tested on its b edge with colour 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle3_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: anchor at Top 100, Left 60 and drop at Top 160, Left 55
                                ' give 160 - 100 - 53 = 7 and -5, so the tile snaps to Top 153,
                                ' Left 60.
                                If triangle3_4.Top - ctrl.Top - 53 <= 10 And triangle3_4.Top - ctrl.Top - 53 >= -10 And triangle3_4.Left - ctrl.Left <= 10 And triangle3_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle3_4.Top = ctrl.Top + 53
                                        triangle3_4.Left = ctrl.Left
                                        triangle3_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A clash here also sends the tile back without
                                        ' re-enabling it, since it was not disabled yet.
                                        triangle3_4.Top = triangle3_1.Top
                                        triangle3_4.Left = triangle3_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' The neighbours now are the tile 30 pixels to the left (d edge, colour 2 or 4) and
            ' the tile 30 pixels to the right (g edge, colour 3 or 4).
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle3_4.Left - 30 = ctrl2.Left And triangle3_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle3_4.Top = triangle3_1.Top
                                            triangle3_4.Left = triangle3_1.Left
                                            triangle3_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle3_4.Left + 30 = ctrl3.Left And triangle3_4.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffre4g is filled only by this try, for the right
                                            ' neighbour.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle3_4.Top = triangle3_1.Top
                                            triangle3_4.Left = triangle3_1.Left
                                            triangle3_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' Same overlap rule and self-exclusion as in the other two tries.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_4.Top = ctrl4.Top And triangle3_4.Left = ctrl4.Left And ctrl4.Name <> "triangle3_4" Then
                                    triangle3_4.Enabled = True
                                    triangle3_4.Top = triangle3_1.Top
                                    triangle3_4.Left = triangle3_1.Left
                                    triangle3_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' Row 1 pairs the upper anchor's b number with this tile's 1, row 2 pairs the left
            ' neighbour with 6, and row 3 pairs the right neighbour with 7.
            If trg3 = 1 Then
                Dim calculseul_aff As New calculseul
                calculseul_aff.Show()
                If operation = 1 Then
                    calculseul_aff.chiffre1.Text = CStr(chiffre2b)
                    calculseul_aff.chiffre2.Text = CStr(chiffre1h)
                    calculseul_aff.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' chiffre2b 4 and chiffre1h 1 give 4 - 1; reversed values still put the larger
                    ' first.
                    If chiffre2b > chiffre1h Then
                        calculseul_aff.chiffre1.Text = CStr(chiffre2b)
                        calculseul_aff.chiffre2.Text = CStr(chiffre1h)
                    Else
                        calculseul_aff.chiffre1.Text = CStr(chiffre1h)
                        calculseul_aff.chiffre2.Text = CStr(chiffre2b)
                    End If
                    calculseul_aff.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul_aff.chiffre1.Text = CStr(chiffre2b)
                        calculseul_aff.chiffre2.Text = CStr(chiffre1h)
                    Else
                        calculseul_aff.chiffre1.Text = CStr(chiffre1h)
                        calculseul_aff.chiffre2.Text = CStr(chiffre2b)
                    End If
                    calculseul_aff.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul_aff.chiffre1.Text = CStr(chiffre2b)
                        calculseul_aff.chiffre2.Text = CStr(chiffre1h)
                    Else
                        calculseul_aff.chiffre1.Text = CStr(chiffre1h)
                        calculseul_aff.chiffre2.Text = CStr(chiffre2b)
                    End If
                    calculseul_aff.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul_aff.chiffre3.Text = CStr(chiffre3d)
                        calculseul_aff.chiffre4.Text = CStr(chiffre1g)
                        calculseul_aff.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul_aff.chiffre3.Text = CStr(chiffre3d)
                            calculseul_aff.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculseul_aff.chiffre3.Text = CStr(chiffre1g)
                            calculseul_aff.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calculseul_aff.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        ' Each row again draws its own factor order.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul_aff.chiffre3.Text = CStr(chiffre3d)
                            calculseul_aff.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculseul_aff.chiffre3.Text = CStr(chiffre1g)
                            calculseul_aff.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calculseul_aff.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul_aff.chiffre3.Text = CStr(chiffre3d)
                            calculseul_aff.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculseul_aff.chiffre3.Text = CStr(chiffre1g)
                            calculseul_aff.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calculseul_aff.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul_aff.chiffre5.Text = CStr(chiffre4g)
                        calculseul_aff.chiffre6.Text = CStr(chiffre1d)
                        calculseul_aff.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul_aff.chiffre5.Text = CStr(chiffre4g)
                            calculseul_aff.chiffre6.Text = CStr(chiffre1d)
                        Else
                            calculseul_aff.chiffre5.Text = CStr(chiffre1d)
                            calculseul_aff.chiffre6.Text = CStr(chiffre4g)
                        End If
                        calculseul_aff.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul_aff.chiffre5.Text = CStr(chiffre4g)
                            calculseul_aff.chiffre6.Text = CStr(chiffre1d)
                        Else
                            calculseul_aff.chiffre5.Text = CStr(chiffre1d)
                            calculseul_aff.chiffre6.Text = CStr(chiffre4g)
                        End If
                        calculseul_aff.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul_aff.chiffre5.Text = CStr(chiffre4g)
                            calculseul_aff.chiffre6.Text = CStr(chiffre1d)
                        Else
                            calculseul_aff.chiffre5.Text = CStr(chiffre1d)
                            calculseul_aff.chiffre6.Text = CStr(chiffre4g)
                        End If
                        calculseul_aff.signe3.Text = ":"
                    End If
                End If
                ' Rows are blanked and their boxes disabled on trd3 and trh3, as in the other
                ' tries.
                If trd3 = 0 Then
                    calculseul_aff.chiffre3.Text = "/"
                    calculseul_aff.chiffre4.Text = "/"
                    calculseul_aff.resultat2.Text = "/"
                    calculseul_aff.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul_aff.chiffre5.Text = "/"
                    calculseul_aff.chiffre6.Text = "/"
                    calculseul_aff.resultat3.Text = "/"
                    calculseul_aff.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul_aff.total.Text = "/"
                    calculseul_aff.total.Enabled = False
                End If
                ' The m labels of the present rows again follow chiffremultiple and nombrechiffre.
                If chiffremultiple = 1 Then
                    calculseul_aff.m1.Text = CStr(nombrechiffre) & " x"
                    calculseul_aff.m2.Text = CStr(nombrechiffre) & " x"
                    If trd3 = 1 Then
                        calculseul_aff.m3.Text = CStr(nombrechiffre) & " x"
                        calculseul_aff.m4.Text = CStr(nombrechiffre) & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul_aff.m5.Text = CStr(nombrechiffre) & " x"
                        calculseul_aff.m6.Text = CStr(nombrechiffre) & " x"
                    End If
                End If
            End If
        End If
        ' No try snapped, for example because the drop was too far from every slot or too low on
        ' the board, so the tile returns to triangle3_1's position; Enabled keeps whatever value
        ' it had.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle3_4.Top = triangle3_1.Top
            triangle3_4.Left = triangle3_1.Left
        End If

        ' Every rejection above leaves through Exit Sub, so a flag set here means the tile was
        ' placed; compteurtriangle and its Compteur display grow by one per accepted drop.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            Compteur.Text = CStr(compteurtriangle)
        End If

    End Sub

End Class
