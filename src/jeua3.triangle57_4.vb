' Handles the release of the draggable piece triangle57_4 on Panel1. A right click swaps it for
' triangle57_5; any other release tries to attach it to a disabled triangle, which is the state
' this handler gives a piece once it snaps. Three placements are tried in turn, each within 10
' pixels of an anchor: to its right, to its left, then below it. On a match the piece snaps, is
' disabled, and the two other neighbours are looked for at exact offsets. Colour values from
' couleur_triangle decide acceptance, and numbers from chiffrage are paired with the piece's own
' values in a new calculseul form laid out according to operation.
Imports System.Math

Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over the piece. e.button values 2 and 1 are tested
    ''' separately, and every value other than 2 goes on to the placement logic.
    ''' </summary>
    Private Sub triangle57_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle57_4.MouseUpEvent


        ' Right button: the piece is hidden and triangle57_5 is shown and brought to the front so
        ' it draws over the panel's other controls. No placement is tried and none of the flags
        ' below are touched.
        If e.button = 2 Then
            triangle57_4.Visible = False
            triangle57_5.Visible = True
            triangle57_5.BringToFront()
            Exit Sub

        End If
        ' The left button clears the drag state kept in _mouseDown. The placement checks that
        ' follow run for the left button and for any other button value except 2.
        If e.button = 1 Then
            _mouseDown = False


        End If

        ' The nine flags are shared fields, so they are reset on each release. trg1, trg2 and trg3
        ' mark which of the three placements succeeded, and the matching trd and trh flags mark
        ' which extra neighbour was found for it. Later blocks test these flags to decide what to
        ' scan and which rows of the calculseul form to fill.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own three values. In all three placements, chiffre1g is paired
        ' with a value read through a "d" key, chiffre1d with one read through a "g" key, and
        ' chiffre1h with one read through a "b" key.
        chiffre1g = 6
        chiffre1d = 1
        chiffre1h = 3

        ' First placement: the piece to the right of an anchor. Only names with a first number
        ' from 1 to 61 and an odd suffix (1, 3, 5) are tried, 183 names in all, and for each name
        ' the whole of Panel1.Controls is scanned for the control that carries it.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must be disabled, and the piece must sit higher than
                        ' socle1.Top minus the height of triangle1_1. This height test applies
                        ' only to the anchor search, not to the neighbour searches that follow.
                        If ctrl.Enabled = False And triangle57_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so for
                            ' "triangle12_3" couleur1 becomes "coul12_3d". The final letter d, g
                            ' or b selects which side key is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur_triangle has to
                            ' run after couleur1 is set and before the test below.
                            couleur_triangle()
                            ' Snap window: both offsets must lie within ±10 pixels of the point 30
                            ' pixels to the right of the anchor. Example: an anchor at Left 200,
                            ' Top 100 and the piece at Left 235, Top 95 give 235 − 230 = 5 and 95
                            ' − 100 = −5, so the piece matches.
                            If triangle57_4.Top - ctrl.Top <= 10 And triangle57_4.Top - ctrl.Top >= -10 And triangle57_4.Left - (ctrl.Left + 30) <= 10 And triangle57_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only couleur 3 or 4 is accepted for the anchor here. Any other
                                ' value rejects the drop: the piece goes back to triangle57_1's
                                ' position and every later check is skipped.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with chiffre set to the same key as
                                    ' couleur1, and for a "d" key its result is taken from
                                    ' chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The piece snaps exactly onto the 30-pixel offset so the
                                    ' neighbour searches below can use exact equality. Disabling
                                    ' it marks it as placed, the same state the anchor search
                                    ' looks for. The scan carries on after a match, now measuring
                                    ' against the snapped position.
                                    triangle57_4.Top = ctrl.Top
                                    triangle57_4.Left = ctrl.Left + 30
                                    triangle57_4.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle57_4.Top = triangle57_1.Top
                                    triangle57_4.Left = triangle57_1.Left

                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Right neighbour of the placed piece: a disabled odd-suffix triangle whose Left is
        ' exactly 30 more and whose Top is equal. It is read through its "g" key, and couleur 1 to
        ' 4 is accepted.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works because the piece was just snapped to whole
                                ' offsets. A neighbour that is off by even one pixel is ignored
                                ' and the row stays empty.
                                If triangle57_4.Left + 30 = ctrl2.Left And triangle57_4.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' A rejected neighbour undoes the whole placement. The
                                        ' piece moves back to triangle57_1 and is re-enabled,
                                        ' because it was disabled when it snapped. No calculseul
                                        ' form is shown and the counter is not changed.
                                        triangle57_4.Top = triangle57_1.Top
                                        triangle57_4.Left = triangle57_1.Left
                                        triangle57_4.Enabled = True

                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' Upper neighbour: a triangle whose Top equals the piece's Top − 53 at the same Left, read
        ' through its "b" key. Only couleur 2 or 4 is accepted.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Comparing the piece's Top − 53 with the neighbour's Top picks
                                ' the triangle directly above. 53 is the same vertical step the
                                ' third placement uses when it snaps a piece below an anchor.
                                If triangle57_4.Top - 53 = ctrl3.Top And triangle57_4.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else
                                        triangle57_4.Top = triangle57_1.Top
                                        triangle57_4.Left = triangle57_1.Left
                                        triangle57_4.Enabled = True

                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' Overlap check on the even-suffix triangles (2, 4, 6): if a disabled one already sits
        ' exactly at the piece's position, the drop is cancelled. The name test is needed because
        ' triangle57_4 itself has an even suffix and is disabled once it snaps, so it would
        ' otherwise match itself. This check runs whether or not the first placement succeeded,
        ' and before any calculseul form is created.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle57_4.Top = ctrl4.Top And triangle57_4.Left = ctrl4.Left And ctrl4.Name <> "triangle57_4" Then
                                triangle57_4.Enabled = True
                                triangle57_4.Top = triangle57_1.Top
                                triangle57_4.Left = triangle57_1.Left
                                triangle57_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next

        Next

        ' A new calculseul form is created for each successful placement, and Show is called
        ' before its fields are filled. The first row pairs the anchor's chiffre2d with chiffre1g;
        ' the second and third rows are filled only when trd1 or trh1 was set.
        If trg1 = 1 Then

            Dim calcul As New calculseul
            calcul.Show()
            ' operation sets the sign and the operand order. With 1 the order is fixed and the
            ' sign is "+". With 2 and 4, the operand for which > holds goes first, and on a tie
            ' the piece's own value goes first. With 3 the order is random. Any other value leaves
            ' the row's fields untouched.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"


            Else
                If operation = 2 Then

                    ' Example: chiffre2d = 4 and chiffre1g = 6 make the test fail, so the row
                    ' reads 6 − 4.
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
                        ' Randomize seeds from the system timer, then Int(2 * Rnd() + 1) maps
                        ' Rnd's range [0, 1) onto 1 or 2. For Rnd = 0.7 it gives Int(2.4) = 2,
                        ' which puts chiffre1g first.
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
            ' Second row: the right neighbour's chiffre3g against the piece's chiffre1d, with the
            ' same operation rules as the first row.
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
                            ' Each row draws its own random order, so the rows of one
                            ' multiplication form can come out in different orders.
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


            ' Third row: the upper neighbour's chiffre4b against chiffre1h, with the same
            ' operation rules.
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
            ' A row whose neighbour was not found gets "/" in every field and its result box is
            ' disabled, so only found pairs can be answered. The total box is disabled only when
            ' both extra rows are missing.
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
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, both operands of each filled row get the label
            ' nombrechiffre followed by " x"; for example, nombrechiffre 3 gives "3 x". Rows 2 and
            ' 3 get the label only if their neighbour was found.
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

        ' Second placement, tried only when the first found no anchor: the piece to the left of an
        ' anchor, snapping 30 pixels left of it. Any couleur from 1 to 4 is accepted for the
        ' anchor's "g" key.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle57_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 200 and the piece at Left 178 on the
                                ' same Top give 178 − 170 = 8, which is within ±10, so the piece
                                ' snaps to Left 170.
                                If triangle57_4.Top - ctrl.Top <= 10 And triangle57_4.Top - ctrl.Top >= -10 And triangle57_4.Left - (ctrl.Left - 30) <= 10 And triangle57_4.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle57_4.Top = ctrl.Top
                                        triangle57_4.Left = ctrl.Left - 30
                                        triangle57_4.Enabled = False
                                        trg2 = 1
                                        ' In this handler, gauche is set only by this placement.
                                        gauche = 1
                                    Else
                                        triangle57_4.Top = triangle57_1.Top
                                        triangle57_4.Left = triangle57_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour: exactly 30 pixels to the left at the same Top, read through its "d"
            ' key. Couleur 3 or 4 is accepted, and the value goes to chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' As in the first placement, exact equality relies on the snap
                                    ' just made. A rejection here re-enables the piece and returns
                                    ' it to triangle57_1 before leaving.
                                    If triangle57_4.Left - 30 = ctrl2.Left And triangle57_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle57_4.Top = triangle57_1.Top
                                            triangle57_4.Left = triangle57_1.Left
                                            triangle57_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If


            ' Upper neighbour, checked as in the first placement: 53 pixels above at the same
            ' Left, "b" key, couleur 2 or 4. Its value goes to the same chiffre4b field.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle57_4.Top - 53 = ctrl3.Top And triangle57_4.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle57_4.Top = triangle57_1.Top
                                            triangle57_4.Left = triangle57_1.Left
                                            triangle57_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' The same overlap check as after the first placement. It runs here even when trg2 is
            ' 0, before the third placement is tried.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle57_4.Top = ctrl4.Top And triangle57_4.Left = ctrl4.Left And ctrl4.Name <> "triangle57_4" Then
                                    triangle57_4.Enabled = True
                                    triangle57_4.Top = triangle57_1.Top
                                    triangle57_4.Left = triangle57_1.Left
                                    triangle57_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' Rows for the second placement: the anchor's chiffre2g against chiffre1d, then
            ' chiffre3d against chiffre1g and chiffre4b against chiffre1h. The operation rules and
            ' the "/" filling are the same as for the first form.
            If trg2 = 1 Then

                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"


                Else
                    If operation = 2 Then

                        ' Example: chiffre2g = 5 and chiffre1d = 1 give 5 > 1, so the row reads 5
                        ' − 1.
                        If chiffre2g > chiffre1d Then
                            calcul2.chiffre1.Text = chiffre2g
                            calcul2.chiffre2.Text = chiffre1d
                        Else
                            calcul2.chiffre1.Text = chiffre1d
                            calcul2.chiffre2.Text = chiffre2g
                        End If
                        calcul2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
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
                        Else
                            If operation = 4 Then

                                If chiffre2g > chiffre1d Then
                                    calcul2.chiffre1.Text = chiffre2g
                                    calcul2.chiffre2.Text = chiffre1d
                                Else
                                    calcul2.chiffre1.Text = chiffre1d
                                    calcul2.chiffre2.Text = chiffre2g
                                End If
                                calcul2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"


                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul2.chiffre3.Text = chiffre3d
                                calcul2.chiffre4.Text = chiffre1g
                            Else
                                calcul2.chiffre3.Text = chiffre1g
                                calcul2.chiffre4.Text = chiffre3d
                            End If

                            calcul2.signe2.Text = "-"

                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then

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
                        End If
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calcul2.chiffre5.Text = chiffre4b
                                calcul2.chiffre6.Text = chiffre1h
                            Else
                                calcul2.chiffre5.Text = chiffre1h
                                calcul2.chiffre6.Text = chiffre4b
                            End If
                            calcul2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calcul2.chiffre5.Text = chiffre4b
                                    calcul2.chiffre6.Text = chiffre1h
                                Else
                                    calcul2.chiffre5.Text = chiffre1h
                                    calcul2.chiffre6.Text = chiffre4b
                                End If
                                calcul2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        calcul2.chiffre5.Text = chiffre4b
                                        calcul2.chiffre6.Text = chiffre1h
                                    Else
                                        calcul2.chiffre5.Text = chiffre1h
                                        calcul2.chiffre6.Text = chiffre4b
                                    End If
                                    calcul2.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' A second row with no left neighbour is marked with "/" and cannot be answered.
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


        ' Third placement, tried only when neither side placement matched: the piece below an
        ' anchor, whose "b" key must give couleur 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle57_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Snap window: the piece's Top must be within ±10 of the point 53
                                ' pixels below the anchor, and its Left within ±10 of the anchor's
                                ' Left. Example: an anchor at Top 100, Left 200 and the piece at
                                ' Top 158, Left 195 give 158 − 100 − 53 = 5 and 195 − 200 = −5, so
                                ' the piece snaps to Top 153, Left 200.
                                If triangle57_4.Top - ctrl.Top - 53 <= 10 And triangle57_4.Top - ctrl.Top - 53 >= -10 And (triangle57_4.Left - ctrl.Left <= 10 And triangle57_4.Left - ctrl.Left >= -10) Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        triangle57_4.Top = ctrl.Top + 53
                                        triangle57_4.Left = ctrl.Left
                                        triangle57_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle57_4.Top = triangle57_1.Top
                                        triangle57_4.Left = triangle57_1.Left

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the piece below the anchor, its left neighbour (30 pixels left, "d" key,
            ' couleur 3 or 4) fills chiffre3d and sets trd3.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle57_4.Left - 30 = ctrl2.Left And triangle57_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle57_4.Top = triangle57_1.Top
                                            triangle57_4.Left = triangle57_1.Left
                                            triangle57_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Its right neighbour (30 pixels right, "g" key, couleur 1 to 4) fills chiffre4g and
            ' sets trh3. In this placement the third row therefore comes from a side neighbour,
            ' not from above.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Exact equality again relies on the snap to ctrl.Left made
                                    ' above. A rejection re-enables the piece and returns it to
                                    ' triangle57_1.
                                    If triangle57_4.Left + 30 = ctrl3.Left And triangle57_4.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else
                                            triangle57_4.Top = triangle57_1.Top
                                            triangle57_4.Left = triangle57_1.Left
                                            triangle57_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap check, run a third time when no side placement matched. Even with
            ' no anchor found at all, it can still cancel the drop.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle57_4.Top = ctrl4.Top And triangle57_4.Left = ctrl4.Left And ctrl4.Name <> "triangle57_4" Then
                                    triangle57_4.Enabled = True
                                    triangle57_4.Top = triangle57_1.Top
                                    triangle57_4.Left = triangle57_1.Left
                                    triangle57_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Rows for the third placement: the anchor's chiffre2b against chiffre1h, the left
            ' neighbour's chiffre3d against chiffre1g, and the right neighbour's chiffre4g against
            ' chiffre1d.
            If trg3 = 1 Then

                Dim calcul3 As New calculseul
                calcul3.Show()

                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"


                Else
                    If operation = 2 Then

                        If chiffre2b > chiffre1h Then
                            calcul3.chiffre1.Text = chiffre2b
                            calcul3.chiffre2.Text = chiffre1h
                        Else
                            calcul3.chiffre1.Text = chiffre1h
                            calcul3.chiffre2.Text = chiffre2b
                        End If
                        calcul3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul3.chiffre1.Text = chiffre2b
                                calcul3.chiffre2.Text = chiffre1h
                            Else
                                calcul3.chiffre1.Text = chiffre1h
                                calcul3.chiffre2.Text = chiffre2b
                            End If

                            calcul3.signe1.Text = "x"
                        Else
                            If operation = 4 Then

                                ' Example: chiffre2b = 2 and chiffre1h = 3 make 2 > 3 fail, so
                                ' division is shown as 3 : 2.
                                If chiffre2b > chiffre1h Then
                                    calcul3.chiffre1.Text = chiffre2b
                                    calcul3.chiffre2.Text = chiffre1h
                                Else
                                    calcul3.chiffre1.Text = chiffre1h
                                    calcul3.chiffre2.Text = chiffre2b
                                End If
                                calcul3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"


                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul3.chiffre3.Text = chiffre3d
                                calcul3.chiffre4.Text = chiffre1g
                            Else
                                calcul3.chiffre3.Text = chiffre1g
                                calcul3.chiffre4.Text = chiffre3d
                            End If

                            calcul3.signe2.Text = "-"

                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then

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
                        End If
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calcul3.chiffre5.Text = chiffre4g
                                calcul3.chiffre6.Text = chiffre1d
                            Else
                                calcul3.chiffre5.Text = chiffre1d
                                calcul3.chiffre6.Text = chiffre4g
                            End If
                            calcul3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calcul3.chiffre5.Text = chiffre4g
                                    calcul3.chiffre6.Text = chiffre1d
                                Else
                                    calcul3.chiffre5.Text = chiffre1d
                                    calcul3.chiffre6.Text = chiffre4g
                                End If
                                calcul3.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        calcul3.chiffre5.Text = chiffre4g
                                        calcul3.chiffre6.Text = chiffre1d
                                    Else
                                        calcul3.chiffre5.Text = chiffre1d
                                        calcul3.chiffre6.Text = chiffre4g
                                    End If
                                    calcul3.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Missing neighbours are marked with "/" and their result boxes disabled, as for
                ' the other two forms.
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
        ' No anchor matched in any placement, so the piece goes back to triangle57_1's position.
        ' This handler has not disabled it in that case.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle57_4.Top = triangle57_1.Top
            triangle57_4.Left = triangle57_1.Left

        End If

        ' Each drop that reaches this point with a placement adds one to compteurtriangle and
        ' shows the count in compteur. Drops that were rejected or overlapped left through Exit
        ' Sub earlier and are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub

 End Class
