' Places triangle27_4 on a board where a piece counts as placed once its control in Panel1 is
' disabled. Neighbours are found by rebuilding names such as triangle12_3 and scanning Panel1 for
' each one. Three anchor rules are tried in a fixed order, each later rule running only when no
' earlier one snapped. After a snap, the two remaining sides are matched against neighbours at
' exact offsets of 30 across and 53 down. Lookups go through shared fields: couleur1 feeds
' couleur_triangle, which leaves its answer in couleur, and chiffre feeds chiffrage, which leaves
' it in chiffred, chiffreg or chiffreb, and the gathered numbers then fill the rows of a new
' calculseul window according to operation.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the release of triangle27_4. A right click swaps it for triangle27_5. Any other
    ''' release then tries to snap it to a placed piece by one of three anchor rules, checks its
    ''' other edges' colours, and opens a calculseul exercise that pairs the neighbours' numbers
    ''' with this piece's own.
    ''' </summary>
    Private Sub triangle27_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle27_4.MouseUpEvent
        ' The right button (2) hides this piece and brings triangle27_5 to the front. The placement
        ' code below does not run.
        If e.button = 2 Then
            ' This branch returns before _mouseDown is touched or any flag is reset, so a right
            ' release leaves the shared placement state exactly as the last drop left it.
            triangle27_4.Visible = False
            triangle27_5.Visible = True
            triangle27_5.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown. A release with any button value other than 1 or 2
        ' skips this but still runs the whole placement below.
        If e.button = 1 Then _mouseDown = False
        ' These flags are not locals, so each release zeroes them first. trg1, trg2 and trg3
        ' record which anchor rule snapped, and the d and h flags record whether the second and
        ' third exercise rows found a neighbour. A stale 1 from an earlier drop would otherwise
        ' open a window or fill a row for a neighbour that is not there.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0
        ' This piece's own edge numbers are fixed. The rules below pair 4 with a neighbour on its
        ' left, 5 with one on its right and 7 with one above it, as shown by where each neighbour
        ' sits.
        chiffre1g = 4 : chiffre1d = 5 : chiffre1h = 7
        ' Rule 1 walks the names triangle1_1 through triangle61_5 with odd suffixes 1, 3 and 5
        ' only, which is 183 names. For each name it scans all of Panel1.Controls, so a control
        ' outside Panel1 never matches.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate anchor must already be disabled, and this piece must have
                        ' been dropped above socle1.Top minus triangle1_1.Height. With socle1.Top
                        ' at 400 and a height of 50, a Top of 350 or more means no anchor is
                        ' tried, and the piece is moved back at the end.
                        If ctrl.Enabled = False And triangle27_4.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of triangle, so
                            ' triangle12_3 gives coul12_3d. The final letter picks the anchor's
                            ' edge that faces this piece: here d, because the anchor sits on the
                            ' left.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The tolerance is 10 pixels each way around the spot just right of
                            ' the anchor. With the anchor at Left 100, Top 200, a drop at Left
                            ' 125, Top 207 gives -5 and 7, both inside, so the piece snaps to Left
                            ' 130, Top 200. A drop at Left 145 gives 15 and fails.
                            If (triangle27_4.Top - ctrl.Top <= (10) And triangle27_4.Top - ctrl.Top >= (-10)) And (triangle27_4.Left - (ctrl.Left + 30) <= (10) And triangle27_4.Left - (ctrl.Left + 30) >= (-10)) Then
                                ' couleur_triangle has just refreshed couleur from couleur1.
                                ' Values 3 and 4 accept this anchor; any other code rejects the
                                ' drop at once, and Exit Sub ends the scan even if another anchor
                                ' would have fitted.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffred is a shared field, so the anchor's number is copied
                                    ' out before any later chiffrage call replaces it.
                                    chiffre2d = chiffred

                                    ' The scan keeps going after a snap, so every later anchor is
                                    ' compared against this new position. Another disabled piece
                                    ' within 10 pixels of it would snap the piece again and
                                    ' replace chiffre2d.
                                    triangle27_4.Top = ctrl.Top
                                    triangle27_4.Left = ctrl.Left + 30
                                    ' Disabling the piece gives it the same placed mark that the
                                    ' scans here test for on other pieces.
                                    triangle27_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejected anchor moves the piece to triangle27_1's Top and
                                    ' Left and leaves at once. No window opens and the counter at
                                    ' the end is not reached.
                                    triangle27_4.Top = triangle27_1.Top
                                    triangle27_4.Left = triangle27_1.Left
                                    Exit Sub
                                End If

                            End If

                        End If


                    End If
                Next

            Next

        Next
        ' The right-hand check needs an anchor first. It compares exact coordinates, and only a
        ' snap sets Top and Left to values taken from another piece.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the neighbour's g edge is read, the one facing this piece
                                ' from the right.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This test uses exact equality with no tolerance: with this piece
                                ' at Left 130, Top 200, only a disabled piece at Left 160, Top 200
                                ' counts. Finding no match simply leaves trd1 at 0 and the row
                                ' unused.
                                If triangle27_4.Left + 30 = ctrl2.Left And triangle27_4.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg is the value chiffrage left for the g edge
                                        ' named in chiffre. It becomes the neighbour's side of the
                                        ' second exercise row.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A colour clash on this side undoes the snap already
                                        ' made. The piece goes to triangle27_1's position and is
                                        ' enabled again, so it no longer carries the placed mark.
                                        triangle27_4.Top = triangle27_1.Top
                                        triangle27_4.Left = triangle27_1.Left
                                        triangle27_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next

                Next

            Next
        End If

        ' The third side needs a neighbour exactly 53 above, at Top 147 when this piece sits at
        ' Top 200, with the same Left. That neighbour's b edge must have colour 1 or 4.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle27_4.Top - 53 = ctrl3.Top And triangle27_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffreb from chiffrage becomes the upper neighbour's
                                        ' side of the third row, and trh1 switches that row on.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle27_4.Top = triangle27_1.Top
                                        triangle27_4.Left = triangle27_1.Left
                                        triangle27_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next

                Next

            Next
        End If

        ' This occupancy check covers suffixes 2, 4 and 6, a different set of names from the
        ' anchors. If any disabled one already sits at exactly this Top and Left, the slot is
        ' taken and the piece goes back. The check runs whether or not rule 1 snapped.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps this piece from matching itself, since
                            ' triangle27_4 has an even suffix and may have just been disabled by
                            ' the snap.
                            If triangle27_4.Top = ctrl4.Top And triangle27_4.Left = ctrl4.Left And ctrl4.Name <> "triangle27_4" Then
                                triangle27_4.Enabled = True
                                triangle27_4.Top = triangle27_1.Top
                                triangle27_4.Left = triangle27_1.Left
                                triangle27_4.Enabled = True
                                Exit Sub
                            End If

                        End If

                    End If
                Next

            Next

        Next
        If trg1 = 1 Then
            ' calculseul is created and shown before its labels are filled, so every text below is
            ' set on a window that is already visible.
            Dim bodyparts As New calculseul
            bodyparts.Show()
            ' Row 1 pairs the anchor's d number with this piece's 4, and operation picks the sign.
            ' Operation 1 keeps the anchor first, 2 and 4 put the larger number first, and 3 picks
            ' the order at random. Any other value leaves these row texts as calculseul sets them.
            If operation = 1 Then
                bodyparts.chiffre1.Text = chiffre2d
                bodyparts.chiffre2.Text = chiffre1g
                bodyparts.signe1.Text = "+"


            ElseIf operation = 2 Then
                ' For subtraction the larger value, as > compares these fields, comes first. With
                ' 9 against 4 the row shows 9 then 4, and with 2 against 4 it shows 4 then 2.
                ' Equal values take the Else branch, which shows the same pair.
                If chiffre2d > chiffre1g Then
                    bodyparts.chiffre1.Text = chiffre2d
                    bodyparts.chiffre2.Text = chiffre1g
                Else
                    bodyparts.chiffre1.Text = chiffre1g
                    bodyparts.chiffre2.Text = chiffre2d
                End If

                bodyparts.signe1.Text = "-"


            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer, and Rnd is below 1, so Int(2 * Rnd() +
                ' 1) is 1 or 2. For example, 0.3 gives Int(1.6) = 1 and 0.8 gives Int(2.6) = 2.
                ' Each multiplication row flips its factor order this way.
                Randomize() : mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    bodyparts.chiffre1.Text = chiffre2d
                    bodyparts.chiffre2.Text = chiffre1g
                Else
                    bodyparts.chiffre1.Text = chiffre1g
                    bodyparts.chiffre2.Text = chiffre2d
                End If

                bodyparts.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, so 8 against 4 shows 8
                ' then 4.
                If chiffre2d > chiffre1g Then
                    bodyparts.chiffre1.Text = chiffre2d
                    bodyparts.chiffre2.Text = chiffre1g
                Else
                    bodyparts.chiffre1.Text = chiffre1g
                    bodyparts.chiffre2.Text = chiffre2d
                End If
                bodyparts.signe1.Text = ":"
            End If

            ' Row 2 pairs the right-hand neighbour's g number with this piece's 5, using the same
            ' sign and ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    bodyparts.chiffre3.Text = chiffre3g
                    bodyparts.chiffre4.Text = chiffre1d
                    bodyparts.signe2.Text = "+"


                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        bodyparts.chiffre3.Text = chiffre3g
                        bodyparts.chiffre4.Text = chiffre1d
                    Else
                        bodyparts.chiffre3.Text = chiffre1d
                        bodyparts.chiffre4.Text = chiffre3g
                    End If
                    bodyparts.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize() : mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        bodyparts.chiffre3.Text = chiffre3g
                        bodyparts.chiffre4.Text = chiffre1d
                    Else
                        bodyparts.chiffre3.Text = chiffre1d
                        bodyparts.chiffre4.Text = chiffre3g
                    End If

                    bodyparts.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        bodyparts.chiffre3.Text = chiffre3g
                        bodyparts.chiffre4.Text = chiffre1d
                    Else
                        bodyparts.chiffre3.Text = chiffre1d
                        bodyparts.chiffre4.Text = chiffre3g
                    End If

                    bodyparts.signe2.Text = ":"
                End If

            End If
            ' Row 3 pairs the b number of the piece above with this piece's 7, again with the same
            ' ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    bodyparts.chiffre5.Text = chiffre4b
                    bodyparts.chiffre6.Text = chiffre1h
                    bodyparts.signe3.Text = "+"


                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        bodyparts.chiffre5.Text = chiffre4b
                        bodyparts.chiffre6.Text = chiffre1h
                    Else
                        bodyparts.chiffre5.Text = chiffre1h
                        bodyparts.chiffre6.Text = chiffre4b
                    End If
                    bodyparts.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        bodyparts.chiffre5.Text = chiffre4b
                        bodyparts.chiffre6.Text = chiffre1h
                    Else
                        bodyparts.chiffre5.Text = chiffre1h
                        bodyparts.chiffre6.Text = chiffre4b
                    End If
                    bodyparts.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        bodyparts.chiffre5.Text = chiffre4b
                        bodyparts.chiffre6.Text = chiffre1h
                    Else
                        bodyparts.chiffre5.Text = chiffre1h
                        bodyparts.chiffre6.Text = chiffre4b
                    End If
                    bodyparts.signe3.Text = ":"
                End If
            End If

            ' A missing neighbour fills its row with slashes and disables resultat2, so only rows
            ' with a found neighbour keep an editable result box.
            If trd1 = 0 Then
                bodyparts.chiffre3.Text = "/"
                bodyparts.chiffre4.Text = "/"
                bodyparts.resultat2.Text = "/"
                bodyparts.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                bodyparts.chiffre5.Text = "/"
                bodyparts.chiffre6.Text = "/"
                bodyparts.resultat3.Text = "/"
                bodyparts.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are empty. With even one neighbour row
            ' present, it stays enabled alongside row 1.
            If trd1 = 0 And trh1 = 0 Then
                bodyparts.total.Text = "/"
                bodyparts.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used row gets nombrechiffre followed by x on both of
            ' its number labels. Row 1 always gets them; rows 2 and 3 get them only if their
            ' neighbour was found.
            If chiffremultiple = 1 Then
                bodyparts.m1.Text = nombrechiffre & " x"
                bodyparts.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    bodyparts.m3.Text = nombrechiffre & " x"
                    bodyparts.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    bodyparts.m5.Text = nombrechiffre & " x"
                    bodyparts.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        ' Rule 2 is tried only when rule 1 did not snap. The anchor now lies to the right, so this
        ' piece targets ctrl.Left - 30, and the anchor's g edge must read 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle27_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This uses the same 10-pixel window, shifted left. An anchor at
                                ' Left 100 gives a target of 70, so drops between Left 60 and 80,
                                ' and within 10 of the anchor's Top, qualify.
                                If (triangle27_4.Top - ctrl.Top <= (10) And triangle27_4.Top - ctrl.Top >= (-10)) And (triangle27_4.Left - (ctrl.Left - 30) <= (10) And triangle27_4.Left - (ctrl.Left - 30) >= (-10)) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle27_4.Top = ctrl.Top
                                        triangle27_4.Left = ctrl.Left - 30
                                        triangle27_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this rule. Unlike the tr flags,
                                        ' this handler never clears it.
                                        gauche = 1
                                    Else
                                        triangle27_4.Top = triangle27_1.Top
                                        triangle27_4.Left = triangle27_1.Left
                                        Exit Sub

                                    End If
                                End If

                            End If


                        End If
                    Next

                Next
            Next
            ' With the anchor on the right, the remaining side neighbour is the one 30 to the
            ' left, read through its d edge. Its number goes to chiffre3d and is later paired with
            ' this piece's 4.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle27_4.Left - 30 = ctrl2.Left And triangle27_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle27_4.Top = triangle27_1.Top
                                            triangle27_4.Left = triangle27_1.Left
                                            triangle27_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' The piece above is checked exactly as in rule 1, sharing chiffre4b and pairing it
            ' with 7.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle27_4.Top - 53 = ctrl3.Top And triangle27_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle27_4.Top = triangle27_1.Top
                                            triangle27_4.Left = triangle27_1.Left
                                            triangle27_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' This is the same occupancy test as after rule 1, now run against the position that
            ' rule 2 may have set.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle27_4.Top = ctrl4.Top And triangle27_4.Left = ctrl4.Left And ctrl4.Name <> "triangle27_4" Then
                                    triangle27_4.Enabled = True
                                    triangle27_4.Top = triangle27_1.Top
                                    triangle27_4.Left = triangle27_1.Left
                                    triangle27_4.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If
                    Next

                Next

            Next

            ' In the window for rule 2, row 1 pairs the anchor's g number with this piece's 5. Row
            ' 2 pairs the left neighbour's d number with 4, and row 3 pairs the piece above with
            ' 7.
            If trg2 = 1 Then
                Dim bodyparts2 As New calculseul
                bodyparts2.Show()
                If operation = 1 Then
                    bodyparts2.chiffre1.Text = chiffre2g
                    bodyparts2.chiffre2.Text = chiffre1d
                    bodyparts2.signe1.Text = "+"


                ElseIf operation = 2 Then
                    ' The larger value comes first again, here comparing chiffre2g with 5.
                    If chiffre2g > chiffre1d Then
                        bodyparts2.chiffre1.Text = chiffre2g
                        bodyparts2.chiffre2.Text = chiffre1d
                    Else
                        bodyparts2.chiffre1.Text = chiffre1d
                        bodyparts2.chiffre2.Text = chiffre2g
                    End If
                    bodyparts2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize() : mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        bodyparts2.chiffre1.Text = chiffre2g
                        bodyparts2.chiffre2.Text = chiffre1d
                    Else
                        bodyparts2.chiffre1.Text = chiffre1d
                        bodyparts2.chiffre2.Text = chiffre2g
                    End If
                    bodyparts2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        bodyparts2.chiffre1.Text = chiffre2g
                        bodyparts2.chiffre2.Text = chiffre1d
                    Else
                        bodyparts2.chiffre1.Text = chiffre1d
                        bodyparts2.chiffre2.Text = chiffre2g
                    End If
                    bodyparts2.signe1.Text = ":"

                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        bodyparts2.chiffre3.Text = chiffre3d
                        bodyparts2.chiffre4.Text = chiffre1g
                        bodyparts2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            bodyparts2.chiffre3.Text = chiffre3d
                            bodyparts2.chiffre4.Text = chiffre1g
                        Else
                            bodyparts2.chiffre3.Text = chiffre1g
                            bodyparts2.chiffre4.Text = chiffre3d
                        End If
                        bodyparts2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize() : mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            bodyparts2.chiffre3.Text = chiffre3d
                            bodyparts2.chiffre4.Text = chiffre1g
                        Else
                            bodyparts2.chiffre3.Text = chiffre1g
                            bodyparts2.chiffre4.Text = chiffre3d
                        End If
                        bodyparts2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            bodyparts2.chiffre3.Text = chiffre3d
                            bodyparts2.chiffre4.Text = chiffre1g
                        Else
                            bodyparts2.chiffre3.Text = chiffre1g
                            bodyparts2.chiffre4.Text = chiffre3d
                        End If
                        bodyparts2.signe2.Text = ":"

                    End If
                End If
                ' Row 3 uses chiffre4b, which this rule filled from the piece exactly 53 above.
                If trh2 = 1 Then
                    If operation = 1 Then
                        bodyparts2.chiffre5.Text = chiffre4b
                        bodyparts2.chiffre6.Text = chiffre1h
                        bodyparts2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            bodyparts2.chiffre5.Text = chiffre4b
                            bodyparts2.chiffre6.Text = chiffre1h

                        Else
                            bodyparts2.chiffre5.Text = chiffre1h
                            bodyparts2.chiffre6.Text = chiffre4b
                        End If
                        bodyparts2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            bodyparts2.chiffre5.Text = chiffre4b
                            bodyparts2.chiffre6.Text = chiffre1h
                        Else
                            bodyparts2.chiffre5.Text = chiffre1h
                            bodyparts2.chiffre6.Text = chiffre4b
                        End If
                        bodyparts2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            bodyparts2.chiffre5.Text = chiffre4b
                            bodyparts2.chiffre6.Text = chiffre1h
                        Else
                            bodyparts2.chiffre5.Text = chiffre1h
                            bodyparts2.chiffre6.Text = chiffre4b
                        End If
                        bodyparts2.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour are blanked and locked exactly as for rule 1, using the
                ' trd2 and trh2 flags.
                If trd2 = 0 Then
                    bodyparts2.chiffre3.Text = "/"
                    bodyparts2.chiffre4.Text = "/"
                    bodyparts2.resultat2.Text = "/"
                    bodyparts2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    bodyparts2.chiffre5.Text = "/"
                    bodyparts2.chiffre6.Text = "/"
                    bodyparts2.resultat3.Text = "/"
                    bodyparts2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    bodyparts2.total.Text = "/"
                    bodyparts2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    bodyparts2.m1.Text = nombrechiffre & " x"
                    bodyparts2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        bodyparts2.m3.Text = nombrechiffre & " x"
                        bodyparts2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        bodyparts2.m5.Text = nombrechiffre & " x"
                        bodyparts2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Rule 3 runs only when neither side rule snapped. The anchor is the piece above, and this
        ' piece is placed 53 below it with the same Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle27_4.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The anchor's b edge is the one facing down toward this piece,
                                ' and its colour must be 1 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The offset 53 is removed from the vertical gap before the ±10
                                ' test. With the anchor at Top 200, Left 100, a drop at Top 260,
                                ' Left 95 gives 7 and -5, so the piece snaps to Top 253, Left 100.
                                If (triangle27_4.Top - ctrl.Top - 53 <= (10) And triangle27_4.Top - ctrl.Top - 53 >= (-10)) And (triangle27_4.Left - ctrl.Left <= (10) And triangle27_4.Left - ctrl.Left >= (-10)) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snapping sets Top to exactly ctrl.Top + 53, so the side
                                        ' checks that follow can compare coordinates with plain
                                        ' equality.
                                        triangle27_4.Top = ctrl.Top + 53
                                        triangle27_4.Left = ctrl.Left
                                        triangle27_4.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle27_4.Top = triangle27_1.Top
                                        triangle27_4.Left = triangle27_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If


                        End If
                    Next

                Next
            Next
            ' The left neighbour is checked through its d edge as in rule 2. Its number lands in
            ' chiffre3d, the same field rule 2 uses.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle27_4.Left - 30 = ctrl2.Left And triangle27_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle27_4.Top = triangle27_1.Top
                                            triangle27_4.Left = triangle27_1.Left
                                            triangle27_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next

                    Next

                Next

            End If

            ' The right neighbour is read through its g edge, but its flag is trh3 and its number
            ' chiffre4g. In this rule the third row therefore holds the right-hand pair, not a
            ' piece above.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' This needs an exact match at Left + 30: with this piece at
                                    ' Left 100, the neighbour must be at Left 130 with the same
                                    ' Top.
                                    If triangle27_4.Left + 30 = ctrl3.Left And triangle27_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle27_4.Top = triangle27_1.Top
                                            triangle27_4.Left = triangle27_1.Left
                                            triangle27_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' This occupancy test checks the position that rule 3 may have set, with the same
            ' self-exclusion by name.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle27_4.Top = ctrl4.Top And triangle27_4.Left = ctrl4.Left And ctrl4.Name <> "triangle27_4" Then
                                    triangle27_4.Enabled = True
                                    triangle27_4.Top = triangle27_1.Top
                                    triangle27_4.Left = triangle27_1.Left
                                    triangle27_4.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If
                    Next

                Next

            Next

            ' In the window for rule 3, row 1 pairs the anchor's b number with 7. Row 2 pairs the
            ' left neighbour with 4, and row 3 pairs the right neighbour with 5.
            If trg3 = 1 Then
                Dim bodyparts3 As New calculseul
                bodyparts3.Show()
                If operation = 1 Then
                    bodyparts3.chiffre1.Text = chiffre2b
                    bodyparts3.chiffre2.Text = chiffre1h
                    bodyparts3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        bodyparts3.chiffre1.Text = chiffre2b
                        bodyparts3.chiffre2.Text = chiffre1h
                    Else
                        bodyparts3.chiffre1.Text = chiffre1h
                        bodyparts3.chiffre2.Text = chiffre2b
                    End If
                    bodyparts3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        bodyparts3.chiffre1.Text = chiffre2b
                        bodyparts3.chiffre2.Text = chiffre1h
                    Else
                        bodyparts3.chiffre1.Text = chiffre1h
                        bodyparts3.chiffre2.Text = chiffre2b
                    End If
                    bodyparts3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        bodyparts3.chiffre1.Text = chiffre2b
                        bodyparts3.chiffre2.Text = chiffre1h
                    Else
                        bodyparts3.chiffre1.Text = chiffre1h
                        bodyparts3.chiffre2.Text = chiffre2b
                    End If
                    bodyparts3.signe1.Text = ":"
                End If

                ' Row 2 for rule 3 uses chiffre3d, the left neighbour's d number, against this
                ' piece's 4.
                If trd3 = 1 Then
                    If operation = 1 Then
                        bodyparts3.chiffre3.Text = chiffre3d
                        bodyparts3.chiffre4.Text = chiffre1g
                        bodyparts3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            bodyparts3.chiffre3.Text = chiffre3d
                            bodyparts3.chiffre4.Text = chiffre1g
                        Else
                            bodyparts3.chiffre3.Text = chiffre1g
                            bodyparts3.chiffre4.Text = chiffre3d
                        End If
                        bodyparts3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize() : mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            bodyparts3.chiffre3.Text = chiffre3d
                            bodyparts3.chiffre4.Text = chiffre1g

                        Else
                            bodyparts3.chiffre3.Text = chiffre1g
                            bodyparts3.chiffre4.Text = chiffre3d
                        End If
                        bodyparts3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            bodyparts3.chiffre3.Text = chiffre3d
                            bodyparts3.chiffre4.Text = chiffre1g
                        Else
                            bodyparts3.chiffre3.Text = chiffre1g
                            bodyparts3.chiffre4.Text = chiffre3d
                        End If

                        bodyparts3.signe2.Text = ":"

                    End If
                End If

                ' Row 3 here pairs chiffre4g, the right neighbour's g number, with 5. The sign and
                ' ordering rules match every other row.
                If trh3 = 1 Then
                    If operation = 1 Then
                        bodyparts3.chiffre5.Text = chiffre4g
                        bodyparts3.chiffre6.Text = chiffre1d
                        bodyparts3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            bodyparts3.chiffre5.Text = chiffre4g
                            bodyparts3.chiffre6.Text = chiffre1d
                        Else
                            bodyparts3.chiffre5.Text = chiffre1d
                            bodyparts3.chiffre6.Text = chiffre4g
                        End If
                        bodyparts3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            bodyparts3.chiffre5.Text = chiffre4g
                            bodyparts3.chiffre6.Text = chiffre1d
                        Else
                            bodyparts3.chiffre5.Text = chiffre1d
                            bodyparts3.chiffre6.Text = chiffre4g
                        End If
                        bodyparts3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            bodyparts3.chiffre5.Text = chiffre4g
                            bodyparts3.chiffre6.Text = chiffre1d
                        Else
                            bodyparts3.chiffre5.Text = chiffre1d
                            bodyparts3.chiffre6.Text = chiffre4g
                        End If
                        bodyparts3.signe3.Text = ":"
                    End If
                End If
                ' Unused rows are blanked by trd3 and trh3, as in the other rules.
                If trd3 = 0 Then
                    bodyparts3.chiffre3.Text = "/"
                    bodyparts3.chiffre4.Text = "/"
                    bodyparts3.resultat2.Text = "/"
                    bodyparts3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    bodyparts3.chiffre5.Text = "/"
                    bodyparts3.chiffre6.Text = "/"
                    bodyparts3.resultat3.Text = "/"
                    bodyparts3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    bodyparts3.total.Text = "/"
                    bodyparts3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    bodyparts3.m1.Text = nombrechiffre & " x"
                    bodyparts3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        bodyparts3.m3.Text = nombrechiffre & " x"
                        bodyparts3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        bodyparts3.m5.Text = nombrechiffre & " x"
                        bodyparts3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' This is reached with all three flags at 0 only when no rule snapped and no rejection
        ' exited earlier. The piece is moved to triangle27_1's Top and Left, and Enabled is left
        ' as it is.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle27_4.Top = triangle27_1.Top
            triangle27_4.Left = triangle27_1.Left
        End If

        ' The counter rises once per successful release, even if the piece found neighbours on
        ' every side, and compteur shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
