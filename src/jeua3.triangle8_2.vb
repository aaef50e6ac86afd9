' Decides where a dropped tile, triangle8_2, lands on Panel1: it snaps the tile next to or below
' an already placed, disabled tile when the touching side passes a colour test, and otherwise
' sends it back onto triangle8_1. Three anchor searches run in a fixed order, each only if the
' earlier ones failed, and an accepted anchor triggers exact-position searches for two more
' neighbours. Colour keys built from tile names go through couleur_triangle and chiffrage, and the
' code then reads shared fields such as couleur, chiffred, chiffreg and chiffreb. Each accepted
' drop opens a calculseul window with one arithmetic row per contact and raises the placement
' counter.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over the tile. The steps pass state to each other only through
    ''' shared fields: the nine tr flags record which contacts were found, the chiffre fields hold
    ''' the numbers read for each side, and couleur is read right after each couleur_triangle call.
    ''' Every rejection path moves the tile onto triangle8_1's Top and Left and leaves through Exit
    ''' Sub. So a rejected drop never opens a calculseul window and never increases
    ''' compteurtriangle.
    ''' </summary>
    Private Sub triangle8_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle8_2.MouseUpEvent
        ' The right button (2) swaps this tile for triangle8_3. The rest of the handler does not run
        ' afterwards.
        If e.button = 2 Then
            triangle8_2.Visible = False
            triangle8_3.Visible = True
            triangle8_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button (1) clears _mouseDown. Any other button value except 2 still runs
        ' all the placement logic below, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False

        End If

        ' These flags are shared fields, so they must be cleared on every release. Otherwise a
        ' contact found on an earlier drop would leave a flag at 1 and switch on a search or a
        ' calculseul row that no longer applies. Flags ending in 1 belong to the first anchor
        ' search, those ending in 2 to the second and those ending in 3 to the third.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This tile's own three numbers are fixed in code. Every calculseul row pairs one of them
        ' with the neighbour's number. A number read through a d key always goes with chiffre1g,
        ' one read through a g key with chiffre1d, and one read through a b key with chiffre1h.
        chiffre1g = 7
        chiffre1d = 2
        chiffre1h = 1

        ' First anchor search. Only names with a first index of 1 to 61 and an odd second index
        ' (1, 3 or 5) are built, 183 names in all. Panel1.Controls is scanned in full for each
        ' name, and a name with no matching control matches nothing.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled control counts as already placed; that is the test every
                        ' search uses. The drop must also be high enough. With socle1.Top at 500
                        ' and triangle1_1.Height at 50, the tile's Top must be under 450; a drop
                        ' resting on or near socle1 skips this anchor test entirely.
                        If ctrl.Enabled = False And triangle8_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives the key coul12_3d; the length 12 only caps the
                            ' cut. couleur_triangle runs here, before the distance test, so it is
                            ' called for every placed odd tile. couleur is only looked at when the
                            ' distance test passes.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The tile snaps when it lies within 10 pixels either way of the spot
                            ' 30 pixels right of the placed tile. Example: a placed tile is at
                            ' Left 100, Top 200 and the drop is at Left 135, Top 195. That gives
                            ' 135 - 130 = 5 and 195 - 200 = -5, both inside, so the tile moves to
                            ' Left 130, Top 200. A drop at Left 145 gives 15 and is ignored.
                            If triangle8_2.Top - ctrl.Top <= 10 And triangle8_2.Top - ctrl.Top >= -10 And triangle8_2.Left - (ctrl.Left + 30) <= 10 And triangle8_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only couleur 1 or 4 is accepted on this side. Any other value
                                ' rejects the whole drop at once, even if another placed tile
                                ' further on in the scan could still match.
                                If couleur = 1 Or couleur = 4 Then
                                    ' The same key goes to chiffrage through chiffre. The number
                                    ' is then taken from chiffred into chiffre2d, which becomes
                                    ' the neighbour's number in calculseul row 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping copies the placed tile's coordinates exactly. The
                                    ' later contact searches compare positions with = and no
                                    ' tolerance, so they only work from a snapped position.
                                    triangle8_2.Top = ctrl.Top
                                    triangle8_2.Left = ctrl.Left + 30
                                    ' Disabling marks this tile as placed for every later scan,
                                    ' including scans in other handlers that use the same Enabled
                                    ' test. It also makes the tile match its own position in the
                                    ' overlap check further down, which is why that check excludes
                                    ' its own name.
                                    triangle8_2.Enabled = False
                                    ' The scan is not left on a match. A later placed tile within
                                    ' 10 pixels of the new position can therefore snap the tile
                                    ' again and overwrite chiffre2d.
                                    trg1 = 1
                                Else
                                    ' Rejected colour: the tile returns onto triangle8_1. The
                                    ' flags and the counter stay as they were.
                                    triangle8_2.Top = triangle8_1.Top
                                    triangle8_2.Left = triangle8_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If

                Next

            Next
        Next

        ' Second contact, searched only after the first search placed the tile. It looks for a
        ' placed odd tile exactly 30 pixels to the right on the same Top. With the tile at Left
        ' 130, Top 200, only a tile at Left 160, Top 200 matches.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's key ends in g here, so triangle5_1 gives
                                ' coul5_1g. couleur_triangle again runs for every placed odd tile
                                ' before the position test.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle8_2.Left + 30 = ctrl2.Left And triangle8_2.Top = ctrl2.Top Then
                                    ' couleur 3 or 4 accepts the contact. Any other value rejects
                                    ' the whole drop even though the first contact was accepted.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        ' chiffre3g becomes the neighbour's number in row 2,
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' The first search already disabled the tile, so this
                                        ' rejection path must enable it again along with moving it
                                        ' back. Otherwise it would stay marked as placed while
                                        ' sitting on triangle8_1.
                                        triangle8_2.Top = triangle8_1.Top
                                        triangle8_2.Left = triangle8_1.Left
                                        triangle8_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' Third contact: a placed odd tile exactly 53 pixels above at the same Left. With the tile
        ' at Top 200, Left 130, only a tile at Top 147, Left 130 matches.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' Tiles above are read through their b key, and couleur 2 or 4 is
                                ' required.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle8_2.Top - 53 = ctrl3.Top And triangle8_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()

                                        ' chiffre4b becomes the neighbour's number in row 3,
                                        ' paired with chiffre1h.
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else
                                        ' Rejection here also undoes the accepted first contact:
                                        ' the tile leaves its snapped place, is enabled again, and
                                        ' no window opens.
                                        triangle8_2.Top = triangle8_1.Top
                                        triangle8_2.Left = triangle8_1.Left
                                        triangle8_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap check over names with an even second index (2, 4 or 6). If a placed one sits at
        ' exactly this tile's Top and Left, the tile is sent back. The check runs whether or not
        ' the first search snapped the tile, and before any window is created, so an occupied spot
        ' never produces a calculation. Odd-indexed tiles are not tested here.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle8_2 is itself even-indexed.
                            ' Once a snap has disabled it, it would otherwise always match its own
                            ' position and be rejected.
                            If triangle8_2.Top = ctrl4.Top And triangle8_2.Left = ctrl4.Left And ctrl4.Name <> "triangle8_2" Then

                                triangle8_2.Enabled = True
                                triangle8_2.Top = triangle8_1.Top
                                triangle8_2.Left = triangle8_1.Left
                                triangle8_2.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If

                Next

            Next
        Next


        'avec des chiffres

        If trg1 = 1 Then
            ' A new calculseul window is created for each accepted drop. Row 1 always exists
            ' because the first contact is the anchor itself, pairing chiffre2d with chiffre1g.
            Dim calculseul1 As New calculseul

            ' The window is shown first and its fields are filled afterwards through its controls.
            calculseul1.Show()

            ' operation chooses the sign for every row. 1 is addition in the given order; 2 is
            ' subtraction and 4 is division, both with the larger number first; 3 is
            ' multiplication in random order. Any other value leaves that row's numbers and sign
            ' unset here.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' Putting the larger number first keeps the difference from being negative.
                    ' For example, chiffre2d 5 and chiffre1g 7 are shown as 7 - 5. On a tie the
                    ' Else branch puts this tile's number first, which shows the same pair.
                    If chiffre2d > chiffre1g Then
                        calculseul1.chiffre1.Text = chiffre2d
                        calculseul1.chiffre2.Text = chiffre1g
                    Else
                        calculseul1.chiffre1.Text = chiffre1g
                        calculseul1.chiffre2.Text = chiffre2d
                    End If
                    calculseul1.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) then yields
                        ' only 1 or 2, because Rnd returns values from 0 up to but not including
                        ' 1. Rnd 0.3 gives Int(1.6) = 1 and puts the neighbour's number first; Rnd
                        ' 0.8 gives Int(2.6) = 2 and puts this tile's number first.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre1.Text = chiffre2d
                            calculseul1.chiffre2.Text = chiffre1g
                        Else
                            calculseul1.chiffre1.Text = chiffre1g
                            calculseul1.chiffre2.Text = chiffre2d
                        End If
                        calculseul1.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division only orders the pair with the larger value first; no other
                            ' condition on the two numbers is applied here.
                            If chiffre2d > chiffre1g Then
                                calculseul1.chiffre1.Text = chiffre2d
                                calculseul1.chiffre2.Text = chiffre1g
                            Else
                                calculseul1.chiffre1.Text = chiffre1g
                                calculseul1.chiffre2.Text = chiffre2d
                            End If
                            calculseul1.signe1.Text = ":"
                        End If
                    End If
                End If
            End If

            ' Row 2 uses the same sign rules, pairing chiffre3g from the tile on the right with
            ' chiffre1d. Example for subtraction: chiffre3g 9 and chiffre1d 2 put 9 in chiffre3
            ' and 2 in chiffre4.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calculseul1.chiffre3.Text = chiffre3g
                            calculseul1.chiffre4.Text = chiffre1d
                        Else
                            calculseul1.chiffre3.Text = chiffre1d
                            calculseul1.chiffre4.Text = chiffre3g
                        End If
                        calculseul1.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            ' Each row draws its own random order, so rows in the same window can
                            ' come out in different orders.
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul1.chiffre3.Text = chiffre3g
                                calculseul1.chiffre4.Text = chiffre1d
                            Else
                                calculseul1.chiffre3.Text = chiffre1d
                                calculseul1.chiffre4.Text = chiffre3g
                            End If
                            calculseul1.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    calculseul1.chiffre3.Text = chiffre3g
                                    calculseul1.chiffre4.Text = chiffre1d
                                Else
                                    calculseul1.chiffre3.Text = chiffre1d
                                    calculseul1.chiffre4.Text = chiffre3g
                                End If
                                calculseul1.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' Row 3 pairs chiffre4b, read from the tile 53 pixels above, with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul1.chiffre5.Text = chiffre4b
                            calculseul1.chiffre6.Text = chiffre1h
                        Else
                            calculseul1.chiffre5.Text = chiffre1h
                            calculseul1.chiffre6.Text = chiffre4b
                        End If
                        calculseul1.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul1.chiffre5.Text = chiffre4b
                                calculseul1.chiffre6.Text = chiffre1h
                            Else
                                calculseul1.chiffre5.Text = chiffre1h
                                calculseul1.chiffre6.Text = chiffre4b
                            End If
                            calculseul1.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    calculseul1.chiffre5.Text = chiffre4b
                                    calculseul1.chiffre6.Text = chiffre1h
                                Else
                                    calculseul1.chiffre5.Text = chiffre1h
                                    calculseul1.chiffre6.Text = chiffre4b
                                End If
                                calculseul1.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' A row with no contact gets "/" in both numbers and in its result box, and that
            ' result box is disabled.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' total is disabled only when row 1 is the only row. With even one extra contact it
            ' stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each number label in use gets nombrechiffre followed by "
            ' x", so nombrechiffre 3 shows "3 x". m1 and m2 are always set, while m3 to m6 follow
            ' trd1 and trh1.
            If chiffremultiple = 1 Then

                calculseul1.m1.Text = nombrechiffre & " x"

                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If


            End If
        End If


        ' Second anchor search, tried only when the first found nothing. It is the mirror case:
        ' the tile is dropped near the spot 30 pixels left of a placed tile.
        If trg1 = 0 Then

            'chiffre 2 à gauche 

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle8_2.Top < socle1.Top - triangle1_1.Height Then
                                ' The placed tile is read through its g key here, since this tile
                                ' is on its left.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: a placed tile is at Left 100, Top 200 and the drop is
                                ' at Left 65, Top 204. That gives 65 - 70 = -5 and 4, so the tile
                                ' snaps to Left 70, Top 200.
                                If triangle8_2.Top - ctrl.Top <= 10 And triangle8_2.Top - ctrl.Top >= -10 And triangle8_2.Left - (ctrl.Left - 30) <= 10 And triangle8_2.Left - (ctrl.Left - 30) >= -10 Then

                                    ' couleur 3 or 4 is required. Any other value sends the tile
                                    ' back at once.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle8_2.Top = ctrl.Top
                                        triangle8_2.Left = ctrl.Left - 30
                                        triangle8_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this search and is not reset
                                        ' anywhere in this handler.
                                        gauche = 1


                                    Else
                                        triangle8_2.Top = triangle8_1.Top
                                        triangle8_2.Left = triangle8_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next

                Next
            Next

            ' Second contact for this anchor: a placed tile exactly 30 pixels to the left, read
            ' through its d key with couleur 1 or 4. With the tile at Left 70, only a tile at Left
            ' 40 on the same Top matches.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle8_2.Left - 30 = ctrl2.Left And triangle8_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            ' chiffre3d is paired with chiffre1g in row 2 of this
                                            ' window.
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            ' As after the first search, the tile was disabled by
                                            ' the snap, so rejection enables it again.
                                            triangle8_2.Top = triangle8_1.Top
                                            triangle8_2.Left = triangle8_1.Left
                                            triangle8_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Third contact, with the same rule as in the first search: a tile exactly 53 pixels
            ' above, read through b. It writes the same chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle8_2.Top - 53 = ctrl3.Top And triangle8_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()

                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            triangle8_2.Top = triangle8_1.Top
                                            triangle8_2.Left = triangle8_1.Left
                                            triangle8_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Overlap check for the position the second search chose. The first overlap check
            ' above already ran, on the unsnapped drop point.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle8_2.Top = ctrl4.Top And triangle8_2.Left = ctrl4.Left And ctrl4.Name <> "triangle8_2" Then

                                    triangle8_2.Enabled = True
                                    triangle8_2.Top = triangle8_1.Top
                                    triangle8_2.Left = triangle8_1.Left
                                    triangle8_2.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If

                    Next

                Next
            Next


            ' Filled like the first window but with the sides swapped. Row 1 pairs chiffre2g with
            ' chiffre1d, row 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4b with
            ' chiffre1h.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' Example: chiffre2g 4 and chiffre1d 2 are shown as 4 - 2; chiffre2g 1 and
                        ' chiffre1d 2 are shown as 2 - 1.
                        If chiffre2g > chiffre1d Then
                            calculseul2.chiffre1.Text = chiffre2g
                            calculseul2.chiffre2.Text = chiffre1d
                        Else
                            calculseul2.chiffre1.Text = chiffre1d
                            calculseul2.chiffre2.Text = chiffre2g
                        End If
                        calculseul2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul2.chiffre1.Text = chiffre2g
                                calculseul2.chiffre2.Text = chiffre1d
                            Else
                                calculseul2.chiffre1.Text = chiffre1d
                                calculseul2.chiffre2.Text = chiffre2g
                            End If
                            calculseul2.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calculseul2.chiffre1.Text = chiffre2g
                                    calculseul2.chiffre2.Text = chiffre1d
                                Else
                                    calculseul2.chiffre1.Text = chiffre1d
                                    calculseul2.chiffre2.Text = chiffre2g
                                End If
                                calculseul2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                ' Row 2 is filled only if the tile 30 pixels to the left was accepted.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul2.chiffre3.Text = chiffre3d
                                calculseul2.chiffre4.Text = chiffre1g
                            Else
                                calculseul2.chiffre3.Text = chiffre1g
                                calculseul2.chiffre4.Text = chiffre3d
                            End If
                            calculseul2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul2.chiffre3.Text = chiffre3d
                                    calculseul2.chiffre4.Text = chiffre1g
                                Else
                                    calculseul2.chiffre3.Text = chiffre1g
                                    calculseul2.chiffre4.Text = chiffre3d
                                End If
                                calculseul2.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculseul2.chiffre3.Text = chiffre3d
                                        calculseul2.chiffre4.Text = chiffre1g
                                    Else
                                        calculseul2.chiffre3.Text = chiffre1g
                                        calculseul2.chiffre4.Text = chiffre3d
                                    End If
                                    calculseul2.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 is filled only if the tile 53 pixels above was accepted.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calculseul2.chiffre5.Text = chiffre4b
                                calculseul2.chiffre6.Text = chiffre1h
                            Else
                                calculseul2.chiffre5.Text = chiffre1h
                                calculseul2.chiffre6.Text = chiffre4b
                            End If
                            calculseul2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul2.chiffre5.Text = chiffre4b
                                    calculseul2.chiffre6.Text = chiffre1h
                                Else
                                    calculseul2.chiffre5.Text = chiffre1h
                                    calculseul2.chiffre6.Text = chiffre4b
                                End If
                                calculseul2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        calculseul2.chiffre5.Text = chiffre4b
                                        calculseul2.chiffre6.Text = chiffre1h
                                    Else
                                        calculseul2.chiffre5.Text = chiffre1h
                                        calculseul2.chiffre6.Text = chiffre4b
                                    End If
                                    calculseul2.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Rows without a contact are blanked with "/" exactly as in the first window.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                ' The " x" prefixes follow the same rule as in the first window, using this
                ' window's own flags.
                If chiffremultiple = 1 Then

                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If


        ' Third anchor search, only when neither side search placed the tile. The tile must sit
        ' about 53 pixels below a placed tile at about the same Left.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle8_2.Top < socle1.Top - triangle1_1.Height Then
                                ' The placed tile is read through its b key here, and couleur 2 or
                                ' 4 is required.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: a placed tile is at Top 200, Left 100 and the drop is
                                ' at Top 258, Left 97. That gives 258 - 200 - 53 = 5 and -3, so
                                ' the tile snaps to Top 253, Left 100.
                                If triangle8_2.Top - ctrl.Top - 53 <= 10 And triangle8_2.Top - ctrl.Top - 53 >= -10 And triangle8_2.Left - ctrl.Left <= 10 And triangle8_2.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b is paired with chiffre1h in row 1.
                                        chiffre2b = chiffreb
                                        triangle8_2.Top = ctrl.Top + 53
                                        triangle8_2.Left = ctrl.Left
                                        triangle8_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        ' Rejected colour sends the tile back before any flag is
                                        ' set.
                                        triangle8_2.Top = triangle8_1.Top
                                        triangle8_2.Left = triangle8_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' With this anchor the extra contacts are to the sides, not above. A tile exactly 30
            ' pixels left, read through d with couleur 1 or 4, goes to row 2 as chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle8_2.Left - 30 = ctrl2.Left And triangle8_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            triangle8_2.Top = triangle8_1.Top
                                            triangle8_2.Left = triangle8_1.Left
                                            triangle8_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A tile exactly 30 pixels right, read through g with couleur 3 or 4, goes to row 3 as
            ' chiffre4g. So in this window row 3 holds a side contact rather than one from above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle8_2.Left + 30 = ctrl3.Left And triangle8_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()

                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else
                                            triangle8_2.Top = triangle8_1.Top
                                            triangle8_2.Left = triangle8_1.Left
                                            triangle8_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap check for the position the third search chose.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle8_2.Top = ctrl4.Top And triangle8_2.Left = ctrl4.Left And ctrl4.Name <> "triangle8_2" Then

                                    triangle8_2.Enabled = True
                                    triangle8_2.Top = triangle8_1.Top
                                    triangle8_2.Left = triangle8_1.Left
                                    triangle8_2.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If

                    Next

                Next
            Next


            ' Row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d with chiffre1g, and row
            ' 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' Example: chiffre2b 6 and chiffre1h 1 are shown as 6 - 1 or 6 : 1,
                        ' depending on operation.
                        If chiffre2b > chiffre1h Then
                            calculseul3.chiffre1.Text = chiffre2b
                            calculseul3.chiffre2.Text = chiffre1h
                        Else
                            calculseul3.chiffre1.Text = chiffre1h
                            calculseul3.chiffre2.Text = chiffre2b
                        End If
                        calculseul3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul3.chiffre1.Text = chiffre2b
                                calculseul3.chiffre2.Text = chiffre1h
                            Else
                                calculseul3.chiffre1.Text = chiffre1h
                                calculseul3.chiffre2.Text = chiffre2b
                            End If
                            calculseul3.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calculseul3.chiffre1.Text = chiffre2b
                                    calculseul3.chiffre2.Text = chiffre1h
                                Else
                                    calculseul3.chiffre1.Text = chiffre1h
                                    calculseul3.chiffre2.Text = chiffre2b
                                End If
                                calculseul3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                ' Row 2 here comes from the left-hand contact.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul3.chiffre3.Text = chiffre3d
                                calculseul3.chiffre4.Text = chiffre1g
                            Else
                                calculseul3.chiffre3.Text = chiffre1g
                                calculseul3.chiffre4.Text = chiffre3d
                            End If
                            calculseul3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul3.chiffre3.Text = chiffre3d
                                    calculseul3.chiffre4.Text = chiffre1g
                                Else
                                    calculseul3.chiffre3.Text = chiffre1g
                                    calculseul3.chiffre4.Text = chiffre3d
                                End If
                                calculseul3.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculseul3.chiffre3.Text = chiffre3d
                                        calculseul3.chiffre4.Text = chiffre1g
                                    Else
                                        calculseul3.chiffre3.Text = chiffre1g
                                        calculseul3.chiffre4.Text = chiffre3d
                                    End If
                                    calculseul3.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 here comes from the right-hand contact, so it pairs with chiffre1d rather
                ' than chiffre1h.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calculseul3.chiffre5.Text = chiffre4g
                                calculseul3.chiffre6.Text = chiffre1d
                            Else
                                calculseul3.chiffre5.Text = chiffre1d
                                calculseul3.chiffre6.Text = chiffre4g
                            End If
                            calculseul3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul3.chiffre5.Text = chiffre4g
                                    calculseul3.chiffre6.Text = chiffre1d
                                Else
                                    calculseul3.chiffre5.Text = chiffre1d
                                    calculseul3.chiffre6.Text = chiffre4g
                                End If
                                calculseul3.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        calculseul3.chiffre5.Text = chiffre4g
                                        calculseul3.chiffre6.Text = chiffre1d
                                    Else
                                        calculseul3.chiffre5.Text = chiffre1d
                                        calculseul3.chiffre6.Text = chiffre4g
                                    End If
                                    calculseul3.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Unused rows are blanked and their result boxes disabled, as in the other two
                ' windows.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                ' The prefixes again follow only this window's flags.
                If chiffremultiple = 1 Then

                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' No search found an anchor, so the tile goes back onto triangle8_1. Enabled is left
        ' alone: this handler clears it only where an anchor is accepted, so nothing here disabled
        ' it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle8_2.Top = triangle8_1.Top
            triangle8_2.Left = triangle8_1.Left
        End If


        ' At most one anchor flag can be 1, because each later search runs only when the earlier
        ' ones failed. An accepted drop therefore adds exactly one to compteurtriangle, and the
        ' new count is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle


        End If
    End Sub
End Class
