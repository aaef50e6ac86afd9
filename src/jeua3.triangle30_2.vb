' Decides where the tile triangle30_2 lands when the mouse is released over Panel1, and opens a
' calculseul form with the sums to do when it lands beside a placed tile. The handler tries three
' anchorings in turn: 30 pixels right of a disabled odd-suffixed triangle, 30 pixels left of one,
' or 53 pixels below one. It runs a later anchoring only when the earlier ones found nothing. Each
' anchoring passes keys to couleur_triangle and chiffrage through shared fields (couleur1/couleur
' and chiffre/chiffred/chiffreg/chiffreb) and records matches in the trg/trd/trh flags. A colour
' mismatch, or landing exactly on a disabled even-suffixed triangle, sends the tile back to
' triangle30_1's position and ends the handler. A successful placement disables the tile, fills
' one to three operand pairs on a new form according to operation, and increments
' compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The handler reads only e.button: 2 for the right button, 1 for the left. Any other button
    ''' value skips both branches and goes straight to the placement checks.
    ''' </summary>
    Private Sub triangle30_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle30_2.MouseUpEvent
        ' A right-click swaps this tile for triangle30_3, and the handler leaves here, so the
        ' placement checks below do not run for triangle30_2.
        If e.button = 2 Then
            triangle30_2.Visible = False
            triangle30_3.Visible = True
            triangle30_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A release with any other button, apart from the
        ' right one handled above, reaches the placement logic with the flag unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The digit suffix picks the anchoring: 1 is the tile right of its anchor, 2 left of it, 3
        ' below it. trg marks the anchor match, trd the second neighbour and trh the third. All
        ' nine must start at 0, because every later block branches on them, and the final return
        ' and counter update test trg1, trg2 and trg3 together.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the tile's own values, one per side. The forms below pair chiffre1g with a
        ' neighbour's d value, chiffre1d with a g value and chiffre1h with a b value. For example,
        ' an anchor whose d value is 3 gives the pair 3 and 4.
        chiffre1g = 4
        chiffre1d = 1
        chiffre1h = 9
        ' Builds the names triangle1_1 through triangle61_5 with odd suffixes only (b = 1, 3, 5),
        ' 183 names in all. Each name is compared with every control of Panel1; names with no
        ' control simply match nothing. triangle30_2 has an even suffix, so it can never be its
        ' own anchor here.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b ' on localise le triangle qui est a gauche du triangle a remettre en place
                For Each ctrl In Panel1.Controls ' ici on va simplement effacer un triangle
                    If ctrl.Name = triangle Then
                        ' Only a disabled triangle can be an anchor. The drop only counts while
                        ' the tile's top is higher than socle1's top minus one tile height; a
                        ' release lower than that matches nothing and falls through to the return
                        ' to triangle30_1 at the end.
                        If ctrl.Enabled = False And triangle30_2.Top < socle1.Top - triangle1_1.Height Then ' on verifie qu il est la bonne place
                            ' Mid from position 9 skips the eight letters of "triangle". For
                            ' triangle12_3 the key becomes coul12_3d, and the length 12 simply
                            ' takes the rest of the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The key goes in through couleur1, and the test below reads couleur
                            ' after the call, so couleur1 must be set before each call.
                            couleur_triangle() ' on verifie si c'est bien a droite,(si la couleur est de la forme coul....d = enlever a droite)
                            ' This allows 10 pixels either way around the spot 30 pixels right of
                            ' the anchor. With the anchor at Left 100, Top 200, a drop at Left
                            ' 125, Top 205 gives 125 - 130 = -5 and 205 - 200 = 5, so it matches
                            ' and snaps to Left 130, Top 200.
                            If triangle30_2.Top - ctrl.Top <= 10 And triangle30_2.Top - ctrl.Top >= -10 And triangle30_2.Left - (ctrl.Left + 30) <= 10 And triangle30_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' A colour of 1 or 4 accepts the tile on this side; any other
                                ' value rejects the drop at once.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffrage takes its key through chiffre, and the d value is
                                    ' read from chiffred straight after the call, before another
                                    ' chiffrage call can overwrite it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage() ' on chiffre le triangle
                                    chiffre2d = chiffred

                                    ' The snap uses exact anchor coordinates. The neighbour and
                                    ' overlap scans below compare with strict equality and depend
                                    ' on it.
                                    triangle30_2.Top = ctrl.Top
                                    triangle30_2.Left = ctrl.Left + 30


                                    ' Disabling marks the tile as placed. Every scan in this
                                    ' handler accepts only disabled triangles, and the flag makes
                                    ' the later anchorings skip their search.
                                    triangle30_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejected drop puts the tile back on triangle30_1's spot
                                    ' and ends the handler. No form opens and the counter is
                                    ' unchanged. The tile was not disabled yet, so Enabled is left
                                    ' alone.
                                    triangle30_2.Top = triangle30_1.Top
                                    triangle30_2.Left = triangle30_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' After a snap, this looks for a placed odd triangle exactly 30 pixels to the right at the
        ' same top. No tolerance is needed because the tile now sits on exact coordinates. That
        ' neighbour is keyed by its g side.
        If trg1 = 1 Then ' ici on va effacer le triangle a droite si il existe
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The neighbour must share the tile's top exactly and sit at the
                                ' tile's Left + 30, the same step the anchor used on the other
                                ' side.
                                If (triangle30_2.Left + 30) = ctrl2.Left And triangle30_2.Top = ctrl2.Top Then
                                    ' The g side accepts colour 3 or 4; anything else bounces the
                                    ' tile even though the anchor matched.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's g value is kept in chiffre3g for the
                                        ' form's second row, paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The snap above has already disabled the tile, so this
                                        ' path also re-enables it along with moving it back, which
                                        ' leaves it draggable again.
                                        triangle30_2.Top = triangle30_1.Top
                                        triangle30_2.Left = triangle30_1.Left
                                        triangle30_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This checks for a placed odd triangle exactly 53 pixels above the tile at the same left.
        ' Its b side accepts colour 2 or 4, and its value goes to chiffre4b for the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g ' la je localise le triangle en bas a gauche
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle30_2.Top - 53 = ctrl3.Top And triangle30_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' As with the right-hand neighbour, a wrong colour undoes
                                        ' the snap fully: the tile is moved back, re-enabled, and
                                        ' the handler stops.
                                        triangle30_2.Top = triangle30_1.Top
                                        triangle30_2.Left = triangle30_1.Left
                                        triangle30_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next
            Next
        End If
        ' This scans the even-suffixed names (i = 2, 4, 6) for a disabled triangle at exactly the
        ' tile's position. triangle30_2 itself has an even suffix and is disabled after a snap, so
        ' the name test keeps it from matching itself and bouncing every accepted drop.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i ' la ici on ramene le triangle sur la grille
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle30_2.Top = ctrl4.Top And triangle30_2.Left = ctrl4.Left And ctrl4.Name <> "triangle30_2" Then
                                ' The tile is enabled, moved back and the handler ends before any
                                ' flag is read. trg1 stays 1 from the snap, but nothing uses it
                                ' after this exit.
                                triangle30_2.Enabled = True
                                triangle30_2.Top = triangle30_1.Top
                                triangle30_2.Left = triangle30_1.Left
                                triangle30_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The form is built only when the right-of-anchor snap succeeded. This happens after every
        ' neighbour and overlap check has passed, because any of them can still exit.
        If trg1 = 1 Then ' ici on va calculer le triangle qui est a gauche et droite si elle existe

            ' Each accepted drop creates and shows a new calculseul form, and its fields are
            ' written after Show. The first row always holds the anchor's d value and chiffre1g.
            Dim calc1 As New calculseul
            calc1.Show()
            ' For addition, the anchor's value always goes first and the tile's value second.
            If operation = 1 Then
                calc1.chiffre1.Text = chiffre2d
                calc1.chiffre2.Text = chiffre1g
                calc1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the larger value goes first. With chiffre2d = 3 and chiffre1g =
                ' 4, the else branch shows 4 - 3.
                If chiffre2d > chiffre1g Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d
                End If
                calc1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd gives a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. This picks the
                ' operand order of the product at random; Randomize reseeds from the timer first.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d
                End If
                calc1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division follows the subtraction rule: the larger value goes first. With 8 and
                ' 2, the form shows 8 : 2 in either order of input.
                If chiffre2d > chiffre1g Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d
                End If
                calc1.signe1.Text = ":"
            End If


            ' The second row is filled only when the right-hand neighbour matched. It pairs
            ' chiffre3g with the tile's chiffre1d, using the same four operation rules as the
            ' first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc1.chiffre3.Text = chiffre3g
                    calc1.chiffre4.Text = chiffre1d
                    calc1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g
                    End If
                    calc1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g
                    End If
                    calc1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d

                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g
                    End If
                    calc1.signe2.Text = ":"
                End If
            End If
            ' The third row is filled only when the vertical neighbour matched. It pairs chiffre4b
            ' with chiffre1h, again with larger-first ordering for "-" and ":".
            If trh1 = 1 Then
                If operation = 1 Then
                    calc1.chiffre5.Text = chiffre4b
                    calc1.chiffre6.Text = chiffre1h
                    calc1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calc1.chiffre5.Text = chiffre4b
                        calc1.chiffre6.Text = chiffre1h
                    Else
                        calc1.chiffre5.Text = chiffre1h
                        calc1.chiffre6.Text = chiffre4b
                    End If
                    calc1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc1.chiffre5.Text = chiffre4b
                        calc1.chiffre6.Text = chiffre1h
                    Else
                        calc1.chiffre5.Text = chiffre1h
                        calc1.chiffre6.Text = chiffre4b
                    End If
                    calc1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calc1.chiffre5.Text = chiffre4b
                        calc1.chiffre6.Text = chiffre1h
                    Else
                        calc1.chiffre5.Text = chiffre1h
                        calc1.chiffre6.Text = chiffre4b
                    End If
                    calc1.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour shows "/" in its operands and result, and the result box is
            ' disabled so it cannot be filled.
            If trd1 = 0 Then
                calc1.chiffre3.Text = "/"
                calc1.chiffre4.Text = "/"
                calc1.resultat2.Text = "/"
                calc1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc1.chiffre5.Text = "/"
                calc1.chiffre6.Text = "/"
                calc1.resultat3.Text = "/"
                calc1.resultat3.Enabled = False
            End If
            ' With only the anchor pair present there is nothing to add up, so the total is
            ' blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calc1.total.Text = "/"
                calc1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the text nombrechiffre followed by " x" goes on the first
            ' pair's fields, and on the second and third pairs' fields only for rows that exist.
            If chiffremultiple = 1 Then
                calc1.m1.Text = nombrechiffre & " x"
                calc1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc1.m3.Text = nombrechiffre & " x"
                    calc1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc1.m5.Text = nombrechiffre & " x"
                    calc1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        ' dans le cas ou il y a pas de triangle a gauche et droite il faut faire le calcul seulement avec celui de gauche

        If trg1 = 0 Then
            ' The second anchoring runs only if the right-of-anchor search snapped nothing. Here
            ' the tile goes 30 pixels left of an odd anchor, and the anchor is read through its g
            ' key.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b ' on localise le triangle qui est a gauche du triangle a remettre en place
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' This uses the same anchor rules as the first pass: the anchor must
                            ' be disabled and the drop must be above socle1's top minus one tile
                            ' height.
                            If ctrl.Enabled = False And triangle30_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle() ' on verifie si c'est bien a droite,(si la couleur est de la forme coul....d = enlever a droite)
                                ' The tolerance is again 10 pixels, now around Left - 30. With the
                                ' anchor at Left 100, Top 200, a drop at Left 78, Top 196 gives 78
                                ' - 70 = 8 and -4, so the tile snaps to Left 70, Top 200.
                                If triangle30_2.Top - ctrl.Top <= 10 And triangle30_2.Top - ctrl.Top >= -10 And triangle30_2.Left - (ctrl.Left - 30) <= 10 And triangle30_2.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The anchor's g side accepts colour 3 or 4, and its value,
                                    ' read into chiffre2g, is later paired with the tile's
                                    ' chiffre1d.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage() ' on chiffre le triangle
                                        chiffre2g = chiffreg

                                        triangle30_2.Top = ctrl.Top
                                        triangle30_2.Left = ctrl.Left - 30


                                        triangle30_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this branch, and this handler
                                        ' never sets it back to 0.
                                        gauche = 1
                                    Else
                                        ' The tile is not yet disabled on this path, so only its
                                        ' position is restored.
                                        triangle30_2.Top = triangle30_1.Top
                                        triangle30_2.Left = triangle30_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This looks for a second neighbour exactly 30 pixels left of the tile at the same
            ' top. It is read through its d key (colour 1 or 4), and its value goes to chiffre3d.
            If trg2 = 1 Then ' ici on va effacer le triangle a droite si il existe
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle30_2.Left - 30) = ctrl2.Left And triangle30_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' As in the first pass, a bad neighbour colour moves
                                            ' the tile back, re-enables it after the snap, and
                                            ' ends the handler.
                                            triangle30_2.Top = triangle30_1.Top
                                            triangle30_2.Left = triangle30_1.Left
                                            triangle30_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The vertical check matches the first pass: the triangle must be exactly 53 above at
            ' the same left, with b colour 2 or 4. chiffre4b is shared with the first pass, which
            ' is fine because only one anchoring can reach its form.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g ' la je localise le triangle en bas a gauche
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle30_2.Top - 53 = ctrl3.Top And triangle30_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle30_2.Top = triangle30_1.Top
                                            triangle30_2.Left = triangle30_1.Left
                                            triangle30_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If

            ' This repeats the overlap test on even-suffixed triangles with the tile's new
            ' position. It must run after the snap, because it compares exact coordinates.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i ' la ici on ramene le triangle sur la grille
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle30_2.Top = ctrl4.Top And triangle30_2.Left = ctrl4.Left And ctrl4.Name <> "triangle30_2" Then
                                    triangle30_2.Enabled = True
                                    triangle30_2.Top = triangle30_1.Top
                                    triangle30_2.Left = triangle30_1.Left
                                    triangle30_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form for the left-of-anchor case pairs the anchor's g value chiffre2g with the
            ' tile's chiffre1d.
            If trg2 = 1 Then
                Dim calc2 As New calculseul
                calc2.Show()
                If operation = 1 Then
                    calc2.chiffre1.Text = chiffre2g
                    calc2.chiffre2.Text = chiffre1d
                    calc2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' This is the same larger-first rule. With chiffre2g = 6 and chiffre1d = 1,
                    ' the form shows 6 - 1.
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If

                    calc2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = ":"
                End If
                ' The second row pairs the left-hand neighbour's d value chiffre3d with the tile's
                ' chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre3.Text = chiffre3d
                        calc2.chiffre4.Text = chiffre1g
                        calc2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = ":"
                    End If
                End If
                ' The third row is the same vertical pair as in the first case: chiffre4b against
                ' chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre5.Text = chiffre4b
                        calc2.chiffre6.Text = chiffre1h
                        calc2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked and disabled exactly as for the first form, so the form
                ' never waits on a row with no neighbour.
                If trd2 = 0 Then
                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc2.total.Text = "/"
                    calc2.total.Enabled = False
                End If

                ' The text goes on the fields only for rows that have a neighbour, as before.
                If chiffremultiple = 1 Then
                    calc2.m1.Text = nombrechiffre & " x"
                    calc2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc2.m3.Text = nombrechiffre & " x"
                        calc2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x"
                        calc2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' The third anchoring runs only when neither horizontal search snapped. The tile goes 53
        ' pixels below an odd anchor, which is read through its b key.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b ' on localise le triangle qui est a gauche du triangle a remettre en place
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Only disabled anchors count, and the drop must again be above
                            ' socle1's top minus one tile height.
                            If ctrl.Enabled = False And triangle30_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle() ' on verifie si c'est bien en bas,(si la couleur est de la forme coul....b = enlever en bas)
                                ' Here the tolerance is 10 pixels around Top + 53 and the same
                                ' left. With the anchor at Left 100, Top 200, a drop at Left 104,
                                ' Top 250 gives 250 - 200 - 53 = -3 and 4, so it matches.
                                If triangle30_2.Top - ctrl.Top - 53 <= 10 And triangle30_2.Top - ctrl.Top - 53 >= -10 And (triangle30_2.Left - ctrl.Left <= 10) And (triangle30_2.Left - ctrl.Left >= -10) Then

                                    ' The anchor's b side accepts colour 2 or 4, and its value
                                    ' chiffre2b is paired with the tile's chiffre1h on the first
                                    ' row.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage() ' on chiffre le triangle
                                        chiffre2b = chiffreb

                                        ' The tile snaps exactly 53 pixels below the anchor at the
                                        ' anchor's left, the same vertical step the other
                                        ' anchorings check with equality.
                                        triangle30_2.Top = ctrl.Top + 53
                                        triangle30_2.Left = ctrl.Left


                                        triangle30_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' This rejection happens before the snap takes effect, so
                                        ' the tile is only moved back.
                                        triangle30_2.Top = triangle30_1.Top
                                        triangle30_2.Left = triangle30_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next
            Next
            ' This looks for a neighbour exactly 30 pixels left at the new top, through its d key
            ' (colour 1 or 4). Its value goes to chiffre3d for the second row.
            If trg3 = 1 Then ' ici on va effacer le triangle a droite si il existe
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle30_2.Left - 30) = ctrl2.Left And triangle30_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle30_2.Top = triangle30_1.Top
                                            triangle30_2.Left = triangle30_1.Left
                                            triangle30_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' In this case the third-row flag trh3 marks a neighbour exactly 30 pixels to the
            ' right, read through its g key (colour 3 or 4), not a vertical one. Its value goes to
            ' chiffre4g.
            If trg3 = 1 Then ' ici on va effacer le triangle a gauche si il existe
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g ' la je localise le triangle en bas a gauche
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle30_2.Left + 30) = ctrl3.Left And triangle30_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            ' A wrong g colour undoes the snap: the tile moves
                                            ' back, is re-enabled, and the handler ends.
                                            triangle30_2.Top = triangle30_1.Top
                                            triangle30_2.Left = triangle30_1.Left
                                            triangle30_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If
            ' This is the last overlap test on even-suffixed triangles. It rejects a snap that
            ' landed exactly on another placed even triangle.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i ' la ici on ramene le triangle sur la grille
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle30_2.Top = ctrl4.Top And triangle30_2.Left = ctrl4.Left And ctrl4.Name <> "triangle30_2" Then
                                    triangle30_2.Enabled = True
                                    triangle30_2.Top = triangle30_1.Top
                                    triangle30_2.Left = triangle30_1.Left
                                    triangle30_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form for the below-anchor case pairs the anchor's b value chiffre2b with the
            ' tile's chiffre1h on the first row.
            If trg3 = 1 Then
                Dim calc3 As New calculseul
                calc3.Show()
                If operation = 1 Then
                    calc3.chiffre1.Text = chiffre2b
                    calc3.chiffre2.Text = chiffre1h
                    calc3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If

                    calc3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If
                    calc3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If
                    calc3.signe1.Text = ":"
                End If
                ' The second row pairs the left-hand neighbour's chiffre3d with the tile's
                ' chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre3.Text = chiffre3d
                        calc3.chiffre4.Text = chiffre1g
                        calc3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = ":"
                    End If
                End If
                ' The third row pairs the right-hand neighbour's chiffre4g with the tile's
                ' chiffre1d, using the same ordering rules.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre5.Text = chiffre4g
                        calc3.chiffre6.Text = chiffre1d
                        calc3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = ":"
                    End If
                End If

                ' Rows without a neighbour are shown as "/" and disabled; with neither extra
                ' neighbour, the total is disabled too.
                If trd3 = 0 Then
                    calc3.chiffre3.Text = "/"
                    calc3.chiffre4.Text = "/"
                    calc3.resultat2.Text = "/"
                    calc3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc3.chiffre5.Text = "/"
                    calc3.chiffre6.Text = "/"
                    calc3.resultat3.Text = "/"
                    calc3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc3.total.Text = "/"
                    calc3.total.Enabled = False
                End If

                ' The text goes on the first pair's fields always, and on the other pairs' fields
                ' only where trd3 or trh3 is 1.
                If chiffremultiple = 1 Then
                    calc3.m1.Text = nombrechiffre & " x"
                    calc3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc3.m3.Text = nombrechiffre & " x"
                        calc3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc3.m5.Text = nombrechiffre & " x"
                        calc3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        'remise en place au spot de origine du triangle
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No anchoring matched, for example a release below the socle limit or away from every
            ' placed triangle, so the tile returns to triangle30_1's position and stays enabled.
            triangle30_2.Top = triangle30_1.Top
            triangle30_2.Left = triangle30_1.Left
        End If
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' This is reached only when a placement passed every check, because each rejection
            ' exits earlier. compteurtriangle rises by one per accepted drop and is shown in
            ' compteur.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
