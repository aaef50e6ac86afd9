' Handles the mouse release on the draggable piece triangle38_5 inside Panel1. It tries to snap
' the piece against a piece already placed, checks that the touching faces carry colour codes that
' fit, and on success opens a new calculseul window filled with arithmetic pairs built from the
' touching face numbers. Three placement attempts run in a fixed order: to the right of a placed
' piece, to its left, then in front of its back face. A later attempt runs only when no earlier
' one set its trg flag. Each check builds a control name, scans Panel1.Controls for it, and calls
' couleur_triangle or chiffrage through form-level fields. A mismatch sends the piece back to
' triangle38_2's position and leaves the handler.
Partial Public Class seul
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Everything this handler reads or writes, apart from the loop variables' use, is form-level
    ''' state: the tr flags, the chiffre values, couleur, operation and the counter. The order of
    ''' the blocks below therefore matters, because each block reads flags and values that earlier
    ''' blocks set during the same release.
    ''' </summary>
    Private Sub triangle38_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle38_5.MouseUpEvent
        ' Right button swaps the visible piece for triangle38_6. The rest of the handler does not
        ' run on triangle38_5, which is now hidden.
        If e.button = 2 Then
            triangle38_5.Visible = False
            triangle38_6.Visible = True
            triangle38_6.BringToFront()
            Exit Sub

        End If
        ' Only button code 1 clears the form-level _mouseDown flag. Any other code that is not 2
        ' falls through with the flag unchanged but still runs the whole placement logic.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The flags must start at 0 on every release because they are form-level. trgN = 1 means
        ' attempt N snapped the piece, and trdN and trhN mean a second or third matching neighbour
        ' was found. Together they decide which rows of the calculation window get filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed face numbers of this piece: 4 on the left, 8 on the right and 9 at
        ' the back. Each one becomes the partner operand of the number on whichever placed face it
        ' ends up touching.
        chiffre1g = 4
        chiffre1d = 8
        chiffre1b = 9
        '/**************triangle gauche*******************/
        For a = 1 To 61

            ' Only the even suffixes 2, 4 and 6 are searched here. With a from 1 to 61, that gives
            ' 183 names, from triangle1_2 to triangle61_6, and each name is compared against every
            ' control in Panel1.
            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b
                ' je désigne le tt petit triangle situé à gauche sous le tt grand ie : triangle(a)-(2,4,6)
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled control counts as already placed. The Top test also skips
                        ' pieces still sitting at the base. For example, if socle1.Top is 500 and
                        ' triangle1_1.Height is 50, only pieces with a Top under 450 are
                        ' candidates.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' si (triangle(a)-(2,4,6) est décaler, c'est à dire déplacer alors il est désactivé
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" 'je récupère la couleur de triangle de la droite : could
                            Call couleur_triangle()
                            ' This allows ±10 pixels on both axes around the spot 30 pixels to the
                            ' right of ctrl. Example: ctrl sits at Left 200 and Top 100, and the
                            ' piece is dropped at Left 236 and Top 95. Then 236 − 230 = 6 and 95 −
                            ' 100 = −5, both within range, so the piece snaps to Left 230 and Top
                            ' 100.
                            If (triangle38_5.Top - ctrl.Top <= 10 And triangle38_5.Top - ctrl.Top >= -10) And (triangle38_5.Left - (ctrl.Left + 30) <= 10 And triangle38_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' si le triangle est proche de la droite on joue sur la droite
                                If couleur = 3 Or couleur = 4 Then
                                    'et que la couleur correspond à la droite
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is fed through chiffre and answers in chiffred.
                                    ' The value is copied to chiffre2d at once, because later
                                    ' chiffrage calls in this handler reuse the same fields.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is aligned exactly on the computed spot. The
                                    ' neighbour tests that follow depend on this, because they use
                                    ' exact equality rather than the ±10 tolerance. Disabling the
                                    ' piece makes it count as placed in the Enabled = False tests.
                                    triangle38_5.Top = ctrl.Top
                                    triangle38_5.Left = ctrl.Left + 30

                                    triangle38_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece goes back to triangle38_2's
                                    ' position. Enabled is not touched here because this attempt
                                    ' has not disabled the piece yet.
                                    triangle38_5.Top = triangle38_2.Top
                                    triangle38_5.Left = triangle38_2.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' This runs only after a snap. Since the piece now sits on exact coordinates, a neighbour
        ' touches its right face only when that neighbour's Left is exactly 30 greater and its Top
        ' is equal.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' This reads the left-face colour of the candidate, because that
                                ' is the face a piece on this one's right would touch.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" 'je récupère la couleur du triangle de la gauche : coulg
                                Call couleur_triangle()
                                If triangle38_5.Left + 30 = ctrl2.Left And triangle38_5.Top = ctrl2.Top Then
                                    ' A match stores that neighbour's left number for row 2, where
                                    ' it is paired with this piece's right number, chiffre1d (8).
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch at this stage undoes the snap completely. The
                                        ' piece moves home and Enabled = True marks it as unplaced
                                        ' again, so the flags set so far never reach a calculation
                                        ' window.
                                        triangle38_5.Top = triangle38_2.Top
                                        triangle38_5.Left = triangle38_2.Left
                                        triangle38_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If
        '///////////////////////triangle arriere gauche
        If trg1 = 1 Then

            ' This is the back neighbour. It must sit exactly 53 pixels lower with the same Left.
            ' For example, a piece at Top 100 looks for a placed piece at Top 153.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" 'je récupère la couleur du triangle inférieur du grand triangle : coulh
                                Call couleur_triangle()
                                If triangle38_5.Top + 53 = ctrl3.Top And triangle38_5.Left = ctrl3.Left Then
                                    ' Only colour codes 1 or 4 fit the back face. The neighbour's
                                    ' back number goes to chiffre4h for row 3, paired with
                                    ' chiffre1b (9).
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle38_5.Top = triangle38_2.Top
                                        triangle38_5.Left = triangle38_2.Left
                                        triangle38_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' /////////////////////////bouton valider
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle38_5.Top = ctrl4.Top And triangle38_5.Left = ctrl4.Left And ctrl4.Name <> "triangle38_5" Then
                                ' Enabled is restored before the move. Both assignments store the
                                ' same value, so the piece ends up enabled either way.
                                triangle38_5.Enabled = True
                                triangle38_5.Top = triangle38_2.Top
                                triangle38_5.Left = triangle38_2.Left
                                triangle38_5.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If

                Next
            Next
        Next

        ' Reaching this point with trg1 = 1 means the snap, both neighbour checks and the overlap
        ' check all passed.
        If trg1 = 1 Then
            ' si le triangle est proche on peut valider
            Dim form3g As New calculseul
            form3g.Show()
            ' Timer2 is started and valide is set to "1" only when a window opens. This gives the
            ' rest of the form a signal that a calculation is pending.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other
            ' value writes nothing to row 1.
            If operation = 1 Then
                form3g.chiffre1.Text = chiffre2d
                form3g.chiffre2.Text = chiffre1g
                form3g.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the greater number first. Example: chiffre2d = 3 and chiffre1g
                ' = 4 gives "4 - 3". Equal values take the Else branch, and the display is the
                ' same either way.
                If chiffre2d > chiffre1g Then
                    form3g.chiffre1.Text = chiffre2d
                    form3g.chiffre2.Text = chiffre1g

                Else
                    form3g.chiffre1.Text = chiffre1g
                    form3g.chiffre2.Text = chiffre2d

                End If
                form3g.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2. The order of the two factors is therefore chosen at random, about half the
                ' time each way. Randomize reseeds from the system timer before every draw.
                Randomize()
                mul = CInt(Int((2 * Rnd()) + 1))

                If mul = 1 Then
                    form3g.chiffre1.Text = chiffre2d
                    form3g.chiffre2.Text = chiffre1g

                Else
                    form3g.chiffre1.Text = chiffre1g
                    form3g.chiffre2.Text = chiffre2d

                End If
                form3g.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same rule as subtraction, putting the greater number first.
                ' Example: 2 and 8 shows "8 : 2".
                If chiffre2d > chiffre1g Then
                    form3g.chiffre1.Text = chiffre2d
                    form3g.chiffre2.Text = chiffre1g

                Else
                    form3g.chiffre1.Text = chiffre1g
                    form3g.chiffre2.Text = chiffre2d

                End If
                form3g.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a matching right-hand neighbour was found. It pairs that
            ' neighbour's left number with this piece's right number, 8.
            If trd1 = 1 Then

                If operation = 1 Then
                    form3g.chiffre3.Text = chiffre3g
                    form3g.chiffre4.Text = chiffre1d
                    form3g.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        form3g.chiffre3.Text = chiffre3g
                        form3g.chiffre4.Text = chiffre1d

                    Else
                        form3g.chiffre3.Text = chiffre1d
                        form3g.chiffre4.Text = chiffre3g

                    End If
                    form3g.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))

                    If mul = 1 Then
                        form3g.chiffre3.Text = chiffre3g
                        form3g.chiffre4.Text = chiffre1d

                    Else
                        form3g.chiffre3.Text = chiffre1d
                        form3g.chiffre4.Text = chiffre3g

                    End If

                    form3g.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        form3g.chiffre3.Text = chiffre3g
                        form3g.chiffre4.Text = chiffre1d

                    Else
                        form3g.chiffre3.Text = chiffre1d
                        form3g.chiffre4.Text = chiffre3g

                    End If
                    form3g.signe2.Text = ":"
                End If

            End If

            ' Row 3 is filled only when a back neighbour matched. It pairs that neighbour's back
            ' number with this piece's back number, 9.
            If trh1 = 1 Then


                If operation = 1 Then
                    form3g.chiffre5.Text = chiffre4h
                    form3g.chiffre6.Text = chiffre1b
                    form3g.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        form3g.chiffre5.Text = chiffre4h
                        form3g.chiffre6.Text = chiffre1b

                    Else
                        form3g.chiffre5.Text = chiffre1b
                        form3g.chiffre6.Text = chiffre4h

                    End If
                    form3g.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))

                    If mul = 1 Then
                        form3g.chiffre5.Text = chiffre4h
                        form3g.chiffre6.Text = chiffre1b

                    Else
                        form3g.chiffre5.Text = chiffre1b
                        form3g.chiffre6.Text = chiffre4h

                    End If
                    form3g.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        form3g.chiffre5.Text = chiffre4h
                        form3g.chiffre6.Text = chiffre1b

                    Else
                        form3g.chiffre5.Text = chiffre1b
                        form3g.chiffre6.Text = chiffre4h

                    End If
                    form3g.signe3.Text = ":"
                End If

            End If
            ' Any row without a neighbour shows "/" in both operands. Its result box is also
            ' disabled, so only pairs that were actually formed can be answered.
            If trd1 = 0 Then
                form3g.chiffre3.Text = "/"
                form3g.chiffre4.Text = "/"
                form3g.resultat2.Text = "/"
                form3g.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                form3g.chiffre5.Text = "/"
                form3g.chiffre6.Text = "/"
                form3g.resultat3.Text = "/"
                form3g.resultat3.Enabled = False
            End If
            ' When only row 1 exists, the total box is disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                form3g.total.Text = "/"
                form3g.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the text nombrechiffre & " x" is written to m1 and m2,
            ' and to m3 to m6 only for the rows that were filled. For example, a nombrechiffre of
            ' 3 gives the text "3 x".
            If chiffremultiple = 1 Then
                form3g.m1.Text = nombrechiffre & " x"
                form3g.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    form3g.m3.Text = nombrechiffre & " x"
                    form3g.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    form3g.m5.Text = nombrechiffre & " x"
                    form3g.m6.Text = nombrechiffre & " x"
                End If

            End If


        End If
        '///////////////////TRIANGLE A DROITE//////////////////////////'
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    ' je désigne le tt petit triangle situé à gauche sous le tt grand ie : triangle(a)-(2,4,6)
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' si (triangle(a)-(2,4,6) est décaler, c'est à dire déplacer alors il est désactivé
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" 'je récupère la couleur de triangle de la gauche : coulg
                                Call couleur_triangle()
                                ' Example: ctrl sits at Left 200, so the target is 170. A drop at
                                ' Left 165 and Top 104 gives −5 and 4, both within ±10, so the
                                ' piece snaps to Left 170 and ctrl's Top.
                                If (triangle38_5.Top - ctrl.Top <= 10 And triangle38_5.Top - ctrl.Top >= -10) And (triangle38_5.Left - (ctrl.Left - 30) <= 10 And triangle38_5.Left - (ctrl.Left - 30) >= -10) Then
                                    ' si le triangle est proche de la gauche on joue sur la gauche
                                    If couleur = 2 Or couleur = 4 Then
                                        'et que la couleur correspond à la gauche
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle38_5.Top = ctrl.Top
                                        triangle38_5.Left = ctrl.Left - 30

                                        triangle38_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this attempt, and nothing in
                                        ' this handler sets it back to 0.
                                        gauche = 1
                                    Else
                                        triangle38_5.Top = triangle38_2.Top
                                        triangle38_5.Left = triangle38_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' The neighbour on this piece's left must sit exactly 30 pixels further left and
            ' accept colour 3 or 4. Its right number becomes chiffre3d for row 2, paired with
            ' chiffre1g (4).
            If trg2 = 1 Then


                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'je récupère la couleur du triangle de la droite : could
                                    Call couleur_triangle()
                                    If triangle38_5.Left - 30 = ctrl2.Left And triangle38_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle38_5.Top = triangle38_2.Top
                                            triangle38_5.Left = triangle38_2.Left
                                            triangle38_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If
            'condition triangle arriere  droite//


            If trg2 = 1 Then
                ' The back neighbour test is the same as in the first attempt: Top + 53 and equal
                ' Left, colour 1 or 4. It writes chiffre4h and trh2.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" 'je récupère la couleur du triangle inférieur du grand triangle : coulh
                                    Call couleur_triangle()

                                    If triangle38_5.Top + 53 = ctrl3.Top And triangle38_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle38_5.Top = triangle38_2.Top
                                            triangle38_5.Left = triangle38_2.Left
                                            triangle38_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next
                    Next

                Next
            End If

            ' /////////////////////////bouton valider
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle38_5.Top = ctrl4.Top And triangle38_5.Left = ctrl4.Left And ctrl4.Name <> "triangle38_5" Then
                                    triangle38_5.Enabled = True
                                    triangle38_5.Top = triangle38_2.Top
                                    triangle38_5.Left = triangle38_2.Left
                                    triangle38_5.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If

                    Next
                Next
            Next

            ' In this window, row 1 pairs chiffre2g with 8, row 2 pairs chiffre3d with 4, and row
            ' 3 pairs chiffre4h with 9. The ordering and sign rules are the same as in the first
            ' window.
            If trg2 = 1 Then
                ' si le triangle est proche on peut valider
                Dim form3g As New calculseul
                form3g.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    form3g.chiffre1.Text = chiffre2g
                    form3g.chiffre2.Text = chiffre1d
                    form3g.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Subtraction again puts the greater number first. Example: chiffre2g = 10
                    ' against chiffre1d = 8 gives "10 - 8".
                    If chiffre2g > chiffre1d Then
                        form3g.chiffre1.Text = chiffre2g
                        form3g.chiffre2.Text = chiffre1d

                    Else
                        form3g.chiffre1.Text = chiffre1d
                        form3g.chiffre2.Text = chiffre2g

                    End If
                    form3g.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' This is the same random ordering of the two factors as above, drawn
                    ' separately for each row.
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))

                    If mul = 1 Then
                        form3g.chiffre1.Text = chiffre2g
                        form3g.chiffre2.Text = chiffre1d

                    Else
                        form3g.chiffre1.Text = chiffre1d
                        form3g.chiffre2.Text = chiffre2g

                    End If
                    form3g.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        form3g.chiffre1.Text = chiffre2g
                        form3g.chiffre2.Text = chiffre1d

                    Else
                        form3g.chiffre1.Text = chiffre1d
                        form3g.chiffre2.Text = chiffre2g

                    End If
                    form3g.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        form3g.chiffre3.Text = chiffre3d
                        form3g.chiffre4.Text = chiffre1g
                        form3g.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            form3g.chiffre3.Text = chiffre3d
                            form3g.chiffre4.Text = chiffre1g

                        Else
                            form3g.chiffre3.Text = chiffre1g
                            form3g.chiffre4.Text = chiffre3d

                        End If
                        form3g.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            form3g.chiffre3.Text = chiffre3d
                            form3g.chiffre4.Text = chiffre1g

                        Else
                            form3g.chiffre3.Text = chiffre1g
                            form3g.chiffre4.Text = chiffre3d

                        End If
                        form3g.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            form3g.chiffre3.Text = chiffre3d
                            form3g.chiffre4.Text = chiffre1g

                        Else
                            form3g.chiffre3.Text = chiffre1g
                            form3g.chiffre4.Text = chiffre3d

                        End If
                        form3g.signe2.Text = ":"
                    End If

                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        form3g.chiffre5.Text = chiffre4h
                        form3g.chiffre6.Text = chiffre1b
                        form3g.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            form3g.chiffre5.Text = chiffre4h
                            form3g.chiffre6.Text = chiffre1b

                        Else
                            form3g.chiffre5.Text = chiffre1b
                            form3g.chiffre6.Text = chiffre4h

                        End If
                        form3g.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            form3g.chiffre5.Text = chiffre4h
                            form3g.chiffre6.Text = chiffre1b

                        Else
                            form3g.chiffre5.Text = chiffre1b
                            form3g.chiffre6.Text = chiffre4h

                        End If
                        form3g.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            form3g.chiffre5.Text = chiffre4h
                            form3g.chiffre6.Text = chiffre1b

                        Else
                            form3g.chiffre5.Text = chiffre1b
                            form3g.chiffre6.Text = chiffre4h

                        End If
                        form3g.signe3.Text = ":"
                    End If

                End If
                ' As in the first window, each missing row shows "/" and has its result box
                ' disabled. The total is disabled when both extra rows are missing.
                If trd2 = 0 Then
                    form3g.chiffre3.Text = "/"
                    form3g.chiffre4.Text = "/"
                    form3g.resultat2.Text = "/"
                    form3g.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    form3g.chiffre5.Text = "/"
                    form3g.chiffre6.Text = "/"
                    form3g.resultat3.Text = "/"
                    form3g.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    form3g.total.Text = "/"
                    form3g.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    form3g.m1.Text = nombrechiffre & " x"
                    form3g.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        form3g.m3.Text = nombrechiffre & " x"
                        form3g.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        form3g.m5.Text = nombrechiffre & " x"
                        form3g.m6.Text = nombrechiffre & " x"


                    End If

                End If

            End If
        End If
        '//////////////////////////////////////triangle arriere///////////////////////////
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    ' je désigne le tt petit triangle situé à gauche sous le tt grand ie : triangle(a)-(2,4,6)
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' si (triangle(a)-(2,4,6) est décaler, c'est à dire déplacer alors il est désactivé
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h" 'je récupère la couleur du triangle inférieur du grand triangle : coulh
                                Call couleur_triangle()
                                ' Example: ctrl sits at Top 200. A drop at Top 150 gives 150 − 200
                                ' + 53 = 3, which is within ±10, so the piece snaps to Top 147 and
                                ' to ctrl's Left.
                                If (triangle38_5.Top - ctrl.Top + 53 <= 10 And triangle38_5.Top - ctrl.Top + 53 >= -10) And (triangle38_5.Left - (ctrl.Left) <= 10 And triangle38_5.Left - (ctrl.Left) >= -10) Then
                                    ' si le triangle est proche de l'arrière on joue sur l'arrière
                                    If couleur = 1 Or couleur = 4 Then
                                        'et que la couleur correspond à l'arrière
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        ' The placed piece's back number is paired with this
                                        ' piece's back number, 9, in row 1.
                                        chiffre2h = chiffreh
                                        triangle38_5.Top = ctrl.Top - 53
                                        triangle38_5.Left = ctrl.Left

                                        triangle38_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle38_5.Top = triangle38_2.Top
                                        triangle38_5.Left = triangle38_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' This looks for a neighbour exactly 30 pixels to the left on the same Top, with
            ' colour 3 or 4. Its right number becomes chiffre3d and trd3 is set.
            If trg3 = 1 Then


                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'je récupère la couleur du triangle de la droite : could
                                    Call couleur_triangle()
                                    If triangle38_5.Left - 30 = ctrl2.Left And triangle38_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle38_5.Top = triangle38_2.Top
                                            triangle38_5.Left = triangle38_2.Left
                                            triangle38_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If
            '///////////////////////triangle arriere gauche
            If trg3 = 1 Then


                ' This looks for a neighbour exactly 30 pixels to the right on the same Top, with
                ' colour 2 or 4. A match writes chiffre3g and also sets trd3.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" 'je récupère la couleur du triangle de la gauche : coulg
                                    Call couleur_triangle()
                                    If triangle38_5.Left + 30 = ctrl3.Left And triangle38_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle38_5.Top = triangle38_2.Top
                                            triangle38_5.Left = triangle38_2.Left
                                            triangle38_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' The same overlap check runs before the third window opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle38_5.Top = ctrl4.Top And triangle38_5.Left = ctrl4.Left And ctrl4.Name <> "triangle38_5" Then
                                    triangle38_5.Enabled = True
                                    triangle38_5.Top = triangle38_2.Top
                                    triangle38_5.Left = triangle38_2.Left
                                    triangle38_5.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If

                    Next
                Next
            Next
            ' In this window, row 1 pairs chiffre2h with 9, and row 2 pairs chiffre3d with 4. Row
            ' 3 pairs chiffre4h with 9 only when trh3 is 1.
            If trg3 = 1 Then
                ' si le triangle est proche on peut valider
                Dim form3g As New calculseul
                form3g.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    form3g.chiffre1.Text = chiffre2h
                    form3g.chiffre2.Text = chiffre1b
                    form3g.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        form3g.chiffre1.Text = chiffre2h
                        form3g.chiffre2.Text = chiffre1b

                    Else
                        form3g.chiffre1.Text = chiffre1b
                        form3g.chiffre2.Text = chiffre2h

                    End If
                    form3g.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' This is the same random ordering of factors as in the other windows.
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))

                    If mul = 1 Then
                        form3g.chiffre1.Text = chiffre2h
                        form3g.chiffre2.Text = chiffre1b

                    Else
                        form3g.chiffre1.Text = chiffre1b
                        form3g.chiffre2.Text = chiffre2h

                    End If
                    form3g.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        form3g.chiffre1.Text = chiffre2h
                        form3g.chiffre2.Text = chiffre1b

                    Else
                        form3g.chiffre1.Text = chiffre1b
                        form3g.chiffre2.Text = chiffre2h

                    End If
                    form3g.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        form3g.chiffre3.Text = chiffre3d
                        form3g.chiffre4.Text = chiffre1g
                        form3g.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            form3g.chiffre3.Text = chiffre3d
                            form3g.chiffre4.Text = chiffre1g

                        Else
                            form3g.chiffre3.Text = chiffre1g
                            form3g.chiffre4.Text = chiffre3d

                        End If
                        form3g.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            form3g.chiffre3.Text = chiffre3d
                            form3g.chiffre4.Text = chiffre1g

                        Else
                            form3g.chiffre3.Text = chiffre1g
                            form3g.chiffre4.Text = chiffre3d

                        End If
                        form3g.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            form3g.chiffre3.Text = chiffre3d
                            form3g.chiffre4.Text = chiffre1g

                        Else
                            form3g.chiffre3.Text = chiffre1g
                            form3g.chiffre4.Text = chiffre3d

                        End If
                        form3g.signe2.Text = ":"
                    End If

                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        form3g.chiffre5.Text = chiffre4h
                        form3g.chiffre6.Text = chiffre1b
                        form3g.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            form3g.chiffre5.Text = chiffre4h
                            form3g.chiffre6.Text = chiffre1b

                        Else
                            form3g.chiffre5.Text = chiffre1b
                            form3g.chiffre6.Text = chiffre4h

                        End If
                        form3g.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            form3g.chiffre5.Text = chiffre4h
                            form3g.chiffre6.Text = chiffre1b

                        Else
                            form3g.chiffre5.Text = chiffre1b
                            form3g.chiffre6.Text = chiffre4h

                        End If
                        form3g.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            form3g.chiffre5.Text = chiffre4h
                            form3g.chiffre6.Text = chiffre1b

                        Else
                            form3g.chiffre5.Text = chiffre1b
                            form3g.chiffre6.Text = chiffre4h

                        End If
                        form3g.signe3.Text = ":"
                    End If

                End If
                ' As in the other windows, each missing row shows "/", its result box is disabled,
                ' and the total box is disabled when neither extra row exists.
                If trd3 = 0 Then
                    form3g.chiffre3.Text = "/"
                    form3g.chiffre4.Text = "/"
                    form3g.resultat2.Text = "/"
                    form3g.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    form3g.chiffre5.Text = "/"
                    form3g.chiffre6.Text = "/"
                    form3g.resultat3.Text = "/"
                    form3g.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    form3g.total.Text = "/"
                    form3g.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    form3g.m1.Text = nombrechiffre & " x"
                    form3g.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        form3g.m3.Text = nombrechiffre & " x"
                        form3g.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        form3g.m5.Text = nombrechiffre & " x"
                        form3g.m6.Text = nombrechiffre & " x"
                    End If

                End If


            End If
        End If

        ' The counter increases only for a placement that survived every check, because every
        ' failure path exits earlier. The new count is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
        ' No attempt snapped, so the piece returns to triangle38_2's position. It is still
        ' enabled, because only a successful snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle38_5.Top = triangle38_2.Top
            triangle38_5.Left = triangle38_2.Left

        End If

    End Sub

End Class
