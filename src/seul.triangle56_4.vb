' Handles the release of the triangle56_4 piece on Panel1. A right click swaps the piece for
' triangle56_5. Any other release tries to snap the piece against an already placed triangle and
' turns the touching edges into arithmetic exercises. Three placement modes are tried in turn:
' just right of a placed odd-numbered triangle, just left of one, then 53 pixels below one, and
' each later mode runs only while the earlier ones found nothing. After a snap, the mode checks
' the piece's other two neighbours by exact position, tests each neighbour's colour, and checks
' for overlap with placed even-numbered triangles; a failed colour or overlap test sends the piece
' to triangle56_1's position and exits. Before each couleur_triangle call the code sets couleur1
' and afterwards reads couleur; before each chiffrage call it sets chiffre and afterwards reads
' chiffred, chiffreg or chiffreb.
Partial Public Class seul
    Inherits Form

    Private Sub triangle56_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle56_4.MouseUpEvent
        ' Button code 2 only swaps the visible piece and returns. BringToFront puts triangle56_5
        ' above any controls that overlap it.
        If e.button = 2 Then
            triangle56_4.Visible = False
            triangle56_5.Visible = True
            triangle56_5.BringToFront()
            Exit Sub
        End If
        ' Only a release with code 1 clears _mouseDown; a release with any other code except 2
        ' still runs the scans but leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All flags are cleared on every button release, so a result from an earlier drop never
        ' carries into this one. A right click does not run the placement scan.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own operands. Each is later paired with the value on the facing
        ' side of a neighbour: chiffre1g with a "d" value, chiffre1d with a "g" value and
        ' chiffre1h with a "b" value.
        chiffre1g = 4
        chiffre1d = 3
        chiffre1h = 2


        ' Mode one scans the odd-indexed names a_1, a_3 and a_5 for a from 1 to 61, which gives
        ' 183 names. Each name is compared against every control in Panel1, and names with no
        ' matching control are skipped. This piece's index is 4, so it never matches itself here.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled triangles count as placed, since a snap disables the piece. The
                        ' height guard lets the piece snap only while its Top is more than one
                        ' triangle1_1 height above socle1's Top. For example, with socle1.Top 500
                        ' and a height of 53, Top must be below 447.
                        If ctrl.Enabled = False And triangle56_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the index part, so "triangle12_3" gives "coul12_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is looked up before the position test, so the lookup runs
                            ' for every placed triangle in the scan, including those far from the
                            ' piece.
                            couleur_triangle()
                            ' The target is the placed triangle's Top and its Left plus 30, with
                            ' 10 pixels of slack each way. With ctrl at (200, 100) the target Left
                            ' is 130: a piece at (206, 138) matches, while one at Left 141 is 11
                            ' off and does not.
                            If triangle56_4.Top - ctrl.Top <= 10 And triangle56_4.Top - ctrl.Top >= -10 And triangle56_4.Left - (ctrl.Left + 30) <= 10 And triangle56_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' This side accepts only colours 3 and 4. Any other colour ends
                                ' the whole handler through Exit Sub, so modes two and three are
                                ' not tried, unlike a plain miss, which falls through.
                                If couleur = 3 Or couleur = 4 Then
                                    ' The same "d" name goes to chiffrage, and the value for a "d"
                                    ' side comes back in chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset is what lets the neighbour
                                    ' scans below match, because they compare positions with
                                    ' strict equality. Disabling the piece marks it as placed, the
                                    ' state these scans look for in other triangles.
                                    triangle56_4.Top = ctrl.Top
                                    triangle56_4.Left = ctrl.Left + 30
                                    triangle56_4.Enabled = False
                                    ' The scan keeps going after a match. If a later placed
                                    ' triangle also falls within the slack, the piece snaps again
                                    ' and chiffre2d is overwritten.
                                    trg1 = 1
                                Else
                                    triangle56_4.Top = triangle56_1.Top
                                    triangle56_4.Left = triangle56_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This runs only after a mode-one snap. It looks for a placed triangle exactly 30 pixels
        ' to the piece's right at the same Top, and it accepts any colour from 1 to 4 on that
        ' triangle's "g" side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Strict equality works here only because the piece was just
                                ' snapped onto the grid offset.
                                If triangle56_4.Left + 30 = ctrl2.Left And triangle56_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejection undoes the snap: the piece returns to
                                        ' triangle56_1's position and is enabled again. trg1 stays
                                        ' 1, but Exit Sub skips the exercise form and the counter.
                                        triangle56_4.Top = triangle56_1.Top
                                        triangle56_4.Left = triangle56_1.Left
                                        triangle56_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This looks for a placed triangle exactly 53 pixels above at the same Left. Its "b" side
        ' must have colour 2 or 4, and its value goes to chiffre4b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle56_4.Top - 53 = ctrl3.Top And triangle56_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle56_4.Top = triangle56_1.Top
                                        triangle56_4.Left = triangle56_1.Left
                                        triangle56_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap check looks at placed even-indexed triangles sitting exactly at the piece's
        ' position, and it runs whether or not mode one snapped. The name test excludes the piece
        ' itself, because index 4 is part of this set.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle56_4.Top = ctrl4.Top And triangle56_4.Left = ctrl4.Left And ctrl4.Name <> "triangle56_4" Then
                                triangle56_4.Enabled = True
                                triangle56_4.Top = triangle56_1.Top
                                triangle56_4.Left = triangle56_1.Left
                                triangle56_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Each successful mode-one snap opens a new calculseul instance. Timer2 and valide are set
        ' only on this path, never for a miss or a rejection.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"


            ' operation picks the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other value
            ' leaves signe1 and the first operands unset.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' The larger value goes first. If chiffre2d is 7, the form shows "7 - 4"; if
                    ' it is 2, the form shows "4 - 2". When the two are equal, the else branch
                    ' puts chiffre1g first.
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
                        ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd +
                        ' 1) is 1 or 2. For example, Rnd 0.73 gives 2.46, which becomes 2. Only
                        ' the order of the operands is random, since the product is the same
                        ' either way.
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
                        If operation = 4 Then
                            ' Division also puts the larger value first, for example 8 : 4 rather
                            ' than 4 : 8.
                            If chiffre2d > chiffre1g Then
                                calcul.chiffre1.Text = chiffre2d
                                calcul.chiffre2.Text = chiffre1g

                            Else
                                calcul.chiffre1.Text = chiffre1g
                                calcul.chiffre2.Text = chiffre2d

                            End If

                            calcul.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' The second pair is filled only when the right-hand neighbour was found. It pairs
            ' that neighbour's "g" value chiffre3g with the piece's chiffre1d.
            If trd1 = 1 Then

                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                Else
                    If operation = 2 Then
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

                                End If

                                calcul.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If


            ' The third pair comes from the triangle above, pairing chiffre4b with the piece's
            ' chiffre1h.
            If trh1 = 1 Then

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
                                End If

                                calcul.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' A missing neighbour's pair shows "/" and its result box is disabled, so only the
            ' found pairs stay editable.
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

            ' The total is disabled only when both optional pairs are missing, which leaves a
            ' single exercise.
            If trd1 = 0 And trh1 = 0 Then

                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each operand of a shown pair gets a label made of
            ' nombrechiffre and " x". Labels m1 and m2 are always set, while m3 to m6 are set only
            ' for found pairs.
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


        ' Mode two runs only if mode one did not snap. Here the piece sits just left of a placed
        ' triangle: the target is that triangle's Top and its Left minus 30, and any colour from 1
        ' to 4 on its "g" side is accepted.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle56_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' With ctrl at (200, 100) the target Left is 70, so a piece at
                                ' Left 62 gives -8 and matches. A piece at Left 58 gives -12 and
                                ' does not.
                                If triangle56_4.Top - ctrl.Top <= 10 And triangle56_4.Top - ctrl.Top >= -10 And triangle56_4.Left - (ctrl.Left - 30) <= 10 And triangle56_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle56_4.Top = ctrl.Top
                                        triangle56_4.Left = ctrl.Left - 30
                                        triangle56_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this mode.
                                        gauche = 1
                                    Else
                                        triangle56_4.Top = triangle56_1.Top
                                        triangle56_4.Left = triangle56_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This looks for a placed triangle exactly 30 pixels to the piece's left. Its "d" side
            ' must have colour 3 or 4, and its value goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle56_4.Left - 30 = ctrl2.Left And triangle56_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle56_4.Top = triangle56_1.Top
                                            triangle56_4.Left = triangle56_1.Left
                                            triangle56_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The upper-neighbour rule is the same as in mode one: 53 pixels higher, "b" colour 2
            ' or 4, value stored in chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle56_4.Top - 53 = ctrl3.Top And triangle56_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle56_4.Top = triangle56_1.Top
                                            triangle56_4.Left = triangle56_1.Left
                                            triangle56_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap check sits inside the mode-two block, so it runs only when mode one
            ' found nothing. It sends the piece home even if mode two did not snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle56_4.Top = ctrl4.Top And triangle56_4.Left = ctrl4.Left And ctrl4.Name <> "triangle56_4" Then
                                    triangle56_4.Enabled = True
                                    triangle56_4.Top = triangle56_1.Top
                                    triangle56_4.Left = triangle56_1.Left
                                    triangle56_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In this mode the piece's right edge meets the placed triangle's left side. The first
            ' pair is therefore chiffre2g with chiffre1d, and the other pairs use chiffre1g and
            ' chiffre1h.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"


                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' The larger value goes first. If chiffre2g is 5, the form shows "5 - 3";
                        ' if it is 1, it shows "3 - 1".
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
                            ' As in mode one, Int(2 * Rnd + 1) gives 1 or 2 and only swaps the
                            ' order of the operands.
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

                ' The left-hand neighbour's "d" value chiffre3d is paired with the piece's left
                ' operand chiffre1g.
                If trd2 = 1 Then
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


                ' The upper neighbour's chiffre4b is paired with chiffre1h, the same pairing as in
                ' mode one.
                If trh2 = 1 Then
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
                                    End If

                                    calcul.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Pairs for neighbours that were not found are blanked with "/" and disabled, as
                ' in mode one.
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

                ' With only the first pair present, the total box is blanked and disabled as well.
                If trd2 = 0 And trh2 = 0 Then

                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If


                ' The multiplier labels follow the same rule as in mode one: m1 and m2 always, and
                ' the other labels only for found pairs.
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


        ' Mode three runs only when neither side mode snapped. The piece must sit 53 pixels below
        ' a placed triangle at the same Left, within 10 pixels each way. With ctrl.Top 200, a
        ' piece at Top 260 gives 260 - 200 - 53 = 7 and matches.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle56_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle56_4.Top - ctrl.Top - 53 <= 10 And triangle56_4.Top - ctrl.Top - 53 >= -10 And triangle56_4.Left - ctrl.Left <= 10 And triangle56_4.Left - ctrl.Left >= -10 Then
                                    ' The placed triangle's "b" side must have colour 2 or 4. Its
                                    ' value becomes chiffre2b, and the piece snaps to exactly 53
                                    ' pixels below.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle56_4.Top = ctrl.Top + 53
                                        triangle56_4.Left = ctrl.Left
                                        triangle56_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle56_4.Top = triangle56_1.Top
                                        triangle56_4.Left = triangle56_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This looks for a left-hand neighbour exactly 30 pixels away. Its "d" side must have
            ' colour 3 or 4, and a match sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle56_4.Left - 30 = ctrl2.Left And triangle56_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle56_4.Top = triangle56_1.Top
                                            triangle56_4.Left = triangle56_1.Left
                                            triangle56_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' In this mode the third check is a right-hand neighbour rather than an upper one. Its
            ' "g" value is stored in chiffre4g, and a match sets trh3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle56_4.Left + 30 = ctrl3.Left And triangle56_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle56_4.Top = triangle56_1.Top
                                            triangle56_4.Left = triangle56_1.Left
                                            triangle56_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This overlap check runs after both mode-three neighbour scans, and even if mode
            ' three did not snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle56_4.Top = ctrl4.Top And triangle56_4.Left = ctrl4.Left And ctrl4.Name <> "triangle56_4" Then
                                    triangle56_4.Enabled = True
                                    triangle56_4.Top = triangle56_1.Top
                                    triangle56_4.Left = triangle56_1.Left
                                    triangle56_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The first pair joins the placed triangle's bottom value chiffre2b with the piece's
            ' top operand chiffre1h.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"


                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' For subtraction, chiffre2b 6 against chiffre1h 2 shows "6 - 2", while
                        ' chiffre2b 1 shows "2 - 1".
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
                            ' Int(2 * Rnd + 1) again gives 1 or 2 and only swaps the order of the
                            ' two factors.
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




                ' The left-hand neighbour's chiffre3d is paired with the piece's left operand
                ' chiffre1g.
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

                ' The right-hand neighbour's chiffre4g is paired with the piece's right operand
                ' chiffre1d.
                If trh3 = 1 Then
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
                ' Pairs for neighbours that were not found show "/" and their result boxes are
                ' disabled.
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
                ' The total box is blanked and disabled only when the snap produced a single pair.
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If


                ' The operand labels use nombrechiffre and follow the found pairs, as in the other
                ' two modes.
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

        ' A plain miss reaches this point without any Exit Sub and sends the piece back to
        ' triangle56_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle56_4.Top = triangle56_1.Top
            triangle56_4.Left = triangle56_1.Left
        End If
        ' The counter goes up once per successful snap. Every rejection path leaves through Exit
        ' Sub before reaching this line, so a rejected drop is never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
