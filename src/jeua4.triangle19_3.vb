Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' This runs when triangle19_3 is released. It tries to snap the piece beside or above a laid
    ''' neighbour with a matching edge colour, checks the other touching sides and any overlap, then
    ''' opens one exercise window and counts the piece. Each rejection returns the piece to
    ''' triangle19_2's position.
    ''' </summary>
    Private Sub triangle19_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle19_3.MouseUpEvent

        ' A right-click hides this piece and brings triangle19_4 to the front in its place. The snap
        ' logic below does not run for triangle19_3.
        If e.button = 2 Then
            triangle19_3.Visible = False
            triangle19_4.Visible = True
            triangle19_4.BringToFront()
            Exit Sub

        End If
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The tr flags are kept between calls, so they are cleared here. Without this, an earlier
        ' drop would make later stages or exercise rows fire.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers on this piece's own left, right and bottom edges. Each exercise
        ' pairs one of them with the number on the touching edge of the neighbour.
        chiffre1g = 2
        chiffre1d = 9
        chiffre1b = 2

        For a = 1 To 61
            ' Only even suffixes 2, 4 and 6 are scanned as snap neighbours. The overlap test
            ' further down scans the odd ones.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                ' The Panel1 controls are matched by name, so each candidate name costs one pass
                ' over the panel. That is 61 × 3 passes per scan.
                For Each ctrl In Panel1.Controls


                    If ctrl.Name = triangle Then
                        ' Only pieces already laid are candidates, since a snapped piece is marked
                        ' by Enabled = False. They must also sit higher than one piece height
                        ' above socle1.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                            ' Mid from position 9 drops the 8-letter "triangle" prefix and keeps
                            ' the rest, so "triangle12_4" gives "12_4" and the key becomes
                            ' "coul12_4d". The length 12 only needs to reach the end of the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap tolerance is 10 pixels either way around the slot 30 pixels
                            ' to the right of the neighbour. For example, with a neighbour at Left
                            ' 100 and Top 200, a drop at Left 135 and Top 205 differs by 5 and 5,
                            ' so the piece is moved to exactly Left 130 and Top 200.
                            If (triangle19_3.Top - ctrl.Top <= 10 And triangle19_3.Top - ctrl.Top >= -10 And triangle19_3.Left - (ctrl.Left + 30) <= 10 And triangle19_3.Left - (ctrl.Left + 30) >= -10) Then
                                ' A colour code of 4 is accepted on every side. Otherwise the
                                ' neighbour's right edge must give 1, the left edge 2 and the
                                ' bottom edge 3.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle19_3.Top = ctrl.Top
                                    triangle19_3.Left = ctrl.Left + 30
                                    triangle19_3.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle19_3.Top = triangle19_2.Top
                                    triangle19_3.Left = triangle19_2.Left
                                    ' A mismatched colour ends the whole handler. The piece goes
                                    ' back to where triangle19_2 sits, no exercise window opens
                                    ' and the counter is not incremented.
                                    Exit Sub
                                End If
                            End If
                        End If


                    End If
                Next
            Next
        Next

        ' Once the piece has snapped, the piece directly to its right is checked for a matching
        ' left edge. A match adds a second exercise row, and a mismatch sends the piece back.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is enough here because the piece was just set to
                                ' an exact offset of its neighbour. A piece off that 30 by 53 grid
                                ' is not found.
                                If ((triangle19_3.Left + 30 = ctrl2.Left) And (triangle19_3.Top = ctrl2.Top)) Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = (chiffreg)
                                        trd1 = 1

                                    Else
                                        triangle19_3.Top = triangle19_2.Top
                                        triangle19_3.Left = triangle19_2.Left
                                        ' Once the piece has snapped it is disabled, so a later
                                        ' rejection must enable it again. Otherwise it would stay
                                        ' marked as laid at its old spot.
                                        triangle19_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If


                    Next



                Next
            Next
        End If


        ' This looks for a piece exactly 53 pixels below, with the same Left, whose "h" edge must
        ' match this piece's bottom edge. A match gives the third exercise row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If ((triangle19_3.Top + 53 = ctrl3.Top) And (triangle19_3.Left = ctrl3.Left)) Then


                                    If couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = (chiffreh)
                                        trh1 = 1
                                    Else
                                        triangle19_3.Top = triangle19_2.Top
                                        triangle19_3.Left = triangle19_2.Left
                                        triangle19_3.Enabled = True

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If


                    Next


                Next
            Next
        End If

        ' After snapping, the piece is sent back if another laid piece already sits at exactly the
        ' same position. Odd-numbered suffixes 1, 3 and 5 are scanned here. The piece itself is
        ' excluded by name, because it is now disabled and would match its own position.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then


                            If (triangle19_3.Top = ctrl4.Top And triangle19_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle19_3") Then

                                triangle19_3.Enabled = True
                                triangle19_3.Top = triangle19_2.Top
                                triangle19_3.Left = triangle19_2.Left
                                triangle19_3.Enabled = True
                                Exit Sub


                            End If
                        End If


                    End If
                Next
            Next
        Next

        ' The exercise window is opened only after all checks have passed. Any Exit Sub above
        ' means no window appears.
        If trg1 = 1 Then
            Dim totaldirectd As New calculseul
            totaldirectd.Show()
            If operation = 1 Then
                ' Row 1 pairs the neighbour's right-edge number with this piece's left-edge
                ' number, because those are the two edges that touch.
                totaldirectd.chiffre1.Text = chiffre2d
                totaldirectd.chiffre2.Text = chiffre1g
                totaldirectd.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For differences, the larger number is always put first so the pupil never gets a
                ' negative result. Division uses the same ordering below.
                If chiffre2d > chiffre1g Then
                    totaldirectd.chiffre1.Text = chiffre2d
                    totaldirectd.chiffre2.Text = chiffre1g
                Else
                    totaldirectd.chiffre1.Text = chiffre1g
                    totaldirectd.chiffre2.Text = chiffre2d
                End If
                totaldirectd.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives
                ' only 1 or 2. Each operand order for the product is equally likely.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    totaldirectd.chiffre1.Text = chiffre2d
                    totaldirectd.chiffre2.Text = chiffre1g
                Else
                    totaldirectd.chiffre1.Text = chiffre1g
                    totaldirectd.chiffre2.Text = chiffre2d
                End If
                totaldirectd.signe1.Text = "x"
            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then
                    totaldirectd.chiffre1.Text = chiffre2d
                    totaldirectd.chiffre2.Text = chiffre1g
                Else
                    totaldirectd.chiffre1.Text = chiffre1g
                    totaldirectd.chiffre2.Text = chiffre2d
                End If
                totaldirectd.signe1.Text = ":"
            End If
            If trd1 = 1 Then


                If operation = 1 Then
                    ' Row 2 pairs the right-hand neighbour's left-edge number with this piece's
                    ' right edge, 9.
                    totaldirectd.chiffre3.Text = chiffre3g
                    totaldirectd.chiffre4.Text = chiffre1d
                    totaldirectd.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        totaldirectd.chiffre3.Text = chiffre3g
                        totaldirectd.chiffre4.Text = chiffre1d
                    Else
                        totaldirectd.chiffre3.Text = chiffre1d
                        totaldirectd.chiffre4.Text = chiffre3g
                    End If
                    totaldirectd.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        totaldirectd.chiffre3.Text = chiffre3g
                        totaldirectd.chiffre4.Text = chiffre1d
                    Else
                        totaldirectd.chiffre3.Text = chiffre1d
                        totaldirectd.chiffre4.Text = chiffre3g
                    End If
                    totaldirectd.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        totaldirectd.chiffre3.Text = chiffre3g
                        totaldirectd.chiffre4.Text = chiffre1d
                    Else
                        totaldirectd.chiffre3.Text = chiffre1d
                        totaldirectd.chiffre4.Text = chiffre3g
                    End If
                    totaldirectd.signe2.Text = ":"
                End If
            End If
            If trh1 = 1 Then


                If operation = 1 Then
                    totaldirectd.chiffre5.Text = chiffre4h
                    totaldirectd.chiffre6.Text = chiffre1b
                    totaldirectd.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        totaldirectd.chiffre5.Text = chiffre4h
                        totaldirectd.chiffre6.Text = chiffre1b
                    Else
                        totaldirectd.chiffre5.Text = chiffre1b
                        totaldirectd.chiffre6.Text = chiffre4h
                    End If
                    totaldirectd.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        totaldirectd.chiffre5.Text = chiffre4h
                        totaldirectd.chiffre6.Text = chiffre1b
                    Else
                        totaldirectd.chiffre5.Text = chiffre1b
                        totaldirectd.chiffre6.Text = chiffre4h
                    End If
                    totaldirectd.signe3.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        totaldirectd.chiffre5.Text = chiffre4h
                        totaldirectd.chiffre6.Text = chiffre1b
                    Else
                        totaldirectd.chiffre5.Text = chiffre1b
                        totaldirectd.chiffre6.Text = chiffre4h
                    End If
                    totaldirectd.signe3.Text = ":"
                End If

            End If

            ' An exercise row with no touching neighbour shows "/" and has its answer box
            ' disabled, so only real pairs can be answered.
            If trd1 = 0 Then
                totaldirectd.chiffre3.Text = "/"
                totaldirectd.chiffre4.Text = "/"
                totaldirectd.resultat2.Text = "/"
                totaldirectd.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                totaldirectd.chiffre5.Text = "/"
                totaldirectd.chiffre6.Text = "/"
                totaldirectd.resultat3.Text = "/"
                totaldirectd.resultat3.Enabled = False
            End If
            ' With only the first row present there is nothing to add up, so the total box is
            ' disabled as well.
            If (trd1 = 0 And trh1 = 0) Then
                totaldirectd.total.Text = "/"
                totaldirectd.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label gets the prefix nombrechiffre & " x".
            ' The labels for rows 2 and 3 are prefixed only when those rows exist.
            If chiffremultiple = 1 Then

                totaldirectd.m1.Text = nombrechiffre & " x"
                totaldirectd.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    totaldirectd.m3.Text = nombrechiffre & " x"
                    totaldirectd.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    totaldirectd.m5.Text = nombrechiffre & " x"
                    totaldirectd.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If

        ' Attaching to the left of a neighbour is only tried when no right-hand snap happened. So
        ' when both would match, the right-hand attachment wins.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This is the mirror of the right-hand snap. For example, with a
                                ' neighbour at Left 100, a drop near Left 70 lands at exactly 70,
                                ' and the neighbour's left edge is checked against this piece's
                                ' right edge.
                                If (triangle19_3.Top - ctrl.Top <= 10 And triangle19_3.Top - ctrl.Top >= -10 And triangle19_3.Left - (ctrl.Left - 30) <= 10 And triangle19_3.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' This neighbour's left-edge number is later paired with
                                        ' this piece's right-edge number, 9, in row 1.
                                        chiffre2g = chiffreg
                                        triangle19_3.Top = ctrl.Top
                                        triangle19_3.Left = ctrl.Left - 30
                                        triangle19_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle19_3.Top = triangle19_2.Top
                                        triangle19_3.Left = triangle19_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If


                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' With the piece attached to the left of a neighbour, the
                                    ' other horizontal side to check is the piece 30 pixels
                                    ' further left, using its right edge.
                                    If ((triangle19_3.Left - 30 = ctrl2.Left) And (triangle19_3.Top = ctrl2.Top)) Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = (chiffred)
                                            trd2 = 1

                                        Else
                                            triangle19_3.Top = triangle19_2.Top
                                            triangle19_3.Left = triangle19_2.Left
                                            triangle19_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If


                        Next



                    Next
                Next
            End If

            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    ' The bottom check is the same in every stage: a piece 53
                                    ' pixels below with the same Left, whose "h" edge must match.
                                    If ((triangle19_3.Top + 53 = ctrl3.Top) And (triangle19_3.Left = ctrl3.Left)) Then


                                        If couleur = 3 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = (chiffreh)
                                            trh2 = 1
                                        Else
                                            triangle19_3.Top = triangle19_2.Top
                                            triangle19_3.Left = triangle19_2.Left
                                            triangle19_3.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If


                        Next


                    Next
                Next
            End If

            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If (triangle19_3.Top = ctrl4.Top And triangle19_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle19_3") Then

                                    triangle19_3.Enabled = True
                                    triangle19_3.Top = triangle19_2.Top
                                    triangle19_3.Left = triangle19_2.Left
                                    triangle19_3.Enabled = True
                                    Exit Sub


                                End If
                            End If


                        End If
                    Next
                Next
            Next
            If trg2 = 1 Then
                Dim totaldirectg As New calculseul
                totaldirectg.Show()
                If operation = 1 Then
                    totaldirectg.chiffre1.Text = chiffre2g
                    totaldirectg.chiffre2.Text = chiffre1d
                    totaldirectg.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        totaldirectg.chiffre1.Text = chiffre2g
                        totaldirectg.chiffre2.Text = chiffre1d
                    Else
                        totaldirectg.chiffre1.Text = chiffre1d
                        totaldirectg.chiffre2.Text = chiffre2g
                    End If
                    totaldirectg.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        totaldirectg.chiffre1.Text = chiffre2g
                        totaldirectg.chiffre2.Text = chiffre1d
                    Else
                        totaldirectg.chiffre1.Text = chiffre1d
                        totaldirectg.chiffre2.Text = chiffre2g
                    End If
                    totaldirectg.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        totaldirectg.chiffre1.Text = chiffre2g
                        totaldirectg.chiffre2.Text = chiffre1d
                    Else

                        totaldirectg.chiffre1.Text = chiffre1d
                        totaldirectg.chiffre2.Text = chiffre2g
                    End If
                    totaldirectg.signe1.Text = ":"
                End If

                If trd2 = 1 Then


                    If operation = 1 Then
                        totaldirectg.chiffre3.Text = chiffre3d
                        totaldirectg.chiffre4.Text = chiffre1g
                        totaldirectg.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            totaldirectg.chiffre3.Text = chiffre3d
                            totaldirectg.chiffre4.Text = chiffre1g
                        Else
                            totaldirectg.chiffre3.Text = chiffre1g
                            totaldirectg.chiffre4.Text = chiffre3d
                        End If
                        totaldirectg.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            totaldirectg.chiffre3.Text = chiffre3d
                            totaldirectg.chiffre4.Text = chiffre1g
                        Else
                            totaldirectg.chiffre3.Text = chiffre1g
                            totaldirectg.chiffre4.Text = chiffre3d
                        End If
                        totaldirectg.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            totaldirectg.chiffre3.Text = chiffre3d
                            totaldirectg.chiffre4.Text = chiffre1g
                        Else
                            totaldirectg.chiffre3.Text = chiffre1g
                            totaldirectg.chiffre4.Text = chiffre3d
                        End If
                        totaldirectg.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then


                    If operation = 1 Then
                        totaldirectg.chiffre5.Text = chiffre4h
                        totaldirectg.chiffre6.Text = chiffre1b
                        totaldirectg.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            totaldirectg.chiffre5.Text = chiffre4h
                            totaldirectg.chiffre6.Text = chiffre1b
                        Else
                            totaldirectg.chiffre5.Text = chiffre1b
                            totaldirectg.chiffre6.Text = chiffre4h
                        End If
                        totaldirectg.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            totaldirectg.chiffre5.Text = chiffre4h
                            totaldirectg.chiffre6.Text = chiffre1b
                        Else
                            totaldirectg.chiffre5.Text = chiffre1b
                            totaldirectg.chiffre6.Text = chiffre4h
                        End If
                        totaldirectg.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            totaldirectg.chiffre5.Text = chiffre4h
                            totaldirectg.chiffre6.Text = chiffre1b
                        Else
                            totaldirectg.chiffre5.Text = chiffre1b
                            totaldirectg.chiffre6.Text = chiffre4h
                        End If
                        totaldirectg.signe3.Text = ":"
                    End If

                End If


                If trd2 = 0 Then
                    totaldirectg.chiffre3.Text = "/"
                    totaldirectg.chiffre4.Text = "/"
                    totaldirectg.resultat2.Text = "/"
                    totaldirectg.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    totaldirectg.chiffre5.Text = "/"
                    totaldirectg.chiffre6.Text = "/"
                    totaldirectg.resultat3.Text = "/"
                    totaldirectg.resultat3.Enabled = False
                End If
                If (trd2 = 0 And trh2 = 0) Then
                    totaldirectg.total.Text = "/"
                    totaldirectg.total.Enabled = False
                End If
                If chiffremultiple = 1 Then

                    totaldirectg.m1.Text = nombrechiffre & " x"
                    totaldirectg.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        totaldirectg.m3.Text = nombrechiffre & " x"
                        totaldirectg.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        totaldirectg.m5.Text = nombrechiffre & " x"
                        totaldirectg.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If
        ' Attaching above a neighbour is the last resort, tried only if neither horizontal snap
        ' took place.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' This is the same 10-pixel window, centred on the slot 53 pixels
                                ' above the neighbour. For example, with a neighbour at Top 300, a
                                ' drop at Top 250 gives 250 - 300 + 53 = 3, so it is accepted and
                                ' set to Top 247.
                                If (triangle19_3.Top - ctrl.Top + 53 <= 10 And triangle19_3.Top - ctrl.Top + 53 >= -10 And triangle19_3.Left - ctrl.Left <= 10 And triangle19_3.Left - ctrl.Left >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece is placed above the neighbour, so its bottom
                                        ' edge, chiffre1b, meets the neighbour's "h" edge.
                                        triangle19_3.Top = ctrl.Top - 53
                                        triangle19_3.Left = ctrl.Left
                                        triangle19_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle19_3.Top = triangle19_2.Top
                                        triangle19_3.Left = triangle19_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If


                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then


                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' When attached above a neighbour, both horizontal sides are
                                    ' checked: first the piece 30 pixels to the left, here, and
                                    ' then the piece 30 pixels to the right.
                                    If ((triangle19_3.Left - 30 = ctrl2.Left) And (triangle19_3.Top = ctrl2.Top)) Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = (chiffred)
                                            trd3 = 1

                                        Else
                                            triangle19_3.Top = triangle19_2.Top
                                            triangle19_3.Left = triangle19_2.Left
                                            triangle19_3.Enabled = True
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


                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' This is the right-hand side check while attached above: the
                                    ' neighbour's left edge must give 2 or 4.
                                    If ((triangle19_3.Left + 30 = ctrl3.Left) And (triangle19_3.Top = ctrl3.Top)) Then


                                        If couleur = 2 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = (chiffreg)
                                            trd3 = 1
                                        Else
                                            triangle19_3.Top = triangle19_2.Top
                                            triangle19_3.Left = triangle19_2.Left
                                            triangle19_3.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If


                        Next


                    Next
                Next
            End If

            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If (triangle19_3.Top = ctrl4.Top And triangle19_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle19_3") Then

                                    triangle19_3.Enabled = True
                                    triangle19_3.Top = triangle19_2.Top
                                    triangle19_3.Left = triangle19_2.Left
                                    triangle19_3.Enabled = True
                                    Exit Sub


                                End If
                            End If


                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                Dim totaldirecth As New calculseul
                totaldirecth.Show()
                If operation = 1 Then
                    ' Row 1 for an attachment above pairs the lower neighbour's number with this
                    ' piece's bottom-edge number.
                    totaldirecth.chiffre1.Text = chiffre2h
                    totaldirecth.chiffre2.Text = chiffre1b
                    totaldirecth.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        totaldirecth.chiffre1.Text = chiffre2h
                        totaldirecth.chiffre2.Text = chiffre1b
                    Else
                        totaldirecth.chiffre1.Text = chiffre1b
                        totaldirecth.chiffre2.Text = chiffre2h
                    End If
                    totaldirecth.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        totaldirecth.chiffre1.Text = chiffre2h
                        totaldirecth.chiffre2.Text = chiffre1b
                    Else
                        totaldirecth.chiffre1.Text = chiffre1b
                        totaldirecth.chiffre2.Text = chiffre2h
                    End If
                    totaldirecth.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        totaldirecth.chiffre1.Text = chiffre2h
                        totaldirecth.chiffre2.Text = chiffre1b
                    Else

                        totaldirecth.chiffre1.Text = chiffre1b
                        totaldirecth.chiffre2.Text = chiffre2h
                    End If
                    totaldirecth.signe1.Text = ":"
                End If

                If trd3 = 1 Then


                    If operation = 1 Then
                        totaldirecth.chiffre3.Text = chiffre3d
                        totaldirecth.chiffre4.Text = chiffre1g
                        totaldirecth.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            totaldirecth.chiffre3.Text = chiffre3d
                            totaldirecth.chiffre4.Text = chiffre1g
                        Else
                            totaldirecth.chiffre3.Text = chiffre1g
                            totaldirecth.chiffre4.Text = chiffre3d
                        End If
                        totaldirecth.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            totaldirecth.chiffre3.Text = chiffre3d
                            totaldirecth.chiffre4.Text = chiffre1g
                        Else
                            totaldirecth.chiffre3.Text = chiffre1g
                            totaldirecth.chiffre4.Text = chiffre3d
                        End If
                        totaldirecth.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            totaldirecth.chiffre3.Text = chiffre3d
                            totaldirecth.chiffre4.Text = chiffre1g
                        Else
                            totaldirecth.chiffre3.Text = chiffre1g
                            totaldirecth.chiffre4.Text = chiffre3d
                        End If
                        totaldirecth.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then


                    If operation = 1 Then
                        totaldirecth.chiffre5.Text = chiffre4h
                        totaldirecth.chiffre6.Text = chiffre1b
                        totaldirecth.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            totaldirecth.chiffre5.Text = chiffre4h
                            totaldirecth.chiffre6.Text = chiffre1b
                        Else
                            totaldirecth.chiffre5.Text = chiffre1b
                            totaldirecth.chiffre6.Text = chiffre4h
                        End If
                        totaldirecth.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            totaldirecth.chiffre5.Text = chiffre4h
                            totaldirecth.chiffre6.Text = chiffre1b
                        Else
                            totaldirecth.chiffre5.Text = chiffre1b
                            totaldirecth.chiffre6.Text = chiffre4h
                        End If
                        totaldirecth.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            totaldirecth.chiffre5.Text = chiffre4h
                            totaldirecth.chiffre6.Text = chiffre1b
                        Else
                            totaldirecth.chiffre5.Text = chiffre1b
                            totaldirecth.chiffre6.Text = chiffre4h
                        End If
                        totaldirecth.signe3.Text = ":"
                    End If

                End If

                If trd3 = 0 Then
                    totaldirecth.chiffre3.Text = "/"
                    totaldirecth.chiffre4.Text = "/"
                    totaldirecth.resultat2.Text = "/"
                    totaldirecth.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    totaldirecth.chiffre5.Text = "/"
                    totaldirecth.chiffre6.Text = "/"
                    totaldirecth.resultat3.Text = "/"
                    totaldirecth.resultat3.Enabled = False
                End If
                If (trd3 = 0 And trh3 = 0) Then
                    totaldirecth.total.Text = "/"
                    totaldirecth.total.Enabled = False
                End If
                If chiffremultiple = 1 Then

                    totaldirecth.m1.Text = nombrechiffre & " x"
                    totaldirecth.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        totaldirecth.m3.Text = nombrechiffre & " x"
                        totaldirecth.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        totaldirecth.m5.Text = nombrechiffre & " x"
                        totaldirecth.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' One placed piece counts once, whichever stage snapped it and however many exercise rows
        ' it produced.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' If no stage snapped the piece, it is returned to where triangle19_2 sits, so a piece is
        ' never left loose on the board.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle19_3.Top = triangle19_2.Top
            triangle19_3.Left = triangle19_2.Left
        End If
    End Sub
End Class
