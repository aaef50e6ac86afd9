' Handles the release of a dragged triangle tile on Panel1: it tries to dock the tile against
' already placed tiles, checks that the touching edges match by color, and opens a calculseul
' window built from the numbers on those edges. Three attempts run in a fixed order. Each one
' snaps the tile to a different spot next to a placed odd-numbered tile, and a later attempt runs
' only when the earlier ones attached nothing. After a snap, the two remaining neighbor spots are
' probed at exact offsets, and an overlap with another placed even-numbered tile undoes the drop.
' Data moves through form-level fields: couleur1 and chiffre are set before couleur_triangle and
' chiffrage are called, and couleur and chiffred, chiffreg or chiffreb are read back afterwards.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every rejection path moves the tile to where triangle36_1 sits and leaves with Exit Sub, so
    ''' triangle36_1's position works as the home spot for this tile.
    ''' </summary>
    Private Sub triangle36_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle36_6.MouseUpEvent

        ' Button 2 is the right button. It hides this tile and shows triangle36_1 in its place.
        ' The rest of the handler does not run.
        If (e.button = 2) Then
            triangle36_6.Visible = False
            triangle36_1.Visible = True
            triangle36_1.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. Any other button except 2 still runs all the placement
        ' logic below.
        If (e.button = 1) Then
            _mouseDown = False
        End If
        ' The nine flags record, for each attempt (1, 2, 3), whether the main contact (trg), the
        ' second neighbor (trd) and the third neighbor (trh) were found. They are form fields, so
        ' they must be cleared here or values left from an earlier call would leak into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers carried by this tile. Below, chiffre1g (3) is always paired
        ' with a neighbor's d number, chiffre1d (6) with a neighbor's g number, and chiffre1h (6)
        ' with a neighbor's b number.
        chiffre1g = 3
        chiffre1d = 6
        chiffre1h = 6
        ' First attempt: look for a placed odd-numbered tile (suffix 1, 3 or 5) that this tile was
        ' dropped just to the right of. Names are built for rows 1 to 61, and each name walks all
        ' of Panel1.Controls, so this scan makes 183 passes over the panel.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Controls are matched by Name, so only children whose name fits the built pattern
                ' are examined; every other Panel1 child is skipped.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed tiles count, and a placed tile is a disabled one, since a
                        ' successful snap disables the tile. The release point must also lie above
                        ' a line one triangle1_1 height above socle1's top; below that line this
                        ' attempt docks nothing.
                        If ctrl.Enabled = False And triangle36_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the 8 letters of "triangle", so
                            ' "triangle12_3" gives "12_3" and couleur1 becomes "coul12_3d". The
                            ' length 12 is longer than any suffix built here, so Mid simply
                            ' returns the rest of the string.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call, so couleur1 must be
                            ' assigned before it. The color is looked up for every placed tile,
                            ' even one too far away to matter.
                            couleur_triangle()
                            ' The tolerance is 10 pixels each way around the spot 30 pixels right
                            ' of the candidate at the same Top. Example: a candidate at Left 100,
                            ' Top 200 and a release at Left 135, Top 205 give offsets of 5 and 5,
                            ' so the tile docks; at Left 145 the offset is 15 and it does not.
                            If triangle36_6.Top - ctrl.Top <= 10 And triangle36_6.Top - ctrl.Top >= -10 And triangle36_6.Left - (ctrl.Left + 30) <= 10 And triangle36_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' This pairing accepts colors 1 and 4. Color 4 is accepted in
                                ' every color check in this handler, alongside the single color
                                ' that each side expects.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffre2d keeps the neighbor's number for the first row of
                                    ' the calculation window.
                                    chiffre2d = chiffred
                                    ' Snapping is what lets the later neighbor checks work,
                                    ' because they compare positions for exact equality rather
                                    ' than within a tolerance.
                                    triangle36_6.Top = ctrl.Top
                                    triangle36_6.Left = ctrl.Left + 30
                                    ' Disabling marks this tile as placed. The scan keeps going
                                    ' afterwards, so another candidate within range could still
                                    ' re-snap or reject the tile.
                                    triangle36_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong color on a tile within range cancels the whole drop:
                                    ' the tile goes home, and the later attempts are not tried.
                                    triangle36_6.Top = triangle36_1.Top
                                    triangle36_6.Left = triangle36_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next


        ' Second neighbor: a placed odd tile exactly 30 pixels to the right at the same Top, whose
        ' g edge must be color 2 or 4. If no such tile exists, the drop is still fine; only a
        ' color mismatch rejects it.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' With this tile snapped to Left 130, Top 200, only a tile at
                                ' exactly Left 160, Top 200 matches here.
                                If triangle36_6.Left + 30 = ctrl2.Left And triangle36_6.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle36_6.Top = triangle36_1.Top
                                        triangle36_6.Left = triangle36_1.Left
                                        ' The snap above disabled the tile, so rejecting here also
                                        ' re-enables it and puts it back in the unplaced state.
                                        triangle36_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next
            Next
        End If
        ' Third neighbor: a placed odd tile exactly 53 pixels higher at the same Left, whose b
        ' edge must be color 3 or 4. Its number goes to chiffre4b for the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' With this tile snapped to Top 200, Left 130, the neighbor must
                                ' sit at exactly Top 147, Left 130.
                                If triangle36_6.Top - 53 = ctrl3.Top And triangle36_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle36_6.Top = triangle36_1.Top
                                        triangle36_6.Left = triangle36_1.Left
                                        triangle36_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check, run even when nothing was attached: if another placed even-numbered tile
        ' already occupies exactly this Top and Left, the drop is undone. triangle36_6 is among
        ' the names built here and is disabled after a snap, so the name test stops it from
        ' matching itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle36_6.Top = ctrl4.Top And triangle36_6.Left = ctrl4.Left And ctrl4.Name <> "triangle36_6" Then
                                triangle36_6.Enabled = True
                                triangle36_6.Top = triangle36_1.Top
                                triangle36_6.Left = triangle36_1.Left
                                triangle36_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul window is created and shown each time this attempt succeeds. Its labels
        ' are filled after Show.
        If trg1 = 1 Then

            Dim calculseul As New calculseul

            calculseul.Show()

            ' operation picks the kind of exercise: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division written with ":". Any other value leaves the first row's operand and sign
            ' labels untouched.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the greater number first. With a neighbor number of 5 against
                ' this tile's 3 the row reads 5 - 3; with 2 it reads 3 - 2. On a tie the else
                ' branch puts this tile's number first.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) gives 1 or 2 because
                ' Rnd lies in [0, 1): Rnd 0.3 gives Int(1.6) = 1 and Rnd 0.7 gives Int(2.4) = 2.
                ' So the operand order of a product is a coin flip.
                Randomize()

                mul = (Int(2 * Rnd() + 1))
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If

                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the greater number first, with the same tie rule as
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If
            ' The second row pairs the right-hand neighbor's g number with this tile's d number
            ' (6). It is filled only when that neighbor was found.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()

                    ' Each row draws its own coin flip, so the three products can list their
                    ' operands in different orders.
                    mul = (Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If

                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the upper neighbor's b number with this tile's h number (6).
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4b
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()

                    mul = (Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If

                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbor gets "/" in its operands and result, and its result box is
            ' disabled. The first row never needs this, because the window opens only when the
            ' main contact exists.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False

            End If
            ' When only the first row is in use, the total box is blanked and disabled too.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand gets a prefix built from
            ' nombrechiffre and " x". The first row always gets it, and the other rows only if
            ' their neighbor was found. With nombrechiffre 2, a label reads "2 x".
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt, run only when the first attached nothing: look for the tile just left of
        ' a placed odd tile and read that tile's g edge. The first row then pairs that number with
        ' this tile's d number (6).
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle36_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same 10-pixel window, now around the spot 30 pixels left of
                                ' the candidate. A candidate at Left 100 and a release at Left 62
                                ' give 62 - 70 = -8, so the tile docks at Left 70.
                                If triangle36_6.Top - ctrl.Top <= 10 And triangle36_6.Top - ctrl.Top >= -10 And triangle36_6.Left - (ctrl.Left - 30) <= 10 And triangle36_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle36_6.Top = ctrl.Top
                                        triangle36_6.Left = ctrl.Left - 30
                                        triangle36_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only here, and this handler never resets
                                        ' it.
                                        gauche = 1
                                    Else
                                        triangle36_6.Top = triangle36_1.Top
                                        triangle36_6.Left = triangle36_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Mirror of the first attempt's second check: a placed odd tile exactly 30 pixels to
            ' the left, whose d edge must be color 1 or 4, supplies chiffre3d to pair with this
            ' tile's g number (3).
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle36_6.Left - 30 = ctrl2.Left And triangle36_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle36_6.Top = triangle36_1.Top
                                            triangle36_6.Left = triangle36_1.Left
                                            triangle36_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If
            ' The upper neighbor is checked exactly as in the first attempt: 53 pixels higher at
            ' the same Left, b edge, color 3 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle36_6.Top - 53 = ctrl3.Top And triangle36_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle36_6.Top = triangle36_1.Top
                                            triangle36_6.Left = triangle36_1.Left
                                            triangle36_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap check runs even when trg2 stayed 0. In that case it compares the
            ' unsnapped release position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_6.Top = ctrl4.Top And triangle36_6.Left = ctrl4.Left And ctrl4.Name <> "triangle36_6" Then
                                    triangle36_6.Enabled = True
                                    triangle36_6.Top = triangle36_1.Top
                                    triangle36_6.Left = triangle36_1.Left
                                    triangle36_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Rows for this attempt: neighbor g against own d, left neighbor d against own g, and
            ' upper neighbor b against own h. The rules for each operation match the first
            ' attempt.
            If trg2 = 1 Then

                Dim calculseul As New calculseul

                calculseul.Show()

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()

                    mul = (Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If

                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"
                End If
                ' Subtraction and division again put the greater number first, and this tile's
                ' number goes first on a tie.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()

                        mul = (Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If

                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()

                        mul = (Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If

                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbor are blanked and disabled the same way as in the first
                ' attempt.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, tried only when both side attempts failed: look for the tile directly
        ' under a placed odd tile and read that tile's b edge. The first row pairs that number
        ' with this tile's h number (6).
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle36_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is 10 pixels around the spot 53 pixels below the
                                ' candidate at the same Left. A candidate at Top 100 and a release
                                ' at Top 158 give 158 - 100 - 53 = 5, so the tile snaps to Top
                                ' 153.
                                If triangle36_6.Top - ctrl.Top - 53 <= 10 And triangle36_6.Top - ctrl.Top - 53 >= -10 And triangle36_6.Left - ctrl.Left <= 10 And triangle36_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle36_6.Top = ctrl.Top + 53
                                        triangle36_6.Left = ctrl.Left
                                        triangle36_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle36_6.Top = triangle36_1.Top
                                        triangle36_6.Left = triangle36_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' After docking below, the side neighbors are probed. The tile 30 pixels to the left
            ' gives its d number (chiffre3d, color 1 or 4).
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle36_6.Left - 30 = ctrl2.Left And triangle36_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle36_6.Top = triangle36_1.Top
                                            triangle36_6.Left = triangle36_1.Left
                                            triangle36_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If
            ' Here the third check looks sideways, not upward. The tile 30 pixels to the right
            ' gives its g number (chiffre4g, color 2 or 4), and trh3 marks that it was found.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle36_6.Left + 30 = ctrl3.Left And triangle36_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle36_6.Top = triangle36_1.Top
                                            triangle36_6.Left = triangle36_1.Left
                                            triangle36_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' An overlap with another placed even-numbered tile undoes this attempt as well.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_6.Top = ctrl4.Top And triangle36_6.Left = ctrl4.Left And ctrl4.Name <> "triangle36_6" Then
                                    triangle36_6.Enabled = True
                                    triangle36_6.Top = triangle36_1.Top
                                    triangle36_6.Left = triangle36_1.Left
                                    triangle36_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Rows for this attempt: upper neighbor b against own h, left neighbor d against own
            ' g, and right neighbor g against own d.
            If trg3 = 1 Then

                Dim calculseul As New calculseul

                calculseul.Show()

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2b
                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()

                    mul = (Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If

                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()

                        mul = (Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If

                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If
                ' The third row here pairs chiffre4g with this tile's d number (6), not chiffre4b
                ' as in the other two attempts.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4g
                        calculseul.chiffre6.Text = chiffre1d
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()

                        mul = (Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If

                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbor are blanked and disabled as in the other attempts.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                ' Prefixes go only on the rows that were filled, matching the other attempts.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'retour en position si pas possible
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No attempt snapped the tile in this case, so it was not disabled in this call and
            ' only its position needs restoring.
            triangle36_6.Top = triangle36_1.Top
            triangle36_6.Left = triangle36_1.Left

        End If

        ' compteurtriangle counts successful placements, and compteur shows the count as text. A
        ' drop rejected by an earlier Exit Sub never reaches this line, so it is not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
