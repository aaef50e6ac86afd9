' Handles the release of the draggable tile triangle32_1 inside Panel1: it tries to snap the tile
' against a tile already placed there, checks the colour of each touching neighbour and any
' overlap, and on success opens a calculseul form with up to three arithmetic rows. Tiles are
' found by building names such as "triangle5_2" and scanning Panel1.Controls, and a tile with
' Enabled = False counts as placed. Three anchor rules are tried in a fixed order and recorded in
' trg1, trg2 and trg3. Each rule is followed by a side-neighbour pass, a below-neighbour pass and
' an overlap pass, and any of these can send the tile back to triangle32_2's position. Colours and
' numbers pass through the shared fields couleur1, couleur, chiffre and chiffred/chiffreg/chiffreh
' around calls to couleur_triangle and chiffrage, and the operation field chooses the sign.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle32_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle32_1.MouseUpEvent


        ' Right button: hides this tile and brings triangle32_2 to the front in its place. The
        ' placement checks below do not run afterwards.
        If e.button = 2 Then
            triangle32_1.Visible = False
            triangle32_2.Visible = True
            triangle32_2.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown. Any other non-right button still runs the
        ' placement logic below but leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags start at zero on every release so that a result from an earlier drop
        ' cannot leak into this one. trg1, trg2 and trg3 say which anchor rule snapped the tile.
        ' trd* and trh* say whether a second or third neighbour was found, and they decide which
        ' rows of the calculseul form get numbers and which get "/".
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own values for its three sides, fixed at 1. Each row of the
        ' exercise pairs one of them with the number read from the neighbour touching that side.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1b = 1
        ' First anchor rule: look for a placed tile about 30 px to the left of this one. Only
        ' names ending in _2, _4 or _6 are candidates, so 61 × 3 = 183 names are built. For each
        ' name the whole Panel1.Controls collection is searched.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' For a = 17 and b = 4 the name is "triangle17_4". A name with no matching control
                ' simply finds nothing.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed tiles count as anchors, and only if their Top lies more than
                        ' one tile height (triangle1_1.Height) above the Top of socle1.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-letter prefix "triangle" and keeps
                            ' the rest; 12 is only a maximum length. So "triangle17_4" gives
                            ' "coul17_4d". couleur_triangle is then called, and couleur is tested
                            ' after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop is accepted if the tile lies within ±10 px of the spot 30
                            ' px right of the anchor on both axes. Example: anchor at Left 100,
                            ' Top 200 and tile dropped at Left 135, Top 195: 135 − 130 = 5 and 195
                            ' − 200 = −5, so it matches and the tile snaps to Left 130, Top 200.
                            If triangle32_1.Top - ctrl.Top <= 10 And triangle32_1.Top - ctrl.Top >= -10 And triangle32_1.Left - (ctrl.Left + 30) <= 10 And triangle32_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only colour values 2 and 4 are accepted on this contact. Any
                                ' other value rejects the drop.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffre is set to the same name as couleur1 before chiffrage
                                    ' is called, and the result is read from chiffred. It becomes
                                    ' the first operand of row 1 and is paired with chiffre1g.
                                    chiffre2d = chiffred
                                    triangle32_1.Top = ctrl.Top
                                    triangle32_1.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, so later passes and
                                    ' later drops of other tiles treat it as fixed.
                                    triangle32_1.Enabled = False

                                    ' The scan does not stop here. Later candidates are compared
                                    ' against the snapped position, and a later anchor with a
                                    ' rejected colour still sends the tile home.
                                    trg1 = 1

                                Else
                                    ' A wrong colour sends the tile back to triangle32_2's
                                    ' position and leaves the method. No form opens and the
                                    ' counter does not change.
                                    triangle32_1.Top = triangle32_2.Top
                                    triangle32_1.Left = triangle32_2.Left

                                    Exit Sub

                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The tile now has an exact position, so this pass uses exact equality to find a placed
        ' tile directly to its right. Example: tile snapped at Left 130, Top 200 → neighbour at
        ' Left 160, Top 200.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the neighbour's "g" entry is looked up, the side facing
                                ' this tile. The first pass used the anchor's "d" entry.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle32_1.Left + 30 = ctrl2.Left And triangle32_1.Top = ctrl2.Top Then
                                    ' Colour values 3 and 4 are accepted on this side. Anything
                                    ' else undoes the placement.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        'savoir sur quelle position est le chiffre
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle32_1.Top = triangle32_2.Top
                                        triangle32_1.Left = triangle32_2.Left
                                        ' Enabled goes back to True because the scans treat only
                                        ' disabled tiles as placed. Leaving it False would keep a
                                        ' tile at the home position that counts as placed.
                                        triangle32_1.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third pass: look for a placed tile exactly 53 px below with the same Left. Example: tile
        ' at Top 200 → neighbour at Top 253. Its "h" entry must have colour 1 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle32_1.Top + 53 = ctrl3.Top And triangle32_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h becomes the neighbour's operand for row 3 and
                                        ' is paired with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle32_1.Top = triangle32_2.Top
                                        triangle32_1.Left = triangle32_2.Left
                                        triangle32_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check: tiles with odd suffixes _1, _3 and _5 that sit at exactly the same Top
        ' and Left reject the drop. triangle32_1 is itself an odd-suffixed name and was just
        ' disabled, so it is excluded by name. Otherwise it would always collide with itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle32_1.Top = ctrl4.Top And triangle32_1.Left = ctrl4.Left And ctrl4.Name <> "triangle32_1" Then
                                triangle32_1.Enabled = True
                                triangle32_1.Top = triangle32_2.Top
                                triangle32_1.Left = triangle32_2.Left
                                triangle32_1.Enabled = True
                                Exit Sub

                            End If

                        End If
                    End If
                Next

            Next
        Next
        If trg1 = 1 Then

            ' A new calculseul form is created and shown on every successful drop. Its fields are
            ' filled after Show.
            Dim formcalculseul As New calculseul
            formcalculseul.Show()

            ' operation 1 to 4 selects "+", "-", "x" and ":". For addition the neighbour's number
            ' always comes first.
            If operation = 1 Then
                formcalculseul.chiffre1.Text = chiffre2d
                formcalculseul.chiffre2.Text = chiffre1g
                formcalculseul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the greater value first under >. Example: chiffre2d = 7 and
                ' chiffre1g = 1 gives "7 - 1". On a tie the else branch puts chiffre1g first,
                ' which shows the same numbers.
                If chiffre2d > chiffre1g Then
                    formcalculseul.chiffre1.Text = chiffre2d
                    formcalculseul.chiffre2.Text = chiffre1g

                Else
                    formcalculseul.chiffre1.Text = chiffre1g
                    formcalculseul.chiffre2.Text = chiffre2d


                End If
                formcalculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. This picks one of the two operand orders at random, each with the same
                ' chance. Randomize reseeds before each draw.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    formcalculseul.chiffre1.Text = chiffre2d
                    formcalculseul.chiffre2.Text = chiffre1g
                Else

                    formcalculseul.chiffre1.Text = chiffre1g
                    formcalculseul.chiffre2.Text = chiffre2d
                End If
                formcalculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same ordering as subtraction, greater value first.
                If chiffre2d > chiffre1g Then
                    formcalculseul.chiffre1.Text = chiffre2d
                    formcalculseul.chiffre2.Text = chiffre1g


                Else
                    formcalculseul.chiffre1.Text = chiffre1g
                    formcalculseul.chiffre2.Text = chiffre2d
                End If
                formcalculseul.signe1.Text = ":"

            End If

            ' Row 2 is filled only if the side neighbour was found. It follows the same
            ' per-operation ordering as row 1, with chiffre3g against chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    formcalculseul.chiffre3.Text = chiffre3g
                    formcalculseul.chiffre4.Text = chiffre1d
                    formcalculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        formcalculseul.chiffre3.Text = chiffre3g
                        formcalculseul.chiffre4.Text = chiffre1d


                    Else
                        formcalculseul.chiffre3.Text = chiffre1d
                        formcalculseul.chiffre4.Text = chiffre3g

                    End If
                    formcalculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        formcalculseul.chiffre3.Text = chiffre3g
                        formcalculseul.chiffre4.Text = chiffre1d
                    Else
                        formcalculseul.chiffre3.Text = chiffre1d
                        formcalculseul.chiffre4.Text = chiffre3g

                    End If
                    formcalculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        formcalculseul.chiffre3.Text = chiffre3g
                        formcalculseul.chiffre4.Text = chiffre1d
                    Else
                        formcalculseul.chiffre3.Text = chiffre1d
                        formcalculseul.chiffre4.Text = chiffre3g


                    End If
                    formcalculseul.signe2.Text = ":"


                End If

            End If

            ' Row 3 is filled only if the neighbour below was found, with chiffre4h against
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    formcalculseul.chiffre5.Text = chiffre4h
                    formcalculseul.chiffre6.Text = chiffre1b
                    formcalculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        formcalculseul.chiffre5.Text = chiffre4h
                        formcalculseul.chiffre6.Text = chiffre1b

                    Else
                        formcalculseul.chiffre5.Text = chiffre1b
                        formcalculseul.chiffre6.Text = chiffre4h


                    End If
                    formcalculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        formcalculseul.chiffre5.Text = chiffre4h
                        formcalculseul.chiffre6.Text = chiffre1b
                    Else
                        formcalculseul.chiffre5.Text = chiffre1b
                        formcalculseul.chiffre6.Text = chiffre4h

                    End If
                    formcalculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        formcalculseul.chiffre5.Text = chiffre4h
                        formcalculseul.chiffre6.Text = chiffre1b


                    Else
                        formcalculseul.chiffre5.Text = chiffre1b
                        formcalculseul.chiffre6.Text = chiffre4h

                    End If
                    formcalculseul.signe3.Text = ":"
                End If

            End If
            ' A row with no neighbour shows "/" in its operands and result, and its result box is
            ' disabled, so only the rows found can be answered.
            If trd1 = 0 Then
                formcalculseul.chiffre3.Text = "/"
                formcalculseul.chiffre4.Text = "/"
                formcalculseul.resultat2.Text = "/"
                formcalculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                formcalculseul.chiffre5.Text = "/"
                formcalculseul.chiffre6.Text = "/"
                formcalculseul.resultat3.Text = "/"
                formcalculseul.resultat3.Enabled = False
            End If

            ' The total box is disabled only when row 1 is the only row in use.
            If trd1 = 0 And trh1 = 0 Then
                formcalculseul.total.Text = "/"
                formcalculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand of a filled row gets a "nombrechiffre x"
            ' prefix label. Rows shown as "/" get none.
            If chiffremultiple = 1 Then

                formcalculseul.m1.Text = nombrechiffre & " x"
                formcalculseul.m2.Text = nombrechiffre & " x"

                ' In a single-line If, every statement after Then that is joined by ":" belongs to
                ' the If, so m3 and m4 are set together or not at all.
                If trd1 = 1 Then formcalculseul.m3.Text = nombrechiffre & " x" : formcalculseul.m4.Text = nombrechiffre & " x"
                If trh1 = 1 Then formcalculseul.m5.Text = nombrechiffre & " x" : formcalculseul.m6.Text = nombrechiffre & " x"
            End If

        End If
        ' Second anchor rule, tried only when the first did not snap: look for a placed tile about
        ' 30 px to the right. It mirrors the first rule, using the anchor's "g" entry and colours
        ' 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: anchor at Left 200, Top 100 and tile dropped at Left
                                ' 165, Top 108: 165 − 170 = −5 and 8 lie within ±10, so the tile
                                ' snaps to Left 170, Top 100.
                                If triangle32_1.Top - ctrl.Top <= 10 And triangle32_1.Top - ctrl.Top >= -10 And triangle32_1.Left - (ctrl.Left - 30) <= 10 And triangle32_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g becomes row 1's neighbour operand and is
                                        ' paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle32_1.Top = ctrl.Top
                                        triangle32_1.Left = ctrl.Left - 30
                                        triangle32_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this branch, and this method
                                        ' never clears or reads it.
                                        gauche = 1
                                    Else
                                        triangle32_1.Top = triangle32_2.Top
                                        triangle32_1.Left = triangle32_2.Left

                                        Exit Sub


                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the anchor on the right, the side pass looks for a tile exactly 30 px to the
            ' left. It reads that tile's "d" entry and accepts colours 2 or 4.
            If trg2 = 1 Then


                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle32_1.Left - 30 = ctrl2.Left And triangle32_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            'savoir sur quelle position est le chiffre
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle32_1.Top = triangle32_2.Top
                                            triangle32_1.Left = triangle32_2.Left
                                            triangle32_1.Enabled = True
                                            Exit Sub


                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The neighbour below is checked as in the first rule, 53 px down with the same Left,
            ' and feeds chiffre4h and row 3.
            If trg2 = 1 Then


                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle32_1.Top + 53 = ctrl3.Top And triangle32_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle32_1.Top = triangle32_2.Top
                                            triangle32_1.Left = triangle32_2.Left
                                            triangle32_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as in the first rule, run after the neighbour passes and before
            ' any form opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle32_1.Top = ctrl4.Top And triangle32_1.Left = ctrl4.Left And ctrl4.Name <> "triangle32_1" Then
                                    triangle32_1.Enabled = True
                                    triangle32_1.Top = triangle32_2.Top
                                    triangle32_1.Left = triangle32_2.Left
                                    triangle32_1.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If
                    Next

                Next
            Next
            ' Builds the form as in the first rule, with chiffre2g against chiffre1d in row 1 and
            ' chiffre3d against chiffre1g in row 2.
            If trg2 = 1 Then

                Dim formcalculseul As New calculseul
                formcalculseul.Show()

                If operation = 1 Then
                    formcalculseul.chiffre1.Text = chiffre2g
                    formcalculseul.chiffre2.Text = chiffre1d
                    formcalculseul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 3 and chiffre1d = 1 gives "3 - 1". If chiffre2g were
                    ' not greater, chiffre1d would come first.
                    If chiffre2g > chiffre1d Then
                        formcalculseul.chiffre1.Text = chiffre2g
                        formcalculseul.chiffre2.Text = chiffre1d

                    Else
                        formcalculseul.chiffre1.Text = chiffre1d
                        formcalculseul.chiffre2.Text = chiffre2g


                    End If
                    formcalculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        formcalculseul.chiffre1.Text = chiffre2g
                        formcalculseul.chiffre2.Text = chiffre1d
                    Else
                        formcalculseul.chiffre1.Text = chiffre1d
                        formcalculseul.chiffre2.Text = chiffre2g

                    End If
                    formcalculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        formcalculseul.chiffre1.Text = chiffre2g
                        formcalculseul.chiffre2.Text = chiffre1d

                    Else
                        formcalculseul.chiffre1.Text = chiffre1d
                        formcalculseul.chiffre2.Text = chiffre2g


                    End If
                    formcalculseul.signe1.Text = ":"

                End If

                ' Row 2 for the second rule uses chiffre3d, the number read from the tile on the
                ' left.
                If trd2 = 1 Then
                    If operation = 1 Then
                        formcalculseul.chiffre3.Text = chiffre3d
                        formcalculseul.chiffre4.Text = chiffre1g
                        formcalculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            formcalculseul.chiffre3.Text = chiffre3d
                            formcalculseul.chiffre4.Text = chiffre1g

                        Else
                            formcalculseul.chiffre3.Text = chiffre1g
                            formcalculseul.chiffre4.Text = chiffre3d


                        End If
                        formcalculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            formcalculseul.chiffre3.Text = chiffre3d
                            formcalculseul.chiffre4.Text = chiffre1g
                        Else
                            formcalculseul.chiffre3.Text = chiffre1g
                            formcalculseul.chiffre4.Text = chiffre3d

                        End If
                        formcalculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            formcalculseul.chiffre3.Text = chiffre3d
                            formcalculseul.chiffre4.Text = chiffre1g

                        Else
                            formcalculseul.chiffre3.Text = chiffre1g
                            formcalculseul.chiffre4.Text = chiffre3d

                        End If
                        formcalculseul.signe2.Text = ":"
                    End If

                End If
                ' Row 3 is filled as in the first rule, from chiffre4h and chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        formcalculseul.chiffre5.Text = chiffre4h
                        formcalculseul.chiffre6.Text = chiffre1b
                        formcalculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            formcalculseul.chiffre5.Text = chiffre4h
                            formcalculseul.chiffre6.Text = chiffre1b

                        Else
                            formcalculseul.chiffre5.Text = chiffre1b
                            formcalculseul.chiffre6.Text = chiffre4h


                        End If
                        formcalculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            formcalculseul.chiffre5.Text = chiffre4h
                            formcalculseul.chiffre6.Text = chiffre1b
                        Else
                            formcalculseul.chiffre5.Text = chiffre1b
                            formcalculseul.chiffre6.Text = chiffre4h

                        End If
                        formcalculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            formcalculseul.chiffre5.Text = chiffre4h
                            formcalculseul.chiffre6.Text = chiffre1b


                        Else
                            formcalculseul.chiffre5.Text = chiffre1b
                            formcalculseul.chiffre6.Text = chiffre4h

                        End If
                        formcalculseul.signe3.Text = ":"
                    End If

                End If
                ' Rows without a neighbour are blanked with "/" and their result boxes disabled,
                ' the same as in the first rule.
                If trd2 = 0 Then
                    formcalculseul.chiffre3.Text = "/"
                    formcalculseul.chiffre4.Text = "/"
                    formcalculseul.resultat2.Text = "/"
                    formcalculseul.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    formcalculseul.chiffre5.Text = "/"
                    formcalculseul.chiffre6.Text = "/"
                    formcalculseul.resultat3.Text = "/"
                    formcalculseul.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    formcalculseul.total.Text = "/"
                    formcalculseul.total.Enabled = False
                End If

                ' Prefix labels for the second rule, following the same single-line If pattern.
                If chiffremultiple = 1 Then

                    formcalculseul.m1.Text = nombrechiffre & " x"
                    formcalculseul.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then formcalculseul.m3.Text = nombrechiffre & " x" : formcalculseul.m4.Text = nombrechiffre & " x"
                    If trh2 = 1 Then formcalculseul.m5.Text = nombrechiffre & " x" : formcalculseul.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If
        ' Third anchor rule, tried only when neither side rule snapped: look for a placed tile
        ' directly below, using its "h" entry with colours 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The tile is accepted when its Top is within ±10 px of 53 px
                                ' above the anchor, with Left within ±10 px. Example: anchor Top
                                ' 300 and tile Top 250: 250 − 300 + 53 = 3, so it snaps to Top
                                ' 247.
                                If triangle32_1.Top - ctrl.Top + 53 <= 10 And triangle32_1.Top - ctrl.Top + 53 >= -10 And triangle32_1.Left - ctrl.Left <= 10 And triangle32_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        'savoir sur quelle position est le chiffre
                                        chiffre2h = chiffreh
                                        triangle32_1.Top = ctrl.Top - 53
                                        triangle32_1.Left = ctrl.Left
                                        triangle32_1.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle32_1.Top = triangle32_2.Top
                                        triangle32_1.Left = triangle32_2.Left

                                        Exit Sub


                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a tile exactly 30 px to the left, using its "d" entry and colours 2 or 4,
            ' and stores chiffre3d.
            If trg3 = 1 Then


                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle32_1.Left - 30 = ctrl2.Left And triangle32_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            'savoir sur quelle position est le chiffre
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle32_1.Top = triangle32_2.Top
                                            triangle32_1.Left = triangle32_2.Left
                                            triangle32_1.Enabled = True
                                            Exit Sub


                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Looks for a tile exactly 30 px to the right, using its "g" entry and colours 3 or 4.
            ' It sets the same trd3 flag as the left-side pass.
            If trg3 = 1 Then


                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle32_1.Left + 30 = ctrl3.Left And triangle32_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle32_1.Top = triangle32_2.Top
                                            triangle32_1.Left = triangle32_2.Left
                                            triangle32_1.Enabled = True
                                            Exit Sub


                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap check for the third rule, the same as in the other two rules.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle32_1.Top = ctrl4.Top And triangle32_1.Left = ctrl4.Left And ctrl4.Name <> "triangle32_1" Then
                                    triangle32_1.Enabled = True
                                    triangle32_1.Top = triangle32_2.Top
                                    triangle32_1.Left = triangle32_2.Left
                                    triangle32_1.Enabled = True
                                    Exit Sub


                                End If

                            End If
                        End If
                    Next

                Next
            Next


            ' Builds the form for the third rule, with chiffre2h against chiffre1b in row 1 and
            ' chiffre3d against chiffre1g in row 2.
            If trg3 = 1 Then

                Dim formcalculseul As New calculseul
                formcalculseul.Show()

                If operation = 1 Then
                    formcalculseul.chiffre1.Text = chiffre2h
                    formcalculseul.chiffre2.Text = chiffre1b
                    formcalculseul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre2h = 1 and chiffre1b = 1 is a tie, so the else branch runs
                    ' and the row reads "1 - 1".
                    If chiffre2h > chiffre1b Then
                        formcalculseul.chiffre1.Text = chiffre2h
                        formcalculseul.chiffre2.Text = chiffre1b

                    Else
                        formcalculseul.chiffre1.Text = chiffre1b
                        formcalculseul.chiffre2.Text = chiffre2h


                    End If
                    formcalculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        formcalculseul.chiffre1.Text = chiffre2h
                        formcalculseul.chiffre2.Text = chiffre1b
                    Else
                        formcalculseul.chiffre1.Text = chiffre1b
                        formcalculseul.chiffre2.Text = chiffre2h

                    End If
                    formcalculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        formcalculseul.chiffre1.Text = chiffre2h
                        formcalculseul.chiffre2.Text = chiffre1b

                    Else
                        formcalculseul.chiffre1.Text = chiffre1b
                        formcalculseul.chiffre2.Text = chiffre2h


                    End If
                    formcalculseul.signe1.Text = ":"

                End If

                ' Row 2 follows the same per-operation ordering as in the other rules, here with
                ' chiffre3d and chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        formcalculseul.chiffre3.Text = chiffre3d
                        formcalculseul.chiffre4.Text = chiffre1g
                        formcalculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            formcalculseul.chiffre3.Text = chiffre3d
                            formcalculseul.chiffre4.Text = chiffre1g

                        Else
                            formcalculseul.chiffre3.Text = chiffre1g
                            formcalculseul.chiffre4.Text = chiffre3d


                        End If
                        formcalculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            formcalculseul.chiffre3.Text = chiffre3d
                            formcalculseul.chiffre4.Text = chiffre1g
                        Else
                            formcalculseul.chiffre3.Text = chiffre1g
                            formcalculseul.chiffre4.Text = chiffre3d

                        End If
                        formcalculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            formcalculseul.chiffre3.Text = chiffre3d
                            formcalculseul.chiffre4.Text = chiffre1g

                        Else
                            formcalculseul.chiffre3.Text = chiffre1g
                            formcalculseul.chiffre4.Text = chiffre3d

                        End If
                        formcalculseul.signe2.Text = ":"
                    End If

                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        formcalculseul.chiffre5.Text = chiffre4h
                        formcalculseul.chiffre6.Text = chiffre1b
                        formcalculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            formcalculseul.chiffre5.Text = chiffre4h
                            formcalculseul.chiffre6.Text = chiffre1b

                        Else
                            formcalculseul.chiffre5.Text = chiffre1b
                            formcalculseul.chiffre6.Text = chiffre4h


                        End If
                        formcalculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            formcalculseul.chiffre5.Text = chiffre4h
                            formcalculseul.chiffre6.Text = chiffre1b
                        Else
                            formcalculseul.chiffre5.Text = chiffre1b
                            formcalculseul.chiffre6.Text = chiffre4h

                        End If
                        formcalculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            formcalculseul.chiffre5.Text = chiffre4h
                            formcalculseul.chiffre6.Text = chiffre1b


                        Else
                            formcalculseul.chiffre5.Text = chiffre1b
                            formcalculseul.chiffre6.Text = chiffre4h

                        End If
                        formcalculseul.signe3.Text = ":"
                    End If

                End If

                ' Rows without a neighbour are blanked with "/" and their result boxes disabled,
                ' as in the other two rules.
                If trd3 = 0 Then
                    formcalculseul.chiffre3.Text = "/"
                    formcalculseul.chiffre4.Text = "/"
                    formcalculseul.resultat2.Text = "/"
                    formcalculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    formcalculseul.chiffre5.Text = "/"
                    formcalculseul.chiffre6.Text = "/"
                    formcalculseul.resultat3.Text = "/"
                    formcalculseul.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    formcalculseul.total.Text = "/"
                    formcalculseul.total.Enabled = False
                End If
                ' Prefix labels for the third rule, following the same single-line If pattern.
                If chiffremultiple = 1 Then

                    formcalculseul.m1.Text = nombrechiffre & " x"
                    formcalculseul.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then formcalculseul.m3.Text = nombrechiffre & " x" : formcalculseul.m4.Text = nombrechiffre & " x"
                    If trh3 = 1 Then formcalculseul.m5.Text = nombrechiffre & " x" : formcalculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' The counter grows once per successful snap, whichever rule matched, and the new value is
        ' shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then


            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
        ' If no rule matched, the tile goes back to triangle32_2's position. It is not disabled,
        ' so it can be dropped again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle32_1.Top = triangle32_2.Top
            triangle32_1.Left = triangle32_2.Left

            Exit Sub


        End If

    End Sub

End Class
