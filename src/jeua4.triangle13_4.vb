' Handles the release of the triangle13_4 piece. It tries to snap the piece beside an already
' placed piece in Panel1, checks its other neighbours, and on success opens a calculseul form
' filled with the values it paired. Placement is tried in a fixed order: first 30 pixels to the
' right of a piece, then 30 pixels to its left, then 53 pixels below it, and each later attempt
' runs only if the earlier ones set no flag. Every step shares fields that are not local to the
' handler: the trg/trd/trh flags and the chiffre values. The couleur1/couleur pair carries input
' to couleur_triangle and its result back, and chiffre does the same for chiffrage. A failed check
' puts the piece back at triangle13_1's position and leaves at once.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle13_4. Apart from the right-button swap, it
    ''' recomputes everything from the piece's current Top and Left. The result therefore depends
    ''' only on where the piece was dropped and on which controls in Panel1 are disabled at that
    ''' moment. Any early Exit Sub skips both the calculseul form and the counter update at the end.
    ''' </summary>
    Private Sub triangle13_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle13_4.MouseUpEvent


        ' The right button swaps the shown piece for triangle13_5, and the snap checks below do not
        ' run against triangle13_4.
        If e.button = 2 Then
            ' Hiding this piece and showing triangle13_5 lets the right button switch between the
            ' two; triangle13_5's position is not changed here.
            triangle13_4.Visible = False
            triangle13_5.Visible = True
            ' BringToFront draws triangle13_5 above any controls that overlap it.
            triangle13_5.BringToFront()
            ' Leaving here means _mouseDown keeps its value on a right-button release.
            Exit Sub
        End If

        ' Button 1 is the left button, and only it clears _mouseDown; releasing another button,
        ' such as the middle one, leaves the flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Each placement attempt has its own flag group. trg records whether the main snap
        ' succeeded, trd whether a second neighbour matched, and trh whether a third matched.
        ' These are not local to this handler, so they must be cleared here or flags from the
        ' previous drop would steer the branches below.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These fixed values are triangle13_4's own operands. They are paired with the piece found
        ' to its left, to its right and 53 pixels above it respectively, and are reassigned on
        ' every drop.
        chiffre1g = 9
        chiffre1d = 4
        chiffre1h = 7
        ' Scans every name from triangle1_1 to triangle61_5 with an odd suffix (1, 3, 5) and looks
        ' each one up by name in Panel1.Controls; a name with no matching control is skipped. Each
        ' name walks the whole control list, so this makes 183 full passes over the panel.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces, the same state this
                        ' handler gives triangle13_4 when it snaps. The drop must also be above
                        ' socle1 by at least triangle1_1's height. All three attempts use this
                        ' same test, so a lower drop cannot snap at all.
                        If ctrl.Enabled = False And triangle13_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the eight letters of "triangle", so
                            ' triangle12_3 gives couleur1 "coul12_3d". couleur_triangle runs on
                            ' couleur1, and its result is read from couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Accepts a drop within 10 pixels either way of the spot 30 pixels
                            ' right of the placed piece. Example: a piece at Left 100, Top 200 and
                            ' a drop at Left 135, Top 195 give 135 - 130 = 5 and 195 - 200 = -5.
                            ' Both are in range, so the piece snaps to Left 130, Top 200.
                            If triangle13_4.Top - ctrl.Top <= 10 And triangle13_4.Top - ctrl.Top >= -10 And triangle13_4.Left - (ctrl.Left + 30) <= 10 And triangle13_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' On the "d" side only couleur 3 or 4 is accepted; any other value
                                ' on a piece within reach rejects the whole drop.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre is given the same suffix string and chiffrage runs
                                    ' on it. The value read back from chiffred is kept in
                                    ' chiffre2d, to be paired with chiffre1g in the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle13_4.Top = ctrl.Top
                                    triangle13_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the state the scans
                                    ' here require of other pieces; the rejections further down
                                    ' set it back to True.
                                    triangle13_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A piece within reach but with the wrong couleur sends
                                    ' triangle13_4 back to triangle13_1's position and ends the
                                    ' handler, so no form opens and the counter is unchanged.
                                    triangle13_4.Top = triangle13_1.Top
                                    triangle13_4.Left = triangle13_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next


        ' Looks for a placed piece exactly 30 pixels to the right at the same Top. Unlike the
        ' snap, this needs an exact match with no tolerance, relying on the snap having set exact
        ' coordinates.
        If trg1 = 1 Then ' cas ou il y a un nombre dans la case de gauche
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Reads the neighbour's "g" value, which is paired against
                                ' triangle13_4's own chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle13_4.Left + 30 = ctrl2.Left And triangle13_4.Top = ctrl2.Top Then
                                    ' On the "g" side only couleur 1 or 4 is accepted. A match
                                    ' fills chiffre3g and sets trd1, which later fills the form's
                                    ' second pair.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This rejection also re-enables triangle13_4, undoing the
                                        ' disable from the snap so the piece can be dragged again.
                                        triangle13_4.Top = triangle13_1.Top
                                        triangle13_4.Left = triangle13_1.Left
                                        triangle13_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The test below matches a placed piece whose Top is exactly 53 less, so higher on screen,
        ' at the same Left. For triangle13_4 at Top 200, it matches a piece at Top 147.
        If trg1 = 1 Then ' cas ou il y a un nombre dans la case du bas
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' Reads that piece's "b" value, accepting only couleur 2 or 4. A
                                ' match fills chiffre4b for pairing with chiffre1h.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle13_4.Top - 53 = ctrl3.Top And triangle13_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle13_4.Top = triangle13_1.Top
                                        triangle13_4.Left = triangle13_1.Left
                                        triangle13_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Checks the even-suffixed pieces (2, 4, 6). If a disabled one already sits at exactly
        ' triangle13_4's current Top and Left, the spot is taken: the piece goes home and the
        ' handler ends. The name test keeps triangle13_4 from matching itself. This runs even when
        ' nothing snapped, and after the neighbour checks, whose fields are then never shown.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle13_4.Top = ctrl4.Top And triangle13_4.Left = ctrl4.Left And ctrl4.Name <> "triangle13_4" Then
                                ' Enabled is set to True both before and after the move, so the
                                ' piece is movable again whatever the earlier steps did.
                                triangle13_4.Enabled = True
                                triangle13_4.Top = triangle13_1.Top
                                triangle13_4.Left = triangle13_1.Left
                                triangle13_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' debut calcul seulement


        If trg1 = 1 Then
            ' Show is not modal, so the handler keeps running and fills the new form's fields
            ' right after it appears. Each successful drop opens a separate calculseul form.
            Dim cs As New calculseul
            cs.Show()
            ' The first pair is the snapped-to piece's chiffre2d with triangle13_4's chiffre1g. If
            ' operation is outside 1 to 4, no field or sign is written for any pair.
            If operation = 1 Then
                cs.chiffre1.Text = chiffre2d
                cs.chiffre2.Text = chiffre1g
                cs.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the larger value goes first, so chiffre1 is never below chiffre2; when
                ' the two are equal, the Else branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    cs.chiffre1.Text = chiffre2d
                    cs.chiffre2.Text = chiffre1g
                Else
                    cs.chiffre1.Text = chiffre1g
                    cs.chiffre2.Text = chiffre2d
                End If

                cs.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) gives 1 or 2. Rnd 0.3 gives 1.6, so mul is 1 and the snapped
                ' piece's value stays first. Rnd 0.7 gives 2.4, so mul is 2 and the order is
                ' swapped. Randomize reseeds from the system timer each time.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    cs.chiffre1.Text = chiffre2d
                    cs.chiffre2.Text = chiffre1g
                Else
                    cs.chiffre1.Text = chiffre1g
                    cs.chiffre2.Text = chiffre2d
                End If
                cs.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division follows the same larger-first order as subtraction, shown with the ":"
                ' sign.
                If chiffre2d > chiffre1g Then
                    cs.chiffre1.Text = chiffre2d
                    cs.chiffre2.Text = chiffre1g
                Else
                    cs.chiffre1.Text = chiffre1g
                    cs.chiffre2.Text = chiffre2d
                End If

                cs.signe1.Text = ":"
            End If

            ' The second pair fills chiffre3 and chiffre4 only when the right-hand neighbour
            ' matched; otherwise the block further down writes "/" into them.
            If trd1 = 1 Then
                If operation = 1 Then
                    cs.chiffre3.Text = chiffre3g
                    cs.chiffre4.Text = chiffre1d
                    cs.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        cs.chiffre3.Text = chiffre3g
                        cs.chiffre4.Text = chiffre1d
                    Else
                        cs.chiffre3.Text = chiffre1d
                        cs.chiffre4.Text = chiffre3g
                    End If

                    cs.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cs.chiffre3.Text = chiffre3g
                        cs.chiffre4.Text = chiffre1d
                    Else
                        cs.chiffre3.Text = chiffre1d
                        cs.chiffre4.Text = chiffre3g
                    End If

                    cs.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        cs.chiffre3.Text = chiffre3g
                        cs.chiffre4.Text = chiffre1d
                    Else
                        cs.chiffre3.Text = chiffre1d
                        cs.chiffre4.Text = chiffre3g
                    End If

                    cs.signe2.Text = ":"
                End If

            End If

            ' The third pair fills chiffre5 and chiffre6 from the piece 53 pixels above, paired
            ' with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    cs.chiffre5.Text = chiffre4b
                    cs.chiffre6.Text = chiffre1h
                    cs.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        cs.chiffre5.Text = chiffre4b
                        cs.chiffre6.Text = chiffre1h
                    Else
                        cs.chiffre5.Text = chiffre1h
                        cs.chiffre6.Text = chiffre4b
                    End If

                    cs.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cs.chiffre5.Text = chiffre4b
                        cs.chiffre6.Text = chiffre1h
                    Else
                        cs.chiffre5.Text = chiffre1h
                        cs.chiffre6.Text = chiffre4b
                    End If

                    cs.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        cs.chiffre5.Text = chiffre4b
                        cs.chiffre6.Text = chiffre1h
                    Else
                        cs.chiffre5.Text = chiffre1h
                        cs.chiffre6.Text = chiffre4b
                    End If

                    cs.signe3.Text = ":"
                End If
            End If

            ' A missing pair is shown as "/" and its result box is disabled so it cannot be filled
            ' in.
            If trd1 = 0 Then
                cs.chiffre3.Text = "/"
                cs.chiffre4.Text = "/"
                cs.resultat2.Text = "/"
                cs.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                cs.chiffre5.Text = "/"
                cs.chiffre6.Text = "/"
                cs.resultat3.Text = "/"
                cs.resultat3.Enabled = False
            End If

            ' total is disabled only when both the second and third pairs are missing; with just
            ' one of them, it stays usable.
            If trd1 = 0 And trh1 = 0 Then
                cs.total.Text = "/"
                cs.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown pair gets an "n x" label; for example,
            ' nombrechiffre 3 gives "3 x". m1 and m2 are always set here, while m3 to m6 are set
            ' only for pairs that exist.
            If chiffremultiple = 1 Then
                cs.m1.Text = nombrechiffre & " x"
                cs.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    cs.m3.Text = nombrechiffre & " x"
                    cs.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    cs.m5.Text = nombrechiffre & " x"
                    cs.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If


        ' cas où il y a un chiffre en triangle13_4

        If trg1 = 0 Then

            ' cherche chiffre à gauche
            For a = 1 To 61
                ' Second attempt, reached only when the right-side snap failed. It repeats the
                ' odd-suffix scan, now aiming 30 pixels to the left of each placed piece and
                ' reading its "g" value with couleur 1 or 4.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle13_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a placed piece at Left 100, Top 200 and a drop at Left
                                ' 75, Top 208 give 75 - 70 = 5 and 208 - 200 = 8, so the piece
                                ' snaps to Left 70, Top 200.
                                If triangle13_4.Top - ctrl.Top <= 10 And triangle13_4.Top - ctrl.Top >= -10 And triangle13_4.Left - (ctrl.Left - 30) <= 10 And triangle13_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g pairs with chiffre1d in the form. gauche is
                                        ' set to 1 only on this path and is not read in this
                                        ' handler.
                                        chiffre2g = chiffreg
                                        triangle13_4.Top = ctrl.Top
                                        triangle13_4.Left = ctrl.Left - 30
                                        triangle13_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle13_4.Top = triangle13_1.Top
                                        triangle13_4.Left = triangle13_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next


            ' cherche si triangle13_4 a un chiffre cherche chiffre a droite

            If trg2 = 1 Then
                ' Looks for a placed piece exactly 30 pixels further left at the same Top. It
                ' reads that piece's "d" value with couleur 3 or 4 into chiffre3d, which is paired
                ' with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle13_4.Left - 30 = ctrl2.Left And triangle13_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle13_4.Top = triangle13_1.Top
                                            triangle13_4.Left = triangle13_1.Left
                                            triangle13_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' cherche si triangle 13_4 a un chiffre chercche chiffre dessous
            If trg2 = 1 Then
                ' Same upward check as in the first attempt: a piece 53 pixels higher at the same
                ' Left, on the "b" side with couleur 2 or 4, filling chiffre4b.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle13_4.Top - 53 = ctrl3.Top And triangle13_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle13_4.Top = triangle13_1.Top
                                            triangle13_4.Left = triangle13_1.Left
                                            triangle13_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' si la case soluce numero 1 est libre 
            For h = 1 To 61
                ' Same occupancy check on even-suffixed pieces. It runs even if this attempt did
                ' not snap, so a drop exactly on a placed even piece sends triangle13_4 home
                ' before the third attempt is tried.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle13_4.Top = ctrl4.Top And triangle13_4.Left = ctrl4.Left And ctrl4.Name <> "triangle13_4" Then
                                    triangle13_4.Enabled = True
                                    triangle13_4.Top = triangle13_1.Top
                                    triangle13_4.Left = triangle13_1.Left
                                    triangle13_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' debut calcul seulement gauche

            If trg2 = 1 Then
                ' Builds the form from the left-side snap. The first pair is chiffre2g with
                ' chiffre1d, followed by chiffre3d with chiffre1g and chiffre4b with chiffre1h
                ' when those neighbours matched. The ordering rules per operation are the same as
                ' in the first attempt.
                Dim cs As New calculseul
                cs.Show()
                If operation = 1 Then
                    cs.chiffre1.Text = chiffre2g
                    cs.chiffre2.Text = chiffre1d
                    cs.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        cs.chiffre1.Text = chiffre2g
                        cs.chiffre2.Text = chiffre1d
                    Else
                        cs.chiffre1.Text = chiffre1d
                        cs.chiffre2.Text = chiffre2g
                    End If

                    cs.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' mul is 1 or 2 as above; it decides only which value is written first, not
                    ' the values themselves.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cs.chiffre1.Text = chiffre2g
                        cs.chiffre2.Text = chiffre1d
                    Else
                        cs.chiffre1.Text = chiffre1d
                        cs.chiffre2.Text = chiffre2g
                    End If
                    cs.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        cs.chiffre1.Text = chiffre2g
                        cs.chiffre2.Text = chiffre1d
                    Else
                        cs.chiffre1.Text = chiffre1d
                        cs.chiffre2.Text = chiffre2g
                    End If

                    cs.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        cs.chiffre3.Text = chiffre3d
                        cs.chiffre4.Text = chiffre1g
                        cs.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cs.chiffre3.Text = chiffre3d
                            cs.chiffre4.Text = chiffre1g
                        Else
                            cs.chiffre3.Text = chiffre1g
                            cs.chiffre4.Text = chiffre3d
                        End If

                        cs.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cs.chiffre3.Text = chiffre3d
                            cs.chiffre4.Text = chiffre1g
                        Else
                            cs.chiffre3.Text = chiffre1g
                            cs.chiffre4.Text = chiffre3d
                        End If

                        cs.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cs.chiffre3.Text = chiffre3d
                            cs.chiffre4.Text = chiffre1g
                        Else
                            cs.chiffre3.Text = chiffre1g
                            cs.chiffre4.Text = chiffre3d
                        End If

                        cs.signe2.Text = ":"
                    End If

                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        cs.chiffre5.Text = chiffre4b
                        cs.chiffre6.Text = chiffre1h
                        cs.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            cs.chiffre5.Text = chiffre4b
                            cs.chiffre6.Text = chiffre1h
                        Else
                            cs.chiffre5.Text = chiffre1h
                            cs.chiffre6.Text = chiffre4b
                        End If

                        cs.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cs.chiffre5.Text = chiffre4b
                            cs.chiffre6.Text = chiffre1h
                        Else
                            cs.chiffre5.Text = chiffre1h
                            cs.chiffre6.Text = chiffre4b
                        End If

                        cs.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            cs.chiffre5.Text = chiffre4b
                            cs.chiffre6.Text = chiffre1h
                        Else
                            cs.chiffre5.Text = chiffre1h
                            cs.chiffre6.Text = chiffre4b
                        End If

                        cs.signe3.Text = ":"
                    End If

                End If

                ' Same "/" filling for missing pairs as in the first attempt, driven here by trd2
                ' and trh2.
                If trd2 = 0 Then
                    cs.chiffre3.Text = "/"
                    cs.chiffre4.Text = "/"
                    cs.resultat2.Text = "/"
                    cs.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    cs.chiffre5.Text = "/"
                    cs.chiffre6.Text = "/"
                    cs.resultat3.Text = "/"
                    cs.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    cs.total.Text = "/"
                    cs.total.Enabled = False
                End If

                ' The m labels follow the same rule, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    cs.m1.Text = nombrechiffre & " x"
                    cs.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        cs.m3.Text = nombrechiffre & " x"
                        cs.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        cs.m5.Text = nombrechiffre & " x"
                        cs.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If


        ' cas où il y a un chiffre en socle1

        If trg1 = 0 And trg2 = 0 Then
            ' Third attempt, only when neither side snap happened. It aims 53 pixels below each
            ' placed piece at the same Left, and reads that piece's "b" value with couleur 2 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle13_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: a piece at Left 100, Top 147 and a drop at Left 96, Top
                                ' 205 give 205 - 147 - 53 = 5 and 96 - 100 = -4. Both are within
                                ' 10, so the piece snaps to Left 100, Top 200.
                                If triangle13_4.Top - ctrl.Top - 53 <= 10 And triangle13_4.Top - ctrl.Top - 53 >= -10 And triangle13_4.Left - ctrl.Left <= 10 And triangle13_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b pairs with chiffre1h, the same own operand
                                        ' used for the piece above in the other attempts, since
                                        ' the anchor here is that piece.
                                        chiffre2b = chiffreb
                                        triangle13_4.Top = ctrl.Top + 53
                                        triangle13_4.Left = ctrl.Left
                                        triangle13_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle13_4.Top = triangle13_1.Top
                                        triangle13_4.Left = triangle13_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'recherche si il y a un chiffre a droite 

            If trg3 = 1 Then
                ' Matches a piece exactly 30 pixels to the left at the same Top. It reads that
                ' piece's "d" value with couleur 3 or 4 into chiffre3d, which is paired with
                ' chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle13_4.Left - 30 = ctrl2.Left And triangle13_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle13_4.Top = triangle13_1.Top
                                            triangle13_4.Left = triangle13_1.Left
                                            triangle13_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'recherche si il y a un chiffre a gauche

            If trg3 = 1 Then
                ' Matches a piece exactly 30 pixels to the right, on the "g" side with couleur 1
                ' or 4. Its value goes to chiffre4g and sets trh3, so in this attempt the third
                ' pair comes from the right-hand piece.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle13_4.Left + 30 = ctrl3.Left And triangle13_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle13_4.Top = triangle13_1.Top
                                            triangle13_4.Left = triangle13_1.Left
                                            triangle13_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' si la case soluce numero 1 est libre 
            For h = 1 To 61
                ' Same occupancy check on even-suffixed pieces as in the earlier attempts.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle13_4.Top = ctrl4.Top And triangle13_4.Left = ctrl4.Left And ctrl4.Name <> "triangle13_4" Then
                                    triangle13_4.Enabled = True
                                    triangle13_4.Top = triangle13_1.Top
                                    triangle13_4.Left = triangle13_1.Left
                                    triangle13_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' debut calcul seulement au dessus

            If trg3 = 1 Then
                ' The first pair here is chiffre2b with chiffre1h. The second pair, when present,
                ' is chiffre3d with chiffre1g, and the third is chiffre4g with chiffre1d.
                Dim cs As New calculseul
                cs.Show()
                If operation = 1 Then
                    cs.chiffre1.Text = chiffre2b
                    cs.chiffre2.Text = chiffre1h
                    cs.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        cs.chiffre1.Text = chiffre2b
                        cs.chiffre2.Text = chiffre1h
                    Else
                        cs.chiffre1.Text = chiffre1h
                        cs.chiffre2.Text = chiffre2b
                    End If

                    cs.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cs.chiffre1.Text = chiffre2b
                        cs.chiffre2.Text = chiffre1h
                    Else
                        cs.chiffre1.Text = chiffre1h
                        cs.chiffre2.Text = chiffre2b
                    End If

                    cs.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        cs.chiffre1.Text = chiffre2b
                        cs.chiffre2.Text = chiffre1h
                    Else
                        cs.chiffre1.Text = chiffre1h
                        cs.chiffre2.Text = chiffre2b
                    End If

                    cs.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        cs.chiffre3.Text = chiffre3d
                        cs.chiffre4.Text = chiffre1g
                        cs.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cs.chiffre3.Text = chiffre3d
                            cs.chiffre4.Text = chiffre1g
                        Else
                            cs.chiffre3.Text = chiffre1g
                            cs.chiffre4.Text = chiffre3d
                        End If

                        cs.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cs.chiffre3.Text = chiffre3d
                            cs.chiffre4.Text = chiffre1g
                        Else
                            cs.chiffre3.Text = chiffre1g
                            cs.chiffre4.Text = chiffre3d
                        End If
                        cs.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cs.chiffre3.Text = chiffre3d
                            cs.chiffre4.Text = chiffre1g
                        Else
                            cs.chiffre3.Text = chiffre1g
                            cs.chiffre4.Text = chiffre3d
                        End If

                        cs.signe2.Text = ":"
                    End If
                End If

                ' Unlike the other attempts, the third pair uses triangle13_4's chiffre1d, because
                ' its neighbour is the piece to the right.
                If trh3 = 1 Then
                    If operation = 1 Then
                        cs.chiffre5.Text = chiffre4g
                        cs.chiffre6.Text = chiffre1d
                        cs.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            cs.chiffre5.Text = chiffre4g
                            cs.chiffre6.Text = chiffre1d
                        Else
                            cs.chiffre5.Text = chiffre1d
                            cs.chiffre6.Text = chiffre4g
                        End If

                        cs.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cs.chiffre5.Text = chiffre4g
                            cs.chiffre6.Text = chiffre1d
                        Else
                            cs.chiffre5.Text = chiffre1d
                            cs.chiffre6.Text = chiffre4g
                        End If

                        cs.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            cs.chiffre5.Text = chiffre4g
                            cs.chiffre6.Text = chiffre1d
                        Else
                            cs.chiffre5.Text = chiffre1d
                            cs.chiffre6.Text = chiffre4g
                        End If

                        cs.signe3.Text = ":"
                    End If
                End If

                ' The "/" filling for missing pairs is keyed on trd3 and trh3.
                If trd3 = 0 Then
                    cs.chiffre3.Text = "/"
                    cs.chiffre4.Text = "/"
                    cs.resultat2.Text = "/"
                    cs.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    cs.chiffre5.Text = "/"
                    cs.chiffre6.Text = "/"
                    cs.resultat3.Text = "/"
                    cs.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    cs.total.Text = "/"
                    cs.total.Enabled = False
                End If

                ' The m labels are set for the pairs that exist in this attempt, keyed on trd3 and
                ' trh3.
                If chiffremultiple = 1 Then
                    cs.m1.Text = nombrechiffre & " x"
                    cs.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        cs.m3.Text = nombrechiffre & " x"
                        cs.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        cs.m5.Text = nombrechiffre & " x"
                        cs.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If

        ' No attempt snapped, so the piece returns to triangle13_1's position; this handler has
        ' not disabled it, so it stays movable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle13_4.Top = triangle13_1.Top
            triangle13_4.Left = triangle13_1.Left
        End If

        ' Each successful drop adds one to compteurtriangle and shows the count in compteur.
        ' Rejected drops left earlier through Exit Sub, so they are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
