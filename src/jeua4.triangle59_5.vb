' Handles the release of a draggable triangle tile inside Panel1. A right click swaps it for its
' alternate tile; otherwise the handler tries to snap the tile onto the grid next to a tile that
' is already placed, trying three cases in order: anchor on its left, anchor on its right, then
' anchor below it. For each case it then looks for further placed neighbours, checks each edge's
' couleur through couleur_triangle and reads each edge's number through chiffrage, both driven by
' form-level fields (couleur1, chiffre) that must be set before the call and read right after. A
' rejected edge or an exact overlap sends the tile to triangle59_2's position and ends the
' handler. On success a calculseul form is opened with one arithmetic row per matched edge, and
' compteurtriangle is incremented.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs when the mouse is released over triangle59_5. After the right-button branch, the first
    ''' attempt that snaps the tile decides which flag set (trg1/trd1/trh1, trg2/trd2/trh2 or
    ''' trg3/trd3/trh3) the calculation form is built from. Every rejection leaves through Exit Sub,
    ''' which skips both the calculation form and the counter at the end.
    ''' </summary>
    Private Sub triangle59_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle59_5.MouseUpEvent
        ' Right button swaps this tile for triangle59_6 and brings that one to the front. The
        ' placement logic below does not run for triangle59_5.
        If e.button = 2 Then
            triangle59_5.Visible = False
            triangle59_6.Visible = True
            triangle59_6.BringToFront()
            Exit Sub
        End If
        ' Button value 1 ends the drag kept in _mouseDown; the placement checks below run for any
        ' button value other than 2.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags are form-level, so they are cleared on every release; otherwise a
        ' previous drop's result would decide which attempt runs and which calculation rows get
        ' filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The tile's own edge values are fixed here. Each is paired with the number read from a
        ' matching neighbour edge when the calculation rows are written.
        chiffre1g = 3
        chiffre1d = 9
        chiffre1b = 1

        ' First attempt: anchor on a placed tile to the tile's left. Only names whose second
        ' number is even (2, 4, 6) are scanned, for indexes 1 to 61. That makes 183 names, and
        ' each one is looked up by a full pass over Panel1.Controls.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2


                ' Example: a = 12 and b = 4 give "triangle12_4".
                triangle = "triangle" & a & "_" & b
                ' Each candidate name is matched by comparing it with every control's Name, so a
                ' panel of n controls costs 183 × n comparisons per scan.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled tile counts as placed. The height test only accepts anchors
                        ' whose Top is more than one triangle1_1 height above socle1's Top. With
                        ' socle1.Top 500 and a height of 50, ctrl.Top must be less than 450.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" yields the key "coul12_4d". The length 12 just takes
                            ' the rest of the string. couleur is read right after couleur_triangle
                            ' returns.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window: the tile must be within 10 pixels of the anchor's Top
                            ' and within 10 pixels of the anchor's Left + 30. For an anchor at Top
                            ' 100, Left 200, a drop at Top 106, Left 236 gives differences 6 and 6
                            ' and snaps to Top 100, Left 230. A drop at Left 241 gives 11 and is
                            ' ignored.
                            If (triangle59_5.Top - ctrl.Top <= 10 And triangle59_5.Top - ctrl.Top >= -10) And (triangle59_5.Left - (ctrl.Left + 30) <= 10 And triangle59_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' This edge only accepts couleur 3 or 4. Any other value, with the
                                ' anchor inside the window, sends the tile back.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage takes its key from chiffre, and the result is read
                                    ' from chiffred. That result is copied into chiffre2d before
                                    ' any other lookup reuses these fields.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle59_5.Top = ctrl.Top
                                    triangle59_5.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, which is the same test
                                    ' the scans apply to other tiles. trg1 then enables the two
                                    ' neighbour searches and the first calculation layout.
                                    triangle59_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection: the tile jumps to triangle59_2's position and the
                                    ' handler ends, so no later attempt, form or counter update
                                    ' runs.
                                    triangle59_5.Top = triangle59_2.Top
                                    triangle59_5.Left = triangle59_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next



        ' Neighbour on the other side: a placed tile whose Left is exactly 30 more and whose Top
        ' is equal. Exact equality works here because the tile was just snapped to whole anchor
        ' coordinates rather than a drop position.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2


                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's "g" key, for example "coul14_2g", is what
                                ' couleur_triangle is given for this edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle59_5.Left + 30 = ctrl2.Left And triangle59_5.Top = ctrl2.Top) Then
                                    ' This edge accepts couleur 2 or 4. Its number goes to
                                    ' chiffre3g, and trd1 enables the second calculation row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The tile was already disabled by the snap, so besides
                                        ' moving it back it is re-enabled. It can then be dragged
                                        ' again and is no longer treated as placed by the scans.
                                        triangle59_5.Top = triangle59_2.Top
                                        triangle59_5.Left = triangle59_2.Left
                                        triangle59_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third search: a placed tile exactly 53 pixels lower at the same Left. Any couleur from 1
        ' to 4 is accepted, and any other value rejects the drop. The number goes to chiffre4h,
        ' and trh1 enables the third row.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle59_5.Top + 53 = ctrl3.Top And triangle59_5.Left = ctrl3.Left) Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' Same rejection as for the side neighbour: move back,
                                        ' re-enable, stop.
                                        triangle59_5.Top = triangle59_2.Top
                                        triangle59_5.Left = triangle59_2.Left
                                        triangle59_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check, run whatever trg1 is. Placed tiles whose second number is odd (1, 3, 5)
        ' and that sit at exactly the tile's Top and Left block the drop. triangle59_5 is itself
        ' odd and was just disabled at that spot, so its own name is excluded; otherwise it would
        ' always reject itself.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' Equality only, no tolerance: after a snap the tile's coordinates are
                            ' grid values, so a placed tile on the same cell matches exactly.
                            If triangle59_5.Top = ctrl4.Top And triangle59_5.Left = ctrl4.Left And ctrl4.Name <> "triangle59_5" Then
                                triangle59_5.Enabled = True
                                triangle59_5.Top = triangle59_2.Top
                                triangle59_5.Left = triangle59_2.Left

                                triangle59_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Builds a new calculseul form for this drop. Row 1 always pairs chiffre2d with chiffre1g.
        ' Rows 2 and 3 are filled only when trd1 and trh1 found their neighbours.
        If trg1 = 1 Then

            Dim calcul As calculseul = New calculseul()
            calcul.Show()


            ' operation selects the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":".
            ' Any other value leaves row 1's numbers and sign as calculseul created them.
            If operation = 1 Then
                calcul.chiffre1.Text = (chiffre2d)
                calcul.chiffre2.Text = (chiffre1g)
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the larger number goes first, so the difference is never negative. With
                ' chiffre2d 2 and chiffre1g 3 the row reads 3 - 2. When the two are equal the else
                ' branch runs, which gives the same row.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = (chiffre2d)
                    calcul.chiffre2.Text = (chiffre1g)
                Else
                    calcul.chiffre1.Text = (chiffre1g)
                    calcul.chiffre2.Text = (chiffre2d)
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2. The order of the two factors is picked at random. Randomize reseeds from
                ' the timer before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, as subtraction does, so the first
                ' number is never the smaller one.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = (chiffre2d)
                    calcul.chiffre2.Text = (chiffre1g)
                Else
                    calcul.chiffre1.Text = (chiffre1g)
                    calcul.chiffre2.Text = (chiffre2d)
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row 2 pairs the right-hand neighbour's chiffre3g with the tile's chiffre1d. It uses
            ' the same ordering rules per operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = (chiffre3g)
                    calcul.chiffre4.Text = (chiffre1d)
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = (chiffre3g)
                        calcul.chiffre4.Text = (chiffre1d)
                    Else
                        calcul.chiffre3.Text = (chiffre1d)
                        calcul.chiffre4.Text = (chiffre3g)
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Same coin toss as row 1, drawn independently, so rows can come out in
                    ' different orders.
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
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = (chiffre3g)
                        calcul.chiffre4.Text = (chiffre1d)
                    Else
                        calcul.chiffre3.Text = (chiffre1d)
                        calcul.chiffre4.Text = (chiffre3g)
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If


            ' Row 3 pairs chiffre4h from the tile below with chiffre1b, again ordered per
            ' operation.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = (chiffre4h)
                    calcul.chiffre6.Text = (chiffre1b)
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = (chiffre4h)
                        calcul.chiffre6.Text = (chiffre1b)
                    Else
                        calcul.chiffre5.Text = (chiffre1b)
                        calcul.chiffre6.Text = (chiffre4h)
                    End If

                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = (chiffre4h)
                        calcul.chiffre6.Text = (chiffre1b)
                    Else
                        calcul.chiffre5.Text = (chiffre1b)
                        calcul.chiffre6.Text = (chiffre4h)
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If

            ' A missing side neighbour turns row 2 into "/" placeholders and disables its result
            ' box, so that row cannot be answered on the calculseul form.
            If trd1 = 0 Then
                calcul.chiffre3.Text = ("/")
                calcul.chiffre4.Text = ("/")
                calcul.resultat2.Text = ("/")
                calcul.resultat2.Enabled = False
            End If

            ' The same for row 3 when no tile was found 53 pixels below.
            If trh1 = 0 Then
                calcul.chiffre5.Text = ("/")
                calcul.chiffre6.Text = ("/")
                calcul.resultat3.Text = ("/")
                calcul.resultat3.Enabled = False
            End If

            ' With neither row 2 nor row 3, total is also shown as "/" and disabled, leaving only
            ' row 1 active.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = ("/")
                calcul.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each active row's two number boxes get a label of
            ' nombrechiffre followed by " x". Rows 2 and 3 are labelled only if their neighbour
            ' was found. For example, nombrechiffre 10 gives "10 x".
            If chiffremultiple = 1 Then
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

        ' Second attempt, only if the first found no anchor. This is the mirror case, with the
        ' placed tile on the tile's right. The window is centred on the anchor's Left - 30, the
        ' anchor's key ends in "g" and needs couleur 2 or 4, and its number goes to chiffre2g.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: for an anchor at Top 100, Left 200, a drop at Top 95,
                                ' Left 178 gives differences -5 and 8 (178 - 170). It snaps to Top
                                ' 100, Left 170.
                                If (triangle59_5.Top - ctrl.Top <= 10 And triangle59_5.Top - ctrl.Top >= -10) And (triangle59_5.Left - (ctrl.Left - 30) <= 10 And triangle59_5.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle59_5.Top = ctrl.Top
                                        triangle59_5.Left = ctrl.Left - 30
                                        triangle59_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only here, and nothing in this
                                        ' handler reads or clears it.
                                        gauche = 1
                                    Else
                                        ' Rejection: back to triangle59_2's position, ending the
                                        ' handler before the third attempt or any form.
                                        triangle59_5.Top = triangle59_2.Top
                                        triangle59_5.Left = triangle59_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Neighbour on the other side: a placed tile at exactly Left - 30 with the same Top.
            ' Its "d" key must give couleur 3 or 4. The number lands in chiffre3d and trd2 is set.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2


                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle59_5.Left - 30 = ctrl2.Left And triangle59_5.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' Re-enabled as well as moved back, since the snap
                                            ' above had disabled the tile.
                                            triangle59_5.Top = triangle59_2.Top
                                            triangle59_5.Left = triangle59_2.Left
                                            triangle59_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Tile below: same 53-pixel offset and couleur 1 to 4 rule as in the first attempt. It
            ' shares chiffre4h with that attempt and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle59_5.Top + 53 = ctrl3.Top And triangle59_5.Left = ctrl3.Left) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle59_5.Top = triangle59_2.Top
                                            triangle59_5.Left = triangle59_2.Left
                                            triangle59_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check as after the first attempt. It runs even when no anchor was
            ' found, so a tile dropped exactly onto a placed odd-numbered tile is also sent back
            ' here.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle59_5.Top = ctrl4.Top And triangle59_5.Left = ctrl4.Left And ctrl4.Name <> "triangle59_5" Then
                                    triangle59_5.Enabled = True
                                    triangle59_5.Top = triangle59_2.Top
                                    triangle59_5.Left = triangle59_2.Left

                                    triangle59_5.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Layout for the second attempt. Row 1 pairs chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4h with chiffre1b, all with the
            ' same per-operation rules as the first layout.
            If trg2 = 1 Then

                Dim calcul As calculseul = New calculseul()
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = (chiffre2g)
                    calcul.chiffre2.Text = (chiffre1d)
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' If chiffre2g is 4, chiffre1d (9) is larger and goes first, giving 9 - 4.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = (chiffre2g)
                        calcul.chiffre2.Text = (chiffre1d)
                    Else
                        calcul.chiffre1.Text = (chiffre1d)
                        calcul.chiffre2.Text = (chiffre2g)
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random factor order, as in the first layout.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = (chiffre2g)
                        calcul.chiffre2.Text = (chiffre1d)
                    Else
                        calcul.chiffre1.Text = (chiffre1d)
                        calcul.chiffre2.Text = (chiffre2g)
                    End If
                    calcul.signe1.Text = ":"
                End If

                ' Row 2 is filled only when trd2 found the left-hand neighbour.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = (chiffre3d)
                        calcul.chiffre4.Text = (chiffre1g)
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = (chiffre3d)
                            calcul.chiffre4.Text = (chiffre1g)
                        Else
                            calcul.chiffre3.Text = (chiffre1g)
                            calcul.chiffre4.Text = (chiffre3d)
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = (chiffre3d)
                            calcul.chiffre4.Text = (chiffre1g)
                        Else
                            calcul.chiffre3.Text = (chiffre1g)
                            calcul.chiffre4.Text = (chiffre3d)
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = (chiffre3d)
                            calcul.chiffre4.Text = (chiffre1g)
                        Else
                            calcul.chiffre3.Text = (chiffre1g)
                            calcul.chiffre4.Text = (chiffre3d)
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If

                ' Row 3 is filled only when trh2 found the tile below.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = (chiffre4h)
                        calcul.chiffre6.Text = (chiffre1b)
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = (chiffre4h)
                            calcul.chiffre6.Text = (chiffre1b)
                        Else
                            calcul.chiffre5.Text = (chiffre1b)
                            calcul.chiffre6.Text = (chiffre4h)
                        End If

                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = (chiffre4h)
                            calcul.chiffre6.Text = (chiffre1b)
                        Else
                            calcul.chiffre5.Text = (chiffre1b)
                            calcul.chiffre6.Text = (chiffre4h)
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If

                ' "/" placeholders and disabled result boxes for rows whose neighbour is missing,
                ' keyed on trd2 and trh2.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = ("/")
                    calcul.chiffre4.Text = ("/")
                    calcul.resultat2.Text = ("/")
                    calcul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul.chiffre5.Text = ("/")
                    calcul.chiffre6.Text = ("/")
                    calcul.resultat3.Text = ("/")
                    calcul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = ("/")
                    calcul.total.Enabled = False
                End If

                ' Multiplier labels, using the same rule as in the first layout but gated by trd2
                ' and trh2.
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


        ' Third attempt, only when neither side attempt found an anchor: the tile is placed
        ' directly above a placed tile. The window is centred 53 pixels above the anchor's Top at
        ' the same Left. The anchor's "h" key accepts couleur 1 to 4, and its number goes to
        ' chiffre2h.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: for an anchor at Top 300, Left 200, a drop at Top 250,
                                ' Left 204 gives 250 - 300 + 53 = 3 and 204 - 200 = 4. Both are
                                ' within 10, so the tile snaps to Top 247, Left 200.
                                If (triangle59_5.Top - ctrl.Top + 53 <= 10 And triangle59_5.Top - ctrl.Top + 53 >= -10) And (triangle59_5.Left - ctrl.Left <= 10 And triangle59_5.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snapping to whole anchor coordinates lets the neighbour
                                        ' searches below use exact equality.
                                        triangle59_5.Top = ctrl.Top - 53
                                        triangle59_5.Left = ctrl.Left
                                        triangle59_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle59_5.Top = triangle59_2.Top
                                        triangle59_5.Left = triangle59_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Side neighbour at exactly Left - 30 with the same Top. Its "d" key must give couleur
            ' 3 or 4. Its number goes to chiffre3d and trd3 is set.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2


                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle59_5.Left - 30 = ctrl2.Left And triangle59_5.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' Move back and re-enable, since the tile was disabled
                                            ' by the snap.
                                            triangle59_5.Top = triangle59_2.Top
                                            triangle59_5.Left = triangle59_2.Left
                                            triangle59_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Other side: a placed tile at exactly Left + 30 with the same Top. Its "g" key is
            ' checked for couleur 2 or 4. The value read afterwards lands in chiffre3g and the
            ' flag set is trd3.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle59_5.Left + 30 = ctrl3.Left And triangle59_5.Top = ctrl3.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            ' Same rejection as the other side neighbour.
                                            triangle59_5.Top = triangle59_2.Top
                                            triangle59_5.Left = triangle59_2.Left
                                            triangle59_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap check once more, against odd-numbered placed tiles at the exact same
            ' position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle59_5.Top = ctrl4.Top And triangle59_5.Left = ctrl4.Left And ctrl4.Name <> "triangle59_5" Then
                                    triangle59_5.Enabled = True
                                    triangle59_5.Top = triangle59_2.Top
                                    triangle59_5.Left = triangle59_2.Left

                                    triangle59_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Layout for the third attempt. Row 1 pairs chiffre2h with chiffre1b. Row 2 pairs
            ' chiffre3d with chiffre1g when trd3 is set.
            If trg3 = 1 Then


                Dim calcul As calculseul = New calculseul()
                calcul.Show()


                If operation = 1 Then
                    calcul.chiffre1.Text = (chiffre2h)
                    calcul.chiffre2.Text = (chiffre1b)
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre2h smaller than chiffre1b (1), the else branch puts chiffre1b
                    ' first.
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = (chiffre2h)
                        calcul.chiffre2.Text = (chiffre1b)
                    Else
                        calcul.chiffre1.Text = (chiffre1b)
                        calcul.chiffre2.Text = (chiffre2h)
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random factor order, drawn as in the other layouts.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = (chiffre2h)
                        calcul.chiffre2.Text = (chiffre1b)
                    Else
                        calcul.chiffre1.Text = (chiffre1b)
                        calcul.chiffre2.Text = (chiffre2h)
                    End If
                    calcul.signe1.Text = ":"
                End If

                ' Row 2 for the third attempt, ordered per operation like the other layouts.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = (chiffre3d)
                        calcul.chiffre4.Text = (chiffre1g)
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = (chiffre3d)
                            calcul.chiffre4.Text = (chiffre1g)
                        Else
                            calcul.chiffre3.Text = (chiffre1g)
                            calcul.chiffre4.Text = (chiffre3d)
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = (chiffre3d)
                            calcul.chiffre4.Text = (chiffre1g)
                        Else
                            calcul.chiffre3.Text = (chiffre1g)
                            calcul.chiffre4.Text = (chiffre3d)
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = (chiffre3d)
                            calcul.chiffre4.Text = (chiffre1g)
                        Else
                            calcul.chiffre3.Text = (chiffre1g)
                            calcul.chiffre4.Text = (chiffre3d)
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If


                ' Row 3 for the third attempt is gated by trh3.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = (chiffre4h)
                        calcul.chiffre6.Text = (chiffre1b)
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = (chiffre4h)
                            calcul.chiffre6.Text = (chiffre1b)
                        Else
                            calcul.chiffre5.Text = (chiffre1b)
                            calcul.chiffre6.Text = (chiffre4h)
                        End If

                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = (chiffre4h)
                            calcul.chiffre6.Text = (chiffre1b)
                        Else
                            calcul.chiffre5.Text = (chiffre1b)
                            calcul.chiffre6.Text = (chiffre4h)
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If

                ' Placeholders for missing rows, keyed on trd3 and trh3, as in the other two
                ' layouts.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = ("/")
                    calcul.chiffre4.Text = ("/")
                    calcul.resultat2.Text = ("/")
                    calcul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul.chiffre5.Text = ("/")
                    calcul.chiffre6.Text = ("/")
                    calcul.resultat3.Text = ("/")
                    calcul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = ("/")
                    calcul.total.Enabled = False
                End If

                ' Multiplier labels, using the same rule as the other layouts.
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


        ' One attempt snapped the tile, so compteurtriangle goes up by one and is shown in
        ' compteur. Rejections never reach this point because they leave through Exit Sub.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


        ' No anchor was found and there was no overlap, so the tile goes back to triangle59_2's
        ' position. It stays enabled because nothing in this pass disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle59_5.Top = triangle59_2.Top
            triangle59_5.Left = triangle59_2.Left

        End If

    End Sub

End Class
