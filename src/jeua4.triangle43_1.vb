' Handles the release of a dragged triangle piece on a puzzle board. On release, it tries to snap
' the piece beside or above a piece already placed in Panel1, checks the colour codes of the
' touching edges, and opens a calculseul form with arithmetic pairs built from the touching
' digits. It tries three attachments in a fixed order: right of a placed piece, then left of one,
' then above one, and it tries the next only when the earlier one did not snap. Each attempt finds
' controls by built names and talks to couleur_triangle() and chiffrage() through shared fields
' (couleur1 and couleur, chiffre with chiffred, chiffreg and chiffreh). It records matches in
' class-level flags such as trg1, trd1 and trh1, which the form-filling code then reads. A
' rejected colour or an occupied spot sends the piece back to triangle43_2's position and ends the
' handler, while a successful snap adds one to compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    Private Sub triangle43_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle43_1.MouseUpEvent
        ' The right button swaps the visible piece for triangle43_2 and brings that to the front.
        ' The position checks below do not run afterwards.
        If e.button = 2 Then
            Me.triangle43_1.Visible = False
            Me.triangle43_2.Visible = True
            Me.triangle43_2.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown; a release with a button other than 1 or 2 still
        ' runs every snap check below with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine tr flags are class fields, so they still hold the previous drop's results;
        ' clearing them keeps an earlier match from opening a form or bumping the counter. The trg
        ' flags mark the snap itself, the trd flags a side neighbour and the trh flags a neighbour
        ' below, with digit 1, 2 or 3 naming the attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the dragged piece's own digits on its left (g), right (d) and bottom (b)
        ' edges; each is later paired with the digit of the placed edge it touches, for example
        ' chiffre1g with chiffre2d when the piece sits to the right of another.
        chiffre1g = 3
        chiffre1d = 4
        chiffre1b = 3

        ' First attempt: snap the piece to the right of a placed piece. Names triangle1_2 to
        ' triangle61_6 with even suffixes are built and compared against every control in Panel1,
        ' so 61 × 3 = 183 names are looked up; only even-suffix pieces serve as anchors, which
        ' also keeps triangle43_1 itself out of this scan.
        For a = 1 To 61 'el calcul, ylawej wech fama mazegh, el triangle eli fi wosta andou mazegh lové me ya5od men blasto el chiffre de même couleur
            For b = 2 To 6 Step 2
                triangle = ("triangle" & a & "_" & b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled piece counts as placed. The Top bound keeps only pieces whose
                        ' top lies more than one triangle1_1 height above socle1's top; lower
                        ' pieces are not used as anchors.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives the key coul12_4d; couleur_triangle() is called
                            ' with this key in couleur1 and the code reads the resulting code from
                            ' couleur.
                            couleur1 = ("coul" & Mid(triangle, 9, 12) & "d")
                            couleur_triangle()
                            ' The drop is accepted within 10 pixels, inclusive, of the slot 30
                            ' pixels right of the anchor. Example: an anchor at Top 200, Left 100
                            ' gives the slot (200, 130); a drop at Top 207, Left 124 has offsets 7
                            ' and -6 and snaps. Later anchors are compared against the snapped
                            ' position, so if several match, the last in scan order wins.
                            If triangle43_1.Top - ctrl.Top <= 10 And triangle43_1.Top - ctrl.Top >= -10 And triangle43_1.Left - (ctrl.Left + 30) <= 10 And triangle43_1.Left - (ctrl.Left + 30) >= -10 Then 'Top = raised    et   Left = gauche
                                ' Any code from 1 to 4 on the anchor's d edge is accepted; any
                                ' other code sends the piece back to triangle43_2's position and
                                ' ends the handler before the other attempts run.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = ("coul" & Mid(triangle, 9, 12) & "d")
                                    chiffrage()
                                    ' chiffrage() works from the key left in chiffre, and its
                                    ' result is read from chiffred; it becomes the anchor's
                                    ' operand in the first row.
                                    chiffre2d = chiffred
                                    ' Snapping writes the exact slot position, which the neighbour
                                    ' scans below rely on because they compare with exact
                                    ' equality. Disabling the piece gives it the same placed state
                                    ' these scans look for in other pieces.
                                    triangle43_1.Top = ctrl.Top
                                    triangle43_1.Left = ctrl.Left + 30
                                    triangle43_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On rejection the piece only moves back to where triangle43_2
                                    ' sits; its Enabled state is not touched in this branch.
                                    triangle43_1.Top = triangle43_2.Top
                                    triangle43_1.Left = triangle43_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the piece snapped, this looks for a placed even-suffix piece directly to its right,
        ' reading that piece's g edge. No pixel tolerance and no socle1 bound apply here.
        If trg1 = 1 Then
            For c = 1 To 61 'el calcul, ylawej wech fama mazegh, el triangle eli fi wosta andou mazegh lové me ya5od men blasto el chiffre de même couleur
                For d = 2 To 6 Step 2
                    triangle2 = ("triangle" & c & "_" & d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = ("coul" & Mid(triangle2, 9, 12) & "g")
                                couleur_triangle()
                                If triangle43_1.Left + 30 = ctrl2.Left And triangle43_1.Top = ctrl2.Top Then
                                    ' The g edge must carry code 2 or 4 for this pair to count;
                                    ' its digit becomes chiffre3g for the second row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle2, 9, 12) & "g")
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejection undoes the snap: the piece goes back to
                                        ' triangle43_2's position and is re-enabled. This is
                                        ' needed because the snap disabled it, and a disabled
                                        ' piece passes the placed-piece test these scans use.
                                        triangle43_1.Top = triangle43_2.Top
                                        triangle43_1.Left = triangle43_2.Left
                                        triangle43_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' In the same snapped state, this looks for a placed piece exactly 53 pixels below, with a
        ' matching h edge.
        If trg1 = 1 Then
            For f = 1 To 61 'el calcul, ylawej wech fama mazegh, el triangle eli fi wosta andou mazegh lové me ya5od men blasto el chiffre de même couleur
                For g = 2 To 6 Step 2
                    triangle3 = ("triangle" & f & "_" & g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = ("coul" & Mid(triangle3, 9, 12) & "h")
                                couleur_triangle()
                                ' Example: with the piece at Top 200, Left 130, a placed piece at
                                ' Top 253, Left 130 is the one below.
                                If triangle43_1.Top + 53 = ctrl3.Top And triangle43_1.Left = ctrl3.Left Then
                                    ' Only h codes 1 and 4 are accepted below; the digit goes to
                                    ' chiffre4h for the third row.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle3, 9, 12) & "h")
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle43_1.Top = triangle43_2.Top
                                        triangle43_1.Left = triangle43_2.Left
                                        triangle43_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap check on odd-suffix pieces (_1, _3, _5), run whether or not the first attempt
        ' snapped. If a placed one sits at exactly the piece's position, the drop is undone and
        ' the handler ends, so no form opens and the counter stays unchanged.
        For h = 1 To 61 'el calcul, ylawej wech fama mazegh, el triangle eli fi wosta andou mazegh lové me ya5od men blasto el chiffre de même couleur
            For i = 1 To 5 Step 2
                triangle4 = ("triangle" & h & "_" & i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle43_1 itself, which has an odd suffix
                            ' and would otherwise match its own position once a snap has disabled
                            ' it.
                            If triangle43_1.Top = ctrl4.Top And triangle43_1.Left = ctrl4.Left And ctrl4.Name <> "triangle43_1" Then 'Top = raised    et   Left = gauche
                                triangle43_1.Enabled = True
                                triangle43_1.Top = triangle43_2.Top
                                triangle43_1.Left = triangle43_2.Left
                                triangle43_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Fills a new calculseul form with up to three rows. Row one pairs the anchor's digit with
        ' this piece's own; rows two and three use the neighbours found to the right and below.
        ' The operator comes from the shared operation value, 1 to 4.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' Addition keeps the anchor's digit first.
            If operation = 1 Then ' yé5ou blasto eli fi wosta ya3ni yadrob andou
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger digit first, so the difference is not negative.
                ' Example: chiffre2d 2 and chiffre1g 3 give 3 - 2; equal digits take the Else
                ' order, which reads the same.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication picks the order at random. Rnd() lies in [0, 1), so 2 * Rnd() + 1
                ' lies in [1, 3) and Int gives 1 or 2; for instance, Rnd 0.7 gives 2.4, then 2,
                ' which puts this piece's digit first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = (1) Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the pair larger first, as subtraction does.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' The second row is filled only when a right-hand neighbour matched: its g digit
            ' against this piece's right digit chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then ' yé5ou blasto eli fi wosta ya3ni yadrob andou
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
                    If mul = (1) Then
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
            ' The third row is filled only when a piece below matched: its digit against this
            ' piece's bottom digit chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then ' yé5ou blasto eli fi wosta ya3ni yadrob andou
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = (1) Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If
            ' A missing neighbour fills its row with "/" and disables its result field, so that
            ' row cannot be answered.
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
            ' With neither neighbour the form holds a single row, so the total field is also shown
            ' as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the multiplier labels get nombrechiffre followed by " x".
            ' m1 and m2 are set unconditionally; the others are set only when their row's
            ' neighbour matched.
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

        'triangle g
        If trg1 = 0 Then

            ' Second attempt, reached only when the first found no anchor: snap the piece to the
            ' left of a placed even-suffix piece, reading the anchor's g edge.
            For a = 1 To 61 'el calcul, ylawej wech fama mazegh, el triangle eli fi wosta andou mazegh lové me ya5od men blasto el chiffre de même couleur
                For b = 2 To 6 Step 2
                    triangle = ("triangle" & a & "_" & b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = ("coul" & Mid(triangle, 9, 12) & "g")
                                couleur_triangle()
                                ' The same 10-pixel window applies, now around the slot 30 pixels
                                ' left of the anchor. Example: an anchor at Top 200, Left 100
                                ' gives the slot (200, 70); a drop at Top 195, Left 78 has offsets
                                ' -5 and 8 and snaps there.
                                If triangle43_1.Top - ctrl.Top <= 10 And triangle43_1.Top - ctrl.Top >= -10 And triangle43_1.Left - (ctrl.Left - 30) <= 10 And triangle43_1.Left - (ctrl.Left - 30) >= -10 Then 'Top = raised    et   Left = gauche
                                    ' The anchor's g edge must be code 2 or 4; its digit becomes
                                    ' chiffre2g, and the snap sets trg2, so the third attempt is
                                    ' skipped.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "g")
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle43_1.Top = ctrl.Top
                                        triangle43_1.Left = ctrl.Left - 30
                                        triangle43_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt and is not cleared at
                                        ' the start of the handler.
                                        gauche = 1
                                    Else
                                        triangle43_1.Top = triangle43_2.Top
                                        triangle43_1.Left = triangle43_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Looks for a neighbour to the left of the snapped piece; its d edge accepts any code
            ' from 1 to 4, the same set the first attempt accepts on a d edge.
            If trg2 = 1 Then
                For c = 1 To 61 'el calcul, ylawej wech fama mazegh, el triangle eli fi wosta andou mazegh lové me ya5od men blasto el chiffre de même couleur
                    For d = 2 To 6 Step 2
                        triangle2 = ("triangle" & c & "_" & d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()
                                    If triangle43_1.Left - 30 = ctrl2.Left And triangle43_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle43_1.Top = triangle43_2.Top
                                            triangle43_1.Left = triangle43_2.Left
                                            triangle43_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The piece below uses the same 53-pixel offset and h codes 1 or 4 as in the first
            ' attempt, and its digit lands in the same chiffre4h field.
            If trg2 = 1 Then
                For f = 1 To 61 'el calcul, ylawej wech fama mazegh, el triangle eli fi wosta andou mazegh lové me ya5od men blasto el chiffre de même couleur
                    For g = 2 To 6 Step 2
                        triangle3 = ("triangle" & f & "_" & g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "h")
                                    couleur_triangle()
                                    If triangle43_1.Top + 53 = ctrl3.Top And triangle43_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle3, 9, 12) & "h")
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle43_1.Top = triangle43_2.Top
                                            triangle43_1.Left = triangle43_2.Left
                                            triangle43_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same odd-suffix overlap check as after the first attempt; it runs again here even
            ' when this attempt did not snap.
            For h = 1 To 61 'el calcul, ylawej wech fama mazegh, el triangle eli fi wosta andou mazegh lové me ya5od men blasto el chiffre de même couleur
                For i = 1 To 5 Step 2
                    triangle4 = ("triangle" & h & "_" & i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_1.Top = ctrl4.Top And triangle43_1.Left = ctrl4.Left And ctrl4.Name <> "triangle43_1" Then 'Top = raised    et   Left = gauche
                                    triangle43_1.Enabled = True
                                    triangle43_1.Top = triangle43_2.Top
                                    triangle43_1.Left = triangle43_2.Left
                                    triangle43_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form rows for a left snap mirror the first attempt: the anchor's g digit meets this
            ' piece's right digit chiffre1d, and a left neighbour's d digit meets this piece's
            ' left digit chiffre1g.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then ' yé5ou blasto eli fi wosta ya3ni yadrob andou
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger digit first: with chiffre2g 5 and chiffre1d 4, the row reads 5 - 4.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row makes its own random draw, so rows of one form can come out in
                    ' different orders.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = (1) Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If


                ' The second row comes from the left neighbour found earlier, pairing chiffre3d
                ' with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then ' yé5ou blasto eli fi wosta ya3ni yadrob andou
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = (1) Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If


                ' The third row is built exactly as in the first attempt, from chiffre4h and
                ' chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then ' yé5ou blasto eli fi wosta ya3ni yadrob andou
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = (1) Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' Placeholders and disabled result fields fill the unmatched rows, as in the first
                ' attempt.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' Multiplier labels work as before, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Third attempt, only when neither side snapped: place the piece 53 pixels above a placed
        ' even-suffix piece, reading the anchor's h edge.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 'el calcul, ylawej wech fama mazegh, el triangle eli fi wosta andou mazegh lové me ya5od men blasto el chiffre de même couleur
                For b = 2 To 6 Step 2
                    triangle = ("triangle" & a & "_" & b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = ("coul" & Mid(triangle, 9, 12) & "h")
                                couleur_triangle()
                                ' Adding 53 to Top - ctrl.Top measures the distance from the slot
                                ' 53 pixels above the anchor. Example: an anchor at Top 300, Left
                                ' 120 and a drop at Top 250, Left 125 give 250 - 300 + 53 = 3 and
                                ' 5, both within 10, so the piece snaps to Top 247, Left 120.
                                If triangle43_1.Top - ctrl.Top + 53 <= 10 And triangle43_1.Top - ctrl.Top + 53 >= -10 And triangle43_1.Left - ctrl.Left <= 10 And triangle43_1.Left - ctrl.Left >= -10 Then 'Top = raised    et   Left = gauche
                                    ' Only h codes 1 and 4 let the piece sit above; the digit
                                    ' becomes chiffre2h and pairs with this piece's bottom digit
                                    ' chiffre1b in row one.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "h")
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle43_1.Top = ctrl.Top - 53
                                        triangle43_1.Left = ctrl.Left
                                        triangle43_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle43_1.Top = triangle43_2.Top
                                        triangle43_1.Left = triangle43_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' A placed piece 30 pixels to the left, with a d code from 1 to 4, fills row two
            ' through trd3 and chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 'el calcul, ylawej wech fama mazegh, el triangle eli fi wosta andou mazegh lové me ya5od men blasto el chiffre de même couleur
                    For d = 2 To 6 Step 2
                        triangle2 = ("triangle" & c & "_" & d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()
                                    If triangle43_1.Left - 30 = ctrl2.Left And triangle43_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle43_1.Top = triangle43_2.Top
                                            triangle43_1.Left = triangle43_2.Left
                                            triangle43_1.Enabled = True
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
                For f = 1 To 61 'el calcul, ylawej wech fama mazegh, el triangle eli fi wosta andou mazegh lové me ya5od men blasto el chiffre de même couleur
                    For g = 2 To 6 Step 2
                        triangle3 = ("triangle" & f & "_" & g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "g")
                                    couleur_triangle()
                                    If triangle43_1.Left + 30 = ctrl3.Left And triangle43_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle3, 9, 12) & "g")
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle43_1.Top = triangle43_2.Top
                                            triangle43_1.Left = triangle43_2.Left
                                            triangle43_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Final overlap check for this attempt, following the same rule as the other two.
            For h = 1 To 61 'el calcul, ylawej wech fama mazegh, el triangle eli fi wosta andou mazegh lové me ya5od men blasto el chiffre de même couleur
                For i = 1 To 5 Step 2
                    triangle4 = ("triangle" & h & "_" & i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_1.Top = ctrl4.Top And triangle43_1.Left = ctrl4.Left And ctrl4.Name <> "triangle43_1" Then 'Top = raised    et   Left = gauche
                                    triangle43_1.Enabled = True
                                    triangle43_1.Top = triangle43_2.Top
                                    triangle43_1.Left = triangle43_2.Left
                                    triangle43_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs the anchor's h digit with chiffre1b.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then ' yé5ou blasto eli fi wosta ya3ni yadrob andou
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger digit first: chiffre2h 2 and chiffre1b 3 give 3 - 2.
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = (1) Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = ":"
                End If


                ' Row two uses chiffre3d from the left neighbour against this piece's left digit
                ' chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then ' yé5ou blasto eli fi wosta ya3ni yadrob andou
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = (1) Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If


                If trh3 = 1 Then
                    If operation = 1 Then ' yé5ou blasto eli fi wosta ya3ni yadrob andou
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = (1) Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows get the same "/" placeholders and disabled result fields.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' Multiplier labels are keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' A snap in any attempt counts as one placement, however many rows the form ends up with;
        ' the count is shown in the compteur control.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


        ' With no anchor in any attempt, the piece returns to triangle43_2's position; Enabled is
        ' left as it was, since no snap in this call disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle43_1.Top = triangle43_2.Top
            triangle43_1.Left = triangle43_2.Left
        End If

    End Sub


End Class
