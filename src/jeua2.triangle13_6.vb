' The code handles the release of the triangle13_6 piece on Panel1. It tries to snap the piece
' against a piece already placed (disabled), checks the colour code of each edge that then touches
' a neighbour, and shows a calculseul form built from the numbers on those touching edges. Three
' placements are tried in order: to the right of a placed piece, to its left, then below it. The
' first one that snaps skips the others. Any colour mismatch or overlap sends the piece back to
' triangle13_1's position and leaves before the form or the counter are touched. The helpers
' couleur_triangle and chiffrage are driven through fields: couleur1 or chiffre is set just before
' each call, and couleur, chiffred, chiffreg or chiffreb is read right after.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Right-to-left-to-below precedence comes from the flags: the left branch runs only when trg1
    ''' stayed 0, and the below branch only when trg1 and trg2 both stayed 0. So a piece that could
    ''' snap in two ways takes the earlier one.
    ''' </summary>
    Private Sub triangle13_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle13_6.MouseUpEvent
        ' A right click hides this piece and brings triangle13_1 to the front. The drop checks below
        ' do not run for triangle13_6.
        If e.button = 2 Then
            triangle13_6.Visible = False
            triangle13_1.Visible = True
            triangle13_1.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown, but every button other than 2 still goes through all
        ' the snap checks below.
        If e.button = 1 Then _mouseDown = False
        ' All nine flags are set to 0 on every release so no result from an earlier drop leaks in.
        ' trgN records that placement N snapped. trdN and trhN record that its second and third
        ' neighbour matched; each of these becomes one row of the calculseul form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own three edge values. Each is paired with the value read from a
        ' neighbour's facing edge: chiffre1g with a "d" edge, chiffre1d with a "g" edge, chiffre1h
        ' with a "b" edge.
        chiffre1g = 4
        chiffre1d = 7
        chiffre1h = 9
        ' Only names with suffix 1, 3 or 5 are searched here, from triangle1_1 up to triangle61_5.
        ' Each candidate name triggers a full pass over Panel1.Controls, and names that no control
        ' carries simply never match.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b  ' socle gauche
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False marks a piece that is already placed, so only those can
                        ' serve as a snap target. The Top test accepts the drop only when the
                        ' piece sits higher than socle1.Top minus one piece height. A lower drop
                        ' matches nothing here and ends up back at triangle13_1's position.
                        If ctrl.Enabled = False And triangle13_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 skips the 8 letters of "triangle" and keeps the
                            ' suffix, so "triangle12_3" gives "coul12_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is evaluated for every placed odd piece, even those too far
                            ' away. Only the value read after a successful proximity test affects
                            ' the outcome.
                            couleur_triangle()
                            ' The target spot is 30 pixels right of the placed piece, with a
                            ' tolerance of 10 pixels each way. Example: ctrl at Left 100, Top 200
                            ' and the piece released at Left 135, Top 195 give 135-130 = 5 and
                            ' 195-200 = -5, so it snaps.
                            If triangle13_6.Top - ctrl.Top <= 10 And triangle13_6.Top - ctrl.Top >= -10 And triangle13_6.Left - (ctrl.Left + 30) <= 10 And triangle13_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' The placed piece's "d" edge must have code 1 or 4 to accept this
                                ' piece. Any other code rejects the drop outright instead of
                                ' trying the left or below placements.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage turns the "coul…d" name in chiffre into chiffred,
                                    ' which is kept as the left neighbour's number for the first
                                    ' form row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is snapped to the exact spot, so the later
                                    ' neighbour and overlap checks can compare positions with =
                                    ' rather than with a tolerance.
                                    triangle13_6.Top = ctrl.Top
                                    triangle13_6.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, just as the other
                                    ' pieces are tested for it.
                                    triangle13_6.Enabled = False

                                    trg1 = 1
                                Else
                                    ' Rejection returns the piece to triangle13_1's position. Exit
                                    ' Sub skips the form and the counter.
                                    triangle13_6.Top = triangle13_1.Top
                                    triangle13_6.Left = triangle13_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Looks for a second placed piece directly to the right, at exactly Left + 30 on the same
        ' Top. This is exact because the piece has just been snapped.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The right-hand neighbour shows its "g" edge to this piece, so
                                ' that edge's colour and number are used.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: after snapping to Left 130, Top 200, only a placed
                                ' piece at exactly Left 160, Top 200 counts.
                                If triangle13_6.Left + 30 = ctrl2.Left And triangle13_6.Top = ctrl2.Top Then
                                    ' A "g" edge must carry code 2 or 4. A different code undoes
                                    ' the whole snap, even though the first neighbour matched.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        ' Enabled is set back to True because the snap above
                                        ' disabled the piece. trg1 stays 1, but Exit Sub keeps the
                                        ' rest from acting on it.
                                        triangle13_6.Top = triangle13_1.Top
                                        triangle13_6.Left = triangle13_1.Left
                                        triangle13_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                                End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third check: a placed piece exactly 53 pixels higher on the same Left, whose "b" edge
        ' faces this piece's own chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: at Top 200, Left 130, only a placed piece at Top 147,
                                ' Left 130 counts.
                                If triangle13_6.Top - 53 = ctrl3.Top And triangle13_6.Left = ctrl3.Left Then
                                    ' A "b" edge must carry code 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else
                                        triangle13_6.Top = triangle13_1.Top
                                        triangle13_6.Left = triangle13_1.Left
                                        triangle13_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over the even-suffixed pieces (2, 4, 6). It rejects the drop if another
        ' placed piece sits at exactly the same spot. The name test skips triangle13_6, which was
        ' just disabled and would always match itself. This runs even when trg1 is 0, so an
        ' unsnapped piece lying exactly on a placed one is returned and the left and below
        ' branches never run.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Example: triangle13_6 at Left 130, Top 200 with a disabled
                            ' triangle7_4 also at Left 130, Top 200 sends the piece back.
                            If triangle13_6.Top = ctrl4.Top And triangle13_6.Left = ctrl4.Left And ctrl4.Name <> "triangle13_6" Then
                                triangle13_6.Enabled = True
                                triangle13_6.Top = triangle13_1.Top
                                triangle13_6.Left = triangle13_1.Left
                                triangle13_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Reaching here means the right-side snap passed every colour and overlap test.
        If trg1 = 1 Then
            ' A new calculseul form is created and shown for each successful snap in this branch.
            Dim calculseul2 As New calculseul() ' ouvrir une nouvelle instance de la feuille
            calculseul2.Show()
            ' operation selects the sign: 1 is "+", 2 "-", 3 "x", 4 ":". Row 1 pairs the left
            ' neighbour's "d" number with this piece's chiffre1g.
            If operation = 1 Then
                calculseul2.chiffre1.Text = chiffre2d
                calculseul2.chiffre2.Text = chiffre1g
                calculseul2.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, whichever value compares greater goes first. Example: chiffre2d
                ' 7 and chiffre1g 4 give 7 - 4.
                If chiffre2d > chiffre1g Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = "-"
            ElseIf operation = 3 Then 'multiplication
                ' Rnd returns a value in [0, 1), so Int(2*Rnd()+1) is 1 or 2. Example: Rnd 0.7
                ' gives Int(2.4) = 2, and this piece's value goes first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the greater value first, as the dividend.
                If chiffre2d > chiffre1g Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's "g" number (chiffre3g) with this piece's
            ' chiffre1d. It uses the same ordering rules per operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul2.chiffre3.Text = chiffre3g
                    calculseul2.chiffre4.Text = chiffre1d
                    calculseul2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul2.chiffre3.Text = chiffre3g

                        calculseul2.chiffre4.Text = chiffre1d

                    Else

                        calculseul2.chiffre3.Text = chiffre1d

                        calculseul2.chiffre4.Text = chiffre3g

                    End If
                    calculseul2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul2.chiffre3.Text = chiffre3g

                        calculseul2.chiffre4.Text = chiffre1d

                    Else

                        calculseul2.chiffre3.Text = chiffre1d

                        calculseul2.chiffre4.Text = chiffre3g

                    End If
                    calculseul2.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's "b" number (chiffre4b) with this piece's
            ' chiffre1h.
            If trh1 = 1 Then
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
                    mul = Int(2 * Rnd() + 1)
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

            ' A row with no matching neighbour shows "/" in its operands and result, and its
            ' result box is disabled.
            If trd1 = 0 Then
                calculseul2.chiffre3.Text = "/"
                calculseul2.chiffre4.Text = "/"
                calculseul2.resultat2.Text = "/"
                calculseul2.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul2.chiffre5.Text = "/"
                calculseul2.chiffre6.Text = "/"
                calculseul2.resultat3.Text = "/"
                calculseul2.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are absent; row 1 always exists
            ' in this branch.
            If trd1 = 0 And trh1 = 0 Then
                calculseul2.total.Text = "/"

                calculseul2.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels show nombrechiffre followed by " x" beside
            ' each operand. m1 and m2 are always filled; m3 to m6 only for rows that exist.
            If chiffremultiple = 1 Then
                calculseul2.m1.Text = nombrechiffre & " x"
                calculseul2.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calculseul2.m3.Text = nombrechiffre & " x"
                    calculseul2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul2.m5.Text = nombrechiffre & " x"
                    calculseul2.m6.Text = nombrechiffre & " x"
                End If


            End If
        End If

        ' Left-side placement, tried only when the right-side one found no snap.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b  ' socle gauche
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle13_6.Top < socle1.Top - triangle1_1.Height Then
                                ' This time the placed piece's "g" edge faces this piece, so its
                                ' "g" colour is checked.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot is 30 pixels left of the placed piece, within 10
                                ' pixels. Example: ctrl at Left 100 gives target 70, and a release
                                ' at Left 62 gives 62-70 = -8, which snaps.
                                If triangle13_6.Top - ctrl.Top <= 10 And triangle13_6.Top - ctrl.Top >= -10 And triangle13_6.Left - (ctrl.Left - 30) <= 10 And triangle13_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A "g" edge needs code 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle13_6.Top = ctrl.Top
                                        triangle13_6.Left = ctrl.Left - 30
                                        triangle13_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this placement within this
                                        ' handler.
                                        gauche = 1
                                    Else
                                        triangle13_6.Top = triangle13_1.Top
                                        triangle13_6.Left = triangle13_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Looks for a second placed piece further left, at exactly Left - 30, whose "d" edge
            ' (code 1 or 4) faces this piece's chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle13_6.Left - 30 = ctrl2.Left And triangle13_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The mismatch undoes the snap and re-enables the
                                            ' piece before leaving.
                                            triangle13_6.Top = triangle13_1.Top
                                            triangle13_6.Left = triangle13_1.Left
                                            triangle13_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same upper-neighbour test as the right-side placement: exactly 53 pixels higher on
            ' the same Left, "b" code 3 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle13_6.Top - 53 = ctrl3.Top And triangle13_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle13_6.Top = triangle13_1.Top
                                            triangle13_6.Left = triangle13_1.Left
                                            triangle13_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap rejection as in the first placement, now at the left-snapped position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle13_6.Top = ctrl4.Top And triangle13_6.Left = ctrl4.Left And ctrl4.Name <> "triangle13_6" Then
                                    triangle13_6.Enabled = True
                                    triangle13_6.Top = triangle13_1.Top
                                    triangle13_6.Left = triangle13_1.Left
                                    triangle13_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the left-side snap. The rows and the "/" handling mirror the first form.
            If trg2 = 1 Then
                Dim calculseul3 As New calculseul() ' ouvrir une nouvelle instance de la feuille
                calculseul3.Show()
                ' Row 1 pairs the right-hand target's "g" number (chiffre2g) with this piece's
                ' chiffre1d.
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2g
                    calculseul3.chiffre2.Text = chiffre1d
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul3.chiffre1.Text = chiffre2g
                        calculseul3.chiffre2.Text = chiffre1d

                    Else

                        calculseul3.chiffre1.Text = chiffre1d
                        calculseul3.chiffre2.Text = chiffre2g

                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2g
                        calculseul3.chiffre2.Text = chiffre1d
                    Else
                        calculseul3.chiffre1.Text = chiffre1d
                        calculseul3.chiffre2.Text = chiffre2g
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul3.chiffre1.Text = chiffre2g

                        calculseul3.chiffre2.Text = chiffre1d

                    Else

                        calculseul3.chiffre1.Text = chiffre1d

                        calculseul3.chiffre2.Text = chiffre2g

                    End If
                    calculseul3.signe1.Text = ":"
                End If
                ' Row 2 pairs the further-left neighbour's "d" number (chiffre3d) with this
                ' piece's chiffre1g.
                If trd2 = 1 Then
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Row 3 pairs the upper neighbour's "b" number with chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4b
                        calculseul3.chiffre6.Text = chiffre1h
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul3.chiffre5.Text = chiffre4b
                            calculseul3.chiffre6.Text = chiffre1h
                        Else
                            calculseul3.chiffre5.Text = chiffre1h
                            calculseul3.chiffre6.Text = chiffre4b
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4b
                            calculseul3.chiffre6.Text = chiffre1h
                        Else
                            calculseul3.chiffre5.Text = chiffre1h
                            calculseul3.chiffre6.Text = chiffre4b
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul3.chiffre5.Text = chiffre4b

                            calculseul3.chiffre6.Text = chiffre1h

                        Else

                            calculseul3.chiffre5.Text = chiffre1h

                            calculseul3.chiffre6.Text = chiffre4b

                        End If

                        calculseul3.signe3.Text = ":"
                    End If
                End If

                ' Rows without a neighbour get "/" and a disabled result box.
                If trd2 = 0 Then
                    calculseul3.chiffre3.Text = "/"

                    calculseul3.chiffre4.Text = "/"

                    calculseul3.resultat2.Text = "/"

                    calculseul3.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul3.chiffre5.Text = "/"

                    calculseul3.chiffre6.Text = "/"

                    calculseul3.resultat3.Text = "/"

                    calculseul3.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul3.total.Text = "/"

                    calculseul3.total.Enabled = False
                End If

                ' Operand labels get the nombrechiffre prefix only for rows that exist.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' Below placement, tried only when neither side placement snapped.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b  ' socle gauche
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle13_6.Top < socle1.Top - triangle1_1.Height Then
                                ' The placed piece's "b" edge faces this piece from above.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target is 53 pixels below the placed piece, within 10
                                ' pixels. Example: ctrl at Top 200, Left 100 and a release at Top
                                ' 260, Left 95 give 260-200-53 = 7 and -5, so it snaps.
                                If triangle13_6.Top - ctrl.Top - 53 <= 10 And triangle13_6.Top - ctrl.Top - 53 >= -10 And triangle13_6.Left - ctrl.Left <= 10 And triangle13_6.Left - ctrl.Left >= -10 Then
                                    ' A "b" edge needs code 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snaps to exactly ctrl.Top + 53 so the following
                                        ' exact-position tests line up.
                                        triangle13_6.Top = ctrl.Top + 53
                                        triangle13_6.Left = ctrl.Left
                                        triangle13_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle13_6.Top = triangle13_1.Top
                                        triangle13_6.Left = triangle13_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' A placed piece exactly 30 pixels to the left, with a "d" edge of code 1 or 4, pairs
            ' with this piece's chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle13_6.Left - 30 = ctrl2.Left And triangle13_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle13_6.Top = triangle13_1.Top
                                            triangle13_6.Left = triangle13_1.Left
                                            triangle13_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' A placed piece exactly 30 pixels to the right, with a "g" edge of code 2 or 4, pairs
            ' with chiffre1d. This horizontal match is recorded in trh3 and chiffre4g and fills
            ' form row 3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle13_6.Left + 30 = ctrl3.Left And triangle13_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else
                                            triangle13_6.Top = triangle13_1.Top
                                            triangle13_6.Left = triangle13_1.Left
                                            triangle13_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap rejection at the position below the target.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle13_6.Top = ctrl4.Top And triangle13_6.Left = ctrl4.Left And ctrl4.Name <> "triangle13_6" Then
                                    triangle13_6.Enabled = True
                                    triangle13_6.Top = triangle13_1.Top
                                    triangle13_6.Left = triangle13_1.Left
                                    triangle13_6.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Form for the below snap.
            If trg3 = 1 Then

                Dim calculseul4 As New calculseul() ' ouvrir une nouvelle instance de la feuille
                calculseul4.Show()
                If operation = 1 Then
                    ' Row 1 pairs the upper target's "b" number (chiffre2b) with this piece's
                    ' chiffre1h.
                    calculseul4.chiffre1.Text = chiffre2b
                    calculseul4.chiffre2.Text = chiffre1h
                    calculseul4.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul4.chiffre1.Text = chiffre2b
                        calculseul4.chiffre2.Text = chiffre1h

                    Else

                        calculseul4.chiffre1.Text = chiffre1h
                        calculseul4.chiffre2.Text = chiffre2b

                    End If
                    calculseul4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul4.chiffre1.Text = chiffre2b
                        calculseul4.chiffre2.Text = chiffre1h
                    Else
                        calculseul4.chiffre1.Text = chiffre1h
                        calculseul4.chiffre2.Text = chiffre2b
                    End If
                    calculseul4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul4.chiffre1.Text = chiffre2b

                        calculseul4.chiffre2.Text = chiffre1h

                    Else

                        calculseul4.chiffre1.Text = chiffre1h

                        calculseul4.chiffre2.Text = chiffre2b

                    End If
                    calculseul4.signe1.Text = ":"
                End If
                ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul4.chiffre3.Text = chiffre3d
                        calculseul4.chiffre4.Text = chiffre1g
                        calculseul4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul4.chiffre3.Text = chiffre3d
                            calculseul4.chiffre4.Text = chiffre1g
                        Else
                            calculseul4.chiffre3.Text = chiffre1g
                            calculseul4.chiffre4.Text = chiffre3d
                        End If
                        calculseul4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul4.chiffre3.Text = chiffre3d
                            calculseul4.chiffre4.Text = chiffre1g
                        Else
                            calculseul4.chiffre3.Text = chiffre1g
                            calculseul4.chiffre4.Text = chiffre3d
                        End If
                        calculseul4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul4.chiffre3.Text = chiffre3d

                            calculseul4.chiffre4.Text = chiffre1g

                        Else

                            calculseul4.chiffre3.Text = chiffre1g

                            calculseul4.chiffre4.Text = chiffre3d

                        End If
                        calculseul4.signe2.Text = ":"
                    End If
                End If
                ' Row 3 pairs the right neighbour's chiffre4g with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul4.chiffre5.Text = chiffre4g
                        calculseul4.chiffre6.Text = chiffre1d
                        calculseul4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul4.chiffre5.Text = chiffre4g
                            calculseul4.chiffre6.Text = chiffre1d

                        Else

                            calculseul4.chiffre5.Text = chiffre1d
                            calculseul4.chiffre6.Text = chiffre4g

                        End If
                        calculseul4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul4.chiffre5.Text = chiffre4g
                            calculseul4.chiffre6.Text = chiffre1d
                        Else
                            calculseul4.chiffre5.Text = chiffre1d
                            calculseul4.chiffre6.Text = chiffre4g
                        End If
                        calculseul4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul4.chiffre5.Text = chiffre4g

                            calculseul4.chiffre6.Text = chiffre1d

                        Else

                            calculseul4.chiffre5.Text = chiffre1d

                            calculseul4.chiffre6.Text = chiffre4g

                        End If
                        calculseul4.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour get "/" and a disabled result box, and the total is
                ' disabled when both are missing.
                If trd3 = 0 Then
                    calculseul4.chiffre3.Text = "/"
                    calculseul4.chiffre4.Text = "/"
                    calculseul4.resultat2.Text = "/"
                    calculseul4.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul4.chiffre5.Text = "/"
                    calculseul4.chiffre6.Text = "/"
                    calculseul4.resultat3.Text = "/"
                    calculseul4.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul4.total.Text = "/"

                    calculseul4.total.Enabled = False
                End If

                ' Operand labels get the nombrechiffre prefix only for rows that exist.
                If chiffremultiple = 1 Then
                    calculseul4.m1.Text = nombrechiffre & " x"
                    calculseul4.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul4.m3.Text = nombrechiffre & " x"
                        calculseul4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul4.m5.Text = nombrechiffre & " x"
                        calculseul4.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If
        ' No placement snapped, so the piece goes back to triangle13_1's position. It was never
        ' disabled, so Enabled is left alone.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle13_6.Top = triangle13_1.Top
            triangle13_6.Left = triangle13_1.Left

        End If

        ' Each accepted drop adds exactly one to compteurtriangle, whichever placement it used.
        ' Rejected drops left earlier through Exit Sub and are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
