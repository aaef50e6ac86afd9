' Handles the mouse release on the board piece triangle46_4: the right button swaps it for
' triangle46_5, and any other release tries three layouts in turn to attach it to a piece already
' placed. Each layout looks for a placed odd-numbered piece within 10 pixels of a fixed offset,
' snaps to it and disables the piece, then looks for exact-position neighbours on its two other
' sides. Any colour code that does not fit, or an even-numbered piece on the same spot, sends the
' piece back to triangle46_1's position. Colour codes and values arrive through fields rather than
' arguments: couleur1 is set before couleur_triangle and couleur read after it, and chiffre is set
' before chiffrage and chiffreg, chiffred or chiffreb read after it. On success a calculseul form
' opens with one arithmetic row per matched side, and compteurtriangle goes up.
Imports System.Runtime.InteropServices
Imports System.Threading.Thread
Imports AxTransPicture
Imports System.Media
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every piece and value used here lives in fields declared outside this method, so results of
    ''' couleur_triangle and chiffrage pass through them, and the nine match flags are cleared below
    ''' before any search so that an earlier release cannot leave one set.
    ''' </summary>
    Private Sub triangle46_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle46_4.MouseUpEvent
        ' Button 2 swaps the piece for triangle46_5. The handler leaves here, so the placement
        ' checks below do not run for triangle46_4.
        If e.button = 2 Then
            triangle46_4.Visible = False
            triangle46_5.Visible = True
            ' BringToFront places triangle46_5 above the other controls in its container, so it is
            ' not hidden behind pieces already on the board.
            triangle46_5.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown; a release with any button other than 1 or 2 still runs
        ' the placement checks with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Three flags per layout: trg marks that the anchor piece was found, and trd and trh mark
        ' the two extra sides that matched. Each flag decides later whether a row of the
        ' calculation form is filled or shown as '/'.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This piece's own values, one per side; each is paired with the value read from a
        ' neighbour's facing side. Example: in layout 1, chiffre1g = 6 faces the anchor's d side
        ' and forms row 1.
        chiffre1g = 6
        chiffre1d = 2
        chiffre1h = 3
        ' Layout 1 tries to hang the piece 30 px to the right of a placed piece. Only odd suffixes
        ' are tried (b = 1, 3, 5), which gives 183 candidate names, and each name triggers a full
        ' scan of Panel1.Controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Names are built rather than stored, so a control whose number falls outside 1 to
                ' 61 or whose suffix is even is never considered as an anchor.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is how a piece is marked as placed. The Top bound lets
                        ' anchoring happen only while this piece is above a line one triangle1_1
                        ' height over socle1's top; lower down no layout can anchor and the piece
                        ' is sent back at the end.
                        If ctrl.Enabled = False And triangle46_4.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives couleur1 = "coul12_3d". couleur_triangle runs for
                            ' every placed candidate before the distance test, and its answer is
                            ' read from couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window of plus or minus 10 px around the spot 30 px right of
                            ' the candidate at the same Top. Example: a candidate at Left 200, Top
                            ' 100 and the piece at Left 236, Top 95 give 6 and -5, both inside, so
                            ' the piece moves to Left 230, Top 100.
                            If triangle46_4.Top - ctrl.Top <= 10 And triangle46_4.Top - ctrl.Top >= -10 And triangle46_4.Left - (ctrl.Left + 30) <= 10 And triangle46_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only codes 2 or 4 on the candidate's d side accept this piece;
                                ' any other code inside the window aborts the whole release and
                                ' skips the later layouts, the form and the counter.
                                If couleur = 2 Or couleur = 4 Then

                                    ' chiffrage works on the name held in chiffre; the value for
                                    ' the d side is then taken from chiffred and kept in chiffre2d
                                    ' for row 1 of the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The snap sets the position exactly, and the neighbour tests
                                    ' below depend on this because they compare coordinates with =
                                    ' and no tolerance.
                                    triangle46_4.Top = ctrl.Top
                                    triangle46_4.Left = ctrl.Left + 30

                                    ' Disabling marks this piece as placed, the same flag the
                                    ' other loops test on other pieces; this is why the overlap
                                    ' check has to exclude triangle46_4 by name.
                                    triangle46_4.Enabled = False
                                    trg1 = 1

                                Else
                                    ' The return point for every rejection in this handler is
                                    ' triangle46_1's current position.
                                    triangle46_4.Top = triangle46_1.Top
                                    triangle46_4.Left = triangle46_1.Left
                                    Exit Sub

                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next

        ' Right-hand neighbour: a placed odd piece exactly 30 px to the right at the same Top. Its
        ' g code may be 1, 2, 3 or 4, and anything else rejects the whole placement.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g side is the one facing this piece's d side, so
                                ' its value is paired with chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality: a neighbour off by one pixel is not seen, and
                                ' row 2 of the form then shows '/'.
                                If triangle46_4.Left + 30 = ctrl2.Left And triangle46_4.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A rejection after the snap has to undo it: the piece
                                        ' goes back and is re-enabled, because the anchor step
                                        ' disabled it.
                                        triangle46_4.Top = triangle46_1.Top
                                        triangle46_4.Left = triangle46_1.Left
                                        triangle46_4.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If
        ' Neighbour above: a placed odd piece whose Top is exactly 53 px less and whose Left is
        ' the same.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' With this piece at Top 153, a neighbour counts only at Top 100;
                                ' 53 px is the vertical offset used for every above or below
                                ' relation in this handler.
                                If triangle46_4.Top - 53 = ctrl3.Top And triangle46_4.Left = ctrl3.Left Then

                                    ' Only b codes 1 or 4 accept; the value goes to chiffre4b and
                                    ' is paired with chiffre1h in row 3.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()

                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle46_4.Top = triangle46_1.Top
                                        triangle46_4.Left = triangle46_1.Left
                                        triangle46_4.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' Overlap check over even-suffix pieces (_2, _4, _6), which only these loops look at. It
        ' runs even when no anchor was found, and a placed even piece at exactly the same Top and
        ' Left sends this piece back and ends the handler before the form opens or the counter
        ' moves.
        For h = 1 To 61

            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' Without the name test, the now-disabled triangle46_4 would match its
                            ' own position and every snapped placement would be rejected.
                            If triangle46_4.Top = ctrl4.Top And triangle46_4.Left = ctrl4.Left And (ctrl4.Name <> "triangle46_4") Then

                                triangle46_4.Enabled = True
                                triangle46_4.Top = triangle46_1.Top
                                triangle46_4.Left = triangle46_1.Left
                                triangle46_4.Enabled = True

                                Exit Sub

                            End If

                        End If
                    End If

                Next
            Next
        Next
        ' The form opens only after the neighbour and overlap checks have passed. A new calculseul
        ' is created on every successful placement; row 1 is always filled, and rows 2 and 3 only
        ' when trd1 or trh1 is set.
        If trg1 = 1 Then

            Dim formulaire As calculseul = New calculseul
            formulaire.Show()

            ' Timer2 and valide are set the same way in all three layouts, whenever a calculation
            ' form is opened.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation chooses the operator for every row: 1 gives '+', 2 gives '-', 3 gives 'x'
            ' and 4 gives ':'. Any other value leaves the row's fields as calculseul created them.
            If operation = 1 Then
                formulaire.chiffre1.Text = chiffre2d
                formulaire.chiffre2.Text = chiffre1g
                formulaire.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For '-' the operand that compares greater goes first. Example: a neighbour value
                ' of 4 and chiffre1g = 6 make 4 > 6 false, so the row reads 6 - 4.
                If chiffre2d > chiffre1g Then
                    formulaire.chiffre1.Text = chiffre2d
                    formulaire.chiffre2.Text = chiffre1g
                Else
                    formulaire.chiffre1.Text = chiffre1g
                    formulaire.chiffre2.Text = chiffre2d
                End If
                formulaire.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 and picks the
                ' factor order at random; Randomize without an argument reseeds from the system
                ' timer.
                Randomize()
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    formulaire.chiffre1.Text = chiffre2d
                    formulaire.chiffre2.Text = chiffre1g
                Else

                    formulaire.chiffre1.Text = chiffre1g
                    formulaire.chiffre2.Text = chiffre2d

                End If
                formulaire.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division follows the same greater-first rule as subtraction.
                If chiffre2d > chiffre1g Then
                    formulaire.chiffre1.Text = chiffre2d
                    formulaire.chiffre2.Text = chiffre1g
                Else
                    formulaire.chiffre1.Text = chiffre1g
                    formulaire.chiffre2.Text = chiffre2d
                End If
                formulaire.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's chiffre3g with chiffre1d under the same operator
            ' rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    formulaire.chiffre3.Text = chiffre3g
                    formulaire.chiffre4.Text = chiffre1d
                    formulaire.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        formulaire.chiffre3.Text = chiffre3g
                        formulaire.chiffre4.Text = chiffre1d
                    Else
                        formulaire.chiffre3.Text = chiffre1d
                        formulaire.chiffre4.Text = chiffre3g
                    End If
                    formulaire.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        formulaire.chiffre3.Text = chiffre3g
                        formulaire.chiffre4.Text = chiffre1d
                    Else

                        formulaire.chiffre3.Text = chiffre1d
                        formulaire.chiffre4.Text = chiffre3g

                    End If
                    formulaire.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        formulaire.chiffre3.Text = chiffre3g
                        formulaire.chiffre4.Text = chiffre1d
                    Else
                        formulaire.chiffre3.Text = chiffre1d
                        formulaire.chiffre4.Text = chiffre3g
                    End If
                    formulaire.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's chiffre4b with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    formulaire.chiffre5.Text = chiffre4b
                    formulaire.chiffre6.Text = chiffre1h
                    formulaire.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        formulaire.chiffre5.Text = chiffre4b
                        formulaire.chiffre6.Text = chiffre1h
                    Else
                        formulaire.chiffre5.Text = chiffre1h
                        formulaire.chiffre6.Text = chiffre4b
                    End If
                    formulaire.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        formulaire.chiffre5.Text = chiffre4b
                        formulaire.chiffre6.Text = chiffre1h
                    Else

                        formulaire.chiffre5.Text = chiffre1h
                        formulaire.chiffre6.Text = chiffre4b

                    End If
                    formulaire.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        formulaire.chiffre5.Text = chiffre4b
                        formulaire.chiffre6.Text = chiffre1h
                    Else
                        formulaire.chiffre5.Text = chiffre1h
                        formulaire.chiffre6.Text = chiffre4b
                    End If
                    formulaire.signe3.Text = ":"
                End If
            End If

            ' An unmatched side shows '/' in both operands and in the result, and its result box
            ' is disabled so it cannot be filled in.
            If trd1 = 0 Then
                formulaire.chiffre3.Text = "/"
                formulaire.chiffre4.Text = "/"
                formulaire.resultat2.Text = "/"
                formulaire.resultat2.Enabled = False
            End If
            If trh1 = 0 Then

                formulaire.chiffre5.Text = "/"
                formulaire.chiffre6.Text = "/"
                formulaire.resultat3.Text = "/"
                formulaire.resultat3.Enabled = False
            End If
            ' With neither extra side matched only row 1 is left, so the total box is also shown
            ' as '/' and disabled.
            If trd1 = 0 And trh1 = 0 Then
                formulaire.total.Text = "/"
                formulaire.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown operand gets a multiplier label; with
            ' nombrechiffre = 3 each label reads "3 x". m3 to m6 are set only for the rows that
            ' matched.
            If chiffremultiple = 1 Then
                formulaire.m1.Text = nombrechiffre & " x"
                formulaire.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    formulaire.m3.Text = nombrechiffre & " x"
                    formulaire.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then

                    formulaire.m5.Text = nombrechiffre & " x"
                    formulaire.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If

        ' Layout 2 runs only if layout 1 anchored nothing: the piece is tried 30 px to the left of
        ' a placed odd piece, where it meets that piece's g side.
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle46_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10 px window, centred on ctrl.Left - 30: a candidate at
                                ' Left 200 accepts a piece with Left from 160 to 180 and snaps it
                                ' to 170.
                                If triangle46_4.Top - ctrl.Top <= 10 And triangle46_4.Top - ctrl.Top >= -10 And triangle46_4.Left - (ctrl.Left - 30) <= 10 And triangle46_4.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Any g code from 1 to 4 accepts here, a wider set than the 2
                                    ' or 4 required of a d side in layout 1.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle46_4.Top = ctrl.Top
                                        triangle46_4.Left = ctrl.Left - 30
                                        triangle46_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' A rejection inside the window sends the piece back and
                                        ' ends the release, so layout 3 is not tried.
                                        triangle46_4.Top = triangle46_1.Top
                                        triangle46_4.Left = triangle46_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Left-hand neighbour: exactly 30 px less Left at the same Top. Its d code must be 2
            ' or 4, and its value goes to chiffre3d for row 2, paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle46_4.Left - 30 = ctrl2.Left And triangle46_4.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle46_4.Top = triangle46_1.Top
                                            triangle46_4.Left = triangle46_1.Left
                                            triangle46_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Neighbour above, found by the same exact 53 px rule as in layout 1, filling
            ' chiffre4b for row 3.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle46_4.Top - 53 = ctrl3.Top And triangle46_4.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle46_4.Top = triangle46_1.Top
                                            triangle46_4.Left = triangle46_1.Left
                                            triangle46_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same even-piece overlap check. It comes after the neighbour tests, so a rejection
            ' here discards any neighbour matches already recorded.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle46_4.Top = ctrl4.Top And triangle46_4.Left = ctrl4.Left And (ctrl4.Name <> "triangle46_4") Then

                                    triangle46_4.Enabled = True
                                    triangle46_4.Top = triangle46_1.Top
                                    triangle46_4.Left = triangle46_1.Left
                                    triangle46_4.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If

                    Next
                Next
            Next
            ' Row 1 now pairs the anchor's chiffre2g with this piece's chiffre1d, the reverse pair
            ' of sides from layout 1.
            If trg2 = 1 Then
                Dim formulaire As calculseul = New calculseul
                formulaire.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    formulaire.chiffre1.Text = chiffre2g
                    formulaire.chiffre2.Text = chiffre1d
                    formulaire.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        formulaire.chiffre1.Text = chiffre2g
                        formulaire.chiffre2.Text = chiffre1d
                    Else
                        formulaire.chiffre1.Text = chiffre1d
                        formulaire.chiffre2.Text = chiffre2g
                    End If
                    formulaire.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        formulaire.chiffre1.Text = chiffre2g
                        formulaire.chiffre2.Text = chiffre1d
                    Else
                        formulaire.chiffre1.Text = chiffre1d
                        formulaire.chiffre2.Text = chiffre2g
                    End If
                    formulaire.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        formulaire.chiffre1.Text = chiffre2g
                        formulaire.chiffre2.Text = chiffre1d
                    Else
                        formulaire.chiffre1.Text = chiffre1d
                        formulaire.chiffre2.Text = chiffre2g
                    End If
                    formulaire.signe1.Text = ":"
                End If
                ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g.
                If trd2 = 1 Then

                    If operation = 1 Then
                        formulaire.chiffre3.Text = chiffre3d
                        formulaire.chiffre4.Text = chiffre1g
                        formulaire.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            formulaire.chiffre3.Text = chiffre3d
                            formulaire.chiffre4.Text = chiffre1g
                        Else
                            formulaire.chiffre3.Text = chiffre1g
                            formulaire.chiffre4.Text = chiffre3d
                        End If
                        formulaire.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            formulaire.chiffre3.Text = chiffre3d
                            formulaire.chiffre4.Text = chiffre1g
                        Else
                            formulaire.chiffre3.Text = chiffre1g
                            formulaire.chiffre4.Text = chiffre3d
                        End If
                        formulaire.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            formulaire.chiffre3.Text = chiffre3d
                            formulaire.chiffre4.Text = chiffre1g
                        Else
                            formulaire.chiffre3.Text = chiffre1g
                            formulaire.chiffre4.Text = chiffre3d
                        End If
                        formulaire.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is built exactly as in layout 1, from chiffre4b and chiffre1h.
                If trh2 = 1 Then

                    If operation = 1 Then
                        formulaire.chiffre5.Text = chiffre4b
                        formulaire.chiffre6.Text = chiffre1h
                        formulaire.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            formulaire.chiffre5.Text = chiffre4b
                            formulaire.chiffre6.Text = chiffre1h
                        Else
                            formulaire.chiffre5.Text = chiffre1h
                            formulaire.chiffre6.Text = chiffre4b
                        End If
                        formulaire.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            formulaire.chiffre5.Text = chiffre4b
                            formulaire.chiffre6.Text = chiffre1h
                        Else

                            formulaire.chiffre5.Text = chiffre1h
                            formulaire.chiffre6.Text = chiffre4b
                        End If
                        formulaire.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            formulaire.chiffre5.Text = chiffre4b
                            formulaire.chiffre6.Text = chiffre1h
                        Else
                            formulaire.chiffre5.Text = chiffre1h
                            formulaire.chiffre6.Text = chiffre4b
                        End If
                        formulaire.signe3.Text = ":"
                    End If
                End If
                ' Placeholders and disabled boxes follow trd2 and trh2 by the same rules as in
                ' layout 1.
                If trd2 = 0 Then
                    formulaire.chiffre3.Text = "/"
                    formulaire.chiffre4.Text = "/"
                    formulaire.resultat2.Text = "/"
                    formulaire.resultat2.Enabled = False
                End If
                If trh2 = 0 Then

                    formulaire.chiffre5.Text = "/"
                    formulaire.chiffre6.Text = "/"
                    formulaire.resultat3.Text = "/"
                    formulaire.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    formulaire.total.Text = "/"
                    formulaire.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    formulaire.m1.Text = nombrechiffre & " x"
                    formulaire.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        formulaire.m3.Text = nombrechiffre & " x"
                        formulaire.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then

                        formulaire.m5.Text = nombrechiffre & " x"
                        formulaire.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If
        End If
        ' Layout 3 runs only when neither side layout anchored: the piece is tried directly under
        ' a placed odd piece, 53 px lower at the same Left, facing that piece's b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle46_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window test uses Top - ctrl.Top - 53: a candidate at Top
                                ' 100, Left 200 accepts a piece with Top from 143 to 163 and Left
                                ' from 190 to 210, and snaps it to Top 153, Left 200.
                                If triangle46_4.Top - ctrl.Top - 53 <= 10 And triangle46_4.Top - ctrl.Top - 53 >= -10 And triangle46_4.Left - ctrl.Left <= 10 And triangle46_4.Left - ctrl.Left >= -10 Then

                                    ' Only b codes 1 or 4 accept, the same set required of the
                                    ' upper neighbour in the other layouts.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()

                                        chiffre2b = chiffreb
                                        triangle46_4.Top = ctrl.Top + 53
                                        triangle46_4.Left = ctrl.Left
                                        triangle46_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle46_4.Top = triangle46_1.Top
                                        triangle46_4.Left = triangle46_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Left-hand neighbour, exactly 30 px less Left at the same Top: its d code must be 2
            ' or 4, and its value goes into chiffre3d for row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle46_4.Left - 30 = ctrl2.Left And triangle46_4.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle46_4.Top = triangle46_1.Top
                                            triangle46_4.Left = triangle46_1.Left
                                            triangle46_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right-hand neighbour, exactly 30 px more Left at the same Top: its g code may be 1
            ' to 4, and its value goes into chiffre4g for row 3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle46_4.Left + 30 = ctrl3.Left And triangle46_4.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle46_4.Top = triangle46_1.Top
                                            triangle46_4.Left = triangle46_1.Left
                                            triangle46_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same even-piece overlap check as in the other layouts, run after the neighbour
            ' tests.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle46_4.Top = ctrl4.Top And triangle46_4.Left = ctrl4.Left And (ctrl4.Name <> "triangle46_4") Then
                                    triangle46_4.Enabled = True
                                    triangle46_4.Top = triangle46_1.Top
                                    triangle46_4.Left = triangle46_1.Left
                                    triangle46_4.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If

                    Next
                Next
            Next
            ' Row 1 pairs the anchor above, chiffre2b, with chiffre1h, and the side neighbours
            ' fill rows 2 and 3, so the side shown in each row differs from layouts 1 and 2.
            If trg3 = 1 Then

                Dim formulaire As calculseul = New calculseul
                formulaire.Show()

                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    formulaire.chiffre1.Text = chiffre2b
                    formulaire.chiffre2.Text = chiffre1h
                    formulaire.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        formulaire.chiffre1.Text = chiffre2b
                        formulaire.chiffre2.Text = chiffre1h
                    Else
                        formulaire.chiffre1.Text = chiffre1h
                        formulaire.chiffre2.Text = chiffre2b
                    End If
                    formulaire.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        formulaire.chiffre1.Text = chiffre2b
                        formulaire.chiffre2.Text = chiffre1h
                    Else
                        formulaire.chiffre1.Text = chiffre1h
                        formulaire.chiffre2.Text = chiffre2b
                    End If
                    formulaire.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        formulaire.chiffre1.Text = chiffre2b
                        formulaire.chiffre2.Text = chiffre1h
                    Else
                        formulaire.chiffre1.Text = chiffre1h
                        formulaire.chiffre2.Text = chiffre2b
                    End If
                    formulaire.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        formulaire.chiffre3.Text = chiffre3d
                        formulaire.chiffre4.Text = chiffre1g
                        formulaire.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            formulaire.chiffre3.Text = chiffre3d
                            formulaire.chiffre4.Text = chiffre1g
                        Else
                            formulaire.chiffre3.Text = chiffre1g
                            formulaire.chiffre4.Text = chiffre3d
                        End If
                        formulaire.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            formulaire.chiffre3.Text = chiffre3d
                            formulaire.chiffre4.Text = chiffre1g
                        Else
                            formulaire.chiffre3.Text = chiffre1g
                            formulaire.chiffre4.Text = chiffre3d
                        End If
                        formulaire.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            formulaire.chiffre3.Text = chiffre3d
                            formulaire.chiffre4.Text = chiffre1g
                        Else
                            formulaire.chiffre3.Text = chiffre1g
                            formulaire.chiffre4.Text = chiffre3d
                        End If
                        formulaire.signe2.Text = ":"
                    End If
                End If
                ' Row 3 pairs the right neighbour's chiffre4g with chiffre1d.
                If trh3 = 1 Then

                    If operation = 1 Then
                        formulaire.chiffre5.Text = chiffre4g
                        formulaire.chiffre6.Text = chiffre1d
                        formulaire.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            formulaire.chiffre5.Text = chiffre4g
                            formulaire.chiffre6.Text = chiffre1d
                        Else
                            formulaire.chiffre5.Text = chiffre1d
                            formulaire.chiffre6.Text = chiffre4g
                        End If
                        formulaire.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            formulaire.chiffre5.Text = chiffre4g
                            formulaire.chiffre6.Text = chiffre1d
                        Else
                            formulaire.chiffre5.Text = chiffre1d
                            formulaire.chiffre6.Text = chiffre4g
                        End If
                        formulaire.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            formulaire.chiffre5.Text = chiffre4g
                            formulaire.chiffre6.Text = chiffre1d
                        Else
                            formulaire.chiffre5.Text = chiffre1d
                            formulaire.chiffre6.Text = chiffre4g
                        End If
                        formulaire.signe3.Text = ":"
                    End If
                End If
                ' Placeholders follow trd3 and trh3 as in the other layouts.
                If trd3 = 0 Then
                    formulaire.chiffre3.Text = "/"
                    formulaire.chiffre4.Text = "/"
                    formulaire.resultat2.Text = "/"
                    formulaire.resultat2.Enabled = False
                End If
                If trh3 = 0 Then

                    formulaire.chiffre5.Text = "/"
                    formulaire.chiffre6.Text = "/"
                    formulaire.resultat3.Text = "/"
                    formulaire.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    formulaire.total.Text = "/"
                    formulaire.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    formulaire.m1.Text = nombrechiffre & " x"
                    formulaire.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        formulaire.m3.Text = nombrechiffre & " x"
                        formulaire.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then

                        formulaire.m5.Text = nombrechiffre & " x"
                        formulaire.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If
        End If

        ' No layout anchored, for example after a release below the socle1 line or away from every
        ' placed piece. The piece goes back to triangle46_1's position and, never having been
        ' disabled, stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle46_4.Top = triangle46_1.Top
            triangle46_4.Left = triangle46_1.Left
        End If
        ' Counts an accepted placement once. Every rejection path ends with Exit Sub before this
        ' point, so rejected drops never raise compteurtriangle.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle += 1
            compteur.Text = compteurtriangle

        End If

    End Sub
End Class
