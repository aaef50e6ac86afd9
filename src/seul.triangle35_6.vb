Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' e.button holds the released mouse button: 2 takes the right-click branch, 1 clears the drag
    ''' flag, and any other value goes straight on to placement without touching _mouseDown.
    ''' </summary>
    Private Sub triangle35_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle35_6.MouseUpEvent

        ' A right-click release hides this piece and shows triangle35_1 in its place. The placement
        ' logic below does not run for the same release.
        If e.button = 2 Then
            triangle35_6.Visible = False
            triangle35_1.Visible = True
            ' BringToFront puts triangle35_1 at the top of Panel1's z-order, so no overlapping
            ' control covers it.
            triangle35_1.BringToFront()
            Exit Sub
        End If

        ' _mouseDown is cleared only on a left-button release; a release of any button other than
        ' the right one still goes through the placement logic below.
        If e.button = 1 Then _mouseDown = False

        ' All nine flags are reset on every release so an earlier drop cannot leak into this one:
        ' trg1 to trg3 record the first contact of passes 1 to 3, and trd* and trh* record the
        ' extra neighbours found in that same pass.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the numbers this piece carries on its g, d and h sides; each one is paired
        ' with the number on the facing side of a neighbour when the calculation rows are built.
        chiffre1g = 4
        chiffre1d = 9
        chiffre1h = 3

        '---------------------------------------------------------------------------------------------------------------------------------------------------------

        For a = 1 To 61

            ' Only the odd second indices 1, 3 and 5 are searched as neighbours, so names such as
            ' triangle12_1, triangle12_3 and triangle12_5 are candidates for all 61 first indices;
            ' the even indices are used later, in the overlap check only.
            For b = 1 To 5 Step 2

                ' Builds a candidate control name; for example a = 12 and b = 3 give triangle12_3.
                ' A name with no matching control simply matches nothing in the scan below.
                triangle = "triangle" & a & "_" & b

                ' Each of the up to 183 candidate names triggers a full scan of Panel1.Controls,
                ' so the cost grows with the number of names times the number of controls.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only placed pieces (Enabled False) can be contact targets, and snapping
                        ' is allowed only while this piece's top lies above socle1's top by more
                        ' than triangle1_1's height. For example, socle1.Top 500 and a height of
                        ' 53 require Top below 447.
                        If ctrl.Enabled = False And triangle35_6.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of the word triangle, so
                            ' triangle12_3 gives 12_3 and couleur1 becomes coul12_3d, the key for
                            ' that neighbour's d side; couleur is tested right after the call.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()

                            ' Snap window: the piece must be within 10 pixels vertically of the
                            ' neighbour and within 10 pixels of a spot 30 pixels to its right. For
                            ' example, a neighbour at Top 100, Left 200 and the piece at Top 106,
                            ' Left 223 give differences of 6 and -7, both inside, so the piece
                            ' snaps to Top 100, Left 230.
                            If triangle35_6.Top - ctrl.Top <= 10 And triangle35_6.Top - ctrl.Top >= -10 And triangle35_6.Left - (ctrl.Left + 30) <= 10 And triangle35_6.Left - (ctrl.Left + 30) >= -10 Then

                                ' The neighbour's d side is accepted when its code is 1 or 4. Code
                                ' 4 is also accepted for the g and b sides below, so it fits any
                                ' side.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffre is set to the same side key before chiffrage runs,
                                    ' and chiffred is read into chiffre2d right after, for the
                                    ' first calculation row.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Putting the piece exactly on the grid spot lets the searches
                                    ' below use plain equality, and disabling it marks it as
                                    ' placed, the same way its neighbours are recognised.
                                    triangle35_6.Top = ctrl.Top
                                    triangle35_6.Left = ctrl.Left + 30
                                    triangle35_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Inside the snap window but with the wrong colour, the piece
                                    ' goes back to triangle35_1's position and the handler ends,
                                    ' so no dialog opens and the counter does not change.
                                    triangle35_6.Top = triangle35_1.Top
                                    triangle35_6.Left = triangle35_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '------------------------------------------------------------------------------------------------------------trangle gauche 30 x 53 à droite

        If trg1 = 1 Then

            ' The second search of pass 1 runs only after a contact. It looks for a placed piece
            ' exactly 30 pixels to the right on the same Top, using the snapped coordinates rather
            ' than a tolerance.
            For c = 1 To 61

                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' Here the neighbour's g side is the one that touches, so its key
                                ' ends in g; for example triangle20_5 gives coul20_5g.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                ' Equality works because the piece has just been moved onto grid
                                ' coordinates; for example the piece at Left 230 matches a
                                ' neighbour at Left 260 on the same Top.
                                If triangle35_6.Left + 30 = ctrl2.Left And triangle35_6.Top = ctrl2.Top Then

                                    ' The g side accepts codes 2 or 4. Any other code rejects the
                                    ' whole drop, even though the first contact was valid.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()

                                        ' chiffreg from chiffrage becomes chiffre3g, the
                                        ' neighbour's operand for the second row, and trd1 marks
                                        ' that row as filled.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Re-enabling is needed here because the first contact
                                        ' already disabled the piece; without it, the piece would
                                        ' be left disabled at triangle35_1's spot.
                                        triangle35_6.Top = triangle35_1.Top
                                        triangle35_6.Left = triangle35_1.Left
                                        triangle35_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '***********************************************************************************************************************************************axer à gauche

        'trangle haut 182 x 253

        If trg1 = 1 Then

            ' The third search of pass 1 looks for a placed piece exactly 53 pixels higher with
            ' the same Left, whose b side touches this piece.
            For f = 1 To 61

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()

                                ' For example, the piece snapped at Top 100, Left 230 matches a
                                ' piece at Top 47, Left 230.
                                If triangle35_6.Top - 53 = ctrl3.Top And triangle35_6.Left = ctrl3.Left Then

                                    ' The b side accepts codes 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()

                                        ' chiffre4b and trh1 feed the third row of the dialog.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' This is the same rejection as for the right neighbour:
                                        ' the piece goes back to triangle35_1's spot, is enabled
                                        ' again, and the handler ends.
                                        triangle35_6.Top = triangle35_1.Top
                                        triangle35_6.Left = triangle35_1.Left
                                        triangle35_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap check: it runs even when no contact was made. It scans the even second indices
        ' 2, 4 and 6, and this piece's own name is among them, hence the name test below.
        For h = 1 To 61

            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            ' Only an exact position match with another placed piece counts. This
                            ' piece is itself disabled after a contact, so without the name check
                            ' it would match itself.
                            If triangle35_6.Top = ctrl4.Top And triangle35_6.Left = ctrl4.Left And ctrl4.Name <> "triangle35_6" Then
                                ' The piece is sent back and re-enabled before the handler ends,
                                ' so a spot held by another piece gives no dialog and no counter
                                ' change, and the flags set above go unused.
                                triangle35_6.Enabled = True
                                triangle35_6.Top = triangle35_1.Top
                                triangle35_6.Left = triangle35_1.Left
                                triangle35_6.Enabled = True
                                Exit Sub

                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' The dialog is built only when pass 1 made contact and no rejection or overlap ended the
        ' handler earlier.
        If trg1 = 1 Then

            '-----------------------------------------------------------------------------------------------------------------------------
            Dim calcul As New calculseul

            ' A new calculseul is created and shown on each successful drop, and its labels are
            ' filled afterwards on the form already shown.
            calcul.Show()

            ' Timer2 starts and valide gets 1 at the moment the dialog opens; the integer becomes
            ' the text "1" through implicit conversion.
            Timer2.Enabled = True
            valide.Text = 1
            '----------------------------------------------

            ' CENTRE
            If operation = 1 Then
                ' Addition puts the neighbour's number first and this piece's g number second.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            Else
                ' Subtraction puts the larger value first so the difference is not negative. For
                ' example, chiffre2d 2 and chiffre1g 4 are shown as 4 - 2, while 7 and 4 are shown
                ' as 7 - 4. Equal values take the Else branch and give the same numbers either
                ' way.
                If operation = 2 Then
                    If chiffre2d > chiffre1g Then
                        calcul.chiffre1.Text = chiffre2d
                        calcul.chiffre2.Text = chiffre1g
                    Else
                        calcul.chiffre1.Text = chiffre1g
                        calcul.chiffre2.Text = chiffre2d

                    End If
                    calcul.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Randomize reseeds Rnd from the system timer. Rnd lies in [0, 1), so 2 *
                        ' Rnd() + 1 lies in [1, 3) and Int gives 1 or 2 with equal chance, which
                        ' picks the operand order at random.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul.chiffre1.Text = chiffre2d
                            calcul.chiffre2.Text = chiffre1g
                        Else
                            calcul.chiffre1.Text = chiffre1g
                            calcul.chiffre2.Text = chiffre2d
                        End If
                        calcul.signe1.Text = "x"
                    Else
                        ' Division also puts the larger number first; for example 9 and 3 are
                        ' shown as 9 : 3. An operation value outside 1 to 4 leaves the first row's
                        ' labels as they were.
                        If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                calcul.chiffre1.Text = chiffre2d
                                calcul.chiffre2.Text = chiffre1g
                            Else
                                calcul.chiffre1.Text = chiffre1g
                                calcul.chiffre2.Text = chiffre2d
                            End If  'avec quation
                            calcul.signe1.Text = ":"
                        End If
                    End If
                End If
            End If

            ' a droite

            If trd1 = 1 Then
                ' The second row pairs the right neighbour's g number with this piece's d number,
                ' using the same four-way rule as the first row.
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        ' For example, chiffre3g 5 and chiffre1d 9 are shown as 9 - 5.
                        If chiffre3g > chiffre1d Then
                            calcul.chiffre3.Text = chiffre3g
                            calcul.chiffre4.Text = chiffre1d
                        Else
                            calcul.chiffre3.Text = chiffre1d
                            calcul.chiffre4.Text = chiffre3g
                        End If
                        calcul.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            ' This is the same coin toss as for the first row but drawn
                            ' separately, so the two rows may show different operand orders.
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul.chiffre3.Text = chiffre3g
                                calcul.chiffre4.Text = chiffre1d
                            Else
                                calcul.chiffre3.Text = chiffre1d
                                calcul.chiffre4.Text = chiffre3g
                            End If
                            calcul.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    calcul.chiffre3.Text = chiffre3g
                                    calcul.chiffre4.Text = chiffre1d
                                Else
                                    calcul.chiffre3.Text = chiffre1d
                                    calcul.chiffre4.Text = chiffre3g
                                End If 'avec quation
                                calcul.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If

            ' en haut

            If trh1 = 1 Then
                ' The third row pairs the upper neighbour's b number with this piece's h number.
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        ' For example, chiffre4b 8 and chiffre1h 3 give 8 - 3; with chiffre4b 2
                        ' the row shows 3 - 2.
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)

                            If mul = 1 Then
                                calcul.chiffre5.Text = chiffre4b
                                calcul.chiffre6.Text = chiffre1h
                            Else
                                calcul.chiffre5.Text = chiffre1h
                                calcul.chiffre6.Text = chiffre4b
                            End If
                            calcul.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    calcul.chiffre5.Text = chiffre4b
                                    calcul.chiffre6.Text = chiffre1h
                                Else
                                    calcul.chiffre5.Text = chiffre1h
                                    calcul.chiffre6.Text = chiffre4b
                                End If ' avec equations
                                calcul.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' ces opération ne sont la que si aucuns triangle n'est posé
            If trd1 = 0 Then
                ' A missing right neighbour fills the second row with slashes and disables
                ' resultat2.
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If

            ' The third row is handled the same way when no upper neighbour was found.
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If

            ' The total is disabled only when both extra rows are empty, leaving just the first
            ' row.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            '---- si chiffre multiplieur on doit faire apparaître le nombre
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each shown number gets a multiplier prefix; for
                ' example nombrechiffre 3 makes the label "3 x". Rows 2 and 3 get the prefix only
                ' when their neighbour exists.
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
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''à gauche
        If trg1 = 0 Then '----------------------------------------------on regarde sur tout le plateau----------------------------------
            '------------------------------------------------------------------------------------------------------------trangle droite 30 x 53 à gauche
            For a = 1 To 61

                ' Pass 2 repeats the scan when pass 1 found no contact. This time it looks for a
                ' placed piece to the right whose g side would touch this piece.
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle35_6.Top < socle1.Top - triangle1_1.Height Then

                                ' The key now ends in g; for example triangle7_1 gives coul7_1g.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()

                                ' The window is 10 pixels around a spot 30 pixels left of the
                                ' neighbour. A neighbour at Top 100, Left 200 and the piece at Top
                                ' 95, Left 178 give differences of -5 and 8, so the piece snaps to
                                ' Top 100, Left 170.
                                If triangle35_6.Top - ctrl.Top <= 10 And triangle35_6.Top - ctrl.Top >= -10 And triangle35_6.Left - (ctrl.Left - 30) <= 10 And triangle35_6.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The g side accepts codes 2 or 4, as in the right-hand search
                                    ' of pass 1.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffreg goes into chiffre2g for the first row, and
                                        ' gauche is set to 1 only in this pass.
                                        chiffre2g = chiffreg

                                        triangle35_6.Top = ctrl.Top
                                        triangle35_6.Left = ctrl.Left - 30
                                        triangle35_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' A wrong colour inside the window ends the handler with
                                        ' the piece back at triangle35_1's spot.
                                        triangle35_6.Top = triangle35_1.Top
                                        triangle35_6.Left = triangle35_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '------------------------------------------------------------------------------------------------------------trangle gauche 30 x 53 à droite
            If trg2 = 1 Then

                ' The extra search of pass 2 looks for a placed piece exactly 30 pixels to the
                ' left on the same Top, touching with its d side.
                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    ' For example, the piece snapped at Left 170 matches a piece
                                    ' at Left 140 on the same Top.
                                    If triangle35_6.Left - 30 = ctrl2.Left And triangle35_6.Top = ctrl2.Top Then

                                        ' The d side accepts codes 1 or 4.
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            ' The value is stored as chiffre3d with the flag trd2,
                                            ' and it feeds row 2.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle35_6.Top = triangle35_1.Top
                                            triangle35_6.Left = triangle35_1.Left
                                            triangle35_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '***********************************************************************************************************************************************axer à gauche

            'trangle haut 182 x 253
            If trg2 = 1 Then

                ' The upper search of pass 2 is the same test as in pass 1: 53 pixels higher, same
                ' Left, b side, with the result in chiffre4b and trh2.
                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()

                                    If triangle35_6.Top - 53 = ctrl3.Top And triangle35_6.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle35_6.Top = triangle35_1.Top
                                            triangle35_6.Left = triangle35_1.Left
                                            triangle35_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This overlap check for pass 2 is identical to the one in pass 1, and it also runs
            ' when pass 2 found no contact.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle35_6.Top = ctrl4.Top And triangle35_6.Left = ctrl4.Left And ctrl4.Name <> "triangle35_6" Then
                                    triangle35_6.Enabled = True
                                    triangle35_6.Top = triangle35_1.Top
                                    triangle35_6.Left = triangle35_1.Left
                                    triangle35_6.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Dialog for pass 2. Its rows mirror pass 1: the right neighbour's g with this piece's
            ' d, the left neighbour's d with this piece's g, and the upper neighbour's b with h.
            If trg2 = 1 Then

                '-----------------------------------------------------------------------------------------------------------------------------
                Dim calcul As New calculseul

                calcul.Show()

                Timer2.Enabled = True
                valide.Text = 1
                '----------------------------------------------

                ' CENTRE
                If operation = 1 Then
                    ' For example, operation 1 with chiffre2g 6 shows 6 + 9, since chiffre1d is 9.
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            calcul.chiffre1.Text = chiffre2g
                            calcul.chiffre2.Text = chiffre1d
                        Else
                            calcul.chiffre1.Text = chiffre1d
                            calcul.chiffre2.Text = chiffre2g
                        End If
                        calcul.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul.chiffre1.Text = chiffre2g
                                calcul.chiffre2.Text = chiffre1d
                            Else
                                calcul.chiffre1.Text = chiffre1d
                                calcul.chiffre2.Text = chiffre2g
                            End If
                            calcul.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calcul.chiffre1.Text = chiffre2g
                                    calcul.chiffre2.Text = chiffre1d
                                Else
                                    calcul.chiffre1.Text = chiffre1d
                                    calcul.chiffre2.Text = chiffre2g
                                End If
                                calcul.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                ' a droite

                If trd2 = 1 Then
                    ' Row 2 of pass 2 pairs the left neighbour's d number with this piece's g
                    ' number, which is 4.
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If
                            calcul.signe2.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calcul.chiffre3.Text = chiffre3d
                                        calcul.chiffre4.Text = chiffre1g
                                    Else
                                        calcul.chiffre3.Text = chiffre1g
                                        calcul.chiffre4.Text = chiffre3d
                                    End If 'avec quations

                                    calcul.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' en haut

                If trh2 = 1 Then
                    ' Row 3 is built exactly as in pass 1, from chiffre4b and chiffre1h.
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calcul.chiffre5.Text = chiffre4b
                                calcul.chiffre6.Text = chiffre1h
                            Else
                                calcul.chiffre5.Text = chiffre1h
                                calcul.chiffre6.Text = chiffre4b
                            End If
                            calcul.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calcul.chiffre5.Text = chiffre4b
                                    calcul.chiffre6.Text = chiffre1h
                                Else
                                    calcul.chiffre5.Text = chiffre1h
                                    calcul.chiffre6.Text = chiffre4b
                                End If
                                calcul.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        calcul.chiffre5.Text = chiffre4b
                                        calcul.chiffre6.Text = chiffre1h
                                    Else
                                        calcul.chiffre5.Text = chiffre1h
                                        calcul.chiffre6.Text = chiffre4b
                                    End If ' avec equation
                                    calcul.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ''' si le join trhis est posé mais pas le trig2th
                If trd2 = 0 Then
                    ' Missing rows are filled with slashes in the same way, keyed on the flags of
                    ' pass 2.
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

                ' Multiplier prefixes work as in pass 1, keyed on the flags of pass 2.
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
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''en haut
        If trg1 = 0 And trg2 = 0 Then

            '------------------------------------------------------------------------------------------------------------trangle bas 30 x 53 en haut
            For a = 1 To 61

                ' Pass 3 runs only when neither side pass made contact. It looks for a placed
                ' piece above whose b side would touch this piece's top.
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle35_6.Top < socle1.Top - triangle1_1.Height Then

                                ' For example, triangle3_5 gives the key coul3_5b.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()

                                ' The window is 10 pixels around a spot 53 pixels below the
                                ' neighbour, at its Left. A neighbour at Top 100, Left 200 and the
                                ' piece at Top 160, Left 195 give 7 and -5, so the piece snaps to
                                ' Top 153, Left 200.
                                If triangle35_6.Top - ctrl.Top - 53 <= 10 And triangle35_6.Top - ctrl.Top - 53 >= -10 And triangle35_6.Left - ctrl.Left <= 10 And triangle35_6.Left - ctrl.Left >= -10 Then

                                    ' The b side accepts codes 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffre2b feeds row 1 of pass 3, paired with chiffre1h.
                                        chiffre2b = chiffreb

                                        triangle35_6.Top = ctrl.Top + 53
                                        triangle35_6.Left = ctrl.Left
                                        triangle35_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle35_6.Top = triangle35_1.Top
                                        triangle35_6.Left = triangle35_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '------------------------------------------------------------------------------------------------------------trangle gauche 30 x 53 à droite
            If trg3 = 1 Then

                ' After the vertical snap, the code looks for a placed piece exactly 30 pixels to
                ' the left on the same Top, through its d side.
                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle35_6.Left - 30 = ctrl2.Left And triangle35_6.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            ' chiffre3d and trd3 feed row 2, as in pass 2.
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle35_6.Top = triangle35_1.Top
                                            triangle35_6.Left = triangle35_1.Left
                                            triangle35_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '***********************************************************************************************************************************************axer à gauche

            'trangle haut 182 x 253

            If trg3 = 1 Then

                ' The third search of pass 3 looks to the right instead of above: 30 pixels
                ' further on the same Top, through the neighbour's g side, with the number going
                ' to chiffre4g and the flag trh3.
                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()

                                    ' For example, the piece at Left 200 matches a neighbour at
                                    ' Left 230.
                                    If triangle35_6.Left + 30 = ctrl3.Left And triangle35_6.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()

                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle35_6.Top = triangle35_1.Top
                                            triangle35_6.Left = triangle35_1.Left
                                            triangle35_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This overlap check for pass 3 is the same exact-position test on the even second
            ' indices.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle35_6.Top = ctrl4.Top And triangle35_6.Left = ctrl4.Left And ctrl4.Name <> "triangle35_6" Then
                                    triangle35_6.Enabled = True
                                    triangle35_6.Top = triangle35_1.Top
                                    triangle35_6.Left = triangle35_1.Left
                                    triangle35_6.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Dialog for pass 3: row 1 pairs the upper b with h, row 2 the left d with g, and row
            ' 3 the right g with d.
            If trg3 = 1 Then

                '-----------------------------------------------------------------------------------------------------------------------------
                Dim calcul As New calculseul

                calcul.Show()

                Timer2.Enabled = True
                valide.Text = 1
                '----------------------------------------------

                ' CENTRE
                If operation = 1 Then
                    ' For example, operation 1 with chiffre2b 5 shows 5 + 3, since chiffre1h is 3.
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            calcul.chiffre1.Text = chiffre2b
                            calcul.chiffre2.Text = chiffre1h
                        Else
                            calcul.chiffre1.Text = chiffre1h
                            calcul.chiffre2.Text = chiffre2b
                        End If
                        calcul.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul.chiffre1.Text = chiffre2b
                                calcul.chiffre2.Text = chiffre1h
                            Else
                                calcul.chiffre1.Text = chiffre1h
                                calcul.chiffre2.Text = chiffre2b
                            End If
                            calcul.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calcul.chiffre1.Text = chiffre2b
                                    calcul.chiffre2.Text = chiffre1h
                                Else
                                    calcul.chiffre1.Text = chiffre1h
                                    calcul.chiffre2.Text = chiffre2b
                                End If
                                calcul.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                ' a droite

                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If
                            calcul.signe2.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                ' en haut

                If trh3 = 1 Then
                    ' Row 3 here uses chiffre4g and chiffre1d, whereas passes 1 and 2 fill row 3
                    ' from the upper neighbour.
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calcul.chiffre5.Text = chiffre4g
                                calcul.chiffre6.Text = chiffre1d
                            Else
                                calcul.chiffre5.Text = chiffre1d
                                calcul.chiffre6.Text = chiffre4g
                            End If
                            calcul.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calcul.chiffre5.Text = chiffre4g
                                    calcul.chiffre6.Text = chiffre1d
                                Else
                                    calcul.chiffre5.Text = chiffre1d
                                    calcul.chiffre6.Text = chiffre4g
                                End If
                                calcul.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        calcul.chiffre5.Text = chiffre4g
                                        calcul.chiffre6.Text = chiffre1d
                                    Else
                                        calcul.chiffre5.Text = chiffre1d
                                        calcul.chiffre6.Text = chiffre4g
                                    End If
                                    calcul.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                '''''''' si le join en bas gauche est posé et pas le droit
                If trd3 = 0 Then
                    ' Missing extra neighbours are replaced with slashes as in the other passes,
                    ' keyed on trd3 and trh3.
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

                ' Multiplier prefixes are keyed on the flags of pass 3.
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

        ' When no pass made contact, the piece returns to triangle35_1's spot and stays enabled,
        ' since only a contact disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle35_6.Top = triangle35_1.Top
            triangle35_6.Left = triangle35_1.Left
        End If

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''reset des triangles'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            ' The counter rises once per successful drop, whichever pass made the contact. Every
            ' rejection path exits before this point, so only drops that get this far are counted.
            compteurtriangle = compteurtriangle + 1
            ' compteur shows the count as text through implicit conversion.
            compteur.Text = compteurtriangle

        End If

    End Sub


End Class
