' Handles the mouse release on the piece triangle40_3 by trying up to three placements in turn: to
' the right of an already placed piece, to its left, then above it. Each try scans the controls
' named triangleN_M in Panel1 and snaps triangle40_3 onto a disabled piece that is within 10
' pixels of the target spot. It checks colour codes through couleur_triangle and reads neighbour
' values through chiffrage into class-level fields. When a placement holds, a new calculseul
' window gets up to three operand pairs for the current operation and the compteur counter goes
' up. Otherwise the piece goes back to triangle40_2's position, and the flags trg/trd/trh, reset
' on every release, decide which later sections run.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Runs on every button release over triangle40_3. Only a right click returns early, so a left
    ''' or middle release runs the whole placement logic. Any early Exit Sub below leaves the piece
    ''' at triangle40_2's position, and then no calculation window opens and the counter stays as it
    ''' is.
    ''' </summary>
    Private Sub triangle40_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle40_3.MouseUpEvent
        'gauche
        If e.button = 2 Then 'bouton droit de la souris
            ' A right click swaps triangle40_3 for triangle40_4 on screen, and the rest of the
            ' handler does not run for triangle40_3.
            triangle40_3.Visible = False
            ' Makes the other piece visible, and BringToFront puts it above the pieces that
            ' overlap it in Panel1.
            triangle40_4.Visible = True
            triangle40_4.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' A left release clears the drag flag. For other buttons the flag stays as it is, but
            ' the placement code below still runs.
            _mouseDown = False
        End If

        ' Reset on every release so that a value from an earlier drop never turns on a section of
        ' this one. trgN marks that placement N succeeded; trdN and trhN mark its second and third
        ' operand pairs.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The piece's own fixed operands on its g, d and b sides. Each calculation pairs one of
        ' them with the value read from a neighbour's facing side.
        chiffre1g = 8
        chiffre1d = 8
        chiffre1b = 7

        'recuperation chiffre 1 operationnel gauche
        For a = 1 To 61
            ' Only names ending in _2, _4 or _6 are taken as anchors here. With a from 1 to 61,
            ' that is 183 names, and each one is matched against every control in Panel1.
            For b = 2 To 6 Step 2
                ' Builds names such as "triangle12_4". Mid(triangle, 9, 12) then drops the 8
                ' letters of "triangle" and leaves "12_4", which becomes part of the colour and
                ' value keys.
                triangle = "triangle" & a & "_" & b
                ' A full scan of the panel for each name. A name that matches no control simply
                ' adds nothing.
                For Each ctrl In Panel1.Controls

                    ' The name match turns the generic Control loop into a lookup of one named
                    ' piece.
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count, because a placed piece is disabled (see the
                        ' Enabled = False further down). The pieces must also sit higher than
                        ' socle1's top minus one piece height, so pieces at or near the base are
                        ' never anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' The key takes the anchor's d side, the side that faces triangle40_3
                            ' when it lands 30 pixels to the right. For "triangle12_4" the key is
                            ' "coul12_4d". couleur_triangle is then called, and the code reads
                            ' couleur afterwards.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The target is the anchor's Top and its Left plus 30, with 10 pixels
                            ' of tolerance each way. Example: anchor at Left 100, Top 200 and the
                            ' piece dropped at Left 125, Top 205 gives -5 and 5, so it snaps to
                            ' Left 130, Top 200.
                            If (triangle40_3.Top - ctrl.Top <= 10) And (triangle40_3.Top - ctrl.Top >= -10) And (triangle40_3.Left - (ctrl.Left + 30) <= 10) And (triangle40_3.Left - (ctrl.Left + 30) >= -10) Then

                                ' Throughout this handler a d side accepts colour codes 2 and 4, a
                                ' g side 1 and 4, and an h side 3 and 4. So code 4 fits every
                                ' side.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is given the same key, and its result is read from
                                    ' chiffred right after, so it must be called before the read.
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to exact coordinates is needed because the
                                    ' neighbour and overlap checks below compare positions with
                                    ' strict equality, not with the 10 pixel tolerance.
                                    triangle40_3.Top = ctrl.Top
                                    triangle40_3.Left = ctrl.Left + 30

                                    ' Disabling marks the piece as placed, which makes it an
                                    ' anchor candidate in later scans. It is also why the overlap
                                    ' check further down must skip the name triangle40_3.
                                    triangle40_3.Enabled = False


                                    trg1 = 1

                                Else : triangle40_3.Top = triangle40_2.Top
                                    ' A colour mismatch sends the piece back to triangle40_2's
                                    ' coordinates and ends the handler, so no window opens and the
                                    ' counter is unchanged.
                                    triangle40_3.Left = triangle40_2.Left

                                    Exit Sub

                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next

        'recuperation chiffre 1 operationnel droit
        If trg1 = 1 Then
            ' This second scan runs only after the piece has snapped. It looks for another placed
            ' piece directly right of triangle40_3 to form a second operand pair.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    ' Same naming as the anchor scan, with suffixes _2, _4 and _6.
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The piece on the right presents its g side to triangle40_3, so
                                ' the key ends in "g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Strict equality: the neighbour must start exactly 30 pixels
                                ' right of triangle40_3 on the same Top. Example: triangle40_3 at
                                ' Left 130, Top 200 needs a neighbour at Left 160, Top 200.
                                If (triangle40_3.Left + 30 = ctrl2.Left) And triangle40_3.Top = ctrl2.Top Then
                                    ' A neighbour with the wrong colour undoes the whole drop,
                                    ' even though the first anchor matched, and re-enables
                                    ' triangle40_3.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' This value becomes the left operand of the second pair
                                        ' in the window.
                                        chiffre3g = chiffreg

                                        ' Turns on the chiffre3/chiffre4 row of the calculation
                                        ' window.
                                        trd1 = 1

                                    Else
                                        triangle40_3.Top = triangle40_2.Top
                                        triangle40_3.Left = triangle40_2.Left
                                        triangle40_3.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'recuperation chiffre 1 operationnel haut
        If trg1 = 1 Then
            ' Third scan for this placement: a placed piece whose h side lines up vertically with
            ' triangle40_3.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The h side of the piece found is the one that is checked and
                                ' read.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' The neighbour must share triangle40_3's Left exactly and have a
                                ' Top 53 pixels greater. Example: triangle40_3 at Top 200, Left
                                ' 130 needs a piece at Top 253, Left 130.
                                If (triangle40_3.Top + 53 = ctrl3.Top) And triangle40_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' Paired with chiffre1b in the third row of the window.
                                        chiffre4h = chiffreh


                                        ' Turns on the chiffre5/chiffre6 row.
                                        trh1 = 1

                                    Else
                                        triangle40_3.Top = triangle40_2.Top
                                        triangle40_3.Left = triangle40_2.Left
                                        triangle40_3.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'recuperation des chiffres 2 operationnels
        For h = 1 To 61
            ' Overlap check on names ending in _1, _3 or _5. If another placed piece sits at
            ' exactly the same Top and Left as triangle40_3, the drop is cancelled.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle40_3 was just disabled and
                            ' has suffix _3, so it would always match itself and cancel every
                            ' drop.
                            If (triangle40_3.Top = ctrl4.Top) And (triangle40_3.Left = ctrl4.Left) And ctrl4.Name <> "triangle40_3" Then
                                ' Re-enabling makes the piece draggable again, and it drops out of
                                ' later anchor scans that only consider disabled pieces.
                                triangle40_3.Enabled = True
                                triangle40_3.Top = triangle40_2.Top
                                triangle40_3.Left = triangle40_2.Left
                                triangle40_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next


        'AFFICHAGE DU CALCUL OPERATIONNEL

        If trg1 = 1 Then


            ' A new calculseul form is made on each successful drop, so several windows can be
            ' open at once. Show is not modal, so the labels are filled after the window is
            ' already visible.
            Dim calculseul1 As New calculseul
            calculseul1.Show()

            ' operation picks the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":". Any
            ' other value leaves the first row's numbers and sign unset.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger operand goes first. Example: chiffre2d = 5 and
                ' chiffre1g = 8 shows 8 - 5. On a tie the Else branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Reseeds the generator from the system timer before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. That is a coin flip for the order of the factors.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction, so the dividend shown
                ' is never the smaller number.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If

            ' The second row is filled only when a right neighbour was found. Otherwise the "/"
            ' placeholders below cover it.
            If trd1 = 1 Then


                If operation = 1 Then
                    ' The neighbour's g value pairs with this piece's d value, since those two
                    ' sides touch.
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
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
                ElseIf operation = 4 Then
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

            ' Third row, filled only when the vertical neighbour was found.
            If trh1 = 1 Then

                If operation = 1 Then
                    ' chiffre1b is the piece's own value for this pairing and stays fixed at 7 on
                    ' every release.
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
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
                ElseIf operation = 4 Then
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

            ' A missing neighbour leaves its row with "/" in every cell, and its answer box is
            ' disabled so nothing can be typed there.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/" : calculseul1.chiffre4.Text = "/" : calculseul1.resultat2.Text = "/" : calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/" : calculseul1.chiffre6.Text = "/" : calculseul1.resultat3.Text = "/" : calculseul1.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are missing, so a single pair has no
            ' total to enter.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/" : calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each label of an active row gets a prefix. Example:
            ' nombrechiffre = 3 makes each label "3 x". Rows marked "/" get no prefix.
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


        ' Second placement, tried only when the right-side placement found no anchor. Here
        ' triangle40_3 lands 30 pixels left of a placed piece.
        If trg1 = 0 Then
            'recuperation chiffre 2 operationnel

            'recuperation chiffre 1 operationnel gauche
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            ' Same anchor rule as before: disabled, and above socle1's top minus
                            ' one piece height.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Now the anchor's g side faces triangle40_3, so the g colour is
                                ' checked.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is the anchor's Left minus 30, with 10 pixels of
                                ' tolerance. Example: anchor at Left 100, Top 200 and the piece at
                                ' Left 75, Top 196 gives 5 and -4, so it snaps to Left 70, Top
                                ' 200.
                                If (triangle40_3.Top - ctrl.Top <= 10) And (triangle40_3.Top - ctrl.Top >= -10) And (triangle40_3.Left - (ctrl.Left - 30) <= 10) And (triangle40_3.Left - (ctrl.Left - 30) >= -10) Then

                                    ' A g side accepts colour codes 1 and 4.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's g value becomes the first operand of this
                                        ' placement.
                                        chiffre2g = chiffreg

                                        triangle40_3.Top = ctrl.Top
                                        ' Exact snap so that the equality tests on Left minus 30
                                        ' and Top plus 53 below can match.
                                        triangle40_3.Left = ctrl.Left - 30

                                        triangle40_3.Enabled = False
                                        trg2 = 1
                                        ' Set only in this left-side path within this handler.
                                        gauche = 1

                                    Else : triangle40_3.Top = triangle40_2.Top
                                        triangle40_3.Left = triangle40_2.Left

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            'recuperation chiffre 1 operationnel droit
            If trg2 = 1 Then
                ' Looks for a placed piece exactly 30 pixels further left, whose d side faces
                ' triangle40_3.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: triangle40_3 snapped at Left 70, Top 200 needs a
                                    ' piece at Left 40, Top 200.
                                    If (triangle40_3.Left - 30 = ctrl2.Left) And triangle40_3.Top = ctrl2.Top Then
                                        ' A wrong colour here cancels the drop, even though the
                                        ' anchor matched.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            triangle40_3.Top = triangle40_2.Top
                                            triangle40_3.Left = triangle40_2.Left
                                            triangle40_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            'recuperation chiffre 1 operationnel haut
            If trg2 = 1 Then
                ' Vertical neighbour check, identical to the one in the first placement and using
                ' the same chiffre4h field.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' Exact match: same Left and a Top 53 pixels greater.
                                    If (triangle40_3.Top + 53 = ctrl3.Top) And triangle40_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh


                                            trh2 = 1

                                        Else
                                            triangle40_3.Top = triangle40_2.Top
                                            triangle40_3.Left = triangle40_2.Left
                                            triangle40_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'recuperation des chiffres 2 operationnels
            For h = 1 To 61
                ' Same overlap cancellation as in the first placement, needed again because the
                ' piece moved to a different spot.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' The own-name exclusion matters here too, since triangle40_3 was
                                ' just disabled at its new position.
                                If (triangle40_3.Top = ctrl4.Top) And (triangle40_3.Left = ctrl4.Left) And ctrl4.Name <> "triangle40_3" Then
                                    triangle40_3.Enabled = True
                                    triangle40_3.Top = triangle40_2.Top
                                    triangle40_3.Left = triangle40_2.Left
                                    triangle40_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next


            'AFFICHAGE DU CALCUL OPERATIONNEL

            If trg2 = 1 Then


                ' Window for the left-side placement. chiffre2g pairs with the piece's own d value
                ' chiffre1d.
                Dim calculseul2 As New calculseul
                calculseul2.Show()

                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger operand first. Example: chiffre2g = 9 and chiffre1d = 8 shows 9 - 8.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Coin flip between 1 and 2 as above, deciding which operand is shown first.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If

                If trd2 = 1 Then


                    If operation = 1 Then
                        ' The far-left neighbour's d value pairs with the piece's own g value
                        ' chiffre1g.
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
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
                    ElseIf operation = 4 Then
                        ' Division again puts the larger value first, and on a tie chiffre1g goes
                        ' first.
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

                ' Third row, filled only when the vertical neighbour matched in this placement.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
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
                    ElseIf operation = 4 Then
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

                ' "/" placeholders and disabled answer boxes for any pair that was not found.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/" : calculseul2.chiffre4.Text = "/" : calculseul2.resultat2.Text = "/" : calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/" : calculseul2.chiffre6.Text = "/" : calculseul2.resultat3.Text = "/" : calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/" : calculseul2.total.Enabled = False
                End If

                ' The prefix rule only applies when chiffremultiple is exactly 1.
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


        'au dessus

        If trg1 = 0 And trg2 = 0 Then

            'recuperation chiffre 1 operationnel gauche
            For a = 1 To 61
                ' Third placement ("au dessus"), reached only when neither side placement found an
                ' anchor. Here the piece is placed 53 pixels above a placed piece.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            ' Same anchor filter: a disabled piece above socle1's top minus one
                            ' piece height.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's h side is checked, so colour codes 3 and 4 are
                                ' accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The target Top is the anchor's Top minus 53, with 10 pixels of
                                ' tolerance, on the same Left. Example: anchor at Top 300, Left
                                ' 100 and the piece at Top 250, Left 104 gives 3 and 4, so it
                                ' snaps to Top 247, Left 100.
                                If (triangle40_3.Top - ctrl.Top + 53 <= 10) And (triangle40_3.Top - ctrl.Top + 53 >= -10) And (triangle40_3.Left - ctrl.Left <= 10) And (triangle40_3.Left - ctrl.Left >= -10) Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' The anchor's h value is the first operand and pairs with
                                        ' chiffre1b in the window.
                                        chiffre2h = chiffreh

                                        ' The exact snap puts the piece directly over the anchor,
                                        ' so later equality checks compare against these
                                        ' coordinates.
                                        triangle40_3.Top = ctrl.Top - 53
                                        triangle40_3.Left = ctrl.Left

                                        triangle40_3.Enabled = False
                                        trg3 = 1

                                    Else : triangle40_3.Top = triangle40_2.Top
                                        triangle40_3.Left = triangle40_2.Left

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            'recuperation chiffre 1 operationnel droit
            If trg3 = 1 Then
                ' Looks for a placed piece 30 pixels to the left on the same Top, reading its d
                ' side.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: triangle40_3 snapped at Left 100, Top 247 needs a
                                    ' piece at Left 70, Top 247.
                                    If (triangle40_3.Left - 30 = ctrl2.Left) And triangle40_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            triangle40_3.Top = triangle40_2.Top
                                            triangle40_3.Left = triangle40_2.Left
                                            triangle40_3.Enabled = True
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
                ' Then looks for a piece 30 pixels to the right on the same Top, reading its g
                ' side. This scan sets the same flag as the previous one.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Example: triangle40_3 at Left 100 needs a piece at Left 130
                                    ' with the same Top.
                                    If (triangle40_3.Left + 30 = ctrl3.Left) And triangle40_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1

                                        Else
                                            triangle40_3.Top = triangle40_2.Top
                                            triangle40_3.Left = triangle40_2.Left
                                            triangle40_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'recuperation des chiffres 2 operationnels
            For h = 1 To 61
                ' Overlap cancellation for the raised position, again skipping triangle40_3's own
                ' name.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' Any other disabled piece exactly on this spot sends the piece
                                ' back and ends the handler before any window opens.
                                If (triangle40_3.Top = ctrl4.Top) And (triangle40_3.Left = ctrl4.Left) And ctrl4.Name <> "triangle40_3" Then
                                    triangle40_3.Enabled = True
                                    triangle40_3.Top = triangle40_2.Top
                                    triangle40_3.Left = triangle40_2.Left
                                    triangle40_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next


            'AFFICHAGE DU CALCUL OPERATIONNEL

            If trg3 = 1 Then


                ' Window for the placement above. The first row pairs chiffre2h with chiffre1b.
                Dim calculseul As New calculseul
                calculseul.Show()

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2h
                    calculseul.chiffre2.Text = chiffre1b
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger operand first for subtraction, with chiffre1b first on a tie.
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = ":"
                End If

                ' The second row uses chiffre3d with chiffre1g when a side neighbour matched.
                If trd3 = 1 Then


                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"

                    End If
                End If

                ' The third row is filled only if trh3 is 1, which was reset to 0 at the top of
                ' this release.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = ":"
                    End If

                End If

                ' Same "/" placeholders and disabled answer boxes for missing pairs.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/" : calculseul.chiffre4.Text = "/" : calculseul.resultat2.Text = "/" : calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/" : calculseul.chiffre6.Text = "/" : calculseul.resultat3.Text = "/" : calculseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/" : calculseul.total.Enabled = False
                End If

                ' Same prefix rule for the m labels of active rows.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' The counter rises once per release with a successful placement, whichever of the three
        ' it was. compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' With no anchor found by any placement, the piece goes back to triangle40_2's position.
        ' Its Enabled state is not changed by this step.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle40_3.Top = triangle40_2.Top
            triangle40_3.Left = triangle40_2.Left
        End If


    End Sub
End Class
