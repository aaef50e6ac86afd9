Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The right button (2) swaps this piece for triangle43_6 and brings that one to the front. The
    ''' left button (1) ends the drag. The placement logic below does not run after a right release.
    ''' </summary>
    Private Sub triangle43_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle43_5.MouseUpEvent
        If e.button = 2 Then
            triangle43_5.Visible = False
            triangle43_6.Visible = True
            ' BringToFront raises triangle43_6 in the panel's z-order so it is drawn above any
            ' piece it overlaps.
            triangle43_6.BringToFront()
            Exit Sub
        End If

        ' A button value other than 1 or 2 leaves _mouseDown unchanged but still runs all the
        ' placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        '*******************droite***********************
        trg1 = 0
        ' All nine flags are cleared on every release and act as 0/1 switches. The suffix 1, 2 or
        ' 3 belongs to the right, left or above attempt. The trg flag says that attempt snapped
        ' the piece, and trd/trh say whether a second or third exercise row is filled on the form
        ' for that attempt.
        trd1 = 0
        trh1 = 0

        '******************gauche************************
        trg2 = 0
        trd2 = 0
        trh2 = 0
        '*******************centre*************************
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are the digits on this piece's own edges. chiffre1g is paired with a neighbour on
        ' the left, chiffre1d with one on the right, and chiffre1b with the piece 53 pixels below.
        ' The form shows each pairing as one exercise.
        chiffre1g = 4
        chiffre1d = 3
        chiffre1b = 3


        ' First attempt: place this piece directly to the right of a placed piece. Every name
        ' triangleA_B, with A from 1 to 61 and B in 2, 4 and 6, is built and matched by scanning
        ' all of Panel1.Controls. Only the control whose Name equals the built string is examined,
        ' so names that do not exist simply match nothing.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces. The Top test also ignores
                        ' any piece that is not at least one triangle1_1 height above socle1, so
                        ' pieces lower than that line are never snap targets.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) skips the eight letters of "triangle" and keeps
                            ' the rest. For example, "triangle12_4" gives "12_4", so the key
                            ' becomes "coul12_4d". The "d" key is the one tested when this piece
                            ' sits to the right of ctrl.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Both offsets must lie within ±10 pixels. Example: ctrl at Top 200,
                            ' Left 110 and this piece at Top 205, Left 142 give 205 - 200 = 5 and
                            ' 142 - (110 + 30) = 2, so the piece snaps to Top 200, Left 140. The
                            ' 30-pixel step is the horizontal offset between side-by-side
                            ' triangles in every check here.
                            If triangle43_5.Top - ctrl.Top <= 10 And triangle43_5.Top - ctrl.Top >= -10 And (triangle43_5.Left) - (ctrl.Left + 30) <= 10 And triangle43_5.Left - (ctrl.Left + 30) >= -10 Then


                                ' Only colours 2 and 4 accept this piece on the right. Any other
                                ' value sends the piece back to triangle43_2's position and exits,
                                ' so nothing is counted and no form opens.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from the chiffre key just set. Its result is
                                    ' read from chiffred and kept in chiffre2d, which is later
                                    ' paired with this piece's left digit chiffre1g.
                                    chiffrage()
                                    chiffre2d = chiffred

                                    triangle43_5.Top = ctrl.Top
                                    triangle43_5.Left = ctrl.Left + 30
                                    ' Setting Enabled to False is what marks a piece as placed in
                                    ' all of these scans, because each scan considers only
                                    ' controls with Enabled = False.
                                    triangle43_5.Enabled = False

                                    trg1 = 1

                                Else


                                    ' The revert target is triangle43_2's current position, used
                                    ' as this piece's home spot throughout the handler. This
                                    ' branch leaves Enabled as it is.
                                    triangle43_5.Top = triangle43_2.Top
                                    triangle43_5.Left = triangle43_2.Left
                                    Exit Sub
                                End If


                            End If
                        End If
                    End If
                Next

            Next

        Next


        'cherche si le triangle sort de la case matrice
        '**************************************triangle droite******************************************
        If trg1 = 1 Then
            ' Runs only after a right snap: it looks for a placed piece exactly 30 pixels further
            ' right at the same Top. Exact equality is used instead of the ±10 window because this
            ' piece has just been moved onto ctrl's exact coordinates.
            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the snap scan, the neighbour checks skip the socle1 height
                            ' filter. Any disabled even-suffix piece at the exact spot counts.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle43_5.Left + 30 = ctrl2.Left And triangle43_5.Top = ctrl2.Top Then

                                    ' The right neighbour's "g" colour must be 1 or 4. Its digit
                                    ' goes to chiffre3g and is later paired with this piece's
                                    ' right digit chiffre1d.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        chiffre3g = chiffreg


                                        trd1 = 1
                                    Else



                                        ' A mismatch here undoes the snap: the piece goes home and
                                        ' is enabled again so it can be dragged. Exit Sub skips
                                        ' scoring and the form, although chiffre2d keeps the value
                                        ' read above.
                                        triangle43_5.Top = triangle43_2.Top
                                        triangle43_5.Left = triangle43_2.Left
                                        triangle43_5.Enabled = True


                                        Exit Sub
                                    End If


                                End If
                            End If

                        End If
                    Next

                Next

            Next
        End If

        '**************************************triangle haut******************************************
        If trg1 = 1 Then
            ' Looks for a placed piece 53 pixels lower at the same Left, which is the piece below
            ' this one. 53 is the vertical offset between rows used by every attempt in this
            ' handler.
            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle43_5.Top + 53 = ctrl3.Top And triangle43_5.Left = ctrl3.Left Then

                                    ' Any couleur from 1 to 4 is accepted for the piece below.
                                    ' Only a value outside that range triggers the revert. The
                                    ' digit goes to chiffre4h for pairing with chiffre1b.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()

                                        chiffre4h = chiffreh


                                        trh1 = 1
                                    Else


                                        triangle43_5.Top = triangle43_2.Top
                                        triangle43_5.Left = triangle43_2.Left
                                        triangle43_5.Enabled = True


                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If

        ' This overlap check runs whether or not anything snapped. A placed odd-suffix piece (B =
        ' 1, 3 or 5) at exactly this piece's Top and Left makes the drop invalid.
        For h = 1 To 61

            For i = 1 To 5 Step 2

                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name exclusion is needed because triangle43_5 itself has an odd
                            ' suffix. Once snapped, it is disabled and sits at its own position,
                            ' so without this test every successful snap would revert.
                            If triangle43_5.Top = ctrl4.Top And triangle43_5.Left = ctrl4.Left And ctrl4.Name <> "triangle43_5" Then

                                ' Enabled is set before and after the move. The piece ends up
                                ' enabled and back at triangle43_2's position, and Exit Sub skips
                                ' the counter.
                                triangle43_5.Enabled = True

                                triangle43_5.Top = triangle43_2.Top
                                triangle43_5.Left = triangle43_2.Left
                                triangle43_5.Enabled = True

                                Exit Sub

                            End If
                        End If
                    End If
                Next

            Next

        Next
        '**************************************************allumera les chiffres********************************************
        '************************************************étude 10**********************************************
        If trg1 = 1 Then
            ' Exercise form for the right placement. The first row always holds the neighbour's
            ' digit chiffre2d against chiffre1g. The form is created and shown here, then its
            ' labels are filled by the code below.
            Dim a0 As New calculseul()
            a0.Show()


            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other
            ' value sets no sign or digits for this row.
            If operation = 1 Then   '******dans quel ordre on affiche les chiffres
                a0.chiffre1.Text = chiffre2d
                a0.chiffre2.Text = chiffre1g
                a0.signe1.Text = "+"

            Else
                If operation = 2 Then
                    ' For subtraction the larger digit is placed first, so the result is not
                    ' negative. Example: chiffre2d = 2 and chiffre1g = 4 show "4 - 2".
                    If chiffre2d > chiffre1g Then
                        a0.chiffre1.Text = chiffre2d
                        a0.chiffre2.Text = chiffre1g

                    Else
                        a0.chiffre1.Text = chiffre1g
                        a0.chiffre2.Text = chiffre2d

                    End If

                    a0.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        Randomize()
                        ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int
                        ' gives 1 or 2 with roughly equal odds. The value only decides which
                        ' factor is shown first. Randomize reseeds from the system timer on each
                        ' call.
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            a0.chiffre1.Text = chiffre2d
                            a0.chiffre2.Text = chiffre1g

                        Else
                            a0.chiffre1.Text = chiffre1g
                            a0.chiffre2.Text = chiffre2d
                        End If

                        a0.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division uses the same larger-first rule as subtraction, so the
                            ' dividend shown is never the smaller of the two digits.
                            If chiffre2d > chiffre1g Then
                                a0.chiffre1.Text = chiffre2d
                                a0.chiffre2.Text = chiffre1g

                            Else
                                a0.chiffre1.Text = chiffre1g
                                a0.chiffre2.Text = chiffre2d

                            End If
                            a0.signe1.Text = ":"


                        End If
                    End If
                End If
            End If


            ' The second row is filled only when the right-hand neighbour matched. It pairs
            ' chiffre3g with chiffre1d under the same sign and ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    a0.chiffre3.Text = chiffre3g
                    a0.chiffre4.Text = chiffre1d
                    a0.signe2.Text = "+"


                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            a0.chiffre3.Text = chiffre3g
                            a0.chiffre4.Text = chiffre1d

                        Else
                            a0.chiffre3.Text = chiffre1d
                            a0.chiffre4.Text = chiffre3g

                        End If
                        a0.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                a0.chiffre3.Text = chiffre3g
                                a0.chiffre4.Text = chiffre1d

                            Else
                                a0.chiffre3.Text = chiffre1d
                                a0.chiffre4.Text = chiffre3g
                            End If
                            a0.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    a0.chiffre3.Text = chiffre3g
                                    a0.chiffre4.Text = chiffre1d

                                Else
                                    a0.chiffre3.Text = chiffre1d
                                    a0.chiffre4.Text = chiffre3g

                                End If
                                a0.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If


            ' The third row is filled only when the piece below matched. It pairs chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    a0.chiffre5.Text = chiffre4h
                    a0.chiffre6.Text = chiffre1b
                    a0.signe3.Text = "+"

                Else
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            a0.chiffre5.Text = chiffre4h
                            a0.chiffre6.Text = chiffre1b

                        Else
                            a0.chiffre5.Text = chiffre1b
                            a0.chiffre6.Text = chiffre4h

                        End If
                        a0.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                a0.chiffre5.Text = chiffre4h
                                a0.chiffre6.Text = chiffre1b

                            Else
                                a0.chiffre5.Text = chiffre1b
                                a0.chiffre6.Text = chiffre4h
                            End If
                            a0.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4h > chiffre1b Then
                                    a0.chiffre5.Text = chiffre4h
                                    a0.chiffre6.Text = chiffre1b

                                Else
                                    a0.chiffre5.Text = chiffre1b
                                    a0.chiffre6.Text = chiffre4h

                                End If
                                a0.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If

            ' A row with no matching neighbour shows "/" in both operand slots, and its answer box
            ' is disabled so it cannot be filled in.
            If trd1 = 0 Then
                a0.chiffre3.Text = "/"
                a0.chiffre4.Text = "/"

                a0.resultat2.Text = "/"
                a0.resultat2.Enabled = False

            End If

            If trh1 = 0 Then
                a0.chiffre5.Text = "/"
                a0.chiffre6.Text = "/"

                a0.resultat3.Text = "/"
                a0.resultat3.Enabled = False
            End If


            ' When neither extra row holds an exercise, the total box is also disabled, leaving
            ' only the first row to answer.
            If trd1 = 0 And trh1 = 0 Then
                a0.total.Text = "/"
                a0.total.Enabled = False

            End If

            'multiplication

            If chiffremultiple = 1 Then

                ' When chiffremultiple is 1, each operand slot's m label shows nombrechiffre
                ' followed by " x". This is done only for rows that hold an exercise.
                a0.m1.Text = nombrechiffre & " x"
                a0.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    a0.m3.Text = nombrechiffre & " x"
                    a0.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then
                    a0.m5.Text = nombrechiffre & " x"
                    a0.m6.Text = nombrechiffre & " x"

                End If

            End If

        End If
        '************************************************étude 6,7*********************************************

        If trg1 = 0 Then
            ' Second attempt, run only when the first did not snap: place this piece directly to
            ' the left of a placed piece. The target is ctrl.Left - 30, and the neighbour's "g"
            ' colour must be 1 or 4. Example: ctrl at Left 140 and this piece at Left 104 give 104
            ' - 110 = -6, which is inside the window, so the piece snaps to Left 110.
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle43_5.Top - ctrl.Top <= 10 And triangle43_5.Top - ctrl.Top >= -10 And triangle43_5.Left - (ctrl.Left - 30) <= 10 And triangle43_5.Left - (ctrl.Left - 30) >= -10 Then


                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        ' The neighbour's digit is kept in chiffre2g. The form
                                        ' later pairs it with this piece's right digit chiffre1d.
                                        chiffre2g = chiffreg

                                        triangle43_5.Top = ctrl.Top
                                        triangle43_5.Left = ctrl.Left - 30
                                        triangle43_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else


                                        ' A colour mismatch sends the piece home and exits before
                                        ' the other two checks run.
                                        triangle43_5.Top = triangle43_2.Top
                                        triangle43_5.Left = triangle43_2.Left
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next

                Next

            Next


            'cherche si le triangle sort de la case matrice
            '**************************************triangle droite******************************************
            If trg2 = 1 Then
                ' With the piece now to the left of ctrl, this check looks 30 pixels further left
                ' at the same Top. A piece there must have a "d" colour of 2 or 4, and its digit
                ' goes to chiffre3d for pairing with chiffre1g.
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle43_5.Left - 30 = ctrl2.Left And triangle43_5.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred


                                            trd2 = 1
                                        Else



                                            ' Undoes the left snap on a mismatch and re-enables
                                            ' the piece for dragging. chiffre2g keeps the value
                                            ' read earlier.
                                            triangle43_5.Top = triangle43_2.Top
                                            triangle43_5.Left = triangle43_2.Left
                                            triangle43_5.Enabled = True


                                            Exit Sub
                                        End If


                                    End If
                                End If

                            End If
                        Next

                    Next

                Next
            End If

            '**************************************triangle haut******************************************
            If trg2 = 1 Then
                ' Checks the piece below, with the same rule as in the first attempt: 53 pixels
                ' lower, any colour from 1 to 4, and the digit into chiffre4h.
                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle43_5.Top + 53 = ctrl3.Top And triangle43_5.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()

                                            chiffre4h = chiffreh


                                            trh2 = 1
                                        Else


                                            triangle43_5.Top = triangle43_2.Top
                                            triangle43_5.Left = triangle43_2.Left
                                            triangle43_5.Enabled = True


                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' Same overlap check as after the first attempt. It also runs when trg2 is 0, in which
            ' case the piece has not moved since the release.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_5.Top = ctrl4.Top And triangle43_5.Left = ctrl4.Left And ctrl4.Name <> "triangle43_5" Then

                                    triangle43_5.Enabled = True

                                    triangle43_5.Top = triangle43_2.Top
                                    triangle43_5.Left = triangle43_2.Left
                                    triangle43_5.Enabled = True


                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next

            Next
            If trg2 = 1 Then
                '**************************************************allumera les chiffres********************************************
                '************************************************étude 9,5 et /*********************************************
                Dim a1 As New calculseul()
                ' Exercise form for the left placement. Row one pairs chiffre2g with chiffre1d,
                ' row two pairs chiffre3d with chiffre1g, and row three pairs chiffre4h with
                ' chiffre1b. The sign and ordering rules match the first form.
                a1.Show()


                If operation = 1 Then   '******dans quel ordre on affiche les chiffres
                    a1.chiffre1.Text = chiffre2g
                    a1.chiffre2.Text = chiffre1d
                    a1.signe1.Text = "+"

                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            a1.chiffre1.Text = chiffre2g
                            a1.chiffre2.Text = chiffre1d

                        Else
                            a1.chiffre1.Text = chiffre1d
                            a1.chiffre2.Text = chiffre2g

                        End If

                        a1.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            ' Same coin flip as in the first form: 1 keeps the neighbour's digit
                            ' first, and 2 puts this piece's digit first.
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                a1.chiffre1.Text = chiffre2g
                                a1.chiffre2.Text = chiffre1d

                            Else
                                a1.chiffre1.Text = chiffre1d
                                a1.chiffre2.Text = chiffre2g
                            End If

                            a1.signe1.Text = "x"
                        Else
                            If operation = 4 Then

                                If chiffre2g > chiffre1d Then
                                    a1.chiffre1.Text = chiffre2g
                                    a1.chiffre2.Text = chiffre1d

                                Else
                                    a1.chiffre1.Text = chiffre1d
                                    a1.chiffre2.Text = chiffre2g

                                End If
                                a1.signe1.Text = ":"

                            End If
                        End If
                    End If
                End If


                ' The second row depends on trd2, which is set only when the piece further left
                ' matched its "d" colour.
                If trd2 = 1 Then
                    If operation = 1 Then
                        a1.chiffre3.Text = chiffre3d
                        a1.chiffre4.Text = chiffre1g
                        a1.signe2.Text = "+"

                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                a1.chiffre3.Text = chiffre3d
                                a1.chiffre4.Text = chiffre1g

                            Else
                                a1.chiffre3.Text = chiffre1g
                                a1.chiffre4.Text = chiffre3d

                            End If
                            a1.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    a1.chiffre3.Text = chiffre3d
                                    a1.chiffre4.Text = chiffre1g

                                Else
                                    a1.chiffre3.Text = chiffre1g
                                    a1.chiffre4.Text = chiffre3d
                                End If
                                a1.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        a1.chiffre3.Text = chiffre3d
                                        a1.chiffre4.Text = chiffre1g

                                    Else
                                        a1.chiffre3.Text = chiffre1g
                                        a1.chiffre4.Text = chiffre3d
                                    End If
                                    a1.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If 'trd2
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        a1.chiffre5.Text = chiffre4h
                        a1.chiffre6.Text = chiffre1b
                        a1.signe3.Text = "+"

                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                a1.chiffre5.Text = chiffre4h
                                a1.chiffre6.Text = chiffre1b

                            Else
                                a1.chiffre5.Text = chiffre1b
                                a1.chiffre6.Text = chiffre4h

                            End If
                            a1.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    a1.chiffre5.Text = chiffre4h
                                    a1.chiffre6.Text = chiffre1b

                                Else
                                    a1.chiffre5.Text = chiffre1b
                                    a1.chiffre6.Text = chiffre4h
                                End If
                                a1.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        a1.chiffre5.Text = chiffre4h
                                        a1.chiffre6.Text = chiffre1b

                                    Else
                                        a1.chiffre5.Text = chiffre1b
                                        a1.chiffre6.Text = chiffre4h

                                    End If
                                    a1.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Empty rows are blanked with "/" and their answer boxes disabled, exactly as in
                ' the first form.
                If trd2 = 0 Then
                    a1.chiffre3.Text = "/"
                    a1.chiffre4.Text = "/"

                    a1.resultat2.Text = "/"
                    a1.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    a1.chiffre5.Text = "/"
                    a1.chiffre6.Text = "/"

                    a1.resultat3.Text = "/"
                    a1.resultat3.Enabled = False
                End If

                ' With neither extra row filled, the total box is disabled.
                If trd2 = 0 And trh2 = 0 Then
                    a1.total.Text = "/"
                    a1.total.Enabled = False

                End If

                'multiplication

                If chiffremultiple = 1 Then
                    ' Adds the multiplication labels only to rows that hold an exercise, mirroring
                    ' the first form.
                    a1.m1.Text = nombrechiffre & " x"
                    a1.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        a1.m3.Text = nombrechiffre & " x"
                        a1.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then
                        a1.m5.Text = nombrechiffre & " x"
                        a1.m6.Text = nombrechiffre & " x"

                    End If

                End If


            End If
        End If
        '************************************************étude 8*********************************************

        If trg1 = 0 And trg2 = 0 Then

            ' Third attempt, run only when neither side placement snapped: place this piece
            ' directly above a placed piece. The window compares this piece's Top with ctrl.Top -
            ' 53 and its Left with ctrl.Left. Example: ctrl.Top 300 and this piece at Top 250 give
            ' 250 - 300 + 53 = 3, which is inside ±10, so the piece snaps to Top 247.
            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)


                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle43_5.Top - ctrl.Top + 53 <= 10 And triangle43_5.Top - ctrl.Top + 53 >= -10 And triangle43_5.Left - ctrl.Left <= 10 And triangle43_5.Left - ctrl.Left >= -10 Then


                                    ' Any colour from 1 to 4 on the "h" key accepts the stacking.
                                    ' The digit goes to chiffre2h, which the form later pairs with
                                    ' the downward-facing digit chiffre1b.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()

                                        chiffre2h = chiffreh

                                        triangle43_5.Top = ctrl.Top - 53
                                        triangle43_5.Left = ctrl.Left
                                        triangle43_5.Enabled = False

                                        trg3 = 1

                                    Else


                                        ' A colour outside 1 to 4 sends the piece home and exits,
                                        ' so none of the three attempts is counted.
                                        triangle43_5.Top = triangle43_2.Top
                                        triangle43_5.Left = triangle43_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next

            Next


            'cherche si le triangle sort de la case matrice
            '**************************************triangle droite******************************************
            If trg3 = 1 Then
                ' Checks for a left neighbour of the stacked piece: 30 pixels to the left at the
                ' same Top, with a "d" colour of 2 or 4. Its digit goes to chiffre3d, and trd3 is
                ' set.
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle43_5.Left - 30 = ctrl2.Left And triangle43_5.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred


                                            trd3 = 1
                                        Else



                                            triangle43_5.Top = triangle43_2.Top
                                            triangle43_5.Left = triangle43_2.Left
                                            triangle43_5.Enabled = True


                                            Exit Sub
                                        End If


                                    End If
                                End If

                            End If
                        Next

                    Next

                Next
            End If

            '**************************************triangle gauche******************************************
            If trg3 = 1 Then
                ' Checks for a right neighbour of the stacked piece: 30 pixels to the right at the
                ' same Top, with a "g" colour of 1 or 4. Its digit goes to chiffre3g, and this
                ' check also sets trd3.
                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle43_5.Left + 30 = ctrl3.Left And triangle43_5.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()

                                            chiffre3g = chiffreg


                                            trd3 = 1
                                        Else



                                            triangle43_5.Top = triangle43_2.Top
                                            triangle43_5.Left = triangle43_2.Left
                                            triangle43_5.Enabled = True


                                            Exit Sub
                                        End If


                                    End If
                                End If

                            End If
                        Next

                    Next

                Next
            End If

            ' Same overlap check as in the other attempts, again excluding triangle43_5 by name.
            For h = 1 To 61

                For i = 1 To 5 Step 2


                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle43_5.Top = ctrl4.Top And triangle43_5.Left = ctrl4.Left And ctrl4.Name <> "triangle43_5" Then

                                    triangle43_5.Enabled = True

                                    triangle43_5.Top = triangle43_2.Top
                                    triangle43_5.Left = triangle43_2.Left
                                    triangle43_5.Enabled = True


                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next

            Next
            If trg3 = 1 Then
                '**************************************************allumera les chiffres********************************************
                '************************************************étude5*********************************************
                Dim a2 As New calculseul()
                ' Exercise form for the stacked placement. Row one pairs chiffre2h with chiffre1b.
                ' The sign and ordering follow operation as in the other forms.
                a2.Show()



                If operation = 1 Then   '******dans quel ordre on affiche les chiffres
                    a2.chiffre1.Text = chiffre2h
                    a2.chiffre2.Text = chiffre1b
                    a2.signe1.Text = "+"

                Else
                    If operation = 2 Then
                        If chiffre2h > chiffre1b Then
                            a2.chiffre1.Text = chiffre2h
                            a2.chiffre2.Text = chiffre1b

                        Else
                            a2.chiffre1.Text = chiffre1b
                            a2.chiffre2.Text = chiffre2h

                        End If
                        a2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                a2.chiffre1.Text = chiffre2h
                                a2.chiffre2.Text = chiffre1b

                            Else
                                a2.chiffre1.Text = chiffre1b
                                a2.chiffre2.Text = chiffre2h
                            End If
                            a2.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    a2.chiffre1.Text = chiffre2h
                                    a2.chiffre2.Text = chiffre1b

                                Else
                                    a2.chiffre1.Text = chiffre1b
                                    a2.chiffre2.Text = chiffre2h

                                End If
                                a2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If


                ' The second row is filled when trd3 is 1 and shows chiffre3d against chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        a2.chiffre3.Text = chiffre3d
                        a2.chiffre4.Text = chiffre1g
                        a2.signe2.Text = "+"

                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                a2.chiffre3.Text = chiffre3d
                                a2.chiffre4.Text = chiffre1g

                            Else
                                a2.chiffre3.Text = chiffre1g
                                a2.chiffre4.Text = chiffre3d

                            End If
                            a2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    a2.chiffre3.Text = chiffre3d
                                    a2.chiffre4.Text = chiffre1g

                                Else
                                    a2.chiffre3.Text = chiffre1g
                                    a2.chiffre4.Text = chiffre3d
                                End If
                                a2.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        a2.chiffre3.Text = chiffre3d
                                        a2.chiffre4.Text = chiffre1g

                                    Else
                                        a2.chiffre3.Text = chiffre1g
                                        a2.chiffre4.Text = chiffre3d

                                    End If
                                    a2.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' The third row pairs chiffre4h with chiffre1b and is gated by trh3.
                If trh3 = 1 Then
                    If operation = 1 Then
                        a2.chiffre5.Text = chiffre4h
                        a2.chiffre6.Text = chiffre1b
                        a2.signe3.Text = "+"

                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                a2.chiffre5.Text = chiffre4h
                                a2.chiffre6.Text = chiffre1b

                            Else
                                a2.chiffre5.Text = chiffre1b
                                a2.chiffre6.Text = chiffre4h

                            End If
                            a2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    a2.chiffre5.Text = chiffre4h
                                    a2.chiffre6.Text = chiffre1b

                                Else
                                    a2.chiffre5.Text = chiffre1b
                                    a2.chiffre6.Text = chiffre4h
                                End If
                                a2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        a2.chiffre5.Text = chiffre4h
                                        a2.chiffre6.Text = chiffre1b

                                    Else
                                        a2.chiffre5.Text = chiffre1b
                                        a2.chiffre6.Text = chiffre4h

                                    End If
                                    a2.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Blanks the empty rows, disables their answer boxes and, when both extra rows are
                ' empty, disables the total box, as in the other forms.
                If trd3 = 0 Then
                    a2.chiffre3.Text = "/"
                    a2.chiffre4.Text = "/"

                    a2.resultat2.Text = "/"
                    a2.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    a2.chiffre5.Text = "/"
                    a2.chiffre6.Text = "/"

                    a2.resultat3.Text = "/"
                    a2.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    a2.total.Text = "/"
                    a2.total.Enabled = False

                End If

                ' Adds the multiplication labels for the rows in use, as in the other two forms.
                If chiffremultiple = 1 Then

                    a2.m1.Text = nombrechiffre & " x"
                    a2.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        a2.m3.Text = nombrechiffre & " x"
                        a2.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then
                        a2.m5.Text = nombrechiffre & " x"
                        a2.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If


        End If


        '*************************************réajustage de triangle43_5**************
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The three attempts are mutually exclusive, so at most one trg flag is 1 and each
            ' placed drop adds exactly one to compteurtriangle. Any revert that leaves through
            ' Exit Sub never reaches this line, so rejected drops are not counted.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        ' Reached when no attempt snapped and no early revert happened. The piece returns to
        ' triangle43_2's position, and its Enabled state is left unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle43_5.Top = triangle43_2.Top
            triangle43_5.Left = triangle43_2.Left
        End If


    End Sub

End Class
