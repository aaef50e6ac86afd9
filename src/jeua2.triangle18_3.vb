' Handles the mouse release on the draggable piece triangle18_3 inside Panel1. The right button
' swaps it for triangle18_4. Any other release tries to snap it against a piece already placed:
' first to that piece's right, then to its left, then 53 pixels above it. Each attempt checks edge
' codes built from names such as "coul18_4d" through couleur_triangle() and chiffrage(), looks for
' further touching neighbours, and refuses the drop if the piece overlaps another. It then opens a
' calculseul window with one operand pair per touching edge. The flags and chiffre fields are
' shared form state reset on each release; a snap increments compteurtriangle, and every refusal
' puts the piece back on triangle18_2's position.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every path through this handler ends in one of three states: the piece is snapped and
    ''' disabled, the piece is put back over triangle18_2, or the piece is swapped for triangle18_4
    ''' on a right click.
    ''' </summary>
    Private Sub triangle18_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle18_3.MouseUpEvent 'TEST pour que le triangle revienne à sa place

        ' The right button swaps triangle18_3 for triangle18_4. The handler leaves here, so the
        ' placement tests below do not run for triangle18_3.
        If e.button = 2 Then

            ' Only visibility and z-order change. No position is copied, so triangle18_4 appears
            ' wherever it already sits in Panel1.
            triangle18_3.Visible = False
            triangle18_4.Visible = True
            triangle18_4.BringToFront()
            Exit Sub

        End If


        ' Mouse button code 1 is the left button. Only that button clears the shared _mouseDown
        ' flag; other codes leave it as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The trg, trd and trh flags with suffix 1, 2 or 3 belong to the first, second and third
        ' placement attempt. trg marks the snap itself, trd a side neighbour and trh a neighbour
        ' 53 pixels down. They must start at 0 because later blocks run only while earlier flags
        ' stay 0, and a stale 1 would skip or wrongly fill a block.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These three fixed numbers are this piece's own edge values. chiffre1g is paired with a
        ' neighbour's right-edge number, chiffre1d with a neighbour's left-edge number, and
        ' chiffre1b with a neighbour's "h" number in every operand row built below.
        chiffre1g = 9
        chiffre1d = 3
        chiffre1b = 9

        ' First attempt. It builds every name from triangle1_2 to triangle61_6 with the even
        ' suffixes 2, 4 and 6, then searches Panel1 for a control with that name. A name that
        ' matches no control is simply skipped. The outer loops give 183 names, and each name
        ' scans the whole panel.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled candidates count, because a snap disables a piece. The Top
                        ' test limits candidates to those above the socle1 line minus one piece
                        ' height.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid$ from character 9 drops the eight letters of "triangle", so
                            ' "triangle18_4" gives "18_4" and couleur1 becomes "coul18_4d".
                            ' couleur_triangle() is then called, and its result is read back from
                            ' the shared couleur.
                            couleur1 = "coul" & Mid$(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This accepts any position within ±10 pixels of the spot 30 pixels
                            ' right of the candidate, at the same height. Example: a candidate at
                            ' Top 100, Left 200 and this piece at Top 106, Left 223 give
                            ' differences 6 and -7, both in range, so the piece snaps to Top 100,
                            ' Left 230.
                            If triangle18_3.Top - ctrl.Top <= 10 And triangle18_3.Top - ctrl.Top >= -10 And triangle18_3.Left - (ctrl.Left + 30) <= 10 And triangle18_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 1 or 4 lets the candidate's "d" edge take this
                                ' piece. Any other value sends the piece back and exits before
                                ' anything is counted or any window is opened.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid$(triangle, 9, 12) & "d"
                                    ' chiffrage() reads the name held in chiffre. The value it
                                    ' leaves in chiffred becomes the neighbour's operand, paired
                                    ' with chiffre1g in the first row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping moves the piece, so any later candidate in the same
                                    ' scan is compared against the snapped position. If several
                                    ' candidates match, the last one found sets chiffre2d.
                                    triangle18_3.Top = ctrl.Top
                                    triangle18_3.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same state the
                                    ' scans look for on other pieces. It also keeps the piece from
                                    ' matching the overlap guard's name test further down.
                                    triangle18_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On this refusal the piece returns on top of triangle18_2,
                                    ' and Enabled is not touched here.
                                    triangle18_3.Top = triangle18_2.Top
                                    triangle18_3.Left = triangle18_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next


        ' With the piece snapped, this looks for a placed neighbour whose left edge touches this
        ' piece's right side. The match at Left + 30 and the same Top must be exact, with no
        ' tolerance, because the snap has already put this piece on precise coordinates.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's "g" code is tested here, and it must give
                                ' couleur 2 or 4.
                                couleur1 = "coul" & Mid$(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle18_3.Left + 30 = ctrl2.Left And triangle18_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is the neighbour's number for the second row,
                                        ' where it is paired with this piece's chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatched second neighbour undoes the whole drop. The
                                        ' piece goes back to triangle18_2 and is re-enabled, since
                                        ' the snap above had disabled it.
                                        triangle18_3.Top = triangle18_2.Top
                                        triangle18_3.Left = triangle18_2.Left
                                        triangle18_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If


        '----------------------------------------------------------------------------------
        'ici pour le test gauche ou droit derrière le triangle
        If trg1 = 1 Then

            ' This is the last neighbour check of the first branch. It looks for a placed piece
            ' exactly 53 pixels below with the same Left, whose "h" code must give couleur 3 or 4.
            ' That piece's number fills chiffre4h for the row paired with chiffre1b.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid$(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle18_3.Top + 53 = ctrl3.Top And triangle18_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle18_3.Top = triangle18_2.Top
                                        triangle18_3.Left = triangle18_2.Left
                                        triangle18_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard. Any disabled control with an odd suffix (1, 3 or 5) at exactly the same
        ' Top and Left rejects the drop. It runs whether or not the first attempt snapped.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test excludes triangle18_3 itself. Once snapped and
                            ' disabled, it would otherwise always match its own position.
                            If triangle18_3.Top = ctrl4.Top And triangle18_3.Left = ctrl4.Left And ctrl4.Name <> "triangle18_3" Then
                                ' Enabled is set before and after the move; either assignment
                                ' alone leaves the piece enabled again for the next drag.
                                triangle18_3.Enabled = True
                                triangle18_3.Top = triangle18_2.Top
                                triangle18_3.Left = triangle18_2.Left
                                triangle18_3.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next

        '----------------------------------------------ouverture d'actionmen et affichage des résultats


        If trg1 = 1 Then
            ' A new calculseul window is created for each accepted drop. Show() does not wait for
            ' the window, so its labels are filled in while it is already on screen.
            Dim calculeg As New calculseul
            calculeg.Show()

            ' operation picks the sign for all three rows: 1 addition, 2 subtraction, 3
            ' multiplication, 4 division. Any other value leaves this row's labels unset here.
            If operation = 1 Then
                calculeg.chiffre1.Text = chiffre2d
                calculeg.chiffre2.Text = chiffre1g
                calculeg.signe1.Text = "+"
            Else
                ' For subtraction, whichever value compares greater goes first. With chiffre2d 5
                ' and chiffre1g 9, the row reads 9 - 5.
                If operation = 2 Then
                    If chiffre2d > chiffre1g Then
                        calculeg.chiffre1.Text = chiffre2d
                        calculeg.chiffre2.Text = chiffre1g
                    Else
                        calculeg.chiffre1.Text = chiffre1g
                        calculeg.chiffre2.Text = chiffre2d
                    End If
                    calculeg.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Randomize() reseeds the generator, and Int(2 * Rnd() + 1) gives 1 or 2
                        ' with equal chance. The two factors therefore appear in either order. mul
                        ' is shared and overwritten on each draw.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculeg.chiffre1.Text = chiffre2d
                            calculeg.chiffre2.Text = chiffre1g
                        Else
                            calculeg.chiffre1.Text = chiffre1g
                            calculeg.chiffre2.Text = chiffre2d
                        End If
                        calculeg.signe1.Text = "x"

                    Else
                        ' Division orders the pair the same way as subtraction, with the value
                        ' that compares greater shown as the dividend.
                        If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                calculeg.chiffre1.Text = chiffre2d
                                calculeg.chiffre2.Text = chiffre1g
                            Else
                                calculeg.chiffre1.Text = chiffre1g
                                calculeg.chiffre2.Text = chiffre2d
                            End If
                            calculeg.signe1.Text = ":"

                        End If

                    End If

                End If
            End If
            ' The second row is filled only when a right-hand neighbour was found. It pairs that
            ' neighbour's chiffre3g with this piece's chiffre1d, under the same four operation
            ' rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculeg.chiffre3.Text = chiffre3g
                    calculeg.chiffre4.Text = chiffre1d
                    calculeg.signe2.Text = "+"
                Else
                    If operation = 2 Then

                        If chiffre3g > chiffre1d Then
                            calculeg.chiffre3.Text = chiffre3g
                            calculeg.chiffre4.Text = chiffre1d
                        Else
                            calculeg.chiffre3.Text = chiffre1d
                            calculeg.chiffre4.Text = chiffre3g
                        End If
                        calculeg.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculeg.chiffre3.Text = chiffre3g
                                calculeg.chiffre4.Text = chiffre1d
                            Else
                                calculeg.chiffre3.Text = chiffre1d
                                calculeg.chiffre4.Text = chiffre3g
                            End If
                            calculeg.signe2.Text = "x"
                        Else
                            If operation = 4 Then

                                If chiffre3g > chiffre1d Then
                                    calculeg.chiffre3.Text = chiffre3g
                                    calculeg.chiffre4.Text = chiffre1d
                                Else
                                    calculeg.chiffre3.Text = chiffre1d
                                    calculeg.chiffre4.Text = chiffre3g
                                End If
                                calculeg.signe2.Text = ":"
                            End If

                        End If
                    End If

                End If

            End If
            ' The third row pairs chiffre4h from the piece below with chiffre1b, again under the
            ' same four operation rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculeg.chiffre5.Text = chiffre4h
                    calculeg.chiffre6.Text = chiffre1b
                    calculeg.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculeg.chiffre5.Text = chiffre4h
                            calculeg.chiffre6.Text = chiffre1b
                        Else
                            calculeg.chiffre5.Text = chiffre1b
                            calculeg.chiffre6.Text = chiffre4h
                        End If
                        calculeg.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculeg.chiffre5.Text = chiffre4h
                                calculeg.chiffre6.Text = chiffre1b
                            Else
                                calculeg.chiffre5.Text = chiffre1b
                                calculeg.chiffre6.Text = chiffre4h
                            End If
                            calculeg.signe3.Text = "x"

                        Else
                            If operation = 4 Then
                                If chiffre4h > chiffre1b Then
                                    calculeg.chiffre5.Text = chiffre4h
                                    calculeg.chiffre6.Text = chiffre1b
                                Else
                                    calculeg.chiffre5.Text = chiffre1b
                                    calculeg.chiffre6.Text = chiffre4h
                                End If
                                calculeg.signe3.Text = ":"

                            End If

                        End If
                    End If
                End If
            End If
            ' A row without a neighbour shows "/" and its result box is disabled, so it cannot be
            ' filled in. The "/" also overwrites whatever the operation blocks left in that row.
            If trd1 = 0 Then
                calculeg.chiffre3.Text = "/"
                calculeg.chiffre4.Text = "/"
                calculeg.resultat2.Text = "/"
                calculeg.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculeg.chiffre5.Text = "/"
                calculeg.chiffre6.Text = "/"
                calculeg.resultat3.Text = "/"
                calculeg.resultat3.Enabled = False
            End If
            ' When neither extra row exists, the total box is disabled too, leaving only the first
            ' result to enter.
            If trd1 = 0 And trh1 = 0 Then
                calculeg.total.Text = "/"
                calculeg.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand shown gets a label made of nombrechiffre
            ' followed by " x". With nombrechiffre 10, the labels read "10 x". Rows without a
            ' neighbour get no label.
            If chiffremultiple = 1 Then
                calculeg.m1.Text = nombrechiffre & " x"
                calculeg.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculeg.m3.Text = nombrechiffre & " x"
                    calculeg.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calculeg.m5.Text = nombrechiffre & " x"
                    calculeg.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        '----------------------------------------------------------------
        '-------------------- ici test de gauche ou droit derrière triangle 
        If trg1 = 0 Then
            ' Second attempt, tried only when the first did not snap. The target spot is 30 pixels
            ' left of a placed candidate, whose "g" code must give couleur 2 or 4. The candidate's
            ' number becomes chiffre2g, paired with chiffre1d.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid$(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a candidate at Top 100, Left 200 and this piece at Top
                                ' 95, Left 178 give differences -5 and 8, both inside ±10, so the
                                ' piece snaps to Top 100, Left 170.
                                If triangle18_3.Top - ctrl.Top <= 10 And triangle18_3.Top - ctrl.Top >= -10 And triangle18_3.Left - (ctrl.Left - 30) <= 10 And triangle18_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle18_3.Top = ctrl.Top
                                        triangle18_3.Left = ctrl.Left - 30
                                        triangle18_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this branch. Nothing in this
                                        ' handler reads it or clears it.
                                        gauche = 1
                                    Else
                                        triangle18_3.Top = triangle18_2.Top
                                        triangle18_3.Left = triangle18_2.Left
                                        ' As in the first attempt, this early refusal does not
                                        ' touch Enabled.
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This mirrors the right-neighbour check. A placed piece exactly 30 pixels to the
            ' left, whose "d" code gives couleur 1 or 4, supplies chiffre3d, which is later paired
            ' with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle18_3.Left - 30 = ctrl2.Left And triangle18_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A refusal after the snap re-enables the piece,
                                            ' undoing the Enabled = False set when it snapped.
                                            triangle18_3.Top = triangle18_2.Top
                                            triangle18_3.Left = triangle18_2.Left
                                            triangle18_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same 53-pixels-below check as in the first branch. It fills chiffre4h
            ' and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle18_3.Top + 53 = ctrl3.Top And triangle18_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle18_3.Top = triangle18_2.Top
                                            triangle18_3.Left = triangle18_2.Left
                                            triangle18_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap guard as after the first attempt, now applied at the position the
            ' second attempt may have produced.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle18_3.Top = ctrl4.Top And triangle18_3.Left = ctrl4.Left And ctrl4.Name <> "triangle18_3" Then
                                    triangle18_3.Enabled = True
                                    triangle18_3.Top = triangle18_2.Top
                                    triangle18_3.Left = triangle18_2.Left
                                    triangle18_3.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '----------------------------------------------ouverture d'actionmen et affichage des résultats

            If trg2 = 1 Then

                ' Result window for the second attempt. Row one pairs chiffre2g with chiffre1d,
                ' row two pairs chiffre3d with chiffre1g, and row three pairs chiffre4h with
                ' chiffre1b.
                Dim calculed As New calculseul
                calculed.Show()

                If operation = 1 Then
                    calculed.chiffre1.Text = chiffre2g
                    calculed.chiffre2.Text = chiffre1d
                    calculed.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            calculed.chiffre1.Text = chiffre2g
                            calculed.chiffre2.Text = chiffre1d
                        Else
                            calculed.chiffre1.Text = chiffre1d
                            calculed.chiffre2.Text = chiffre2g
                        End If
                        calculed.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            ' Here too the order of the factors is drawn at random; 1 keeps the
                            ' neighbour's number first.
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculed.chiffre1.Text = chiffre2g
                                calculed.chiffre2.Text = chiffre1d
                            Else
                                calculed.chiffre1.Text = chiffre1d
                                calculed.chiffre2.Text = chiffre2g
                            End If
                            calculed.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calculed.chiffre1.Text = chiffre2g
                                    calculed.chiffre2.Text = chiffre1d
                                Else
                                    calculed.chiffre1.Text = chiffre1d
                                    calculed.chiffre2.Text = chiffre2g
                                End If
                                calculed.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                ' The second row appears only when the left-hand neighbour check set trd2.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculed.chiffre3.Text = chiffre3d
                        calculed.chiffre4.Text = chiffre1g
                        calculed.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculed.chiffre3.Text = chiffre3d
                                calculed.chiffre4.Text = chiffre1g
                            Else
                                calculed.chiffre3.Text = chiffre1g
                                calculed.chiffre4.Text = chiffre3d
                            End If
                            calculed.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculed.chiffre3.Text = chiffre3d
                                    calculed.chiffre4.Text = chiffre1g
                                Else
                                    calculed.chiffre3.Text = chiffre1g
                                    calculed.chiffre4.Text = chiffre3d
                                End If
                                calculed.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculed.chiffre3.Text = chiffre3d
                                        calculed.chiffre4.Text = chiffre1g
                                    Else
                                        calculed.chiffre3.Text = chiffre1g
                                        calculed.chiffre4.Text = chiffre3d
                                    End If
                                    calculed.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculed.chiffre5.Text = chiffre4h
                        calculed.chiffre6.Text = chiffre1b
                        calculed.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calculed.chiffre5.Text = chiffre4h
                                calculed.chiffre6.Text = chiffre1b
                            Else
                                calculed.chiffre5.Text = chiffre1b
                                calculed.chiffre6.Text = chiffre4h
                            End If
                            calculed.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculed.chiffre5.Text = chiffre4h
                                    calculed.chiffre6.Text = chiffre1b
                                Else
                                    calculed.chiffre5.Text = chiffre1b
                                    calculed.chiffre6.Text = chiffre4h
                                End If
                                calculed.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calculed.chiffre5.Text = chiffre4h
                                        calculed.chiffre6.Text = chiffre1b
                                    Else
                                        calculed.chiffre5.Text = chiffre1b
                                        calculed.chiffre6.Text = chiffre4h
                                    End If
                                    calculed.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Unused rows get the same "/" blanking and disabling as in the first window,
                ' keyed on trd2 and trh2.
                If trd2 = 0 Then
                    calculed.chiffre3.Text = "/"
                    calculed.chiffre4.Text = "/"
                    calculed.resultat2.Text = "/"
                    calculed.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculed.chiffre5.Text = "/"
                    calculed.chiffre6.Text = "/"
                    calculed.resultat3.Text = "/"
                    calculed.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculed.total.Text = "/"
                    calculed.total.Enabled = False
                End If
                ' The "x" labels follow the same rule as in the first window.
                If chiffremultiple = 1 Then
                    calculed.m1.Text = nombrechiffre & " x"
                    calculed.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculed.m3.Text = nombrechiffre & " x"
                        calculed.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calculed.m5.Text = nombrechiffre & " x"
                        calculed.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '----------------------------------------------------------------
        '-------ici gauche ou droit derrière triangle
        If trg1 = 0 And trg2 = 0 Then
            ' Third attempt, tried only when neither side snap worked. The candidate's "h" code
            ' must give couleur 3 or 4, and the piece is placed 53 pixels above the candidate at
            ' the same Left.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid$(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The test is centred on Top = candidate Top - 53. Example: a
                                ' candidate at Top 200, Left 100 and this piece at Top 150, Left
                                ' 104 give 150 - 200 + 53 = 3 and a Left difference of 4, so the
                                ' piece snaps to Top 147, Left 100.
                                If triangle18_3.Top - ctrl.Top + 53 <= 10 And triangle18_3.Top - ctrl.Top + 53 >= -10 And triangle18_3.Left - ctrl.Left <= 10 And triangle18_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h holds the candidate's number for the first
                                        ' row, paired with chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle18_3.Top = ctrl.Top - 53
                                        triangle18_3.Left = ctrl.Left
                                        triangle18_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle18_3.Top = triangle18_2.Top
                                        triangle18_3.Left = triangle18_2.Left
                                        ' This refusal also leaves Enabled unchanged.
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '----------------------------------------------------------------
            '-------- ici
            If trg3 = 1 Then
                ' After a vertical snap, a placed piece exactly 30 pixels to the left, whose "d"
                ' code gives couleur 1 or 4, supplies chiffre3d.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle18_3.Left - 30 = ctrl2.Left And triangle18_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle18_3.Top = triangle18_2.Top
                                            triangle18_3.Left = triangle18_2.Left
                                            triangle18_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Next comes a placed piece exactly 30 pixels to the right whose "g" code gives
            ' couleur 2 or 4. It sets the same trd3 flag as the left check, so either neighbour
            ' turns on the second row.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle18_3.Left + 30 = ctrl3.Left And triangle18_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle18_3.Top = triangle18_2.Top
                                            triangle18_3.Left = triangle18_2.Left
                                            triangle18_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap guard, applied after the third attempt.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle18_3.Top = ctrl4.Top And triangle18_3.Left = ctrl4.Left And ctrl4.Name <> "triangle18_3" Then
                                    triangle18_3.Enabled = True
                                    triangle18_3.Top = triangle18_2.Top
                                    triangle18_3.Left = triangle18_2.Left
                                    triangle18_3.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '----------------------------------------------ouverture d'actionmen et affichage des résultats

            If trg3 = 1 Then

                ' Result window for the third attempt. Row one pairs chiffre2h with chiffre1b, and
                ' row two pairs chiffre3d with chiffre1g.
                Dim calculeb As New calculseul
                calculeb.Show()

                If operation = 1 Then
                    calculeb.chiffre1.Text = chiffre2h
                    calculeb.chiffre2.Text = chiffre1b
                    calculeb.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2h > chiffre1b Then
                            calculeb.chiffre1.Text = chiffre2h
                            calculeb.chiffre2.Text = chiffre1b
                        Else
                            calculeb.chiffre1.Text = chiffre1b
                            calculeb.chiffre2.Text = chiffre2h
                        End If
                        calculeb.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculeb.chiffre1.Text = chiffre2h
                                calculeb.chiffre2.Text = chiffre1b
                            Else
                                calculeb.chiffre1.Text = chiffre1b
                                calculeb.chiffre2.Text = chiffre2h
                            End If
                            calculeb.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    calculeb.chiffre1.Text = chiffre2h
                                    calculeb.chiffre2.Text = chiffre1b
                                Else
                                    calculeb.chiffre1.Text = chiffre1b
                                    calculeb.chiffre2.Text = chiffre2h
                                End If
                                calculeb.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                ' The second row follows the same operation rules as the other windows, gated on
                ' trd3.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculeb.chiffre3.Text = chiffre3d
                        calculeb.chiffre4.Text = chiffre1g
                        calculeb.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculeb.chiffre3.Text = chiffre3d
                                calculeb.chiffre4.Text = chiffre1g
                            Else
                                calculeb.chiffre3.Text = chiffre1g
                                calculeb.chiffre4.Text = chiffre3d
                            End If
                            calculeb.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculeb.chiffre3.Text = chiffre3d
                                    calculeb.chiffre4.Text = chiffre1g
                                Else
                                    calculeb.chiffre3.Text = chiffre1g
                                    calculeb.chiffre4.Text = chiffre3d
                                End If
                                calculeb.signe2.Text = "x"

                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculeb.chiffre3.Text = chiffre3d
                                        calculeb.chiffre4.Text = chiffre1g
                                    Else
                                        calculeb.chiffre3.Text = chiffre1g
                                        calculeb.chiffre4.Text = chiffre3d
                                    End If
                                    calculeb.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' The third row is gated on trh3, which this handler sets to 0 at the start.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculeb.chiffre5.Text = chiffre4h
                        calculeb.chiffre6.Text = chiffre1b
                        calculeb.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calculeb.chiffre5.Text = chiffre4h
                                calculeb.chiffre6.Text = chiffre1b
                            Else
                                calculeb.chiffre5.Text = chiffre1b
                                calculeb.chiffre6.Text = chiffre4h
                            End If
                            calculeb.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculeb.chiffre5.Text = chiffre4h
                                    calculeb.chiffre6.Text = chiffre1b
                                Else
                                    calculeb.chiffre5.Text = chiffre1b
                                    calculeb.chiffre6.Text = chiffre4h

                                End If
                                calculeb.signe3.Text = "x"

                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calculeb.chiffre5.Text = chiffre4h
                                        calculeb.chiffre6.Text = chiffre1b
                                    Else
                                        calculeb.chiffre5.Text = chiffre1b
                                        calculeb.chiffre6.Text = chiffre4h

                                    End If
                                    calculeb.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Unused rows are blanked with "/" and disabled, as in the other two windows.
                If trd3 = 0 Then
                    calculeb.chiffre3.Text = "/"
                    calculeb.chiffre4.Text = "/"
                    calculeb.resultat2.Text = "/"
                    calculeb.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculeb.chiffre5.Text = "/"
                    calculeb.chiffre6.Text = "/"
                    calculeb.resultat3.Text = "/"
                    calculeb.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculeb.total.Text = "/"
                    calculeb.total.Enabled = False
                End If


                ' The "x" labels follow the same rule as in the other windows, again limited to
                ' rows that have a neighbour.
                If chiffremultiple = 1 Then
                    calculeb.m1.Text = nombrechiffre & " x"
                    calculeb.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculeb.m3.Text = nombrechiffre & " x"
                        calculeb.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calculeb.m5.Text = nombrechiffre & " x"
                        calculeb.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' Any of the three snaps counts as one placed piece, and the running total is shown in the
        ' compteur label. Refused drops have already exited, so they are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' With no snap at all, the piece is put back over triangle18_2. It stays enabled, since in
        ' this handler only a snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle18_3.Top = triangle18_2.Top
            triangle18_3.Left = triangle18_2.Left
        End If

    End Sub

End Class
