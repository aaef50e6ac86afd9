' Handles the release of the draggable triangle triangle6_2 on a board of placed triangles in
' Panel1. It decides whether the piece snaps next to a placed piece, then opens a calculation
' form. Three placement attempts run in order: to the right of a placed piece, to its left, then
' below it, and each later attempt runs only if the earlier ones did not snap. Each attempt scans
' controls named "triangle<n>_<m>", calls couleur_triangle and chiffrage with a "coul" key built
' from the name, reads the couleur and chiffre values afterwards, and records success in the
' trg/trd/trh flags. Those flags choose which of the three rows of a new calculseul form get
' operands and an operator picked by Module2.operation; a rejected drop returns the piece to
' triangle6_1's position and a successful one increments Module2.compteurtriangle.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over triangle6_2, and all the position tests below compare
    ''' against where the piece was dropped at this moment. Every rejection path ends with Exit Sub,
    ''' so the form and the counter at the end are reached only when no rejection fired.
    ''' </summary>
    Private Sub triangle6_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle6_2.MouseUpEvent

        ' Button value 2 swaps this piece for triangle6_3 and leaves before any snapping or flag
        ' reset, so the previous drop's flags stay as they were.
        If e.button = 2 Then

            Me.triangle6_2.Visible = False
            Me.triangle6_3.Visible = True

            triangle6_3.BringToFront()
            Exit Sub

        End If


        ' Only a left release clears _mouseDown; any other button that reaches here leaves it
        ' unchanged but still runs the placement logic.
        If e.button = 1 Then _mouseDown = False

        Module2.trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed operands of the moving piece, one per side: in the form rows, chiffre1g is paired
        ' with a neighbour's d-side value, chiffre1d with a g-side value and chiffre1h with a
        ' b-side value.
        chiffre1g = 5
        chiffre1d = 8
        chiffre1h = 8

        ' Only odd suffixes 1, 3 and 5 are scanned for snap targets, so triangle6_2 itself (suffix
        ' 2) is never compared against its own position here; each of the 183 built names costs a
        ' full pass over Panel1.Controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                ' Module2.triangle holds the current name and is also the source for the key built
                ' below.
                Module2.triangle = "triangle" & a & "_" & b
                For Each Ctrl In Panel1.Controls
                    If Ctrl.Name = Module2.triangle Then

                        ' Disabled controls count as already placed; the second test accepts the
                        ' drop only while the piece's top lies higher than socle1's top by more
                        ' than triangle1_1's height.
                        If Ctrl.Enabled = False And triangle6_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' "triangle12_3" gives the key "coul12_3d"; the trailing letter picks
                            ' the side being tested (d here, g and b in the other searches).
                            Module2.couleur1 = "coul" & Mid(Module2.triangle, 9, 12) & "d"

                            ' couleur_triangle must run after couleur1 is set, because the test
                            ' below reads Module2.couleur right after this call.
                            couleur_triangle()

                            ' Snap window: the piece must be within 10 pixels, on both axes, of
                            ' the slot 30 pixels right of the placed piece. Example: placed at Top
                            ' 200, Left 100 gives slot (200, 130); a drop at (205, 137) differs by
                            ' 5 and 7 and is accepted, while a drop at (215, 130) differs by 15
                            ' and is not.
                            If triangle6_2.Top - Ctrl.Top <= 10 And triangle6_2.Top - Ctrl.Top >= -10 And triangle6_2.Left - (Ctrl.Left + 30) <= 10 And triangle6_2.Left - (Ctrl.Left + 30) >= -10 Then

                                ' Only couleur values 1 or 4 allow attaching to this side; any
                                ' other value for a piece within range cancels the drop.
                                If Module2.couleur = 1 Or Module2.couleur = 4 Then

                                    chiffre = "coul" & Mid(Module2.triangle, 9, 12) & "d"
                                    chiffrage()

                                    ' chiffrage is called with the same key first; its chiffred
                                    ' result becomes the neighbour operand of the first form row.
                                    chiffre2d = chiffred

                                    'position triangle coulissant
                                    triangle6_2.Top = Ctrl.Top
                                    ' Moving to the exact slot lets the later neighbour searches
                                    ' use exact equality instead of a window; disabling the piece
                                    ' marks it as placed.
                                    triangle6_2.Left = Ctrl.Left + 30
                                    triangle6_2.Enabled = False

                                    ' trg1 gates the neighbour searches, the form, and whether the
                                    ' second and third attempts run at all.
                                    trg1 = 1
                                Else
                                    'retour triangle coulissant à la position d'origine
                                    triangle6_2.Top = triangle6_1.Top
                                    triangle6_2.Left = triangle6_1.Left

                                    ' Leaving here skips the remaining searches, the form and the
                                    ' counter.
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'RECHERCHE TRIANGLE SELECTIONNE A DROITE

        If Module2.trg1 = 1 Then

            'position triangle fixe

            For c = 1 To 61
                ' With the piece now at an exact slot, this scan looks for another placed piece
                ' exactly 30 pixels further right on the same row, tested through its g-side key.
                For d = 1 To 5 Step 2

                    Module2.triangle2 = "triangle" & c & "_" & d
                    For Each Ctrl2 In Panel1.Controls
                        If Ctrl2.Name = Module2.triangle2 Then

                            If Ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle6_2.Left + 30 = Ctrl2.Left And triangle6_2.Top = Ctrl2.Top Then

                                    ' Values 3 or 4 accept that side; a mismatch undoes the whole
                                    ' placement, sending the piece back to triangle6_1 and
                                    ' re-enabling it so it can be dragged again.
                                    If Module2.couleur = 3 Or Module2.couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        ' chiffre3g feeds the second form row together with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        'retour triangle coulissant à la position d'origine
                                        triangle6_2.Top = triangle6_1.Top
                                        triangle6_2.Left = triangle6_1.Left
                                        triangle6_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'RECHERCHE TRIANGLE SELECTIONNE HAUT

        If Module2.trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2

                    Module2.triangle3 = "triangle" & f & "_" & g
                    For Each Ctrl3 In Panel1.Controls
                        If Ctrl3.Name = Module2.triangle3 Then

                            If Ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' A piece exactly 53 pixels higher at the same Left counts as the
                                ' upper neighbour, tested through its b-side key with accepted
                                ' values 2 or 4.
                                If triangle6_2.Top - 53 = Ctrl3.Top And triangle6_2.Left = Ctrl3.Left Then

                                    If Module2.couleur = 2 Or Module2.couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()

                                        ' chiffre4b feeds the third form row together with
                                        ' chiffre1h.
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else
                                        'retour triangle coulissant à la position d'origine
                                        triangle6_2.Top = triangle6_1.Top
                                        triangle6_2.Left = triangle6_1.Left
                                        triangle6_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'RECHERCHE DES ZONES SELECTIONNEES

        For h = 1 To 61
            ' Even suffixes 2, 4 and 6 are scanned here; if any other disabled one sits at exactly
            ' the same Top and Left, the slot is already taken and the drop is cancelled.
            For i = 2 To 6 Step 2

                Module2.triangle4 = "triangle" & h & "_" & i
                For Each Ctrl4 In Panel1.Controls
                    If Ctrl4.Name = Module2.triangle4 Then

                        If Ctrl4.Enabled = False Then
                            ' The name test is needed because triangle6_2 is itself disabled after
                            ' a snap and would otherwise match its own position.
                            If triangle6_2.Top = Ctrl4.Top And triangle6_2.Left = Ctrl4.Left And Ctrl4.Name <> "triangle6_2" Then

                                triangle6_2.Enabled = True

                                'retour triangle coulissant à la position d'origine
                                triangle6_2.Top = triangle6_1.Top
                                triangle6_2.Left = triangle6_1.Left
                                triangle6_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then


            ' A fresh calculseul form is created and shown for every successful drop; its first
            ' row always gets values, and the other rows only when trd1/trh1 are set.
            Dim calcul As New calculseul
            calcul.Show()

            If Module2.operation = 1 Then

                ' Addition keeps the neighbour's value first.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf Module2.operation = 2 Then

                ' For subtraction the value that compares greater goes first: chiffre2d 3 and
                ' chiffre1g 5 give 5 then 3; equal values take the Else branch, which puts
                ' chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"

            ElseIf Module2.operation = 3 Then

                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2, picking the operand order for multiplication at random; Randomize reseeds
                ' from the system timer first.
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "x"

            ElseIf Module2.operation = 4 Then

                ' Division also puts the greater value first, as subtraction does.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"

            End If

            ' The second and third rows repeat the same four-way choice, with chiffre3g against
            ' chiffre1d and chiffre4b against chiffre1h.
            If trd1 = 1 Then

                If Module2.operation = 1 Then

                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"

                ElseIf Module2.operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"

                ElseIf Module2.operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = "x"

                ElseIf Module2.operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"

                End If

            End If

            If trh1 = 1 Then

                If Module2.operation = 1 Then

                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"

                ElseIf Module2.operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"

                ElseIf Module2.operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h

                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If

                    calcul.signe3.Text = "x"

                ElseIf Module2.operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = ":"

                End If

            End If

            ' Rows with no neighbour are filled with "/" and their result boxes are disabled, so
            ' only the rows actually formed can be answered.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If

            ' The total box is disabled only when neither extra row exists.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of every active row show nombrechiffre
            ' followed by " x".
            If Module2.chiffremultiple = 1 Then

                calcul.m1.Text = Module2.nombrechiffre & " x"
                calcul.m2.Text = Module2.nombrechiffre & " x"

                If trd1 = 1 Then

                    calcul.m3.Text = Module2.nombrechiffre & " x"
                    calcul.m4.Text = Module2.nombrechiffre & " x"

                End If

                If trh1 = 1 Then

                    calcul.m5.Text = Module2.nombrechiffre & " x"
                    calcul.m6.Text = Module2.nombrechiffre & " x"

                End If

            End If

        End If

        ' Second attempt, reached only when no right-side snap happened: the same steps mirrored
        ' so the piece attaches to the left of a placed piece.
        If trg1 = 0 Then

            'RECHERCHE TRIANGLE SELECTIONNE A GAUCHE

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    Module2.triangle = "triangle" & a & "_" & b
                    For Each Ctrl In Panel1.Controls
                        If Ctrl.Name = Module2.triangle Then

                            If Ctrl.Enabled = False And triangle6_2.Top < socle1.Top - triangle1_1.Height Then

                                ' The key now ends in g, testing the placed piece's g side with
                                ' accepted values 3 or 4.
                                Module2.couleur1 = "coul" & Mid(Module2.triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' The slot is 30 pixels left of the placed piece; a placed piece
                                ' at Left 100 gives slot Left 70, accepting drops whose Left is 60
                                ' to 80 and whose Top is within 10 of the placed piece's.
                                If triangle6_2.Top - Ctrl.Top <= 10 And triangle6_2.Top - Ctrl.Top >= -10 And triangle6_2.Left - (Ctrl.Left - 30) <= 10 And triangle6_2.Left - (Ctrl.Left - 30) >= -10 Then

                                    If Module2.couleur = 3 Or Module2.couleur = 4 Then

                                        chiffre = "coul" & Mid(Module2.triangle, 9, 12) & "g"
                                        chiffrage()

                                        ' chiffre2g pairs with chiffre1d, the moving piece's d
                                        ' side, which faces the placed piece in this arrangement.
                                        chiffre2g = chiffreg

                                        triangle6_2.Top = Ctrl.Top
                                        triangle6_2.Left = Ctrl.Left - 30
                                        triangle6_2.Enabled = False

                                        trg2 = 1
                                        ' Besides trg2, this path also sets gauche to 1; no other
                                        ' attempt here changes it.
                                        gauche = 1
                                    Else
                                        'retour triangle coulissant à la position d'origine
                                        triangle6_2.Top = triangle6_1.Top
                                        triangle6_2.Left = triangle6_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'RECHERCHE TRIANGLE SELECTIONNE A DROITE

            If Module2.trg2 = 1 Then

                'position triangle fixe

                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        Module2.triangle2 = "triangle" & c & "_" & d
                        For Each Ctrl2 In Panel1.Controls
                            If Ctrl2.Name = Module2.triangle2 Then

                                If Ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' The further neighbour is looked for 30 pixels left of the
                                    ' snapped piece, through its d-side key with accepted values 1
                                    ' or 4; its value becomes chiffre3d, paired with chiffre1g.
                                    If triangle6_2.Left - 30 = Ctrl2.Left And triangle6_2.Top = Ctrl2.Top Then

                                        If Module2.couleur = 1 Or Module2.couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            'retour triangle coulissant à la position d'origine
                                            triangle6_2.Top = triangle6_1.Top
                                            triangle6_2.Left = triangle6_1.Left
                                            triangle6_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            'RECHERCHE TRIANGLE SELECTIONNE HAUT

            If Module2.trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        Module2.triangle3 = "triangle" & f & "_" & g
                        For Each Ctrl3 In Panel1.Controls
                            If Ctrl3.Name = Module2.triangle3 Then

                                If Ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    ' Upper-neighbour test identical to the first attempt, again
                                    ' storing chiffre4b.
                                    If triangle6_2.Top - 53 = Ctrl3.Top And triangle6_2.Left = Ctrl3.Left Then

                                        If Module2.couleur = 2 Or Module2.couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()

                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            'retour triangle coulissant à la position d'origine
                                            triangle6_2.Top = triangle6_1.Top
                                            triangle6_2.Left = triangle6_1.Left
                                            triangle6_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'RECHERCHE DES ZONES SELECTIONNEES

            For h = 1 To 61
                For i = 2 To 6 Step 2

                    Module2.triangle4 = "triangle" & h & "_" & i
                    For Each Ctrl4 In Panel1.Controls
                        If Ctrl4.Name = Module2.triangle4 Then

                            If Ctrl4.Enabled = False Then
                                ' Same occupied-slot check as in the first attempt, now against
                                ' the slot on the left.
                                If triangle6_2.Top = Ctrl4.Top And triangle6_2.Left = Ctrl4.Left And Ctrl4.Name <> "triangle6_2" Then

                                    triangle6_2.Enabled = True

                                    'retour triangle coulissant à la position d'origine
                                    triangle6_2.Top = triangle6_1.Top
                                    triangle6_2.Left = triangle6_1.Left
                                    triangle6_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form filling follows the first attempt's pattern with the pairs chiffre2g/chiffre1d,
            ' chiffre3d/chiffre1g and chiffre4b/chiffre1h.
            If trg2 = 1 Then


                Dim calcul As New calculseul
                calcul.Show()

                If Module2.operation = 1 Then

                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                ElseIf Module2.operation = 2 Then

                    ' With chiffre2g 2 and chiffre1d 8, 8 compares greater, so the row reads 8
                    ' then 2.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"

                ElseIf Module2.operation = 3 Then

                    Randomize()
                    ' Same 1-or-2 draw as above, taken anew for each multiplication row.
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If

                    calcul.signe1.Text = "x"

                ElseIf Module2.operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"

                End If

                If trd2 = 1 Then

                    If Module2.operation = 1 Then

                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                    ElseIf Module2.operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"

                    ElseIf Module2.operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "x"

                    ElseIf Module2.operation = 4 Then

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

                If trh2 = 1 Then

                    If Module2.operation = 1 Then

                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"

                    ElseIf Module2.operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"

                    ElseIf Module2.operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h

                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If

                        calcul.signe3.Text = "x"

                    ElseIf Module2.operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = ":"

                    End If
                End If

                ' Placeholders and disabled results follow trd2 and trh2 exactly as in the first
                ' form.
                If trd2 = 0 Then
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

                If Module2.chiffremultiple = 1 Then

                    calcul.m1.Text = Module2.nombrechiffre & " x"
                    calcul.m2.Text = Module2.nombrechiffre & " x"

                    If trd2 = 1 Then

                        calcul.m3.Text = Module2.nombrechiffre & " x"
                        calcul.m4.Text = Module2.nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then

                        calcul.m5.Text = Module2.nombrechiffre & " x"
                        calcul.m6.Text = Module2.nombrechiffre & " x"

                    End If

                End If

            End If


        End If

        ' Third attempt, only when neither horizontal snap happened: the piece attaches below a
        ' placed piece.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    Module2.triangle = "triangle" & a & "_" & b
                    For Each Ctrl In Panel1.Controls
                        If Ctrl.Name = Module2.triangle Then

                            If Ctrl.Enabled = False And triangle6_2.Top < socle1.Top - triangle1_1.Height Then

                                ' The b key tests the placed piece's b side, accepted on values 2
                                ' or 4.
                                Module2.couleur1 = "coul" & Mid(Module2.triangle, 9, 12) & "b"

                                couleur_triangle()

                                ' The slot is 53 pixels below the placed piece at the same Left.
                                ' Example: placed at Top 100, Left 100; a drop at Top 160, Left 95
                                ' gives 160 - 100 - 53 = 7 and -5, both within 10, so the piece
                                ' snaps to Top 153, Left 100.
                                If triangle6_2.Top - Ctrl.Top - 53 <= 10 And triangle6_2.Top - Ctrl.Top - 53 >= -10 And triangle6_2.Left - Ctrl.Left <= 10 And triangle6_2.Left - Ctrl.Left >= -10 Then

                                    If Module2.couleur = 2 Or Module2.couleur = 4 Then

                                        chiffre = "coul" & Mid(Module2.triangle, 9, 12) & "b"
                                        chiffrage()

                                        ' chiffre2b pairs with chiffre1h in the first form row.
                                        chiffre2b = chiffreb

                                        triangle6_2.Top = Ctrl.Top + 53
                                        triangle6_2.Left = Ctrl.Left
                                        triangle6_2.Enabled = False

                                        trg3 = 1
                                    Else
                                        'retour triangle coulissant à la position d'origine
                                        triangle6_2.Top = triangle6_1.Top
                                        triangle6_2.Left = triangle6_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'RECHERCHE TRIANGLE SELECTIONNE A DROITE

            If Module2.trg3 = 1 Then

                'position triangle fixe

                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        Module2.triangle2 = "triangle" & c & "_" & d
                        For Each Ctrl2 In Panel1.Controls
                            If Ctrl2.Name = Module2.triangle2 Then

                                If Ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' In this arrangement the neighbour 30 pixels to the left is
                                    ' tested through its d-side key, giving chiffre3d paired with
                                    ' chiffre1g.
                                    If triangle6_2.Left - 30 = Ctrl2.Left And triangle6_2.Top = Ctrl2.Top Then

                                        If Module2.couleur = 1 Or Module2.couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            'retour triangle coulissant à la position d'origine
                                            triangle6_2.Top = triangle6_1.Top
                                            triangle6_2.Left = triangle6_1.Left
                                            triangle6_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            If Module2.trg3 = 1 Then

                'RECHERCHE TRIANGLE SELECTIONNE A GAUCHE

                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        Module2.triangle3 = "triangle" & f & "_" & g
                        For Each Ctrl3 In Panel1.Controls
                            If Ctrl3.Name = Module2.triangle3 Then

                                If Ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' The neighbour 30 pixels to the right is tested through its
                                    ' g-side key; its value is stored in chiffre4g, paired with
                                    ' chiffre1d in the third row, and its flag is trh3 even though
                                    ' it is a side neighbour.
                                    If triangle6_2.Left + 30 = Ctrl3.Left And triangle6_2.Top = Ctrl3.Top Then

                                        If Module2.couleur = 3 Or Module2.couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()

                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else
                                            'retour triangle coulissant à la position d'origine
                                            triangle6_2.Top = triangle6_1.Top
                                            triangle6_2.Left = triangle6_1.Left
                                            triangle6_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'RECHERCHE DES ZONES SELECTIONNEES

            For h = 1 To 61
                For i = 2 To 6 Step 2

                    Module2.triangle4 = "triangle" & h & "_" & i
                    For Each Ctrl4 In Panel1.Controls
                        If Ctrl4.Name = Module2.triangle4 Then

                            If Ctrl4.Enabled = False Then
                                ' Occupied-slot check for the position below the placed piece.
                                If triangle6_2.Top = Ctrl4.Top And triangle6_2.Left = Ctrl4.Left And Ctrl4.Name <> "triangle6_2" Then

                                    triangle6_2.Enabled = True

                                    'retour triangle coulissant à la position d'origine
                                    triangle6_2.Top = triangle6_1.Top
                                    triangle6_2.Left = triangle6_1.Left
                                    triangle6_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Rows here: chiffre2b/chiffre1h, then chiffre3d/chiffre1g when trd3 is set, then
            ' chiffre4g/chiffre1d when trh3 is set.
            If trg3 = 1 Then


                Dim calcul As New calculseul
                calcul.Show()

                If Module2.operation = 1 Then

                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"

                ElseIf Module2.operation = 2 Then

                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "-"

                ElseIf Module2.operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If

                    calcul.signe1.Text = "x"

                ElseIf Module2.operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = ":"

                End If

                ' Second row of this form uses the left-hand neighbour found through the d key.
                If trd3 = 1 Then

                    If Module2.operation = 1 Then

                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                    ElseIf Module2.operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"

                    ElseIf Module2.operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "x"

                    ElseIf Module2.operation = 4 Then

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
                ' Third row uses the right-hand neighbour found through the g key.
                If trh3 = 1 Then

                    If Module2.operation = 1 Then

                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"

                    ElseIf Module2.operation = 2 Then

                        ' Subtraction and division again place the greater value first; chiffre4g
                        ' 9 against chiffre1d 8 gives 9 then 8.
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "-"

                    ElseIf Module2.operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d

                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If

                        calcul.signe3.Text = "x"

                    ElseIf Module2.operation = 4 Then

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

                ' Missing rows get "/" and disabled results, as in the other two forms.
                If trd3 = 0 Then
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

                ' The m labels of the second and third rows are filled only for rows that were
                ' formed.
                If Module2.chiffremultiple = 1 Then

                    calcul.m1.Text = Module2.nombrechiffre & " x"
                    calcul.m2.Text = Module2.nombrechiffre & " x"

                    If trd3 = 1 Then

                        calcul.m3.Text = Module2.nombrechiffre & " x"
                        calcul.m4.Text = Module2.nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then

                        calcul.m5.Text = Module2.nombrechiffre & " x"
                        calcul.m6.Text = Module2.nombrechiffre & " x"

                    End If
                End If
            End If
        End If

        ' No attempt snapped, for example a drop not higher than the socle1 limit or not within 10
        ' pixels of any slot, so the piece goes back to triangle6_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle6_2.Top = triangle6_1.Top
            triangle6_2.Left = triangle6_1.Left

        End If

        ' Reached only when no rejection exited early; the placed-piece counter grows by one per
        ' successful snap and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            Module2.compteurtriangle += 1
            compteur.Text = compteurtriangle

        End If

    End Sub

End Class
