' Decides where a released puzzle piece lands. When it lands beside placed pieces, it opens a
' calculseul exercise form built from their numbers and this piece's own fixed numbers. The
' handler scans every name of the form triangleN_M in Panel1 and treats disabled even-suffix
' pieces as anchors. It tries three snap positions in turn, and the trg, trd and trh flags record
' which attempt placed the piece and which extra neighbours were found. Form-level fields carry
' data between steps: keys are built in couleur1 and chiffre, couleur_triangle and chiffrage are
' called on them, and couleur, chiffred, chiffreg and chiffreh are read right after. The operation
' field then picks the sign and operand order shown in the form, and compteurtriangle counts
' successful placements.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the release of the dragged piece. A secondary click swaps it for triangle59_4.
    ''' Otherwise the drop is tested against placed pieces in a fixed order: 30 pixels right of one,
    ''' 30 pixels left of one, then directly above one. The first attempt that snaps wins, and a
    ''' wrong colour in any attempt sends the piece back.
    ''' </summary>
    Private Sub triangle59_3_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle59_3.MouseUpEvent
        ' Button value 2 hides this piece and shows triangle59_4 in its place. The handler returns
        ' before _mouseDown is touched or any snapping is tried.
        If e.button = 2 Then
            triangle59_3.Visible = False
            triangle59_4.Visible = True
            triangle59_4.BringToFront()
            Exit Sub
        End If
        ' Only a primary release clears _mouseDown. Any button value other than 1 or 2 reaches the
        ' snap logic below with the flag unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are cleared on every release, so a previous drop cannot leave an attempt
        ' or neighbour marked. trg1, trg2 and trg3 record which of the three attempts placed the
        ' piece, and the matching trd and trh flags record whether a second and third neighbour
        ' were found for the exercise rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are numbers belonging to this piece itself, one per side key (g, d, b). They are
        ' paired with the numbers gathered from neighbours when the exercise rows are filled
        ' below.
        chiffre1g = 9
        chiffre1d = 1
        chiffre1b = 3

        ' The first attempt walks names triangle1_2 to triangle61_6 with even suffixes 2, 4 and 6
        ' only. Panel1.Controls is scanned once per name, which makes 61 x 3 = 183 full passes
        ' over the panel.
        For a = 1 To 61 Step 1

            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl As Control In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as anchors, which matches the way the handler
                        ' disables this piece once it snaps. The anchor's Top must also be less
                        ' than socle1.Top minus the height of triangle1_1.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 strips the eight-character prefix "triangle".
                            ' For triangle12_4 it yields 12_4, so couleur1 becomes coul12_4d.
                            ' couleur is tested right after couleur_triangle runs on this key.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' The piece snaps when the drop lies within 10 pixels, in each
                            ' direction, of the spot 30 pixels right of the anchor at the same
                            ' Top. Example: with the anchor at Left 100, Top 200 and a drop at
                            ' Left 135, Top 205, both differences are 5, so the piece moves to
                            ' Left 130, Top 200.
                            If (triangle59_3.Top - ctrl.Top) <= 10 And (triangle59_3.Top - ctrl.Top) >= -10 And (triangle59_3.Left - (ctrl.Left + 30)) <= 10 And (triangle59_3.Left - (ctrl.Left + 30)) >= -10 Then
                                ' Only couleur 2 or 4 is accepted for the anchor's d key. Any
                                ' other value inside the window sends the piece back to
                                ' triangle59_2's position and ends the handler with no form and no
                                ' count.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage runs on the same d key, and chiffred is read right
                                    ' after and kept as chiffre2d for row one of the form.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    triangle59_3.Top = ctrl.Top
                                    triangle59_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. The loops keep
                                    ' running after a snap, so later names are compared against
                                    ' the snapped position rather than the original drop point.
                                    triangle59_3.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle59_3.Top = triangle59_2.Top
                                    triangle59_3.Left = triangle59_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' This is the row-two search for the right-of-anchor case. It looks for a disabled even
        ' piece exactly 30 pixels to the right at the same Top. No tolerance is used because the
        ' piece now sits on the anchor's grid, and the neighbour is read through its g key.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 As Control In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                Call couleur_triangle()
                                If (triangle59_3.Left + 30) = ctrl2.Left And triangle59_3.Top = ctrl2.Top Then
                                    ' For a g key, any couleur from 1 to 4 is accepted. Any other
                                    ' value undoes the snap by re-enabling the piece and returning
                                    ' it to triangle59_2's position.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle59_3.Top = triangle59_2.Top
                                        triangle59_3.Left = triangle59_2.Left
                                        triangle59_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This is the row-three search. It looks for a disabled even piece whose Top is exactly 53
        ' pixels greater at the same Left, read through its h key, and couleur must be 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 As Control In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                Call couleur_triangle()
                                ' Exact equality means a piece 52 or 54 pixels below is not a
                                ' neighbour. Only pieces laid on the 53-pixel step count.
                                If (triangle59_3.Top + 53) = ctrl3.Top And triangle59_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle59_3.Top = triangle59_2.Top
                                        triangle59_3.Left = triangle59_2.Left
                                        triangle59_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' This overlap check walks odd-suffix names 1, 3 and 5, and it runs whether or not the
        ' first attempt snapped. If a disabled odd piece other than this one shares the exact Top
        ' and Left, the piece is re-enabled and sent back. The handler then returns before the
        ' form, the later attempts and the counter.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 As Control In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes this piece. It has an odd suffix itself and
                            ' is disabled after a snap, so without the test it would match its own
                            ' position.
                            If triangle59_3.Top = ctrl4.Top And triangle59_3.Left = ctrl4.Left And ctrl4.Name <> "triangle59_3" Then
                                triangle59_3.Enabled = True

                                triangle59_3.Top = triangle59_2.Top
                                triangle59_3.Left = triangle59_2.Left
                                triangle59_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' This builds a new calculseul form for the right-of-anchor placement. Row one pairs the
        ' anchor's d number, chiffre2d, with this piece's g number, chiffre1g.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul()
            calcul1.Show()

            ' operation picks the sign. Value 1 adds in a fixed order. Values 2 and 4 put
            ' whichever operand compares greater first, so 4 and 9 show as 9 - 4 or 9 : 4. Value 3
            ' multiplies in a random order.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2. Rnd 0.3 gives 1.6, which becomes 1 (the neighbour's number first). Rnd 0.7
                ' gives 2.4, which becomes 2 (this piece's number first).
                Randomize()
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
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If

            ' Row two is filled only when the right neighbour was found. It pairs that neighbour's
            ' g number, chiffre3g, with this piece's d number, using the same sign and ordering
            ' rules as row one.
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

            ' Row three pairs the number from the lower neighbour's h key, chiffre4h, with this
            ' piece's b number, chiffre1b.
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

            ' A row with no neighbour gets "/" in its operands and result, and its result box is
            ' disabled, so only rows backed by a found neighbour can be answered.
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

            ' When only row one exists, the total box is also set to "/" and disabled. It stays
            ' open as soon as one extra row is present.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, operand labels get nombrechiffre followed by " x", for
            ' example "3 x" when nombrechiffre is 3. m1 and m2 are always labelled, and m3 to m6
            ' only for rows that exist.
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

        ' The second attempt runs only when the first did not snap. Its target is 30 pixels left
        ' of an anchor, read through the anchor's g key with any couleur from 1 to 4.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl As Control In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The same ±10 window is used, but centred on ctrl.Left - 30.
                                ' Example: with the anchor at Left 100 and a drop at Left 64, the
                                ' difference is 64 - 70 = -6, so the piece lands at Left 70.
                                If (triangle59_3.Top - ctrl.Top) <= 10 And (triangle59_3.Top - ctrl.Top) >= -10 And (triangle59_3.Left - (ctrl.Left - 30)) <= 10 And (triangle59_3.Left - (ctrl.Left - 30)) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle59_3.Top = ctrl.Top
                                        triangle59_3.Left = ctrl.Left - 30
                                        triangle59_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this left-of-anchor attempt.
                                        gauche = 1
                                    Else
                                        triangle59_3.Top = triangle59_2.Top
                                        triangle59_3.Left = triangle59_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The row-two search for the left placement looks for a disabled even piece exactly 30
            ' pixels to the left through its d key. It requires couleur 2 or 4 and stores
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 As Control In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()
                                    If (triangle59_3.Left - 30) = ctrl2.Left And triangle59_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle59_3.Top = triangle59_2.Top
                                            triangle59_3.Left = triangle59_2.Left
                                            triangle59_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The below-neighbour search matches the first attempt's: Top exactly 53 greater, same
            ' Left, h key, and couleur 3 or 4. It writes the shared chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 As Control In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    Call couleur_triangle()
                                    If (triangle59_3.Top + 53) = ctrl3.Top And triangle59_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle59_3.Top = triangle59_2.Top
                                            triangle59_3.Left = triangle59_2.Left
                                            triangle59_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The overlap check is repeated for the left placement with the same early return.
            ' Like the first one, it also runs when this attempt did not snap.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 As Control In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle59_3.Top = ctrl4.Top And triangle59_3.Left = ctrl4.Left And ctrl4.Name <> "triangle59_3" Then
                                    triangle59_3.Enabled = True

                                    triangle59_3.Top = triangle59_2.Top
                                    triangle59_3.Left = triangle59_2.Left
                                    triangle59_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This is the form for the left-of-anchor case. Row one pairs the anchor's g number,
            ' chiffre2g, with this piece's d number, chiffre1d, mirroring the right-of-anchor
            ' pairing.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul()
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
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

                ' Row two pairs the left neighbour's d number, chiffre3d, with this piece's g
                ' number, chiffre1g.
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

                ' Row three uses the same lower-neighbour pairing as the first attempt: chiffre4h
                ' against chiffre1b.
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

                ' Missing rows are greyed out with "/" exactly as in the first form.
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

                ' The nombrechiffre prefixes follow the same rule: m1 and m2 always, and the later
                ' pairs only for rows found.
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
        ' The third attempt runs only when neither side snap worked. It places the piece 53 pixels
        ' above an anchor, read through the anchor's h key, and needs couleur 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl As Control In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                ' Adding 53 measures the offset from the spot 53 pixels above the
                                ' anchor. Example: with the anchor at Top 300 and a drop at Top
                                ' 250, (250 - 300) + 53 = 3, which is inside ±10. The piece then
                                ' moves to Top 247 at the anchor's Left.
                                If (triangle59_3.Top - ctrl.Top) + 53 <= 10 And (triangle59_3.Top - ctrl.Top) + 53 >= -10 And (triangle59_3.Left - ctrl.Left) <= 10 And (triangle59_3.Left - ctrl.Left) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        triangle59_3.Top = ctrl.Top - 53
                                        triangle59_3.Left = ctrl.Left
                                        triangle59_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle59_3.Top = triangle59_2.Top
                                        triangle59_3.Left = triangle59_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The left-neighbour search follows the second attempt's rule: exactly 30 pixels left,
            ' d key, and couleur 2 or 4. It stores chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 As Control In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()
                                    If (triangle59_3.Left - 30) = ctrl2.Left And triangle59_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle59_3.Top = triangle59_2.Top
                                            triangle59_3.Left = triangle59_2.Left
                                            triangle59_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A further search looks exactly 30 pixels to the right through that piece's g key.
            ' Any couleur from 1 to 4 is accepted, and a rejected value undoes the snap and
            ' re-enables the piece.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 As Control In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    Call couleur_triangle()
                                    If (triangle59_3.Left + 30) = ctrl3.Left And triangle59_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle59_3.Top = triangle59_2.Top
                                            triangle59_3.Left = triangle59_2.Left
                                            triangle59_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The same overlap check on odd-suffix names follows, with the same early return
            ' before the form and the counter.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 As Control In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle59_3.Top = ctrl4.Top And triangle59_3.Left = ctrl4.Left And ctrl4.Name <> "triangle59_3" Then
                                    triangle59_3.Enabled = True

                                    triangle59_3.Top = triangle59_2.Top
                                    triangle59_3.Left = triangle59_2.Left
                                    triangle59_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This is the form for the above-anchor case. Row one pairs the anchor's h number,
            ' chiffre2h, with this piece's b number, chiffre1b.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul()
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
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

                ' Row two uses the left-neighbour pairing of chiffre3d against chiffre1g, with the
                ' same ordering rules.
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

                ' Row three is filled only when trh3 is 1, pairing chiffre4h with chiffre1b.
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

                ' As in the other forms, a row without its flag is filled with "/" and its result
                ' box disabled.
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

                ' The multiple-prefix labels follow the same rule as in the other two forms.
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

        ' One successful snap, whichever attempt made it, adds exactly one to compteurtriangle,
        ' and compteur shows the new value. The early returns above skip this step, so rejected or
        ' overlapping drops are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If


        ' When no attempt snapped, the piece returns to triangle59_2's position. Its Enabled state
        ' is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle59_3.Top = triangle59_2.Top
            triangle59_3.Left = triangle59_2.Left
        End If

    End Sub

End Class
