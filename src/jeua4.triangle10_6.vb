' Handles the release of the draggable piece triangle10_6 on the board in Panel1 and decides
' whether it snaps beside a piece already placed there. Three placement directions are tried in
' turn: 30 pixels right of a placed piece (trg1), 30 pixels left of one (trg2), or 53 pixels below
' one (trg3). Each direction runs only while no earlier one has matched. A placement is accepted
' only if the neighbouring edge colours, read through couleur_triangle, are allowed. The
' neighbours' edge numbers, read through chiffrage, are paired with this piece's own numbers to
' fill a new calculseul form with up to three operations chosen by the shared operation value. A
' rejected colour or an overlap sends the piece back to triangle10_1's position and ends the
' handler early; a successful placement increments compteurtriangle.
Imports System.IO.Ports


Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle10_6. It talks to the rest of the form
    ''' only through shared fields. Before each couleur_triangle call it assigns couleur1, and reads
    ''' couleur right after it. Before each chiffrage call it assigns chiffre, and reads chiffreg,
    ''' chiffred or chiffreb right after it. Each string assignment must therefore stay directly
    ''' before its call. The tr* flags are reset on every release, so they describe only the current
    ''' drop.
    ''' </summary>
    Private Sub triangle10_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle10_6.MouseUpEvent
        ' Button 2 hides this piece and brings triangle10_1 to the front. The scans below do not run
        ' for this piece afterwards.
        If e.button = 2 Then
            triangle10_6.Visible = False
            triangle10_1.Visible = True
            triangle10_1.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' _mouseDown is cleared only for button value 1. Any other value except 2 also falls
            ' through to the placement scans, with _mouseDown left unchanged.
            _mouseDown = False
        End If

        ' trg1, trg2 and trg3 record which direction snapped the piece. trd* and trh* record which
        ' extra neighbours were found for that direction. Later blocks read these flags to decide
        ' whether to scan, which calculseul rows to fill, and whether to count the placement, so
        ' they must start at 0 on every release.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own edge numbers, assigned on every release. In every calculation row,
        ' chiffre1g is paired with a neighbour's d number, chiffre1d with a g number, and
        ' chiffre1h with a b number.
        chiffre1g = 3
        chiffre1d = 2
        chiffre1h = 7

        ' action relachement de la souris dans le triangle_1 pour revenir en position initiale
        For a = 1 To 61
            ' Candidate names run a from 1 to 61 and b over 1, 3 and 5, so only names ending in an
            ' odd index, such as triangle10_1 or triangle10_3, are tested. This piece ends in 6
            ' and is never its own candidate. That makes 183 names, each compared with every
            ' control in Panel1.
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b
                ' Only controls directly inside Panel1 are considered. A placed piece living in
                ' another container would never be found by any scan in this handler.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A disabled control is what every scan here treats as a placed piece. The
                        ' Top test stops snapping when the piece is dropped too low: its Top must
                        ' be above socle1.Top minus the height of triangle1_1.
                        If (ctrl.Enabled = False And triangle10_6.Top < socle1.Top - triangle1_1.Height) Then

                            ' Mid from position 9 drops the eight-character prefix "triangle", and
                            ' the length 12 simply reaches the end of the name. For triangle10_3,
                            ' couleur1 becomes "coul10_3d". Throughout this handler, a neighbour's
                            ' d suffix is read for the slot 30 pixels to its right, g for the slot
                            ' 30 pixels to its left, and b for the slot 53 pixels below it.
                            couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "d"
                            ' Called for every disabled candidate, before the distance test below
                            ' decides whether that candidate is near enough to matter.
                            couleur_triangle()

                            ' Snap window: both differences must lie within 10 pixels inclusive of
                            ' the slot at ctrl.Top and ctrl.Left + 30. Example: a placed piece at
                            ' Top 100, Left 200 with a drop at Top 107, Left 222 gives differences
                            ' 7 and 222 - 230 = -8, so the piece snaps to Top 100, Left 230.
                            If triangle10_6.Top - ctrl.Top <= 10 And triangle10_6.Top - ctrl.Top >= -10 And triangle10_6.Left - (ctrl.Left + 30) <= 10 And triangle10_6.Left - (ctrl.Left + 30) >= -10 Then

                                ' Colour 4 is accepted in every direction, alongside one
                                ' direction-specific value: 2 for a d edge here, 1 for a g edge
                                ' and 3 for a b edge in the other scans.
                                If couleur = 2 Or couleur = 4 Then

                                    chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffre2d keeps the neighbour's number as the first operand
                                    ' candidate of row one in the calculation form.
                                    chiffre2d = chiffred

                                    ' Snapping puts the piece on the exact slot and disables it.
                                    ' From then on the exact-equality tests below can find its
                                    ' neighbours, and the overlap scans treat it as placed.
                                    triangle10_6.Top = ctrl.Top
                                    triangle10_6.Left = ctrl.Left + 30
                                    triangle10_6.Enabled = False
                                    ' The scan is not left after a match. Later candidates are
                                    ' still compared with the snapped position, and one in range
                                    ' with a rejected colour can still send the piece back.
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece goes back to triangle10_1's
                                    ' position and the handler ends. No calculation form is shown
                                    ' and the counter stays unchanged.
                                    triangle10_6.Top = triangle10_1.Top
                                    triangle10_6.Left = triangle10_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then

            ' action relachement de la souris dans le triangle_2 pour revenir en position initiale
            For c = 1 To 61
                ' Second neighbour for the first direction: a placed piece whose Left is exactly
                ' 30 pixels greater than the snapped piece's, at the same Top. Exact equality is
                ' enough here because the piece was just set to whole slot coordinates.
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' That neighbour's g colour is read, since triangle10_6 now sits
                                ' 30 pixels to its left.
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle10_6.Left + 30 = ctrl2.Left And triangle10_6.Top = ctrl2.Top Then

                                    ' Colour 1 or 4 accepts this neighbour. Any other value
                                    ' rejects the whole drop, even though the first neighbour
                                    ' matched.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the neighbour's number for the second
                                        ' calculation row.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        triangle10_6.Top = triangle10_1.Top
                                        triangle10_6.Left = triangle10_1.Left
                                        ' Unlike the rejection in the first scan, this one
                                        ' re-enables the piece, because the piece was already
                                        ' disabled when it snapped.
                                        triangle10_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next


        End If

        If trg1 = 1 Then

            ' action relachement de la souris dans le triangle_3 pour revenir en position initiale
            For f = 1 To 61
                ' Third neighbour for the first direction: a placed piece exactly 53 pixels above,
                ' at the same Left.
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle10_6.Top - 53 = ctrl3.Top And triangle10_6.Left = ctrl3.Left Then

                                    ' Its b colour must be 3 or 4. Its number goes to chiffre4b
                                    ' for the third row; any other colour rejects the drop and
                                    ' restores the piece.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb


                                        trh1 = 1
                                    Else
                                        triangle10_6.Top = triangle10_1.Top
                                        triangle10_6.Left = triangle10_1.Left
                                        triangle10_6.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next


        End If

        ' action relachement de la souris dans le triangle_4 pour revenir en position initiale
        For h = 1 To 61
            ' Overlap check over even-numbered names (2, 4, 6). These include this piece's own
            ' name, so it is excluded by name. If another placed even-numbered piece sits on
            ' exactly the same Top and Left, the piece is re-enabled and sent back, and the
            ' handler ends before any form appears. This check runs whether or not the piece
            ' snapped.
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle10_6.Top = ctrl4.Top And triangle10_6.Left = ctrl4.Left And ctrl4.Name <> "triangle10_6" Then
                                triangle10_6.Enabled = True
                                triangle10_6.Top = triangle10_1.Top
                                triangle10_6.Left = triangle10_1.Left
                                triangle10_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next

        Next

        ' At most one calculseul form is created per release. The second direction runs only when
        ' trg1 is 0, and the third only when trg1 and trg2 are both 0.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            ' Show does not block, so the form appears at once and the assignments below fill it
            ' while it is open.
            calcul.Show()

            ' operation selects the arithmetic for all three rows. 1 adds; 2 subtracts with the
            ' larger value first; 3 multiplies with a random operand order; 4 divides with the
            ' larger value first. Any other value leaves the operand and sign fields as calculseul
            ' created them.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Example with operation 2: chiffre2d = 5 and chiffre1g = 3 show 5 - 3, while
                ' chiffre2d = 1 swaps them to 3 - 1. On a tie the Else branch puts chiffre1g
                ' first, which shows the same two values.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so 2 *
                ' Rnd() + 1 lies in [1, 3), and Int yields 1 or 2 with equal odds. A result of 1
                ' keeps the neighbour's number first; 2 swaps the operands.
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

            ElseIf operation = 4 Then
                ' Division orders its operands exactly as subtraction does, by the > comparison of
                ' the two values.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' The second row is filled only when the neighbour to the right was found. It pairs
            ' chiffre3g with chiffre1d, using the same operation rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"

                ElseIf operation = 3 Then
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

                ElseIf operation = 4 Then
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

            ' The third row is filled only when the neighbour above was found. It pairs chiffre4b
            ' with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"

                ElseIf operation = 3 Then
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

                ElseIf operation = 4 Then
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

            ' A row without a neighbour shows "/" in both operand fields and in its result box,
            ' and that box is disabled. This runs after the rows are filled, so it only touches
            ' rows whose flag is 0.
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
            ' When neither extra row exists, the total box is also shown as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each filled row get nombrechiffre
            ' followed by " x". Labels of rows shown as "/" are left untouched.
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

        ' Second direction, tried only when the first did not snap: the slot 30 pixels to the left
        ' of a placed piece. That piece's g colour must be 1 or 4.
        If trg1 = 0 Then

            ' triangles gauches
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle10_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Same 10-pixel window, now around ctrl.Top and ctrl.Left - 30.
                                ' Example: a placed piece at Left 200 with a drop at Left 165
                                ' gives 165 - 170 = -5, so the piece snaps to Left 170.
                                If triangle10_6.Top - ctrl.Top <= 10 And triangle10_6.Top - ctrl.Top >= -10 And triangle10_6.Left - (ctrl.Left - 30) <= 10 And triangle10_6.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g holds the neighbour's number for row one of
                                        ' this direction.
                                        chiffre2g = chiffreg

                                        triangle10_6.Top = ctrl.Top
                                        triangle10_6.Left = ctrl.Left - 30
                                        triangle10_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this direction and is never reset
                                        ' in this handler, so it keeps its value across later
                                        ' releases.
                                        gauche = 1
                                    Else
                                        triangle10_6.Top = triangle10_1.Top
                                        triangle10_6.Left = triangle10_1.Left
                                        ' As in the first direction, this early rejection leaves
                                        ' the piece enabled, since it had not been disabled yet.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If (trg2 = 1) Then


                ' action relachement de la souris dans le triangle_2 pour revenir en position initiale
                For c = 1 To 61
                    ' Second neighbour for this direction: a placed piece exactly 30 pixels to the
                    ' left at the same Top. Its d colour must be 2 or 4, and its number is stored
                    ' in chiffre3d.
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle10_6.Left - 30 = ctrl2.Left And triangle10_6.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            triangle10_6.Top = triangle10_1.Top
                                            triangle10_6.Left = triangle10_1.Left
                                            triangle10_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next


            End If

            If (trg2 = 1) Then


                ' action relachement de la souris dans le triangle_3 pour revenir en position initiale
                For f = 1 To 61
                    ' Third neighbour: a placed piece exactly 53 pixels above with b colour 3 or
                    ' 4, tested the same way as in the first direction. Its number again goes to
                    ' chiffre4b.
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle10_6.Top - 53 = ctrl3.Top And triangle10_6.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            triangle10_6.Top = triangle10_1.Top
                                            triangle10_6.Left = triangle10_1.Left
                                            triangle10_6.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next


            End If


            ' action relachement de la souris dans le triangle_4 pour revenir en position initiale
            For h = 1 To 61
                ' Same overlap check as after the first direction. An exact match with another
                ' placed even-numbered piece restores this one and ends the handler.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle10_6.Top = ctrl4.Top And triangle10_6.Left = ctrl4.Left And ctrl4.Name <> "triangle10_6" Then
                                    triangle10_6.Enabled = True
                                    triangle10_6.Top = triangle10_1.Top
                                    triangle10_6.Left = triangle10_1.Left
                                    triangle10_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next

            Next


            ' Rows mirror the first direction: chiffre2g with chiffre1d, chiffre3d with chiffre1g,
            ' and chiffre4b with chiffre1h, using the same operation rules.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()


                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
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
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If

                ' Row two exists only if the left neighbour was found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"

                    ElseIf operation = 3 Then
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

                    ElseIf operation = 4 Then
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

                ' Row three exists only if the neighbour above was found.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"

                    ElseIf operation = 3 Then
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

                    ElseIf operation = 4 Then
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
                ' Missing rows are blanked with "/" and their result boxes disabled, exactly as in
                ' the first direction.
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
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' The multiplier prefix is applied only to rows whose flag is 1.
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

        ' Third direction, tried only when neither side slot matched: the slot 53 pixels below a
        ' placed piece. That piece's b colour must be 3 or 4.
        If trg1 = 0 And trg2 = 0 Then

            ' triangles bas
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle10_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The vertical difference is measured from ctrl.Top + 53 and the
                                ' horizontal from ctrl.Left. Example: a placed piece at Top 100,
                                ' Left 200 with a drop at Top 160, Left 195 gives 160 - 100 - 53 =
                                ' 7 and -5, so the piece snaps to Top 153, Left 200.
                                If triangle10_6.Top - ctrl.Top - 53 <= 10 And triangle10_6.Top - ctrl.Top - 53 >= -10 And triangle10_6.Left - ctrl.Left <= 10 And triangle10_6.Left - ctrl.Left >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b holds the number of the piece above, for row
                                        ' one of this direction.
                                        chiffre2b = chiffreb

                                        triangle10_6.Top = ctrl.Top + 53
                                        triangle10_6.Left = ctrl.Left
                                        triangle10_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle10_6.Top = triangle10_1.Top
                                        triangle10_6.Left = triangle10_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' In this direction the extra neighbours are searched only at the sides. The piece
            ' above is the one already matched by the first scan.
            If trg3 = 1 Then

                ' action relachement de la souris dans le triangle_2 pour revenir en position initiale
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' A placed piece exactly 30 pixels to the left must have d
                                    ' colour 2 or 4. Its number goes to chiffre3d for row two.
                                    If triangle10_6.Left - 30 = ctrl2.Left And triangle10_6.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            triangle10_6.Top = triangle10_1.Top
                                            triangle10_6.Left = triangle10_1.Left
                                            triangle10_6.Enabled = True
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

                ' action relachement de la souris dans le triangle_3 pour revenir en position initiale
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' A placed piece exactly 30 pixels to the right must have g
                                    ' colour 1 or 4. Its number goes to chiffre4g, which fills row
                                    ' three in this direction instead of chiffre4b.
                                    If triangle10_6.Left + 30 = ctrl3.Left And triangle10_6.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else
                                            triangle10_6.Top = triangle10_1.Top
                                            triangle10_6.Left = triangle10_1.Left
                                            triangle10_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next


            End If

            ' action relachement de la souris dans le triangle_4 pour revenir en position initiale
            For h = 1 To 61
                ' Same overlap check as in the other directions, run whether or not this direction
                ' snapped.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle10_6.Top = ctrl4.Top And triangle10_6.Left = ctrl4.Left And ctrl4.Name <> "triangle10_6" Then
                                    triangle10_6.Enabled = True
                                    triangle10_6.Top = triangle10_1.Top
                                    triangle10_6.Left = triangle10_1.Left
                                    triangle10_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' Rows for this direction: chiffre2b with chiffre1h, chiffre3d with chiffre1g, and
            ' chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = ":"
                End If


                ' Row two is filled only if the left neighbour was found.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"

                    ElseIf operation = 3 Then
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

                    ElseIf operation = 4 Then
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

                ' Row three is filled only if the right neighbour was found.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "-"

                    ElseIf operation = 3 Then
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

                    ElseIf operation = 4 Then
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

                ' Missing rows are blanked with "/" and their result boxes disabled, as in the
                ' other directions.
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
                ' With neither side neighbour, the total box is blanked and disabled as well.
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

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

        ' When no direction matched, the piece returns to triangle10_1's position. It was never
        ' disabled on this path, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle10_6.Top = triangle10_1.Top
            triangle10_6.Left = triangle10_1.Left
        End If

        ' At most one trg flag can be 1, so each successful release adds exactly one to the count.
        ' Every early exit above skips this step.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            ' compteur shows the running count of placements as text.
            compteur.Text = CStr(compteurtriangle)
        End If

    End Sub

End Class
