' Handles the mouse release on the draggable tile triangle39_4: a right click swaps it for
' triangle39_5, and any other release tries to snap it against tiles already placed in Panel1.
' Three placements are tried in a fixed order: to the right of a placed odd-suffix tile, to its
' left, then 53 pixels below it. Each is accepted only if the code in Module2.couleur, read after
' couleur_triangle runs on a key held in Module2.couleur1, fits that side. After a snap, up to two
' more neighbors are checked at exact offsets, and their values are collected through chiffrage
' into Module2 fields. An exact overlap with a placed even-suffix tile is then rejected. A full
' success opens a calculseul form with one to three arithmetic rows chosen by Module2.operation
' and increments the placement counter, while every rejection sends the tile back to
' triangle39_1's coordinates.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' e.button is the integer button code raised by the ActiveX picture control: 2 is the right
    ''' button and 1 the left. Every loop counter, control reference and result used below is a
    ''' public Module2 field rather than a local, so its state is shared with whatever else reads
    ''' Module2.
    ''' </summary>
    Private Sub triangle39_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle39_4.MouseUpEvent

        ' §§§§§§§§§§§§§§§§§§§§§§§§ Clic droit de retour §§§§§§§§§§§§§§§§§§§§§§


        If e.button = 2 Then

            ' The right button swaps in triangle39_5 in place of this tile. The handler leaves here,
            ' so the placement checks below do not run for triangle39_4.
            triangle39_4.Visible = False
            triangle39_5.Visible = True
            triangle39_5.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown. A release with any code other than 1 or 2 keeps
        ' the flag but still runs all the placement checks below.
        If e.button = 1 Then

            _mouseDown = False
        End If

        ' §§§§§§§§§§§§§§§§§§§§§§§§ Placement opérations §§§§§§§§§§§§§§§§§§§§§§

        Module2.trg1 = 0
        ' The nine tr flags record, for this release only, which placement (1, 2 or 3) succeeded
        ' and which neighbors were found for it. They must start at 0 here because the later
        ' sections and the final counter test read them to choose their path.
        Module2.trd1 = 0
        Module2.trh1 = 0

        Module2.trg2 = 0
        Module2.trd2 = 0
        Module2.trh2 = 0

        Module2.trg3 = 0
        Module2.trd3 = 0
        Module2.trh3 = 0

        ' These three fields get the fixed values 9, 6 and 3 on every release. Each exercise row
        ' pairs one of them with a neighbor value read through chiffrage, for example chiffre2d
        ' with chiffre1g in the first row of the right-side placement.
        Module2.chiffre1g = 9
        Module2.chiffre1d = 6
        Module2.chiffre1h = 3

        ' §§§§§§§§§§§§§§§§§§§§§§§§ en haut A gauche §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§

        For Module2.a = 1 To 61

            ' Only the odd suffixes 1, 3 and 5 are generated, so the names run triangle1_1,
            ' triangle1_3 and so on to triangle61_5. Even-suffix tiles appear only in the overlap
            ' pass further down. Each of the 61 × 3 = 183 names costs a full pass over
            ' Panel1.Controls, and a name with no control simply matches nothing.
            For Module2.b = 1 To 5 Step 2

                Module2.triangle = "triangle" + CStr(Module2.a) & "_" & CStr(Module2.b)

                ' §§§§§§§§§§§§§§§§ Recherche des emplacements possibles §§§§§§§§§§§

                For Each Module2.ctrl In Me.Panel1.Controls

                    If Module2.ctrl.Name = Module2.triangle Then

                        ' A candidate must already be disabled, which is the state this handler
                        ' gives a tile once it has been snapped. The dragged tile's Top must also
                        ' lie above socle1.Top minus one triangle1_1 height, so a tile dropped
                        ' lower than that line is never matched in this pass.
                        If Module2.ctrl.Enabled = False And triangle39_4.Top < Me.socle1.Top - Me.triangle1_1.Height Then

                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle12_3 gives the key "coul12_3d". The length 12 only caps the
                            ' suffix. The test below reads Module2.couleur after couleur_triangle
                            ' has run with this key in Module2.couleur1.
                            Module2.couleur1 = "coul" + Mid(Module2.triangle, 9, 12) + "d"
                            Call couleur_triangle()

                            ' The tile must be within 10 pixels of the spot 30 pixels right of the
                            ' candidate, on both axes. For example, with a candidate at Left 100
                            ' and Top 50, a drop at Left 135 and Top 55 gives differences of 5 and
                            ' 5, so the tile snaps to Left 130 and Top 50.
                            If triangle39_4.Top - Module2.ctrl.Top <= 10 And triangle39_4.Top - Module2.ctrl.Top >= -10 And triangle39_4.Left - (Module2.ctrl.Left + 30) <= 10 And triangle39_4.Left - (Module2.ctrl.Left + 30) >= -10 Then

                                ' Across the handler, the key suffix and the accepted codes always
                                ' pair the same way: "d" with 3, "g" with 1, "b" with 2, and 4
                                ' with all three.
                                If Module2.couleur = 3 Or Module2.couleur = 4 Then
                                    ' chiffrage is fed the same key that was used for the colour
                                    ' test, and its result is read from Module2.chiffred. That
                                    ' value becomes the first operand of row 1.
                                    Module2.chiffre = "coul" + Mid(Module2.triangle, 9, 12) + "d"
                                    Call chiffrage()
                                    Module2.chiffre2d = Module2.chiffred
                                    ' The loops keep running after this snap, so any later
                                    ' candidate is measured against the snapped position rather
                                    ' than the original drop point.
                                    triangle39_4.Top = Module2.ctrl.Top
                                    triangle39_4.Left = Module2.ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, which is exactly what
                                    ' the Enabled = False tests look for in other tiles. Each
                                    ' rejection path further down re-enables it.
                                    triangle39_4.Enabled = False
                                    Module2.trg1 = 1

                                Else
                                    ' A wrong colour code returns the tile to triangle39_1's
                                    ' coordinates and ends the handler, so no exercise form opens
                                    ' and the counter is not incremented. The tile is still
                                    ' enabled at this point because it had not been snapped yet.
                                    triangle39_4.Top = triangle39_1.Top
                                    triangle39_4.Left = triangle39_1.Left
                                    Exit Sub

                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next

        ' §§§§§§§§§§§§§§§§§§§§§§§§ en haut à Droite §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§


        If Module2.trg1 = 1 Then

            ' The neighbor checks run only after a snap. They use exact equality instead of the
            ' ±10 tolerance because the tile now sits on snapped coordinates.
            For Module2.c = 1 To 61

                For Module2.d = 1 To 5 Step 2

                    Module2.triangle2 = "triangle" + CStr(Module2.c) & "_" & CStr(Module2.d)

                    For Each Module2.ctrl2 In Me.Panel1.Controls

                        If Module2.ctrl2.Name = Module2.triangle2 Then

                            If Module2.ctrl2.Enabled = False Then

                                ' The right-hand neighbor is tested through its "g" key, so only
                                ' codes 1 or 4 are accepted for it.
                                Module2.couleur1 = "coul" + Mid(Module2.triangle2, 9, 12) + "g"
                                Call couleur_triangle()

                                ' The neighbor must sit exactly 30 pixels to the right on the same
                                ' Top. A tile snapped at Left 130 and Top 50 matches a placed tile
                                ' at Left 160 and Top 50.
                                If triangle39_4.Left + 30 = Module2.ctrl2.Left And triangle39_4.Top = Module2.ctrl2.Top Then

                                    ' A mismatched neighbor undoes the whole placement: the
                                    ' position goes back to triangle39_1, Enabled goes back to
                                    ' True, and the handler ends. trg1 stays at 1 until the next
                                    ' release resets it.
                                    If Module2.couleur = 1 Or Module2.couleur = 4 Then
                                        Module2.chiffre = "coul" + Mid(Module2.triangle2, 9, 12) + "g"
                                        Call chiffrage()
                                        ' chiffre3g becomes row 2's first operand and is paired
                                        ' with chiffre1d.
                                        Module2.chiffre3g = Module2.chiffreg

                                        Module2.trd1 = 1
                                    Else
                                        triangle39_4.Top = triangle39_1.Top
                                        triangle39_4.Left = triangle39_1.Left
                                        triangle39_4.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' §§§§§§§§§§§§§§§§§§§§§§§§ en haut A droite §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§

        If Module2.trg1 = 1 Then

            For Module2.f = 1 To 61

                For Module2.g = 1 To 5 Step 2

                    Module2.triangle3 = "triangle" + CStr(Module2.f) & "_" & CStr(Module2.g)

                    For Each Module2.ctrl3 In Me.Panel1.Controls

                        If Module2.ctrl3.Name = Module2.triangle3 Then

                            If Module2.ctrl3.Enabled = False Then

                                Module2.couleur1 = "coul" + Mid(Module2.triangle3, 9, 12) + "b"
                                Call couleur_triangle()

                                ' Top - 53 = ctrl3.Top means the neighbor sits 53 pixels higher at
                                ' the same Left. With the tile at Top 110, the match is a placed
                                ' tile at Top 57.
                                If triangle39_4.Top - 53 = Module2.ctrl3.Top And triangle39_4.Left = Module2.ctrl3.Left Then

                                    If Module2.couleur = 2 Or Module2.couleur = 4 Then
                                        Module2.chiffre = "coul" + Mid(Module2.triangle3, 9, 12) + "b"
                                        Call chiffrage()
                                        ' chiffre4b becomes row 3's first operand and is paired
                                        ' with chiffre1h.
                                        Module2.chiffre4b = Module2.chiffreb

                                        Module2.trh1 = 1
                                    Else
                                        triangle39_4.Top = triangle39_1.Top
                                        triangle39_4.Left = triangle39_1.Left
                                        triangle39_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' §§§§§§§§§§§§§§§§§§§§§§§§§§§§ placement initial §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§

        For Module2.h = 1 To 61
            ' This pass generates the even suffixes 2, 4 and 6 and rejects an exact overlap with
            ' any placed one. It runs even when trg1 is 0, and in that case it compares the raw
            ' drop position. The name test skips triangle39_4 itself: it carries suffix 4, and
            ' once snapped it is disabled and sits on its own coordinates, so it would otherwise
            ' always match.
            For Module2.i = 2 To 6 Step 2

                Module2.triangle4 = "triangle" + CStr(Module2.h) & "_" & CStr(Module2.i)

                For Each Module2.ctrl4 In Me.Panel1.Controls

                    If Module2.ctrl4.Name = Module2.triangle4 Then

                        If Module2.ctrl4.Enabled = False Then

                            If triangle39_4.Top = Module2.ctrl4.Top And triangle39_4.Left = Module2.ctrl4.Left And Module2.ctrl4.Name <> "triangle39_4" Then

                                ' Re-enabling the tile and moving it back to triangle39_1 undoes a
                                ' snap made above. The handler then ends before any exercise form
                                ' or counter update.
                                triangle39_4.Enabled = True

                                triangle39_4.Top = triangle39_1.Top
                                triangle39_4.Left = triangle39_1.Left

                                triangle39_4.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§ SEUL §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§

        If Module2.trg1 = 1 Then

            ' Each successful placement creates and shows a new calculseul form. Timer2 is enabled
            ' and valide.Text is set to "1" on this form, and everything after that fills the new
            ' form's fields.
            Dim tout1 As New calculseul

            tout1.Show()
            Timer2.Enabled = True

            valide.Text = "1"

            ' Operation codes map to signs as 1 "+", 2 "-", 3 "x" and 4 ":". Any other value
            ' leaves chiffre1, chiffre2 and signe1 as the new form created them.
            If Module2.operation = 1 Then
                tout1.chiffre1.Text = Module2.chiffre2d
                tout1.chiffre2.Text = Module2.chiffre1g
                tout1.signe1.Text = "+"
            ElseIf Module2.operation = 2 Then
                ' For subtraction, the operand that compares greater with > goes first, and on a
                ' tie the else branch puts chiffre1g first. With chiffre2d at 4 and chiffre1g at
                ' 9, the row shows 9 - 4.
                If Module2.chiffre2d > Module2.chiffre1g Then
                    tout1.chiffre1.Text = Module2.chiffre2d
                    tout1.chiffre2.Text = Module2.chiffre1g
                Else
                    tout1.chiffre1.Text = Module2.chiffre1g
                    tout1.chiffre2.Text = Module2.chiffre2d
                End If
                tout1.signe1.Text = "-"
            ElseIf Module2.operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2 with equal chance. For example, Rnd 0.7 gives 2.4, so mul is 2 and
                ' chiffre1g is shown first.
                Module2.mul = Int((2 * Rnd()) + 1)
                If Module2.mul = 1 Then
                    tout1.chiffre1.Text = Module2.chiffre2d
                    tout1.chiffre2.Text = Module2.chiffre1g
                Else
                    tout1.chiffre1.Text = Module2.chiffre1g
                    tout1.chiffre2.Text = Module2.chiffre2d
                End If
                tout1.signe1.Text = "x"
            ElseIf Module2.operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction, so the values 3 and
                ' 9 are shown as 9 : 3.
                If Module2.chiffre2d > Module2.chiffre1g Then
                    tout1.chiffre1.Text = Module2.chiffre2d
                    tout1.chiffre2.Text = Module2.chiffre1g

                Else
                    tout1.chiffre1.Text = Module2.chiffre1g
                    tout1.chiffre2.Text = Module2.chiffre2d

                End If
                tout1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbor was found. Otherwise the "/" block
            ' below takes over its fields.
            If Module2.trd1 = 1 Then
                If Module2.operation = 1 Then
                    tout1.chiffre3.Text = Module2.chiffre3g
                    tout1.chiffre4.Text = Module2.chiffre1d
                    tout1.signe2.Text = "+"
                ElseIf Module2.operation = 2 Then
                    If Module2.chiffre3g > Module2.chiffre1d Then
                        tout1.chiffre3.Text = Module2.chiffre3g
                        tout1.chiffre4.Text = Module2.chiffre1d
                    Else
                        tout1.chiffre3.Text = Module2.chiffre1d
                        tout1.chiffre4.Text = Module2.chiffre3g
                    End If
                    tout1.signe2.Text = "-"
                ElseIf Module2.operation = 3 Then
                    Randomize()
                    Module2.mul = Int((2 * Rnd()) + 1)
                    If Module2.mul = 1 Then
                        tout1.chiffre3.Text = Module2.chiffre3g
                        tout1.chiffre4.Text = Module2.chiffre1d
                    Else
                        tout1.chiffre3.Text = Module2.chiffre1d
                        tout1.chiffre4.Text = Module2.chiffre3g
                    End If
                    tout1.signe2.Text = "x"
                ElseIf Module2.operation = 4 Then
                    If Module2.chiffre3g > Module2.chiffre1d Then
                        tout1.chiffre3.Text = Module2.chiffre3g
                        tout1.chiffre4.Text = Module2.chiffre1d

                    Else
                        tout1.chiffre3.Text = Module2.chiffre1d
                        tout1.chiffre4.Text = Module2.chiffre3g

                    End If
                    tout1.signe2.Text = ":"
                End If
            End If

            ' Row 3 is filled only when the neighbor 53 pixels up was found.
            If Module2.trh1 = 1 Then
                If Module2.operation = 1 Then
                    tout1.chiffre5.Text = Module2.chiffre4b
                    tout1.chiffre6.Text = Module2.chiffre1h
                    tout1.signe3.Text = "+"
                ElseIf Module2.operation = 2 Then
                    If Module2.chiffre4b > Module2.chiffre1h Then
                        tout1.chiffre5.Text = Module2.chiffre4b
                        tout1.chiffre6.Text = Module2.chiffre1h
                    Else
                        tout1.chiffre5.Text = Module2.chiffre1h
                        tout1.chiffre6.Text = Module2.chiffre4b
                    End If
                    tout1.signe3.Text = "-"
                ElseIf Module2.operation = 3 Then

                    Randomize()
                    Module2.mul = Int((2 * Rnd()) + 1)
                    If Module2.mul = 1 Then
                        tout1.chiffre5.Text = Module2.chiffre4b
                        tout1.chiffre6.Text = Module2.chiffre1h
                    Else
                        tout1.chiffre5.Text = Module2.chiffre1h
                        tout1.chiffre6.Text = Module2.chiffre4b
                    End If
                    tout1.signe3.Text = "x"
                ElseIf Module2.operation = 4 Then
                    If Module2.chiffre4b > Module2.chiffre1h Then
                        tout1.chiffre5.Text = Module2.chiffre4b
                        tout1.chiffre6.Text = Module2.chiffre1h
                    Else
                        tout1.chiffre5.Text = Module2.chiffre1h
                        tout1.chiffre6.Text = Module2.chiffre4b
                    End If
                    tout1.signe3.Text = ":"
                End If
            End If
            ' A missing neighbor row shows "/" in both operands and in its result box, and that
            ' result box is disabled.
            If Module2.trd1 = 0 Then
                tout1.chiffre3.Text = "/"
                tout1.chiffre4.Text = "/"
                tout1.resultat2.Text = "/"
                tout1.resultat2.Enabled = False
            End If
            If Module2.trh1 = 0 Then
                tout1.chiffre5.Text = "/"
                tout1.chiffre6.Text = "/"
                tout1.resultat3.Text = "/"
                tout1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing. With one extra row
            ' it stays enabled.
            If Module2.trd1 = 0 And Module2.trh1 = 0 Then
                tout1.total.Text = "/"
                tout1.total.Enabled = False
            End If
            ' With nombrechiffre 3, each label reads "3 x". m1 and m2 are always set, while m3 to
            ' m6 are set only for the rows that have a neighbor.
            If Module2.chiffremultiple = 1 Then
                tout1.m1.Text = Module2.nombrechiffre & " " & "x"
                tout1.m2.Text = Module2.nombrechiffre & " " & "x"
                If Module2.trd1 = 1 Then
                    tout1.m3.Text = Module2.nombrechiffre & " " & "x"
                    tout1.m4.Text = Module2.nombrechiffre & " " & "x"
                End If
                If Module2.trh1 = 1 Then
                    tout1.m5.Text = Module2.nombrechiffre & " " & "x"
                    tout1.m6.Text = Module2.nombrechiffre & " " & "x"
                End If
            End If
        End If

        ' §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§ DOUBLE §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§
        ' §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§

        If Module2.trg1 = 0 Then

            ' The second attempt runs only when no right-side snap happened, and it mirrors the
            ' first: the tile must land within 10 pixels of the spot 30 pixels left of a placed
            ' odd-suffix tile. The candidate is tested through its "g" key.
            For Module2.a = 1 To 61

                For Module2.b = 1 To 5 Step 2

                    Module2.triangle = "triangle" + CStr(Module2.a) & "_" & CStr(Module2.b)


                    For Each Module2.ctrl In Me.Panel1.Controls

                        If Module2.ctrl.Name = Module2.triangle Then

                            If Module2.ctrl.Enabled = False And triangle39_4.Top < Me.socle1.Top - Me.triangle1_1.Height Then

                                Module2.couleur1 = "coul" + Mid(Module2.triangle, 9, 12) + "g"
                                Call couleur_triangle()

                                ' For example, with a candidate at Left 200 and Top 80, a drop at
                                ' Left 165 and Top 85 gives -5 and 5, so the tile snaps to Left
                                ' 170 and Top 80.
                                If triangle39_4.Top - Module2.ctrl.Top <= 10 And triangle39_4.Top - Module2.ctrl.Top >= -10 And triangle39_4.Left - (Module2.ctrl.Left - 30) <= 10 And triangle39_4.Left - (Module2.ctrl.Left - 30) >= -10 Then

                                    If Module2.couleur = 1 Or Module2.couleur = 4 Then
                                        Module2.chiffre = "coul" + Mid(Module2.triangle, 9, 12) + "g"
                                        Call chiffrage()
                                        ' chiffre2g becomes row 1's first operand and is paired
                                        ' with chiffre1d.
                                        Module2.chiffre2g = Module2.chiffreg
                                        triangle39_4.Top = Module2.ctrl.Top
                                        triangle39_4.Left = Module2.ctrl.Left - 30

                                        triangle39_4.Enabled = False
                                        Module2.trg2 = 1
                                        ' Module2.gauche is set to 1 only on this path, and
                                        ' nothing in this handler resets it.
                                        Module2.gauche = 1
                                    Else
                                        triangle39_4.Top = triangle39_1.Top
                                        triangle39_4.Left = triangle39_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' §§§§§§§§§§§§§§§§§§§§§§§§ en haut à gauche §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§

            If Module2.trg2 = 1 Then

                For Module2.c = 1 To 61
                    For Module2.d = 1 To 5 Step 2

                        Module2.triangle2 = "triangle" + CStr(Module2.c) & "_" & CStr(Module2.d)

                        For Each Module2.ctrl2 In Me.Panel1.Controls

                            If Module2.ctrl2.Name = Module2.triangle2 Then

                                If Module2.ctrl2.Enabled = False Then

                                    Module2.couleur1 = "coul" + Mid(Module2.triangle2, 9, 12) + "d"
                                    Call couleur_triangle()

                                    ' The neighbor must sit exactly 30 pixels to the left on the
                                    ' same Top, and it is judged by its "d" key, so only codes 3
                                    ' or 4 pass.
                                    If triangle39_4.Left - 30 = Module2.ctrl2.Left And triangle39_4.Top = Module2.ctrl2.Top Then

                                        If Module2.couleur = 3 Or Module2.couleur = 4 Then
                                            Module2.chiffre = "coul" + Mid(Module2.triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            ' chiffre3d becomes row 2's first operand and is
                                            ' paired with chiffre1g.
                                            Module2.chiffre3d = Module2.chiffred

                                            Module2.trd2 = 1
                                        Else
                                            triangle39_4.Top = triangle39_1.Top
                                            triangle39_4.Left = triangle39_1.Left
                                            triangle39_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' §§§§§§§§§§§§§§§§§§§§§§§§ en bas à gauche §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§

            If Module2.trg2 = 1 Then

                For Module2.f = 1 To 61

                    For Module2.g = 1 To 5 Step 2

                        Module2.triangle3 = "triangle" + CStr(Module2.f) & "_" & CStr(Module2.g)

                        For Each Module2.ctrl3 In Me.Panel1.Controls

                            If Module2.ctrl3.Name = Module2.triangle3 Then

                                If Module2.ctrl3.Enabled = False Then

                                    Module2.couleur1 = "coul" + Mid(Module2.triangle3, 9, 12) + "b"
                                    Call couleur_triangle()

                                    ' The check for a neighbor 53 pixels higher is the same as in
                                    ' the first placement, and it writes to the same chiffre4b
                                    ' field.
                                    If triangle39_4.Top - 53 = Module2.ctrl3.Top And triangle39_4.Left = Module2.ctrl3.Left Then

                                        If Module2.couleur = 2 Or Module2.couleur = 4 Then
                                            Module2.chiffre = "coul" + Mid(Module2.triangle3, 9, 12) + "b"
                                            Call chiffrage()
                                            Module2.chiffre4b = Module2.chiffreb

                                            Module2.trh2 = 1
                                        Else
                                            triangle39_4.Top = triangle39_1.Top
                                            triangle39_4.Left = triangle39_1.Left
                                            triangle39_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§

            For Module2.h = 1 To 61
                ' The same overlap pass runs again here, this time against the left-side snap, and
                ' it also runs when trg2 is 0.
                For Module2.i = 2 To 6 Step 2

                    Module2.triangle4 = "triangle" + CStr(Module2.h) & "_" & CStr(Module2.i)


                    For Each Module2.ctrl4 In Me.Panel1.Controls

                        If Module2.ctrl4.Name = Module2.triangle4 Then

                            If Module2.ctrl4.Enabled = False Then

                                If triangle39_4.Top = Module2.ctrl4.Top And triangle39_4.Left = Module2.ctrl4.Left And Module2.ctrl4.Name <> "triangle39_4" Then

                                    triangle39_4.Enabled = True

                                    triangle39_4.Top = triangle39_1.Top
                                    triangle39_4.Left = triangle39_1.Left

                                    triangle39_4.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§ SEUL §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§

            If Module2.trg2 = 1 Then

                ' This form is filled like the first one, but row 1 pairs chiffre2g with chiffre1d
                ' and row 2 pairs chiffre3d with chiffre1g.
                Dim tout2 As New calculseul

                tout2.Show()

                Timer2.Enabled = True

                valide.Text = "1"

                If Module2.operation = 1 Then
                    tout2.chiffre1.Text = Module2.chiffre2g
                    tout2.chiffre2.Text = Module2.chiffre1d
                    tout2.signe1.Text = "+"
                ElseIf Module2.operation = 2 Then
                    ' On a tie between chiffre2g and chiffre1d, the else branch shows chiffre1d
                    ' first.
                    If Module2.chiffre2g > Module2.chiffre1d Then
                        tout2.chiffre1.Text = Module2.chiffre2g
                        tout2.chiffre2.Text = Module2.chiffre1d

                    Else
                        tout2.chiffre1.Text = Module2.chiffre1d
                        tout2.chiffre2.Text = Module2.chiffre2g
                    End If
                    tout2.signe1.Text = "-"
                ElseIf Module2.operation = 3 Then
                    Randomize()
                    Module2.mul = Int((2 * Rnd()) + 1)
                    If Module2.mul = 1 Then
                        tout2.chiffre1.Text = Module2.chiffre2g
                        tout2.chiffre2.Text = Module2.chiffre1d
                    Else
                        tout2.chiffre1.Text = Module2.chiffre1d
                        tout2.chiffre2.Text = Module2.chiffre2g
                    End If
                    tout2.signe1.Text = "x"
                ElseIf Module2.operation = 4 Then
                    If Module2.chiffre2g > Module2.chiffre1d Then
                        tout2.chiffre1.Text = Module2.chiffre2g
                        tout2.chiffre2.Text = Module2.chiffre1d
                    Else
                        tout2.chiffre1.Text = Module2.chiffre1d
                        tout2.chiffre2.Text = Module2.chiffre2g
                    End If
                    tout2.signe1.Text = ":"
                End If

                If Module2.trd2 = 1 Then
                    If Module2.operation = 1 Then
                        tout2.chiffre3.Text = Module2.chiffre3d
                        tout2.chiffre4.Text = Module2.chiffre1g
                        tout2.signe2.Text = "+"
                    ElseIf Module2.operation = 2 Then
                        If Module2.chiffre3d > Module2.chiffre1g Then
                            tout2.chiffre3.Text = Module2.chiffre3d
                            tout2.chiffre4.Text = Module2.chiffre1g
                        Else
                            tout2.chiffre3.Text = Module2.chiffre1g
                            tout2.chiffre4.Text = Module2.chiffre3d
                        End If
                        tout2.signe2.Text = "-"
                    ElseIf Module2.operation = 3 Then
                        Randomize()
                        Module2.mul = Int((2 * Rnd()) + 1)
                        If Module2.mul = 1 Then
                            tout2.chiffre3.Text = Module2.chiffre3d
                            tout2.chiffre4.Text = Module2.chiffre1g
                        Else
                            tout2.chiffre3.Text = Module2.chiffre1g
                            tout2.chiffre4.Text = Module2.chiffre3d
                        End If
                        tout2.signe2.Text = "x"
                    ElseIf Module2.operation = 4 Then
                        If Module2.chiffre3d > Module2.chiffre1g Then
                            tout2.chiffre3.Text = Module2.chiffre3d
                            tout2.chiffre4.Text = Module2.chiffre1g
                        Else
                            tout2.chiffre3.Text = Module2.chiffre1g
                            tout2.chiffre4.Text = Module2.chiffre3d
                        End If
                        tout2.signe2.Text = ":"
                    End If
                End If

                If Module2.trh2 = 1 Then
                    If Module2.operation = 1 Then
                        tout2.chiffre5.Text = Module2.chiffre4b
                        tout2.chiffre6.Text = Module2.chiffre1h
                        tout2.signe3.Text = "+"
                    ElseIf Module2.operation = 2 Then
                        If Module2.chiffre4b > Module2.chiffre1h Then
                            tout2.chiffre5.Text = Module2.chiffre4b
                            tout2.chiffre6.Text = Module2.chiffre1h
                        Else
                            tout2.chiffre5.Text = Module2.chiffre1h
                            tout2.chiffre6.Text = Module2.chiffre4b
                        End If
                        tout2.signe3.Text = "-"
                    ElseIf Module2.operation = 3 Then
                        Randomize()
                        Module2.mul = Int((2 * Rnd()) + 1)
                        If Module2.mul = 1 Then
                            tout2.chiffre5.Text = Module2.chiffre4b
                            tout2.chiffre6.Text = Module2.chiffre1h

                        Else
                            tout2.chiffre5.Text = Module2.chiffre1h
                            tout2.chiffre6.Text = Module2.chiffre4b
                        End If
                        tout2.signe3.Text = "x"

                    ElseIf Module2.operation = 4 Then
                        If Module2.chiffre4b > Module2.chiffre1h Then
                            tout2.chiffre5.Text = Module2.chiffre4b
                            tout2.chiffre6.Text = Module2.chiffre1h

                        Else
                            tout2.chiffre5.Text = Module2.chiffre1h
                            tout2.chiffre6.Text = Module2.chiffre4b

                        End If
                        tout2.signe3.Text = ":"

                    End If
                End If
                ' As with the first form, each row that is missing a neighbor gets "/" operands
                ' and a disabled result box.
                If Module2.trd2 = 0 Then
                    tout2.chiffre3.Text = "/"
                    tout2.chiffre4.Text = "/"
                    tout2.resultat2.Text = "/"
                    tout2.resultat2.Enabled = False
                End If
                If Module2.trh2 = 0 Then
                    tout2.chiffre5.Text = "/"
                    tout2.chiffre6.Text = "/"
                    tout2.resultat3.Text = "/"
                    tout2.resultat3.Enabled = False
                End If
                If Module2.trd2 = 0 And Module2.trh2 = 0 Then
                    tout2.total.Text = "/"
                    tout2.total.Enabled = False
                End If
                If Module2.chiffremultiple = 1 Then
                    tout2.m1.Text = Module2.nombrechiffre & " " & "x"
                    tout2.m2.Text = Module2.nombrechiffre & " " & "x"
                    If Module2.trd2 = 1 Then
                        tout2.m3.Text = Module2.nombrechiffre & " " & "x"
                        tout2.m4.Text = Module2.nombrechiffre & " " & "x"
                    End If
                    If Module2.trh2 = 1 Then
                        tout2.m5.Text = Module2.nombrechiffre & " " & "x"
                        tout2.m6.Text = Module2.nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If
        ' §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§
        If Module2.trg1 = 0 And Module2.trg2 = 0 Then

            ' The third attempt runs only when neither side snap happened. Here the tile must land
            ' about 53 pixels below a placed odd-suffix tile, and the candidate is judged by its
            ' "b" key.
            For Module2.a = 1 To 61

                For Module2.b = 1 To 5 Step 2

                    Module2.triangle = "triangle" + CStr(Module2.a) & "_" & CStr(Module2.b)


                    For Each Module2.ctrl In Me.Panel1.Controls

                        If Module2.ctrl.Name = Module2.triangle Then

                            If Module2.ctrl.Enabled = False And triangle39_4.Top < Me.socle1.Top - Me.triangle1_1.Height Then


                                Module2.couleur1 = "coul" + Mid(Module2.triangle, 9, 12) + "b"
                                Call couleur_triangle()

                                ' For example, with a candidate at Top 40 and Left 120, a drop at
                                ' Top 96 and Left 118 gives 96 - 40 - 53 = 3 and -2, so the tile
                                ' snaps to Top 93 and Left 120.
                                If triangle39_4.Top - Module2.ctrl.Top - 53 <= 10 And triangle39_4.Top - Module2.ctrl.Top - 53 >= -10 And triangle39_4.Left - Module2.ctrl.Left <= 10 And triangle39_4.Left - Module2.ctrl.Left >= -10 Then

                                    If Module2.couleur = 2 Or Module2.couleur = 4 Then
                                        Module2.chiffre = "coul" + Mid(Module2.triangle, 9, 12) + "b"
                                        Call chiffrage()
                                        ' chiffre2b becomes row 1's first operand and is paired
                                        ' with chiffre1h.
                                        Module2.chiffre2b = Module2.chiffreb
                                        triangle39_4.Top = Module2.ctrl.Top + 53
                                        triangle39_4.Left = Module2.ctrl.Left

                                        triangle39_4.Enabled = False
                                        Module2.trg3 = 1
                                    Else
                                        triangle39_4.Top = triangle39_1.Top
                                        triangle39_4.Left = triangle39_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If


                        End If
                    Next
                Next
            Next
            ' §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§ en bas à gauche §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§

            If Module2.trg3 = 1 Then

                For Module2.c = 1 To 61
                    For Module2.d = 1 To 5 Step 2

                        Module2.triangle2 = "triangle" + CStr(Module2.c) & "_" & CStr(Module2.d)

                        For Each Module2.ctrl2 In Me.Panel1.Controls

                            If Module2.ctrl2.Name = Module2.triangle2 Then

                                If Module2.ctrl2.Enabled = False Then

                                    Module2.couleur1 = "coul" + Mid(Module2.triangle2, 9, 12) + "d"
                                    Call couleur_triangle()


                                    ' The neighbor 30 pixels to the left is judged by its "d" key,
                                    ' and its value goes to chiffre3d for row 2.
                                    If triangle39_4.Left - 30 = Module2.ctrl2.Left And triangle39_4.Top = Module2.ctrl2.Top Then

                                        If Module2.couleur = 3 Or Module2.couleur = 4 Then
                                            Module2.chiffre = "coul" + Mid(Module2.triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            Module2.chiffre3d = Module2.chiffred

                                            Module2.trd3 = 1
                                        Else
                                            triangle39_4.Top = triangle39_1.Top
                                            triangle39_4.Left = triangle39_1.Left
                                            triangle39_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§ en bas à droite §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§

            If Module2.trg3 = 1 Then

                For Module2.f = 1 To 61

                    For Module2.g = 1 To 5 Step 2

                        Module2.triangle3 = "triangle" + CStr(Module2.f) & "_" & CStr(Module2.g)

                        For Each Module2.ctrl3 In Me.Panel1.Controls

                            If Module2.ctrl3.Name = Module2.triangle3 Then

                                If Module2.ctrl3.Enabled = False Then

                                    Module2.couleur1 = "coul" + Mid(Module2.triangle3, 9, 12) + "g"
                                    Call couleur_triangle()

                                    ' The neighbor 30 pixels to the right is judged by its "g"
                                    ' key, so codes 1 or 4 pass, and its value goes to chiffre4g
                                    ' for row 3.
                                    If triangle39_4.Left + 30 = Module2.ctrl3.Left And triangle39_4.Top = Module2.ctrl3.Top Then

                                        If Module2.couleur = 1 Or Module2.couleur = 4 Then
                                            Module2.chiffre = "coul" + Mid(Module2.triangle3, 9, 12) + "g"
                                            Call chiffrage()
                                            Module2.chiffre4g = Module2.chiffreg

                                            Module2.trh3 = 1
                                        Else
                                            triangle39_4.Top = triangle39_1.Top
                                            triangle39_4.Left = triangle39_1.Left
                                            triangle39_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§
            For Module2.h = 1 To 61
                ' This is the final overlap pass for the below-snap, again skipping triangle39_4
                ' by name.
                For Module2.i = 2 To 6 Step 2

                    Module2.triangle4 = "triangle" + CStr(Module2.h) & "_" & CStr(Module2.i)


                    For Each Module2.ctrl4 In Me.Panel1.Controls

                        If Module2.ctrl4.Name = Module2.triangle4 Then

                            If Module2.ctrl4.Enabled = False Then

                                If triangle39_4.Top = Module2.ctrl4.Top And triangle39_4.Left = Module2.ctrl4.Left And Module2.ctrl4.Name <> "triangle39_4" Then

                                    triangle39_4.Enabled = True

                                    triangle39_4.Top = triangle39_1.Top
                                    triangle39_4.Left = triangle39_1.Left

                                    triangle39_4.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§

            If Module2.trg3 = 1 Then

                ' In this third form, row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d
                ' with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
                Dim tout3 As New calculseul

                tout3.Show()
                Timer2.Enabled = True

                valide.Text = "1"

                If Module2.operation = 1 Then
                    tout3.chiffre1.Text = Module2.chiffre2b
                    tout3.chiffre2.Text = Module2.chiffre1h
                    tout3.signe1.Text = "+"
                ElseIf Module2.operation = 2 Then
                    If Module2.chiffre2b > Module2.chiffre1h Then
                        tout3.chiffre1.Text = Module2.chiffre2b
                        tout3.chiffre2.Text = Module2.chiffre1h
                    Else
                        tout3.chiffre1.Text = Module2.chiffre1h
                        tout3.chiffre2.Text = Module2.chiffre2b
                    End If
                    tout3.signe1.Text = "-"
                ElseIf Module2.operation = 3 Then
                    Randomize()
                    Module2.mul = Int((2 * Rnd()) + 1)
                    If Module2.mul = 1 Then
                        tout3.chiffre1.Text = Module2.chiffre2b
                        tout3.chiffre2.Text = Module2.chiffre1h
                    Else
                        tout3.chiffre1.Text = Module2.chiffre1h
                        tout3.chiffre2.Text = Module2.chiffre2b
                    End If
                    tout3.signe1.Text = "x"
                ElseIf Module2.operation = 4 Then
                    If Module2.chiffre2b > Module2.chiffre1h Then
                        tout3.chiffre1.Text = Module2.chiffre2b
                        tout3.chiffre2.Text = Module2.chiffre1h

                    Else
                        tout3.chiffre1.Text = Module2.chiffre1h
                        tout3.chiffre2.Text = Module2.chiffre2b

                    End If
                    tout3.signe1.Text = ":"

                End If

                If Module2.trd3 = 1 Then

                    If Module2.operation = 1 Then
                        tout3.chiffre3.Text = Module2.chiffre3d
                        tout3.chiffre4.Text = Module2.chiffre1g
                        tout3.signe2.Text = "+"
                    ElseIf Module2.operation = 2 Then
                        If Module2.chiffre3d > Module2.chiffre1g Then
                            tout3.chiffre3.Text = Module2.chiffre3d
                            tout3.chiffre4.Text = Module2.chiffre1g
                        Else
                            tout3.chiffre3.Text = Module2.chiffre1g
                            tout3.chiffre4.Text = Module2.chiffre3d
                        End If
                        tout3.signe2.Text = "-"
                    ElseIf Module2.operation = 3 Then
                        Randomize()
                        Module2.mul = Int((2 * Rnd()) + 1)
                        If Module2.mul = 1 Then
                            tout3.chiffre3.Text = Module2.chiffre3d
                            tout3.chiffre4.Text = Module2.chiffre1g
                        Else
                            tout3.chiffre3.Text = Module2.chiffre1g
                            tout3.chiffre4.Text = Module2.chiffre3d
                        End If
                        tout3.signe2.Text = "x"
                    ElseIf Module2.operation = 4 Then
                        If Module2.chiffre3d > Module2.chiffre1g Then
                            tout3.chiffre3.Text = Module2.chiffre3d
                            tout3.chiffre4.Text = Module2.chiffre1g

                        Else
                            tout3.chiffre3.Text = Module2.chiffre1g
                            tout3.chiffre4.Text = Module2.chiffre3d

                        End If
                        tout3.signe2.Text = ":"
                    End If
                End If

                If Module2.trh3 = 1 Then

                    If Module2.operation = 1 Then
                        tout3.chiffre5.Text = Module2.chiffre4g
                        tout3.chiffre6.Text = Module2.chiffre1d
                        tout3.signe3.Text = "+"
                    ElseIf Module2.operation = 2 Then

                        ' On a tie between chiffre4g and chiffre1d, the else branch shows
                        ' chiffre1d first.
                        If Module2.chiffre4g > Module2.chiffre1d Then
                            tout3.chiffre5.Text = Module2.chiffre4g
                            tout3.chiffre6.Text = Module2.chiffre1d
                        Else
                            tout3.chiffre5.Text = Module2.chiffre1d
                            tout3.chiffre6.Text = Module2.chiffre4g
                        End If
                        tout3.signe3.Text = "-"
                    ElseIf Module2.operation = 3 Then

                        Randomize()
                        Module2.mul = Int((2 * Rnd()) + 1)
                        If Module2.mul = 1 Then
                            tout3.chiffre5.Text = Module2.chiffre4g
                            tout3.chiffre6.Text = Module2.chiffre1d

                        Else
                            tout3.chiffre5.Text = Module2.chiffre1d
                            tout3.chiffre6.Text = Module2.chiffre4g
                        End If
                        tout3.signe3.Text = "x"
                    ElseIf Module2.operation = 4 Then
                        If Module2.chiffre4g > Module2.chiffre1d Then
                            tout3.chiffre5.Text = Module2.chiffre4g
                            tout3.chiffre6.Text = Module2.chiffre1d

                        Else
                            tout3.chiffre5.Text = Module2.chiffre1d
                            tout3.chiffre6.Text = Module2.chiffre4g

                        End If
                        tout3.signe3.Text = ":"

                    End If
                End If

                If Module2.trd3 = 0 Then
                    tout3.chiffre3.Text = "/"
                    tout3.chiffre4.Text = "/"
                    tout3.resultat2.Text = "/"
                    tout3.resultat2.Enabled = False
                End If
                If Module2.trh3 = 0 Then
                    tout3.chiffre5.Text = "/"
                    tout3.chiffre6.Text = "/"
                    tout3.resultat3.Text = "/"
                    tout3.resultat3.Enabled = False
                End If
                If Module2.trd3 = 0 And Module2.trh3 = 0 Then
                    tout3.total.Text = "/"
                    tout3.total.Enabled = False
                End If

                If Module2.chiffremultiple = 1 Then

                    tout3.m1.Text = Module2.nombrechiffre & " " & "x"
                    tout3.m2.Text = Module2.nombrechiffre & " " & "x"
                    If Module2.trd3 = 1 Then
                        tout3.m3.Text = Module2.nombrechiffre & " " & "x"
                        tout3.m4.Text = Module2.nombrechiffre & " " & "x"
                    End If
                    If Module2.trh3 = 1 Then
                        tout3.m5.Text = Module2.nombrechiffre & " " & "x"
                        tout3.m6.Text = Module2.nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If


        '§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§ PLACEMENT SUIVANT TRIANGLE §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§

        If Module2.trg1 = 0 And Module2.trg2 = 0 And Module2.trg3 = 0 Then

            ' When no attempt snapped, the tile may still sit at its drop point, for example when
            ' it was dropped below the socle1 line or far from every candidate, so it is returned
            ' to triangle39_1's coordinates.
            triangle39_4.Top = triangle39_1.Top
            triangle39_4.Left = triangle39_1.Left
        End If

        ' Reaching this line means no Exit Sub fired, so a rejected neighbor or an overlap never
        ' counts. At most one of the three trg flags can be 1, so the counter rises by exactly one
        ' per accepted placement.
        If Module2.trg1 = 1 Or Module2.trg2 = 1 Or Module2.trg3 = 1 Then
            Module2.compteurtriangle = Module2.compteurtriangle + 1
            ' The counter's new value is shown in compteur.Text.
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
