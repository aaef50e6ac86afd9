' Handles the release of the triangle25_6 piece over Panel1 by trying to attach it to a piece
' already placed there and, on success, opening a calculseul form that shows number pairs with a
' +, -, x or : sign. A right-button release swaps it for triangle25_1. Any other release tries
' three contact positions in a fixed order, each only if the previous one found nothing: 30 pixels
' right of a placed piece, 30 pixels left of one, then 53 pixels below one. A contact is accepted
' only when the couleur value tested after couleur_triangle runs suits that side, and chiffrage
' then supplies the neighbour's number, which is paired with this piece's own fixed values.
' Further neighbours found at exact offsets fill the form's second and third rows, an exact
' overlap with an even-suffixed piece cancels the drop, and the shared counter compteurtriangle
' rises once per release that attaches the piece.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' On any release other than the right button, the three attempts below run in order, and every
    ''' later Exit Sub first sends the piece to triangle25_1's position, so a rejected drop opens no
    ''' form and leaves the counter unchanged.
    ''' </summary>
    Private Sub triangle25_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle25_6.MouseUpEvent
        ' A right-button release hides this piece and shows triangle25_1 in its place. The snap
        ' checks below do not run on triangle25_6 after a right release.
        If e.button = 2 Then
            triangle25_6.Visible = False
            triangle25_1.Visible = True
            triangle25_1.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; other non-right buttons still run all the
        ' attachment checks below with the flag untouched.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags record, for attempts 1, 2 and 3, whether the first contact, the second
        ' neighbour and the third neighbour were found; they must start at 0 because later blocks
        ' test them to pick which attempt runs and which form rows get filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own fixed values. chiffre1g is always paired with a neighbour's d entry,
        ' chiffre1d with a g entry and chiffre1h with a b entry when the form rows are filled.
        chiffre1g = 9
        chiffre1d = 9
        chiffre1h = 4
        ' First attempt: find a placed piece that this one can sit 30 pixels to the right of. The
        ' candidates are the odd-suffixed names triangle1_1 to triangle61_5, 183 in all, and for
        ' each name the whole Panel1.Controls collection is walked to find the control with that
        ' name.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. The drop is also ignored
                        ' unless this piece's Top lies above socle1.Top minus triangle1_1's
                        ' height, so a release near socle1 never attaches here.
                        If ctrl.Enabled = False And triangle25_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives couleur1 = coul12_3d. couleur is tested right
                            ' after couleur_triangle runs, so couleur1 has to be set before that
                            ' call. The call is made for every placed candidate, even one far from
                            ' the piece.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' 10-pixel window on both axes around the spot 30 pixels right of the
                            ' target. Example: target at Top 200, Left 100 and release at Top 205,
                            ' Left 138 give differences 5 and 138 - 130 = 8, so the piece snaps to
                            ' Top 200, Left 130; a release at Left 141 gives 11 and is ignored.
                            If triangle25_6.Top - ctrl.Top <= 10 And triangle25_6.Top - ctrl.Top >= -10 And triangle25_6.Left - (ctrl.Left + 30) <= 10 And triangle25_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 2 and 4 accept a contact on this side. The second
                                ' attempt accepts 1 or 4 and the third 3 or 4, so 4 is accepted in
                                ' every first-contact check. chiffrage runs with chiffre already
                                ' set, and its chiffred result is copied into chiffre2d for row 1
                                ' of the form.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle25_6.Top = ctrl.Top
                                    triangle25_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same test this
                                    ' loop applies to other pieces. The scan is not left after a
                                    ' match, so later candidates are still compared against the
                                    ' snapped position.
                                    triangle25_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong code at a matching spot rejects the drop. The piece
                                    ' goes to triangle25_1's position, no later attempt is tried,
                                    ' and the flags and counter stay as they were.
                                    triangle25_6.Top = triangle25_1.Top
                                    triangle25_6.Left = triangle25_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' After a snap the coordinates are exact, so neighbours are found by exact equality rather
        ' than a window. This looks for a placed piece whose Left is 30 more than this piece's at
        ' the same Top, with no socle1 test.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g entry is the one checked. When code 1 or 4
                                ' accepts it, its number goes into chiffre3g for the second form
                                ' row.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle25_6.Left + 30 = ctrl2.Left And triangle25_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A neighbour that touches but has the wrong code undoes
                                        ' the whole attachment, including the snap made above. The
                                        ' piece is re-enabled so it no longer counts as placed.
                                        triangle25_6.Top = triangle25_1.Top
                                        triangle25_6.Left = triangle25_1.Left
                                        triangle25_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Third check of this attempt: a placed piece exactly 53 pixels above at the same Left.
        ' Its b entry must give code 3 or 4, and its number is read into chiffre4b for the third
        ' row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Exact test. With this piece at Top 253, a neighbour at Top 200
                                ' with the same Left matches, since 253 - 53 = 200.
                                If triangle25_6.Top - 53 = ctrl3.Top And triangle25_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' A wrong code above also undoes the snap and re-enables
                                        ' the piece before leaving.
                                        triangle25_6.Top = triangle25_1.Top
                                        triangle25_6.Left = triangle25_1.Left
                                        triangle25_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap check over the even-suffixed names _2, _4 and _6. If a placed one sits at
        ' exactly this piece's Top and Left, the drop is cancelled. The Name test keeps this piece
        ' from matching itself once the snap has disabled it. This runs whether or not the first
        ' attempt matched, and before any form is opened.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Both coordinates must be equal, so a piece one pixel off does not
                            ' count as overlapping.
                            If triangle25_6.Top = ctrl4.Top And triangle25_6.Left = ctrl4.Left And ctrl4.Name <> "triangle25_6" Then
                                triangle25_6.Enabled = True
                                triangle25_6.Top = triangle25_1.Top
                                triangle25_6.Left = triangle25_1.Left
                                triangle25_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next




        ' A new calculseul form is created and shown for each release that reaches this point. Row
        ' 1 always pairs the target's chiffre2d with this piece's chiffre1g.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            ' operation picks the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :. Any other
            ' value leaves signe1 and the row-1 numbers untouched.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first, so the first operand is never the
                ' smaller one. With chiffre2d = 3 and chiffre1g = 9 the test fails and the row
                ' reads 9 - 3; equal values take the Else branch.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) yields 1 or 2 with about equal odds, because Rnd returns a
                ' value in [0, 1). Randomize reseeds from the system timer, so the multiplication
                ' operand order differs between runs rather than following size.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' Row 2 is filled only when a second neighbour was found. It pairs chiffre3g with
            ' chiffre1d under the same sign and ordering rules as row 1, and a separate random
            ' draw sets its multiplication order.
            If trd1 = 1 Then
                If operation = 1 Then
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
                    mul = Int((2 * Rnd()) + 1)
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

            ' Row 3 pairs the upper neighbour's chiffre4b with chiffre1h under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour shows "/" in its numbers and result, and resultat2 is
            ' disabled.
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
            ' The total is disabled only when row 1 stands alone.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' multiplication 
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, the m labels of each filled row get nombrechiffre
                ' followed by " x", for example "10 x" when nombrechiffre is 10. Rows without a
                ' neighbour keep their m labels unchanged.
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

        ' Second attempt, tried only when the first found no contact. Here the piece may sit 30
        ' pixels left of a placed piece, and the target's g entry must give code 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle25_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10-pixel window, now around ctrl.Left - 30. Example: target
                                ' at Left 100 and release at Left 75 give 75 - 70 = 5, so the
                                ' piece snaps to Left 70.
                                If triangle25_6.Top - ctrl.Top <= 10 And triangle25_6.Top - ctrl.Top >= -10 And triangle25_6.Left - (ctrl.Left - 30) <= 10 And triangle25_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle25_6.Top = ctrl.Top
                                        triangle25_6.Left = ctrl.Left - 30
                                        triangle25_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only here, on a second-attempt contact,
                                        ' and this handler never resets it.
                                        gauche = 1
                                    Else
                                        triangle25_6.Top = triangle25_1.Top
                                        triangle25_6.Left = triangle25_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The second neighbour for this attempt is the placed piece exactly 30 pixels to the
            ' left. Its d entry must give code 2 or 4, and its number is stored in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact test: a neighbour at Left 40 matches a piece snapped
                                    ' to Left 70 at the same Top.
                                    If triangle25_6.Left - 30 = ctrl2.Left And triangle25_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle25_6.Top = triangle25_1.Top
                                            triangle25_6.Left = triangle25_1.Left
                                            triangle25_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The neighbour above is checked exactly as in the first attempt and shares chiffre4b
            ' with it. Only one attempt can set that value per release.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle25_6.Top - 53 = ctrl3.Top And triangle25_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle25_6.Top = triangle25_1.Top
                                            triangle25_6.Left = triangle25_1.Left
                                            triangle25_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Repeats the overlap check after a possible second-attempt snap, so a release that
            ' attaches nowhere passes through this check again.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle25_6.Top = ctrl4.Top And triangle25_6.Left = ctrl4.Left And ctrl4.Name <> "triangle25_6" Then
                                    triangle25_6.Enabled = True
                                    triangle25_6.Top = triangle25_1.Top
                                    triangle25_6.Left = triangle25_1.Left
                                    triangle25_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the second attempt. Row 1 pairs chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g and row 3 pairs chiffre4b with chiffre1h, each with the
            ' same sign and ordering rules as the first attempt.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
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

                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If
                ' Unused rows and the total are blanked and disabled exactly as in the first
                ' attempt.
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
                ' multiplication 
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
        ' Third attempt, tried only when neither side contact matched. Here the piece may sit 53
        ' pixels below a placed piece, and the target's b entry must give code 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle25_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The vertical difference is offset by 53 before the 10-pixel
                                ' test. Example: target at Top 200, Left 100 and release at Top
                                ' 260, Left 95 give 260 - 200 - 53 = 7 and -5, so the piece snaps
                                ' to Top 253, Left 100.
                                If triangle25_6.Top - ctrl.Top - 53 <= 10 And triangle25_6.Top - ctrl.Top - 53 >= -10 And triangle25_6.Left - ctrl.Left <= 10 And triangle25_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snapped position is 53 pixels below the target at
                                        ' the same Left, and the piece is disabled to mark it as
                                        ' placed.
                                        triangle25_6.Top = ctrl.Top + 53
                                        triangle25_6.Left = ctrl.Left
                                        triangle25_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle25_6.Top = triangle25_1.Top
                                        triangle25_6.Left = triangle25_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Here the second neighbour is the placed piece exactly 30 pixels to the left. Its
            ' number is read from its d entry into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle25_6.Left - 30 = ctrl2.Left And triangle25_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle25_6.Top = triangle25_1.Top
                                            triangle25_6.Left = triangle25_1.Left
                                            triangle25_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third neighbour in this attempt is not above but exactly 30 pixels to the right.
            ' Its g entry must give code 1 or 4, and its number goes into chiffre4g, so trh3 marks
            ' a side neighbour.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Exact test: the neighbour's Left must equal this piece's
                                    ' Left plus 30.
                                    If triangle25_6.Left + 30 = ctrl3.Left And triangle25_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle25_6.Top = triangle25_1.Top
                                            triangle25_6.Left = triangle25_1.Left
                                            triangle25_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Last overlap check, after a possible third-attempt snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle25_6.Top = ctrl4.Top And triangle25_6.Left = ctrl4.Left And ctrl4.Name <> "triangle25_6" Then
                                    triangle25_6.Enabled = True
                                    triangle25_6.Top = triangle25_1.Top
                                    triangle25_6.Left = triangle25_1.Left
                                    triangle25_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the third attempt. Row 1 pairs chiffre2b with chiffre1h, row 2 pairs
            ' chiffre3d with chiffre1g and row 3 pairs chiffre4g with chiffre1d, under the same
            ' rules.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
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
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If

                ' Unused rows and the total are blanked and disabled as in the other attempts.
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
                ' multiplication 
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
        ' When no attempt found a contact, including a release at or below the socle1 threshold,
        ' the piece goes back to triangle25_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle25_6.Top = triangle25_1.Top
            triangle25_6.Left = triangle25_1.Left
        End If
        ' At most one of these flags can be 1, since each attempt runs only when the earlier ones
        ' found nothing. The counter therefore rises by one per attaching release, and compteur
        ' shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
