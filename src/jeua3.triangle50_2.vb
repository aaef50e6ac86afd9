' Handles the release of the draggable piece triangle50_2 inside Panel1. A right click swaps it
' for triangle50_3; any other release tests the piece against the disabled controls named
' triangle<n>_<m>, which count as already placed. It tries three anchorings in order: to the right
' of a placed triangle, to its left, then 53 px below it. After snapping to an anchor it looks for
' more placed neighbours on the other sides, and any colour or overlap failure puts the piece back
' on triangle50_1 and leaves the handler. A successful placement opens a calculseul form with one
' to three operations and increments the placement counter.
Imports System.Math
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The state this handler reads and writes is not declared in it, so it outlives each call.
    ''' That covers the tr* flags, couleur1/couleur, chiffre and the chiffre* values, the loop
    ''' counters a to i and the ctrl variables. It is also the channel through which
    ''' couleur_triangle and chiffrage exchange values with this code.
    ''' </summary>
    Private Sub triangle50_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle50_2.MouseUpEvent
        ' Button 2 is the right button, which swaps triangle50_2 for triangle50_3. The handler
        ' leaves here, so the placement checks below do not run.
        If e.button = 2 Then
            triangle50_2.Visible = False
            triangle50_3.Visible = True
            triangle50_3.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears _mouseDown. Other buttons apart from 2 still go
        ' through every placement check below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Each anchoring has its own three flags: trg* is set when the piece snaps to an anchor,
        ' trd* and trh* when a further neighbour is found. They must be reset on every release
        ' because they persist, and the final counter test and the form filling read them.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's own side values, set again on every release. Across all three
        ' anchorings, chiffre1g is paired with a neighbour 30 px to the left, chiffre1d with one
        ' 30 px to the right, and chiffre1h with one 53 px above.
        chiffre1g = 5
        chiffre1d = 6
        chiffre1h = 2


        ' First anchoring scans the names triangle1_1 to triangle61_5, using only odd second
        ' indices (b = 1, 3, 5). That gives 183 names, and triangle50_2 itself can never be a
        ' candidate.
        a = 1
        Do While a <= 61
            b = 1
            Do While b <= 5
                triangle = "triangle" + a.ToString + "_" + b.ToString


                ' Every candidate name costs a full pass over Panel1.Controls. A name with no
                ' matching control simply produces no match.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls are treated as placed pieces. The test also
                        ' applies only when the piece was dropped higher than socle1.Top minus
                        ' triangle1_1's height; below that line nothing snaps and the piece is
                        ' sent back at the end.
                        If ctrl.Enabled = False And triangle50_2.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" has 8 characters, so Mid from position 9 keeps the index
                            ' suffix: triangle12_3 gives "12_3" and couleur1 "coul12_3d". couleur
                            ' is tested only after couleur_triangle has run with this key.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()


                            ' The drop must lie within 10 px of the candidate's Top and within 10
                            ' px of a point 30 px right of its Left. With the candidate at Left
                            ' 100, Top 200 and the piece at Left 137, Top 195, the differences are
                            ' 137 − 130 = 7 and 195 − 200 = −5. Both pass, and the piece snaps to
                            ' Left 130, Top 200.
                            If triangle50_2.Top - ctrl.Top <= 10 And triangle50_2.Top - ctrl.Top >= -10 And (triangle50_2.Left - (ctrl.Left + 30) <= 10 And triangle50_2.Left - (ctrl.Left + 30) >= -10) Then


                                ' Only colour 1 or 4 on the anchor's "d" key is accepted. Any
                                ' other value sends the piece back and leaves the handler, so the
                                ' left and below anchorings are never tried for this release.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage is given the same "coul…d" key, and its result is
                                    ' read back through chiffred. That value becomes the first
                                    ' operand of the first row, paired with chiffre1g.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece's Top and Left are copied exactly from the anchor.
                                    ' This is why the neighbour scans below can compare positions
                                    ' with strict equality instead of the 10 px tolerance.
                                    triangle50_2.Top = ctrl.Top
                                    triangle50_2.Left = ctrl.Left + 30
                                    ' Disabling the snapped piece marks it as placed, like the
                                    ' controls being scanned. The overlap scan further down
                                    ' therefore has to exclude it by name.
                                    triangle50_2.Enabled = False
                                    ' The scan does not stop here. Remaining candidates are still
                                    ' tested against the piece's new snapped position.
                                    trg1 = 1
                                Else
                                    triangle50_2.Top = triangle50_1.Top
                                    triangle50_2.Left = triangle50_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next

                ' A step of 2 keeps the second index at 1, 3 and 5.
                b = b + 2
            Loop


            a = a + 1
        Loop


        'positionnement pour calculseul 50 à 60

        If trg1 = 1 Then

            ' This scan runs only after a right-side snap. It looks for a placed triangle whose
            ' Left is exactly 30 px greater than the piece's, at the same Top, which is the side
            ' opposite the anchor.
            c = 1
            Do While c <= 61
                d = 1
                Do While d <= 5
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' This uses the candidate's "g" key. The position test that
                                ' follows needs exact equality, because the piece was just snapped
                                ' to whole anchor coordinates.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                'si position is ok ----> ICI

                                If triangle50_2.Left + 30 = ctrl2.Left And triangle50_2.Top = ctrl2.Top Then

                                    ' The right-hand neighbour's "g" colour must be 3 or 4.
                                    ' Otherwise the whole placement is undone, including the snap,
                                    ' even though the anchor itself passed.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g becomes the second row's first operand, paired
                                        ' with the piece's chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                        'les 4 triangles pour calculseul

                                    Else

                                        ' The piece goes back to triangle50_1's position and
                                        ' Enabled is restored, reversing the False set when it
                                        ' snapped. Because the handler exits, compteurtriangle is
                                        ' not incremented and no form is opened.
                                        triangle50_2.Top = triangle50_1.Top
                                        triangle50_2.Left = triangle50_1.Left
                                        triangle50_2.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If

                    Next

                    d = d + 2
                Loop


                c = c + 1
            Loop

        End If

        'centre sous triangle1_5 
        If trg1 = 1 Then

            ' This scan looks for a placed triangle exactly 53 px above the piece (Top − 53 =
            ' ctrl3.Top) with the same Left, using its "b" key.
            f = 1
            Do While f <= 61
                g = 1
                Do While g <= 5
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                'si position is ok ----> ICI


                                If triangle50_2.Top - 53 = ctrl3.Top And triangle50_2.Left = ctrl3.Left Then

                                    ' Any colour from 1 to 4 is accepted for the upper neighbour's
                                    ' "b" key. Only a value outside that range, such as 0 or 5,
                                    ' rejects the placement.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffre4b becomes the third row's first operand, paired
                                        ' with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else

                                        triangle50_2.Top = triangle50_1.Top
                                        triangle50_2.Left = triangle50_1.Left
                                        triangle50_2.Enabled = True
                                        Exit Sub


                                    End If

                                End If
                            End If
                        End If
                    Next

                    g = g + 2
                Loop


                f = f + 1
            Loop

        End If

        'sous triangle2_5

        'strictement en dessous à gauche ou à droite sous triangle2_5

        h = 1
        ' The overlap check runs on every release that reaches this point, whether or not trg1 is
        ' set. It scans only even second indices (2, 4, 6), which are exactly the names the
        ' earlier scans skip. Any disabled one sitting at the piece's exact Top and Left rejects
        ' the drop.
        Do While h <= 61
            i = 2
            Do While i <= 6
                triangle4 = "triangle" + h.ToString + "_" + i.ToString


                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name exclusion is required because the snapped piece is itself
                            ' disabled and its name, triangle50_2, falls inside this scan. Without
                            ' it, every successful snap would collide with itself.
                            If triangle50_2.Top = ctrl4.Top And triangle50_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle50_2" Then
                                triangle50_2.Enabled = True
                                triangle50_2.Top = triangle50_1.Top
                                triangle50_2.Left = triangle50_1.Left
                                triangle50_2.Enabled = True
                                Exit Sub
                            End If


                        End If
                    End If
                Next
                i = i + 2
            Loop

            h = h + 1
        Loop

        'calcul1 triangle1_5 +triangle1_4g
        If trg1 = 1 Then
            ' Inside this If block, a names the new calculseul form and shadows the counter a used
            ' by the scans. The form is shown first and its fields are filled afterwards.
            Dim a As New calculseul
            a.Show()

            'operation 
            If operation = 1 Then '-->addition
                ' Addition always keeps the anchor's value first.
                a.chiffre1.Text = chiffre2d
                a.chiffre2.Text = chiffre1g
                a.signe1.Text = "+"
            ElseIf operation = 2 Then '--> soustraction
                ' Subtraction puts the larger value first, so the posed difference is not
                ' negative. For example, chiffre2d 3 against chiffre1g 5 gives "5 - 3". Equal
                ' values take the Else branch, where the order makes no difference.
                If chiffre2d > chiffre1g Then
                    a.chiffre1.Text = chiffre2d
                    a.chiffre2.Text = chiffre1g
                Else
                    a.chiffre1.Text = chiffre1g
                    a.chiffre2.Text = chiffre2d
                End If

                a.signe1.Text = "-"
            ElseIf operation = 3 Then '--> multiplication

                ' Randomize reseeds Rnd from the system timer before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. For example, Rnd 0.73 gives 2.46, then 2, which puts the piece's value
                ' first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    a.chiffre1.Text = chiffre2d
                    a.chiffre2.Text = chiffre1g
                Else
                    a.chiffre1.Text = chiffre1g
                    a.chiffre2.Text = chiffre2d
                End If

                a.signe1.Text = "x"
            ElseIf operation = 4 Then '--> division
                ' Division uses the same ordering rule as subtraction, so the larger value is the
                ' dividend.
                If chiffre2d > chiffre1g Then
                    a.chiffre1.Text = chiffre2d
                    a.chiffre2.Text = chiffre1g
                Else
                    a.chiffre1.Text = chiffre1g
                    a.chiffre2.Text = chiffre2d
                End If
                a.signe1.Text = ":"
            End If


            ' The second row is filled only when a right-hand neighbour was found. Otherwise it is
            ' blanked below.
            If trd1 = 1 Then

                'operation 
                If operation = 1 Then '-->addition
                    a.chiffre3.Text = chiffre3g
                    a.chiffre4.Text = chiffre1d
                    a.signe2.Text = "+"

                ElseIf operation = 2 Then '--> soustraction
                    If chiffre3g > chiffre1d Then
                        a.chiffre3.Text = chiffre3g
                        a.chiffre4.Text = chiffre1d
                    Else
                        a.chiffre3.Text = chiffre1d
                        a.chiffre4.Text = chiffre3g
                    End If
                    a.signe2.Text = "-"

                ElseIf operation = 3 Then '--> multiplication

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        a.chiffre3.Text = chiffre3g
                        a.chiffre4.Text = chiffre1d
                    Else
                        a.chiffre3.Text = chiffre1d
                        a.chiffre4.Text = chiffre3g
                    End If

                    a.signe2.Text = "x"

                ElseIf operation = 4 Then '--> division
                    If chiffre3g > chiffre1d Then
                        a.chiffre3.Text = chiffre3g
                        a.chiffre4.Text = chiffre1d
                    Else
                        a.chiffre3.Text = chiffre1d
                        a.chiffre4.Text = chiffre3g
                    End If
                    a.signe2.Text = ":"
                End If


            End If

            ' The third row is filled only when a neighbour 53 px above was found.
            If trh1 = 1 Then
                'operation 
                If operation = 1 Then '-->addition
                    a.chiffre5.Text = chiffre4b
                    a.chiffre6.Text = chiffre1h
                    a.signe3.Text = "+"

                ElseIf operation = 2 Then '--> soustraction
                    If chiffre4b > chiffre1h Then
                        a.chiffre5.Text = chiffre4b
                        a.chiffre6.Text = chiffre1h
                    Else
                        a.chiffre5.Text = chiffre1h
                        a.chiffre6.Text = chiffre4b
                    End If
                    a.signe3.Text = "-"
                ElseIf operation = 3 Then '--> multiplication

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        a.chiffre5.Text = chiffre4b
                        a.chiffre6.Text = chiffre1h
                    Else
                        a.chiffre5.Text = chiffre1h
                        a.chiffre6.Text = chiffre4b
                    End If

                    a.signe3.Text = "x"

                ElseIf operation = 4 Then '--> division
                    If chiffre4b > chiffre1h Then
                        a.chiffre5.Text = chiffre4b
                        a.chiffre6.Text = chiffre1h
                    Else
                        a.chiffre5.Text = chiffre1h
                        a.chiffre6.Text = chiffre4b
                    End If
                    a.signe3.Text = ":"
                End If


            End If

            ' A missing row is shown as "/" and its result box is disabled, so only rows backed by
            ' a real neighbour can be answered.
            If trd1 = 0 Then
                a.chiffre3.Text = "/"
                a.chiffre4.Text = "/"
                a.resultat2.Text = "/"
                a.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                a.chiffre5.Text = "/"
                a.chiffre6.Text = "/"
                a.resultat3.Text = "/"
                a.resultat3.Enabled = False
            End If

            ' total is disabled only when both extra rows are missing, that is, when the form
            ' holds a single operation.
            If trd1 = 0 And trh1 = 0 Then

                a.total.Text = "/"
                a.total.Enabled = False

            End If

            '8-        Multiplications à chiffre multiple
            If chiffremultiple = 1 Then
                ' With chiffremultiple = 1, each operand label gets nombrechiffre followed by "
                ' x". The first row always has labels; m3 to m6 get them only for rows that were
                ' filled.
                a.m1.Text = nombrechiffre & " x"
                a.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    a.m3.Text = nombrechiffre & " x"
                    a.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    a.m5.Text = nombrechiffre & " x"
                    a.m6.Text = nombrechiffre & " x"
                End If

            End If


        End If
        'calcul2 ou 3 triangle1_5 +triangle1_4g
        If trg1 = 0 Then

            'mise en place des triangles triangle4_1 triangle2_5 et triangle1_5 triangle1_4g triangle1_3g

            a = 1
            ' The second anchoring is reached only when the right-side anchoring found nothing. It
            ' snaps the piece 30 px to the left of a placed triangle and checks that triangle's
            ' "g" key.
            Do While a <= 61
                b = 1
                Do While b <= 5
                    triangle = "triangle" + a.ToString + "_" + b.ToString


                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle50_2.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor here sits on the piece's right, so its "g" side is
                                ' the one tested.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()


                                ' With the candidate at Left 100, Top 200 and the piece at Left
                                ' 75, Top 208, the differences are 75 − 70 = 5 and 208 − 200 = 8.
                                ' Both pass, and the piece snaps to Left 70, Top 200.
                                If triangle50_2.Top - ctrl.Top <= 10 And triangle50_2.Top - ctrl.Top >= -10 And triangle50_2.Left - (ctrl.Left - 30) <= 10 And triangle50_2.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Only colour 3 or 4 is accepted. Any other value sends the
                                    ' piece back and leaves before the below anchoring is tried.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre2g becomes the first row's first operand, paired
                                        ' with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle50_2.Top = ctrl.Top
                                        triangle50_2.Left = ctrl.Left - 30
                                        triangle50_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path. This handler never
                                        ' resets it.
                                        gauche = 1
                                    Else
                                        triangle50_2.Top = triangle50_1.Top
                                        triangle50_2.Left = triangle50_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next

                    b = b + 2
                Loop


                a = a + 1
            Loop

            'proposition triangle_2

            'positionnement pour calculseul 50 à 60

            If trg2 = 1 Then

                ' This looks for a placed triangle exactly 30 px to the left (Left − 30 =
                ' ctrl2.Left), opposite the right-hand anchor. It uses the "d" key and accepts
                ' only colour 1 or 4.
                c = 1
                Do While c <= 61
                    d = 1
                    Do While d <= 5
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' Exact equality is enough here, because the piece's Top and
                                    ' Left were just copied from the anchor.
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    'si position is ok
                                    If triangle50_2.Left - 30 = ctrl2.Left And triangle50_2.Top = ctrl2.Top Then


                                        'les 4 triangles pour calculseul
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            ' chiffre3d becomes the second row's first operand,
                                            ' paired with chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1


                                        Else

                                            ' A rejected left neighbour undoes the snap: the piece
                                            ' goes back and is re-enabled, with no form and no
                                            ' count.
                                            triangle50_2.Top = triangle50_1.Top
                                            triangle50_2.Left = triangle50_1.Left
                                            triangle50_2.Enabled = True
                                            Exit Sub


                                        End If
                                    End If
                                End If
                            End If

                        Next

                        d = d + 2
                    Loop


                    c = c + 1
                Loop

            End If


            'centre sous triangle1_5 
            If trg2 = 1 Then

                ' The upper-neighbour scan repeats the first anchoring's rule: exactly 53 px
                ' above, same Left, "b" colour 1 to 4.
                f = 1
                Do While f <= 61
                    g = 1
                    Do While g <= 5
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    'si position is ok ----> ICI


                                    If triangle50_2.Top - 53 = ctrl3.Top And triangle50_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            ' chiffre4b is shared with the first anchoring's third
                                            ' row. It is overwritten only when this scan matches.
                                            chiffre4b = chiffreb
                                            trh2 = 1


                                        Else

                                            triangle50_2.Top = triangle50_1.Top
                                            triangle50_2.Left = triangle50_1.Left
                                            triangle50_2.Enabled = True
                                            Exit Sub


                                        End If
                                    End If
                                End If
                            End If

                        Next

                        g = g + 2
                    Loop


                    f = f + 1
                Loop

            End If


            'sous triangle2_5

            'strictement en dessous à gauche ou à droite sous triangle2_5

            h = 1
            ' This is the same exact-position overlap scan over even indices, now applied after
            ' the left-side snap attempt. It runs even when trg2 stayed 0, before the below
            ' anchoring is tried.
            Do While h <= 61
                i = 2
                Do While i <= 6
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString


                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle50_2.Top = ctrl4.Top And triangle50_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle50_2" Then
                                    triangle50_2.Enabled = True
                                    triangle50_2.Top = triangle50_1.Top
                                    triangle50_2.Left = triangle50_1.Left
                                    triangle50_2.Enabled = True
                                    Exit Sub


                                End If

                            End If
                        End If
                    Next


                    i = i + 2
                Loop

                h = h + 1
            Loop

            'calcul2 ou 3 triangle1_4g +triangle1_5g
            If trg2 = 1 Then
                ' Inside this If block, b names the new form and shadows the counter b. The scans
                ' around it use the shared counter.
                Dim b As New calculseul
                b.Show()

                'operation 
                If operation = 1 Then '-->addition
                    ' The anchor is on the right here, so its value chiffre2g is paired with
                    ' chiffre1d rather than chiffre1g.
                    b.chiffre1.Text = chiffre2g
                    b.chiffre2.Text = chiffre1d
                    b.signe1.Text = "+"
                ElseIf operation = 2 Then '--> soustraction
                    ' The larger value goes first, so the subtraction cannot be negative.
                    If chiffre2g > chiffre1d Then
                        b.chiffre1.Text = chiffre2g
                        b.chiffre2.Text = chiffre1d
                    Else
                        b.chiffre1.Text = chiffre1d
                        b.chiffre2.Text = chiffre2g
                    End If

                    b.signe1.Text = "-"
                ElseIf operation = 3 Then '--> multiplication

                    Randomize()
                    ' As above, this draws 1 or 2 to choose the order of the multiplication
                    ' operands.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        b.chiffre1.Text = chiffre2g
                        b.chiffre2.Text = chiffre1d
                    Else
                        b.chiffre1.Text = chiffre1d
                        b.chiffre2.Text = chiffre2g
                    End If

                    b.signe1.Text = "x"
                ElseIf operation = 4 Then '--> division
                    ' The larger value is the dividend.
                    If chiffre2g > chiffre1d Then
                        b.chiffre1.Text = chiffre2g
                        b.chiffre2.Text = chiffre1d
                    Else
                        b.chiffre1.Text = chiffre1d
                        b.chiffre2.Text = chiffre2g
                    End If
                    b.signe1.Text = ":"
                End If

                ' The second row comes from the left-hand neighbour: chiffre3d paired with
                ' chiffre1g.
                If trd2 = 1 Then
                    'operation 
                    If operation = 1 Then '-->addition
                        b.chiffre3.Text = chiffre3d
                        b.chiffre4.Text = chiffre1g
                        b.signe2.Text = "+"

                    ElseIf operation = 2 Then '--> soustraction
                        If chiffre3d > chiffre1g Then
                            b.chiffre3.Text = chiffre3d
                            b.chiffre4.Text = chiffre1g
                        Else
                            b.chiffre3.Text = chiffre1g
                            b.chiffre4.Text = chiffre3d
                        End If
                        b.signe2.Text = "-"

                    ElseIf operation = 3 Then '--> multiplication

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            b.chiffre3.Text = chiffre3d
                            b.chiffre4.Text = chiffre1g
                        Else
                            b.chiffre3.Text = chiffre1g
                            b.chiffre4.Text = chiffre3d
                        End If

                        b.signe2.Text = "x"

                    ElseIf operation = 4 Then '--> division
                        If chiffre3d > chiffre1g Then
                            b.chiffre3.Text = chiffre3d
                            b.chiffre4.Text = chiffre1g
                        Else
                            b.chiffre3.Text = chiffre1g
                            b.chiffre4.Text = chiffre3d
                        End If
                        b.signe2.Text = ":"
                    End If


                End If

                ' The third row comes from the upper neighbour: chiffre4b paired with chiffre1h.
                If trh2 = 1 Then
                    'operation 
                    If operation = 1 Then '-->addition
                        b.chiffre5.Text = chiffre4b
                        b.chiffre6.Text = chiffre1h
                        b.signe3.Text = "+"

                    ElseIf operation = 2 Then '--> soustraction
                        If chiffre4b > chiffre1h Then
                            b.chiffre5.Text = chiffre4b
                            b.chiffre6.Text = chiffre1h
                        Else
                            b.chiffre5.Text = chiffre1h
                            b.chiffre6.Text = chiffre4b
                        End If
                        b.signe3.Text = "-"
                    ElseIf operation = 3 Then '--> multiplication

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            b.chiffre5.Text = chiffre4b
                            b.chiffre6.Text = chiffre1h
                        Else
                            b.chiffre5.Text = chiffre1h
                            b.chiffre6.Text = chiffre4b
                        End If

                        b.signe3.Text = "x"

                    ElseIf operation = 4 Then '--> division
                        If chiffre4b > chiffre1h Then
                            b.chiffre5.Text = chiffre4b
                            b.chiffre6.Text = chiffre1h
                        Else
                            b.chiffre5.Text = chiffre1h
                            b.chiffre6.Text = chiffre4b
                        End If
                        b.signe3.Text = ":"
                    End If

                End If
                ' The left-neighbour row is blanked when no such neighbour was found.
                If trd2 = 0 Then
                    b.chiffre3.Text = "/"
                    b.chiffre4.Text = "/"
                    b.resultat2.Text = "/"
                    b.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    b.chiffre5.Text = "/"
                    b.chiffre6.Text = "/"
                    b.resultat3.Text = "/"
                    b.resultat3.Enabled = False

                End If

                ' The form's total is disabled only when the anchor pairing is the sole operation.
                If trd2 = 0 And trh2 = 0 Then

                    b.total.Text = "/"
                    b.total.Enabled = False

                End If


                '8-        Multiplications à chiffre multiple
                If chiffremultiple = 1 Then
                    ' The multiple-digit labels apply only to rows that were actually filled.
                    b.m1.Text = nombrechiffre & " x"
                    b.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        b.m3.Text = nombrechiffre & " x"
                        b.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        b.m5.Text = nombrechiffre & " x"
                        b.m6.Text = nombrechiffre & " x"
                    End If

                End If


            End If
            'calcul3 triangle1_5 +triangle1_4g
            If trg1 = 0 And trg2 = 0 Then

                'mise en place des triangles triangle4_1  triangle1_5 triangle1_4g triangle1_3g

                a = 1
                ' The third anchoring is reached only when neither side anchoring snapped. It
                ' places the piece 53 px below a placed triangle, using that triangle's "b" key.
                Do While a <= 61
                    b = 1
                    Do While b <= 5
                        triangle = "triangle" + a.ToString + "_" + b.ToString


                        For Each ctrl In Panel1.Controls
                            If ctrl.Name = triangle Then
                                If ctrl.Enabled = False And triangle50_2.Top < socle1.Top - triangle1_1.Height Then
                                    ' The drop test that follows accepts a piece within 10 px of
                                    ' ctrl.Top + 53 and of ctrl.Left. With the candidate at Top
                                    ' 100, Left 200 and the piece at Top 158, Left 195, the
                                    ' differences are 5 and −5, and the piece snaps to Top 153,
                                    ' Left 200.
                                    couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                    couleur_triangle()


                                    'si la position est ok ---> ICI
                                    If triangle50_2.Top - ctrl.Top - 53 <= 10 And triangle50_2.Top - ctrl.Top - 53 >= -10 And triangle50_2.Left - ctrl.Left <= 10 And triangle50_2.Left - ctrl.Left >= -10 Then

                                        ' Any colour from 1 to 4 on the "b" key is accepted.
                                        ' Another value sends the piece back and ends the handler.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                            chiffrage()
                                            ' chiffre2b becomes the first row's first operand,
                                            ' paired with chiffre1h.
                                            chiffre2b = chiffreb
                                            triangle50_2.Top = ctrl.Top + 53
                                            triangle50_2.Left = ctrl.Left
                                            triangle50_2.Enabled = False
                                            trg3 = 1

                                        Else
                                            triangle50_2.Top = triangle50_1.Top
                                            triangle50_2.Left = triangle50_1.Left
                                            Exit Sub


                                        End If
                                    End If
                                End If

                            End If
                        Next

                        b = b + 2
                    Loop


                    a = a + 1
                Loop

                'proposition triangle_2

                'positionnement pour calculseul 50 à 60

                If trg3 = 1 Then

                    ' This looks for a placed triangle exactly 30 px to the left of the piece once
                    ' it sits below its anchor. It uses the "d" key and accepts only colour 1 or
                    ' 4.
                    c = 1
                    Do While c <= 61
                        d = 1
                        Do While d <= 5
                            triangle2 = "triangle" + c.ToString + "_" + d.ToString

                            For Each ctrl2 In Panel1.Controls
                                If ctrl2.Name = triangle2 Then
                                    If ctrl2.Enabled = False Then
                                        ' The position test that follows is exact, because Top and
                                        ' Left were just copied from the anchor (Top plus 53).
                                        couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                        couleur_triangle()


                                        'si position is ok
                                        If triangle50_2.Left - 30 = ctrl2.Left And triangle50_2.Top = ctrl2.Top Then

                                            'les 4 triangles pour calculseul
                                            If couleur = 1 Or couleur = 4 Then

                                                chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                                chiffrage()
                                                ' chiffre3d becomes the second row's first operand,
                                                ' paired with chiffre1g.
                                                chiffre3d = chiffred
                                                trd3 = 1


                                            Else

                                                ' A rejected left neighbour reverses the snap and
                                                ' re-enables the piece, with no form and no count.
                                                triangle50_2.Top = triangle50_1.Top
                                                triangle50_2.Left = triangle50_1.Left
                                                triangle50_2.Enabled = True
                                                Exit Sub

                                            End If
                                        End If
                                    End If

                                End If

                            Next

                            d = d + 2
                        Loop


                        c = c + 1
                    Loop

                End If

                'centre sous triangle1_5 
                If trg3 = 1 Then

                    ' Despite the h in trh3, this scan looks 30 px to the right (ctrl3.Left =
                    ' piece Left + 30) at the same Top, using the "g" key.
                    f = 1
                    Do While f <= 61
                        g = 1
                        Do While g <= 5
                            triangle3 = "triangle" + f.ToString + "_" + g.ToString

                            For Each ctrl3 In Panel1.Controls
                                If ctrl3.Name = triangle3 Then
                                    If ctrl3.Enabled = False Then
                                        couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                        couleur_triangle()

                                        'si position is ok ----> ICI


                                        If triangle50_2.Left + 30 = ctrl3.Left And triangle50_2.Top = ctrl3.Top Then
                                            ' The right neighbour's "g" colour must be 3 or 4, the
                                            ' same rule as in the first anchoring's right-hand
                                            ' check.
                                            If couleur = 3 Or couleur = 4 Then
                                                chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                                chiffrage()
                                                ' chiffre4g feeds the third row, paired with
                                                ' chiffre1d.
                                                chiffre4g = chiffreg
                                                trh3 = 1
                                            Else

                                                triangle50_2.Top = triangle50_1.Top
                                                triangle50_2.Left = triangle50_1.Left
                                                triangle50_2.Enabled = True
                                                Exit Sub


                                            End If


                                        End If
                                    End If

                                End If

                            Next

                            g = g + 2
                        Loop


                        f = f + 1
                    Loop

                End If


                'sous triangle2_5

                'strictement en dessous à gauche ou à droite sous triangle2_5

                h = 1
                ' This is the final exact-position overlap scan over even indices, excluding the
                ' piece by name. It runs even when trg3 stayed 0.
                Do While h <= 61
                    i = 2
                    Do While i <= 6
                        triangle4 = "triangle" + h.ToString + "_" + i.ToString

                        For Each ctrl4 In Panel1.Controls
                            If ctrl4.Name = triangle4 Then

                                If ctrl4.Enabled = False Then
                                    If triangle50_2.Top = ctrl4.Top And triangle50_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle50_2" Then
                                        triangle50_2.Enabled = True
                                        triangle50_2.Top = triangle50_1.Top
                                        triangle50_2.Left = triangle50_1.Left
                                        triangle50_2.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If


                        Next
                        i = i + 2
                    Loop

                    h = h + 1
                Loop

                'calcul3 triangle1_5
                If trg3 = 1 Then
                    ' Inside this If block, c names the new form and shadows the counter c.
                    Dim c As New calculseul
                    c.Show()

                    'operation 
                    If operation = 1 Then '-->addition
                        ' The anchor is above here, so its chiffre2b is paired with chiffre1h.
                        c.chiffre1.Text = chiffre2b
                        c.chiffre2.Text = chiffre1h
                        c.signe1.Text = "+"
                    ElseIf operation = 2 Then '--> soustraction
                        ' The larger value goes first, so the subtraction cannot be negative.
                        If chiffre2b > chiffre1h Then
                            c.chiffre1.Text = chiffre2b
                            c.chiffre2.Text = chiffre1h
                        Else
                            c.chiffre1.Text = chiffre1h
                            c.chiffre2.Text = chiffre2b
                        End If

                        c.signe1.Text = "-"
                    ElseIf operation = 3 Then '--> multiplication

                        Randomize()
                        ' As above, this draws 1 or 2 to choose the order of the multiplication
                        ' operands.
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c.chiffre1.Text = chiffre2b
                            c.chiffre2.Text = chiffre1h
                        Else
                            c.chiffre1.Text = chiffre1h
                            c.chiffre2.Text = chiffre2b
                        End If

                        c.signe1.Text = "x"
                    ElseIf operation = 4 Then '--> division
                        If chiffre2b > chiffre1h Then
                            c.chiffre1.Text = chiffre2b
                            c.chiffre2.Text = chiffre1h
                        Else
                            c.chiffre1.Text = chiffre1h
                            c.chiffre2.Text = chiffre2b
                        End If
                        c.signe1.Text = ":"
                    End If


                    ' The second row comes from the left-hand neighbour: chiffre3d paired with
                    ' chiffre1g.
                    If trd3 = 1 Then
                        'operation 
                        If operation = 1 Then '-->addition
                            c.chiffre3.Text = chiffre3d
                            c.chiffre4.Text = chiffre1g
                            c.signe2.Text = "+"

                        ElseIf operation = 2 Then '--> soustraction
                            If chiffre3d > chiffre1g Then
                                c.chiffre3.Text = chiffre3d
                                c.chiffre4.Text = chiffre1g
                            Else
                                c.chiffre3.Text = chiffre1g
                                c.chiffre4.Text = chiffre3d
                            End If
                            c.signe2.Text = "-"

                        ElseIf operation = 3 Then '--> multiplication

                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                c.chiffre3.Text = chiffre3d
                                c.chiffre4.Text = chiffre1g
                            Else
                                c.chiffre3.Text = chiffre1g
                                c.chiffre4.Text = chiffre3d
                            End If

                            c.signe2.Text = "x"

                        ElseIf operation = 4 Then '--> division
                            If chiffre3d > chiffre1g Then
                                c.chiffre3.Text = chiffre3d
                                c.chiffre4.Text = chiffre1g
                            Else
                                c.chiffre3.Text = chiffre1g
                                c.chiffre4.Text = chiffre3d
                            End If
                            c.signe2.Text = ":"
                        End If


                    End If

                    ' The third row here comes from the right-hand neighbour: chiffre4g paired
                    ' with chiffre1d, not from an upper neighbour.
                    If trh3 = 1 Then
                        'operation 
                        If operation = 1 Then '-->addition
                            c.chiffre5.Text = chiffre4g
                            c.chiffre6.Text = chiffre1d
                            c.signe3.Text = "+"

                        ElseIf operation = 2 Then '--> soustraction
                            If chiffre4g > chiffre1d Then
                                c.chiffre5.Text = chiffre4g
                                c.chiffre6.Text = chiffre1d
                            Else
                                c.chiffre5.Text = chiffre1d
                                c.chiffre6.Text = chiffre4g
                            End If
                            c.signe3.Text = "-"
                        ElseIf operation = 3 Then '--> multiplication

                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                c.chiffre5.Text = chiffre4g
                                c.chiffre6.Text = chiffre1d
                            Else
                                c.chiffre5.Text = chiffre1d
                                c.chiffre6.Text = chiffre4g
                            End If

                            c.signe3.Text = "x"

                        ElseIf operation = 4 Then '--> division
                            If chiffre4g > chiffre1d Then
                                c.chiffre5.Text = chiffre4g
                                c.chiffre6.Text = chiffre1d
                            Else
                                c.chiffre5.Text = chiffre1d
                                c.chiffre6.Text = chiffre4g
                            End If
                            c.signe3.Text = ":"
                        End If

                    End If
                    ' Rows without a neighbour show "/" and their result box is disabled.
                    If trd3 = 0 Then
                        c.chiffre3.Text = "/"
                        c.chiffre4.Text = "/"
                        c.resultat2.Text = "/"
                        c.resultat2.Enabled = False
                    End If

                    If trh3 = 0 Then
                        c.chiffre5.Text = "/"
                        c.chiffre6.Text = "/"
                        c.resultat3.Text = "/"
                        c.resultat3.Enabled = False

                    End If

                    ' total is disabled only when the form carries the anchor pairing alone.
                    If trd3 = 0 And trh3 = 0 Then

                        c.total.Text = "/"
                        c.total.Enabled = False

                    End If


                    '8-        Multiplications à chiffre multiple
                    If chiffremultiple = 1 Then
                        ' The multiple-digit labels apply to the first row, and to the other rows
                        ' only when they were filled.
                        c.m1.Text = nombrechiffre & " x"
                        c.m2.Text = nombrechiffre & " x"
                        If trd3 = 1 Then
                            c.m3.Text = nombrechiffre & " x"
                            c.m4.Text = nombrechiffre & " x"
                        End If
                        If trh3 = 1 Then
                            c.m5.Text = nombrechiffre & " x"
                            c.m6.Text = nombrechiffre & " x"
                        End If

                    End If

                End If

            End If
        End If

        ' No anchoring snapped, either because nothing was within 10 px or because the drop was
        ' below the socle1 line. The piece returns to triangle50_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle50_2.Top = triangle50_1.Top
            triangle50_2.Left = triangle50_1.Left
        End If

        ' The count rises once per accepted placement. Every rejection path left through Exit Sub
        ' before reaching this point, so it is never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            ' compteurtriangle is assigned to Text directly, relying on an implicit conversion to
            ' a string.
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
