' Handles a mouse release on the piece triangle48_2 of the jeua3 form. A right release swaps the
' piece for triangle48_3. A left release tries to fix the piece (disable it) next to an already
' disabled piece on Panel1, in a set order: to the right of an odd-suffixed piece, then to its
' left, then below it. After each snap, exact-position passes collect the piece's other two sides
' through couleur_triangle and chiffrage, and an overlap check rejects a spot already held by an
' even-suffixed piece. A calculseul form then shows up to three exercises built from the collected
' numbers and the shared operation setting. The tr flags, chiffre values, couleur, loop counters
' and control variables are not declared here, so their state lives outside this handler and is
' reset at its start.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Apart from the right-button exit, every path ends with the piece either snapped and disabled
    ''' or moved back to triangle48_1's Top and Left. The counter update at the bottom is reached
    ''' only when no check along the way rejected the drop with Exit Sub.
    ''' </summary>
    Private Sub triangle48_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle48_2.MouseUpEvent
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '                                                   lâche deniere tranche------------------------------------------------------------------------
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim calculspgauche As calculseul
        Dim calculspdroit As calculseul
        Dim calculsphaut As calculseul
        ' A right-button release swaps this piece for triangle48_3. The handler leaves here, so the
        ' rest of the handler does not run afterwards.
        If e.button = 2 Then
            triangle48_2.Visible = False
            triangle48_3.Visible = True
            triangle48_3.BringToFront()
            Exit Sub
        End If
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '                                                   lâche deniere tranche fin--------------------------------------------------------------------
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        If e.button = 1 Then _mouseDown = False
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '                                                  déclaration var----------------------------------------------------------------------------------
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '   formules normal
        trg1 = 0
        ' The nine flags record what matched in each branch. The g flag of a branch (trg1, trg2,
        ' trg3) marks the snap itself, and the other two flags of that branch mark the extra sides
        ' found afterwards. They must start at 0 on every release because the branch tests and the
        ' display code read them.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own numbers on its left, right and top sides. Each exercise row
        ' pairs one of them with the number read from the touching side of a neighbour; for
        ' example, when the piece sits right of a neighbour, chiffre2d is paired with chiffre1g.
        chiffre1g = 4
        chiffre1d = 7
        chiffre1h = 2
        '   formules multiple
        a = 1
        ' Anchor search for the first branch. It builds the names triangle1_1 to triangle61_5,
        ' with the second number stepping 1, 3, 5, so only odd-suffixed pieces can serve as
        ' anchor. That is 61 × 3 = 183 names, and each name is compared against every control in
        ' Panel1.
        Do While a <= 61
            b = 1
            Do While b <= 5
                triangle = "triangle" & a & "_" & b
                ' Panel1.Controls is searched by name rather than indexed, so a name with no
                ' matching control simply produces no work. The loop order (a, then b, then
                ' control order) decides which anchor is seen first when several qualify.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only a disabled piece counts as an anchor. The drop counts only while
                        ' this piece's Top is less than socle1's Top minus triangle1_1's Height;
                        ' lower down, nothing is snapped by this search.
                        If ctrl.Enabled = False And triangle48_2.Top < socle1.Top - triangle1_1.Height Then                      '--------------------------9 lâche apres---------------------------------
                            '------------------------------------------------------------------------------------------------------------------------------------------------------------------
                            '                                                   LES VOISINS------------------------------------------------------------------------
                            '------------------------------------------------------------------------------------------------------------------------------------------------------------------
                            '       gauche
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 was built just above from the anchor's name. Mid from
                            ' character 9 skips the eight letters of "triangle", so triangle12_3
                            ' gives "coul12_3d". couleur is tested right after this call, as the
                            ' colour value for that name.
                            couleur_triangle()
                            ' The drop is accepted when this piece is within 10 pixels, on both
                            ' axes, of the spot 30 pixels right of the anchor at the same Top.
                            ' Example: an anchor at Left 100, Top 200 and a piece at Left 125, Top
                            ' 205 give 125 − 130 = −5 and 205 − 200 = 5. Both are inside ±10, so
                            ' the piece snaps.
                            If triangle48_2.Top - ctrl.Top <= 10 And triangle48_2.Top - ctrl.Top >= -10 And triangle48_2.Left - (ctrl.Left + 30) <= 10 And triangle48_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' For this pairing, only colour values 1 and 4 on the anchor's d
                                ' side are accepted. Any other value rejects the drop outright.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage is given the same "coul…d" name through chiffre,
                                    ' and chiffred is read straight after as the anchor's number
                                    ' on that side.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping copies the anchor's Top and sets Left exactly 30
                                    ' further right. The later neighbour passes compare with = and
                                    ' no tolerance, so they depend on this exact position.
                                    triangle48_2.Top = ctrl.Top
                                    triangle48_2.Left = ctrl.Left + 30
                                    ' Disabling puts the piece in the same state this handler
                                    ' requires of an anchor (Enabled = False). trg1 then steers
                                    ' the rest of the handler into the first branch.
                                    triangle48_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch sends the piece back to triangle48_1's
                                    ' position and abandons the release. The piece was not yet
                                    ' snapped, so nothing is disabled, and no form or counter
                                    ' change happens.
                                    triangle48_2.Top = triangle48_1.Top
                                    triangle48_2.Left = triangle48_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
                ' Step 2 keeps the suffix odd (1, 3, 5); the inner loop ends when b reaches 7.
                b = b + 2
            Loop
            ' The outer counter covers the first numbers 1 to 61. The scan goes on after a snap,
            ' so a later anchor within tolerance of the new position would be matched too.
            a = a + 1
        Loop
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '                                                   LES VOISINS FIN--------------------------------------------------------------------------------
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        If trg1 = 1 Then
            '       droite
            c = 1
            ' Second pass, run only after a snap. It looks for a disabled piece whose Left is
            ' exactly 30 more than this piece's and whose Top is equal, that is, a neighbour
            ' directly to its right.
            Do While c <= 61
                d = 1
                Do While d <= 5
                    ' This uses the same odd-suffix name range as the anchor search, with its own
                    ' counters and control variable, so the first scan's values stay untouched.
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor search, this test has no socle1 condition, because
                            ' the piece's position is already fixed by the snap.
                            If ctrl2.Enabled = False Then                                                                       '--------------------------9 lâche apres---------------------------------
                                ' This time the neighbour's g side is looked up, because that is
                                ' the side facing this piece.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle48_2.Left + 30 = ctrl2.Left And triangle48_2.Top = ctrl2.Top Then
                                    ' The right-hand neighbour's g side must be colour 3 or 4. A
                                    ' mismatch undoes the snap and exits, so the first pair is
                                    ' dropped as well and no form appears.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second exercise row, where it is
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejection puts the piece back at triangle48_1 and sets
                                        ' Enabled to True again, cancelling the disabling done by
                                        ' the snap.
                                        triangle48_2.Top = triangle48_1.Top
                                        triangle48_2.Left = triangle48_1.Left
                                        triangle48_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                    ' The suffix steps through 1, 3, 5 as in the anchor search.
                    d = d + 2
                Loop
                c = c + 1
            Loop
        End If
        '       haut
        If trg1 = 1 Then
            ' Third pass: a disabled piece exactly 53 pixels higher at the same Left, that is,
            ' directly above this piece. Its b side is the one looked up.
            f = 1
            Do While f <= 61
                g = 1
                Do While g <= 5
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then                                                                      '--------------------------9 lâche apres---------------------------------
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Both coordinates must match exactly. A piece 52 or 54 pixels
                                ' higher is ignored, and the third row is then shown as "/".
                                If triangle48_2.Top - 53 = ctrl3.Top And triangle48_2.Left = ctrl3.Left Then
                                    ' Any colour value from 1 to 4 on the upper piece's b side is
                                    ' accepted; anything else undoes the snap and exits.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds the third exercise row, where it is
                                        ' paired with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' As with the right-hand neighbour, rejection restores the
                                        ' start position and re-enables the piece.
                                        triangle48_2.Top = triangle48_1.Top
                                        triangle48_2.Left = triangle48_1.Left
                                        triangle48_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                    g = g + 2
                Loop
                f = f + 1
            Loop
        End If

        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '                                                   LES VOISINS DES VOISIN          OU SON ANGLE-----------------------------------------------------
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        h = 1
        ' Overlap check, run whether or not the first branch snapped. The second number now steps
        ' 2, 4, 6, so only even-suffixed disabled pieces are compared.
        Do While h <= 61
            i = 2
            Do While i <= 6
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then                                                                            '--------------------------9 lâche apres---------------------------------
                            ' A disabled piece at exactly this piece's Top and Left means the spot
                            ' is already taken. The name test excludes triangle48_2 itself, which
                            ' after snapping would otherwise match its own position.
                            If triangle48_2.Top = ctrl4.Top And triangle48_2.Left = ctrl4.Left And ctrl4.Name <> "triangle48_2" Then
                                ' The piece goes back to triangle48_1 and is enabled again. Exit
                                ' Sub skips the form and the counter, even if the first branch had
                                ' snapped.
                                triangle48_2.Enabled = True
                                triangle48_2.Top = triangle48_1.Top
                                triangle48_2.Left = triangle48_1.Left
                                triangle48_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
                ' Even steps 2, 4, 6; the loop ends at 8.
                i = i + 2
            Loop
            h = h + 1
        Loop
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '                                                   AFFICHAGE----------------------------------------------------------------------------------------
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '   gauche
        If trg1 = 1 Then
            ' Display for the first branch. A new calculseul form is created and shown, and its
            ' labels are then filled. The first row is always filled here, because the form exists
            ' only when trg1 is 1.
            calculspgauche = New calculseul
            calculspgauche.Show()
            ' operation selects the exercise type, as the sign written into signe1 shows: 1 is
            ' addition, 2 subtraction, 3 multiplication and 4 division. For any other value the
            ' row's labels are left as the form sets them.
            If operation = 1 Then
                ' For addition the neighbour's number comes first. The integer is turned into text
                ' on assignment to the label.
                calculspgauche.chiffre1.Text = chiffre2d
                calculspgauche.chiffre2.Text = chiffre1g
                calculspgauche.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so the difference is never negative.
                ' With chiffre2d = 3 and chiffre1g = 4 the row reads 4 - 3. Equal numbers take the
                ' Else path, which gives the same row.
                If chiffre2d > chiffre1g Then
                    calculspgauche.chiffre1.Text = chiffre2d
                    calculspgauche.chiffre2.Text = chiffre1g
                Else
                    calculspgauche.chiffre1.Text = chiffre1g
                    calculspgauche.chiffre2.Text = chiffre2d
                End If
                calculspgauche.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Multiplication order is random. Randomize reseeds from the timer, and Rnd
                ' returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3). Int therefore gives
                ' 1 or 2 with equal odds, and 1 puts the neighbour's number first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculspgauche.chiffre1.Text = chiffre2d
                    calculspgauche.chiffre2.Text = chiffre1g
                Else
                    calculspgauche.chiffre1.Text = chiffre1g
                    calculspgauche.chiffre2.Text = chiffre2d
                End If
                calculspgauche.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division also puts the larger number first; for example, 2 and 7 give 7 : 2.
                If chiffre2d > chiffre1g Then
                    calculspgauche.chiffre1.Text = chiffre2d
                    calculspgauche.chiffre2.Text = chiffre1g
                Else
                    calculspgauche.chiffre1.Text = chiffre1g
                    calculspgauche.chiffre2.Text = chiffre2d
                End If
                calculspgauche.signe1.Text = ":"
            End If

            ' The second row is filled only when the right-hand neighbour was found. Otherwise its
            ' labels are overwritten with "/" further down.
            If trd1 = 1 Then
                '   droite
                If operation = 1 Then
                    calculspgauche.chiffre3.Text = chiffre3g
                    calculspgauche.chiffre4.Text = chiffre1d
                    calculspgauche.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' These are the same ordering rules as the first row, applied to chiffre3g and
                    ' chiffre1d.
                    If chiffre3g > chiffre1d Then
                        calculspgauche.chiffre3.Text = chiffre3g
                        calculspgauche.chiffre4.Text = chiffre1d
                    Else
                        calculspgauche.chiffre3.Text = chiffre1d
                        calculspgauche.chiffre4.Text = chiffre3g
                    End If
                    calculspgauche.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row with multiplication draws its own random order, so the three rows
                    ' of one form can differ.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculspgauche.chiffre3.Text = chiffre3g
                        calculspgauche.chiffre4.Text = chiffre1d
                    Else
                        calculspgauche.chiffre3.Text = chiffre1d
                        calculspgauche.chiffre4.Text = chiffre3g
                    End If
                    calculspgauche.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculspgauche.chiffre3.Text = chiffre3g
                        calculspgauche.chiffre4.Text = chiffre1d
                    Else
                        calculspgauche.chiffre3.Text = chiffre1d
                        calculspgauche.chiffre4.Text = chiffre3g
                    End If
                    calculspgauche.signe2.Text = ":"
                End If
            End If
            ' The third row comes from the neighbour above and pairs chiffre4b with chiffre1h,
            ' under the same per-operation rules.
            If trh1 = 1 Then
                '   haut
                If operation = 1 Then
                    calculspgauche.chiffre5.Text = chiffre4b
                    calculspgauche.chiffre6.Text = chiffre1h
                    calculspgauche.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre4b = 6 and chiffre1h = 2 this gives 6 - 2, or 6 : 2 for
                    ' division.
                    If chiffre4b > chiffre1h Then
                        calculspgauche.chiffre5.Text = chiffre4b
                        calculspgauche.chiffre6.Text = chiffre1h
                    Else
                        calculspgauche.chiffre5.Text = chiffre1h
                        calculspgauche.chiffre6.Text = chiffre4b
                    End If
                    calculspgauche.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculspgauche.chiffre5.Text = chiffre4b
                        calculspgauche.chiffre6.Text = chiffre1h
                    Else
                        calculspgauche.chiffre5.Text = chiffre1h
                        calculspgauche.chiffre6.Text = chiffre4b
                    End If
                    calculspgauche.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculspgauche.chiffre5.Text = chiffre4b
                        calculspgauche.chiffre6.Text = chiffre1h
                    Else
                        calculspgauche.chiffre5.Text = chiffre1h
                        calculspgauche.chiffre6.Text = chiffre4b
                    End If
                    calculspgauche.signe3.Text = ":"
                End If
            End If
            '   desactirve pour 0
            If trd1 = 0 Then
                ' A missing side shows "/" in both number labels and in its result box. The result
                ' box is also disabled, so it takes no input.
                calculspgauche.chiffre3.Text = "/"
                calculspgauche.chiffre4.Text = "/"
                calculspgauche.resultat2.Text = "/"
                calculspgauche.resultat2.Enabled = False
            End If
            ' The third row is handled independently of the second, so a form can show rows one
            ' and three with row two blanked.
            If trh1 = 0 Then
                calculspgauche.chiffre5.Text = "/"
                calculspgauche.chiffre6.Text = "/"
                calculspgauche.resultat3.Text = "/"
                calculspgauche.resultat3.Enabled = False
            End If
            ' With neither extra side present only the first row remains, so the total box is
            ' blanked and disabled too.
            If trd1 = 0 And trh1 = 0 Then
                calculspgauche.total.Text = "/"
                calculspgauche.total.Enabled = False
            End If

            '   multiple
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each filled number label gets a prefix label made of
                ' nombrechiffre followed by " x"; with nombrechiffre = 3 the label reads "3 x".
                ' The first pair is always prefixed, because this form exists only after a snap.
                calculspgauche.m1.Text = nombrechiffre & " x"
                calculspgauche.m2.Text = nombrechiffre & " x"
                ' Rows that were blanked with "/" get no prefix.
                If trd1 = 1 Then
                    calculspgauche.m3.Text = nombrechiffre & " x"
                    calculspgauche.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculspgauche.m5.Text = nombrechiffre & " x"
                    calculspgauche.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '                                                   LES VOISINS----------------------------------------------------------------------------------------
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '   gauche
        If trg1 = 0 Then
            ' Second branch, tried only when the first found no anchor. It runs the same
            ' odd-suffix scan, but the target spot is 30 pixels left of the anchor and the
            ' anchor's g side is read.
            a = 1
            Do While a <= 61
                b = 1
                Do While b <= 5
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The socle1 height condition applies here as in the first anchor
                            ' search.
                            If ctrl.Enabled = False And triangle48_2.Top < socle1.Top - triangle1_1.Height Then                        '--------------------------9 lâche apres---------------------------------
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same ±10 tolerance applies, now around ctrl.Left − 30. An
                                ' anchor at Left 100 and a piece at Left 76 give 76 − 70 = 6,
                                ' which is accepted if Top is also within 10.
                                If triangle48_2.Top - ctrl.Top <= 10 And triangle48_2.Top - ctrl.Top >= -10 And triangle48_2.Left - (ctrl.Left - 30) <= 10 And triangle48_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's g side must be colour 3 or 4, the same values
                                    ' the first branch requires of a right-hand neighbour's g
                                    ' side.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is the anchor's number and becomes the left
                                        ' operand candidate of this branch's first row.
                                        chiffre2g = chiffreg
                                        ' The piece snaps to exactly 30 left of the anchor at the
                                        ' same Top. gauche is set to 1 only on this path and is
                                        ' not read within this handler.
                                        triangle48_2.Top = ctrl.Top
                                        triangle48_2.Left = ctrl.Left - 30
                                        triangle48_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' A colour mismatch returns the piece to triangle48_1
                                        ' without touching Enabled, because it had not been
                                        ' disabled yet.
                                        triangle48_2.Top = triangle48_1.Top
                                        triangle48_2.Left = triangle48_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                    b = b + 2
                Loop
                a = a + 1
            Loop
            '       droite
            If trg2 = 1 Then
                ' After the snap, a disabled piece exactly 30 to the left, whose d side is
                ' coloured 1 or 4, supplies chiffre3d for the second row.
                c = 1
                Do While c <= 61
                    d = 1
                    Do While d <= 5
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then                                                                       '--------------------------9 lâche apres---------------------------------
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The neighbour must sit exactly 30 pixels to the left at the
                                    ' same Top. The opposite offset was used in the first branch.
                                    If triangle48_2.Left - 30 = ctrl2.Left And triangle48_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A mismatch undoes the snap, re-enables the piece and
                                            ' exits, so no form is opened.
                                            triangle48_2.Top = triangle48_1.Top
                                            triangle48_2.Left = triangle48_1.Left
                                            triangle48_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                        d = d + 2
                    Loop
                    c = c + 1
                Loop
            End If
            'haut
            If trg2 = 1 Then
                ' This is the piece directly above, as in the first branch. chiffre4b is reused
                ' for this branch's third row.
                f = 1
                Do While f <= 61
                    g = 1
                    Do While g <= 5
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then                                                                      '--------------------------9 lâche apres---------------------------------
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' The same exact 53-pixel test applies; any colour from 1 to 4
                                    ' is accepted.
                                    If triangle48_2.Top - 53 = ctrl3.Top And triangle48_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle48_2.Top = triangle48_1.Top
                                            triangle48_2.Left = triangle48_1.Left
                                            triangle48_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                        g = g + 2
                    Loop
                    f = f + 1
                Loop
            End If

            '------------------------------------------------------------------------------------------------------------------------------------------------------------------
            '                                                   LES VOISINS DES VOISIN          OU SON ANGLE-----------------------------------------------------
            '------------------------------------------------------------------------------------------------------------------------------------------------------------------
            h = 1
            ' This is the even-suffix overlap check again. It runs inside the trg1 = 0 branch
            ' because the piece may have moved since the first check, which ran before this snap.
            Do While h <= 61
                i = 2
                Do While i <= 6
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then                                                                            '--------------------------9 lâche apres---------------------------------
                                ' A match sends the piece back and re-enables it, so an occupied
                                ' spot cannot be kept.
                                If triangle48_2.Top = ctrl4.Top And triangle48_2.Left = ctrl4.Left And ctrl4.Name <> "triangle48_2" Then
                                    triangle48_2.Enabled = True
                                    triangle48_2.Top = triangle48_1.Top
                                    triangle48_2.Left = triangle48_1.Left
                                    triangle48_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                    i = i + 2
                Loop
                h = h + 1
            Loop

            '------------------------------------------------------------------------------------------------------------------------------------------------------------------
            '                                                   AFFICHAGE----------------------------------------------------------------------------------------
            '------------------------------------------------------------------------------------------------------------------------------------------------------------------
            '   droite
            If trg2 = 1 Then
                ' Display for the second branch. The first row pairs the anchor's chiffre2g with
                ' chiffre1d, because this piece sits left of the anchor.
                calculspdroit = New calculseul
                calculspdroit.Show()
                If operation = 1 Then
                    calculspdroit.chiffre1.Text = chiffre2g
                    calculspdroit.chiffre2.Text = chiffre1d
                    calculspdroit.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger number comes first; for example, chiffre2g = 5 and chiffre1d = 7
                    ' give 7 - 5.
                    If chiffre2g > chiffre1d Then
                        calculspdroit.chiffre1.Text = chiffre2g
                        calculspdroit.chiffre2.Text = chiffre1d
                    Else
                        calculspdroit.chiffre1.Text = chiffre1d
                        calculspdroit.chiffre2.Text = chiffre2g
                    End If
                    calculspdroit.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' Random order, drawn as in the first branch: a value of 1 puts the anchor's
                    ' number first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculspdroit.chiffre1.Text = chiffre2g
                        calculspdroit.chiffre2.Text = chiffre1d
                    Else
                        calculspdroit.chiffre1.Text = chiffre1d
                        calculspdroit.chiffre2.Text = chiffre2g
                    End If
                    calculspdroit.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculspdroit.chiffre1.Text = chiffre2g
                        calculspdroit.chiffre2.Text = chiffre1d
                    Else
                        calculspdroit.chiffre1.Text = chiffre1d
                        calculspdroit.chiffre2.Text = chiffre2g
                    End If
                    calculspdroit.signe1.Text = ":"
                End If
                ' Second row: the piece to the left gives chiffre3d, which is paired with
                ' chiffre1g.
                If trd2 = 1 Then
                    '   gauche
                    If operation = 1 Then
                        calculspdroit.chiffre3.Text = chiffre3d
                        calculspdroit.chiffre4.Text = chiffre1g
                        calculspdroit.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' Subtraction and division order the pair larger first; addition keeps the
                        ' neighbour first.
                        If chiffre3d > chiffre1g Then
                            calculspdroit.chiffre3.Text = chiffre3d
                            calculspdroit.chiffre4.Text = chiffre1g
                        Else
                            calculspdroit.chiffre3.Text = chiffre1g
                            calculspdroit.chiffre4.Text = chiffre3d
                        End If
                        calculspdroit.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculspdroit.chiffre3.Text = chiffre3d
                            calculspdroit.chiffre4.Text = chiffre1g
                        Else
                            calculspdroit.chiffre3.Text = chiffre1g
                            calculspdroit.chiffre4.Text = chiffre3d
                        End If
                        calculspdroit.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculspdroit.chiffre3.Text = chiffre3d
                            calculspdroit.chiffre4.Text = chiffre1g
                        Else
                            calculspdroit.chiffre3.Text = chiffre1g
                            calculspdroit.chiffre4.Text = chiffre3d
                        End If
                        calculspdroit.signe2.Text = ":"
                    End If
                End If
                ' Third row: the piece above gives chiffre4b, which is paired with chiffre1h.
                If trh2 = 1 Then
                    '   haut
                    If operation = 1 Then
                        calculspdroit.chiffre5.Text = chiffre4b
                        calculspdroit.chiffre6.Text = chiffre1h
                        calculspdroit.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculspdroit.chiffre5.Text = chiffre4b
                            calculspdroit.chiffre6.Text = chiffre1h
                        Else
                            calculspdroit.chiffre5.Text = chiffre1h
                            calculspdroit.chiffre6.Text = chiffre4b
                        End If
                        calculspdroit.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculspdroit.chiffre5.Text = chiffre4b
                            calculspdroit.chiffre6.Text = chiffre1h
                        Else
                            calculspdroit.chiffre5.Text = chiffre1h
                            calculspdroit.chiffre6.Text = chiffre4b
                        End If
                        calculspdroit.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculspdroit.chiffre5.Text = chiffre4b
                            calculspdroit.chiffre6.Text = chiffre1h
                        Else
                            calculspdroit.chiffre5.Text = chiffre1h
                            calculspdroit.chiffre6.Text = chiffre4b
                        End If
                        calculspdroit.signe3.Text = ":"
                    End If
                End If
                '   desactirve pour 0
                If trd2 = 0 Then
                    ' Missing sides are blanked with "/" and their result boxes are disabled, as
                    ' for the first form.
                    calculspdroit.chiffre3.Text = "/"
                    calculspdroit.chiffre4.Text = "/"
                    calculspdroit.resultat2.Text = "/"
                    calculspdroit.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculspdroit.chiffre5.Text = "/"
                    calculspdroit.chiffre6.Text = "/"
                    calculspdroit.resultat3.Text = "/"
                    calculspdroit.resultat3.Enabled = False
                End If

                ' Only when both extra sides are missing does the total box go blank and disabled.
                If trd2 = 0 And trh2 = 0 Then
                    calculspdroit.total.Text = "/"
                    calculspdroit.total.Enabled = False
                End If

                '   multiple
                If chiffremultiple = 1 Then
                    ' The multiple prefixes follow the same rule: the first pair always gets one,
                    ' and the other pairs only when their flag is set.
                    calculspdroit.m1.Text = nombrechiffre & " x"
                    calculspdroit.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculspdroit.m3.Text = nombrechiffre & " x"
                        calculspdroit.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculspdroit.m5.Text = nombrechiffre & " x"
                        calculspdroit.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '                                                   LES YEUX DES VOISINS-----------------------------------------------------------------------------
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '   haut
        If trg1 = 0 And trg2 = 0 Then
            ' Third branch, tried only when neither side snap worked. The anchor is a piece above,
            ' and the target spot is at the anchor's Left with a Top 53 lower.
            a = 1
            Do While a <= 61
                b = 1
                Do While b <= 5
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The socle1 height condition limits this anchor search as well.
                            If ctrl.Enabled = False And triangle48_2.Top < socle1.Top - triangle1_1.Height Then                        '--------------------------9 lâche apres---------------------------------
                                ' The anchor's b side is looked up, because it is the side facing
                                ' this piece.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Tolerance test against Top − 53. An anchor at Top 200 and a
                                ' piece at Top 258 give 258 − 200 − 53 = 5, which is within ±10;
                                ' Left must also be within 10 of the anchor's.
                                If triangle48_2.Top - ctrl.Top - 53 <= 10 And triangle48_2.Top - ctrl.Top - 53 >= -10 And triangle48_2.Left - ctrl.Left <= 10 And triangle48_2.Left - ctrl.Left >= -10 Then
                                    ' Any colour from 1 to 4 is accepted. Any other value sends
                                    ' the piece back without disabling it.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece snaps exactly 53 below the anchor, which sets
                                        ' up the exact comparisons of the next two passes.
                                        triangle48_2.Top = ctrl.Top + 53
                                        triangle48_2.Left = ctrl.Left
                                        triangle48_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle48_2.Top = triangle48_1.Top
                                        triangle48_2.Left = triangle48_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                    b = b + 2
                Loop
                a = a + 1
            Loop
            '       droite
            If trg3 = 1 Then
                ' A neighbour exactly 30 to the left, whose d side is coloured 1 or 4, supplies
                ' chiffre3d. Its flag is trd3.
                c = 1
                Do While c <= 61
                    d = 1
                    Do While d <= 5
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then                                                                       '--------------------------9 lâche apres---------------------------------
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The neighbour must sit exactly 30 to the left at the same
                                    ' Top as the snapped piece.
                                    If triangle48_2.Left - 30 = ctrl2.Left And triangle48_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' A mismatch restores the start position, re-enables
                                            ' the piece and exits.
                                            triangle48_2.Top = triangle48_1.Top
                                            triangle48_2.Left = triangle48_1.Left
                                            triangle48_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                        d = d + 2
                    Loop
                    c = c + 1
                Loop
            End If
            '       gauche
            If trg3 = 1 Then
                ' A neighbour exactly 30 to the right, whose g side is coloured 3 or 4, supplies
                ' chiffre4g. Its flag is trh3, so in this branch the h flag stands for a side
                ' neighbour, not one above.
                f = 1
                Do While f <= 61
                    g = 1
                    Do While g <= 5
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then                                                                      '--------------------------9 lâche apres---------------------------------
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle48_2.Left + 30 = ctrl3.Left And triangle48_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffre4g later fills the third row, where it is
                                            ' paired with chiffre1d.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle48_2.Top = triangle48_1.Top
                                            triangle48_2.Left = triangle48_1.Left
                                            triangle48_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                        g = g + 2
                    Loop
                    f = f + 1
                Loop
            End If

            '------------------------------------------------------------------------------------------------------------------------------------------------------------------
            '                                                   LES VOISINS DES VOISIN          OU SON ANGLE-----------------------------------------------------
            '------------------------------------------------------------------------------------------------------------------------------------------------------------------
            h = 1
            ' Final overlap check for this branch, with even suffixes 2, 4, 6 compared at exact
            ' Top and Left.
            Do While h <= 61
                i = 2
                Do While i <= 6
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then                                                                            '--------------------------9 lâche apres---------------------------------
                                ' The piece's own name is excluded, so only a different piece on
                                ' the same spot rejects the drop.
                                If triangle48_2.Top = ctrl4.Top And triangle48_2.Left = ctrl4.Left And ctrl4.Name <> "triangle48_2" Then
                                    triangle48_2.Enabled = True
                                    triangle48_2.Top = triangle48_1.Top
                                    triangle48_2.Left = triangle48_1.Left
                                    triangle48_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                    i = i + 2
                Loop
                h = h + 1
            Loop

            '------------------------------------------------------------------------------------------------------------------------------------------------------------------
            '                                                   AFFICHAGE----------------------------------------------------------------------------------------
            '------------------------------------------------------------------------------------------------------------------------------------------------------------------
            '   haut
            If trg3 = 1 Then
                ' Display for the third branch. The first row pairs chiffre2b with chiffre1h, the
                ' second pairs chiffre3d with chiffre1g, and the third pairs chiffre4g with
                ' chiffre1d.
                calculsphaut = New calculseul
                calculsphaut.Show()
                If operation = 1 Then
                    calculsphaut.chiffre1.Text = chiffre2b
                    calculsphaut.chiffre2.Text = chiffre1h
                    calculsphaut.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger number comes first, so chiffre2b = 1 and chiffre1h = 2 give 2 -
                    ' 1.
                    If chiffre2b > chiffre1h Then
                        calculsphaut.chiffre1.Text = chiffre2b
                        calculsphaut.chiffre2.Text = chiffre1h
                    Else
                        calculsphaut.chiffre1.Text = chiffre1h
                        calculsphaut.chiffre2.Text = chiffre2b
                    End If
                    calculsphaut.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' Random operand order, drawn as above.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculsphaut.chiffre1.Text = chiffre2b
                        calculsphaut.chiffre2.Text = chiffre1h
                    Else
                        calculsphaut.chiffre1.Text = chiffre1h
                        calculsphaut.chiffre2.Text = chiffre2b
                    End If
                    calculsphaut.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculsphaut.chiffre1.Text = chiffre2b
                        calculsphaut.chiffre2.Text = chiffre1h
                    Else
                        calculsphaut.chiffre1.Text = chiffre1h
                        calculsphaut.chiffre2.Text = chiffre2b
                    End If
                    calculsphaut.signe1.Text = ":"
                End If
                ' The second row appears only if the left-hand neighbour was found.
                If trd3 = 1 Then
                    '   droite
                    If operation = 1 Then
                        ' For addition the neighbour's number, chiffre3d, leads.
                        calculsphaut.chiffre3.Text = chiffre3d
                        calculsphaut.chiffre4.Text = chiffre1g
                        calculsphaut.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculsphaut.chiffre3.Text = chiffre3d
                            calculsphaut.chiffre4.Text = chiffre1g
                        Else
                            calculsphaut.chiffre3.Text = chiffre1g
                            calculsphaut.chiffre4.Text = chiffre3d
                        End If
                        calculsphaut.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculsphaut.chiffre3.Text = chiffre3d
                            calculsphaut.chiffre4.Text = chiffre1g
                        Else
                            calculsphaut.chiffre3.Text = chiffre1g
                            calculsphaut.chiffre4.Text = chiffre3d
                        End If
                        calculsphaut.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculsphaut.chiffre3.Text = chiffre3d
                            calculsphaut.chiffre4.Text = chiffre1g
                        Else
                            calculsphaut.chiffre3.Text = chiffre1g
                            calculsphaut.chiffre4.Text = chiffre3d
                        End If
                        calculsphaut.signe2.Text = ":"
                    End If
                End If
                ' The third row appears only if the right-hand neighbour was found.
                If trh3 = 1 Then
                    '   gauche
                    If operation = 1 Then
                        ' For addition the neighbour's number, chiffre4g, leads.
                        calculsphaut.chiffre5.Text = chiffre4g
                        calculsphaut.chiffre6.Text = chiffre1d
                        calculsphaut.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculsphaut.chiffre5.Text = chiffre4g
                            calculsphaut.chiffre6.Text = chiffre1d
                        Else
                            calculsphaut.chiffre5.Text = chiffre1d
                            calculsphaut.chiffre6.Text = chiffre4g
                        End If
                        calculsphaut.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculsphaut.chiffre5.Text = chiffre4g
                            calculsphaut.chiffre6.Text = chiffre1d
                        Else
                            calculsphaut.chiffre5.Text = chiffre1d
                            calculsphaut.chiffre6.Text = chiffre4g
                        End If
                        calculsphaut.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculsphaut.chiffre5.Text = chiffre4g
                            calculsphaut.chiffre6.Text = chiffre1d
                        Else
                            calculsphaut.chiffre5.Text = chiffre1d
                            calculsphaut.chiffre6.Text = chiffre4g
                        End If
                        calculsphaut.signe3.Text = ":"
                    End If
                End If
                '   desactirve pour 0
                If trd3 = 0 Then
                    ' The blanked second row shows "/" and its result box is disabled.
                    calculsphaut.chiffre3.Text = "/"
                    calculsphaut.chiffre4.Text = "/"
                    calculsphaut.resultat2.Text = "/"
                    calculsphaut.resultat2.Enabled = False
                End If
                ' The blanked third row is treated the same way.
                If trh3 = 0 Then
                    calculsphaut.chiffre5.Text = "/"
                    calculsphaut.chiffre6.Text = "/"
                    calculsphaut.resultat3.Text = "/"
                    calculsphaut.resultat3.Enabled = False
                End If
                ' With both extra rows blank, the total box is also blanked and disabled.
                If trd3 = 0 And trh3 = 0 Then
                    calculsphaut.total.Text = "/"
                    calculsphaut.total.Enabled = False
                End If
                '   multiple
                If chiffremultiple = 1 Then
                    ' The multiple prefixes are set for the first pair, and for the other pairs
                    ' only when trd3 or trh3 is set.
                    calculsphaut.m1.Text = nombrechiffre & " x"
                    calculsphaut.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculsphaut.m3.Text = nombrechiffre & " x"
                        calculsphaut.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculsphaut.m5.Text = nombrechiffre & " x"
                        calculsphaut.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' When no branch snapped, the piece returns to triangle48_1's position. It was never
        ' disabled, so Enabled is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle48_2.Top = triangle48_1.Top
            triangle48_2.Left = triangle48_1.Left
        End If
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '                                                   AJOUT COMPTEUR----------------------------------------------------------------------------------
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' compteurtriangle counts placed pieces across releases. It is raised only here, on
            ' the success path, because every rejection left earlier with Exit Sub.
            compteurtriangle += 1
            ' The integer count is shown as text in the compteur label.
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
