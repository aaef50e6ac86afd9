' Handles the mouse release over the draggable piece triangle50_3 on Panel1 and decides whether it
' can be attached to a triangle already placed there. It tries three attachment modes in a fixed
' order, and each runs only if the earlier ones found no anchor: beside an anchor on one side,
' beside one on the other side, and stacked 53 pixels above one. Each candidate is found by
' building names of the form triangleN_M and matching them against Panel1's controls. Colour codes
' and numbers come from couleur_triangle and chiffrage through the shared fields couleur1/couleur
' and chiffre/chiffreg/chiffred/chiffreh. A successful attachment opens one calculseul form with
' up to three operations built from the matched numbers and raises the score. A rejected colour,
' an overlap or no anchor at all puts triangle50_3 back where triangle50_2 currently is.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Runs on each mouse release over triangle50_3. Besides its locals it reads and writes
    ''' form-level fields (the tr flags, the chiffre and couleur values, operation,
    ''' compteurtriangle, gauche), so the result of a drop depends on their state at the moment of
    ''' release.
    ''' </summary>
    Private Sub triangle50_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle50_3.MouseUpEvent
        ' At most one of these forms is created per release: calculseul1 needs trg1 = 1,
        ' calculseul2 is tried only when trg1 = 0, and calculseul3 only when trg1 and trg2 are
        ' both 0.
        Dim calculseul1, calculseul2, calculseul3 As calculseul
        ' The right button (2) swaps to triangle50_4 and brings it to the front, and the left
        ' button (1) ends the drag. The rest of the handler does not run for the right button; for
        ' the left one it tests triangle50_3's current position.
        If e.button = 2 Then
            triangle50_3.Visible = False
            triangle50_4.Visible = True
            triangle50_4.BringToFront()
            Exit Sub
        End If
        ' Any button other than 1 or 2 still runs the attachment test below but leaves _mouseDown
        ' unchanged.
        If e.button = 1 Then
            _mouseDown = False ' flag la souris est relevée
        End If
        ' The nine flags are form fields, so they are cleared on every call. trg1/trg2/trg3 record
        ' which attachment mode snapped, and trd/trh record whether a side or lower neighbour was
        ' also matched for that mode. Values left over from a previous drop would otherwise open
        ' the wrong form or fill extra rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are fixed numbers used as triangle50_3's own operands. chiffre1g is paired with an
        ' anchor's d value, chiffre1d with a g value and chiffre1b with an h value when the
        ' calculseul rows are filled below.
        chiffre1g = 5
        chiffre1d = 2
        chiffre1b = 6
        '---------------------------ajout d'un triangle côté gauche------------------------------------
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' triangle is a form field, used both as the built name and as the source of the
                ' colour and number keys below.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Enabled = False is what marks a triangle as placed; triangle50_3 itself
                        ' is disabled once it snaps. The anchor must also sit higher than
                        ' socle1.Top minus one triangle1_1 height: with socle1.Top = 500 and a
                        ' height of 53, ctrl.Top must be less than 447.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the eight letters of "triangle" and keeps
                            ' the rest, so triangle12_4 gives the key coul12_4d. couleur_triangle
                            ' is then called, and couleur is read afterwards as the code for that
                            ' key.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is a 10-pixel window each way around the spot 30 pixels right
                            ' of the anchor. With the anchor at Left 100, Top 200 and a drop at
                            ' Left 137, Top 195, the test gives 137 - 130 = 7 and 195 - 200 = -5,
                            ' both inside, so the piece moves to exactly Left 130, Top 200.
                            If triangle50_3.Top - ctrl.Top <= 10 And triangle50_3.Top - ctrl.Top >= -10 And triangle50_3.Left - (ctrl.Left + 30) <= 10 And triangle50_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 1 and 4 accept an attachment on this side.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with chiffre set to the same key, and
                                    ' its result is read from chiffred and kept in chiffre2d as
                                    ' row 1's first operand.
                                    chiffrage()
                                    chiffre2d = chiffred ' pour calculseul d
                                    triangle50_3.Top = ctrl.Top
                                    triangle50_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. This also makes it
                                    ' match the Enabled = False tests in the overlap scan below,
                                    ' which is why that scan excludes it by name.
                                    triangle50_3.Enabled = False
                                    ' The scan goes on after a match, so if a later name in the
                                    ' loop order also falls inside the window around the new
                                    ' position, it overwrites the snap and chiffre2d.
                                    trg1 = 1 'drapeau
                                Else
                                    ' On a rejected colour the handler exits at once: no later
                                    ' mode is tried, no form opens and the score is unchanged.
                                    triangle50_3.Top = triangle50_2.Top
                                    triangle50_3.Left = triangle50_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        '---------------------------ajout des triangles côté droit------------------------------------3 possibles
        If trg1 = 1 Then

            ' In mode 1 the side neighbour is a placed triangle exactly 30 pixels to the right at
            ' the same Top, read through its g key. The test is exact equality against the snapped
            ' coordinates, so a piece off by one pixel is ignored.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle50_3.Left + 30 = ctrl2.Left And triangle50_3.Top = ctrl2.Top Then
                                    ' Codes 1 to 4 are accepted. Any other code undoes the drop
                                    ' and re-enables triangle50_3, so it no longer counts as
                                    ' placed.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's number goes to chiffre3g, row 2's first
                                        ' operand against chiffre1d.
                                        chiffre3g = chiffreg ' pour calculseul d
                                        trd1 = 1 'drapeau
                                    Else
                                        triangle50_3.Top = triangle50_2.Top
                                        triangle50_3.Left = triangle50_2.Left
                                        triangle50_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' In mode 1 the lower neighbour must be exactly 53 pixels below at the same Left, read
        ' through its h key; only codes 3 and 4 are accepted.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' With triangle50_3 snapped at Top 200, Left 130, only a placed
                                ' piece at Top 253, Left 130 is checked.
                                If triangle50_3.Top + 53 = ctrl3.Top And triangle50_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h feeds row 3 against chiffre1b.
                                        chiffre4h = chiffreh ' pour calculseul d
                                        trh1 = 1 'drapeau
                                    Else
                                        triangle50_3.Top = triangle50_2.Top
                                        triangle50_3.Left = triangle50_2.Left
                                        triangle50_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The overlap test runs whether or not mode 1 snapped. A placed triangle with an odd
        ' suffix (_1, _3, _5) at exactly triangle50_3's position cancels the drop. triangle50_3
        ' itself falls in this range (N = 50, suffix 3) and is disabled after a snap, hence the
        ' name exclusion.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle50_3.Top = ctrl4.Top And triangle50_3.Left = ctrl4.Left And ctrl4.Name <> "triangle50_3" Then
                                ' The piece is re-enabled before it is moved back, so it is no
                                ' longer treated as placed.
                                triangle50_3.Enabled = True
                                triangle50_3.Top = triangle50_2.Top
                                triangle50_3.Left = triangle50_2.Left
                                triangle50_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Mode 1 succeeded, so one calculseul form is shown and filled. Row 1 (chiffre1, chiffre2,
        ' signe1) always gets the anchor pairing; rows 2 and 3 are filled only when their
        ' neighbour was matched.
        If trg1 = 1 Then
            calculseul1 = New calculseul
            ' Show does not block, so the form appears and its fields are filled right after; the
            ' handler does not wait for the answers.
            calculseul1.Show()
            ' ************************************   sans vue d ensemble d'un triangle a gauche ******************************************
            If operation = 1 Then '***************************************addition******************************
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"

            ElseIf operation = 2 Then '************************************soustraction*************************
                ' For subtraction the greater value goes first: chiffre2d = 3 and chiffre1g = 5
                ' give 5 - 3. Equal values take the Else branch, which shows the same pair.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then '************************************multiplication****************
                ' Randomize reseeds from the timer, then Int(2 * Rnd() + 1) gives 1 or 2 with
                ' equal chance since Rnd is in [0, 1). For Rnd = 0.7, 2 * 0.7 + 1 = 2.4 and Int
                ' gives 2, which puts chiffre1g first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then '*********************************division**********************
                ' Division uses the same greater-first rule as subtraction, so 6 and 2 give 6 : 2.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' ************************************   avec vue d'ensemble d'un triangle a droite ******************************************
            If trd1 = 1 Then
                ' Row 2 follows the same operation rules, pairing the side neighbour's chiffre3g
                ' with chiffre1d.
                If operation = 1 Then '***************************************addition******************************
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then '************************************soustraction*************************
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then '************************************multiplication****************

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"

                ElseIf operation = 4 Then '*********************************division**********************
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If
            End If
            ' ************************************   avec vue d'ensemble d'un triangle en haut ******************************************
            If trh1 = 1 Then
                ' Row 3 pairs the lower neighbour's chiffre4h with chiffre1b under the same rules.
                If operation = 1 Then '***************************************addition******************************
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then '************************************soustraction*************************
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then '************************************multiplication****************
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then '*********************************division**********************
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If

            ' A row with no matched neighbour shows "/" in its operands and result, and its result
            ' box is disabled, leaving only the filled rows to answer.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' With neither extra row, the total box is also set to "/" and disabled, so row 1 is
            ' the only operation.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' ************************************************   ajout des x   *********************************************
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '-------------------------------------------------------------------------------------cote droite si premier W"----------------------------------------------------------------------------------

        If trg1 = 0 Then
            ' Mode 2 is tried only when mode 1 found no anchor. Here triangle50_3 is dropped
            ' against the left side of a placed triangle, matched through the anchor's g key, with
            ' the same name range, placement and height rules as mode 1.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is centred 30 pixels left of the anchor. With the
                                ' anchor at Left 100, Top 200 and a drop at Left 65, Top 208, the
                                ' test gives 65 - 70 = -5 and 208 - 200 = 8, so the piece moves to
                                ' Left 70, Top 200.
                                If triangle50_3.Top - ctrl.Top <= 10 And triangle50_3.Top - ctrl.Top >= -10 And triangle50_3.Left - (ctrl.Left - 30) <= 10 And triangle50_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Codes 1 to 4 are accepted on this side; any other code sends
                                    ' the piece back and ends the handler.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's g number becomes row 1's first operand,
                                        ' paired with chiffre1d.
                                        chiffre2g = chiffreg ' pour calculseul d
                                        triangle50_3.Top = ctrl.Top
                                        triangle50_3.Left = ctrl.Left - 30
                                        triangle50_3.Enabled = False
                                        trg2 = 1 'drapeau
                                        ' gauche is set to 1 only on this path and is not reset
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle50_3.Top = triangle50_2.Top
                                        triangle50_3.Left = triangle50_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In mode 2 the side neighbour is a placed triangle exactly 30 pixels further left at
            ' the same Top, read through its d key, codes 1 and 4 only. Its number goes to
            ' chiffre3d for row 2 against chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' With the piece snapped at Left 70, only a placed piece at
                                    ' Left 40 and the same Top is checked.
                                    If triangle50_3.Left - 30 = ctrl2.Left And triangle50_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred ' pour calculseul d
                                            trd2 = 1 'drapeau
                                        Else
                                            triangle50_3.Top = triangle50_2.Top
                                            triangle50_3.Left = triangle50_2.Left
                                            triangle50_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' In mode 2 the lower neighbour uses the same 53-pixel test and code rule (3 or 4) as
            ' mode 1, reusing chiffre4h for row 3.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle50_3.Top + 53 = ctrl3.Top And triangle50_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh ' pour calculseul  d
                                            trh2 = 1 'drapeau
                                        Else
                                            triangle50_3.Top = triangle50_2.Top
                                            triangle50_3.Left = triangle50_2.Left
                                            triangle50_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap test is repeated after mode 2's snap, so a piece moved onto an occupied
            ' odd-suffixed slot is still rejected.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle50_3.Top = ctrl4.Top And triangle50_3.Left = ctrl4.Left And ctrl4.Name <> "triangle50_3" Then
                                    triangle50_3.Enabled = True
                                    triangle50_3.Top = triangle50_2.Top
                                    triangle50_3.Left = triangle50_2.Left
                                    triangle50_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The mode 2 form follows the same layout rules as calculseul1, with row 1 built from
            ' chiffre2g and chiffre1d and row 2 from chiffre3d and chiffre1g.
            If trg2 = 1 Then
                calculseul2 = New calculseul
                calculseul2.Show()
                ' Same operation rules as calculseul1: + keeps the order, - and : put the greater
                ' value first, and x picks the order at random.
                If operation = 1 Then '***************************************addition******************************
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then '************************************soustraction*************************
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then '************************************multiplication****************
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then '*********************************division**********************
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If
                ' ************************************   avec vue d'ensemble d'un triangle a droite ******************************************
                If trd2 = 1 Then
                    If operation = 1 Then '***************************************addition******************************
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then '************************************soustraction*************************
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then '************************************multiplication****************
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then '*********************************division**********************
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If
                ' ************************************   avec vue d'ensemble d'un triangle en haut ******************************************
                If trh2 = 1 Then
                    If operation = 1 Then '***************************************addition******************************
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then '************************************soustraction*************************
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then '************************************multiplication****************
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then '*********************************division**********************
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows are blanked with "/" and disabled exactly as for calculseul1.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                ' ************************************************   ajout des x   *********************************************

                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        '-------------------------------------------------------------------------------------cote haut----------------------------------------------------------------------------------
        If trg1 = 0 And trg2 = 0 Then
            ' Mode 3 is tried only when modes 1 and 2 both failed. Here triangle50_3 is dropped on
            ' top of a placed triangle, matched through the anchor's h key with codes 3 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            ' As in the other modes, only anchors placed high enough above socle1
                            ' qualify.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The window is centred 53 pixels above the anchor at the same
                                ' Left. With the anchor at Top 300, Left 120 and a drop at Top
                                ' 250, Left 125, the test gives 250 - 300 + 53 = 3 and 125 - 120 =
                                ' 5, so the piece snaps to Top 247, Left 120.
                                If triangle50_3.Top - ctrl.Top + 53 <= 10 And triangle50_3.Top - ctrl.Top + 53 >= -10 And triangle50_3.Left - ctrl.Left <= 10 And triangle50_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h is row 1's first operand against chiffre1b.
                                        chiffre2h = chiffreh ' pour calculseul d
                                        triangle50_3.Top = ctrl.Top - 53
                                        triangle50_3.Left = ctrl.Left
                                        triangle50_3.Enabled = False
                                        trg3 = 1 'drapeau
                                    Else
                                        ' A rejected colour sends the piece back to triangle50_2's
                                        ' position and ends the handler.
                                        triangle50_3.Top = triangle50_2.Top
                                        triangle50_3.Left = triangle50_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '____________________________________________________premier triangle haut gauche/droite__________________________________________________________________-------------------------------

            If trg3 = 1 Then
                ' In mode 3 the left neighbour is a placed triangle exactly 30 pixels left at the
                ' same Top, read through its d key with codes 1 or 4. Its number goes to chiffre3d
                ' and sets trd3.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' With the piece snapped at Left 120, this checks for a placed
                                    ' piece at Left 90 and the same Top.
                                    If triangle50_3.Left - 30 = ctrl2.Left And triangle50_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred ' pour calculseul  d
                                            trd3 = 1 'drapeau
                                        Else
                                            triangle50_3.Top = triangle50_2.Top
                                            triangle50_3.Left = triangle50_2.Left
                                            triangle50_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' In mode 3 the right neighbour is a placed triangle exactly 30 pixels right at the
            ' same Top, read through its g key with codes 1 to 4; a match also sets trd3.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle50_3.Left + 30 = ctrl3.Left And triangle50_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg ' pour calculseul  d
                                            trd3 = 1 'drapeau

                                        Else
                                            triangle50_3.Top = triangle50_2.Top
                                            triangle50_3.Left = triangle50_2.Left
                                            triangle50_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap test is repeated after mode 3's snap, with the same self-exclusion by
            ' name.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle50_3.Top = ctrl4.Top And triangle50_3.Left = ctrl4.Left And ctrl4.Name <> "triangle50_3" Then
                                    triangle50_3.Enabled = True
                                    triangle50_3.Top = triangle50_2.Top
                                    triangle50_3.Left = triangle50_2.Left
                                    triangle50_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The mode 3 form pairs chiffre2h with chiffre1b in row 1 and chiffre3d with chiffre1g
            ' in row 2.
            If trg3 = 1 Then
                calculseul3 = New calculseul
                calculseul3.Show()
                ' ************************************   sans vue d ensemble d'un triangle a gauche ******************************************
                If operation = 1 Then '***************************************addition******************************
                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then '************************************soustraction*************************
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then '************************************multiplication****************
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then '*********************************division**********************
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = ":"
                End If


                ' ************************************   avec vue d'ensemble d'un triangle a droite ******************************************
                If trd3 = 1 Then
                    If operation = 1 Then '***************************************addition******************************
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then '************************************soustraction*************************
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then '************************************multiplication****************

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"

                    ElseIf operation = 4 Then '*********************************division**********************
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If

                ' ************************************   avec vue d'ensemble d'un triangle en haut ******************************************
                If trh3 = 1 Then
                    If operation = 1 Then '***************************************addition******************************
                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then '************************************soustraction*************************
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then '************************************multiplication****************
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then '*********************************division**********************
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If
                ' Rows without a matched neighbour are blanked and disabled as in the other two
                ' forms.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                ' ************************************************   ajout des x   *********************************************

                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' A snap in any mode that survived the colour and overlap checks adds one to the score,
        ' whatever neighbours were found.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' compteurtriangle is a form field, so the count carries over between drops; compteur
            ' shows it as text.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle ' le score
        End If

        ' No mode found an anchor inside its window, so the piece returns to triangle50_2's
        ' current position without a form or a score change.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle50_3.Top = triangle50_2.Top
            triangle50_3.Left = triangle50_2.Left
        End If
    End Sub

End Class
