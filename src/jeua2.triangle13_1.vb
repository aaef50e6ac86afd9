' Places a dropped puzzle piece, triangle13_1, beside pieces already fixed on Panel1 and turns
' each matching edge into an arithmetic exercise. Its mouse-up handler finds fixed pieces by
' building names "triangle{n}_{m}" and derives colour and number keys from those names. It reads
' the shared fields couleur, chiffreg, chiffred and chiffreh right after calling couleur_triangle
' and chiffrage. A snap disables the piece and sets a flag, and exact-position checks then add up
' to two more exercise rows, while a rejected edge or an overlap sends the piece back to
' triangle13_2's position. The flags, operation and chiffremultiple decide what a new calculseul
' window shows.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Handles every mouse release on triangle13_1. After a left release it snaps the piece next to
    ''' an already placed piece whose touching edge has a matching colour, checks its other
    ''' neighbours, and opens a calculseul window with the exercises those edges form. The three
    ''' placements are tried in order: next to a piece on its left (trg1), next to a piece on its
    ''' right (trg2), then above a piece (trg3). A later one is tried only when no earlier one
    ''' snapped.
    ''' </summary>
    Private Sub triangle13_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle13_1.MouseUpEvent
        ' A right-button release swaps triangle13_1 for triangle13_2. The placement logic below does
        ' not run after a right release.
        If e.button = 2 Then
            ' triangle13_1 is only hidden here: its Top, Left and Enabled state are left as they
            ' were, and triangle13_2 is brought to the front so it sits above the other controls
            ' on the panel.
            triangle13_1.Visible = False
            triangle13_2.Visible = True
            triangle13_2.BringToFront()
            Exit Sub
        End If
        ' Only button value 1 clears _mouseDown, but any button value other than 2 goes on to the
        ' placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        'réinitialise tous les  variables 
        trg1 = 0
        ' Together with trg1 above, these nine flags are shared fields read all through this
        ' handler. Clearing them first means a 1 left over from an earlier call cannot open an
        ' exercise row or raise the counter. Each path sets its g flag on the snap and its d and h
        ' flags only when a further edge matches.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        '----------------------------------------------------------------------------------------------------------------------------
        chiffre1g = 4
        ' With chiffre1g above, these fixed values are triangle13_1's own numbers. chiffre1g is
        ' paired with numbers read through a neighbour's 'd' key, chiffre1d with those read
        ' through a 'g' key, and chiffre1b with those read through an 'h' key.
        chiffre1d = 9
        chiffre1b = 7
        '-----------------------------------------------------------------------------------------------------------------------------------------

        For a = 1 To 61
            ' Candidate neighbours are named triangle1_2 up to triangle61_6 with an even second
            ' number only (2, 4 or 6), so triangle13_1 itself is not a candidate in this scan.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' For each of the 183 generated names the whole Panel1.Controls collection is
                ' walked to find the control carrying that name. A name with no matching control
                ' is simply passed over.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled pieces count as already placed, since this handler disables
                        ' triangle13_1 itself when it snaps. A piece must also have its Top above
                        ' socle1.Top minus one triangle1_1 height: with socle1.Top 500 and a
                        ' height of 60, a piece at Top 440 or more is skipped.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            '--------------------
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The colour key is built and couleur_triangle is called for every
                            ' disabled candidate that passes the height test, before its position
                            ' is compared. The resulting couleur only matters for the candidate
                            ' inside the snap window.
                            couleur_triangle()

                            ' The piece must lie within 10 pixels, either way, of the slot 30
                            ' pixels to the right of the neighbour at the same height. Example: a
                            ' neighbour at Left 100, Top 200 and triangle13_1 dropped at Left 135,
                            ' Top 205 give 135 - 130 = 5 and 205 - 200 = 5, both inside, so it
                            ' snaps to Left 130, Top 200.
                            If triangle13_1.Top - ctrl.Top <= 10 And triangle13_1.Top - ctrl.Top >= -10 And triangle13_1.Left - (ctrl.Left + 30) <= 10 And triangle13_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' (couleur = 1) = True is the same test as couleur = 1, so this
                                ' edge is accepted for couleur 1 or 4. The other checks accept 3
                                ' or 4 for a 'g' key and 2 or 4 for an 'h' key, so couleur 4
                                ' passes every edge test.
                                If couleur = 1 = True Or couleur = 4 Then
                                    ' chiffre gets the same key as couleur1, and chiffrage is
                                    ' called before chiffred is read. chiffre2d therefore takes
                                    ' the number found for this neighbour, which becomes the first
                                    ' operand source of row 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    '----------------------------------------------------------------------

                                    triangle13_1.Top = ctrl.Top
                                    ' After these two assignments the piece sits exactly on the
                                    ' grid: same Top, and the neighbour's Left plus 30. The later
                                    ' edge and overlap checks compare positions with '=', so they
                                    ' can only find pieces once this alignment has been made.
                                    triangle13_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, so other scans that
                                    ' look for disabled pieces will treat it as a neighbour.
                                    triangle13_1.Enabled = False
                                    ' trg1 = 1 keeps the other two placement paths from running
                                    ' and opens the edge checks and the exercise window below. The
                                    ' scan keeps going after a snap, so a later candidate is
                                    ' tested against the new position.
                                    trg1 = 1

                                Else

                                    ' An in-range neighbour whose edge colour does not match
                                    ' rejects the drop. The piece goes back to triangle13_2's
                                    ' position and the handler stops, so no flag, window or
                                    ' counter change follows, even if a candidate further on would
                                    ' have matched.
                                    triangle13_1.Top = triangle13_2.Top
                                    triangle13_1.Left = triangle13_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '-----------------------------------------------------------------
        'oper 3 triangle

        If trg1 = 1 Then
            ' Second edge for the first path: a placed piece exactly one slot (30 pixels) to the
            ' right at the same Top. Unlike the snap scan, no socle1 height limit applies here.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' The right-hand piece touches with its left side, so its 'g' key
                                ' is the one looked up.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                '--------------------
                                If triangle13_1.Left + 30 = ctrl2.Left And triangle13_1.Top = ctrl2.Top Then
                                    ' Accepted for couleur 3 or 4. The number is then read from
                                    ' chiffreg through the same key into chiffre3g, which row 2
                                    ' pairs with chiffre1d.
                                    If couleur = 3 = True Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatched second edge undoes the snap. The piece
                                        ' returns to triangle13_2's position and is enabled again
                                        ' so it can be dragged. trg1 stays 1, but the handler
                                        ' exits before the window and the counter.
                                        triangle13_1.Top = triangle13_2.Top
                                        triangle13_1.Left = triangle13_2.Left
                                        triangle13_1.Enabled = True

                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next

                Next

            Next
        End If
        '------------------------------------------------------------------
        If trg1 = 1 Then
            ' Third edge: a placed piece exactly 53 pixels lower at the same Left. Its 'h' key is
            ' accepted for couleur 2 or 4, and its number goes to chiffre4h for row 3, paired with
            ' chiffre1b.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()
                                '-----------
                                If triangle13_1.Top + 53 = ctrl3.Top And triangle13_1.Left = ctrl3.Left Then
                                    If couleur = 2 = True Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle13_1.Top = triangle13_2.Top
                                        triangle13_1.Left = triangle13_2.Left
                                        triangle13_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next


                Next


            Next
        End If
        '-----------------------------------------------------------------------------------
        'enable le triangle pour oper4 triangle
        For h = 1 To 61
            ' Overlap check: a placed piece with an odd second number (1, 3 or 5) at exactly the
            ' same Top and Left as triangle13_1 means the slot is already taken. This runs even
            ' when trg1 is 0, against the piece's unsnapped position.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' After a snap triangle13_1 is disabled and its name fits this pattern
                            ' (h = 13, i = 1), so the name test keeps it from matching itself.
                            If triangle13_1.Top = ctrl4.Top And triangle13_1.Left = ctrl4.Left And ctrl4.Name <> "triangle13_1" Then

                                triangle13_1.Enabled = True

                                ' A taken slot undoes the drop the same way a colour mismatch
                                ' does, before any window is opened or the counter is raised.
                                triangle13_1.Top = triangle13_2.Top
                                triangle13_1.Left = triangle13_2.Left
                                triangle13_1.Enabled = True
                                Exit Sub

                            End If


                        End If

                    End If

                Next

            Next


        Next

        '----------------------------------------------------------------------------------------------------------------------
        'affiche calculseul pour additions 
        If trg1 = 1 Then
            ' Each successful snap opens its own new calculseul window, shown before its fields
            ' are filled. Row 1 pairs the left neighbour's chiffre2d with this piece's chiffre1g.
            Dim coulseul As New calculseul
            coulseul.Show()
            ' operation selects the exercise: 1 gives '+', 2 gives '-', 3 gives 'x', 4 gives ':'.
            ' Any other value leaves the row's numbers and sign unset; the same choice is made for
            ' every row of every window below.
            If operation = 1 Then
                coulseul.chiffre1.Text = chiffre2d
                coulseul.chiffre2.Text = chiffre1g
                coulseul.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' For subtraction the larger number goes first, so the difference is not
                    ' negative: chiffre2d = 3 and chiffre1g = 4 give 4 - 3. On a tie the Else
                    ' branch puts chiffre1g first, which shows the same two numbers.
                    If chiffre2d > chiffre1g Then
                        coulseul.chiffre1.Text = chiffre2d
                        coulseul.chiffre2.Text = chiffre1g
                    Else
                        coulseul.chiffre1.Text = chiffre1g
                        coulseul.chiffre2.Text = chiffre2d

                    End If
                    coulseul.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        Randomize()
                        ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int
                        ' gives 1 or 2. This picks one of the two factor orders at random.
                        ' Randomize reseeds from the system timer before each draw.
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            coulseul.chiffre1.Text = chiffre2d
                            coulseul.chiffre2.Text = chiffre1g
                        Else
                            coulseul.chiffre1.Text = chiffre1g
                            coulseul.chiffre2.Text = chiffre2d
                        End If
                        coulseul.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division uses the same larger-first rule as subtraction: chiffre1g =
                            ' 4 and chiffre2d = 8 give 8 : 4.
                            If chiffre2d > chiffre1g Then
                                coulseul.chiffre1.Text = chiffre2d
                                coulseul.chiffre2.Text = chiffre1g
                            Else
                                coulseul.chiffre1.Text = chiffre1g
                                coulseul.chiffre2.Text = chiffre2d
                            End If
                            coulseul.signe1.Text = ":"
                        End If
                    End If
                End If
            End If

            ' Row 2 is filled only when the right-hand edge matched. It pairs chiffre3g with
            ' chiffre1d, following the same per-operation ordering as row 1.
            If trd1 = 1 Then

                If operation = 1 Then
                    coulseul.chiffre3.Text = chiffre3g
                    coulseul.chiffre4.Text = chiffre1d
                    coulseul.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            coulseul.chiffre3.Text = chiffre3g
                            coulseul.chiffre4.Text = chiffre1d
                        Else
                            coulseul.chiffre3.Text = chiffre1d
                            coulseul.chiffre4.Text = chiffre3g

                        End If
                        coulseul.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                coulseul.chiffre3.Text = chiffre3g
                                coulseul.chiffre4.Text = chiffre1d
                            Else
                                coulseul.chiffre3.Text = chiffre1d
                                coulseul.chiffre4.Text = chiffre3g
                            End If
                            coulseul.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    coulseul.chiffre3.Text = chiffre3g
                                    coulseul.chiffre4.Text = chiffre1d
                                Else
                                    coulseul.chiffre3.Text = chiffre1d
                                    coulseul.chiffre4.Text = chiffre3g
                                End If
                                coulseul.signe2.Text = ":"
                            End If

                        End If
                    End If
                End If
            End If


            '---------

            If trh1 = 1 Then

                ' Row 3 is filled only when the piece below matched. It pairs chiffre4h with
                ' chiffre1b under the same ordering rules.
                If operation = 1 Then
                    coulseul.chiffre5.Text = chiffre4h
                    coulseul.chiffre6.Text = chiffre1b
                    coulseul.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            coulseul.chiffre5.Text = chiffre4h
                            coulseul.chiffre6.Text = chiffre1b
                        Else
                            coulseul.chiffre5.Text = chiffre1b
                            coulseul.chiffre6.Text = chiffre4h

                        End If
                        coulseul.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                coulseul.chiffre5.Text = chiffre4h
                                coulseul.chiffre6.Text = chiffre1b
                            Else
                                coulseul.chiffre5.Text = chiffre1b
                                coulseul.chiffre6.Text = chiffre4h
                            End If
                            coulseul.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4h > chiffre1b Then
                                    coulseul.chiffre5.Text = chiffre4h
                                    coulseul.chiffre6.Text = chiffre1b
                                Else
                                    coulseul.chiffre5.Text = chiffre1b
                                    coulseul.chiffre6.Text = chiffre4h
                                End If
                                coulseul.signe3.Text = ":"
                            End If

                        End If
                    End If
                End If
            End If
            '--------------------------------------------------------------------
            If trd1 = 0 Then
                ' A row with no matching neighbour shows '/' in both number fields and in its
                ' answer field, and that answer field is disabled.
                coulseul.chiffre3.Text = "/"
                coulseul.chiffre4.Text = "/"
                coulseul.resultat2.Text = "/"
                coulseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                coulseul.chiffre5.Text = "/"
                coulseul.chiffre6.Text = "/"
                coulseul.resultat3.Text = "/"
                coulseul.resultat3.Enabled = False
            End If
            ' The total is blanked and disabled only when both extra rows are missing. With one
            ' extra row present, it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                coulseul.total.Text = "/"
                coulseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels beside the numbers in use are set to
            ' nombrechiffre followed by ' x', so nombrechiffre 3 gives '3 x'. m1 and m2 are set
            ' whenever the window opens, and rows 2 and 3 only when their edge matched.
            If chiffremultiple = 1 Then
                coulseul.m1.Text = nombrechiffre & " x"
                coulseul.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    coulseul.m3.Text = nombrechiffre & " x"
                    coulseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    coulseul.m5.Text = nombrechiffre & " x"
                    coulseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        '----------------------------------------------------------------------------------------------------------------------------
        'les triangles autour du 14 1ére rangée triangle pour oper 2 
        If trg1 = 0 Then
            ' Second placement, tried only when the first did not snap: the neighbour lies to the
            ' right of triangle13_1. The same candidate names and height limit are used, but the
            ' neighbour's 'g' key is tested, accepting couleur 3 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                '--------------------
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The slot is 30 pixels to the left of the neighbour. Example: a
                                ' neighbour at Left 200, Top 150 and the piece at Left 165, Top
                                ' 142 give 165 - 170 = -5 and 142 - 150 = -8, both within ±10, so
                                ' it snaps to Left 170, Top 150.
                                If triangle13_1.Top - ctrl.Top <= 10 And triangle13_1.Top - ctrl.Top >= -10 And triangle13_1.Left - (ctrl.Left - 30) <= 10 And triangle13_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 = True Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g takes the right-hand neighbour's number and is
                                        ' paired with chiffre1d in row 1 of this path's window.
                                        chiffre2g = chiffreg

                                        '----------------------------------------------------------------------

                                        triangle13_1.Top = ctrl.Top
                                        triangle13_1.Left = ctrl.Left - 30
                                        triangle13_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only here; this handler neither reads
                                        ' nor clears it.
                                        gauche = 1
                                    Else

                                        ' A colour mismatch here rejects the drop just as in the
                                        ' first path, before any further check.
                                        triangle13_1.Top = triangle13_2.Top
                                        triangle13_1.Left = triangle13_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '-----------------------------------------------------------------
            'oper 3 triangle

            If trg2 = 1 Then
                ' With the piece snapped left of its first neighbour, the other side is checked: a
                ' placed piece exactly 30 pixels to the left at the same Top. Its 'd' key must
                ' give couleur 1 or 4, and its number goes to chiffre3d for row 2.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    '--------------------
                                    If triangle13_1.Left - 30 = ctrl2.Left And triangle13_1.Top = ctrl2.Top Then
                                        If couleur = 1 = True Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle13_1.Top = triangle13_2.Top
                                            triangle13_1.Left = triangle13_2.Left
                                            triangle13_1.Enabled = True

                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next

                    Next

                Next
            End If
            '------------------------------------------------------------------
            If trg2 = 1 Then
                ' The piece below is checked exactly as in the first path, at 53 pixels lower and
                ' the same Left, filling chiffre4h and trh2 for row 3.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()
                                    '-----------
                                    If triangle13_1.Top + 53 = ctrl3.Top And triangle13_1.Left = ctrl3.Left Then
                                        If couleur = 2 = True Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle13_1.Top = triangle13_2.Top
                                            triangle13_1.Left = triangle13_2.Left
                                            triangle13_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next


                    Next


                Next
            End If
            '-----------------------------------------------------------------------------------
            'enable le triangle pour oper4 triangle
            For h = 1 To 61
                ' Same overlap check as in the first path, run on the position this path left the
                ' piece at. It also runs when trg2 is 0.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then


                                If triangle13_1.Top = ctrl4.Top And triangle13_1.Left = ctrl4.Left And ctrl4.Name <> "triangle13_1" Then


                                    triangle13_1.Enabled = True
                                    triangle13_1.Top = triangle13_2.Top
                                    triangle13_1.Left = triangle13_2.Left
                                    triangle13_1.Enabled = True
                                    Exit Sub

                                End If
                            End If

                        End If

                    Next

                Next


            Next

            '----------------------------------------------------------------------------------------------------------------------
            'affiche calculseul pour additions 
            If trg2 = 1 Then
                ' In this window, row 1 pairs the right-hand neighbour's chiffre2g with chiffre1d.
                ' Row 2 pairs chiffre3d, from the piece on the left, with chiffre1g.
                Dim coulseul2 As New calculseul
                coulseul2.Show()
                If operation = 1 Then
                    coulseul2.chiffre1.Text = chiffre2g
                    coulseul2.chiffre2.Text = chiffre1d
                    coulseul2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            coulseul2.chiffre1.Text = chiffre2g
                            coulseul2.chiffre2.Text = chiffre1d
                        Else
                            coulseul2.chiffre1.Text = chiffre1d
                            coulseul2.chiffre2.Text = chiffre2g

                        End If
                        coulseul2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                coulseul2.chiffre1.Text = chiffre2g
                                coulseul2.chiffre2.Text = chiffre1d
                            Else
                                coulseul2.chiffre1.Text = chiffre1d
                                coulseul2.chiffre2.Text = chiffre2g
                            End If

                            coulseul2.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    coulseul2.chiffre1.Text = chiffre2g
                                    coulseul2.chiffre2.Text = chiffre1d
                                Else
                                    coulseul2.chiffre1.Text = chiffre1d
                                    coulseul2.chiffre2.Text = chiffre2g
                                End If
                                coulseul2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                '---------------------------------------------------------------------------
                If trd2 = 1 Then

                    ' Row 2 uses chiffre3d and chiffre1g; subtraction and division again put the
                    ' larger number first.
                    If operation = 1 Then
                        coulseul2.chiffre3.Text = chiffre3d
                        coulseul2.chiffre4.Text = chiffre1g
                        coulseul2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                coulseul2.chiffre3.Text = chiffre3d
                                coulseul2.chiffre4.Text = chiffre1g
                            Else
                                coulseul2.chiffre3.Text = chiffre1g
                                coulseul2.chiffre4.Text = chiffre3d

                            End If
                            coulseul2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    coulseul2.chiffre3.Text = chiffre3d
                                    coulseul2.chiffre4.Text = chiffre1g
                                Else
                                    coulseul2.chiffre3.Text = chiffre1g
                                    coulseul2.chiffre4.Text = chiffre3d
                                End If
                                coulseul2.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        coulseul2.chiffre3.Text = chiffre3d
                                        coulseul2.chiffre4.Text = chiffre1g
                                    Else
                                        coulseul2.chiffre3.Text = chiffre1g
                                        coulseul2.chiffre4.Text = chiffre3d
                                    End If
                                    coulseul2.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If


                '---------

                If trh2 = 1 Then

                    ' Row 3 again pairs chiffre4h from the piece below with chiffre1b.
                    If operation = 1 Then
                        coulseul2.chiffre5.Text = chiffre4h
                        coulseul2.chiffre6.Text = chiffre1b
                        coulseul2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                coulseul2.chiffre5.Text = chiffre4h
                                coulseul2.chiffre6.Text = chiffre1b
                            Else
                                coulseul2.chiffre5.Text = chiffre1b
                                coulseul2.chiffre6.Text = chiffre4h

                            End If
                            coulseul2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    coulseul2.chiffre5.Text = chiffre4h
                                    coulseul2.chiffre6.Text = chiffre1b
                                Else
                                    coulseul2.chiffre5.Text = chiffre1b
                                    coulseul2.chiffre6.Text = chiffre4h
                                End If
                                coulseul2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        coulseul2.chiffre5.Text = chiffre4h
                                        coulseul2.chiffre6.Text = chiffre1b
                                    Else
                                        coulseul2.chiffre5.Text = chiffre1b
                                        coulseul2.chiffre6.Text = chiffre4h
                                    End If
                                    coulseul2.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Rows without a matched edge are blanked and disabled as in the first window, and
                ' the total only when both are missing.
                If trd2 = 0 Then
                    coulseul2.chiffre3.Text = "/"
                    coulseul2.chiffre4.Text = "/"
                    coulseul2.resultat2.Text = "/"
                    coulseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    coulseul2.chiffre5.Text = "/"
                    coulseul2.chiffre6.Text = "/"
                    coulseul2.resultat3.Text = "/"
                    coulseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    coulseul2.total.Text = "/"
                    coulseul2.total.Enabled = False
                End If


                ' Same m-label rule as the first window, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    coulseul2.m1.Text = nombrechiffre & " x"
                    coulseul2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        coulseul2.m3.Text = nombrechiffre & " x"
                        coulseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        coulseul2.m5.Text = nombrechiffre & " x"
                        coulseul2.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        '----------------------------------------------------------------------------------------------------------------------------
        'les triangles autour du 14 2eme rangée triangle pour oper 2 
        If trg1 = 0 And trg2 = 0 Then

            ' Third placement, tried only when neither side snapped: the piece is set on top of a
            ' placed piece below it.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                '--------------------
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Adding 53 compares triangle13_1.Top with ctrl.Top - 53. Example:
                                ' ctrl at Top 300, Left 100 and the piece at Top 250, Left 104
                                ' give 250 - 300 + 53 = 3 and 104 - 100 = 4, both within ±10, so
                                ' it snaps to Top 247, Left 100.
                                If triangle13_1.Top - ctrl.Top + 53 <= 10 And triangle13_1.Top - ctrl.Top + 53 >= -10 And triangle13_1.Left - ctrl.Left <= 10 And triangle13_1.Left - ctrl.Left >= -10 Then
                                    ' The lower piece's 'h' key is accepted for couleur 2 or 4,
                                    ' the same colours the other paths accept for a piece below.
                                    If couleur = 2 = True Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h takes the lower piece's number and is paired
                                        ' with chiffre1b in row 1 of this path's window.
                                        chiffre2h = chiffreh
                                        '----------------------------------------------------------------------
                                        triangle13_1.Top = ctrl.Top - 53
                                        triangle13_1.Left = ctrl.Left
                                        triangle13_1.Enabled = False
                                        trg3 = 1
                                    Else

                                        triangle13_1.Top = triangle13_2.Top
                                        triangle13_1.Left = triangle13_2.Left
                                        ' A colour mismatch with the lower piece sends the drop
                                        ' back and stops, like the other snap scans.
                                        Exit Sub

                                    End If

                                End If

                            End If
                        End If
                    Next

                Next

            Next
            '-----------------------------------------------------------------
            'oper 3 triangle
            If trg3 = 1 Then
                ' With the piece sitting on the lower one, a placed piece exactly 30 pixels to the
                ' left at the same Top is checked through its 'd' key (couleur 1 or 4), setting
                ' chiffre3d and trd3.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    '--------------------
                                    If triangle13_1.Left - 30 = ctrl2.Left And triangle13_1.Top = ctrl2.Top Then
                                        If couleur = 1 = True Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else

                                            triangle13_1.Top = triangle13_2.Top
                                            triangle13_1.Left = triangle13_2.Left
                                            triangle13_1.Enabled = True

                                            Exit Sub
                                        End If
                                        '-------------------------------------------------

                                    End If

                                End If
                            End If

                        Next

                    Next

                Next
            End If
            '------------------------------------------------------------------
            If trg3 = 1 Then

                ' A placed piece exactly 30 pixels to the right at the same Top is checked through
                ' its 'g' key (couleur 3 or 4), setting chiffre3g and the same trd3 flag used for
                ' the left side.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    '-----------
                                    If triangle13_1.Left + 30 = ctrl3.Left And triangle13_1.Top = ctrl3.Top Then
                                        If couleur = 3 = True Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle13_1.Top = triangle13_2.Top
                                            triangle13_1.Left = triangle13_2.Left
                                            triangle13_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next


                    Next


                Next
            End If
            '-----------------------------------------------------------------------------------
            'enable le triangle pour oper4 triangle
            For h = 1 To 61
                ' Same overlap check on the position left by the third path; it runs even when
                ' trg3 is 0.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then

                                If triangle13_1.Top = ctrl4.Top And triangle13_1.Left = ctrl4.Left And ctrl4.Name <> "triangle13_1" Then


                                    triangle13_1.Enabled = True
                                    triangle13_1.Top = triangle13_2.Top
                                    triangle13_1.Left = triangle13_2.Left
                                    triangle13_1.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            '----------------------------------------------------------------------------------------------------------------------
            'affiche calculseul pour additions 
            If trg3 = 1 Then

                ' Row 1 of this window pairs chiffre2h with chiffre1b, and row 2, when trd3 is
                ' set, pairs chiffre3d with chiffre1g.
                Dim coulseul3 As New calculseul
                coulseul3.Show()
                If operation = 1 Then
                    coulseul3.chiffre1.Text = chiffre2h
                    coulseul3.chiffre2.Text = chiffre1b
                    coulseul3.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2h > chiffre1b Then
                            coulseul3.chiffre1.Text = chiffre2h
                            coulseul3.chiffre2.Text = chiffre1b
                        Else
                            coulseul3.chiffre1.Text = chiffre1b
                            coulseul3.chiffre2.Text = chiffre2h

                        End If
                        coulseul3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                coulseul3.chiffre1.Text = chiffre2h
                                coulseul3.chiffre2.Text = chiffre1b
                            Else
                                coulseul3.chiffre1.Text = chiffre1b
                                coulseul3.chiffre2.Text = chiffre2h
                            End If
                            coulseul3.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    coulseul3.chiffre1.Text = chiffre2h
                                    coulseul3.chiffre2.Text = chiffre1b
                                Else
                                    coulseul3.chiffre1.Text = chiffre1b
                                    coulseul3.chiffre2.Text = chiffre2h
                                End If
                                coulseul3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                '---------------------------------------------------------------------------
                If trd3 = 1 Then

                    If operation = 1 Then
                        coulseul3.chiffre3.Text = chiffre3d
                        coulseul3.chiffre4.Text = chiffre1g
                        coulseul3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                coulseul3.chiffre3.Text = chiffre3d
                                coulseul3.chiffre4.Text = chiffre1g
                            Else
                                coulseul3.chiffre3.Text = chiffre1g
                                coulseul3.chiffre4.Text = chiffre3d

                            End If
                            coulseul3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    coulseul3.chiffre3.Text = chiffre3d
                                    coulseul3.chiffre4.Text = chiffre1g
                                Else
                                    coulseul3.chiffre3.Text = chiffre1g
                                    coulseul3.chiffre4.Text = chiffre3d
                                End If
                                coulseul3.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        coulseul3.chiffre3.Text = chiffre3d
                                        coulseul3.chiffre4.Text = chiffre1g
                                    Else
                                        coulseul3.chiffre3.Text = chiffre1g
                                        coulseul3.chiffre4.Text = chiffre3d
                                    End If
                                    coulseul3.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If


                '---------

                If trh3 = 1 Then

                    If operation = 1 Then
                        coulseul3.chiffre5.Text = chiffre4h
                        coulseul3.chiffre6.Text = chiffre1b
                        coulseul3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                coulseul3.chiffre5.Text = chiffre4h
                                coulseul3.chiffre6.Text = chiffre1b
                            Else
                                coulseul3.chiffre5.Text = chiffre1b
                                coulseul3.chiffre6.Text = chiffre4h

                            End If
                            coulseul3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    coulseul3.chiffre5.Text = chiffre4h
                                    coulseul3.chiffre6.Text = chiffre1b
                                Else
                                    coulseul3.chiffre5.Text = chiffre1b
                                    coulseul3.chiffre6.Text = chiffre4h
                                End If
                                coulseul3.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        coulseul3.chiffre5.Text = chiffre4h
                                        coulseul3.chiffre6.Text = chiffre1b
                                    Else
                                        coulseul3.chiffre5.Text = chiffre1b
                                        coulseul3.chiffre6.Text = chiffre4h
                                    End If
                                    coulseul3.signe3.Text = ":"
                                End If

                            End If
                        End If
                    End If
                End If
                ' Missing rows are blanked and disabled under the same rules as the other two
                ' windows.
                If trd3 = 0 Then
                    coulseul3.chiffre3.Text = "/"
                    coulseul3.chiffre4.Text = "/"
                    coulseul3.resultat2.Text = "/"
                    coulseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    coulseul3.chiffre5.Text = "/"
                    coulseul3.chiffre6.Text = "/"
                    coulseul3.resultat3.Text = "/"
                    coulseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    coulseul3.total.Text = "/"
                    coulseul3.total.Enabled = False
                End If

                ' Same m-label rule as the other windows, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    coulseul3.m1.Text = nombrechiffre & " x"
                    coulseul3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        coulseul3.m3.Text = nombrechiffre & " x"
                        coulseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        coulseul3.m5.Text = nombrechiffre & " x"
                        coulseul3.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        '-------------------------------
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Each rejection above leaves with Exit Sub, so the counter only counts drops that
            ' snapped and passed every edge and overlap check. compteurtriangle is a shared
            ' running total.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        '------------------------------
        'permet le triangle 13 de rester sur les triangles 2 avec la saisie 
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' A drop that snapped nowhere returns the piece to triangle13_2's position without
            ' opening a window. Its Enabled state is not changed here.
            triangle13_1.Top = triangle13_2.Top
            triangle13_1.Left = triangle13_2.Left

        End If
    End Sub

End Class
