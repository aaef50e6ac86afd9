' Handles the mouse release on a triangle piece in Panel1. A right click swaps the piece for
' triangle47_4. Any other release tries to snap the piece next to an already placed piece whose
' facing side has an allowed colour, then checks its other neighbours and opens a calculseul
' window with arithmetic pairs taken from the touching sides. Three placements are tried in order:
' to the right of a piece, to the left of one, and above one, each only when the earlier ones set
' no flag. All data moves through Module2 fields: a key is written to Module2.couleur1 or
' Module2.chiffre, couleur_triangle or chiffrage is called, and the result is read back from
' Module2.couleur or chiffreg, chiffred or chiffreh.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Each release ends one of two ways: the piece is snapped and disabled and a calculseul window
    ''' opens, or the piece goes back to triangle47_2's Top and Left. Every search reuses the same
    ''' Module2 fields, so each step must keep its order: build the key, make the call, then read
    ''' the shared result before the next search overwrites it.
    ''' </summary>
    Private Sub triangle47_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle47_3.MouseUpEvent
        ' A right click hides this piece and shows triangle47_4 in front. The placement check below
        ' does not run afterwards.
        If e.button = 2 Then
            triangle47_3.Visible = False
            triangle47_4.Visible = True
            ' BringToFront moves triangle47_4 to the top of the panel's z-order, so it is drawn
            ' over the other pieces and receives the next clicks.
            triangle47_4.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. Any other button that is not 2 still runs the placement
        ' check but leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags are zeroed on every release so results from an earlier drop cannot make
        ' this one look placed. The trg flags record which of the three placements snapped, and
        ' the trd and trh flags record a side or lower neighbour found for that placement.
        Module2.trg1 = 0
        Module2.trd1 = 0
        Module2.trh1 = 0
        Module2.trg2 = 0
        Module2.trd2 = 0
        Module2.trh2 = 0
        Module2.trg3 = 0
        Module2.trd3 = 0
        Module2.trh3 = 0
        ' These are this piece's own side values, used as the fixed operand of each pair:
        ' chiffre1g with the piece on its left, chiffre1d with the piece on its right, and
        ' chiffre1b with the piece below.
        Module2.chiffre1g = 7
        Module2.chiffre1d = 2
        Module2.chiffre1b = 3
        ' First placement. Candidates are the controls named triangle1_2 through triangle61_6 with
        ' an even suffix. They are found by comparing names across all of Panel1.Controls, so each
        ' of the 183 names costs a full pass over the panel.
        For Module2.a = 1 To 61
            For Module2.b = 2 To 6 Step 2
                ' Example: a = 12 and b = 4 give "triangle12_4".
                Module2.triangle = ("triangle" & Module2.a & "_" & Module2.b)

                ' For Each writes into the Module2.ctrl field, so after the loop that field still
                ' holds the last control visited.
                For Each Module2.ctrl In Panel1.Controls
                    ' Names are compared exactly. A name with no control on the panel never
                    ' matches and is simply passed over.
                    If Module2.ctrl.Name = Module2.triangle Then
                        'action
                        If Module2.ctrl.Enabled = False And Module2.ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid starting at character 9 drops the eight letters of "triangle",
                            ' so "triangle12_4" yields "12_4" and couleur1 becomes "coul12_4d".
                            ' The length of 12 just takes the rest of the name.
                            Module2.couleur1 = ("coul" & Mid(Module2.triangle, 9, 12) & "d") 'coulxxxh,g,d,b
                            ' The code then relies on couleur_triangle leaving the colour code for
                            ' this key in Module2.couleur, which is tested just below.
                            Call couleur_triangle() 'sub couleur_triangle trouve la couleur (couleur=1 coul1, 2=coul2d...)
                            ' A drop is accepted within 10 either way of the spot with the
                            ' candidate's Top and the candidate's Left plus 30, that is, just to
                            ' its right. Example: for a candidate at Left 100 and Top 200, a drop
                            ' at Left 137 and Top 195 gives differences of 7 and -5, both inside
                            ' the window, so it matches.
                            If triangle47_3.Top - Module2.ctrl.Top <= 10 And triangle47_3.Top - Module2.ctrl.Top >= -10 And triangle47_3.Left - (Module2.ctrl.Left + 30) <= 10 And triangle47_3.Left - (Module2.ctrl.Left + 30) >= -10 Then
                                ' The candidate's right side must have colour 1 or 4. Any other
                                ' colour is treated as a mismatch.
                                If Module2.couleur = 1 Or Module2.couleur = 4 Then
                                    ' chiffrage takes its key from Module2.chiffre, built the same
                                    ' way as couleur1, and returns the right-side value in
                                    ' Module2.chiffred.
                                    Module2.chiffre = ("coul" & Mid(Module2.triangle, 9, 12) & "d") 'idem couleurs
                                    Call chiffrage() 'idem chiffre chiffreg,d,b,h
                                    Module2.chiffre2d = Module2.chiffred
                                    ' Snapping writes the exact offset position, which the later
                                    ' equality checks for neighbours and overlaps depend on.
                                    triangle47_3.Top = Module2.ctrl.Top
                                    triangle47_3.Left = Module2.ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is the same
                                    ' Enabled = False test this handler applies to candidates.
                                    triangle47_3.Enabled = False
                                    ' trg1 gates the two neighbour searches below, keeps the other
                                    ' two placements from running, and decides whether the window
                                    ' opens and the counter moves.
                                    Module2.trg1 = 1
                                Else
                                    ' A colour mismatch sends the piece back to triangle47_2's
                                    ' position and leaves. No window opens, the counter does not
                                    ' move, and Enabled is not touched on this path.
                                    triangle47_3.Top = triangle47_2.Top
                                    triangle47_3.Left = triangle47_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second search, run only after a right-side snap. It looks for a placed even-suffix piece
        ' exactly 30 to the right of the new position, whose left side faces this piece's right
        ' side.
        If Module2.trg1 = 1 Then
            For Module2.c = 1 To 61
                For Module2.d = 2 To 6 Step 2
                    Module2.triangle2 = ("triangle" & Module2.c & "_" & Module2.d)
                    For Each Module2.ctrl2 In Panel1.Controls
                        If Module2.ctrl2.Name = Module2.triangle2 Then
                            ' Only disabled pieces can be neighbours. Unlike the first search,
                            ' this one has no height limit.
                            If Module2.ctrl2.Enabled = False Then
                                ' The "g" suffix makes the colour read here the neighbour's left
                                ' side.
                                Module2.couleur1 = ("coul" & Mid(Module2.triangle2, 9, 12) & "g") 'coulxxxh,g,d,b
                                Call couleur_triangle()
                                ' Equality is used here instead of the tolerance window because
                                ' this piece was just snapped to an exact spot. A neighbour that
                                ' is off by even 1 is not treated as touching.
                                If triangle47_3.Left + 30 = Module2.ctrl2.Left And triangle47_3.Top = Module2.ctrl2.Top Then
                                    ' A left side accepts colours 1 to 4, so only a code outside
                                    ' that range rejects the placement.
                                    If Module2.couleur = 1 Or Module2.couleur = 2 Or Module2.couleur = 3 Or Module2.couleur = 4 Then
                                        Module2.chiffre = ("coul" & Mid(Module2.triangle2, 9, 12) & "g") 'idem couleurs
                                        Call chiffrage() 'idem chiffre chiffreg,d,b,h
                                        ' The neighbour's left value is kept for the window's
                                        ' second row, where it is paired with chiffre1d.
                                        Module2.chiffre3g = Module2.chiffreg
                                        ' trd1 makes the window fill its second row instead of
                                        ' blanking it.
                                        Module2.trd1 = 1
                                    Else
                                        ' A mismatch undoes the snap: the piece returns to
                                        ' triangle47_2's position and is re-enabled, reversing the
                                        ' Enabled = False set at the snap. The handler ends even
                                        ' though trg1 is still 1, so neither the window nor the
                                        ' counter runs.
                                        triangle47_3.Top = triangle47_2.Top
                                        triangle47_3.Left = triangle47_2.Left
                                        triangle47_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' Third search, also run only after a right-side snap. It looks for a placed piece exactly
        ' 53 below with the same Left, whose top side ("h") faces this piece's bottom.
        If Module2.trg1 = 1 Then
            For Module2.f = 1 To 61
                For Module2.g = 2 To 6 Step 2
                    Module2.triangle3 = ("triangle" & Module2.f & "_" & Module2.g)
                    For Each Module2.ctrl3 In Panel1.Controls
                        If Module2.ctrl3.Name = Module2.triangle3 Then
                            If Module2.ctrl3.Enabled = False Then
                                Module2.couleur1 = ("coul" & Mid(Module2.triangle3, 9, 12) & "h") 'coulxxxh,g,d,b
                                Call couleur_triangle()
                                ' Example: this piece at Top 200 and Left 130 matches a neighbour
                                ' at Top 253 and Left 130, and nothing else.
                                If triangle47_3.Top + 53 = Module2.ctrl3.Top And triangle47_3.Left = Module2.ctrl3.Left Then
                                    ' A top side accepts only colours 2 and 4, so a neighbour
                                    ' whose top has colour 1 or 3 rejects the whole placement.
                                    If Module2.couleur = 2 Or Module2.couleur = 4 Then
                                        Module2.chiffre = ("coul" & Mid(Module2.triangle3, 9, 12) & "h") 'idem couleurs
                                        Call chiffrage() 'idem chiffre chiffreg,d,b,h
                                        ' The neighbour's top value is kept for the third row,
                                        ' where it is paired with chiffre1b.
                                        Module2.chiffre4h = Module2.chiffreh
                                        ' trh1 makes the window fill its third row.
                                        Module2.trh1 = 1
                                    Else
                                        triangle47_3.Top = triangle47_2.Top
                                        triangle47_3.Left = triangle47_2.Left
                                        triangle47_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check, which runs whether or not anything snapped. It scans the odd-suffix names
        ' triangle1_1 through triangle61_5 for a placed piece at exactly this piece's Top and
        ' Left.
        For Module2.h = 1 To 61
            For Module2.i = 1 To 5 Step 2
                Module2.triangle4 = ("triangle" & Module2.h & "_" & Module2.i)
                For Each Module2.ctrl4 In Panel1.Controls
                    If Module2.ctrl4.Name = Module2.triangle4 Then
                        If Module2.ctrl4.Enabled = False Then
                            ' The name test leaves out this piece itself. After a snap it is
                            ' disabled and carries an odd suffix, so without this test it would
                            ' match its own position.
                            If triangle47_3.Top = Module2.ctrl4.Top And triangle47_3.Left = Module2.ctrl4.Left And Module2.ctrl4.Name <> "triangle47_3" Then
                                ' On an overlap the piece is sent back and re-enabled and the
                                ' handler ends, so no window opens and the counter does not move,
                                ' even if trg1 was set.
                                triangle47_3.Enabled = True
                                triangle47_3.Top = triangle47_2.Top
                                triangle47_3.Left = triangle47_2.Left
                                triangle47_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Builds the exercise window for a right-side placement. The first row is always filled;
        ' rows two and three are filled only when their neighbour flags are set, and blanked
        ' otherwise.
        If Module2.trg1 = 1 Then
            ' A new calculseul instance is created and shown on each successful drop. Show does
            ' not wait, so the labels below are filled while the window is already on screen.
            Dim calculsolo As New calculseul
            calculsolo.Show()

            ' Module2.operation selects the exercise. A value of 1 writes the two values in fixed
            ' order with "+". Values of 2 and 4 put the larger value first with "-" or ":". A
            ' value of 3 writes them in random order with "x". Any other value leaves the row's
            ' labels as they were designed.
            If Module2.operation = 1 Then
                ' The numeric values are converted to text when assigned to the labels.
                calculsolo.chiffre1.Text = Module2.chiffre2d
                calculsolo.chiffre2.Text = Module2.chiffre1g
                calculsolo.signe1.Text = "+"
            ElseIf Module2.operation = 2 Then


                ' Example: chiffre2d = 4 and chiffre1g = 7 put 7 in chiffre1 and 4 in chiffre2. On
                ' a tie the Else branch runs, which shows the same two numbers.
                If Module2.chiffre2d > Module2.chiffre1g Then
                    calculsolo.chiffre1.Text = Module2.chiffre2d
                    calculsolo.chiffre2.Text = Module2.chiffre1g
                Else
                    calculsolo.chiffre1.Text = Module2.chiffre1g
                    calculsolo.chiffre2.Text = Module2.chiffre2d
                End If
                calculsolo.signe1.Text = "-"
            ElseIf Module2.operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so 2 *
                ' Rnd() + 1 lies in [1, 3) and Int gives 1 or 2, which picks the operand order.
                Randomize()
                Module2.mul = Int((2 * Rnd()) + 1) ' 1 à 2

                If Module2.mul = 1 Then
                    calculsolo.chiffre1.Text = Module2.chiffre2d
                    calculsolo.chiffre2.Text = Module2.chiffre1g
                Else
                    calculsolo.chiffre1.Text = Module2.chiffre1g
                    calculsolo.chiffre2.Text = Module2.chiffre2d
                End If
                calculsolo.signe1.Text = "x"
            ElseIf Module2.operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction.
                If Module2.chiffre2d > Module2.chiffre1g Then
                    calculsolo.chiffre1.Text = Module2.chiffre2d
                    calculsolo.chiffre2.Text = Module2.chiffre1g
                Else
                    calculsolo.chiffre1.Text = Module2.chiffre1g
                    calculsolo.chiffre2.Text = Module2.chiffre2d
                End If
                calculsolo.signe1.Text = ":"
            End If
            ' The second row pairs the right neighbour's left value with this piece's right value,
            ' following the same operation rules as the first row.
            If Module2.trd1 = 1 Then
                If Module2.operation = 1 Then
                    calculsolo.chiffre3.Text = Module2.chiffre3g
                    calculsolo.chiffre4.Text = Module2.chiffre1d
                    calculsolo.signe2.Text = "+"
                ElseIf Module2.operation = 2 Then
                    If Module2.chiffre3g > Module2.chiffre1d Then
                        calculsolo.chiffre3.Text = Module2.chiffre3g
                        calculsolo.chiffre4.Text = Module2.chiffre1d
                    Else
                        calculsolo.chiffre3.Text = Module2.chiffre1d
                        calculsolo.chiffre4.Text = Module2.chiffre3g
                    End If
                    calculsolo.signe2.Text = "-"
                ElseIf Module2.operation = 3 Then
                    Randomize()
                    Module2.mul = Int((2 * Rnd()) + 1) ' 1 à 2

                    If Module2.mul = 1 Then
                        calculsolo.chiffre3.Text = Module2.chiffre3g
                        calculsolo.chiffre4.Text = Module2.chiffre1d
                    Else
                        calculsolo.chiffre3.Text = Module2.chiffre1d
                        calculsolo.chiffre4.Text = Module2.chiffre3g
                    End If
                    calculsolo.signe2.Text = "x"
                ElseIf Module2.operation = 4 Then
                    If Module2.chiffre3g > Module2.chiffre1d Then
                        calculsolo.chiffre3.Text = Module2.chiffre3g
                        calculsolo.chiffre4.Text = Module2.chiffre1d
                    Else
                        calculsolo.chiffre3.Text = Module2.chiffre1d
                        calculsolo.chiffre4.Text = Module2.chiffre3g
                    End If
                    calculsolo.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the lower neighbour's top value with this piece's bottom value.
            If Module2.trh1 = 1 Then
                If Module2.operation = 1 Then
                    calculsolo.chiffre5.Text = Module2.chiffre4h
                    calculsolo.chiffre6.Text = Module2.chiffre1b
                    calculsolo.signe3.Text = "+"
                ElseIf Module2.operation = 2 Then
                    If Module2.chiffre4h > Module2.chiffre1b Then
                        calculsolo.chiffre5.Text = Module2.chiffre4h
                        calculsolo.chiffre6.Text = Module2.chiffre1b
                    Else
                        calculsolo.chiffre5.Text = Module2.chiffre1b
                        calculsolo.chiffre6.Text = Module2.chiffre4h
                    End If
                    calculsolo.signe3.Text = "-"
                ElseIf Module2.operation = 3 Then
                    Randomize()
                    Module2.mul = Int((2 * Rnd()) + 1) ' 1 à 2

                    If Module2.mul = 1 Then
                        calculsolo.chiffre5.Text = Module2.chiffre4h
                        calculsolo.chiffre6.Text = Module2.chiffre1b
                    Else
                        calculsolo.chiffre5.Text = Module2.chiffre1b
                        calculsolo.chiffre6.Text = Module2.chiffre4h
                    End If
                    calculsolo.signe3.Text = "x"
                ElseIf Module2.operation = 4 Then
                    If Module2.chiffre4h > Module2.chiffre1b Then
                        calculsolo.chiffre5.Text = Module2.chiffre4h
                        calculsolo.chiffre6.Text = Module2.chiffre1b
                    Else
                        calculsolo.chiffre5.Text = Module2.chiffre1b
                        calculsolo.chiffre6.Text = Module2.chiffre4h
                    End If
                    calculsolo.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in both operands and in its answer box, and that
            ' answer box is disabled.
            If Module2.trd1 = 0 Then
                calculsolo.chiffre3.Text = "/"
                calculsolo.chiffre4.Text = "/"
                calculsolo.resultat2.Text = "/"
                calculsolo.resultat2.Enabled = False
            End If
            If Module2.trh1 = 0 Then
                calculsolo.chiffre5.Text = "/"
                calculsolo.chiffre6.Text = "/"
                calculsolo.resultat3.Text = "/"
                calculsolo.resultat3.Enabled = False
            End If
            ' When neither extra row is present, the total box is also blanked and disabled,
            ' leaving only the first row's answer open.
            If Module2.trd1 = 0 And Module2.trh1 = 0 Then
                calculsolo.total.Text = "/"
                calculsolo.total.Enabled = False

            End If
            ' When Module2.chiffremultiple is 1, each filled row gets prefix labels showing
            ' Module2.nombrechiffre followed by " x". For example, nombrechiffre = 3 shows "3 x".
            ' Rows that were left empty keep their m labels unchanged.
            If Module2.chiffremultiple = 1 Then
                calculsolo.m1.Text = Module2.nombrechiffre & " " & "x"
                calculsolo.m2.Text = Module2.nombrechiffre & " " & "x"
                If Module2.trd1 = 1 Then
                    calculsolo.m3.Text = Module2.nombrechiffre & " " & "x"
                    calculsolo.m4.Text = Module2.nombrechiffre & " " & "x"
                End If
                If Module2.trh1 = 1 Then
                    calculsolo.m5.Text = Module2.nombrechiffre & " " & "x"
                    calculsolo.m6.Text = Module2.nombrechiffre & " " & "x"
                End If
            End If

        End If 'fin de trg1

        '_______________________________________trg2_____________________________________________________________

        If Module2.trg1 = 0 Then
            ' Second placement, tried only when the first did not snap. It searches the same
            ' candidates, but this piece must sit 30 to the left of one, touching its left side
            ' ("g").
            For Module2.a = 1 To 61
                For Module2.b = 2 To 6 Step 2
                    Module2.triangle = ("triangle" & Module2.a & "_" & Module2.b)
                    For Each Module2.ctrl In Panel1.Controls
                        If Module2.ctrl.Name = Module2.triangle Then
                            'action
                            If Module2.ctrl.Enabled = False And Module2.ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                ' Here the candidate's left-side key is built, not its right-side
                                ' key.
                                Module2.couleur1 = ("coul" & Mid(Module2.triangle, 9, 12) & "g") 'coulxxxh,g,d,b
                                Call couleur_triangle() 'sub couleur_triangle trouve la couleur (couleur=1 coul1, 2=coul2d...)
                                ' The window is ±10 around the candidate's Left minus 30 and the
                                ' candidate's Top. Example: a candidate at Left 100 and Top 200
                                ' accepts a drop at Left 60 to 80 and Top 190 to 210.
                                If triangle47_3.Top - Module2.ctrl.Top <= 10 And triangle47_3.Top - Module2.ctrl.Top >= -10 And triangle47_3.Left - (Module2.ctrl.Left - 30) <= 10 And triangle47_3.Left - (Module2.ctrl.Left - 30) >= -10 Then
                                    ' A left side accepts colours 1 to 4.
                                    If Module2.couleur = 1 Or Module2.couleur = 2 Or Module2.couleur = 3 Or Module2.couleur = 4 Then
                                        Module2.chiffre = ("coul" & Mid(Module2.triangle, 9, 12) & "g") 'idem couleurs
                                        Call chiffrage() 'idem chiffre chiffreg,d,b,h
                                        ' The candidate's left value becomes the first row's
                                        ' operand, paired with chiffre1d.
                                        Module2.chiffre2g = Module2.chiffreg
                                        triangle47_3.Top = Module2.ctrl.Top
                                        triangle47_3.Left = Module2.ctrl.Left - 30
                                        triangle47_3.Enabled = False
                                        ' trg2 does for this placement what trg1 does for the
                                        ' first: it gates the neighbour searches, the window and
                                        ' the counter.
                                        Module2.trg2 = 1
                                        Module2.gauche = 1
                                    Else
                                        triangle47_3.Top = triangle47_2.Top
                                        triangle47_3.Left = triangle47_2.Left
                                        ' A mismatch ends the handler before the overlap check and
                                        ' before the window is built.
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With this piece on the left, its left neighbour is looked for exactly 30 to the left
            ' of the new position. That piece's right side ("d") must have colour 1 or 4.
            If Module2.trg2 = 1 Then
                For Module2.c = 1 To 61
                    For Module2.d = 2 To 6 Step 2
                        Module2.triangle2 = ("triangle" & Module2.c & "_" & Module2.d)
                        For Each Module2.ctrl2 In Panel1.Controls
                            If Module2.ctrl2.Name = Module2.triangle2 Then
                                If Module2.ctrl2.Enabled = False Then
                                    Module2.couleur1 = ("coul" & Mid(Module2.triangle2, 9, 12) & "d") 'coulxxxh,g,d,b
                                    Call couleur_triangle()
                                    If triangle47_3.Left - 30 = Module2.ctrl2.Left And triangle47_3.Top = Module2.ctrl2.Top Then
                                        If Module2.couleur = 1 Or Module2.couleur = 4 Then
                                            Module2.chiffre = ("coul" & Mid(Module2.triangle2, 9, 12) & "d") 'idem couleurs
                                            Call chiffrage() 'idem chiffre chiffreg,d,b,h
                                            ' The left neighbour's right value is kept for the
                                            ' second row, paired with chiffre1g.
                                            Module2.chiffre3d = Module2.chiffred
                                            Module2.trd2 = 1
                                        Else
                                            triangle47_3.Top = triangle47_2.Top
                                            triangle47_3.Left = triangle47_2.Left
                                            triangle47_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same lower-neighbour check as in the first placement, with the same 53
            ' offset and colours 2 or 4, but its result goes into trh2.
            If Module2.trg2 = 1 Then
                For Module2.f = 1 To 61
                    For Module2.g = 2 To 6 Step 2
                        Module2.triangle3 = ("triangle" & Module2.f & "_" & Module2.g)
                        For Each Module2.ctrl3 In Panel1.Controls
                            If Module2.ctrl3.Name = Module2.triangle3 Then
                                If Module2.ctrl3.Enabled = False Then
                                    Module2.couleur1 = ("coul" & Mid(Module2.triangle3, 9, 12) & "h") 'coulxxxh,g,d,b
                                    Call couleur_triangle()
                                    If triangle47_3.Top + 53 = Module2.ctrl3.Top And triangle47_3.Left = Module2.ctrl3.Left Then
                                        If Module2.couleur = 2 Or Module2.couleur = 4 Then
                                            Module2.chiffre = ("coul" & Mid(Module2.triangle3, 9, 12) & "h")
                                            Call chiffrage()
                                            Module2.chiffre4h = Module2.chiffreh
                                            Module2.trh2 = 1
                                        Else
                                            triangle47_3.Top = triangle47_2.Top
                                            triangle47_3.Left = triangle47_2.Left
                                            triangle47_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as before. It is reached whenever trg1 is 0, including when this
            ' placement found nothing.
            For Module2.h = 1 To 61
                For Module2.i = 1 To 5 Step 2
                    Module2.triangle4 = ("triangle" & Module2.h & "_" & Module2.i)
                    For Each Module2.ctrl4 In Panel1.Controls
                        If Module2.ctrl4.Name = Module2.triangle4 Then
                            If Module2.ctrl4.Enabled = False Then
                                If triangle47_3.Top = Module2.ctrl4.Top And triangle47_3.Left = Module2.ctrl4.Left And Module2.ctrl4.Name <> "triangle47_3" Then
                                    triangle47_3.Enabled = True
                                    triangle47_3.Top = triangle47_2.Top
                                    triangle47_3.Left = triangle47_2.Left
                                    triangle47_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The window is filled as in the first placement, but the pairs change: the
            ' candidate's left value goes with chiffre1d, and the left neighbour's right value
            ' goes with chiffre1g.
            If Module2.trg2 = 1 Then
                Dim calculsolo As New calculseul
                calculsolo.Show()
                If Module2.operation = 1 Then
                    calculsolo.chiffre1.Text = Module2.chiffre2g
                    calculsolo.chiffre2.Text = Module2.chiffre1d
                    calculsolo.signe1.Text = "+"
                ElseIf Module2.operation = 2 Then

                    ' Example: chiffre2g = 3 and chiffre1d = 2 put 3 in chiffre1 and 2 in
                    ' chiffre2.
                    If Module2.chiffre2g > Module2.chiffre1d Then
                        calculsolo.chiffre1.Text = Module2.chiffre2g
                        calculsolo.chiffre2.Text = Module2.chiffre1d
                    Else
                        calculsolo.chiffre1.Text = Module2.chiffre1d
                        calculsolo.chiffre2.Text = Module2.chiffre2g
                    End If
                    calculsolo.signe1.Text = "-"
                ElseIf Module2.operation = 3 Then
                    Randomize()
                    Module2.mul = Int((2 * Rnd()) + 1) ' 1 à 2

                    If Module2.mul = 1 Then
                        calculsolo.chiffre1.Text = Module2.chiffre2g
                        calculsolo.chiffre2.Text = Module2.chiffre1d
                    Else
                        calculsolo.chiffre1.Text = Module2.chiffre1d
                        calculsolo.chiffre2.Text = Module2.chiffre2g
                    End If
                    calculsolo.signe1.Text = "x"
                ElseIf Module2.operation = 4 Then
                    If Module2.chiffre2g > Module2.chiffre1d Then
                        calculsolo.chiffre1.Text = Module2.chiffre2g
                        calculsolo.chiffre2.Text = Module2.chiffre1d
                    Else
                        calculsolo.chiffre1.Text = Module2.chiffre1d
                        calculsolo.chiffre2.Text = Module2.chiffre2g
                    End If
                    calculsolo.signe1.Text = ":"
                End If
                ' The second row uses chiffre3d, taken from the left neighbour's right side.
                If Module2.trd2 = 1 Then
                    If Module2.operation = 1 Then
                        calculsolo.chiffre3.Text = Module2.chiffre3d
                        calculsolo.chiffre4.Text = Module2.chiffre1g
                        calculsolo.signe2.Text = "+"
                    ElseIf Module2.operation = 2 Then
                        If Module2.chiffre3d > Module2.chiffre1g Then
                            calculsolo.chiffre3.Text = Module2.chiffre3d
                            calculsolo.chiffre4.Text = Module2.chiffre1g
                        Else
                            calculsolo.chiffre3.Text = Module2.chiffre1g
                            calculsolo.chiffre4.Text = Module2.chiffre3d
                        End If
                        calculsolo.signe2.Text = "-"
                    ElseIf Module2.operation = 3 Then
                        Randomize()
                        Module2.mul = Int((2 * Rnd()) + 1) ' 1 à 2

                        If Module2.mul = 1 Then
                            calculsolo.chiffre3.Text = Module2.chiffre3d
                            calculsolo.chiffre4.Text = Module2.chiffre1g
                        Else
                            calculsolo.chiffre3.Text = Module2.chiffre1g
                            calculsolo.chiffre4.Text = Module2.chiffre3d
                        End If
                        calculsolo.signe2.Text = "x"
                    ElseIf Module2.operation = 4 Then
                        If Module2.chiffre3d > Module2.chiffre1g Then
                            calculsolo.chiffre3.Text = Module2.chiffre3d
                            calculsolo.chiffre4.Text = Module2.chiffre1g
                        Else
                            calculsolo.chiffre3.Text = Module2.chiffre1g
                            calculsolo.chiffre4.Text = Module2.chiffre3d
                        End If
                        calculsolo.signe2.Text = ":"
                    End If
                End If
                ' The third row is built the same way as in the first placement, from chiffre4h
                ' and chiffre1b.
                If Module2.trh2 = 1 Then
                    If Module2.operation = 1 Then
                        calculsolo.chiffre5.Text = Module2.chiffre4h
                        calculsolo.chiffre6.Text = Module2.chiffre1b
                        calculsolo.signe3.Text = "+"
                    ElseIf Module2.operation = 2 Then
                        If Module2.chiffre4h > Module2.chiffre1b Then
                            calculsolo.chiffre5.Text = Module2.chiffre4h
                            calculsolo.chiffre6.Text = Module2.chiffre1b
                        Else
                            calculsolo.chiffre5.Text = Module2.chiffre1b
                            calculsolo.chiffre6.Text = Module2.chiffre4h
                        End If
                        calculsolo.signe3.Text = "-"
                    ElseIf Module2.operation = 3 Then
                        Randomize()
                        Module2.mul = Int((2 * Rnd()) + 1) ' 1 à 2

                        If Module2.mul = 1 Then
                            calculsolo.chiffre5.Text = Module2.chiffre4h
                            calculsolo.chiffre6.Text = Module2.chiffre1b
                        Else
                            calculsolo.chiffre5.Text = Module2.chiffre1b
                            calculsolo.chiffre6.Text = Module2.chiffre4h
                        End If
                        calculsolo.signe3.Text = "x"
                    ElseIf Module2.operation = 4 Then
                        If Module2.chiffre4h > Module2.chiffre1b Then
                            calculsolo.chiffre5.Text = Module2.chiffre4h
                            calculsolo.chiffre6.Text = Module2.chiffre1b
                        Else
                            calculsolo.chiffre5.Text = Module2.chiffre1b
                            calculsolo.chiffre6.Text = Module2.chiffre4h
                        End If
                        calculsolo.signe3.Text = ":"
                    End If
                End If
                ' Rows with a 0 flag are blanked and disabled, as in the first placement.
                If Module2.trd2 = 0 Then
                    calculsolo.chiffre3.Text = "/"
                    calculsolo.chiffre4.Text = "/"
                    calculsolo.resultat2.Text = "/"
                    calculsolo.resultat2.Enabled = False
                End If
                If Module2.trh2 = 0 Then
                    calculsolo.chiffre5.Text = "/"
                    calculsolo.chiffre6.Text = "/"
                    calculsolo.resultat3.Text = "/"
                    calculsolo.resultat3.Enabled = False
                End If
                If Module2.trd2 = 0 And Module2.trh2 = 0 Then
                    calculsolo.total.Text = "/"
                    calculsolo.total.Enabled = False

                End If
                ' The multiplier prefixes follow the same rule as in the first placement, using
                ' trd2 and trh2.
                If Module2.chiffremultiple = 1 Then
                    calculsolo.m1.Text = Module2.nombrechiffre & " " & "x"
                    calculsolo.m2.Text = Module2.nombrechiffre & " " & "x"
                    If Module2.trd2 = 1 Then
                        calculsolo.m3.Text = Module2.nombrechiffre & " " & "x"
                        calculsolo.m4.Text = Module2.nombrechiffre & " " & "x"
                    End If
                    If Module2.trh2 = 1 Then
                        calculsolo.m5.Text = Module2.nombrechiffre & " " & "x"
                        calculsolo.m6.Text = Module2.nombrechiffre & " " & "x"
                    End If
                End If

            End If 'fin de trg2

        End If

        ' Third placement, tried only when neither side placement snapped. This piece must sit 53
        ' above a candidate with the same Left, touching the candidate's top side ("h").
        If Module2.trg1 = 0 And Module2.trg2 = 0 Then
            For Module2.a = 1 To 61
                For Module2.b = 2 To 6 Step 2
                    Module2.triangle = ("triangle" & Module2.a & "_" & Module2.b)
                    For Each Module2.ctrl In Panel1.Controls
                        If Module2.ctrl.Name = Module2.triangle Then
                            'action
                            If Module2.ctrl.Enabled = False And Module2.ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The candidate's top side is the one that would touch this
                                ' piece's bottom.
                                Module2.couleur1 = ("coul" & Mid(Module2.triangle, 9, 12) & "h") 'coulxxxh,g,d,b
                                Call couleur_triangle() 'sub couleur_triangle trouve la couleur (couleur=1 coul1, 2=coul2d...)
                                ' Rearranged, the test asks whether this piece's Top is within 10
                                ' of the candidate's Top minus 53, and its Left within 10 of the
                                ' candidate's Left. Example: a candidate at Top 300 and Left 130
                                ' accepts Top 237 to 257 and Left 120 to 140.
                                If triangle47_3.Top - Module2.ctrl.Top + 53 <= 10 And triangle47_3.Top - Module2.ctrl.Top + 53 >= -10 And triangle47_3.Left - Module2.ctrl.Left <= 10 And triangle47_3.Left - Module2.ctrl.Left >= -10 Then
                                    ' A top side accepts only colours 2 and 4, the same rule the
                                    ' lower-neighbour searches use.
                                    If Module2.couleur = 2 Or Module2.couleur = 4 Then
                                        Module2.chiffre = ("coul" & Mid(Module2.triangle, 9, 12) & "h") 'idem couleurs
                                        Call chiffrage() 'idem chiffre chiffreg,d,b,h
                                        ' The candidate's top value becomes the first row's
                                        ' operand, paired with chiffre1b.
                                        Module2.chiffre2h = Module2.chiffreh
                                        ' Snapping to exactly 53 above keeps the following
                                        ' exact-offset checks aligned.
                                        triangle47_3.Top = Module2.ctrl.Top - 53
                                        triangle47_3.Left = Module2.ctrl.Left
                                        triangle47_3.Enabled = False
                                        ' trg3 gates the two side-neighbour searches below, the
                                        ' window and the counter.
                                        Module2.trg3 = 1
                                    Else
                                        triangle47_3.Top = triangle47_2.Top
                                        triangle47_3.Left = triangle47_2.Left
                                        ' As in the other placements, a colour mismatch returns
                                        ' the piece and ends the handler.
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With this piece above the candidate, its left neighbour is looked for exactly 30 to
            ' the left, reading that piece's right side and accepting colours 1 or 4.
            If Module2.trg3 = 1 Then
                For Module2.c = 1 To 61
                    For Module2.d = 2 To 6 Step 2
                        Module2.triangle2 = ("triangle" & Module2.c & "_" & Module2.d)
                        For Each Module2.ctrl2 In Panel1.Controls
                            If Module2.ctrl2.Name = Module2.triangle2 Then
                                If Module2.ctrl2.Enabled = False Then
                                    Module2.couleur1 = ("coul" & Mid(Module2.triangle2, 9, 12) & "d") 'coulxxxh,g,d,b
                                    Call couleur_triangle()
                                    If triangle47_3.Left - 30 = Module2.ctrl2.Left And triangle47_3.Top = Module2.ctrl2.Top Then
                                        If Module2.couleur = 1 Or Module2.couleur = 4 Then
                                            Module2.chiffre = ("coul" & Mid(Module2.triangle2, 9, 12) & "d") 'idem couleurs
                                            Call chiffrage() 'idem chiffre chiffreg,d,b,h
                                            ' chiffre3d feeds the window's second row, paired with
                                            ' chiffre1g.
                                            Module2.chiffre3d = Module2.chiffred
                                            Module2.trd3 = 1
                                        Else
                                            triangle47_3.Top = triangle47_2.Top
                                            triangle47_3.Left = triangle47_2.Left
                                            triangle47_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' The right neighbour is looked for exactly 30 to the right of the new position,
            ' reading its left side and accepting colours 1 to 4.
            If Module2.trg3 = 1 Then
                For Module2.f = 1 To 61
                    For Module2.g = 2 To 6 Step 2
                        Module2.triangle3 = ("triangle" & Module2.f & "_" & Module2.g)
                        For Each Module2.ctrl3 In Panel1.Controls
                            If Module2.ctrl3.Name = Module2.triangle3 Then
                                If Module2.ctrl3.Enabled = False Then
                                    Module2.couleur1 = ("coul" & Mid(Module2.triangle3, 9, 12) & "g") 'coulxxxh,g,d,b
                                    Call couleur_triangle()
                                    If triangle47_3.Left + 30 = Module2.ctrl3.Left And triangle47_3.Top = Module2.ctrl3.Top Then
                                        If Module2.couleur = 1 Or Module2.couleur = 2 Or Module2.couleur = 3 Or Module2.couleur = 4 Then
                                            Module2.chiffre = ("coul" & Mid(Module2.triangle2, 9, 12) & "g") 'idem couleurs
                                            Call chiffrage() 'idem chiffre chiffreg,d,b,h
                                            Module2.chiffre3g = Module2.chiffreg
                                            Module2.trd3 = 1
                                        Else
                                            triangle47_3.Top = triangle47_2.Top
                                            triangle47_3.Left = triangle47_2.Left
                                            triangle47_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap check again, reached only when both side placements set no flag.
            For Module2.h = 1 To 61
                For Module2.i = 1 To 5 Step 2
                    Module2.triangle4 = ("triangle" & Module2.h & "_" & Module2.i)
                    For Each Module2.ctrl4 In Panel1.Controls
                        If Module2.ctrl4.Name = Module2.triangle4 Then
                            If Module2.ctrl4.Enabled = False Then
                                If triangle47_3.Top = Module2.ctrl4.Top And triangle47_3.Left = Module2.ctrl4.Left And Module2.ctrl4.Name <> "triangle47_3" Then
                                    triangle47_3.Enabled = True
                                    triangle47_3.Top = triangle47_2.Top
                                    triangle47_3.Left = triangle47_2.Left
                                    triangle47_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' For a placement above, the first row pairs the lower candidate's top value with
            ' chiffre1b. When trd3 is set, the second row pairs chiffre3d with chiffre1g.
            If Module2.trg3 = 1 Then
                Dim calculsolo As New calculseul
                calculsolo.Show()
                If Module2.operation = 1 Then
                    calculsolo.chiffre1.Text = Module2.chiffre2h
                    calculsolo.chiffre2.Text = Module2.chiffre1b
                    calculsolo.signe1.Text = "+"
                ElseIf Module2.operation = 2 Then

                    ' Example: chiffre2h = 5 and chiffre1b = 3 put 5 first and 3 second.
                    If Module2.chiffre2h > Module2.chiffre1b Then
                        calculsolo.chiffre1.Text = Module2.chiffre2h
                        calculsolo.chiffre2.Text = Module2.chiffre1b
                    Else
                        calculsolo.chiffre1.Text = Module2.chiffre1b
                        calculsolo.chiffre2.Text = Module2.chiffre2h
                    End If
                    calculsolo.signe1.Text = "-"
                ElseIf Module2.operation = 3 Then
                    Randomize()
                    Module2.mul = Int((2 * Rnd()) + 1) ' 1 à 2

                    If Module2.mul = 1 Then
                        calculsolo.chiffre1.Text = Module2.chiffre2h
                        calculsolo.chiffre2.Text = Module2.chiffre1b
                    Else
                        calculsolo.chiffre1.Text = Module2.chiffre1b
                        calculsolo.chiffre2.Text = Module2.chiffre2h
                    End If
                    calculsolo.signe1.Text = "x"
                ElseIf Module2.operation = 4 Then
                    If Module2.chiffre2h > Module2.chiffre1b Then
                        calculsolo.chiffre1.Text = Module2.chiffre2h
                        calculsolo.chiffre2.Text = Module2.chiffre1b
                    Else
                        calculsolo.chiffre1.Text = Module2.chiffre1b
                        calculsolo.chiffre2.Text = Module2.chiffre2h
                    End If
                    calculsolo.signe1.Text = ":"
                End If
                ' The second row follows the same operation rules as the first.
                If Module2.trd3 = 1 Then
                    If Module2.operation = 1 Then
                        calculsolo.chiffre3.Text = Module2.chiffre3d
                        calculsolo.chiffre4.Text = Module2.chiffre1g
                        calculsolo.signe2.Text = "+"
                    ElseIf Module2.operation = 2 Then
                        If Module2.chiffre3d > Module2.chiffre1g Then
                            calculsolo.chiffre3.Text = Module2.chiffre3d
                            calculsolo.chiffre4.Text = Module2.chiffre1g
                        Else
                            calculsolo.chiffre3.Text = Module2.chiffre1g
                            calculsolo.chiffre4.Text = Module2.chiffre3d
                        End If
                        calculsolo.signe2.Text = "-"
                    ElseIf Module2.operation = 3 Then
                        Randomize()
                        Module2.mul = Int((2 * Rnd()) + 1) ' 1 à 2

                        If Module2.mul = 1 Then
                            calculsolo.chiffre3.Text = Module2.chiffre3d
                            calculsolo.chiffre4.Text = Module2.chiffre1g
                        Else
                            calculsolo.chiffre3.Text = Module2.chiffre1g
                            calculsolo.chiffre4.Text = Module2.chiffre3d
                        End If
                        calculsolo.signe2.Text = "x"
                    ElseIf Module2.operation = 4 Then
                        If Module2.chiffre3d > Module2.chiffre1g Then
                            calculsolo.chiffre3.Text = Module2.chiffre3d
                            calculsolo.chiffre4.Text = Module2.chiffre1g
                        Else
                            calculsolo.chiffre3.Text = Module2.chiffre1g
                            calculsolo.chiffre4.Text = Module2.chiffre3d
                        End If
                        calculsolo.signe2.Text = ":"
                    End If
                End If
                If Module2.trh3 = 1 Then
                    If Module2.operation = 1 Then
                        calculsolo.chiffre5.Text = Module2.chiffre4h
                        calculsolo.chiffre6.Text = Module2.chiffre1b
                        calculsolo.signe3.Text = "+"
                    ElseIf Module2.operation = 2 Then
                        If Module2.chiffre4h > Module2.chiffre1b Then
                            calculsolo.chiffre5.Text = Module2.chiffre4h
                            calculsolo.chiffre6.Text = Module2.chiffre1b
                        Else
                            calculsolo.chiffre5.Text = Module2.chiffre1b
                            calculsolo.chiffre6.Text = Module2.chiffre4h
                        End If
                        calculsolo.signe3.Text = "-"
                    ElseIf Module2.operation = 3 Then
                        Randomize()
                        Module2.mul = Int((2 * Rnd()) + 1) ' 1 à 2

                        If Module2.mul = 1 Then
                            calculsolo.chiffre5.Text = Module2.chiffre4h
                            calculsolo.chiffre6.Text = Module2.chiffre1b
                        Else
                            calculsolo.chiffre5.Text = Module2.chiffre1b
                            calculsolo.chiffre6.Text = Module2.chiffre4h
                        End If
                        calculsolo.signe3.Text = "x"
                    ElseIf Module2.operation = 4 Then
                        If Module2.chiffre4h > Module2.chiffre1b Then
                            calculsolo.chiffre5.Text = Module2.chiffre4h
                            calculsolo.chiffre6.Text = Module2.chiffre1b
                        Else
                            calculsolo.chiffre5.Text = Module2.chiffre1b
                            calculsolo.chiffre6.Text = Module2.chiffre4h
                        End If
                        calculsolo.signe3.Text = ":"
                    End If
                End If
                ' Rows whose flag is 0 are blanked with "/" and their answer boxes disabled, as in
                ' the other placements.
                If Module2.trd3 = 0 Then
                    calculsolo.chiffre3.Text = "/"
                    calculsolo.chiffre4.Text = "/"
                    calculsolo.resultat2.Text = "/"
                    calculsolo.resultat2.Enabled = False
                End If
                If Module2.trh3 = 0 Then
                    calculsolo.chiffre5.Text = "/"
                    calculsolo.chiffre6.Text = "/"
                    calculsolo.resultat3.Text = "/"
                    calculsolo.resultat3.Enabled = False
                End If
                If Module2.trd3 = 0 And Module2.trh3 = 0 Then
                    calculsolo.total.Text = "/"
                    calculsolo.total.Enabled = False

                End If
                ' The multiplier prefixes follow the same rule as before, using trd3 and trh3.
                If Module2.chiffremultiple = 1 Then
                    calculsolo.m1.Text = Module2.nombrechiffre & " " & "x"
                    calculsolo.m2.Text = Module2.nombrechiffre & " " & "x"
                    If Module2.trd3 = 1 Then
                        calculsolo.m3.Text = Module2.nombrechiffre & " " & "x"
                        calculsolo.m4.Text = Module2.nombrechiffre & " " & "x"
                    End If
                    If Module2.trh3 = 1 Then
                        calculsolo.m5.Text = Module2.nombrechiffre & " " & "x"
                        calculsolo.m6.Text = Module2.nombrechiffre & " " & "x"
                    End If
                End If

            End If 'fin de trg3

        End If

        ' A snap in any of the three placements increments Module2.compteurtriangle and shows it
        ' in compteur. Reaching this point means no mismatch or overlap ended the handler early.
        If Module2.trg1 = 1 Or Module2.trg2 = 1 Or Module2.trg3 = 1 Then
            Module2.compteurtriangle = Module2.compteurtriangle + 1
            compteur.Text = Module2.compteurtriangle
        End If
        ' With no snap at all, the piece returns to triangle47_2's position. Its Enabled state
        ' stays as it was, since nothing on this path disabled it.
        If Module2.trg1 = 0 And Module2.trg2 = 0 And Module2.trg3 = 0 Then
            triangle47_3.Top = triangle47_2.Top
            triangle47_3.Left = triangle47_2.Left
        End If
    End Sub

End Class
