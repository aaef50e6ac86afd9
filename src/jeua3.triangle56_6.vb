' Handles the release of the draggable piece triangle56_6 on Panel1 by trying to snap it beside an
' already placed (disabled) piece: first 30 pixels to its right, then 30 pixels to its left, then
' 53 pixels below it. A spot is kept only if the colour code for the touching side is in an
' allowed set; each snap then checks the piece's other sides for more placed neighbours and
' records their numbers. If the drop stands, a calculseul form opens with one calculation row per
' touching pair, and the placement counter rises. Any rejection moves the piece back to
' triangle56_1's position and leaves the handler. Data passes through form-level fields: couleur1
' and chiffre name a side for couleur_triangle and chiffrage, and the code then reads couleur and
' chiffred, chiffreg or chiffreb.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle56_6. Everything it decides lives in form-level
    ''' fields rather than locals, so values left by the previous drop would carry into this one
    ''' without the reset further down.
    ''' </summary>
    Private Sub triangle56_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle56_6.MouseUpEvent
        ' Right-click hides this variant and shows triangle56_1 in front. The handler returns after
        ' the swap, so the checks below do not run.
        If e.button = 2 Then
            triangle56_6.Visible = False
            triangle56_1.Visible = True
            triangle56_1.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only a left release clears the drag flag. Any button other than right, which has
            ' already returned, still goes through the snapping logic below.
            _mouseDown = False
        End If

        ' trg1, trg2 and trg3 record which placement mode succeeded: right of a partner, left of a
        ' partner, or below one. The trd and trh flags record extra neighbours for that mode. All
        ' nine must start at 0, because later blocks test them to choose which checks run and
        ' which form rows are filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own numbers for its g, d and h sides. Each is the fixed second
        ' operand in its rows; for example, a partner value in chiffre2d is always paired with
        ' chiffre1g.
        chiffre1g = 3
        chiffre1d = 2
        chiffre1h = 4

        ' Mode 1 places the piece 30 pixels to the right of a placed piece at the same Top. Only
        ' odd suffixes 1, 3 and 5 are scanned, and 61 is the highest piece number searched.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2 'case
                ' Builds a name such as "triangle12_3" and looks it up among Panel1's controls.
                ' Names with no control never match, so gaps in the numbering cost nothing but
                ' time.
                triangle = "triangle" & a & "_" & b
                ' Each of the 183 candidate names (61 numbers by 3 suffixes) causes a full pass
                ' over Panel1.Controls.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed, since a successful snap
                        ' disables the piece. The Top test stops drops at or near socle1 from
                        ' snapping. For example, with socle1.Top at 500 and triangle1_1.Height at
                        ' 53, the piece's Top must be under 447.
                        If ctrl.Enabled = False And triangle56_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", and the
                            ' length 12 only has to reach past the end. "triangle12_3" gives
                            ' "12_3", so couleur1 becomes "coul12_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The colour code is looked up for every placed candidate, including
                            ' ones too far away to snap. The code reads couleur after this call.
                            couleur_triangle()
                            ' The window is 10 pixels either way around the target spot: same Top,
                            ' and Left 30 past the candidate. For example, with a candidate at Top
                            ' 200 and Left 100, a drop at Top 207 and Left 138 differs by 7 and 8,
                            ' so the piece snaps to Top 200, Left 130.
                            If triangle56_6.Top - ctrl.Top <= 10 And triangle56_6.Top - ctrl.Top >= -10 And triangle56_6.Left - (ctrl.Left + 30) <= 10 And triangle56_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' For a d-suffixed entry every code from 1 to 4 is accepted. Any
                                ' other value rejects the whole drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads chiffre, and the code then takes the number
                                    ' from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping writes exact coordinates. The neighbour checks
                                    ' below compare by exact equality, with no tolerance, so they
                                    ' only find pieces that were placed at exact offsets.
                                    triangle56_6.Top = ctrl.Top
                                    triangle56_6.Left = ctrl.Left + 30
                                    ' Disabling is what the scans in this handler test to tell a
                                    ' placed piece from a loose one.
                                    triangle56_6.Enabled = False
                                    ' Once trg1 is set, modes 2 and 3 are skipped and the mode 1
                                    ' form is built further down.
                                    trg1 = 1
                                Else
                                    ' A colour mismatch sends the piece back to triangle56_1's
                                    ' position and ends the handler, so no form opens and the
                                    ' counter stays the same.
                                    triangle56_6.Top = triangle56_1.Top
                                    triangle56_6.Left = triangle56_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The next two scans run only after a mode 1 snap, because they need the piece's final
        ' coordinates.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                ' Looks for a placed piece exactly 30 pixels to the right at the same Top.
                For d = 1 To 5 Step 2 'droite
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's name is built the same way, this time with
                                ' suffix g.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The match must be exact: a neighbour one pixel off is simply not
                                ' counted, and the drop stands without that row.
                                If triangle56_6.Left + 30 = ctrl2.Left And triangle56_6.Top = ctrl2.Top Then
                                    ' The g suffix accepts only codes 2 and 4, a narrower set than
                                    ' the 1 to 4 allowed for d. A mismatch here undoes the snap,
                                    ' re-enables the piece and leaves, even though the first match
                                    ' was valid.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Stored for the form's second row, where it is paired
                                        ' with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle56_6.Top = triangle56_1.Top
                                        triangle56_6.Left = triangle56_1.Left
                                        triangle56_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Looks for a placed piece exactly 53 pixels higher at the same Left. 53 is the same
        ' vertical step that mode 3 uses for placing below.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2 'bas
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' This neighbour is looked up by its b-suffixed name.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle56_6.Top - 53 = ctrl3.Top And triangle56_6.Left = ctrl3.Left Then
                                    ' The b suffix accepts only codes 3 and 4. Any other code
                                    ' undoes the whole drop, as for the g check.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' Stored for the form's third row, where it is paired with
                                        ' chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle56_6.Top = triangle56_1.Top
                                        triangle56_6.Left = triangle56_1.Left
                                        triangle56_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This runs whether or not mode 1 snapped. If any placed piece with an even suffix (2, 4
        ' or 6) sits on exactly the same coordinates, the drop is undone. When trg1 is 0, leaving
        ' here also skips modes 2 and 3.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2 'origine
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops the piece from matching itself. triangle56_6 has
                            ' suffix 6 and may be disabled by now.
                            If triangle56_6.Top = ctrl4.Top And triangle56_6.Left = ctrl4.Left And Not (ctrl4.Name = "triangle56_6") Then
                                ' The piece ends up enabled at triangle56_1's position, and no
                                ' form or counter update follows.
                                triangle56_6.Enabled = True
                                triangle56_6.Top = triangle56_1.Top
                                triangle56_6.Left = triangle56_1.Left
                                triangle56_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' One calculseul form is opened per successful drop. Row 1 holds the snap partner, and
        ' rows 2 and 3 hold the extra neighbours.
        If trg1 = 1 Then
            ' A fresh instance is created on every drop and shown without waiting, so several of
            ' these forms can be open at once.
            Dim calculg As New calculseul
            calculg.Show()
            ' operation chooses the sign: 1 for addition, 2 for subtraction, 3 for multiplication
            ' and 4 for division. Any other value leaves the row's operands and sign as the form
            ' set them.
            If operation = 1 Then
                calculg.chiffre1.Text = chiffre2d
                calculg.chiffre2.Text = chiffre1g
                calculg.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' For subtraction the greater operand goes first. For example, chiffre2d of 1
                    ' and chiffre1g of 3 give "3 - 1". Equal values take the Else branch, which
                    ' gives the same display.
                    If chiffre2d > chiffre1g Then
                        calculg.chiffre1.Text = chiffre2d
                        calculg.chiffre2.Text = chiffre1g
                    Else
                        calculg.chiffre1.Text = chiffre1g
                        calculg.chiffre2.Text = chiffre2d
                    End If
                    calculg.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        Randomize()
                        ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int
                        ' yields 1 or 2. For example, Rnd 0.7 gives 2.4, so mul is 2. The order of
                        ' the multiplication operands is therefore random.
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculg.chiffre1.Text = chiffre2d
                            calculg.chiffre2.Text = chiffre1g
                        Else
                            calculg.chiffre1.Text = chiffre1g
                            calculg.chiffre2.Text = chiffre2d
                        End If
                        calculg.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division uses the same greater-first order as subtraction.
                            If chiffre2d > chiffre1g Then
                                calculg.chiffre1.Text = chiffre2d
                                calculg.chiffre2.Text = chiffre1g
                            Else
                                calculg.chiffre1.Text = chiffre1g
                                calculg.chiffre2.Text = chiffre2d
                            End If
                            calculg.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Row 2 is filled only when the right-hand neighbour was found. Otherwise the block
            ' further down blanks it.
            If trd1 = 1 Then
                If operation = 1 Then
                    ' Pairs the neighbour's g value with this piece's d value, chiffre1d.
                    calculg.chiffre3.Text = chiffre3g
                    calculg.chiffre4.Text = chiffre1d
                    calculg.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calculg.chiffre3.Text = chiffre3g
                            calculg.chiffre4.Text = chiffre1d
                        Else
                            calculg.chiffre3.Text = chiffre1d
                            calculg.chiffre4.Text = chiffre3g
                        End If
                        calculg.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calculg.chiffre3.Text = chiffre3g
                                calculg.chiffre4.Text = chiffre1d
                            Else
                                calculg.chiffre3.Text = chiffre1d
                                calculg.chiffre4.Text = chiffre3g
                            End If
                            calculg.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    calculg.chiffre3.Text = chiffre3g
                                    calculg.chiffre4.Text = chiffre1d
                                Else
                                    calculg.chiffre3.Text = chiffre1d
                                    calculg.chiffre4.Text = chiffre3g
                                End If
                                calculg.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' Row 3 pairs the upper neighbour's value, chiffre4b, with this piece's chiffre1h. It
            ' follows the same four sign rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculg.chiffre5.Text = chiffre4b
                    calculg.chiffre6.Text = chiffre1h
                    calculg.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculg.chiffre5.Text = chiffre4b
                            calculg.chiffre6.Text = chiffre1h
                        Else
                            calculg.chiffre5.Text = chiffre1h
                            calculg.chiffre6.Text = chiffre4b
                        End If
                        calculg.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calculg.chiffre5.Text = chiffre4b
                                calculg.chiffre6.Text = chiffre1h
                            Else
                                calculg.chiffre5.Text = chiffre1h
                                calculg.chiffre6.Text = chiffre4b
                            End If
                            calculg.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    calculg.chiffre5.Text = chiffre4b
                                    calculg.chiffre6.Text = chiffre1h
                                Else
                                    calculg.chiffre5.Text = chiffre1h
                                    calculg.chiffre6.Text = chiffre4b
                                End If
                                calculg.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' A row with no neighbour shows "/" in both operands and in its result. The result box
            ' is also disabled, so it cannot be filled in.
            If trd1 = 0 Then
                calculg.chiffre3.Text = "/"
                calculg.chiffre4.Text = "/"
                calculg.resultat2.Text = "/"
                calculg.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculg.chiffre5.Text = "/"
                calculg.chiffre6.Text = "/"
                calculg.resultat3.Text = "/"
                calculg.resultat3.Enabled = False
            End If
            ' When only row 1 is in use, the total is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calculg.total.Text = "/"
                calculg.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active operand label gets nombrechiffre followed by
            ' " x". Blanked rows get no prefix.
            If chiffremultiple = 1 Then
                calculg.m1.Text = nombrechiffre & " x"
                calculg.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculg.m3.Text = nombrechiffre & " x"
                    calculg.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculg.m5.Text = nombrechiffre & " x"
                    calculg.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Mode 2 runs only if mode 1 did not snap. It places the piece 30 pixels to the left of a
        ' placed piece, targeting ctrl.Left - 30.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2 'case gauche
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle56_6.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the candidate's g-suffixed entry is the touching one.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This is the mode 1 window mirrored. For a candidate at Left 100
                                ' the target is Left 70, so a drop at Left 63 (difference -7)
                                ' still snaps.
                                If triangle56_6.Top - ctrl.Top <= 10 And triangle56_6.Top - ctrl.Top >= -10 And triangle56_6.Left - (ctrl.Left - 30) <= 10 And triangle56_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Because the touching entry is g, only codes 2 and 4 pass.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle56_6.Top = ctrl.Top
                                        triangle56_6.Left = ctrl.Left - 30
                                        triangle56_6.Enabled = False
                                        trg2 = 1
                                        ' Within this handler, gauche is set only here and is not
                                        ' part of the reset at the top.
                                        gauche = 1
                                    Else
                                        ' A mismatch here ends the handler before mode 3 can be
                                        ' tried.
                                        triangle56_6.Top = triangle56_1.Top
                                        triangle56_6.Left = triangle56_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the piece now left of its partner, this check looks exactly 30 pixels to the
            ' left of the piece at the same Top. It reads the d-suffixed entry, which accepts
            ' codes 1 to 4.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2 'droite
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle56_6.Left - 30 = ctrl2.Left And triangle56_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is paired with chiffre1g in row 2.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle56_6.Top = triangle56_1.Top
                                            triangle56_6.Left = triangle56_1.Left
                                            triangle56_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The check above the piece is the same as in mode 1: exactly 53 pixels higher at the
            ' same Left, b suffix, codes 3 or 4, feeding chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2 'bas
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle56_6.Top - 53 = ctrl3.Top And triangle56_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle56_6.Top = triangle56_1.Top
                                            triangle56_6.Left = triangle56_1.Left
                                            triangle56_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same even-suffix overlap check as after mode 1. It runs even if mode 2
            ' did not snap, and leaving here also skips mode 3.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2 'origine
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle56_6.Top = ctrl4.Top And triangle56_6.Left = ctrl4.Left And Not (ctrl4.Name = "triangle56_6") Then
                                    triangle56_6.Enabled = True
                                    triangle56_6.Top = triangle56_1.Top
                                    triangle56_6.Left = triangle56_1.Left
                                    triangle56_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form layout is the same as in mode 1, except that row 1 pairs the partner's g
            ' value, chiffre2g, with chiffre1d.
            If trg2 = 1 Then
                Dim calculd As New calculseul
                calculd.Show()
                If operation = 1 Then
                    calculd.chiffre1.Text = chiffre2g
                    calculd.chiffre2.Text = chiffre1d
                    calculd.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' As before, subtraction and division put the greater operand first, and
                        ' multiplication draws a random order.
                        If chiffre2g > chiffre1d Then
                            calculd.chiffre1.Text = chiffre2g
                            calculd.chiffre2.Text = chiffre1d
                        Else
                            calculd.chiffre1.Text = chiffre1d
                            calculd.chiffre2.Text = chiffre2g
                        End If
                        calculd.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calculd.chiffre1.Text = chiffre2g
                                calculd.chiffre2.Text = chiffre1d
                            Else
                                calculd.chiffre1.Text = chiffre1d
                                calculd.chiffre2.Text = chiffre2g
                            End If
                            calculd.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calculd.chiffre1.Text = chiffre2g
                                    calculd.chiffre2.Text = chiffre1d
                                Else
                                    calculd.chiffre1.Text = chiffre1d
                                    calculd.chiffre2.Text = chiffre2g
                                End If
                                calculd.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 pairs the left neighbour's d value, chiffre3d, with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculd.chiffre3.Text = chiffre3d
                        calculd.chiffre4.Text = chiffre1g
                        calculd.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculd.chiffre3.Text = chiffre3d
                                calculd.chiffre4.Text = chiffre1g
                            Else
                                calculd.chiffre3.Text = chiffre1g
                                calculd.chiffre4.Text = chiffre3d
                            End If
                            calculd.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calculd.chiffre3.Text = chiffre3d
                                    calculd.chiffre4.Text = chiffre1g
                                Else
                                    calculd.chiffre3.Text = chiffre1g
                                    calculd.chiffre4.Text = chiffre3d
                                End If
                                calculd.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculd.chiffre3.Text = chiffre3d
                                        calculd.chiffre4.Text = chiffre1g
                                    Else
                                        calculd.chiffre3.Text = chiffre1g
                                        calculd.chiffre4.Text = chiffre3d
                                    End If
                                    calculd.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 matches mode 1's third row, because the check above the piece is the same.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculd.chiffre5.Text = chiffre4b
                        calculd.chiffre6.Text = chiffre1h
                        calculd.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calculd.chiffre5.Text = chiffre4b
                                calculd.chiffre6.Text = chiffre1h
                            Else
                                calculd.chiffre5.Text = chiffre1h
                                calculd.chiffre6.Text = chiffre4b
                            End If
                            calculd.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calculd.chiffre5.Text = chiffre4b
                                    calculd.chiffre6.Text = chiffre1h
                                Else
                                    calculd.chiffre5.Text = chiffre1h
                                    calculd.chiffre6.Text = chiffre4b
                                End If
                                calculd.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        calculd.chiffre5.Text = chiffre4b
                                        calculd.chiffre6.Text = chiffre1h
                                    Else
                                        calculd.chiffre5.Text = chiffre1h
                                        calculd.chiffre6.Text = chiffre4b
                                    End If
                                    calculd.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' The rules for blanking and disabling rows match mode 1's.
                If trd2 = 0 Then
                    calculd.chiffre3.Text = "/"
                    calculd.chiffre4.Text = "/"
                    calculd.resultat2.Text = "/"
                    calculd.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculd.chiffre5.Text = "/"
                    calculd.chiffre6.Text = "/"
                    calculd.resultat3.Text = "/"
                    calculd.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculd.total.Text = "/"
                    calculd.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule as in mode 1.
                If chiffremultiple = 1 Then
                    calculd.m1.Text = nombrechiffre & " x"
                    calculd.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculd.m3.Text = nombrechiffre & " x"
                        calculd.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculd.m5.Text = nombrechiffre & " x"
                        calculd.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Mode 3 runs only if neither side mode snapped. It places the piece 53 pixels below a
        ' placed piece, at the same Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2 'case bas
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same height guard against socle1 applies here.
                            If ctrl.Enabled = False And triangle56_6.Top < socle1.Top - triangle1_1.Height Then
                                ' In this mode the partner's b-suffixed entry is the touching one.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target is ctrl.Top + 53. For example, with a candidate at
                                ' Top 200 and Left 100, a drop at Top 258 and Left 96 gives 258 -
                                ' 200 - 53 = 5 and 96 - 100 = -4. Both are within 10, so the piece
                                ' snaps to Top 253, Left 100.
                                If triangle56_6.Top - ctrl.Top - 53 <= 10 And triangle56_6.Top - ctrl.Top - 53 >= -10 And triangle56_6.Left - ctrl.Left <= 10 And triangle56_6.Left - ctrl.Left >= -10 Then
                                    ' Only codes 3 and 4 are accepted for the b entry.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b is paired with chiffre1h in row 1.
                                        chiffre2b = chiffreb
                                        triangle56_6.Top = ctrl.Top + 53
                                        triangle56_6.Left = ctrl.Left
                                        triangle56_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle56_6.Top = triangle56_1.Top
                                        triangle56_6.Left = triangle56_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for an extra neighbour exactly 30 pixels to the left at the same Top. Its d
            ' entry accepts codes 1 to 4 and feeds chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2 'droite
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle56_6.Left - 30 = ctrl2.Left And triangle56_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle56_6.Top = triangle56_1.Top
                                            triangle56_6.Left = triangle56_1.Left
                                            triangle56_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Looks for an extra neighbour exactly 30 pixels to the right at the same Top. Its g
            ' entry accepts codes 2 or 4 and feeds chiffre4g. Mode 3 has no check above the piece,
            ' because that spot holds the partner.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2 'gauche
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle56_6.Left + 30 = ctrl3.Left And triangle56_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle56_6.Top = triangle56_1.Top
                                            triangle56_6.Left = triangle56_1.Left
                                            triangle56_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same even-suffix overlap check used after the other two modes.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2 'origine
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle56_6.Top = ctrl4.Top And triangle56_6.Left = ctrl4.Left And Not (ctrl4.Name = "triangle56_6") Then
                                    triangle56_6.Enabled = True
                                    triangle56_6.Top = triangle56_1.Top
                                    triangle56_6.Left = triangle56_1.Left
                                    triangle56_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Mode 3's form puts chiffre2b with chiffre1h in row 1, chiffre3d with chiffre1g in
            ' row 2, and chiffre4g with chiffre1d in row 3.
            If trg3 = 1 Then
                Dim calculh As New calculseul
                calculh.Show()
                If operation = 1 Then
                    calculh.chiffre1.Text = chiffre2b
                    calculh.chiffre2.Text = chiffre1h
                    calculh.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            calculh.chiffre1.Text = chiffre2b
                            calculh.chiffre2.Text = chiffre1h
                        Else
                            calculh.chiffre1.Text = chiffre1h
                            calculh.chiffre2.Text = chiffre2b
                        End If
                        calculh.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            ' The random operand order works as in the earlier modes.
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calculh.chiffre1.Text = chiffre2b
                                calculh.chiffre2.Text = chiffre1h
                            Else
                                calculh.chiffre1.Text = chiffre1h
                                calculh.chiffre2.Text = chiffre2b
                            End If
                            calculh.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calculh.chiffre1.Text = chiffre2b
                                    calculh.chiffre2.Text = chiffre1h
                                Else
                                    calculh.chiffre1.Text = chiffre1h
                                    calculh.chiffre2.Text = chiffre2b
                                End If
                                calculh.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculh.chiffre3.Text = chiffre3d
                        calculh.chiffre4.Text = chiffre1g
                        calculh.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculh.chiffre3.Text = chiffre3d
                                calculh.chiffre4.Text = chiffre1g
                            Else
                                calculh.chiffre3.Text = chiffre1g
                                calculh.chiffre4.Text = chiffre3d
                            End If
                            calculh.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calculh.chiffre3.Text = chiffre3d
                                    calculh.chiffre4.Text = chiffre1g
                                Else
                                    calculh.chiffre3.Text = chiffre1g
                                    calculh.chiffre4.Text = chiffre3d
                                End If
                                calculh.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculh.chiffre3.Text = chiffre3d
                                        calculh.chiffre4.Text = chiffre1g
                                    Else
                                        calculh.chiffre3.Text = chiffre1g
                                        calculh.chiffre4.Text = chiffre3d
                                    End If
                                    calculh.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculh.chiffre5.Text = chiffre4g
                        calculh.chiffre6.Text = chiffre1d
                        calculh.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            ' Subtraction again puts the greater of chiffre4g and chiffre1d first.
                            If chiffre4g > chiffre1d Then
                                calculh.chiffre5.Text = chiffre4g
                                calculh.chiffre6.Text = chiffre1d
                            Else
                                calculh.chiffre5.Text = chiffre1d
                                calculh.chiffre6.Text = chiffre4g
                            End If
                            calculh.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calculh.chiffre5.Text = chiffre4g
                                    calculh.chiffre6.Text = chiffre1d
                                Else
                                    calculh.chiffre5.Text = chiffre1d
                                    calculh.chiffre6.Text = chiffre4g
                                End If
                                calculh.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        calculh.chiffre5.Text = chiffre4g
                                        calculh.chiffre6.Text = chiffre1d
                                    Else
                                        calculh.chiffre5.Text = chiffre1d
                                        calculh.chiffre6.Text = chiffre4g
                                    End If
                                    calculh.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' The rules for blanking and disabling rows are the same as in the other modes.
                If trd3 = 0 Then
                    calculh.chiffre3.Text = "/"
                    calculh.chiffre4.Text = "/"
                    calculh.resultat2.Text = "/"
                    calculh.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculh.chiffre5.Text = "/"
                    calculh.chiffre6.Text = "/"
                    calculh.resultat3.Text = "/"
                    calculh.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculh.total.Text = "/"
                    calculh.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule as in the other modes.
                If chiffremultiple = 1 Then
                    calculh.m1.Text = nombrechiffre & " x"
                    calculh.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculh.m3.Text = nombrechiffre & " x"
                        calculh.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculh.m5.Text = nombrechiffre & " x"
                        calculh.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' No mode snapped, for example because the drop was more than 10 pixels from every target
        ' spot or low enough to fail the height guard. The piece returns to triangle56_1's
        ' position, and its Enabled state is not touched here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle56_6.Top = triangle56_1.Top
            triangle56_6.Left = triangle56_1.Left
        End If

        'compteur
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Counts successful drops. This line is reached only when no Exit Sub fired, so undone
            ' drops are never counted; compteur shows the new total.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
