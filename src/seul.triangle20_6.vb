' Handles the release of the triangle20_6 tile. A swap button hands the tile over to triangle20_1;
' any other release tries to snap the tile next to an already placed odd-numbered tile whose edge
' colour fits, then checks the tile's two other edges against their neighbours. Three anchor
' positions are tried in a fixed order: about 30 px right of a placed tile, then about 30 px left
' of one, then about 53 px below one. Each later attempt runs only while the earlier trg flags are
' still 0, so the first match wins. For every edge tested, couleur1 or chiffre is set before
' couleur_triangle or chiffrage runs, and couleur or chiffred/chiffreg/chiffreb is read back
' afterwards. A successful placement opens a new calculseul window with one to three operand
' pairs, starts Timer2 and bumps the placement counter; an unmatched drop sends the tile back to
' triangle20_1's position.
Imports System.Drawing.Bitmap
Imports System.CodeDom
Imports System.Math
Imports System.Drawing.Image

Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A button value of 2 triggers the swap, a value of 1 only clears _mouseDown, and any other
    ''' value skips both and goes straight to the placement logic with _mouseDown unchanged.
    ''' </summary>
    Private Sub triangle20_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle20_6.MouseUpEvent
        ' The swap hides this tile and brings triangle20_1 to the front. The placement code below
        ' does not run for this tile afterwards.
        If e.button = 2 Then
            triangle20_6.Visible = False
            triangle20_1.Visible = True
            triangle20_1.BringToFront()
            ' Leaving here also skips the flag reset below, so trg1 through trh3 keep whatever
            ' values the previous release left in them.
            Exit Sub
        End If
        If e.button = 1 Then
            ' _mouseDown is cleared only for button value 1. Placement below still runs for every
            ' value except 2, whether or not this branch was taken.
            _mouseDown = False

        End If

        ' Every flag is zeroed on each release so results from an earlier drop cannot leak into
        ' this one. trg1, trg2 and trg3 record which anchor attempt snapped the tile. The matching
        ' trd and trh flags record whether the second and third edges matched in that attempt,
        ' which decides how many operand pairs the window shows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the tile's own edge numbers. Each is paired with a neighbour number read
        ' through the opposite suffix: chiffre1g (1) with a d value, chiffre1d (7) with a g value,
        ' and chiffre1h (7) with a b value. All three anchor attempts keep to this pairing.
        chiffre1g = 1
        chiffre1d = 7
        chiffre1h = 7


        ' First anchor attempt. It walks 183 names, triangle1_1 to triangle61_5, using only the
        ' odd suffixes 1, 3 and 5. For each name it scans all of Panel1.Controls, so only controls
        ' in Panel1 whose Name matches exactly are considered.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                ' Mid(triangle, 9, 12) takes everything after the eight-character prefix
                ' "triangle". For example, triangle20_3 yields 20_3, so couleur1 below becomes
                ' coul20_3d. The length 12 just has to cover the longest suffix.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls     'triangle qui disparait

                    If ctrl.Name = triangle Then
                        ' A tile counts as placed only while it is disabled; this handler marks
                        ' its own tile that way when it snaps. The Top guard requires this tile's
                        ' top to be above socle1's top by more than triangle1_1's height, so a
                        ' drop that low never anchors.
                        If (ctrl.Enabled = False And triangle20_6.Top < socle1.Top - triangle1_1.Height) Then

                            ' couleur1 must hold the placed tile's name with the d suffix before
                            ' couleur_triangle() runs, because couleur is tested right after the
                            ' call. The d suffix is read because this tile is being fitted 30 px
                            ' to that tile's right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The tolerance is ±10 px on both axes around the point (ctrl.Top,
                            ' ctrl.Left + 30). Example: a placed tile at Top 100, Left 200 gives
                            ' the target (100, 230). A drop at Top 105, Left 236 has differences
                            ' of 5 and 6 and snaps; a drop at Left 241 has a difference of 11 and
                            ' does not.
                            If (triangle20_6.Top - ctrl.Top <= 10 And triangle20_6.Top - ctrl.Top >= -10 And triangle20_6.Left - (ctrl.Left + 30) <= 10 And triangle20_6.Left - (ctrl.Left + 30) >= -10) Then

                                ' Colour values 2 and 4 accept this edge. Any other value rejects
                                ' the drop outright instead of moving on to the next candidate
                                ' tile.
                                If (couleur = 2 Or couleur = 4) Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' chiffre carries the same coul name into chiffrage(), and
                                    ' chiffred is read immediately afterwards as the anchor's
                                    ' number for this edge.
                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the later
                                    ' neighbour tests use plain equality. They look for tiles
                                    ' exactly 30 px left or right, or exactly 53 px above.
                                    triangle20_6.Top = ctrl.Top
                                    triangle20_6.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed. The loops keep running,
                                    ' so any further odd tile within tolerance of the snapped
                                    ' position is tested as well.
                                    triangle20_6.Enabled = False
                                    trg1 = 1

                                Else
                                    ' On a colour mismatch the tile goes back to triangle20_1's
                                    ' position and the handler ends. The flags keep the values set
                                    ' so far, and the later anchor attempts are never tried.
                                    triangle20_6.Top = triangle20_1.Top
                                    triangle20_6.Left = triangle20_1.Left
                                    Exit Sub

                                End If


                            End If
                        End If
                    End If

                Next

            Next
        Next




        ' Second edge for the right-hand anchor: a placed odd tile exactly 30 px further right on
        ' the same row, read through its g value with colours 1 or 4. If no tile sits there, trd1
        ' stays 0 and the second operand pair is blanked later.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: after snapping to Top 100, Left 230, only a placed tile
                                ' at Top 100, Left 260 matches; a tile even 1 px off is ignored.
                                If triangle20_6.Left + 30 = ctrl2.Left And triangle20_6.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A mismatch here undoes the earlier snap. The position is
                                        ' reset and Enabled restored, because the tile was
                                        ' disabled when it snapped.
                                        triangle20_6.Top = triangle20_1.Top
                                        triangle20_6.Left = triangle20_1.Left
                                        triangle20_6.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If

                    Next
                Next

            Next
        End If


        ' Third edge: a placed odd tile exactly 53 px above with the same Left, read through its b
        ' value with colours 3 or 4. A match sets trh1 and supplies chiffre4b for the third pair.
        If trg1 = 1 Then    'chiffre 4



            For f = 1 To 61
                For g = 1 To 5 Step 2


                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: with this tile at Top 100, Left 230, the tile above
                                ' must be at Top 47, Left 230.
                                If (triangle20_6.Top - 53 = ctrl3.Top And triangle20_6.Left = ctrl3.Left) Then
                                    If (couleur = 3 Or couleur = 4) Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle20_6.Top = triangle20_1.Top
                                        triangle20_6.Left = triangle20_1.Left
                                        triangle20_6.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next

        End If
        ' Overlap check over the even suffixes 2, 4 and 6. If another placed even tile already
        ' sits at exactly this tile's position, the drop is rejected. The check runs whether or
        ' not trg1 was set, and before any window is built, so a rejected drop opens no window and
        ' leaves the counter alone.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test is needed because this tile is itself an even-numbered
                            ' disabled tile after snapping, and would otherwise match its own
                            ' position.
                            If (triangle20_6.Top = ctrl4.Top And triangle20_6.Left = ctrl4.Left And ctrl4.Name <> "triangle20_6") Then
                                triangle20_6.Enabled = True
                                triangle20_6.Top = triangle20_1.Top
                                triangle20_6.Left = triangle20_1.Left
                                triangle20_6.Enabled = True
                                Exit Sub
                            End If


                        End If
                    End If
                Next
            Next
        Next

        ' Each successful right-hand placement creates and shows a new calculseul instance. Timer2
        ' is started and valide is set to "1" at the same moment.
        If trg1 = 1 Then    ' calculseul
            Dim calculseul As New calculseul
            calculseul.Show()

            Timer2.Enabled = True
            valide.Text = "1"
            ' The first pair is the anchor's chiffre2d against this tile's chiffre1g. operation
            ' sets the order and sign: 1 puts the anchor first with +; 2 and 4 put the larger
            ' value first for - and :; 3 picks the order at random for x. Any other value leaves
            ' chiffre1, chiffre2 and signe1 untouched.
            If operation = 1 Then   ' calculseul
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' When the values are equal the Else branch runs, which gives the same text either
                ' way. Example: chiffre2d 3 against chiffre1g 1 shows 3 - 1.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3), and Int gives 1
                ' or 2 with roughly equal odds. A result of 1 keeps the anchor first; 2 swaps the
                ' pair. Randomize reseeds from the system timer before every draw.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If


            ' The second pair appears only when the right-hand neighbour matched. It sets
            ' chiffre3g against this tile's chiffre1d, using the same ordering rule per operation
            ' as the first pair.
            If trd1 = 1 Then    ' chiffres 3 et 4 
                If operation = 1 Then   'calculseul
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
                    mul = Int(2 * Rnd() + 1)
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

            ' The third pair appears only when the tile above matched. It sets chiffre4b against
            ' chiffre1h, again with the same ordering rules.
            If trh1 = 1 Then    ' chiffres 5 et 6 
                If operation = 1 Then   'calculseul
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
                    mul = Int(2 * Rnd() + 1)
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

            ' Unmatched pairs show "/" in both operands and in their answer box, and the box is
            ' disabled, so only matched edges ask for a result.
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

            ' The total box is disabled only when both extra pairs are missing, that is, when the
            ' window poses a single operation.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False

            End If
            ' When chiffremultiple is 1, each shown operand label gets nombrechiffre followed by "
            ' x"; for example, a nombrechiffre of 3 gives "3 x". The m labels of blanked pairs are
            ' left as created.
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
        ' Second anchor attempt, reached only when nothing snapped to the right of a placed tile.
        ' Here the tile is tried about 30 px to the left of a placed odd tile, read through that
        ' tile's g value with colours 1 or 4.
        If trg1 = 0 Then


            For a = 1 To 61         'tripexercise
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If (ctrl.Enabled = False And triangle20_6.Top < socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is (ctrl.Top, ctrl.Left - 30) with the same ±10 px
                                ' tolerance. A placed tile at Left 200 gives a target of Left 170,
                                ' so drops from Left 160 to 180 on the right row qualify.
                                If (triangle20_6.Top - ctrl.Top <= 10 And triangle20_6.Top - ctrl.Top >= -10 And triangle20_6.Left - (ctrl.Left - 30) <= 10 And triangle20_6.Left - (ctrl.Left - 30) >= -10) Then

                                    If (couleur = 1 Or couleur = 4) Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        ' The anchor's number goes to chiffre2g in this attempt.
                                        ' gauche is set to 1 here and nowhere else in this
                                        ' handler.
                                        chiffre2g = chiffreg

                                        triangle20_6.Top = ctrl.Top
                                        triangle20_6.Left = ctrl.Left - 30
                                        triangle20_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        ' A rejected drop returns to triangle20_1's position and
                                        ' ends the handler, so the below-anchor attempt is never
                                        ' tried.
                                        triangle20_6.Top = triangle20_1.Top
                                        triangle20_6.Left = triangle20_1.Left
                                        Exit Sub

                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' Second edge for the left-hand anchor: a placed odd tile exactly 30 px further left,
            ' read through its d value with colours 2 or 4 into chiffre3d, which sets trd2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Example: a tile snapped to Top 100, Left 170 needs a placed
                                    ' tile at Top 100, Left 140.
                                    If triangle20_6.Left - 30 = ctrl2.Left And triangle20_6.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle20_6.Top = triangle20_1.Top
                                            triangle20_6.Left = triangle20_1.Left
                                            triangle20_6.Enabled = True
                                            Exit Sub

                                        End If
                                    End If


                                End If
                            End If

                        Next
                    Next

                Next
            End If
            ' Third edge: the same exact 53 px-above test as in the first attempt, again writing
            ' chiffre4b, with trh2 recording the match.
            If trg2 = 1 Then    'chiffre 4

                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If (triangle20_6.Top - 53 = ctrl3.Top And triangle20_6.Left = ctrl3.Left) Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle20_6.Top = triangle20_1.Top
                                            triangle20_6.Left = triangle20_1.Left
                                            triangle20_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' The same overlap rejection as after the first attempt, now applied to the left-hand
            ' snapped position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If (triangle20_6.Top = ctrl4.Top And triangle20_6.Left = ctrl4.Left And ctrl4.Name <> "triangle20_6") Then
                                    triangle20_6.Enabled = True
                                    triangle20_6.Top = triangle20_1.Top
                                    triangle20_6.Left = triangle20_1.Left
                                    triangle20_6.Enabled = True
                                    Exit Sub
                                End If


                            End If
                        End If
                    Next
                Next
            Next

            ' Window filling mirrors the first attempt, with the pairs chiffre2g and chiffre1d,
            ' then chiffre3d and chiffre1g, then chiffre4b and chiffre1h.
            If trg2 = 1 Then    ' calculseul
                Dim calculseul As New calculseul
                calculseul.Show()

                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example with operation 2: chiffre2g 2 against chiffre1d 7 fails the test, so
                    ' the window shows 7 - 2.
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
                    mul = Int(2 * Rnd() + 1)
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


                ' The second pair depends on trd2 and uses the left-hand neighbour's chiffre3d
                ' against this tile's chiffre1g.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' The third pair depends on trh2 and uses the tile above, chiffre4b against
                ' chiffre1h.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Pairs whose edge did not match are shown as "/" with their answer box disabled,
                ' exactly as in the first attempt.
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
                ' The same nombrechiffre labelling as before, applied only to the pairs this
                ' attempt filled.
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

        ' Third anchor attempt, reached only when neither side anchor snapped. Here the tile is
        ' tried about 53 px below a placed odd tile, read through that tile's b value with colours
        ' 3 or 4.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61         'tripexercise 3
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If (ctrl.Enabled = False And triangle20_6.Top < socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The tolerance is ±10 px around (ctrl.Top + 53, ctrl.Left).
                                ' Example: a placed tile at Top 47, Left 170 gives a target Top of
                                ' 100. A drop at Top 92 gives 92 - 47 - 53 = -8 and qualifies; a
                                ' drop at Top 89 gives -11 and does not.
                                If (triangle20_6.Top - ctrl.Top - 53 <= 10 And triangle20_6.Top - ctrl.Top - 53 >= -10 And triangle20_6.Left - ctrl.Left <= 10 And triangle20_6.Left - ctrl.Left >= -10) Then

                                    If (couleur = 3 Or couleur = 4) Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()

                                        chiffre2b = chiffreb
                                        ' Adding the 53 px back puts the tile exactly below the
                                        ' anchor, so the side-neighbour tests that follow can
                                        ' compare with equality.
                                        triangle20_6.Top = ctrl.Top + 53
                                        triangle20_6.Left = ctrl.Left
                                        triangle20_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle20_6.Top = triangle20_1.Top
                                        triangle20_6.Left = triangle20_1.Left
                                        Exit Sub

                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' Left neighbour: a placed odd tile exactly 30 px to the left, read through its d
            ' value with colours 2 or 4 into chiffre3d, which sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle20_6.Left - 30 = ctrl2.Left And triangle20_6.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle20_6.Top = triangle20_1.Top
                                            triangle20_6.Left = triangle20_1.Left
                                            triangle20_6.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If

                        Next
                    Next

                Next
            End If
            ' Right neighbour: a placed odd tile exactly 30 px to the right, read through its g
            ' value with colours 1 or 4 into chiffre4g. In this attempt the third pair comes from
            ' a side edge, not from a tile above.
            If trg3 = 1 Then    'chiffre 4

                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If (triangle20_6.Left + 30 = ctrl3.Left And triangle20_6.Top = ctrl3.Top) Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle20_6.Top = triangle20_1.Top
                                            triangle20_6.Left = triangle20_1.Left
                                            triangle20_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' Overlap rejection for the position below the anchor, the same as in the two earlier
            ' attempts.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If (triangle20_6.Top = ctrl4.Top And triangle20_6.Left = ctrl4.Left And ctrl4.Name <> "triangle20_6") Then
                                    triangle20_6.Enabled = True
                                    triangle20_6.Top = triangle20_1.Top
                                    triangle20_6.Left = triangle20_1.Left
                                    triangle20_6.Enabled = True
                                    Exit Sub
                                End If


                            End If
                        End If
                    Next
                Next
            Next

            ' Pairs for the below-anchor attempt: chiffre2b with chiffre1h, then chiffre3d with
            ' chiffre1g, then chiffre4g with chiffre1d.
            If trg3 = 1 Then    ' calculseul
                Dim calculseul As New calculseul
                calculseul.Show()

                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2b
                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example with operation 2: chiffre2b 9 against chiffre1h 7 passes the test,
                    ' so the window shows 9 - 7.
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

                    mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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

                ' The third pair here comes from the right-hand neighbour, chiffre4g against this
                ' tile's chiffre1d, and depends on trh3.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Unmatched pairs are blanked with "/" and disabled answer boxes, and the total is
                ' disabled when both are missing.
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
                ' The same nombrechiffre labelling, limited to the pairs filled in this attempt.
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
        ' No attempt snapped, either because no placed tile was within tolerance or because the
        ' drop failed the height guard, so the tile returns to triangle20_1's position. Enabled is
        ' left unchanged, since nothing disabled the tile during this call.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle20_6.Top = triangle20_1.Top
            triangle20_6.Left = triangle20_1.Left
        End If
        ' The counter advances once per successful placement, after the window is filled. Drops
        ' rejected by a colour mismatch or an overlap leave through Exit Sub earlier and never
        ' reach here.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
