' Handles the release of the triangle57_6 piece. A right click swaps it for triangle57_1; any
' other release tries to attach it to a disabled, already placed piece in Panel1. Three placements
' are tried in order: right of, left of, then below a placed piece, each only when the earlier
' ones did not match. Each placement snaps the piece within a 10-pixel window and tests the colour
' of the touching side. Once placed, the piece's other sides are checked against exact neighbours,
' and any failed test puts it back at triangle57_1's position and ends the handler. An accepted
' drop fills one calculseul window with one line per touching side and raises the shared counter.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Right button swaps this piece for triangle57_1. Then, for any other button, the piece tries
    ''' to snap right of, left of, or below a placed piece whose facing side colour matches. On
    ''' success it opens one exercise window with a sum per touching piece and counts the piece.
    ''' </summary>
    Private Sub triangle57_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle57_6.MouseUpEvent
        ' Right button hides this piece and shows triangle57_1 over the other pieces. The snap logic
        ' below does not run for triangle57_6.
        If e.button = 2 Then
            ' The swap runs before any flag is reset or any position is read, so a right click
            ' never changes the placement state of other pieces. BringToFront keeps triangle57_1
            ' above its sibling controls.
            triangle57_6.Visible = False
            triangle57_1.Visible = True
            triangle57_1.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only a left-button release clears the drag flag. A release of another non-right
            ' button still runs the snap logic below but leaves _MouseDown unchanged.
            _MouseDown = False
        End If
        ' The branches below are chosen from these flags. trg1, trg2 and trg3 mark a first
        ' attachment on the right, on the left or below. The trd and trh flags mark whether the
        ' second and third exercise lines exist. Clearing them here means the tests see only the
        ' current drop.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed values for this piece, one per side letter. Each exercise line pairs one of them
        ' with the value read from the neighbour's facing side, for example chiffre2d with
        ' chiffre1g = 1 when the piece sits right of another.
        chiffre1g = 1
        chiffre1d = 3
        chiffre1h = 6

        '*********
        'D'ABORD A DROITE
        'tri1=1
        For a = 1 To 61
            ' Only odd-numbered pieces (_1, _3, _5) of the 61 groups are attachment candidates;
            ' even-numbered ones are handled by the overlap check further down. Each candidate
            ' name triggers a scan of all of Panel1.Controls, so one pass makes 183 panel scans.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate must already be placed, which shows as Enabled = False. The
                        ' dropped piece must also sit higher than socle1's top minus one piece
                        ' height, so a drop on or near the base never attaches.
                        If ctrl.Enabled = False And triangle57_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle3_5 gives the key coul3_5d, the d-side key of that
                            ' candidate.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 has to be set
                            ' first; the value tested below is the candidate's d-side colour.
                            couleur_triangle()
                            ' Snap window: the piece must be within 10 pixels of the candidate's
                            ' Top and within 10 pixels of a spot 30 pixels to its right. Example:
                            ' candidate at Left 100, Top 200 and piece at Left 135, Top 195 gives
                            ' 135 - 130 = 5 and -5, so the piece snaps to Left 130, Top 200.
                            If triangle57_6.Top - ctrl.Top <= 10 And triangle57_6.Top - ctrl.Top >= -10 And triangle57_6.Left - (ctrl.Left + 30) <= 10 And triangle57_6.Left - (ctrl.Left + 30) >= -10 Then
                                '*****************************************************************************************************************************************
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffre is set before chiffrage is called and chiffred is
                                    ' read just after, giving the candidate's d-side value. It is
                                    ' stored in chiffre2d for the first exercise line.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    '******************************************************************
                                    triangle57_6.Top = ctrl.Top
                                    triangle57_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same mark the
                                    ' searches use to find placed pieces, and trg1 records the
                                    ' right-hand match. The loops do not exit on a match, so later
                                    ' candidates are compared with the snapped position.
                                    triangle57_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A couleur outside 1 to 4 rejects the drop. The piece goes
                                    ' back to triangle57_1's position and the handler ends before
                                    ' any window opens or the counter changes.
                                    triangle57_6.Top = triangle57_1.Top
                                    triangle57_6.Left = triangle57_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a
        ' The two neighbour searches run only after a right-hand snap. They compare exact
        ' coordinates, which line up only once the piece has been aligned to a placed piece.
        If trg1 = 1 Then

            'puis si oui la gauche est ce qui est libre
            For c = 1 To 61
                ' Looks for a placed odd-numbered piece exactly 30 pixels to the right at the same
                ' Top, the spot it would hold if it had been snapped right of this piece.
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' That right-hand neighbour faces this piece with its g side, so
                                ' the g key is built for it.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle57_6.Left + 30 = ctrl2.Left And triangle57_6.Top = ctrl2.Top Then
                                    ' Only couleur 2 or 4 is accepted on that side. The value then
                                    ' goes to chiffre3g, and trd1 marks the second exercise line
                                    ' as present.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejecting here also sets Enabled back to True, because
                                        ' the right-hand snap already disabled the piece. The
                                        ' handler ends with trg1 still 1, but no window opens and
                                        ' nothing is counted.
                                        triangle57_6.Top = triangle57_1.Top
                                        triangle57_6.Left = triangle57_1.Left
                                        triangle57_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c

        End If
        ' Runs after the right-hand neighbour search, so both neighbours can be found for one drop
        ' and give three exercise lines.
        If trg1 = 1 Then
            '1teme la cote dessus
            For f = 1 To 61
                ' The third side is a placed piece one row higher, exactly 53 pixels above at the
                ' same Left. This is the same row step that the snap-below branch uses.
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The piece above touches this one with its b side. couleur 3 or 4
                                ' is accepted, and its value is stored in chiffre4b for the third
                                ' line.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Exact equality, e.g. a piece snapped to Top 200 matches a placed
                                ' piece at Top 147 with the same Left.
                                If triangle57_6.Top - 53 = ctrl3.Top And triangle57_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' Same rejection as for the right neighbour: back to
                                        ' triangle57_1's spot, re-enabled, no window and no count.
                                        triangle57_6.Top = triangle57_1.Top
                                        triangle57_6.Left = triangle57_1.Left
                                        triangle57_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If
        '******************************************************************************
        For h = 1 To 61
            ' Overlap check over even-numbered pieces (_2, _4, _6). If a placed one sits at
            ' exactly this piece's Top and Left, the spot is taken and the drop is undone. The
            ' name test stops the piece from matching itself, since its own number 6 is among
            ' those scanned.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle57_6.Top = ctrl4.Top And triangle57_6.Left = ctrl4.Left And ctrl4.Name <> "triangle57_6" Then
                                ' The piece is enabled again and returned to triangle57_1's spot.
                                ' Exiting here skips the window and the counter even though trg1
                                ' may be 1.
                                triangle57_6.Enabled = True
                                triangle57_6.Top = triangle57_1.Top
                                triangle57_6.Left = triangle57_1.Left
                                triangle57_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h
        If trg1 = 1 Then
            ' A new calculseul window is created and shown for each accepted drop. Its fields are
            ' filled after Show from the values gathered by the passes above.
            Dim calcul As New calculseul
            calcul.Show()
            ' Timer2 is switched on and valide set to 1 as soon as the window opens, before its
            ' fields are filled.
            Timer2.Enabled = True
            valide.Text = 1
            ' operation selects the sign: 1 gives +, 3 gives x, and 2 and 4 give - and : with the
            ' larger value first. Example with operation 2: chiffre2d = 5 and chiffre1g = 1 shows
            ' 5 - 1. With chiffre2d = 1 the Else branch puts chiffre1g first, which gives the same
            ' pair.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 and picks the
                ' order of the two factors at random. Randomize first reseeds the generator from
                ' the system timer.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' The second line exists only when a right-hand neighbour was found. It pairs
            ' chiffre3g with chiffre1d = 3 under the same rules for each operation.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If
            ' The third line pairs chiffre4b, from the piece above, with chiffre1h = 6.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If
            ' Lines without a neighbour are shown as / and their result boxes are disabled, so
            ' only existing lines can be answered.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' With a single line there is nothing to total, so the total box is shown as / and
            ' disabled too.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the operands of every existing line get the prefix
            ' nombrechiffre followed by " x". Labels of absent lines are left as they were.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        'tri2 = 1
        If trg1 = 0 Then
            'tri3 il n y en a pas

            'tri4 le 1tres pres
            'puis les 3 autres puis  le 1teme pres et les 3 autres,idem pour la droite et le centre
            'D'abord A gauche
            For a = 1 To 61
                ' Runs only when no right-hand snap happened. It is the same search, but the
                ' target is 30 pixels left of the candidate, and the candidate's g side must give
                ' couleur 2 or 4.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle57_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: candidate at Left 100, Top 200 and piece at Left 75,
                                ' Top 204 gives 75 - 70 = 5 and 4, so the piece snaps to Left 70,
                                ' Top 200.
                                If triangle57_6.Top - ctrl.Top <= 10 And triangle57_6.Top - ctrl.Top >= -10 And triangle57_6.Left - (ctrl.Left - 30) <= 10 And triangle57_6.Left - (ctrl.Left - 30) >= -10 Then
                                    '*****************************************************************************************************************************************
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        '******************************************************************
                                        triangle57_6.Top = ctrl.Top
                                        triangle57_6.Left = ctrl.Left - 30
                                        triangle57_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this left-hand placement.
                                        gauche = 1
                                    Else
                                        ' On rejection the piece returns to triangle57_1's spot
                                        ' and the handler ends without opening a window or
                                        ' counting.
                                        triangle57_6.Top = triangle57_1.Top
                                        triangle57_6.Left = triangle57_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            If trg2 = 1 Then
                'puis aprés si oui la droite est ce qui est libre
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' The piece now exactly 30 pixels to the left faces this one
                                    ' with its d side, and any couleur from 1 to 4 is accepted.
                                    ' Its value, chiffre3d, becomes the second line paired with
                                    ' chiffre1g.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle57_6.Left - 30 = ctrl2.Left And triangle57_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle57_6.Top = triangle57_1.Top
                                            triangle57_6.Left = triangle57_1.Left
                                            triangle57_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            If trg2 = 1 Then
                '1teme la cote dessus
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    ' The piece above is tested exactly as in the right-hand
                                    ' branch and fills chiffre4b and trh2.
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle57_6.Top - 53 = ctrl3.Top And triangle57_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle57_6.Top = triangle57_1.Top
                                            triangle57_6.Left = triangle57_1.Left
                                            triangle57_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' Same overlap check on even-numbered pieces. It runs even when trg2 is 0, where the
            ' comparison uses the unsnapped drop position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle57_6.Top = ctrl4.Top And triangle57_6.Left = ctrl4.Left And ctrl4.Name <> "triangle57_6" Then
                                    triangle57_6.Enabled = True
                                    triangle57_6.Top = triangle57_1.Top
                                    triangle57_6.Left = triangle57_1.Left
                                    triangle57_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            If trg2 = 1 Then
                ' Layout of this window: line one pairs chiffre2g with chiffre1d = 3, line two
                ' pairs chiffre3d with chiffre1g = 1, and line three pairs chiffre4b with
                ' chiffre1h = 6.
                Dim calcul2 As New calculseul
                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = 1
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If
                ' The second line exists only when trd2 was set by the left neighbour search.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' Absent lines are blanked and disabled exactly as in the first window.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' tri1 = 2 et tri 2 = 1
        If trg1 = 0 And trg2 = 0 Then
            ' Tried only when neither side placement matched. The piece must be about 53 pixels
            ' below the candidate, within 10 pixels each way, and the candidate's b side must give
            ' couleur 3 or 4. Example: candidate at Left 100, Top 200 and piece at Left 96, Top
            ' 258 gives 258 - 200 - 53 = 5 and -4, a match.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle57_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle57_6.Top - ctrl.Top - 53 <= 10 And triangle57_6.Top - ctrl.Top - 53 >= -10 And triangle57_6.Left - ctrl.Left <= 10 And triangle57_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        '******************************************************************
                                        triangle57_6.Top = ctrl.Top + 53
                                        triangle57_6.Left = ctrl.Left
                                        ' The piece now sits 53 pixels under the candidate at the
                                        ' same Left (Top 253 in the example above). Disabling it
                                        ' marks it as placed for the exact neighbour tests that
                                        ' follow.
                                        triangle57_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle57_6.Top = triangle57_1.Top
                                        triangle57_6.Left = triangle57_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            If trg3 = 1 Then
                'puis si oui la gauche est ce qui est libre
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' Once under the candidate, a placed piece exactly 30 pixels
                                    ' to the left is read on its d side, accepting any couleur 1
                                    ' to 4, into chiffre3d.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle57_6.Left - 30 = ctrl2.Left And triangle57_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle57_6.Top = triangle57_1.Top
                                            triangle57_6.Left = triangle57_1.Left
                                            triangle57_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    ' A placed piece exactly 30 pixels to the right is read on its
                                    ' g side, accepting couleur 2 or 4, into chiffre4g. trh3 marks
                                    ' the third line.
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle57_6.Left + 30 = ctrl3.Left And triangle57_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle57_6.Top = triangle57_1.Top
                                            triangle57_6.Left = triangle57_1.Left
                                            triangle57_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' Overlap check on even-numbered pieces, as in the other branches.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle57_6.Top = ctrl4.Top And triangle57_6.Left = ctrl4.Left And ctrl4.Name <> "triangle57_6" Then
                                    triangle57_6.Enabled = True
                                    triangle57_6.Top = triangle57_1.Top
                                    triangle57_6.Left = triangle57_1.Left
                                    triangle57_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            If trg3 = 1 Then
                ' Layout of this window: chiffre2b with chiffre1h = 6, chiffre3d with chiffre1g =
                ' 1, and chiffre4g with chiffre1d = 3.
                Dim calcul3 As New calculseul
                calcul3.Show()
                Timer2.Enabled = True
                valide.Text = 1
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If

                ' Absent lines are blanked and disabled as in the other windows.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        'tri1=1 et tri2=2 et tri3=3
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No placement matched, so the piece is moved back to triangle57_1's spot. Enabled is
            ' not changed here because no branch disabled it.
            triangle57_6.Top = triangle57_1.Top
            triangle57_6.Left = triangle57_1.Left
        End If
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Counting happens only when the handler reaches its end with a placement. Every
            ' rejection and overlap exits earlier, so those leave compteurtriangle unchanged;
            ' compteur then shows the new total.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
