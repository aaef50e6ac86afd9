' Handles the mouse-button release on the draggable piece triangle30_2 of form jeua4. A right
' release swaps it for triangle30_3. Any other release tries up to three placements in turn
' against disabled odd-numbered pieces in Panel1: to their right, to their left, then below them.
' The piece snaps when it lies within 10 pixels of the target spot and the anchor's side colour
' code allows it. After a snap, the handler reads any exactly adjacent neighbours on the other
' sides, rejects overlaps with disabled even-numbered pieces, and opens a calculseul form with up
' to three operand pairs for the current operation. A colour mismatch or overlap sends the piece
' back to triangle30_1's position and leaves early, while a successful placement increments
' compteurtriangle.
Partial Class jeua4
    Inherits System.Windows.Forms.Form

    Private Sub triangle30_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle30_2.MouseUpEvent
        ' The right button swaps this piece for triangle30_3. The handler leaves here, so the
        ' placement checks below do not run after a right click.
        If e.button = 2 Then
            triangle30_2.Visible = False '/// cache le triangle sélectionné
            triangle30_3.Visible = True
            triangle30_3.BringToFront()
            Exit Sub
        End If



        ' Only a left release clears _mouseDown. A middle-button release still runs all the
        ' placement passes below but leaves _mouseDown unchanged.
        If e.button = 1 Then _mouseDown = False


        'recoit le chiffre 5 initial
        trg1 = 0
        ' None of the nine trg/trd/trh flags is declared in this handler. All of them are cleared
        ' on every release before any pass sets them, so a result from an earlier drop cannot make
        ' a block below run or be skipped.
        trd1 = 0
        trh1 = 0


        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0


        '//recrée le triangle 5 au départ
        chiffre1g = 4
        ' These are fixed operand values for the dragged piece's three sides. Each display block
        ' pairs a side letter with its opposite: the piece's g value goes with a neighbour's d
        ' value, d with g, and h with b.
        chiffre1d = 1
        chiffre1h = 9

        ' Builds the names triangle1_1, triangle1_3, triangle1_5 up to triangle61_5 (183 names,
        ' odd suffixes only). Each name is compared against every control in Panel1, so the cost
        ' is 183 times the number of controls.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled control is treated as an already placed piece, which is the
                        ' same marker this handler sets after a snap. The second test allows a
                        ' match only while the dragged piece is higher than socle1's top by at
                        ' least the height of triangle1_1.
                        If ctrl.Enabled = False And _
                            triangle30_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_3" gives "coul12_3d". The "d" suffix selects the
                            ' anchor's side that faces the dropped piece.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur is read right after this call to decide whether the anchor's
                            ' side accepts the piece.
                            Call couleur_triangle() 'détection de la couleur

                            ' The target spot is 30 pixels right of the anchor at the same Top.
                            ' For example, an anchor at Left 100, Top 200 with the piece at Left
                            ' 135, Top 195 gives differences of 5 and -5, so the piece is accepted
                            ' and snaps to 130, 200.
                            If triangle30_2.Top - ctrl.Top <= 10 And _
                                triangle30_2.Top - ctrl.Top >= -10 And _
                                         triangle30_2.Left - (ctrl.Left + 30) <= 10 And _
                                         triangle30_2.Left - (ctrl.Left + 30) >= -10 Then 'les triangles sont exactement à la même place

                                ' For the anchor's d side, only colour codes 1 and 4 accept the
                                ' piece. Code 4 is also accepted on every other side checked
                                ' below, while 1, 3 and 2 are each specific to one side.
                                If couleur = 1 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' chiffrage is called with chiffre set to the same "coul…"
                                    ' name, and its result is read from chiffred. It is kept in
                                    ' chiffre2d as the first operand of row one.
                                    Call chiffrage() 'fournit le chiffre
                                    chiffre2d = chiffred

                                    ' Snapping to the exact offset is required because the
                                    ' neighbour passes below use exact equality with no tolerance.
                                    triangle30_2.Top = ctrl.Top
                                    triangle30_2.Left = ctrl.Left + 30

                                    ' Disabling the piece marks it as placed, so later drops of
                                    ' other pieces can find it in the same way.
                                    triangle30_2.Enabled = False

                                    ' trg1 gates the two neighbour passes and the first display
                                    ' block. It also stops the second and third placement blocks
                                    ' from running.
                                    trg1 = 1

                                Else
                                    ' On a colour mismatch, the piece goes back to triangle30_1's
                                    ' position, and the handler exits before any counter update or
                                    ' form display.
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


        ' Runs only after a right-side snap. It looks for a placed odd-numbered piece sitting
        ' exactly 30 pixels right of the dragged piece's new position.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' The "g" suffix reads the neighbour's side that faces the dragged
                                ' piece from the right.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                Call couleur_triangle() 'détection de la couleur

                                ' Exact equality works here only because the dragged piece was
                                ' just moved to an exact offset from its anchor.
                                If triangle30_2.Left + 30 = ctrl2.Left And _
                                    triangle30_2.Top = ctrl2.Top Then
                                    ' Codes 3 and 4 accept on a g side. Any other code on an
                                    ' adjacent neighbour undoes the whole drop.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        Call chiffrage()
                                        ' Kept as the first operand of row two and paired with
                                        ' chiffre1d in the display below.
                                        chiffre3g = chiffreg

                                        'permet de savoir si le triangle äuche est présent
                                        trd1 = 1
                                    Else
                                        ' Undoes the snap: the piece goes back to triangle30_1's
                                        ' position and is re-enabled so it no longer counts as
                                        ' placed, and the form is never shown.
                                        triangle30_2.Top = triangle30_1.Top
                                        triangle30_2.Left = triangle30_1.Left
                                        triangle30_2.Enabled = True

                                        Exit Sub

                                    End If
                                End If

                            End If 'fin du if enabled
                        End If


                    Next

                Next


            Next

        End If


        ' Looks for a placed odd-numbered piece exactly 53 pixels higher (smaller Top) in the same
        ' column.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                Call couleur_triangle() 'détection de la couleur

                                ' Uses the same exact-offset rule as the right-hand neighbour
                                ' pass. For example, a piece snapped to Top 200 matches only a
                                ' neighbour at Top 147.
                                If triangle30_2.Top - 53 = ctrl3.Top And _
                                    triangle30_2.Left = ctrl3.Left Then

                                    ' Codes 2 and 4 accept on a b side. Any other code rejects the
                                    ' drop and restores the piece.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                        Call chiffrage()
                                        ' chiffre4b is shared with the second placement block,
                                        ' which overwrites it with the same meaning.
                                        chiffre4b = chiffreb


                                        trh1 = 1
                                    Else
                                        ' Same rollback as the right-neighbour rejection: return
                                        ' home, re-enable, and leave before the counter update.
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


        '///////////////////////triangle suivant 5 d

        For h = 1 To 61 Step 1
            ' Scans the even-numbered pieces (suffixes 2, 4 and 6) for a placed one at exactly the
            ' dragged piece's position. An overlap rejects the drop.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' triangle30_2 itself has an even suffix and is disabled after a snap,
                            ' so without the name test it would match its own position and every
                            ' snap would be rejected.
                            If triangle30_2.Top = ctrl4.Top And _
                                triangle30_2.Left = ctrl4.Left And _
                                ctrl4.Name <> "triangle30_2" Then

                                ' This check also runs when no snap happened, using the piece's
                                ' raw drop position.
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


        '/////////////////////// affiche les 3 triangles et les chiffres bruts
        If trg1 = 1 Then
            ' A new calculseul form is created and shown on each successful placement, and its
            ' fields are filled after Show.
            Dim whatever As New calculseul
            whatever.Show()

            ' operation selects the symbol and operand order: 1 "+", 2 "-", 3 "x", 4 ":". Any
            ' other value leaves row one's operands and sign unset.
            If operation = 1 Then

                whatever.chiffre1.Text = chiffre2d
                whatever.chiffre2.Text = chiffre1g
                whatever.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' Subtraction lists whichever operand compares greater first. For example,
                ' chiffre2d 3 against chiffre1g 4 shows "4 - 3".
                If chiffre2d > chiffre1g Then
                    whatever.chiffre1.Text = chiffre2d
                    whatever.chiffre2.Text = chiffre1g
                Else
                    whatever.chiffre1.Text = chiffre1g
                    whatever.chiffre2.Text = chiffre2d
                End If
                whatever.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer before the order is picked.
                Randomize()
                ' Rnd lies in [0, 1), so 2 * Rnd + 1 lies in [1, 3), and Int yields 1 or 2, which
                ' is an even coin flip for operand order.
                mul = Int((2 * Rnd) + 1)
                If mul = 1 Then
                    whatever.chiffre1.Text = chiffre2d
                    whatever.chiffre2.Text = chiffre1g
                Else
                    whatever.chiffre1.Text = chiffre1g
                    whatever.chiffre2.Text = chiffre2d
                End If
                whatever.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    whatever.chiffre1.Text = chiffre2d
                    whatever.chiffre2.Text = chiffre1g
                Else
                    whatever.chiffre1.Text = chiffre1g
                    whatever.chiffre2.Text = chiffre2d
                End If
                whatever.signe1.Text = ":"

            End If
            ' Row two is filled only when a right-hand neighbour was found. The "/" placeholders
            ' further down cover the other case.
            If trd1 = 1 Then
                If operation = 1 Then

                    whatever.chiffre3.Text = chiffre3g
                    whatever.chiffre4.Text = chiffre1d
                    whatever.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        whatever.chiffre3.Text = chiffre3g
                        whatever.chiffre4.Text = chiffre1d
                    Else
                        whatever.chiffre3.Text = chiffre1d
                        whatever.chiffre4.Text = chiffre3g
                    End If
                    whatever.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        whatever.chiffre3.Text = chiffre3g
                        whatever.chiffre4.Text = chiffre1d
                    Else
                        whatever.chiffre3.Text = chiffre1d
                        whatever.chiffre4.Text = chiffre3g
                    End If
                    whatever.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        whatever.chiffre3.Text = chiffre3g
                        whatever.chiffre4.Text = chiffre1d
                    Else
                        whatever.chiffre3.Text = chiffre1d
                        whatever.chiffre4.Text = chiffre3g
                    End If
                    whatever.signe2.Text = ":"

                End If
            End If 'fin du if triangle de gauche
            ' Row three is filled only when a neighbour was found above.
            If trh1 = 1 Then
                If operation = 1 Then

                    whatever.chiffre5.Text = chiffre4b
                    whatever.chiffre6.Text = chiffre1h
                    whatever.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        whatever.chiffre5.Text = chiffre4b
                        whatever.chiffre6.Text = chiffre1h
                    Else
                        whatever.chiffre5.Text = chiffre1h
                        whatever.chiffre6.Text = chiffre4b
                    End If
                    whatever.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        whatever.chiffre5.Text = chiffre4b
                        whatever.chiffre6.Text = chiffre1h
                    Else
                        whatever.chiffre5.Text = chiffre1h
                        whatever.chiffre6.Text = chiffre4b
                    End If
                    whatever.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        whatever.chiffre5.Text = chiffre4b
                        whatever.chiffre6.Text = chiffre1h
                    Else
                        whatever.chiffre5.Text = chiffre1h
                        whatever.chiffre6.Text = chiffre4b
                    End If
                    whatever.signe3.Text = ":"
                End If

            End If 'fin du if triangle du haut

            ' A missing neighbour fills its row with "/" and disables the result box, so that row
            ' cannot take an answer.
            If trd1 = 0 Then
                whatever.chiffre3.Text = "/"
                whatever.chiffre4.Text = "/"
                whatever.resultat2.Text = "/"
                whatever.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                whatever.chiffre5.Text = "/"
                whatever.chiffre6.Text = "/"
                whatever.resultat3.Text = "/"
                whatever.resultat3.Enabled = False
            End If
            ' The total box is disabled only when neither extra row exists, so a single pair has
            ' no total.
            If trd1 = 0 And trh1 = 0 Then
                whatever.total.Text = "/"
                whatever.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row's operand labels get a nombrechiffre
            ' multiplier prefix. The prefixes for rows two and three are added only if those rows
            ' exist.
            If chiffremultiple = 1 Then
                whatever.m1.Text = nombrechiffre & " x"
                whatever.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    whatever.m3.Text = nombrechiffre & " x"
                    whatever.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    whatever.m5.Text = nombrechiffre & " x"
                    whatever.m6.Text = nombrechiffre & " x"
                End If


            End If
        End If 'fin du if trg1 = 1

        ' Second placement, tried only when no right-side snap happened: the piece is matched
        ' against a spot 30 pixels left of a placed anchor.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And _
                                triangle30_2.Top < socle1.Top - triangle1_1.Height Then

                                ' Uses the anchor's "g" side here, because the dragged piece sits
                                ' to the anchor's left.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                Call couleur_triangle() 'détection de la couleur

                                ' Same ±10 tolerance, mirrored. For example, an anchor at Left
                                ' 100, Top 200 with the piece at Left 62, Top 208 gives
                                ' differences of -8 and 8, so the piece snaps to 70, 200.
                                If triangle30_2.Top - ctrl.Top <= 10 And _
                                    triangle30_2.Top - ctrl.Top >= -10 And _
                                             triangle30_2.Left - (ctrl.Left - 30) <= 10 And _
                                             triangle30_2.Left - (ctrl.Left - 30) >= -10 Then 'les triangles sont exactement à la même place

                                    ' As with the right-hand neighbour in the first block, a g
                                    ' side accepts codes 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        Call chiffrage() 'fournit le chiffre
                                        chiffre2g = chiffreg

                                        ' The exact offset lets the neighbour passes below use
                                        ' exact comparisons.
                                        triangle30_2.Top = ctrl.Top
                                        triangle30_2.Left = ctrl.Left - 30

                                        triangle30_2.Enabled = False

                                        trg2 = 1

                                        ' Only this block sets gauche, and the handler never
                                        ' clears it.
                                        gauche = 1

                                    Else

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

            ' Looks for a placed piece exactly 30 pixels further left, reading its "d" side, which
            ' faces the dragged piece.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle() 'détection de la couleur

                                    ' For example, a piece snapped to Left 70 matches only a
                                    ' neighbour at Left 40 on the same Top.
                                    If triangle30_2.Left - 30 = ctrl2.Left And _
                                        triangle30_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            Call chiffrage()
                                            ' Kept in chiffre3d and paired with chiffre1g in row
                                            ' two.
                                            chiffre3d = chiffred

                                            'permet de savoir si le triangle äuche est présent
                                            trd2 = 1
                                        Else
                                            ' A mismatched left neighbour rolls back the whole
                                            ' drop and skips the counter update.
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

            ' The above-neighbour pass is the same as in the first block: 53 pixels higher, same
            ' Left, b side, codes 2 or 4.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    Call couleur_triangle() 'détection de la couleur

                                    ' A neighbour matches only at exactly this offset. Any other
                                    ' placed piece in the column is ignored.
                                    If triangle30_2.Top - 53 = ctrl3.Top And _
                                        triangle30_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                            Call chiffrage()
                                            chiffre4b = chiffreb


                                            trh2 = 1

                                        Else
                                            ' Rollback on a mismatch above, identical to the other
                                            ' rejections.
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

            ' Overlap rejection against placed even-numbered pieces, with the same self-name
            ' exclusion as in the first block.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle30_2.Top = ctrl4.Top And _
                                    triangle30_2.Left = ctrl4.Left And _
                                    ctrl4.Name <> "triangle30_2" Then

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
            '/////////////////////// affiche les 3 triangles et les chiffres bruts

            If trg2 = 1 Then
                ' Same layout as the first display block, with the pairings mirrored: chiffre2g
                ' with chiffre1d, then chiffre3d with chiffre1g.
                Dim whatever As New calculseul
                whatever.Show()

                If operation = 1 Then

                    whatever.chiffre1.Text = chiffre2g
                    whatever.chiffre2.Text = chiffre1d
                    whatever.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Larger-first ordering, so the subtraction is shown with a non-negative
                    ' difference.
                    If chiffre2g > chiffre1d Then
                        whatever.chiffre1.Text = chiffre2g
                        whatever.chiffre2.Text = chiffre1d
                    Else
                        whatever.chiffre1.Text = chiffre1d
                        whatever.chiffre2.Text = chiffre2g
                    End If
                    whatever.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    ' Coin flip between 1 and 2 for operand order, as in the first display block.
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        whatever.chiffre1.Text = chiffre2g
                        whatever.chiffre2.Text = chiffre1d
                    Else
                        whatever.chiffre1.Text = chiffre1d
                        whatever.chiffre2.Text = chiffre2g
                    End If
                    whatever.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        whatever.chiffre1.Text = chiffre2g
                        whatever.chiffre2.Text = chiffre1d
                    Else
                        whatever.chiffre1.Text = chiffre1d
                        whatever.chiffre2.Text = chiffre2g
                    End If
                    whatever.signe1.Text = ":"

                End If
                ' Row two uses the neighbour found to the left.
                If trd2 = 1 Then
                    If operation = 1 Then

                        whatever.chiffre3.Text = chiffre3d
                        whatever.chiffre4.Text = chiffre1g
                        whatever.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            whatever.chiffre3.Text = chiffre3d
                            whatever.chiffre4.Text = chiffre1g
                        Else
                            whatever.chiffre3.Text = chiffre1g
                            whatever.chiffre4.Text = chiffre3d
                        End If
                        whatever.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd) + 1)
                        If mul = 1 Then
                            whatever.chiffre3.Text = chiffre3d
                            whatever.chiffre4.Text = chiffre1g
                        Else
                            whatever.chiffre3.Text = chiffre1g
                            whatever.chiffre4.Text = chiffre3d
                        End If
                        whatever.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            whatever.chiffre3.Text = chiffre3d
                            whatever.chiffre4.Text = chiffre1g
                        Else
                            whatever.chiffre3.Text = chiffre1g
                            whatever.chiffre4.Text = chiffre3d
                        End If
                        whatever.signe2.Text = ":"

                    End If
                End If 'fin du if triangle de gauche
                ' Row three uses the neighbour above, with chiffre4b paired against chiffre1h as
                ' in the first block.
                If trh2 = 1 Then
                    If operation = 1 Then

                        whatever.chiffre5.Text = chiffre4b
                        whatever.chiffre6.Text = chiffre1h
                        whatever.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            whatever.chiffre5.Text = chiffre4b
                            whatever.chiffre6.Text = chiffre1h
                        Else
                            whatever.chiffre5.Text = chiffre1h
                            whatever.chiffre6.Text = chiffre4b
                        End If
                        whatever.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd) + 1)
                        If mul = 1 Then
                            whatever.chiffre5.Text = chiffre4b
                            whatever.chiffre6.Text = chiffre1h
                        Else
                            whatever.chiffre5.Text = chiffre1h
                            whatever.chiffre6.Text = chiffre4b
                        End If
                        whatever.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            whatever.chiffre5.Text = chiffre4b
                            whatever.chiffre6.Text = chiffre1h
                        Else
                            whatever.chiffre5.Text = chiffre1h
                            whatever.chiffre6.Text = chiffre4b
                        End If
                        whatever.signe3.Text = ":"
                    End If

                End If 'fin du if triangle du haut
                ' A missing left neighbour turns row two into "/" placeholders and disables its
                ' result box.
                If trd2 = 0 Then
                    whatever.chiffre3.Text = "/"
                    whatever.chiffre4.Text = "/"
                    whatever.resultat2.Text = "/"
                    whatever.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    whatever.chiffre5.Text = "/"
                    whatever.chiffre6.Text = "/"
                    whatever.resultat3.Text = "/"
                    whatever.resultat3.Enabled = False
                End If
                ' Total is disabled only when both extra rows are absent.
                If trd2 = 0 And trh2 = 0 Then
                    whatever.total.Text = "/"
                    whatever.total.Enabled = False
                End If

                ' Multiplier prefixes follow the same rules as in the first display block.
                If chiffremultiple = 1 Then
                    whatever.m1.Text = nombrechiffre & " x"
                    whatever.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        whatever.m3.Text = nombrechiffre & " x"
                        whatever.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        whatever.m5.Text = nombrechiffre & " x"
                        whatever.m6.Text = nombrechiffre & " x"
                    End If


                End If
            End If 'fin du if trg2 = 1
        End If 'fin du if trg1 = 0


        '/////////////////////// si la tige de gauche et la tige du milieu sont vides
        '////////////////// on teste la tige de droite/////////////////////////////////

        If trg1 = 0 And trg2 = 0 Then
            ' Third placement: the piece is matched against a spot 53 pixels below a placed anchor
            ' in the same column, using the anchor's b side.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And _
                                triangle30_2.Top < socle1.Top - triangle1_1.Height Then

                                ' The "b" suffix reads the anchor's side that faces the piece now
                                ' sitting under it.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                Call couleur_triangle() 'détection de la couleur

                                'le triangle 5 a une couleur définie
                                If triangle30_2.Top - ctrl.Top - 53 <= 10 And _
                                    triangle30_2.Top - ctrl.Top - 53 >= -10 And _
                                             triangle30_2.Left - ctrl.Left <= 10 And _
                                             triangle30_2.Left - ctrl.Left >= -10 Then

                                    ' The test above accepts the piece when Top - anchor Top - 53
                                    ' and the Left difference both lie within ±10. For example, an
                                    ' anchor at Top 100, Left 40 and the piece at Top 160, Left 45
                                    ' gives 7 and 5, so the piece snaps to 153, 40.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"

                                        Call chiffrage() 'fournit le chiffre
                                        chiffre2b = chiffreb

                                        ' Moving the piece onto the exact offset lets the
                                        ' side-neighbour passes use exact equality.
                                        triangle30_2.Top = ctrl.Top + 53
                                        triangle30_2.Left = ctrl.Left

                                        triangle30_2.Enabled = False


                                        ' trg3 gates the side passes and the third display block.
                                        ' It also keeps the final home-return step below from
                                        ' running.
                                        trg3 = 1

                                    Else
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

            ' Looks for a placed piece exactly 30 pixels left, reading its d side, with codes 1 or
            ' 4 accepted.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle() 'détection de la couleur

                                    ' For example, a piece snapped to Left 40 matches only a
                                    ' neighbour at Left 10 on the same Top.
                                    If triangle30_2.Left - 30 = ctrl2.Left And _
                                        triangle30_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            Call chiffrage()
                                            ' Reuses chiffre3d, which only one of the placement
                                            ' blocks can fill during a given release.
                                            chiffre3d = chiffred

                                            'permet de savoir si le triangle äuche est présent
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
            ' Looks for a placed piece exactly 30 pixels right, reading its g side, with codes 3
            ' or 4 accepted.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    Call couleur_triangle() 'détection de la couleur

                                    ' Exact-offset match, as in the other neighbour passes.
                                    If triangle30_2.Left + 30 = ctrl3.Left And _
                                        triangle30_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            Call chiffrage()
                                            ' Kept in chiffre4g and paired with chiffre1d in row
                                            ' three.
                                            chiffre4g = chiffreg

                                            trh3 = 1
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

            ' The same overlap rejection against placed even-numbered pieces runs once more for
            ' this placement.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle30_2.Top = ctrl4.Top And _
                                    triangle30_2.Left = ctrl4.Left And _
                                    ctrl4.Name <> "triangle30_2" Then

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

            ' The display rows here are the anchor above with chiffre1h, the left neighbour with
            ' chiffre1g, and the right neighbour with chiffre1d.
            If trg3 = 1 Then
                Dim whatever As New calculseul
                whatever.Show()

                If operation = 1 Then

                    whatever.chiffre1.Text = chiffre2b
                    whatever.chiffre2.Text = chiffre1h
                    whatever.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Larger-first ordering, as in the other subtraction and division cases.
                    If chiffre2b > chiffre1h Then
                        whatever.chiffre1.Text = chiffre2b
                        whatever.chiffre2.Text = chiffre1h
                    Else
                        whatever.chiffre1.Text = chiffre1h
                        whatever.chiffre2.Text = chiffre2b
                    End If
                    whatever.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        whatever.chiffre1.Text = chiffre2b
                        whatever.chiffre2.Text = chiffre1h
                    Else
                        whatever.chiffre1.Text = chiffre1h
                        whatever.chiffre2.Text = chiffre2b
                    End If
                    whatever.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        whatever.chiffre1.Text = chiffre2b
                        whatever.chiffre2.Text = chiffre1h
                    Else
                        whatever.chiffre1.Text = chiffre1h
                        whatever.chiffre2.Text = chiffre2b
                    End If
                    whatever.signe1.Text = ":"

                End If
                ' Row two is filled only when a neighbour was found on the left.
                If trd3 = 1 Then
                    If operation = 1 Then

                        whatever.chiffre3.Text = chiffre3d
                        whatever.chiffre4.Text = chiffre1g
                        whatever.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            whatever.chiffre3.Text = chiffre3d
                            whatever.chiffre4.Text = chiffre1g
                        Else
                            whatever.chiffre3.Text = chiffre1g
                            whatever.chiffre4.Text = chiffre3d
                        End If
                        whatever.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd) + 1)
                        If mul = 1 Then
                            whatever.chiffre3.Text = chiffre3d
                            whatever.chiffre4.Text = chiffre1g
                        Else
                            whatever.chiffre3.Text = chiffre1g
                            whatever.chiffre4.Text = chiffre3d
                        End If
                        whatever.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            whatever.chiffre3.Text = chiffre3d
                            whatever.chiffre4.Text = chiffre1g
                        Else
                            whatever.chiffre3.Text = chiffre1g
                            whatever.chiffre4.Text = chiffre3d
                        End If
                        whatever.signe2.Text = ":"

                    End If
                End If 'fin du if triangle de gauche
                ' Row three is filled only when a neighbour was found on the right.
                If trh3 = 1 Then
                    If operation = 1 Then

                        whatever.chiffre5.Text = chiffre4g
                        whatever.chiffre6.Text = chiffre1d
                        whatever.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            whatever.chiffre5.Text = chiffre4g
                            whatever.chiffre6.Text = chiffre1d
                        Else
                            whatever.chiffre5.Text = chiffre1d
                            whatever.chiffre6.Text = chiffre4g
                        End If
                        whatever.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd) + 1)
                        If mul = 1 Then
                            whatever.chiffre5.Text = chiffre4g
                            whatever.chiffre6.Text = chiffre1d
                        Else
                            whatever.chiffre5.Text = chiffre1d
                            whatever.chiffre6.Text = chiffre4g
                        End If
                        whatever.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            whatever.chiffre5.Text = chiffre4g
                            whatever.chiffre6.Text = chiffre1d
                        Else
                            whatever.chiffre5.Text = chiffre1d
                            whatever.chiffre6.Text = chiffre4g
                        End If
                        whatever.signe3.Text = ":"
                    End If

                End If 'fin du if triangle du haut
                ' A missing neighbour row gets "/" placeholders and a disabled result box.
                If trd3 = 0 Then
                    whatever.chiffre3.Text = "/"
                    whatever.chiffre4.Text = "/"
                    whatever.resultat2.Text = "/"
                    whatever.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    whatever.chiffre5.Text = "/"
                    whatever.chiffre6.Text = "/"
                    whatever.resultat3.Text = "/"
                    whatever.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    whatever.total.Text = "/"
                    whatever.total.Enabled = False
                End If

                ' The multiplier prefix applies to row one and only to the rows that exist.
                If chiffremultiple = 1 Then
                    whatever.m1.Text = nombrechiffre & " x"
                    whatever.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        whatever.m3.Text = nombrechiffre & " x"
                        whatever.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        whatever.m5.Text = nombrechiffre & " x"
                        whatever.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If 'fin du if trg3 = 1
        End If 'fin si trg1=0 et trg2 = 0

        ' When no placement matched, the piece returns to triangle30_1's position. Enabled is not
        ' touched here because the piece was never disabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle30_2.Top = triangle30_1.Top
            triangle30_2.Left = triangle30_1.Left
        End If


        '/////remplacer les chiffres par des triangles
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter grows by one per accepted placement. Every rejection exits earlier, so
            ' rejected drops never reach this step, and compteur shows the running count.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
