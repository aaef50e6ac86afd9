' Handles the release of the triangle40_4 tile on Panel1. It either swaps the tile for its
' alternate image or tries to dock it against a triangle already placed there, then opens a
' calculseul exercise form with one row per matched edge. Three placement modes are tried in a
' fixed order: the tile to the right of a placed triangle, to its left, then below it, and a later
' mode runs only when every earlier one found no anchor. Each mode snaps the tile to an anchor
' within 10 pixels, then looks for more placed neighbours at exact offsets of 30 pixels sideways
' or 53 pixels vertically. It rejects the drop if any touching edge has a colour code that does
' not fit, or if another even-suffixed triangle already sits on the same spot. Colour and number
' lookups go through the shared fields couleur1/couleur and chiffre with couleur_triangle() and
' chiffrage(), so each key is set just before its call.
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over the tile. The tile's Top and Left at that moment
    ''' decide where, if anywhere, it docks.
    ''' </summary>
    Private Sub triangle40_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle40_4.MouseUpEvent
        ' The right button swaps this tile for triangle40_5 and brings that one to the front. The
        ' code below does not run for triangle40_4.
        If e.button = 2 Then
            triangle40_4.Visible = False
            triangle40_5.Visible = True
            triangle40_5.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only for the left button. The placement logic below still runs for
        ' any button value other than 2.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' frm1, frm2 and frm3 belong to the right, left and below modes. At most one is created
        ' per release, because each mode runs only when the earlier ones matched nothing.
        Dim frm1 As calculseul, frm2 As calculseul, frm3 As calculseul

        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own fixed edge numbers: 7 on its g edge and 8 on its d and h
        ' edges. Each one is paired with the number on the facing edge of a neighbour. For
        ' example, docking right of an anchor pairs the anchor's d number with chiffre1g = 7.
        chiffre1g = 7
        chiffre1d = 8
        chiffre1h = 8
        '-----------------------partie gauche---------------------------------------------------



        For a = 1 To 61
            ' Odd suffixes 1, 3 and 5 are the candidate anchors. Names triangle1_1 to triangle61_5
            ' are built as strings and compared with every control in Panel1, so a name with no
            ' matching control is simply skipped.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. The height test keeps this
                        ' mode off near socle1: with socle1.Top 500 and a triangle1_1 height of
                        ' 53, the tile's Top must be below 447.
                        If ctrl.Enabled = False And triangle40_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-letter "triangle" prefix, so
                            ' triangle12_3 gives the key coul12_3d. The length of 12 simply takes
                            ' the rest of the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set before the call and couleur is tested after it. The
                            ' lookup therefore runs for every placed anchor, even before the
                            ' distance test.
                            couleur_triangle()
                            ' Both offsets must lie within -10..10. With an anchor at Left 200,
                            ' Top 100 and the tile dropped at Left 236, Top 95, the offsets are
                            ' 236 - 230 = 6 and -5, so the tile snaps to Left 230, Top 100. The
                            ' loop keeps going after a snap, so later anchors are compared with
                            ' the snapped position.
                            If triangle40_4.Top - ctrl.Top <= 10 And triangle40_4.Top - ctrl.Top >= -10 And triangle40_4.Left - (ctrl.Left + 30) <= 10 And triangle40_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Across all edge checks, colour 4 passes on every side, while 1
                                ' passes only on g edges, 2 only on b edges and 3 only on d edges.
                                ' Here it is the anchor's d edge that faces this tile.
                                If couleur = 3 Or couleur = 4 Then

                                    ' The number for a d key is read back from chiffred right
                                    ' after chiffrage(). It is copied into chiffre2d before any
                                    ' later lookup reuses the shared fields.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping copies the anchor's Top and puts Left exactly 30
                                    ' pixels to its right. The exact-equality neighbour scans
                                    ' below depend on that offset.
                                    triangle40_4.Top = ctrl.Top
                                    triangle40_4.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed. That is the state
                                    ' every scan here tests for, which is why the overlap check
                                    ' must exclude this tile by name.
                                    triangle40_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A fitting position with a wrong colour sends the tile back
                                    ' to triangle40_1's spot and ends the handler. No form is
                                    ' shown and the counter does not change.
                                    triangle40_4.Top = triangle40_1.Top
                                    triangle40_4.Left = triangle40_1.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' The tile now sits exactly at anchor.Left + 30, so further neighbours are matched by
        ' exact equality rather than by the 10-pixel window.
        If trg1 = 1 Then


            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' A placed triangle exactly 30 pixels to the right at the same Top
                                ' touches this tile's d side. Its g edge is checked here and later
                                ' paired with chiffre1d.
                                If triangle40_4.Left + 30 = ctrl2.Left And triangle40_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1


                                    Else
                                        ' A touching neighbour with a non-fitting colour undoes
                                        ' the whole drop. This includes re-enabling the tile that
                                        ' was disabled when it snapped.
                                        triangle40_4.Top = triangle40_1.Top
                                        triangle40_4.Left = triangle40_1.Left
                                        triangle40_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        '-------------                ----------helvet-----------------------------------
        If trg1 = 1 Then

            ' The same scan is repeated for a placed triangle directly above: exactly 53 pixels
            ' higher at the same Left, with its b edge checked.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle40_4.Top - 53 = ctrl3.Top And triangle40_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1


                                    Else
                                        triangle40_4.Top = triangle40_1.Top
                                        triangle40_4.Left = triangle40_1.Left
                                        triangle40_4.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '------------------------------------fin de calcul--------------------------------------------

        For h = 1 To 61
            ' Even suffixes 2, 4 and 6 are tested here. If any placed one has exactly the tile's
            ' position, the drop is undone. Flags set by the neighbour scans may already be 1 at
            ' this point, but Exit Sub stops before any form or the counter reads them.
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i


                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the tile from matching itself, since it is
                            ' even-suffixed too and was just disabled at this very position.
                            If triangle40_4.Top = ctrl4.Top And triangle40_4.Left = ctrl4.Left And ctrl4.Name <> "triangle40_4" Then
                                triangle40_4.Enabled = True
                                triangle40_4.Top = triangle40_1.Top
                                triangle40_4.Left = triangle40_1.Left
                                triangle40_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' From here the right-side drop is accepted. The form is shown first and its rows are
        ' filled afterwards.
        If trg1 = 1 Then
            frm1 = New calculseul
            frm1.Show()
            ' operation selects the exercise, as the signs written below show: 1 for "+", 2 for
            ' "-", 3 for "x", 4 for ":". For any other value no branch writes row 1.
            If operation = 1 Then


                frm1.chiffre1.Text = chiffre2d
                frm1.chiffre2.Text = chiffre1g
                frm1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction shows the larger number first. With chiffre2d = 5 and chiffre1g = 7,
                ' the test 5 > 7 fails, so the row reads 7 - 5. Equal numbers take the Else
                ' branch.
                If chiffre2d > chiffre1g Then
                    frm1.chiffre1.Text = chiffre2d
                    frm1.chiffre2.Text = chiffre1g
                Else
                    frm1.chiffre1.Text = chiffre1g
                    frm1.chiffre2.Text = chiffre2d
                End If


                frm1.signe1.Text = "-"

            ElseIf operation = 3 Then


                ' Randomize reseeds from the system timer. Rnd() lies in [0, 1), so 2 * Rnd() + 1
                ' lies in [1, 3) and Int yields 1 or 2, about evenly. That value picks which
                ' factor is shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    frm1.chiffre1.Text = chiffre2d
                    frm1.chiffre2.Text = chiffre1g

                Else
                    frm1.chiffre1.Text = chiffre1g
                    frm1.chiffre2.Text = chiffre2d

                End If
                frm1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    frm1.chiffre1.Text = chiffre2d
                    frm1.chiffre2.Text = chiffre1g
                Else
                    frm1.chiffre1.Text = chiffre1g
                    frm1.chiffre2.Text = chiffre2d
                End If


                frm1.signe1.Text = ":"

            End If
            ' Row 2 is filled only when a right-hand neighbour matched. It pairs that neighbour's
            ' g number with this tile's d number, 8.
            If trd1 = 1 Then
                If operation = 1 Then
                    frm1.chiffre3.Text = chiffre3g
                    frm1.chiffre4.Text = chiffre1d
                    frm1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        frm1.chiffre3.Text = chiffre3g
                        frm1.chiffre4.Text = chiffre1d
                    Else
                        frm1.chiffre3.Text = chiffre1d
                        frm1.chiffre4.Text = chiffre3g
                    End If
                    frm1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    'operation multiplie
                    Randomize()
                    ' Each row draws its own random order, so in multiplication the rows of one
                    ' form can show their factors in different orders.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        frm1.chiffre3.Text = chiffre3g
                        frm1.chiffre4.Text = chiffre1d
                    Else
                        frm1.chiffre3.Text = chiffre1d
                        frm1.chiffre4.Text = chiffre3g
                    End If
                    frm1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        frm1.chiffre3.Text = chiffre3g
                        frm1.chiffre4.Text = chiffre1d
                    Else
                        frm1.chiffre3.Text = chiffre1d
                        frm1.chiffre4.Text = chiffre3g
                    End If
                    frm1.signe2.Text = ":"

                End If
            End If

            ' Row 3 pairs the b number of the triangle above with this tile's h number, 8, under
            ' the same per-operation ordering.
            If trh1 = 1 Then
                If operation = 1 Then
                    frm1.chiffre5.Text = chiffre4b
                    frm1.chiffre6.Text = chiffre1h
                    frm1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        frm1.chiffre5.Text = chiffre4b
                        frm1.chiffre6.Text = chiffre1h
                    Else
                        frm1.chiffre5.Text = chiffre1h
                        frm1.chiffre6.Text = chiffre4b
                    End If
                    frm1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then

                        frm1.chiffre5.Text = chiffre4b
                        frm1.chiffre6.Text = chiffre1h
                    Else
                        frm1.chiffre5.Text = chiffre1h
                        frm1.chiffre6.Text = chiffre4b
                    End If
                    frm1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        frm1.chiffre5.Text = chiffre4b
                        frm1.chiffre6.Text = chiffre1h
                    Else
                        frm1.chiffre5.Text = chiffre1h
                        frm1.chiffre6.Text = chiffre4b
                    End If
                    frm1.signe3.Text = ":"
                End If


            End If
            ' An unmatched row shows "/" and its result box is disabled. When neither extra row
            ' matched, the total box is disabled too, leaving only row 1 to answer.
            If trd1 = 0 Then
                frm1.chiffre3.Text = "/"
                frm1.chiffre4.Text = "/"
                frm1.resultat2.Text = "/"
                frm1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                frm1.chiffre5.Text = "/"
                frm1.chiffre6.Text = "/"
                frm1.resultat3.Text = "/"
                frm1.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                frm1.total.Text = "/"
                frm1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each filled row get nombrechiffre
            ' followed by " x". Row 1's labels are always set this way, while rows shown as "/"
            ' keep their labels unchanged.
            If chiffremultiple = 1 Then
                frm1.m1.Text = nombrechiffre & " " & "x"
                frm1.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    frm1.m3.Text = nombrechiffre & " " & "x"
                    frm1.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    frm1.m5.Text = nombrechiffre & " " & "x"
                    frm1.m6.Text = nombrechiffre & " " & "x"
                End If

            End If
        End If
        ' The left-side mode runs only when the right-side mode found no anchor. The tile is now
        ' expected about 30 pixels left of a placed anchor, touching that anchor's g edge.
        If trg1 = 0 Then
            '------------------panneau gauche ----------------------------
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle40_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is centred on anchor.Left - 30. With the anchor at
                                ' Left 200 and the tile at Left 165, the offset is 165 - 170 = -5,
                                ' which is inside the window, so the tile snaps to Left 170.
                                If triangle40_4.Top - ctrl.Top <= 10 And triangle40_4.Top - ctrl.Top >= -10 And triangle40_4.Left - (ctrl.Left - 30) <= 10 And triangle40_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle40_4.Top = ctrl.Top
                                        ' Left is set exactly 30 pixels short of the anchor, which
                                        ' the exact offset scans below rely on.
                                        triangle40_4.Left = ctrl.Left - 30
                                        triangle40_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this mode and is never cleared
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle40_4.Top = triangle40_1.Top
                                        triangle40_4.Left = triangle40_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '-------------------------------------fin panneau gauche------------------------------------
            If trg2 = 1 Then


                ' This runs only after a left-side snap.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' With the tile left of the anchor, a second neighbour exactly
                                    ' 30 pixels further left touches its g side. That neighbour's
                                    ' d edge must fit, and its number is later paired with
                                    ' chiffre1g.
                                    If triangle40_4.Left - 30 = ctrl2.Left And triangle40_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1


                                        Else
                                            ' The undo matches the right-side mode: back to
                                            ' triangle40_1's spot, re-enabled, and no form.
                                            triangle40_4.Top = triangle40_1.Top
                                            triangle40_4.Left = triangle40_1.Left
                                            triangle40_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            '-------------                ----------helvet-----------------------------------
            If trg2 = 1 Then

                ' The check for a triangle above is the same as in the right-side mode and writes
                ' the same chiffre4b field.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle40_4.Top - 53 = ctrl3.Top And triangle40_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1


                                        Else
                                            triangle40_4.Top = triangle40_1.Top
                                            triangle40_4.Left = triangle40_1.Left
                                            triangle40_4.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '------------------------------------fin de calcul--------------------------------------------

            For h = 1 To 61
                ' This is the same overlap test as before, now applied to the left-side snap
                ' position.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle40_4.Top = ctrl4.Top And triangle40_4.Left = ctrl4.Left And ctrl4.Name <> "triangle40_4" Then
                                    triangle40_4.Enabled = True
                                    triangle40_4.Top = triangle40_1.Top
                                    triangle40_4.Left = triangle40_1.Left
                                    triangle40_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left-side drop accepted. frm2 is built like frm1 but pairs the edges the other way
            ' round.
            If trg2 = 1 Then
                frm2 = New calculseul
                frm2.Show()
                ' Row 1 pairs the anchor's g number with this tile's d number, 8. Addition keeps
                ' that order, subtraction and division put the larger first, and multiplication
                ' picks a random order.
                If operation = 1 Then


                    frm2.chiffre1.Text = chiffre2g
                    frm2.chiffre2.Text = chiffre1d
                    frm2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        frm2.chiffre1.Text = chiffre2g
                        frm2.chiffre2.Text = chiffre1d
                    Else
                        frm2.chiffre1.Text = chiffre1d
                        frm2.chiffre2.Text = chiffre2g
                    End If


                    frm2.signe1.Text = "-"

                ElseIf operation = 3 Then


                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        frm2.chiffre1.Text = chiffre2g
                        frm2.chiffre2.Text = chiffre1d

                    Else
                        frm2.chiffre1.Text = chiffre1d
                        frm2.chiffre2.Text = chiffre2g

                    End If
                    frm2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        frm2.chiffre1.Text = chiffre2g
                        frm2.chiffre2.Text = chiffre1d
                    Else
                        frm2.chiffre1.Text = chiffre1d
                        frm2.chiffre2.Text = chiffre2g
                    End If


                    frm2.signe1.Text = ":"

                End If


                ' Row 2 pairs the left neighbour's d number with this tile's g number, 7.
                If trd2 = 1 Then
                    If operation = 1 Then
                        frm2.chiffre3.Text = chiffre3d
                        frm2.chiffre4.Text = chiffre1g
                        frm2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            frm2.chiffre3.Text = chiffre3d
                            frm2.chiffre4.Text = chiffre1g
                        Else
                            frm2.chiffre3.Text = chiffre1g
                            frm2.chiffre4.Text = chiffre3d
                        End If
                        frm2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        'operation multiplie
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            frm2.chiffre3.Text = chiffre3d
                            frm2.chiffre4.Text = chiffre1g
                        Else
                            frm2.chiffre3.Text = chiffre1g
                            frm2.chiffre4.Text = chiffre3d
                        End If
                        frm2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            frm2.chiffre3.Text = chiffre3d
                            frm2.chiffre4.Text = chiffre1g
                        Else
                            frm2.chiffre3.Text = chiffre1g
                            frm2.chiffre4.Text = chiffre3d
                        End If
                        frm2.signe2.Text = ":"

                    End If
                End If

                ' Row 3 is the triangle above, paired with chiffre1h as in frm1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        frm2.chiffre5.Text = chiffre4b
                        frm2.chiffre6.Text = chiffre1h
                        frm2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            frm2.chiffre5.Text = chiffre4b
                            frm2.chiffre6.Text = chiffre1h
                        Else
                            frm2.chiffre5.Text = chiffre1h
                            frm2.chiffre6.Text = chiffre4b
                        End If
                        frm2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            frm2.chiffre5.Text = chiffre4b
                            frm2.chiffre6.Text = chiffre1h
                        Else
                            frm2.chiffre5.Text = chiffre1h
                            frm2.chiffre6.Text = chiffre4b
                        End If
                        frm2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            frm2.chiffre5.Text = chiffre4b
                            frm2.chiffre6.Text = chiffre1h
                        Else
                            frm2.chiffre5.Text = chiffre1h
                            frm2.chiffre6.Text = chiffre4b
                        End If
                        frm2.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows and the total are disabled and shown as "/" by the same rules as
                ' frm1.
                If trd2 = 0 Then
                    frm2.chiffre3.Text = "/"
                    frm2.chiffre4.Text = "/"
                    frm2.resultat2.Text = "/"
                    frm2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    frm2.chiffre5.Text = "/"
                    frm2.chiffre6.Text = "/"
                    frm2.resultat3.Text = "/"
                    frm2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    frm2.total.Text = "/"
                    frm2.total.Enabled = False
                End If
                ' The m labels follow the same rule as frm1: rows 1 always, rows 2 and 3 only when
                ' matched.
                If chiffremultiple = 1 Then
                    frm2.m1.Text = nombrechiffre & " " & "x"
                    frm2.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        frm2.m3.Text = nombrechiffre & " " & "x"
                        frm2.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        frm2.m5.Text = nombrechiffre & " " & "x"
                        frm2.m6.Text = nombrechiffre & " " & "x"
                    End If

                End If

            End If
        End If

        '-----------------------------------------------------fin de panneau gauche
        If trg1 = 0 And trg2 = 0 Then


            '------------------------ PANNEAU DU MILIEU---------------------------------------------
            For a = 1 To 61
                ' The below mode is reached only when neither side mode found an anchor. The tile
                ' is expected about 53 pixels under a placed anchor at the same Left, touching
                ' that anchor's b edge.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle40_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' With the anchor at Top 100, Left 200 and the tile at Top 160,
                                ' Left 195, the offsets are 160 - 100 - 53 = 7 and -5, both inside
                                ' -10..10, so the tile snaps to Top 153, Left 200.
                                If triangle40_4.Top - ctrl.Top - 53 <= 10 And triangle40_4.Top - ctrl.Top - 53 >= -10 And triangle40_4.Left - ctrl.Left <= 10 And triangle40_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Top is set exactly 53 pixels under the anchor so the
                                        ' side scans below can match by equality.
                                        triangle40_4.Top = ctrl.Top + 53
                                        triangle40_4.Left = ctrl.Left
                                        triangle40_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle40_4.Top = triangle40_1.Top
                                        triangle40_4.Left = triangle40_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next



            If trg3 = 1 Then


                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' A triangle exactly 30 pixels to the left at the same Top
                                    ' must offer a fitting d edge. It sets trd3 and is later
                                    ' paired with chiffre1g.
                                    If triangle40_4.Left - 30 = ctrl2.Left And triangle40_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1


                                        Else
                                            triangle40_4.Top = triangle40_1.Top
                                            triangle40_4.Left = triangle40_1.Left
                                            triangle40_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' A triangle exactly 30 pixels to the right at the same Top
                                    ' must offer a fitting g edge. It sets trh3 and is later
                                    ' paired with chiffre1d.
                                    If triangle40_4.Left + 30 = ctrl3.Left And triangle40_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1


                                        Else
                                            ' This is the same undo as the other neighbour
                                            ' failures: back to triangle40_1's spot, re-enabled,
                                            ' and no form.
                                            triangle40_4.Top = triangle40_1.Top
                                            triangle40_4.Left = triangle40_1.Left
                                            triangle40_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            '------------------------------------fin de calcul--------------------------------------------

            For h = 1 To 61
                ' This is the same overlap test, applied to the below-mode position.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle40_4.Top = ctrl4.Top And triangle40_4.Left = ctrl4.Left And ctrl4.Name <> "triangle40_4" Then
                                    triangle40_4.Enabled = True
                                    triangle40_4.Top = triangle40_1.Top
                                    triangle40_4.Left = triangle40_1.Left
                                    triangle40_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Below-mode drop accepted. frm3 uses the same row, sign and ordering rules as the
            ' other two forms.
            If trg3 = 1 Then
                frm3 = New calculseul
                frm3.Show()
                ' Row 1 pairs the anchor's b number with this tile's h number, 8.
                If operation = 1 Then

                    frm3.chiffre1.Text = chiffre2b
                    frm3.chiffre2.Text = chiffre1h
                    frm3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        frm3.chiffre1.Text = chiffre2b
                        frm3.chiffre2.Text = chiffre1h
                    Else
                        frm3.chiffre1.Text = chiffre1h
                        frm3.chiffre2.Text = chiffre2b
                    End If
                    frm3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    'operation multiplie
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        frm3.chiffre1.Text = chiffre2b
                        frm3.chiffre2.Text = chiffre1h
                    Else
                        frm3.chiffre1.Text = chiffre1h
                        frm3.chiffre2.Text = chiffre2b
                    End If
                    frm3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        frm3.chiffre1.Text = chiffre2b
                        frm3.chiffre2.Text = chiffre1h
                    Else
                        frm3.chiffre1.Text = chiffre1h
                        frm3.chiffre2.Text = chiffre2b
                    End If
                    frm3.signe1.Text = ":"

                End If


                ' Row 2 pairs the left neighbour's d number with chiffre1g, 7.
                If trd3 = 1 Then
                    If operation = 1 Then
                        frm3.chiffre3.Text = chiffre3d
                        frm3.chiffre4.Text = chiffre1g
                        frm3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            frm3.chiffre3.Text = chiffre3d
                            frm3.chiffre4.Text = chiffre1g
                        Else
                            frm3.chiffre3.Text = chiffre1g
                            frm3.chiffre4.Text = chiffre3d
                        End If
                        frm3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        'operation multiplie
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            frm3.chiffre3.Text = chiffre3d
                            frm3.chiffre4.Text = chiffre1g
                        Else
                            frm3.chiffre3.Text = chiffre1g
                            frm3.chiffre4.Text = chiffre3d
                        End If
                        frm3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            frm3.chiffre3.Text = chiffre3d
                            frm3.chiffre4.Text = chiffre1g
                        Else
                            frm3.chiffre3.Text = chiffre1g
                            frm3.chiffre4.Text = chiffre3d
                        End If
                        frm3.signe2.Text = ":"

                    End If
                End If
                ' In this mode row 3 comes from the right-hand neighbour, pairing its g number
                ' with chiffre1d, 8. In the side modes row 3 is the triangle above.
                If trh3 = 1 Then
                    If operation = 1 Then
                        frm3.chiffre5.Text = chiffre4g
                        frm3.chiffre6.Text = chiffre1d
                        frm3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            frm3.chiffre5.Text = chiffre4g
                            frm3.chiffre6.Text = chiffre1d
                        Else
                            frm3.chiffre5.Text = chiffre1d
                            frm3.chiffre6.Text = chiffre4g
                        End If
                        frm3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            frm3.chiffre5.Text = chiffre4g
                            frm3.chiffre6.Text = chiffre1d
                        Else
                            frm3.chiffre5.Text = chiffre1d
                            frm3.chiffre6.Text = chiffre4g
                        End If
                        frm3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            frm3.chiffre5.Text = chiffre4g
                            frm3.chiffre6.Text = chiffre1d
                        Else
                            frm3.chiffre5.Text = chiffre1d
                            frm3.chiffre6.Text = chiffre4g
                        End If
                        frm3.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows and the total get "/" and are disabled, as in the other forms.
                If trd3 = 0 Then
                    frm3.chiffre3.Text = "/"
                    frm3.chiffre4.Text = "/"
                    frm3.resultat2.Text = "/"
                    frm3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    frm3.chiffre5.Text = "/"
                    frm3.chiffre6.Text = "/"
                    frm3.resultat3.Text = "/"
                    frm3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    frm3.total.Text = "/"
                    frm3.total.Enabled = False
                End If
                ' The m labels are filled for row 1 always and for rows 2 and 3 only when matched.
                If chiffremultiple = 1 Then
                    frm3.m1.Text = nombrechiffre & " " & "x"
                    frm3.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        frm3.m3.Text = nombrechiffre & " " & "x"
                        frm3.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        frm3.m5.Text = nombrechiffre & " " & "x"
                        frm3.m6.Text = nombrechiffre & " " & "x"
                    End If

                End If
            End If


        End If

        ' No mode matched, so the tile returns to triangle40_1's position. No disabling step ran
        ' in this case, so Enabled is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle40_4.Top = triangle40_1.Top
            triangle40_4.Left = triangle40_1.Left
        End If
        ' Each accepted drop adds one to compteurtriangle and shows the total in compteur.
        ' Rejected drops exit earlier and never get here.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle


        End If
    End Sub

End Class
