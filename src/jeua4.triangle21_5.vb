' Handles the mouse-up on the draggable tile triangle21_5 inside Panel1 of jeua4. A right-button
' release swaps it for triangle21_6; any other release tries to attach it to a tile that is
' already placed. Three attachment modes are tried in order: to the right of an anchor, to its
' left, then 53 px above it. Each mode snaps within a 10 px window, checks side compatibility
' through couleur_triangle and reads side numbers through chiffrage, then looks for extra
' neighbours at exact offsets. A successful placement opens a calculseul form with up to three
' operations and bumps compteurtriangle; a rejection sends the tile back to triangle21_2's
' position.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared class-level state is read and written throughout: the trg/trd/trh flags, the chiffre*
    ''' values, couleur1/couleur, chiffre, operation, chiffremultiple, nombrechiffre and
    ''' compteurtriangle. Every Exit Sub after the right-button branch is a rejection that skips the
    ''' counter update at the end.
    ''' </summary>
    Private Sub triangle21_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle21_5.MouseUpEvent
        ' Button 2 swaps the visible tile to triangle21_6, and the placement logic below does not
        ' run on triangle21_5.
        If e.button = 2 Then
            triangle21_5.Visible = False
            triangle21_6.Visible = True
            ' BringToFront keeps triangle21_6 drawn above any overlapping controls in the same
            ' container once it replaces triangle21_5.
            triangle21_6.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. Any button other than 2, including 1, still runs
        ' the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are not declared in this handler, so they keep their values between calls.
        ' They must be zeroed here because the counter and the reset at the end read them, and
        ' stale values from the previous drop would be taken as a fresh placement.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        ' trg2, trd2 and trh2 belong to the second mode, where the tile sits to the left of its
        ' anchor.
        trg2 = 0
        trd2 = 0
        trh2 = 0

        ' trg3, trd3 and trh3 belong to the third mode, where the tile sits 53 px above its
        ' anchor.
        trg3 = 0
        trd3 = 0
        trh3 = 0



        ' chiffre1g, chiffre1d and chiffre1b act as the dragged tile's own numbers on its g, d and
        ' b sides. Every operation built below pairs one of them with a neighbour's number, and
        ' they are reassigned these fixed values on every mouse-up.
        chiffre1g = 7 ''TEST -------------------------------------------------------------------------------------------------------------------------------------------
        chiffre1d = 2 ''TEST-------------------------------------------------------------------------------------------------------------------------------------------
        chiffre1b = 5 ''TEST-------------------------------------------------------------------------------------------------------------------------------------------

        '-------------------------------------------------PARCOURIR TRIANGLE GAUCHE------------------------------------------------------------------------------          
        For a = 1 To 61 ' PARCOURIR TOUS LES TRIANGLES
            ' Candidate anchors are looked up by name, triangle1_2 through triangle61_6 with even
            ' suffixes 2, 4 and 6 only: 183 names, each compared against every control in Panel1.
            ' A name with no matching control is simply skipped.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b


                ' The name comparison is the only link between the generated string and a control,
                ' so renaming a tile in the designer removes it from every scan.
                For Each ctrl In Me.Panel1.Controls
                    If (ctrl.Name = triangle) Then

                        ' A tile counts as placed only while it is disabled. It must also sit
                        ' above socle1's top by more than one tile height (triangle1_1.Height), so
                        ' tiles lower on the panel never serve as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid(triangle, 9, 12) drops the eight-letter prefix "triangle". For
                            ' example, "triangle14_4" gives "14_4" and the key "coul14_4d"; the
                            ' trailing letter, d, g or h, picks the side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called with couleur1 already set, and the tests
                            ' below read couleur after the call. The lookup runs for every placed
                            ' tile, even one too far away to be snapped to.
                            couleur_triangle()


                            ' The target spot is the anchor's Left + 30 at the same Top, with ±10
                            ' px allowed on each axis. Example: anchor at Left 100, Top 200 and
                            ' tile dropped at Left 137, Top 205 gives 137 − 130 = 7 and 205 − 200
                            ' = 5, so the tile snaps to (130, 200).
                            If triangle21_5.Top - ctrl.Top <= 10 And triangle21_5.Top - ctrl.Top >= -10 And triangle21_5.Left - (ctrl.Left + 30) <= 10 And triangle21_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' The anchor's d side accepts couleur 3 or 4. Elsewhere the g side
                                ' accepts 1 or 4 and the h side 2 or 4, so 4 is accepted on every
                                ' side.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with chiffre set to the same key, and
                                    ' its result is read from chiffred. chiffre2d keeps the
                                    ' anchor's number as the first operand of row 1.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters: the neighbour and
                                    ' overlap scans that follow compare positions with strict
                                    ' equality, not with a tolerance.
                                    triangle21_5.Top = ctrl.Top
                                    triangle21_5.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, the same test the
                                    ' scans apply to other tiles. The overlap scan excludes this
                                    ' tile by name for that reason.
                                    triangle21_5.Enabled = False
                                    ' trg1 = 1 gates the two neighbour scans and the calculation
                                    ' form for this mode. It also stops the second and third modes
                                    ' from running.
                                    trg1 = 1
                                Else
                                    ' A colour mismatch sends the tile back to triangle21_2's
                                    ' position and stops at once, skipping the counter. Enabled is
                                    ' not restored here.
                                    triangle21_5.Top = triangle21_2.Top
                                    triangle21_5.Left = triangle21_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '-------------------------------------------------PARCOURIR TRIANGLE DROIT (si on le colle)------------------------------------------------------------------------------  
        If trg1 = 1 Then
            ' This runs only after a snap, so an exact offset is enough: the right-hand neighbour
            ' must sit at Left + 30 on the same Top. Example: tile snapped at Left 130 looks for a
            ' tile at Left 160.
            For c = 1 To 61 ' PARCOURIR TOUS LES TRIANGLES
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Me.Panel1.Controls
                        If (ctrl2.Name = triangle2) Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g side is the one facing the tile, so its key
                                ' ends in "g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle21_5.Left + 30 = ctrl2.Left And triangle21_5.Top = ctrl2.Top Then
                                    ' g side: couleur 1 or 4 is accepted; anything else rejects
                                    ' the whole placement.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds row 2 of the form, and trd1 = 1 makes
                                        ' that row visible.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejecting after a snap has to undo the Enabled = False
                                        ' set by the snap; otherwise the tile would still count as
                                        ' placed in later scans.
                                        triangle21_5.Top = triangle21_2.Top
                                        triangle21_5.Left = triangle21_2.Left
                                        triangle21_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '-------------------------------------------------PARCOURIR TRIANGLE HAUT (si on le colle)------------------------------------------------------------------------------  
        If trg1 = 1 Then
            ' The lower neighbour must sit exactly 53 px further down at the same Left. Example:
            ' tile at Top 200 looks for a placed tile at Top 253.
            For f = 1 To 61 ' PARCOURIR TOUS LES TRIANGLES
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Me.Panel1.Controls
                        If (ctrl3.Name = triangle3) Then
                            If ctrl3.Enabled = False Then
                                ' The h side of the lower tile is checked, with keys ending in
                                ' "h".
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle21_5.Top + 53 = ctrl3.Top And triangle21_5.Left = ctrl3.Left Then
                                    ' h side: couleur 2 or 4 is accepted.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h feeds row 3, and trh1 = 1 makes that row
                                        ' visible.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle21_5.Top = triangle21_2.Top
                                        triangle21_5.Left = triangle21_2.Left
                                        triangle21_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '---------------------------------------------------------------------------------------------------------------------------------------------------------------

        For h = 1 To 61 ' PARCOURIR TOUS LES TRIANGLES
            ' The overlap check uses the odd suffixes 1, 3 and 5. A disabled tile occupying
            ' exactly the same Top and Left means the spot is taken, so the drop is rejected. The
            ' name test excludes triangle21_5 itself, which h = 21, i = 5 produces and which is
            ' disabled after a snap. The check runs even when no snap happened.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Me.Panel1.Controls
                    If (ctrl4.Name = triangle4) Then
                        If ctrl4.Enabled = False Then
                            If triangle21_5.Top = ctrl4.Top And triangle21_5.Left = ctrl4.Left And ctrl4.Name <> "triangle21_5" Then
                                ' Rejection restores Enabled as well as the home position, so a
                                ' tile disabled by the snap returns to the draggable state.
                                triangle21_5.Enabled = True
                                triangle21_5.Top = triangle21_2.Top
                                triangle21_5.Left = triangle21_2.Left
                                triangle21_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' The calculation form opens only when the tile was anchored in this first mode; the
        ' neighbour flags decide which of its three rows are filled.
        If trg1 = 1 Then
            ' A new calculseul is created per placement. Show does not block, so the fields are
            ' filled after the form appears and the handler goes on to the counter update.
            Dim NVCAL As New calculseul
            NVCAL.Show()

            ' operation picks the sign for each row: 1 is +, 2 is −, 3 is x, 4 is :. Any other
            ' value leaves the row's operands and sign untouched.
            If operation = 1 Then
                ' For addition the anchor's number always comes first.
                NVCAL.chiffre1.Text = chiffre2d
                NVCAL.chiffre2.Text = chiffre1g
                NVCAL.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first, so the difference is never
                ' negative. When the two are equal, the tile's own number chiffre1g goes first.
                ' Example: 3 and 7 are shown as 7 − 3.
                If chiffre2d > chiffre1g Then
                    NVCAL.chiffre1.Text = chiffre2d
                    NVCAL.chiffre2.Text = chiffre1g
                Else
                    NVCAL.chiffre1.Text = chiffre1g
                    NVCAL.chiffre2.Text = chiffre2d
                End If
                NVCAL.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize seeds the generator, and Int(2 * Rnd() + 1) yields 1 or 2 because Rnd
                ' is in [0, 1). Example: Rnd = 0.73 gives 2.46, then 2, so the tile's number is
                ' shown first. Multiplication order is thus random.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    NVCAL.chiffre1.Text = chiffre2d
                    NVCAL.chiffre2.Text = chiffre1g
                Else
                    NVCAL.chiffre1.Text = chiffre1g
                    NVCAL.chiffre2.Text = chiffre2d
                End If
                NVCAL.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction, so the dividend is at
                ' least the divisor.
                If chiffre2d > chiffre1g Then
                    NVCAL.chiffre1.Text = chiffre2d
                    NVCAL.chiffre2.Text = chiffre1g
                Else
                    NVCAL.chiffre1.Text = chiffre1g
                    NVCAL.chiffre2.Text = chiffre2d
                End If
                NVCAL.signe1.Text = ":"
            End If


            ' Row 2 pairs the right neighbour's g number with the tile's d number and uses the
            ' same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    NVCAL.chiffre3.Text = chiffre3g
                    NVCAL.chiffre4.Text = chiffre1d
                    NVCAL.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction on row 2: the larger of chiffre3g and chiffre1d comes first, and
                    ' on a tie chiffre1d leads.
                    If chiffre3g > chiffre1d Then
                        NVCAL.chiffre3.Text = chiffre3g
                        NVCAL.chiffre4.Text = chiffre1d
                    Else
                        NVCAL.chiffre3.Text = chiffre1d
                        NVCAL.chiffre4.Text = chiffre3g
                    End If
                    NVCAL.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' A fresh random pick is made for each row, so rows can come out in different
                    ' orders.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        NVCAL.chiffre3.Text = chiffre3g
                        NVCAL.chiffre4.Text = chiffre1d
                    Else
                        NVCAL.chiffre3.Text = chiffre1d
                        NVCAL.chiffre4.Text = chiffre3g
                    End If
                    NVCAL.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        NVCAL.chiffre3.Text = chiffre3g
                        NVCAL.chiffre4.Text = chiffre1d
                    Else
                        NVCAL.chiffre3.Text = chiffre1d
                        NVCAL.chiffre4.Text = chiffre3g
                    End If
                    NVCAL.signe2.Text = ":"
                End If
            End If


            ' Row 3 pairs the lower neighbour's h number with the tile's b number.
            If trh1 = 1 Then
                If operation = 1 Then
                    NVCAL.chiffre5.Text = chiffre4h
                    NVCAL.chiffre6.Text = chiffre1b
                    NVCAL.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' On a tie in row 3, chiffre1b is shown first.
                    If chiffre4h > chiffre1b Then
                        NVCAL.chiffre5.Text = chiffre4h
                        NVCAL.chiffre6.Text = chiffre1b
                    Else
                        NVCAL.chiffre5.Text = chiffre1b
                        NVCAL.chiffre6.Text = chiffre4h
                    End If
                    NVCAL.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        NVCAL.chiffre5.Text = chiffre4h
                        NVCAL.chiffre6.Text = chiffre1b
                    Else
                        NVCAL.chiffre5.Text = chiffre1b
                        NVCAL.chiffre6.Text = chiffre4h
                    End If
                    NVCAL.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        NVCAL.chiffre5.Text = chiffre4h
                        NVCAL.chiffre6.Text = chiffre1b
                    Else
                        NVCAL.chiffre5.Text = chiffre1b
                        NVCAL.chiffre6.Text = chiffre4h
                    End If
                    NVCAL.signe3.Text = ":"
                End If
            End If


            ' A missing right neighbour blanks row 2 with "/" and disables its result box, so no
            ' answer can be typed there.
            If trd1 = 0 Then
                NVCAL.chiffre3.Text = "/"
                NVCAL.chiffre4.Text = "/"
                NVCAL.resultat2.Text = "/"
                NVCAL.resultat2.Enabled = False
            End If
            ' A missing lower neighbour blanks row 3 in the same way.
            If trh1 = 0 Then
                NVCAL.chiffre5.Text = "/"
                NVCAL.chiffre6.Text = "/"
                NVCAL.resultat3.Text = "/"
                NVCAL.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are absent, leaving row 1 as the only
            ' operation.
            If trd1 = 0 And trh1 = 0 Then
                NVCAL.total.Text = "/"
                NVCAL.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled operand gets a "nombrechiffre x" prefix. m1
            ' and m2 are always labelled because row 1 exists whenever the form is shown; the
            ' other pairs only when their row exists.
            If chiffremultiple = 1 Then
                NVCAL.m1.Text = nombrechiffre & " x"
                NVCAL.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    NVCAL.m3.Text = nombrechiffre & " x"
                    NVCAL.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    NVCAL.m5.Text = nombrechiffre & " x"
                    NVCAL.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        '----------------------------------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------------------------------
        '-------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '-------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '-------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '-------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '--------------------------------------------------TOP--------------------------------------------------------------------------------------------------------
        If trg1 = 0 Then
            ' The second mode runs only when the first found no anchor. It mirrors the first: the
            ' tile goes to the left of an anchor, at the anchor's Left − 30 on the same Top.
            For a = 1 To 61 ' PARCOURIR TOUS LES TRIANGLES
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Me.Panel1.Controls
                        If (ctrl.Name = triangle) Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor's g side faces the tile here, so its key ends in "g".
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: anchor at Left 100 gives a target Left of 70. A tile
                                ' dropped at Left 64 gives 64 − 70 = −6, which is inside ±10, so
                                ' it snaps.
                                If triangle21_5.Top - ctrl.Top <= 10 And triangle21_5.Top - ctrl.Top >= -10 And triangle21_5.Left - (ctrl.Left - 30) <= 10 And triangle21_5.Left - (ctrl.Left - 30) >= -10 Then

                                    ' g side: couleur 1 or 4 is accepted; otherwise the tile goes
                                    ' home and the handler exits.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g becomes row 1's anchor number. gauche = 1 is
                                        ' set only in this mode within this handler.
                                        chiffre2g = chiffreg
                                        triangle21_5.Top = ctrl.Top
                                        triangle21_5.Left = ctrl.Left - 30
                                        triangle21_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        ' Like the first mode's rejection, this happens before any
                                        ' disable in the usual case, so Enabled is not touched.
                                        triangle21_5.Top = triangle21_2.Top
                                        triangle21_5.Left = triangle21_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            '-------------------------------------------------PARCOURIR TRIANGLE DROIT------------------------------------------------------------------------------  
            If trg2 = 1 Then
                ' The second horizontal neighbour is now on the left: a placed tile at exactly
                ' Left − 30 on the same Top, whose d side faces the tile.
                For c = 1 To 61 ' PARCOURIR TOUS LES TRIANGLES
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls
                            If (ctrl2.Name = triangle2) Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle21_5.Left - 30 = ctrl2.Left And triangle21_5.Top = ctrl2.Top Then
                                        ' d side: couleur 3 or 4 is accepted; a match fills
                                        ' chiffre3d and sets trd2.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle21_5.Top = triangle21_2.Top
                                            triangle21_5.Left = triangle21_2.Left
                                            triangle21_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            '-------------------------------------------------PARCOURIR TRIANGLE HAUT------------------------------------------------------------------------------  
            If trg2 = 1 Then
                ' The lower-neighbour scan is identical to the first mode's: exactly 53 px down, h
                ' side, couleur 2 or 4, writing chiffre4h.
                For f = 1 To 61 ' PARCOURIR TOUS LES TRIANGLES
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle21_5.Top + 53 = ctrl3.Top And triangle21_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle21_5.Top = triangle21_2.Top
                                            triangle21_5.Left = triangle21_2.Left
                                            triangle21_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '----------------------------------------------------------------------------------------------------------------------------------------------------------


            For h = 1 To 61 ' PARCOURIR TOUS LES TRIANGLES
                ' Same spot-taken check as in the first mode, run after this mode's neighbour
                ' scans.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If ctrl4.Enabled = False Then
                                If triangle21_5.Top = ctrl4.Top And triangle21_5.Left = ctrl4.Left And ctrl4.Name <> "triangle21_5" Then
                                    triangle21_5.Enabled = True
                                    triangle21_5.Top = triangle21_2.Top
                                    triangle21_5.Left = triangle21_2.Left
                                    triangle21_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' The form layout matches the first mode, but row 1 pairs chiffre2g with the tile's d
            ' number, and row 2 pairs chiffre3d with its g number.
            If trg2 = 1 Then
                Dim NVCAL As New calculseul
                NVCAL.Show()

                If operation = 1 Then
                    NVCAL.chiffre1.Text = chiffre2g
                    NVCAL.chiffre2.Text = chiffre1d
                    NVCAL.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction keeps the larger value first; on a tie chiffre1d leads.
                    If chiffre2g > chiffre1d Then
                        NVCAL.chiffre1.Text = chiffre2g
                        NVCAL.chiffre2.Text = chiffre1d
                    Else
                        NVCAL.chiffre1.Text = chiffre1d
                        NVCAL.chiffre2.Text = chiffre2g
                    End If
                    NVCAL.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random operand order for multiplication, drawn the same way as before.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        NVCAL.chiffre1.Text = chiffre2g
                        NVCAL.chiffre2.Text = chiffre1d
                    Else
                        NVCAL.chiffre1.Text = chiffre1d
                        NVCAL.chiffre2.Text = chiffre2g
                    End If
                    NVCAL.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        NVCAL.chiffre1.Text = chiffre2g
                        NVCAL.chiffre2.Text = chiffre1d
                    Else
                        NVCAL.chiffre1.Text = chiffre1d
                        NVCAL.chiffre2.Text = chiffre2g
                    End If
                    NVCAL.signe1.Text = ":"
                End If

                ' Row 2 is filled only if the left-hand neighbour was found with a compatible d
                ' side.
                If trd2 = 1 Then
                    If operation = 1 Then
                        NVCAL.chiffre3.Text = chiffre3d
                        NVCAL.chiffre4.Text = chiffre1g
                        NVCAL.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' On a tie in row 2, the tile's chiffre1g is shown first.
                        If chiffre3d > chiffre1g Then
                            NVCAL.chiffre3.Text = chiffre3d
                            NVCAL.chiffre4.Text = chiffre1g
                        Else
                            NVCAL.chiffre3.Text = chiffre1g
                            NVCAL.chiffre4.Text = chiffre3d
                        End If
                        NVCAL.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            NVCAL.chiffre3.Text = chiffre3d
                            NVCAL.chiffre4.Text = chiffre1g
                        Else
                            NVCAL.chiffre3.Text = chiffre1g
                            NVCAL.chiffre4.Text = chiffre3d
                        End If
                        NVCAL.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            NVCAL.chiffre3.Text = chiffre3d
                            NVCAL.chiffre4.Text = chiffre1g
                        Else
                            NVCAL.chiffre3.Text = chiffre1g
                            NVCAL.chiffre4.Text = chiffre3d
                        End If
                        NVCAL.signe2.Text = ":"
                    End If
                End If


                ' Row 3 is built exactly as in the first mode, from chiffre4h and chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        NVCAL.chiffre5.Text = chiffre4h
                        NVCAL.chiffre6.Text = chiffre1b
                        NVCAL.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            NVCAL.chiffre5.Text = chiffre4h
                            NVCAL.chiffre6.Text = chiffre1b
                        Else
                            NVCAL.chiffre5.Text = chiffre1b
                            NVCAL.chiffre6.Text = chiffre4h
                        End If
                        NVCAL.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            NVCAL.chiffre5.Text = chiffre4h
                            NVCAL.chiffre6.Text = chiffre1b
                        Else
                            NVCAL.chiffre5.Text = chiffre1b
                            NVCAL.chiffre6.Text = chiffre4h
                        End If
                        NVCAL.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            NVCAL.chiffre5.Text = chiffre4h
                            NVCAL.chiffre6.Text = chiffre1b
                        Else
                            NVCAL.chiffre5.Text = chiffre1b
                            NVCAL.chiffre6.Text = chiffre4h
                        End If
                        NVCAL.signe3.Text = ":"
                    End If
                End If


                ' Rows without a neighbour are blanked with "/" and their result boxes disabled.
                If trd2 = 0 Then
                    NVCAL.chiffre3.Text = "/"
                    NVCAL.chiffre4.Text = "/"
                    NVCAL.resultat2.Text = "/"
                    NVCAL.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    NVCAL.chiffre5.Text = "/"
                    NVCAL.chiffre6.Text = "/"
                    NVCAL.resultat3.Text = "/"
                    NVCAL.resultat3.Enabled = False
                End If
                ' With neither extra row, total is disabled and only row 1 remains active.
                If trd2 = 0 And trh2 = 0 Then
                    NVCAL.total.Text = "/"
                    NVCAL.total.Enabled = False
                End If


                ' Operand labels are prefixed only for rows that are actually shown.
                If chiffremultiple = 1 Then
                    NVCAL.m1.Text = nombrechiffre & " x"
                    NVCAL.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        NVCAL.m3.Text = nombrechiffre & " x"
                        NVCAL.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        NVCAL.m5.Text = nombrechiffre & " x"
                        NVCAL.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If


        '-------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '-------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '-------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '-------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '--------------------------------------------------BAS--------------------------------------------------------------------------------------------------------
        If trg1 = 0 And trg2 = 0 Then
            ' The third mode runs only when neither horizontal mode found an anchor. The tile goes
            ' 53 px above the anchor, at Top − 53 with the same Left, and the anchor's h side must
            ' match.
            For a = 1 To 61 ' PARCOURIR TOUS LES TRIANGLES
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Me.Panel1.Controls
                        If (ctrl.Name = triangle) Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The h side key is built for every placed candidate before the
                                ' distance test.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The target Top is the anchor's Top − 53, so the test is tile.Top
                                ' − (anchor.Top − 53) within ±10. Example: anchor Top 300, tile at
                                ' 250 gives 250 − 300 + 53 = 3, so it snaps to Top 247.
                                If triangle21_5.Top - ctrl.Top + 53 <= 10 And triangle21_5.Top - ctrl.Top + 53 >= -10 And triangle21_5.Left - ctrl.Left <= 10 And triangle21_5.Left - ctrl.Left >= -10 Then

                                    ' h side: couleur 2 or 4 is accepted.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h becomes row 1's anchor number, paired with the
                                        ' tile's b number.
                                        chiffre2h = chiffreh
                                        triangle21_5.Top = ctrl.Top - 53
                                        triangle21_5.Left = ctrl.Left
                                        triangle21_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle21_5.Top = triangle21_2.Top
                                        triangle21_5.Left = triangle21_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            '-------------------------------------------------PARCOURIR TRIANGLE GAUCHE------------------------------------------------------------------------------  
            If trg3 = 1 Then
                ' A placed tile exactly 30 px to the left on the same Top is checked on its d
                ' side; a match stores chiffre3d and sets trd3.
                For c = 1 To 61 ' PARCOURIR TOUS LES TRIANGLES
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls
                            If (ctrl2.Name = triangle2) Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle21_5.Left - 30 = ctrl2.Left And triangle21_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle21_5.Top = triangle21_2.Top
                                            triangle21_5.Left = triangle21_2.Left
                                            triangle21_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            '-------------------------------------------------PARCOURIR TRIANGLE DROIT------------------------------------------------------------------------------  
            If trg3 = 1 Then
                ' A placed tile exactly 30 px to the right is checked on its g side; a match
                ' stores chiffre3g and also sets trd3.
                For f = 1 To 61 ' PARCOURIR TOUS LES TRIANGLES
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle21_5.Left + 30 = ctrl3.Left And triangle21_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle21_5.Top = triangle21_2.Top
                                            triangle21_5.Left = triangle21_2.Left
                                            triangle21_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same spot-taken check, run after this mode's neighbour scans.
            For h = 1 To 61 ' PARCOURIR TOUS LES TRIANGLES
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If ctrl4.Enabled = False Then
                                If triangle21_5.Top = ctrl4.Top And triangle21_5.Left = ctrl4.Left And ctrl4.Name <> "triangle21_5" Then
                                    triangle21_5.Enabled = True
                                    triangle21_5.Top = triangle21_2.Top
                                    triangle21_5.Left = triangle21_2.Left
                                    triangle21_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Row 1 here pairs the anchor's h number chiffre2h with the tile's b number chiffre1b.
            If trg3 = 1 Then
                Dim NVCAL As New calculseul
                NVCAL.Show()

                If operation = 1 Then
                    NVCAL.chiffre1.Text = chiffre2h
                    NVCAL.chiffre2.Text = chiffre1b
                    NVCAL.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' On a tie, chiffre1b is shown first.
                    If chiffre2h > chiffre1b Then
                        NVCAL.chiffre1.Text = chiffre2h
                        NVCAL.chiffre2.Text = chiffre1b
                    Else
                        NVCAL.chiffre1.Text = chiffre1b
                        NVCAL.chiffre2.Text = chiffre2h
                    End If
                    NVCAL.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        NVCAL.chiffre1.Text = chiffre2h
                        NVCAL.chiffre2.Text = chiffre1b
                    Else
                        NVCAL.chiffre1.Text = chiffre1b
                        NVCAL.chiffre2.Text = chiffre2h
                    End If
                    NVCAL.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        NVCAL.chiffre1.Text = chiffre2h
                        NVCAL.chiffre2.Text = chiffre1b
                    Else
                        NVCAL.chiffre1.Text = chiffre1b
                        NVCAL.chiffre2.Text = chiffre2h
                    End If
                    NVCAL.signe1.Text = ":"
                End If


                ' Row 2 is filled from chiffre3d and chiffre1g when trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        NVCAL.chiffre3.Text = chiffre3d
                        NVCAL.chiffre4.Text = chiffre1g
                        NVCAL.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' The larger value goes first for subtraction and division; on a tie
                        ' chiffre1g leads.
                        If chiffre3d > chiffre1g Then
                            NVCAL.chiffre3.Text = chiffre3d
                            NVCAL.chiffre4.Text = chiffre1g
                        Else
                            NVCAL.chiffre3.Text = chiffre1g
                            NVCAL.chiffre4.Text = chiffre3d
                        End If
                        NVCAL.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            NVCAL.chiffre3.Text = chiffre3d
                            NVCAL.chiffre4.Text = chiffre1g
                        Else
                            NVCAL.chiffre3.Text = chiffre1g
                            NVCAL.chiffre4.Text = chiffre3d
                        End If
                        NVCAL.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            NVCAL.chiffre3.Text = chiffre3d
                            NVCAL.chiffre4.Text = chiffre1g
                        Else
                            NVCAL.chiffre3.Text = chiffre1g
                            NVCAL.chiffre4.Text = chiffre3d
                        End If
                        NVCAL.signe2.Text = ":"
                    End If
                End If

                ' Row 3 is filled when trh3 is 1, using chiffre4h and chiffre1b.
                If trh3 = 1 Then
                    If operation = 1 Then
                        NVCAL.chiffre5.Text = chiffre4h
                        NVCAL.chiffre6.Text = chiffre1b
                        NVCAL.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            NVCAL.chiffre5.Text = chiffre4h
                            NVCAL.chiffre6.Text = chiffre1b
                        Else
                            NVCAL.chiffre5.Text = chiffre1b
                            NVCAL.chiffre6.Text = chiffre4h
                        End If
                        NVCAL.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            NVCAL.chiffre5.Text = chiffre4h
                            NVCAL.chiffre6.Text = chiffre1b
                        Else
                            NVCAL.chiffre5.Text = chiffre1b
                            NVCAL.chiffre6.Text = chiffre4h
                        End If
                        NVCAL.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            NVCAL.chiffre5.Text = chiffre4h
                            NVCAL.chiffre6.Text = chiffre1b
                        Else
                            NVCAL.chiffre5.Text = chiffre1b
                            NVCAL.chiffre6.Text = chiffre4h
                        End If
                        NVCAL.signe3.Text = ":"
                    End If
                End If

                '----------------------------------------------------------------------------------
                If trd3 = 0 Then
                    ' Blank rows get "/" and disabled result boxes, as in the other modes.
                    NVCAL.chiffre3.Text = "/"
                    NVCAL.chiffre4.Text = "/"
                    NVCAL.resultat2.Text = "/"
                    NVCAL.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    NVCAL.chiffre5.Text = "/"
                    NVCAL.chiffre6.Text = "/"
                    NVCAL.resultat3.Text = "/"
                    NVCAL.resultat3.Enabled = False
                End If
                ' total is disabled when both extra rows are blank.
                If trd3 = 0 And trh3 = 0 Then
                    NVCAL.total.Text = "/"
                    NVCAL.total.Enabled = False
                End If


                ' Operand labels are prefixed as in the other modes, only for rows that are shown.
                If chiffremultiple = 1 Then
                    NVCAL.m1.Text = nombrechiffre & " x"
                    NVCAL.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        NVCAL.m3.Text = nombrechiffre & " x"
                        NVCAL.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        NVCAL.m5.Text = nombrechiffre & " x"
                        NVCAL.m6.Text = nombrechiffre & " x"
                    End If
                End If
                '----------------------------------------------------------------------------------
            End If
        End If


        ' The modes are mutually exclusive: the second needs trg1 = 0 and the third needs trg1 =
        ' trg2 = 0. compteurtriangle therefore grows by at most one per mouse-up, and every
        ' rejecting Exit Sub bypasses this step.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            ' compteur shows the running count of placed tiles.
            compteur.Text = compteurtriangle
        End If

        ' With no anchor at all the tile returns home. Enabled needs no reset, since it is only
        ' set to False alongside a trg flag.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle21_5.Top = triangle21_2.Top
            triangle21_5.Left = triangle21_2.Left
        End If
    End Sub
End Class
