' Handles a mouse release on the triangle45_6 piece: a right release swaps it for triangle45_1,
' and other releases try to snap it against a disabled, odd-numbered piece in Panel1. Three
' placements are tried in order, each only if the earlier ones failed: to the right of the target,
' to its left, or 53 pixels below it. After a snap, the piece's other sides are checked against
' neighbours, and the piece is checked for overlap with disabled even-numbered pieces. Any
' rejection sends it back to triangle45_1's position and ends the handler. On success one
' calculseul form is filled with value pairs according to operation, and compteurtriangle goes up.
Option Strict Off
Option Explicit On

Partial Public Class jeua4
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over triangle45_6. e.button is compared with 1 and 2; any other
    ''' button skips both special cases and goes straight into the placement checks.
    ''' </summary>
    Private Sub triangle45_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle45_6.MouseUpEvent

        ' Each of vue, vue2 and vue3 is created only in its own placement branch. The second
        ' attempt runs only when trg1 is 0, and the third only when trg1 and trg2 are both 0, so
        ' at most one calculseul form opens per release.
        Dim vue As calculseul
        Dim vue2 As calculseul
        Dim vue3 As calculseul


        ' Right button shows triangle45_1 in this piece's place. The placement checks below do not
        ' run after a right release.
        If e.button = 2 Then

            triangle45_6.Visible = False
            triangle45_1.Visible = True
            triangle45_1.BringToFront()
            ' Leaving here keeps triangle45_6 hidden where it is, and the tr flags still hold
            ' whatever the previous release left in them.
            Exit Sub

        End If

        ' Only a left release clears _mouseDown; a release of any other button that is not the
        ' right one reaches the checks below with _mouseDown unchanged.
        If e.button = 1 Then _mouseDown = False


        ' The trg, trd and trh flags are declared outside this handler and keep their values
        ' between releases. They are reset here so that a success from an earlier drop cannot make
        ' the tests below act as if this drop had snapped. The sets ending in 1, 2 and 3 belong to
        ' the first, second and third attempts.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are triangle45_6's own values. In every attempt, chiffre1g is paired with the
        ' piece on its left, chiffre1d with the piece on its right, and chiffre1h with the piece
        ' 53 pixels above it.
        chiffre1g = 2
        chiffre1d = 2
        chiffre1h = 8


        ' First attempt: place triangle45_6 30 pixels right of a target. The names triangle1_1 to
        ' triangle61_5 are built with odd suffixes 1, 3 and 5, and Panel1.Controls is scanned for
        ' each one, so only controls directly inside Panel1 can be targets.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                ' Mid from position 9 drops the eight letters of "triangle". For triangle =
                ' "triangle12_3", the key built below is "coul12_3d".
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only disabled pieces count as targets. The search also runs only while
                        ' triangle45_6's top is more than one triangle1_1 height above socle1's
                        ' top; a lower drop matches nothing here.
                        If Not ctrl.Enabled And triangle45_6.Top < socle1.Top - triangle1_1.Height Then

                            ' The code sets couleur1, calls couleur_triangle, and then reads
                            ' couleur. Every edge test in this handler follows that same order, so
                            ' the key assignment has to stay before the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The drop must be within 10 pixels each way of the spot 30 pixels
                            ' right of the target, at the target's top. Example: a target at Left
                            ' 200, Top 100 and a drop at Left 236, Top 95 gives 236 - 230 = 6 and
                            ' 95 - 100 = -5. Both are in range, so the piece snaps to Left 230,
                            ' Top 100.
                            If triangle45_6.Top - ctrl.Top <= 10 And triangle45_6.Top - ctrl.Top >= -10 And triangle45_6.Left - (ctrl.Left + 30) <= 10 And triangle45_6.Left - (ctrl.Left + 30) >= -10 Then

                                ' For a "d" key, any couleur from 1 to 4 is accepted; any other
                                ' value rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                    ' chiffre takes the same key as couleur1; after chiffrage
                                    ' runs, the value for this edge is read from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' The snap copies the target's exact Top and its Left + 30.
                                    ' The neighbour checks below compare positions with exact
                                    ' equality, so they depend on this. Disabling the piece puts
                                    ' it in the same state that the searches test for on other
                                    ' pieces.
                                    triangle45_6.Top = ctrl.Top
                                    triangle45_6.Left = ctrl.Left + 30
                                    triangle45_6.Enabled = False
                                    ' The scan carries on after a snap, so later names are
                                    ' compared with the new position. A later match would
                                    ' overwrite chiffre2d, and a later rejected couleur would
                                    ' still send the piece back.
                                    trg1 = 1
                                Else

                                    ' A rejected edge returns triangle45_6 to triangle45_1's
                                    ' position and ends the handler, so no form opens and the
                                    ' counter does not change.
                                    triangle45_6.Top = triangle45_1.Top
                                    triangle45_6.Left = triangle45_1.Left

                                    Exit Sub

                                End If

                            End If

                        End If

                    End If

                Next

            Next

        Next

        ' The neighbour checks run only after a snap, because they measure from the snapped
        ' position.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If Not ctrl2.Enabled Then

                                ' The neighbour on the right is judged by its "g" key.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Only a disabled piece whose Left is exactly 30 greater and whose
                                ' Top is equal counts. A piece one pixel off is ignored rather
                                ' than rejected, and that edge stays out of the form.
                                If triangle45_6.Left + 30 = ctrl2.Left And triangle45_6.Top = ctrl2.Top Then

                                    ' Only couleur 1 or 4 passes for a "g" key, while the "d" test
                                    ' above also takes 2 and 3.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()
                                        ' chiffre3g takes the value read from chiffreg; row 2 of
                                        ' the form pairs it with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else

                                        ' The snap disabled triangle45_6, so a rejection at this
                                        ' stage also sets Enabled back to True as it sends the
                                        ' piece back.
                                        triangle45_6.Top = triangle45_1.Top
                                        triangle45_6.Left = triangle45_1.Left
                                        triangle45_6.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If


                    Next

                Next

            Next

        End If

        ' Above-neighbour check: a disabled piece whose Top is exactly 53 less, at the same Left,
        ' is judged by its "b" key. Only couleur 2 or 4 passes, and the value goes to chiffre4b
        ' for row 3.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle45_6.Top - 53 = ctrl3.Top And triangle45_6.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle45_6.Top = triangle45_1.Top
                                        triangle45_6.Left = triangle45_1.Left
                                        triangle45_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If


                    Next
                Next
            Next
        End If

        ' This overlap check runs whether or not the first attempt snapped. Any disabled piece
        ' with an even suffix (2, 4 or 6) at exactly triangle45_6's Top and Left sends
        ' triangle45_6 back to triangle45_1's position, enabled, and ends the handler.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            ' triangle45_6 has suffix 6, so this loop reaches it too. After a snap
                            ' it is disabled and always matches its own position, so it is
                            ' excluded by name.
                            If triangle45_6.Top = ctrl4.Top And triangle45_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle45_6" Then

                                triangle45_6.Enabled = True
                                triangle45_6.Top = triangle45_1.Top
                                triangle45_6.Left = triangle45_1.Left
                                triangle45_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The first attempt's form: row 1 always holds the target edge, while rows 2 and 3 are
        ' filled only when trd1 or trh1 found a neighbour.
        If trg1 = 1 Then

            vue = New calculseul
            vue.Show()

            ' operation chooses how each pair is shown. With 1, the neighbour's value comes first
            ' with "+". With 2 and 4, the larger value comes first with "-" or ":". With 3, the
            ' order is random with "x".
            If operation = 1 Then

                ' Under Option Strict Off, the values are converted to text implicitly when they
                ' are assigned to Text.
                vue.chiffre1.Text = chiffre2d
                vue.chiffre2.Text = chiffre1g
                vue.signe1.Text = "+"

            ElseIf (operation = 2) Then

                ' This comparison decides which value goes first; on a tie, the Else branch puts
                ' chiffre1g first.
                If chiffre2d > chiffre1g Then

                    vue.chiffre1.Text = chiffre2d
                    vue.chiffre2.Text = chiffre1g

                Else

                    vue.chiffre1.Text = chiffre1g
                    vue.chiffre2.Text = chiffre2d

                End If

                vue.signe1.Text = "-"

            ElseIf (operation = 3) Then

                ' Randomize reseeds from the system timer before each draw. Rnd lies in [0, 1), so
                ' 2 * Rnd() + 1 lies in [1, 3) and Int gives 1 or 2. For Rnd = 0.7 the value is
                ' 2.4, mul is 2, and chiffre1g goes first.
                Randomize()

                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then

                    vue.chiffre1.Text = chiffre2d
                    vue.chiffre2.Text = chiffre1g

                Else

                    vue.chiffre1.Text = chiffre1g
                    vue.chiffre2.Text = chiffre2d

                End If


                vue.signe1.Text = "x"

            ElseIf (operation = 4) Then


                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then

                    vue.chiffre1.Text = chiffre2d
                    vue.chiffre2.Text = chiffre1g

                Else

                    vue.chiffre1.Text = chiffre1g
                    vue.chiffre2.Text = chiffre2d

                End If

                vue.signe1.Text = ":"

            End If



            ' Row 2 comes from the right-hand neighbour, pairing chiffre3g with chiffre1d under
            ' the same operation rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then

                    vue.chiffre3.Text = chiffre3g
                    vue.chiffre4.Text = chiffre1d
                    vue.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then

                        vue.chiffre3.Text = chiffre3g
                        vue.chiffre4.Text = chiffre1d

                    Else

                        vue.chiffre3.Text = chiffre1d
                        vue.chiffre4.Text = chiffre3g

                    End If


                    vue.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        vue.chiffre3.Text = chiffre3g
                        vue.chiffre4.Text = chiffre1d

                    Else

                        vue.chiffre3.Text = chiffre1d
                        vue.chiffre4.Text = chiffre3g

                    End If
                    vue.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        vue.chiffre3.Text = chiffre3g
                        vue.chiffre4.Text = chiffre1d

                    Else

                        vue.chiffre3.Text = chiffre1d
                        vue.chiffre4.Text = chiffre3g

                    End If


                    vue.signe2.Text = ":"
                End If


            End If


            ' Row 3 comes from the neighbour above, pairing chiffre4b with chiffre1h.
            If trh1 = 1 Then

                If operation = 1 Then

                    vue.chiffre5.Text = chiffre4b
                    vue.chiffre6.Text = chiffre1h
                    vue.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then

                        vue.chiffre5.Text = chiffre4b
                        vue.chiffre6.Text = chiffre1h

                    Else

                        vue.chiffre5.Text = chiffre1h
                        vue.chiffre6.Text = chiffre4b

                    End If
                    vue.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then

                        vue.chiffre5.Text = chiffre4b
                        vue.chiffre6.Text = chiffre1h

                    Else

                        vue.chiffre5.Text = chiffre1h
                        vue.chiffre6.Text = chiffre4b

                    End If
                    vue.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then

                        vue.chiffre5.Text = chiffre4b
                        vue.chiffre6.Text = chiffre1h

                    Else

                        vue.chiffre5.Text = chiffre1h
                        vue.chiffre6.Text = chiffre4b

                    End If
                    vue.signe3.Text = ":"

                End If

            End If


            ' A row without a neighbour shows "/" in its operands and result, and its result box
            ' is disabled.
            If trd1 = 0 Then

                vue.chiffre3.Text = "/"
                vue.chiffre4.Text = "/"
                vue.resultat2.Text = "/"
                vue.resultat2.Enabled = False

            End If

            If trh1 = 0 Then

                vue.chiffre5.Text = "/"
                vue.chiffre6.Text = "/"
                vue.resultat3.Text = "/"
                vue.resultat3.Enabled = False

            End If

            ' total is disabled only when rows 2 and 3 are both missing, so a form with any extra
            ' row keeps it usable.
            If trd1 = 0 And trh1 = 0 Then

                vue.total.Text = "/"
                vue.total.Enabled = False

            End If


            ' When chiffremultiple is 1, m1 and m2 always show nombrechiffre followed by " x". m3
            ' and m4 do so only with trd1, and m5 and m6 only with trh1, so rows shown as "/" get
            ' no such label.
            If chiffremultiple = 1 Then

                vue.m1.Text = nombrechiffre & " x"
                vue.m2.Text = nombrechiffre & " x"


                If trd1 = 1 Then

                    vue.m3.Text = nombrechiffre & " x"
                    vue.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then

                    vue.m5.Text = nombrechiffre & " x"
                    vue.m6.Text = nombrechiffre & " x"

                End If

            End If

        End If

        ' Second attempt, tried only when the first did not snap: place triangle45_6 30 pixels
        ' left of an odd-numbered target.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If Not ctrl.Enabled And triangle45_6.Top < socle1.Top - triangle1_1.Height Then

                                ' Here the target is judged by its "g" key, which accepts couleur
                                ' 1 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The window is the same 10 pixels, centred on ctrl.Left - 30.
                                ' Example: for a target at Left 200, a drop at Left 165 gives 165
                                ' - 170 = -5, which is inside the window, so the piece snaps to
                                ' Left 170.
                                If triangle45_6.Top - ctrl.Top <= 10 And triangle45_6.Top - ctrl.Top >= -10 And triangle45_6.Left - (ctrl.Left - 30) <= 10 And triangle45_6.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()

                                        chiffre2g = chiffreg
                                        triangle45_6.Top = ctrl.Top
                                        triangle45_6.Left = ctrl.Left - 30
                                        triangle45_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path; nothing in this
                                        ' handler clears it.
                                        gauche = 1
                                    Else

                                        triangle45_6.Top = triangle45_1.Top
                                        triangle45_6.Left = triangle45_1.Left


                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next
            ' The second edge here is the neighbour on the left, at exactly Left - 30. It is
            ' judged by its "d" key with any couleur from 1 to 4, and its value goes to chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If Not ctrl2.Enabled Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle45_6.Left - 30 = ctrl2.Left And triangle45_6.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else

                                            triangle45_6.Top = triangle45_1.Top
                                            triangle45_6.Left = triangle45_1.Left
                                            ' As in the first attempt, a rejection after the snap
                                            ' re-enables the piece as it sends it back.
                                            triangle45_6.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If


                        Next

                    Next

                Next

            End If
            ' This above-neighbour check matches the first attempt's and writes the same chiffre4b
            ' field, but it sets trh2.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle45_6.Top - 53 = ctrl3.Top And triangle45_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle45_6.Top = triangle45_1.Top
                                            triangle45_6.Left = triangle45_1.Left
                                            triangle45_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If


                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated because the second attempt may have moved the piece
            ' since the earlier overlap check ran.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle45_6.Top = ctrl4.Top And triangle45_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle45_6" Then

                                    triangle45_6.Enabled = True
                                    triangle45_6.Top = triangle45_1.Top
                                    triangle45_6.Left = triangle45_1.Left
                                    triangle45_6.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The second attempt's form: row 1 pairs chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then

                vue2 = New calculseul
                vue2.Show()

                If operation = 1 Then

                    vue2.chiffre1.Text = chiffre2g
                    vue2.chiffre2.Text = chiffre1d
                    vue2.signe1.Text = "+"

                ElseIf (operation = 2) Then

                    If chiffre2g > chiffre1d Then

                        vue2.chiffre1.Text = chiffre2g
                        vue2.chiffre2.Text = chiffre1d

                    Else

                        vue2.chiffre1.Text = chiffre1d
                        vue2.chiffre2.Text = chiffre2g

                    End If

                    vue2.signe1.Text = "-"

                ElseIf (operation = 3) Then

                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        vue2.chiffre1.Text = chiffre2g
                        vue2.chiffre2.Text = chiffre1d

                    Else

                        vue2.chiffre1.Text = chiffre1d
                        vue2.chiffre2.Text = chiffre2g

                    End If


                    vue2.signe1.Text = "x"

                ElseIf (operation = 4) Then


                    If chiffre2g > chiffre1d Then

                        vue2.chiffre1.Text = chiffre2g
                        vue2.chiffre2.Text = chiffre1d

                    Else

                        vue2.chiffre1.Text = chiffre1d
                        vue2.chiffre2.Text = chiffre2g

                    End If

                    vue2.signe1.Text = ":"

                End If

                If trd2 = 1 Then

                    If operation = 1 Then

                        vue2.chiffre3.Text = chiffre3d
                        vue2.chiffre4.Text = chiffre1g
                        vue2.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            vue2.chiffre3.Text = chiffre3d
                            vue2.chiffre4.Text = chiffre1g

                        Else

                            vue2.chiffre3.Text = chiffre1g
                            vue2.chiffre4.Text = chiffre3d

                        End If


                        vue2.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            vue2.chiffre3.Text = chiffre3d
                            vue2.chiffre4.Text = chiffre1g

                        Else

                            vue2.chiffre3.Text = chiffre1g
                            vue2.chiffre4.Text = chiffre3d

                        End If
                        vue2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            vue2.chiffre3.Text = chiffre3d
                            vue2.chiffre4.Text = chiffre1g

                        Else

                            vue2.chiffre3.Text = chiffre1g
                            vue2.chiffre4.Text = chiffre3d

                        End If

                        vue2.signe2.Text = ":"

                    End If

                End If

                If trh2 = 1 Then

                    If operation = 1 Then

                        vue2.chiffre5.Text = chiffre4b
                        vue2.chiffre6.Text = chiffre1h
                        vue2.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then

                            vue2.chiffre5.Text = chiffre4b
                            vue2.chiffre6.Text = chiffre1h

                        Else

                            vue2.chiffre5.Text = chiffre1h
                            vue2.chiffre6.Text = chiffre4b

                        End If
                        vue2.signe3.Text = "-"

                    ElseIf operation = 3 Then


                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            vue2.chiffre5.Text = chiffre4b
                            vue2.chiffre6.Text = chiffre1h

                        Else

                            vue2.chiffre5.Text = chiffre1h
                            vue2.chiffre6.Text = chiffre4b

                        End If

                        vue2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then

                            vue2.chiffre5.Text = chiffre4b
                            vue2.chiffre6.Text = chiffre1h

                        Else

                            vue2.chiffre5.Text = chiffre1h
                            vue2.chiffre6.Text = chiffre4b

                        End If
                        vue2.signe3.Text = ":"

                    End If

                End If


                ' Missing rows are marked with "/" and disabled in the same way as in the first
                ' form.
                If trd2 = 0 Then

                    vue2.chiffre3.Text = "/"
                    vue2.chiffre4.Text = "/"
                    vue2.resultat2.Text = "/"
                    vue2.resultat2.Enabled = False

                End If

                If trh2 = 0 Then

                    vue2.chiffre5.Text = "/"
                    vue2.chiffre6.Text = "/"
                    vue2.resultat3.Text = "/"
                    vue2.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then

                    vue2.total.Text = "/"
                    vue2.total.Enabled = False

                End If


                ' The m labels follow the same rule as in the first form, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then

                    vue2.m1.Text = nombrechiffre & " x"
                    vue2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        vue2.m3.Text = nombrechiffre & " x"
                        vue2.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then

                        vue2.m5.Text = nombrechiffre & " x"
                        vue2.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If
        End If

        ' Third attempt, only when neither sideways placement snapped: place triangle45_6 53
        ' pixels below an odd-numbered target. The target's "b" key accepts couleur 2 or 4.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If Not ctrl.Enabled And triangle45_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The drop must be within 10 pixels of ctrl.Top + 53 and of
                                ' ctrl.Left. Example: for a target at Top 100, a drop at Top 160
                                ' gives 160 - 100 - 53 = 7, so the piece snaps to Top 153.
                                If triangle45_6.Top - ctrl.Top - 53 <= 10 And triangle45_6.Top - ctrl.Top - 53 >= -10 And triangle45_6.Left - ctrl.Left <= 10 And triangle45_6.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()

                                        chiffre2b = chiffreb
                                        triangle45_6.Top = ctrl.Top + 53
                                        triangle45_6.Left = ctrl.Left
                                        triangle45_6.Enabled = False
                                        trg3 = 1

                                    Else

                                        triangle45_6.Top = triangle45_1.Top
                                        triangle45_6.Left = triangle45_1.Left

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' With the piece below its target, both remaining edges are sideways. The neighbour on
            ' the left, at Left - 30, gives chiffre3d and sets trd3.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If Not ctrl2.Enabled Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle45_6.Left - 30 = ctrl2.Left And triangle45_6.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else

                                            triangle45_6.Top = triangle45_1.Top
                                            triangle45_6.Left = triangle45_1.Left
                                            triangle45_6.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If


                        Next

                    Next

                Next

            End If

            ' The neighbour on the right, at Left + 30, is judged by its "g" key and gives
            ' chiffre4g. It sets trh3 and fills row 3 of this form, whereas in the other attempts
            ' row 3 comes from the piece above.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle45_6.Left + 30 = ctrl3.Left And triangle45_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle45_6.Top = triangle45_1.Top
                                            triangle45_6.Left = triangle45_1.Left
                                            triangle45_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If


                        Next
                    Next
                Next
            End If

            ' The third overlap check covers the position that the third attempt may have set.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle45_6.Top = ctrl4.Top And triangle45_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle45_6" Then

                                    triangle45_6.Enabled = True
                                    triangle45_6.Top = triangle45_1.Top
                                    triangle45_6.Left = triangle45_1.Left
                                    triangle45_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The third attempt's form: row 1 pairs chiffre2b with chiffre1h, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then

                vue3 = New calculseul
                vue3.Show()

                If operation = 1 Then

                    vue3.chiffre1.Text = chiffre2b
                    vue3.chiffre2.Text = chiffre1h
                    vue3.signe1.Text = "+"

                ElseIf (operation = 2) Then

                    If chiffre2b > chiffre1h Then

                        vue3.chiffre1.Text = chiffre2b
                        vue3.chiffre2.Text = chiffre1h

                    Else

                        vue3.chiffre1.Text = chiffre1h
                        vue3.chiffre2.Text = chiffre2b

                    End If

                    vue3.signe1.Text = "-"

                ElseIf (operation = 3) Then

                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        vue3.chiffre1.Text = chiffre2b
                        vue3.chiffre2.Text = chiffre1h

                    Else

                        vue3.chiffre1.Text = chiffre1h
                        vue3.chiffre2.Text = chiffre2b

                    End If


                    vue3.signe1.Text = "x"

                ElseIf (operation = 4) Then


                    If chiffre2b > chiffre1h Then

                        vue3.chiffre1.Text = chiffre2b
                        vue3.chiffre2.Text = chiffre1h

                    Else

                        vue3.chiffre1.Text = chiffre1h
                        vue3.chiffre2.Text = chiffre2b

                    End If

                    vue3.signe1.Text = ":"

                End If

                If trd3 = 1 Then

                    If operation = 1 Then

                        vue3.chiffre3.Text = chiffre3d
                        vue3.chiffre4.Text = chiffre1g
                        vue3.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            vue3.chiffre3.Text = chiffre3d
                            vue3.chiffre4.Text = chiffre1g

                        Else

                            vue3.chiffre3.Text = chiffre1g
                            vue3.chiffre4.Text = chiffre3d

                        End If


                        vue3.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            vue3.chiffre3.Text = chiffre3d
                            vue3.chiffre4.Text = chiffre1g

                        Else

                            vue3.chiffre3.Text = chiffre1g
                            vue3.chiffre4.Text = chiffre3d

                        End If
                        vue3.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            vue3.chiffre3.Text = chiffre3d
                            vue3.chiffre4.Text = chiffre1g

                        Else

                            vue3.chiffre3.Text = chiffre1g
                            vue3.chiffre4.Text = chiffre3d

                        End If


                        vue3.signe2.Text = ":"

                    End If

                End If

                If trh3 = 1 Then

                    If operation = 1 Then

                        vue3.chiffre5.Text = chiffre4g
                        vue3.chiffre6.Text = chiffre1d
                        vue3.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then

                            vue3.chiffre5.Text = chiffre4g
                            vue3.chiffre6.Text = chiffre1d

                        Else

                            vue3.chiffre5.Text = chiffre1d
                            vue3.chiffre6.Text = chiffre4g

                        End If
                        vue3.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            vue3.chiffre5.Text = chiffre4g
                            vue3.chiffre6.Text = chiffre1d

                        Else

                            vue3.chiffre5.Text = chiffre1d
                            vue3.chiffre6.Text = chiffre4g

                        End If

                        vue3.signe3.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then

                            vue3.chiffre5.Text = chiffre4g
                            vue3.chiffre6.Text = chiffre1d

                        Else

                            vue3.chiffre5.Text = chiffre1d
                            vue3.chiffre6.Text = chiffre4g

                        End If
                        vue3.signe3.Text = ":"

                    End If

                End If


                ' The "/" marking and disabling rules are the same as in the other two forms,
                ' keyed on trd3 and trh3.
                If trd3 = 0 Then

                    vue3.chiffre3.Text = "/"
                    vue3.chiffre4.Text = "/"
                    vue3.resultat2.Text = "/"
                    vue3.resultat2.Enabled = False

                End If

                If trh3 = 0 Then

                    vue3.chiffre5.Text = "/"
                    vue3.chiffre6.Text = "/"
                    vue3.resultat3.Text = "/"
                    vue3.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then

                    vue3.total.Text = "/"
                    vue3.total.Enabled = False

                End If


                ' The m labels are keyed on trd3 and trh3 in the same way.
                If chiffremultiple = 1 Then

                    vue3.m1.Text = nombrechiffre & " x"
                    vue3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        vue3.m3.Text = nombrechiffre & " x"
                        vue3.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then

                        vue3.m5.Text = nombrechiffre & " x"
                        vue3.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If
        End If

        ' No attempt snapped, whether because the drop was too low, out of range of every target,
        ' or had no target, so the piece returns to triangle45_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle45_6.Top = triangle45_1.Top
            triangle45_6.Left = triangle45_1.Left

        End If

        ' At most one of trg1, trg2 and trg3 can be 1, so compteurtriangle grows by exactly one
        ' per successful release. compteur then shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If


    End Sub
End Class
