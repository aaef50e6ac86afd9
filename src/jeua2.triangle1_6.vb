' Handles the release of the draggable piece triangle1_6 on Panel1. It tries to attach the piece
' to an already placed odd-numbered triangle, checks that every touching side has an accepted
' colour code, and on success opens a calculseul form with arithmetic exercises built from the
' numbers on the touching sides. Three anchor positions are tried in a fixed order: 30 pixels
' right of a neighbour, 30 pixels left of one, then 53 pixels below one. Each later attempt runs
' only when the earlier ones found no anchor. Colours and side numbers come from couleur_triangle
' and chiffrage through shared fields (couleur1/couleur, chiffre/chiffred/chiffreg/chiffreb), so
' the input field must be set before each call. A rejected drop puts the piece back at
' triangle1_1's position, and an accepted one increments the piece counter.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class jeua2
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' e.button 2 is the right button and 1 the left one. Any other button value skips both
    ''' branches below, leaves _mouseDown as it was, and still goes through all of the placement
    ''' logic.
    ''' </summary>
    Private Sub triangle1_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle1_6.MouseUpEvent
        ' Right button: triangle1_6 is hidden and triangle1_1 is shown in front in its place. The
        ' rest of the handler does not run.
        If e.button = 2 Then
            triangle1_6.Visible = False
            triangle1_1.Visible = True
            triangle1_1.BringToFront()
            Exit Sub

        End If

        ' Only a left-button release clears _mouseDown. The placement checks that follow run for
        ' every button except the right one, which has already left through Exit Sub.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags are class fields, so they keep their values between drops and must be
        ' cleared on every release. trgN records that attempt N anchored the piece, and trdN and
        ' trhN record that its second and third adjoining neighbours were found. Later blocks test
        ' these flags to decide which attempts still run, which rows of the exercise form are
        ' filled, and whether the counter moves.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers on this piece's sides. In all three attempts, chiffre1g is
        ' paired with a neighbour's d number, chiffre1d with a neighbour's g number, and chiffre1h
        ' with a neighbour's b number.
        chiffre1g = 5
        chiffre1d = 3
        chiffre1h = 6

        'contre la droite
        For a = 1 To 61 Step 1
            ' The loop builds names triangle1_1 to triangle61_5 with odd suffixes only (1, 3, 5).
            ' Those are the only pieces this one may rest against. A name that no control in
            ' Panel1 carries simply matches nothing.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A disabled control is treated as already fixed on the board; this
                        ' handler itself disables triangle1_6 when it snaps. The piece must also
                        ' be above socle1's top by at least one piece height. Otherwise this
                        ' attempt ignores every neighbour.
                        If ctrl.Enabled = False And triangle1_6.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_3" gives the key "coul12_3d" for that neighbour's d
                            ' side. The test on couleur below depends on couleur_triangle having
                            ' run with this couleur1.
                            couleur1 = "coul" & (Mid(triangle, 9, 12) & "d")
                            couleur_triangle()

                            ' The drop is accepted within 10 pixels either way of the slot at the
                            ' neighbour's height and 30 pixels to its right. Example: a piece at
                            ' Top 207, Left 143 beside a neighbour at Top 200, Left 110 gives
                            ' differences of 7 and 143 - 140 = 3. It therefore snaps to Top 200,
                            ' Left 140.
                            If triangle1_6.Top - ctrl.Top <= 10 And triangle1_6.Top - ctrl.Top >= -10 And triangle1_6.Left - (ctrl.Left + 30) <= 10 And triangle1_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' On a d side, colour codes 3 and 4 are accepted. Code 4 is also
                                ' the one accepted on g and b sides below. Any other code rejects
                                ' the drop: the piece returns to triangle1_1's position and the
                                ' handler stops, with no form shown and the counter unchanged.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage reads chiffre, and the d-side number is then
                                    ' copied out of chiffred, so the key has to be set before the
                                    ' call. It is the same key that was just used for the colour.
                                    chiffre = "coul" & (Mid(triangle, 9, 12) & "d")
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact slot is needed because the follow-up
                                    ' neighbour checks and the overlap scan compare positions with
                                    ' = and no tolerance. Disabling the piece marks it as placed,
                                    ' which is what the disabled-control tests rely on.
                                    triangle1_6.Top = ctrl.Top
                                    triangle1_6.Left = ctrl.Left + 30
                                    triangle1_6.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle1_6.Top = triangle1_1.Top
                                    triangle1_6.Left = triangle1_1.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next ctrl
            Next b
        Next a
        ' With the piece anchored, the code looks for a second placed odd triangle exactly 30
        ' pixels to its right on the same row. That neighbour's g side touches this piece's d
        ' side.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & (Mid(triangle2, 9, 12) & "g")
                                couleur_triangle()

                                ' This is an exact comparison, which works only because the anchor
                                ' step snapped the piece onto the grid position.
                                If triangle1_6.Left + 30 = ctrl2.Left And triangle1_6.Top = ctrl2.Top Then
                                    ' A neighbour whose g colour is neither 1 nor 4 cancels the
                                    ' whole placement. The piece is re-enabled, after being
                                    ' disabled at the anchor step, and sent back before any form
                                    ' opens.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle2, 9, 12) & "g")
                                        chiffrage()
                                        ' chiffre3g later fills the form's second row, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle1_6.Top = triangle1_1.Top
                                        triangle1_6.Left = triangle1_1.Left
                                        triangle1_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If


        'en haut
        If trg1 = 1 Then

            ' The third neighbour is a placed odd triangle exactly 53 pixels above at the same
            ' Left. Its b side meets this piece's h side, and 53 is the vertical step between rows
            ' in this handler.
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & (Mid(triangle3, 9, 12) & "b")
                                couleur_triangle()

                                If triangle1_6.Top - 53 = ctrl3.Top And triangle1_6.Left = ctrl3.Left Then
                                    ' For a b side, colour codes 2 and 4 are accepted.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle3, 9, 12) & "b")
                                        chiffrage()
                                        ' chiffre4b is shared by the first two attempts and fills
                                        ' the third row, paired with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle1_6.Top = triangle1_1.Top
                                        triangle1_6.Left = triangle1_1.Left
                                        triangle1_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If


                        End If
                    Next ctrl3
                Next g
            Next f

        End If

        ' This is the overlap check. An even-numbered placed triangle (suffix 2, 4 or 6) at
        ' exactly this piece's Top and Left means the slot is already taken. triangle1_6 is
        ' excluded by name because, once snapped and disabled, it would match its own position.
        ' The check runs before any form is created.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i


                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then


                        If ctrl4.Enabled = False Then
                            If triangle1_6.Top = ctrl4.Top And triangle1_6.Left = ctrl4.Left And ctrl4.Name <> "triangle1_6" Then
                                ' Undoing an occupied placement re-enables the piece and returns
                                ' it. Exit Sub then skips the form, the later attempts and the
                                ' counter.
                                triangle1_6.Enabled = True
                                triangle1_6.Top = triangle1_1.Top
                                triangle1_6.Left = triangle1_1.Left
                                triangle1_6.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next ctrl4
            Next i
        Next h


        'si on a éteint 
        If trg1 = 1 Then

            ' A new calculseul form is created and shown on each successful drop. The first row
            ' always holds the anchor pair. The second and third rows are filled only when trd1
            ' and trh1 are set.
            Dim recup As New calculseul
            recup.Show()

            ' operation selects the exercise: 1 is addition, 2 is subtraction with the larger
            ' number first, 3 is multiplication in random order, and 4 is division with the larger
            ' number first. Any other value leaves this row's numbers and sign untouched.
            If operation = 1 Then
                recup.chiffre1.Text = chiffre2d
                recup.chiffre2.Text = chiffre1g
                recup.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger number goes first so the difference is not negative. On equal numbers
                ' the Else branch puts chiffre1g first, which gives the same text. Example:
                ' chiffre2d 2 and chiffre1g 5 give chiffre1 = 5 and chiffre2 = 2, shown as 5 - 2.
                If chiffre2d > chiffre1g Then
                    recup.chiffre1.Text = chiffre2d
                    recup.chiffre2.Text = chiffre1g
                Else
                    recup.chiffre1.Text = chiffre1g
                    recup.chiffre2.Text = chiffre2d
                End If
                recup.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd + 1) is 1 or 2 with equal odds, and it decides which number is written
                ' first. The choice is stored in the shared field mul.
                Randomize()
                mul = Int(2 * Rnd + 1)
                If mul = 1 Then
                    recup.chiffre1.Text = chiffre2d
                    recup.chiffre2.Text = chiffre1g
                Else
                    recup.chiffre1.Text = chiffre1g
                    recup.chiffre2.Text = chiffre2d
                End If
                recup.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' For division, the larger number becomes the dividend, using the same ordering
                ' rule as subtraction.
                If chiffre2d > chiffre1g Then
                    recup.chiffre1.Text = chiffre2d
                    recup.chiffre2.Text = chiffre1g
                Else
                    recup.chiffre1.Text = chiffre1g
                    recup.chiffre2.Text = chiffre2d
                End If
                recup.signe1.Text = ":"
            End If

            ' The second row pairs the right-hand neighbour's g number, chiffre3g, with this
            ' piece's chiffre1d, using the same per-operation ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    recup.chiffre3.Text = chiffre3g
                    recup.chiffre4.Text = chiffre1d
                    recup.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        recup.chiffre3.Text = chiffre3g
                        recup.chiffre4.Text = chiffre1d
                    Else
                        recup.chiffre3.Text = chiffre1d
                        recup.chiffre4.Text = chiffre3g
                    End If
                    recup.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd + 1)
                    If mul = 1 Then
                        recup.chiffre3.Text = chiffre3g
                        recup.chiffre4.Text = chiffre1d
                    Else
                        recup.chiffre3.Text = chiffre1d
                        recup.chiffre4.Text = chiffre3g
                    End If
                    recup.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        recup.chiffre3.Text = chiffre3g
                        recup.chiffre4.Text = chiffre1d
                    Else
                        recup.chiffre3.Text = chiffre1d
                        recup.chiffre4.Text = chiffre3g
                    End If
                    recup.signe2.Text = ":"
                End If
            End If


            ' The third row pairs the upper neighbour's b number, chiffre4b, with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    recup.chiffre5.Text = chiffre4b
                    recup.chiffre6.Text = chiffre1h
                    recup.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        recup.chiffre5.Text = chiffre4b
                        recup.chiffre6.Text = chiffre1h
                    Else
                        recup.chiffre5.Text = chiffre1h
                        recup.chiffre6.Text = chiffre4b
                    End If
                    recup.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd + 1)
                    If mul = 1 Then
                        recup.chiffre5.Text = chiffre4b
                        recup.chiffre6.Text = chiffre1h
                    Else
                        recup.chiffre5.Text = chiffre1h
                        recup.chiffre6.Text = chiffre4b
                    End If
                    recup.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        recup.chiffre5.Text = chiffre4b
                        recup.chiffre6.Text = chiffre1h
                    Else
                        recup.chiffre5.Text = chiffre1h
                        recup.chiffre6.Text = chiffre4b
                    End If
                    recup.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour is filled with "/" and its answer box is disabled, so the
            ' form only asks for rows that really exist.
            If trd1 = 0 Then
                recup.chiffre3.Text = "/"
                recup.chiffre4.Text = "/"
                recup.resultat2.Text = "/"
                recup.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                recup.chiffre5.Text = "/"
                recup.chiffre6.Text = "/"
                recup.resultat3.Text = "/"
                recup.resultat3.Enabled = False
            End If
            ' The total box is disabled only when the anchor row is the sole exercise. With at
            ' least one extra row it stays usable.
            If trd1 = 0 And trh1 = 0 Then
                recup.total.Text = "/"
                recup.total.Enabled = False
            End If
            ' When chiffremultiple is 1, both numbers of each filled row get a prefix label made
            ' from nombrechiffre. For example, a nombrechiffre of 3 makes m1 read "3 x". Rows
            ' marked with "/" get no prefix.
            If chiffremultiple = 1 Then
                recup.m1.Text = nombrechiffre & " x"
                recup.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    recup.m3.Text = nombrechiffre & " x"
                    recup.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    recup.m5.Text = nombrechiffre & " x"
                    recup.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        'contre la gauche
        If trg1 = 0 Then
            ' The second attempt runs only when the right-hand anchor failed. It tries the slot 30
            ' pixels left of a placed odd triangle, so that neighbour's g side meets this piece's
            ' d side.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            ' The gate is the same as in the first attempt: the neighbour must be
                            ' placed and the piece must be above socle1 by one piece height.
                            If ctrl.Enabled = False And triangle1_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & (Mid(triangle, 9, 12) & "g")
                                couleur_triangle()

                                ' The tolerance is centred on the neighbour's Left minus 30.
                                ' Example: a neighbour at Left 110 and a piece at Left 85 give 85
                                ' - 80 = 5, which is accepted, and the piece snaps to Left 80.
                                If triangle1_6.Top - ctrl.Top <= 10 And triangle1_6.Top - ctrl.Top >= -10 And triangle1_6.Left - (ctrl.Left - 30) <= 10 And triangle1_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' For this g side, codes 1 or 4 are accepted. Any other code
                                    ' returns the piece and stops the handler, without re-enabling
                                    ' it.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12) & "g")
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle1_6.Top = ctrl.Top
                                        triangle1_6.Left = ctrl.Left - 30
                                        triangle1_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this attempt and is never
                                        ' cleared anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle1_6.Top = triangle1_1.Top
                                        triangle1_6.Left = triangle1_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' The second neighbour must be exactly 30 pixels left of the snapped piece on the same
            ' row. It must show code 3 or 4 on its d side, and its number chiffre3d is paired with
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & (Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()

                                    If triangle1_6.Left - 30 = ctrl2.Left And triangle1_6.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle1_6.Top = triangle1_1.Top
                                            triangle1_6.Left = triangle1_1.Left
                                            triangle1_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If


            'en haut
            If trg2 = 1 Then

                ' The upper neighbour check is identical to the first attempt's. It writes the
                ' same chiffre4b field but sets trh2.
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & (Mid(triangle3, 9, 12) & "b")
                                    couleur_triangle()

                                    If triangle1_6.Top - 53 = ctrl3.Top And triangle1_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12) & "b")
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle1_6.Top = triangle1_1.Top
                                            triangle1_6.Left = triangle1_1.Left
                                            triangle1_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If


                            End If
                        Next ctrl3
                    Next g
                Next f

            End If

            ' The same overlap check runs against even-numbered placed pieces at exactly this
            ' position, now for a piece anchored on its right side.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then
                                If triangle1_6.Top = ctrl4.Top And triangle1_6.Left = ctrl4.Left And ctrl4.Name <> "triangle1_6" Then
                                    triangle1_6.Enabled = True
                                    triangle1_6.Top = triangle1_1.Top
                                    triangle1_6.Left = triangle1_1.Left
                                    triangle1_6.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next ctrl4
                Next i
            Next h

            ' For this attempt the form's rows pair chiffre2g with chiffre1d, chiffre3d with
            ' chiffre1g, and chiffre4b with chiffre1h.
            If trg2 = 1 Then

                Dim recup As New calculseul
                recup.Show()

                If operation = 1 Then
                    recup.chiffre1.Text = chiffre2g
                    recup.chiffre2.Text = chiffre1d
                    recup.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example with operation 2: chiffre2g 7 and chiffre1d 3 give 7 - 3. If
                    ' chiffre2g were 1, the Else branch would give 3 - 1.
                    If chiffre2g > chiffre1d Then
                        recup.chiffre1.Text = chiffre2g
                        recup.chiffre2.Text = chiffre1d
                    Else
                        recup.chiffre1.Text = chiffre1d
                        recup.chiffre2.Text = chiffre2g
                    End If
                    recup.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd + 1)
                    If mul = 1 Then
                        recup.chiffre1.Text = chiffre2g
                        recup.chiffre2.Text = chiffre1d
                    Else
                        recup.chiffre1.Text = chiffre1d
                        recup.chiffre2.Text = chiffre2g
                    End If
                    recup.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        recup.chiffre1.Text = chiffre2g
                        recup.chiffre2.Text = chiffre1d
                    Else
                        recup.chiffre1.Text = chiffre1d
                        recup.chiffre2.Text = chiffre2g
                    End If
                    recup.signe1.Text = ":"
                End If
                ' The second row exists only if a left-hand neighbour was found after anchoring,
                ' as recorded in trd2.
                If trd2 = 1 Then
                    If operation = 1 Then
                        recup.chiffre3.Text = chiffre3d
                        recup.chiffre4.Text = chiffre1g
                        recup.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            recup.chiffre3.Text = chiffre3d
                            recup.chiffre4.Text = chiffre1g
                        Else
                            recup.chiffre3.Text = chiffre1g
                            recup.chiffre4.Text = chiffre3d
                        End If
                        recup.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd + 1)
                        If mul = 1 Then
                            recup.chiffre3.Text = chiffre3d
                            recup.chiffre4.Text = chiffre1g
                        Else
                            recup.chiffre3.Text = chiffre1g
                            recup.chiffre4.Text = chiffre3d
                        End If
                        recup.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            recup.chiffre3.Text = chiffre3d
                            recup.chiffre4.Text = chiffre1g
                        Else
                            recup.chiffre3.Text = chiffre1g
                            recup.chiffre4.Text = chiffre3d
                        End If
                        recup.signe2.Text = ":"
                    End If
                End If


                ' The third row exists only if a neighbour was found 53 pixels above, as recorded
                ' in trh2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        recup.chiffre5.Text = chiffre4b
                        recup.chiffre6.Text = chiffre1h
                        recup.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            recup.chiffre5.Text = chiffre4b
                            recup.chiffre6.Text = chiffre1h
                        Else
                            recup.chiffre5.Text = chiffre1h
                            recup.chiffre6.Text = chiffre4b
                        End If
                        recup.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd + 1)
                        If mul = 1 Then
                            recup.chiffre5.Text = chiffre4b
                            recup.chiffre6.Text = chiffre1h
                        Else
                            recup.chiffre5.Text = chiffre1h
                            recup.chiffre6.Text = chiffre4b
                        End If
                        recup.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            recup.chiffre5.Text = chiffre4b
                            recup.chiffre6.Text = chiffre1h
                        Else
                            recup.chiffre5.Text = chiffre1h
                            recup.chiffre6.Text = chiffre4b
                        End If
                        recup.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked with "/" and disabled, exactly as in the first attempt.
                If trd2 = 0 Then
                    recup.chiffre3.Text = "/"
                    recup.chiffre4.Text = "/"
                    recup.resultat2.Text = "/"
                    recup.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    recup.chiffre5.Text = "/"
                    recup.chiffre6.Text = "/"
                    recup.resultat3.Text = "/"
                    recup.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    recup.total.Text = "/"
                    recup.total.Enabled = False
                End If
                ' Prefix labels are added only to rows that were filled in this attempt.
                If chiffremultiple = 1 Then
                    recup.m1.Text = nombrechiffre & " x"
                    recup.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        recup.m3.Text = nombrechiffre & " x"
                        recup.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        recup.m5.Text = nombrechiffre & " x"
                        recup.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The third attempt runs only when neither side anchor worked. The piece is tried directly
        ' below a placed odd triangle.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle1_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & (Mid(triangle, 9, 12) & "b")
                                couleur_triangle()

                                ' The tolerance is centred on the slot 53 pixels below the
                                ' neighbour. Example: a neighbour at Top 200 and a piece at Top
                                ' 258 give 258 - 200 - 53 = 5, which is accepted, and the piece
                                ' snaps to Top 253 at the neighbour's Left.
                                If triangle1_6.Top - ctrl.Top - 53 <= 10 And triangle1_6.Top - ctrl.Top - 53 >= -10 And triangle1_6.Left - ctrl.Left <= 10 And triangle1_6.Left - ctrl.Left >= -10 Then
                                    ' The neighbour's b side must carry code 2 or 4. Its number
                                    ' chiffre2b is paired with chiffre1h on the first row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12) & "b")
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle1_6.Top = ctrl.Top + 53
                                        triangle1_6.Left = ctrl.Left
                                        triangle1_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle1_6.Top = triangle1_1.Top
                                        triangle1_6.Left = triangle1_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' The second neighbour for this attempt is exactly 30 pixels to the left. Its d side
            ' must carry code 3 or 4, and chiffre3d is paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & (Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()

                                    If triangle1_6.Left - 30 = ctrl2.Left And triangle1_6.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle1_6.Top = triangle1_1.Top
                                            triangle1_6.Left = triangle1_1.Left
                                            triangle1_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            'à gauche
            If trg3 = 1 Then

                ' This step looks for a placed odd triangle exactly 30 pixels to the right on the
                ' same row. Its g side must carry code 1 or 4, and chiffre4g goes to the third row
                ' paired with chiffre1d.
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & (Mid(triangle3, 9, 12) & "g")
                                    couleur_triangle()

                                    If triangle1_6.Left + 30 = ctrl3.Left And triangle1_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12) & "g")
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle1_6.Top = triangle1_1.Top
                                            triangle1_6.Left = triangle1_1.Left
                                            triangle1_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If


                            End If
                        Next ctrl3
                    Next g
                Next f

            End If

            ' The overlap check runs against even-numbered placed pieces for the anchor found
            ' below a neighbour.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then
                                If triangle1_6.Top = ctrl4.Top And triangle1_6.Left = ctrl4.Left And ctrl4.Name <> "triangle1_6" Then
                                    triangle1_6.Enabled = True
                                    triangle1_6.Top = triangle1_1.Top
                                    triangle1_6.Left = triangle1_1.Left
                                    triangle1_6.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next ctrl4
                Next i
            Next h

            ' For this attempt the form's rows pair chiffre2b with chiffre1h, chiffre3d with
            ' chiffre1g, and chiffre4g with chiffre1d.
            If trg3 = 1 Then

                Dim recup As New calculseul
                recup.Show()

                If operation = 1 Then
                    recup.chiffre1.Text = chiffre2b
                    recup.chiffre2.Text = chiffre1h
                    recup.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example with operation 2: chiffre2b 4 and chiffre1h 6 give chiffre1 = 6 and
                    ' chiffre2 = 4, shown as 6 - 4.
                    If chiffre2b > chiffre1h Then
                        recup.chiffre1.Text = chiffre2b
                        recup.chiffre2.Text = chiffre1h
                    Else
                        recup.chiffre1.Text = chiffre1h
                        recup.chiffre2.Text = chiffre2b
                    End If
                    recup.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd + 1)
                    If mul = 1 Then
                        recup.chiffre1.Text = chiffre2b
                        recup.chiffre2.Text = chiffre1h
                    Else
                        recup.chiffre1.Text = chiffre1h
                        recup.chiffre2.Text = chiffre2b
                    End If
                    recup.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        recup.chiffre1.Text = chiffre2b
                        recup.chiffre2.Text = chiffre1h
                    Else
                        recup.chiffre1.Text = chiffre1h
                        recup.chiffre2.Text = chiffre2b
                    End If
                    recup.signe1.Text = ":"
                End If

                ' The second row depends on trd3, meaning a left-hand neighbour was found.
                If trd3 = 1 Then
                    If operation = 1 Then
                        recup.chiffre3.Text = chiffre3d
                        recup.chiffre4.Text = chiffre1g
                        recup.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            recup.chiffre3.Text = chiffre3d
                            recup.chiffre4.Text = chiffre1g
                        Else
                            recup.chiffre3.Text = chiffre1g
                            recup.chiffre4.Text = chiffre3d
                        End If
                        recup.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd + 1)
                        If mul = 1 Then
                            recup.chiffre3.Text = chiffre3d
                            recup.chiffre4.Text = chiffre1g
                        Else
                            recup.chiffre3.Text = chiffre1g
                            recup.chiffre4.Text = chiffre3d
                        End If
                        recup.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            recup.chiffre3.Text = chiffre3d
                            recup.chiffre4.Text = chiffre1g
                        Else
                            recup.chiffre3.Text = chiffre1g
                            recup.chiffre4.Text = chiffre3d
                        End If
                        recup.signe2.Text = ":"
                    End If
                End If


                ' The third row depends on trh3, meaning a right-hand neighbour was found.
                If trh3 = 1 Then
                    If operation = 1 Then
                        recup.chiffre5.Text = chiffre4g
                        recup.chiffre6.Text = chiffre1d
                        recup.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            recup.chiffre5.Text = chiffre4g
                            recup.chiffre6.Text = chiffre1d
                        Else
                            recup.chiffre5.Text = chiffre1d
                            recup.chiffre6.Text = chiffre4g
                        End If
                        recup.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd + 1)
                        If mul = 1 Then
                            recup.chiffre5.Text = chiffre4g
                            recup.chiffre6.Text = chiffre1d
                        Else
                            recup.chiffre5.Text = chiffre1d
                            recup.chiffre6.Text = chiffre4g
                        End If
                        recup.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            recup.chiffre5.Text = chiffre4g
                            recup.chiffre6.Text = chiffre1d
                        Else
                            recup.chiffre5.Text = chiffre1d
                            recup.chiffre6.Text = chiffre4g
                        End If
                        recup.signe3.Text = ":"
                    End If
                End If
                ' Unused rows are blanked and disabled in the same way as in the other two
                ' attempts.
                If trd3 = 0 Then
                    recup.chiffre3.Text = "/"
                    recup.chiffre4.Text = "/"
                    recup.resultat2.Text = "/"
                    recup.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    recup.chiffre5.Text = "/"
                    recup.chiffre6.Text = "/"
                    recup.resultat3.Text = "/"
                    recup.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    recup.total.Text = "/"
                    recup.total.Enabled = False
                End If
                ' Prefix labels are added to each filled row only when chiffremultiple is 1.
                If chiffremultiple = 1 Then
                    recup.m1.Text = nombrechiffre & " x"
                    recup.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        recup.m3.Text = nombrechiffre & " x"
                        recup.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        recup.m5.Text = nombrechiffre & " x"
                        recup.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' When no attempt anchored the piece, it goes back to triangle1_1's position. It was not
        ' disabled during this call, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle1_6.Top = triangle1_1.Top
            triangle1_6.Left = triangle1_1.Left
        End If

        'compteur des triangles
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' compteurtriangle counts accepted placements across drops. The integer is assigned to
            ' compteur.Text through the implicit conversion that Option Strict Off allows.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
