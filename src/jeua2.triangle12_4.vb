' Handles the mouse release on the piece triangle12_4 inside Panel1. A right click swaps it for
' triangle12_5. Any other click tries three attachment positions in turn against placed
' odd-numbered triangles: right of one, left of one, then below one. Each attempt snaps the piece
' beside the first triangle whose facing side colour fits, then checks its two other neighbours; a
' colour mismatch or an overlap returns the piece to triangle12_1's position and ends the handler.
' A kept placement opens a new calculseul form with one arithmetic pair per matched side, using
' operation, and adds one to compteurtriangle. Work passes through fields set and read here around
' calls to couleur_triangle and chiffrage.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form


    'TTTTTTTTTTTTTTTTTTT       RRRRRRRRR          IIIIII        AAAA           NNN     NNNN       GGGG    LLL        EEEEEEEEEEEEEEEEE    
    '    TTTTTT               RRR       RRR        II          AA   AA          NN NN   NN        GG       LLL        EE              
    '        TT               RR         RR        II         AA     AA         NN  NN  NN        GG       LLL        EE              
    '        TT               RPPPPPPPPRRR         II         AAAAAAAAA         NN   NN NN        GG       LLL        EEEEEEEE        
    '        TT               RRRRRRRRRR          II         AA     AA         NN    NN NN        GG       LLL        EE              
    '        TT               RR    RR            II         AAAAAAAAA         NN     NN NN        GG       LLL        EE              
    '        TT               RR     RR           II         AA     AA         NN      NN NN        GG      LLL        EE              
    '        TT               RR      RR       IIIIII        AA     AA         NN       NNN          GGGG    LLLLLLLLL  EEEEEEEEEEEEEEEEE    

    Private Sub triangle12_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle12_4.MouseUpEvent

        ' A button value of 2 (the usual 1 = left, 2 = right codes of this ActiveX event) swaps
        ' this piece for triangle12_5 and brings that control in front of the others. The handler
        ' then exits before any reset, placement, form or counting, so a right click never changes
        ' the flags or the counter.
        If e.button = 2 Then
            triangle12_4.Visible = False
            triangle12_5.Visible = True
            triangle12_5.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. Any other value except 2 still falls through to
        ' the placement logic below and leaves that flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are cleared on every release, so matches from an earlier drop cannot
        ' carry into this one. The later layout branches, the '/' filling and the counter read
        ' only these flags to decide what to do; the chiffre values from earlier drops are not
        ' cleared, but they are only shown when their flag is set.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This piece's own three numbers are fixed here. Each is paired with the value read from
        ' the neighbouring side it touches: chiffre1g with a d side, chiffre1d with a g side and
        ' chiffre1h with a b side, in whichever layout applies.
        chiffre1g = 3
        chiffre1d = 1
        chiffre1h = 9

        ' First layout. The loops build 61 x 3 = 183 names, triangle1_1 to triangle61_5 with odd
        ' suffixes 1, 3 and 5 only. Each name is looked up by scanning every control in Panel1, so
        ' a release costs 183 full passes over the panel for this search alone.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Me.Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Only disabled controls are taken as placed pieces, matching how this
                        ' handler disables triangle12_4 once it snaps. The piece must also be
                        ' above socle1.Top minus triangle1_1's height, so a release at or below
                        ' that line never snaps in this layout, and the piece is later sent back
                        ' by the check at the end.
                        If ctrl.Enabled = False And triangle12_4.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of 'triangle' and keeps
                            ' the suffix, so triangle7_3 gives coul7_3d and triangle45_5 gives
                            ' coul45_5d. couleur is tested right after the call, so the colour
                            ' test depends on what couleur_triangle leaves in couleur for that
                            ' name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' This is a snap window of 10 pixels either way around the spot 30
                            ' pixels right of the placed triangle at its Top. Example: ctrl at
                            ' Left 100, Top 200 and the piece released at Left 137, Top 205 give
                            ' 137 - 130 = 7 and 205 - 200 = 5. Both are within range, so the piece
                            ' snaps to Left 130, Top 200.
                            If triangle12_4.Top - ctrl.Top <= 10 And triangle12_4.Top - ctrl.Top >= -10 And triangle12_4.Left - (ctrl.Left + 30) <= 10 And triangle12_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour 3 or 4 on the placed triangle's d side keeps the piece.
                                ' Value 4 is also accepted by every other side test in this
                                ' handler, alongside 1 for g sides and 2 for b sides.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffred is copied into chiffre2d straight after chiffrage
                                    ' runs, before the next chiffrage call can overwrite it.
                                    ' chiffre2d is what the first pair of the form will show.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    triangle12_4.Top = ctrl.Top
                                    triangle12_4.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same Enabled =
                                    ' False test this handler uses to recognise other placed
                                    ' pieces. trg1 records that the first layout succeeded and
                                    ' gates every later first-layout step.
                                    triangle12_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece goes back to triangle12_1's
                                    ' Top and Left and the handler stops. trg1 stays 0, so no form
                                    ' opens and the counter does not move.
                                    triangle12_4.Top = triangle12_1.Top
                                    triangle12_4.Left = triangle12_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next

            Next
        Next

        ' With the piece snapped, its other neighbours are found by exact coordinates. Exact
        ' equality is enough here because the piece now sits exactly on a grid offset from a
        ' placed triangle. This block looks for a placed triangle 30 pixels further right at the
        ' same Top and tests that triangle's g side.
        If trg1 = 1 Then 'triangle_gauche

            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Me.Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' When no placed triangle sits at that exact spot, nothing happens
                                ' and trd1 stays 0. That is not a failure: the second pair is
                                ' later shown as '/' and the placement is still kept.
                                If triangle12_4.Left + 30 = ctrl2.Left And triangle12_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1 'triangle_droit
                                    Else
                                        triangle12_4.Top = triangle12_1.Top
                                        triangle12_4.Left = triangle12_1.Left
                                        triangle12_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next

                Next
            Next

        End If

        ' Third neighbour for the first layout: a placed triangle 53 pixels higher at the same
        ' Left, tested on its b side with colour 2 or 4. Its number goes to chiffre4b, and trh1
        ' then enables the third pair.
        If trg1 = 1 Then 'triangle_haut

            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Me.Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                If triangle12_4.Top - 53 = ctrl3.Top And triangle12_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle12_4.Top = triangle12_1.Top
                                        triangle12_4.Left = triangle12_1.Left
                                        triangle12_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' Overlap check over the even-suffix names triangle1_2 to triangle61_6. A disabled one at
        ' exactly the same Top and Left means the spot is already taken, and the drop is undone
        ' before any form opens or the counter moves, even if every colour test above passed.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Me.Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops the piece from matching itself. triangle12_4 is
                            ' one of the even-suffix names scanned here and is disabled once it
                            ' snaps, so without this test every snapped drop would be rejected.
                            If triangle12_4.Top = ctrl4.Top And triangle12_4.Left = ctrl4.Left And ctrl4.Name <> "triangle12_4" Then
                                triangle12_4.Enabled = True
                                triangle12_4.Top = triangle12_1.Top
                                triangle12_4.Left = triangle12_1.Left
                                triangle12_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next

            Next
        Next

        ' Reached only when the first layout snapped and every side and overlap test passed. A new
        ' calculseul form is created and shown on each such drop, and this handler keeps no
        ' reference to it after returning.
        If trg1 = 1 Then

            Dim calc1 As calculseul
            calc1 = New calculseul
            calc1.Show()

            ' operation picks the sign of each pair: 1 adds, 2 subtracts and 4 divides with the
            ' larger number first, and 3 multiplies in random order. Any other value of operation
            ' leaves the first pair's fields untouched.
            If operation = 1 Then
                calc1.chiffre1.Text = chiffre2d
                calc1.chiffre2.Text = chiffre1g
                calc1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example under operation 2 with chiffre2d = 2 and chiffre1g = 3: 2 > 3 fails, so
                ' the Else branch shows 3 - 2 and the subtraction never goes below zero. When the
                ' two numbers are equal the Else branch also runs, which gives the same display.
                If chiffre2d > chiffre1g Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d
                End If
                calc1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value from 0 up to but
                ' not including 1, so Int(2 * Rnd() + 1) is 1 or 2 with roughly equal chance: 1
                ' puts the neighbour's number first and 2 puts this piece's number first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d
                End If
                calc1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction. Example: chiffre2d = 8
                ' and chiffre1g = 3 shows 8 : 3, while chiffre2d = 1 shows 3 : 1.
                If chiffre2d > chiffre1g Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d
                End If
                calc1.signe1.Text = ":"
            End If

            ' The second pair is filled only when the g-side neighbour matched. It pairs chiffre3g
            ' with chiffre1d under the same four operation rules as the first pair.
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
                    mul = Int((2 * Rnd()) + 1)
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

            ' The third pair is filled only when the neighbour above matched. It pairs chiffre4b
            ' with chiffre1h under the same rules.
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
                    mul = Int((2 * Rnd()) + 1)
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

            ' An unmatched side gets '/' in both number fields and in its result field, and that
            ' result field is disabled so it cannot be typed into. total is disabled only when
            ' neither extra side matched, so it stays usable when one or two extra pairs exist.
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
            If trd1 = 0 And trh1 = 0 Then
                calc1.total.Text = "/"
                calc1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, nombrechiffre & ' x' is written into m1 and m2 every
            ' time. m3 to m6 are written only for sides that matched, so the fields of unmatched
            ' pairs keep whatever they held.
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

        ' Second layout, tried only when the first did not snap. The piece is placed 30 pixels
        ' left of a placed odd triangle at the same Top, and that triangle's g side must have
        ' colour 1 or 4.
        If trg1 = 0 Then 'triangle_1 independant_gauche

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle12_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The same 10-pixel window, now centred on ctrl.Left - 30.
                                ' Example: ctrl at Left 200, Top 150 and the piece at Left 165,
                                ' Top 148 give 165 - 170 = -5 and 148 - 150 = -2, so the piece
                                ' snaps to Left 170, Top 150.
                                If triangle12_4.Top - ctrl.Top <= 10 And triangle12_4.Top - ctrl.Top >= -10 And triangle12_4.Left - (ctrl.Left - 30) <= 10 And triangle12_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle12_4.Top = ctrl.Top
                                        triangle12_4.Left = ctrl.Left - 30
                                        triangle12_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 on this snap and is not read anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        ' A mismatch here returns the piece without changing
                                        ' Enabled and ends the handler. trg2 stays 0, so neither
                                        ' the third layout nor the counter is reached.
                                        triangle12_4.Top = triangle12_1.Top
                                        triangle12_4.Left = triangle12_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next
            Next

            ' The second layout's side neighbour is a placed triangle 30 pixels further left at
            ' the same Top. Its d side must have colour 3 or 4, and its number goes to chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle12_4.Left - 30 = ctrl2.Left And triangle12_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle12_4.Top = triangle12_1.Top
                                            triangle12_4.Left = triangle12_1.Left
                                            triangle12_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If

            ' The neighbour above uses the same test as in the first layout: 53 pixels up at the
            ' same Left, b side, colour 2 or 4. It stores into the shared chiffre4b, and trh2
            ' gates its pair.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle12_4.Top - 53 = ctrl3.Top And triangle12_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle12_4.Top = triangle12_1.Top
                                            triangle12_4.Left = triangle12_1.Left
                                            triangle12_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated for the second-layout spot. It also runs when trg2 is
            ' 0, and then it compares the piece's unsnapped release position against the placed
            ' even-suffix pieces.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle12_4.Top = ctrl4.Top And triangle12_4.Left = ctrl4.Left And ctrl4.Name <> "triangle12_4" Then
                                    triangle12_4.Enabled = True
                                    triangle12_4.Top = triangle12_1.Top
                                    triangle12_4.Left = triangle12_1.Left
                                    triangle12_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next

                Next
            Next

            ' Pairs for the second layout: chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4b with chiffre1h. Each pair is ordered by the same operation rules as in the
            ' first layout.
            If trg2 = 1 Then

                Dim calc1 As calculseul
                calc1 = New calculseul
                calc1.Show()

                If operation = 1 Then
                    calc1.chiffre1.Text = chiffre2g
                    calc1.chiffre2.Text = chiffre1d
                    calc1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example under operation 2 with chiffre2g = 6 and chiffre1d = 1: the
                    ' condition holds, so the form shows 6 - 1.
                    If chiffre2g > chiffre1d Then
                        calc1.chiffre1.Text = chiffre2g
                        calc1.chiffre2.Text = chiffre1d
                    Else
                        calc1.chiffre1.Text = chiffre1d
                        calc1.chiffre2.Text = chiffre2g
                    End If
                    calc1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc1.chiffre1.Text = chiffre2g
                        calc1.chiffre2.Text = chiffre1d
                    Else
                        calc1.chiffre1.Text = chiffre1d
                        calc1.chiffre2.Text = chiffre2g
                    End If
                    calc1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc1.chiffre1.Text = chiffre2g
                        calc1.chiffre2.Text = chiffre1d
                    Else
                        calc1.chiffre1.Text = chiffre1d
                        calc1.chiffre2.Text = chiffre2g
                    End If
                    calc1.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calc1.chiffre3.Text = chiffre3d
                        calc1.chiffre4.Text = chiffre1g
                        calc1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc1.chiffre3.Text = chiffre3d
                            calc1.chiffre4.Text = chiffre1g
                        Else
                            calc1.chiffre3.Text = chiffre1g
                            calc1.chiffre4.Text = chiffre3d
                        End If
                        calc1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc1.chiffre3.Text = chiffre3d
                            calc1.chiffre4.Text = chiffre1g
                        Else
                            calc1.chiffre3.Text = chiffre1g
                            calc1.chiffre4.Text = chiffre3d
                        End If
                        calc1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc1.chiffre3.Text = chiffre3d
                            calc1.chiffre4.Text = chiffre1g
                        Else
                            calc1.chiffre3.Text = chiffre1g
                            calc1.chiffre4.Text = chiffre3d
                        End If
                        calc1.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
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
                        mul = Int((2 * Rnd()) + 1)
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

                ' The '/' filling, the disabling and the nombrechiffre prefixes follow the first
                ' layout's rules, keyed here on trd2 and trh2.
                If trd2 = 0 Then
                    calc1.chiffre3.Text = "/"
                    calc1.chiffre4.Text = "/"
                    calc1.resultat2.Text = "/"
                    calc1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc1.chiffre5.Text = "/"
                    calc1.chiffre6.Text = "/"
                    calc1.resultat3.Text = "/"
                    calc1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc1.total.Text = "/"
                    calc1.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calc1.m1.Text = nombrechiffre & " x"
                    calc1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc1.m3.Text = nombrechiffre & " x"
                        calc1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc1.m5.Text = nombrechiffre & " x"
                        calc1.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If


        End If

        ' Third layout, tried only when neither earlier layout snapped. The piece goes 53 pixels
        ' below a placed odd triangle at the same Left, and that triangle's b side must have
        ' colour 2 or 4.
        If trg1 = 0 And trg2 = 0 Then 'triangle_independant_bas

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle12_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' The window is centred 53 pixels below the placed triangle.
                                ' Example: ctrl at Left 300, Top 100 and the piece at Left 306,
                                ' Top 160 give 160 - 100 - 53 = 7 and 306 - 300 = 6, both within
                                ' 10, so the piece snaps to Top 153, Left 300.
                                If triangle12_4.Top - ctrl.Top - 53 <= 10 And triangle12_4.Top - ctrl.Top - 53 >= -10 And triangle12_4.Left - ctrl.Left <= 10 And triangle12_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle12_4.Top = ctrl.Top + 53
                                        triangle12_4.Left = ctrl.Left
                                        triangle12_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle12_4.Top = triangle12_1.Top
                                        triangle12_4.Left = triangle12_1.Left
                                        ' A mismatch returns the piece and stops the handler. trg3
                                        ' stays 0, so the final check would also have sent it
                                        ' back.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next
            Next

            ' The first side neighbour of the third layout is a placed triangle exactly 30 pixels
            ' to the left at the new Top. Its d side needs colour 3 or 4, and its number goes to
            ' chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle12_4.Left - 30 = ctrl2.Left And triangle12_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle12_4.Top = triangle12_1.Top
                                            triangle12_4.Left = triangle12_1.Left
                                            triangle12_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If

            ' The other side neighbour is exactly 30 pixels to the right. Its g side needs colour
            ' 1 or 4, and its number goes into chiffre4g.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle12_4.Left + 30 = ctrl3.Left And triangle12_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            ' A match here sets trh3 even though the neighbour is
                                            ' to the side, because trh3 gates the third pair,
                                            ' which pairs chiffre4g with chiffre1d.
                                            trh3 = 1
                                        Else
                                            triangle12_4.Top = triangle12_1.Top
                                            triangle12_4.Left = triangle12_1.Left
                                            triangle12_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated once more for the third-layout spot, using the same
            ' self-exclusion by name.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle12_4.Top = ctrl4.Top And triangle12_4.Left = ctrl4.Left And ctrl4.Name <> "triangle12_4" Then
                                    triangle12_4.Enabled = True
                                    triangle12_4.Top = triangle12_1.Top
                                    triangle12_4.Left = triangle12_1.Left
                                    triangle12_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next

                Next
            Next

            ' calc2 is filled like calc1, with chiffre2b and chiffre1h, then chiffre3d and
            ' chiffre1g, then chiffre4g and chiffre1d, each under the same operation rules.
            If trg3 = 1 Then

                Dim calc2 As calculseul
                calc2 = New calculseul
                calc2.Show()

                If operation = 1 Then
                    calc2.chiffre1.Text = chiffre2b
                    calc2.chiffre2.Text = chiffre1h
                    calc2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example under operation 2 with chiffre2b = 4 and chiffre1h = 9: 4 > 9 fails,
                    ' so the form shows 9 - 4.
                    If chiffre2b > chiffre1h Then
                        calc2.chiffre1.Text = chiffre2b
                        calc2.chiffre2.Text = chiffre1h
                    Else
                        calc2.chiffre1.Text = chiffre1h
                        calc2.chiffre2.Text = chiffre2b
                    End If
                    calc2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc2.chiffre1.Text = chiffre2b
                        calc2.chiffre2.Text = chiffre1h
                    Else
                        calc2.chiffre1.Text = chiffre1h
                        calc2.chiffre2.Text = chiffre2b
                    End If
                    calc2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calc2.chiffre1.Text = chiffre2b
                        calc2.chiffre2.Text = chiffre1h
                    Else
                        calc2.chiffre1.Text = chiffre1h
                        calc2.chiffre2.Text = chiffre2b
                    End If
                    calc2.signe1.Text = ":"
                End If

                If trd3 = 1 Then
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
                        mul = Int((2 * Rnd()) + 1)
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

                If trh3 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre5.Text = chiffre4g
                        calc2.chiffre6.Text = chiffre1d
                        calc2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calc2.chiffre5.Text = chiffre4g
                            calc2.chiffre6.Text = chiffre1d
                        Else
                            calc2.chiffre5.Text = chiffre1d
                            calc2.chiffre6.Text = chiffre4g
                        End If
                        calc2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc2.chiffre5.Text = chiffre4g
                            calc2.chiffre6.Text = chiffre1d
                        Else
                            calc2.chiffre5.Text = chiffre1d
                            calc2.chiffre6.Text = chiffre4g
                        End If
                        calc2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calc2.chiffre5.Text = chiffre4g
                            calc2.chiffre6.Text = chiffre1d
                        Else
                            calc2.chiffre5.Text = chiffre1d
                            calc2.chiffre6.Text = chiffre4g
                        End If
                        calc2.signe3.Text = ":"
                    End If
                End If

                ' Unmatched sides of the third layout get the same '/' filling and disabling,
                ' keyed on trd3 and trh3.
                If trd3 = 0 Then
                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc2.total.Text = "/"
                    calc2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calc2.m1.Text = nombrechiffre & " x"
                    calc2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc2.m3.Text = nombrechiffre & " x"
                        calc2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x"
                        calc2.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If

        End If

        ' No layout snapped, so the piece returns to triangle12_1's Top and Left. Its Enabled
        ' state is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle12_4.Top = triangle12_1.Top
            triangle12_4.Left = triangle12_1.Left
        End If

        ' Reaching this line with any trg flag set means no mismatch or overlap exit was taken.
        ' compteurtriangle therefore rises by exactly one per kept placement, and the new count is
        ' shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub

End Class
