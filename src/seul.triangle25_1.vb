' Handles the release of the piece triangle25_1 on a board of pieces held in Panel1. A right click
' swaps it for triangle25_2, and any other release tries to lock it next to a piece that is
' already placed. Three anchors are tried in turn: a placed piece on its left, then one on its
' right, then one below it. Each anchor is accepted within 10 pixels and the piece then snaps to
' it exactly, after which the other neighbours are probed at exact offsets of 30 pixels across and
' 53 pixels down. Every edge test uses two shared helpers in a fixed order: couleur1 is set before
' couleur_triangle() and couleur is read after it, and chiffre is set before chiffrage() and
' chiffreg, chiffred or chiffreh is read after it. A rejected edge or an occupied spot sends
' triangle25_1 back to triangle25_2's position and leaves the handler, while an accepted placement
' opens a calculseul form pairing edge numbers under the current operation and raises the
' placed-piece counter.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse-up over triangle25_1. The left-anchor search runs first, the
    ''' right-anchor search only when trg1 stayed 0, and the lower-anchor search only when trg1 and
    ''' trg2 both stayed 0, so at most one of trg1, trg2 and trg3 ends up set.
    ''' </summary>
    Private Sub triangle25_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle25_1.MouseUpEvent

        ' A right click hides this piece and shows triangle25_2 in its place. BringToFront keeps
        ' triangle25_2 drawn above any piece it overlaps. The placement checks below do not run.
        If e.button = vbRightButton Then
            triangle25_1.Visible = False
            triangle25_2.Visible = True
            triangle25_2.BringToFront()
            Exit Sub
        End If

        ' A left release ends the drag by clearing _mouseDown. Releases with buttons other than
        ' left and right skip both branches and still go through the placement checks below.
        If e.button = vbLeftButton Then
            _mouseDown = False

        End If

        ' These nine flags are fields shared by the class, so they are cleared on every release;
        ' otherwise they would keep the result of an earlier drop. trgN records which anchor
        ' search matched, trdN a side neighbour and trhN a neighbour underneath.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed numbers on this piece's own edges. chiffre1g is paired with the
        ' neighbour touching its g side, chiffre1d with the one on its d side, and chiffre1b with
        ' the one below it. For example, with operation 1 and a left anchor whose d number is 3,
        ' row 1 reads 3 + 9.
        chiffre1g = 9
        chiffre1d = 4
        chiffre1b = 9

        'Triangle directement a droite du triangle25_1

        For a = 1 To 61

            ' Candidates are found by building each name triangleN_2, _4 or _6 for N from 1 to 61
            ' and scanning Panel1's controls for that name. A control outside Panel1, or one with
            ' another suffix, is never taken as an anchor.
            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as anchors, just as triangle25_1 is disabled
                        ' below once it snaps. A piece whose Top is not above socle1.Top minus
                        ' triangle1_1's height is also skipped.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 yields coul12_4d. The final letter d selects the
                            ' anchor's d edge, which faces triangle25_1's g edge in this layout.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 must be assigned
                            ' before it.
                            couleur_triangle()

                            ' Tolerance test: triangle25_1 must lie within 10 pixels, on both
                            ' axes, of the spot 30 pixels right of the anchor. With the anchor at
                            ' Left 100, Top 200 and a drop at Left 137, Top 205, the offsets are
                            ' 137 - 130 = 7 and 205 - 200 = 5, so the piece snaps to Left 130, Top
                            ' 200.
                            If triangle25_1.Top - ctrl.Top <= 10 And triangle25_1.Top - ctrl.Top >= -10 And triangle25_1.Left - (ctrl.Left + 30) <= 10 And triangle25_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' On this d edge only couleur 2 or 4 is accepted. Any other value
                                ' rejects the whole drop immediately instead of moving on to other
                                ' candidates.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage() is called with chiffre already set, and chiffred
                                    ' is read right after it. That value is the anchor's number
                                    ' for row 1 of the calculation.
                                    chiffrage()
                                    chiffre2d = chiffred

                                    triangle25_1.Top = ctrl.Top
                                    triangle25_1.Left = ctrl.Left + 30
                                    ' Disabling marks triangle25_1 as placed. The probes that
                                    ' follow compare exact coordinates against this snapped Top
                                    ' and Left.
                                    triangle25_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' triangle25_2's position is the home spot that every
                                    ' rejection in this handler returns triangle25_1 to.
                                    triangle25_1.Top = triangle25_2.Top
                                    triangle25_1.Left = triangle25_2.Left
                                    Exit Sub


                                End If

                            End If




                        End If

                    End If

                Next

            Next

        Next

        'triangle a droite du triangle dispose directement a droite du triangle25_1

        If trg1 = 1 Then

            ' Right-side probe. It uses exact equality rather than a tolerance, because
            ' triangle25_1 is now snapped onto the anchor's grid: a placed piece must have the
            ' same Top and a Left exactly 30 pixels greater.
            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Me.Panel1.Controls

                        If ctrl2.Name = triangle2 Then


                            If ctrl2.Enabled = False Then

                                ' That right-hand piece's g edge faces triangle25_1's d edge. Its
                                ' number becomes chiffre3g and is paired with chiffre1d in row 2.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()


                                If triangle25_1.Left + 30 = ctrl2.Left And triangle25_1.Top = ctrl2.Top Then

                                    ' In this search the accepted couleur values depend on the
                                    ' edge: 2 or 4 on a d edge, 3 or 4 on a g edge, and 1 or 4 on
                                    ' an h edge. So 4 passes on every edge tested here.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        triangle25_1.Top = triangle25_2.Top
                                        triangle25_1.Left = triangle25_2.Left
                                        ' Re-enabled because the anchor match above disabled it on
                                        ' snapping. Without this it would be sent home still
                                        ' disabled.
                                        triangle25_1.Enabled = True
                                        Exit Sub


                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        'triangle en dessous de celui directement dispose a droite du triangle25_1

        If trg1 = 1 Then

            ' Lower probe: a placed piece whose Top is exactly 53 pixels greater at the same Left,
            ' which puts it directly under triangle25_1. Its h number goes to chiffre4h for row 3.
            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' The test uses exact pixel equality, so a neighbour one pixel out
                                ' of line is simply not treated as a neighbour. It causes no
                                ' rejection.
                                If triangle25_1.Top + 53 = ctrl3.Top And triangle25_1.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1

                                    Else
                                        triangle25_1.Top = triangle25_2.Top
                                        triangle25_1.Left = triangle25_2.Left
                                        triangle25_1.Enabled = True
                                        Exit Sub


                                    End If

                                End If
                            End If
                        End If

                    Next

                Next

            Next

        End If

        ' Occupancy scan over the odd suffixes _1, _3 and _5. Any other disabled piece at exactly
        ' triangle25_1's Top and Left means the spot is taken, and the drop is undone. This scan
        ' runs whether or not an anchor was found.
        For h = 1 To 61

            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Me.Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then


                            ' The name test is needed because triangle25_1 is itself in the
                            ' scanned set (N = 25, suffix 1). Once snapped, it is disabled at its
                            ' own position, so without this test every successful snap would
                            ' cancel itself.
                            If triangle25_1.Top = ctrl4.Top And triangle25_1.Left = ctrl4.Left And ctrl4.Name <> "triangle25_1" Then
                                triangle25_1.Enabled = True
                                triangle25_1.Top = triangle25_2.Top
                                triangle25_1.Left = triangle25_2.Left
                                triangle25_1.Enabled = True
                                Exit Sub


                            End If

                        End If

                    End If

                Next

            Next

        Next

        'chiffres

        If trg1 = 1 Then

            ' A new calculseul form is created and shown for each accepted placement, and its
            ' controls are filled in after Show. Row 1 holds the anchor pair, row 2 the
            ' side-neighbour pair, and row 3 the lower-neighbour pair.
            Dim calcul1 As New calculseul

            calcul1.Show()

            ' Timer2 is started and valide is set to "1" each time a calculation form opens.
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :. A value
            ' outside 1 to 4 leaves this row's operands and sign untouched.
            If operation = 1 Then

                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' Subtraction puts the larger number first. With chiffre2d = 3 and chiffre1g = 9,
                ' the row reads 9 - 3 rather than 3 - 9.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = "-"

            ElseIf operation = 3 Then 'multiplication
                ' Randomize reseeds the generator before every draw for a multiplication row.
                Randomize()
                ' Rnd() lies in [0, 1), so 2 * Rnd() + 1 lies in [1, 3), and Fix truncates it to 1
                ' or 2 with equal chance. The result only decides which factor is shown first.
                mul = Fix((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division also puts the larger number first, so 8 and 2 show as 8 : 2 whichever
                ' edge each number came from.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = ":"

            End If

            ' Row 2 is filled only when the right-hand neighbour matched. It pairs that piece's g
            ' number with this piece's d number, using the same ordering rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then

                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If

                    calcul1.signe2.Text = "-"

                ElseIf operation = 3 Then 'multiplication

                    Randomize()
                    mul = Fix((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If

                    calcul1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If

                    calcul1.signe2.Text = ":"

                End If

            End If

            ' Row 3 pairs the lower neighbour's h number, chiffre4h, with chiffre1b, again with
            ' the larger number first for - and :.
            If trh1 = 1 Then


                If operation = 1 Then

                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If

                    calcul1.signe3.Text = "-"

                ElseIf operation = 3 Then 'multiplication

                    Randomize()
                    mul = Fix((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If

                    calcul1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If

                    calcul1.signe3.Text = ":"

                End If

            End If

            ' A row with no neighbour shows "/" in both operands and in the result. The result box
            ' is disabled, so nothing can be entered for that row.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' When only row 1 is in play, the total is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand in a filled row gets nombrechiffre and " x"
            ' as a prefix, so a value of 3 shows 3 x. Rows left as "/" get no prefix.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        'triangle a gauche du triangle25_1
        If trg1 = 0 Then
            ' Right-anchor search, tried only when no left anchor matched. triangle25_1 must lie
            ' within 10 pixels of the spot 30 pixels left of a placed piece, and that piece's g
            ' edge is read.
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' An anchor at Left 200 gives a target Left of 170. A drop at Left
                                ' 162 passes, since 162 - 170 = -8, and the piece snaps to Left
                                ' 170.
                                If triangle25_1.Top - ctrl.Top <= 10 And triangle25_1.Top - ctrl.Top >= -10 And triangle25_1.Left - (ctrl.Left - 30) <= 10 And triangle25_1.Left - (ctrl.Left - 30) >= -10 Then

                                    ' This g edge accepts couleur 3 or 4. The matched number is
                                    ' kept in chiffre2g and is paired with chiffre1d in row 1.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle25_1.Top = ctrl.Top
                                        triangle25_1.Left = ctrl.Left - 30
                                        triangle25_1.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only on this path. It is a class field,
                                        ' and this handler never resets it.
                                        gauche = 1

                                    Else
                                        triangle25_1.Top = triangle25_2.Top
                                        triangle25_1.Left = triangle25_2.Left
                                        Exit Sub


                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            'triangle a droite du triangle qui se trouve a gauche du triangle25_1

            If trg2 = 1 Then

                ' Probe for a piece exactly 30 pixels left of the snapped triangle25_1, at the
                ' same Top. Its d edge meets this piece's g edge, so chiffre3d is paired with
                ' chiffre1g in row 2.
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle25_1.Left - 30 = ctrl2.Left And triangle25_1.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle25_1.Top = triangle25_2.Top
                                            triangle25_1.Left = triangle25_2.Left
                                            triangle25_1.Enabled = True
                                            ' The piece was disabled when it snapped to the right
                                            ' anchor, so it is re-enabled before being sent home.
                                            Exit Sub


                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next
            End If

            'triangle en dessous de celui a droite du triangle a gauche du triangle25_1
            If trg2 = 1 Then

                ' Same lower probe as in the left-anchor search: a piece at Top + 53 and the same
                ' Left, whose h number reuses chiffre4h.
                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle25_1.Top + 53 = ctrl3.Top And triangle25_1.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else
                                            triangle25_1.Top = triangle25_2.Top
                                            triangle25_1.Left = triangle25_2.Left
                                            triangle25_1.Enabled = True
                                            Exit Sub


                                        End If

                                    End If
                                End If
                            End If

                        Next

                    Next

                Next

            End If

            ' Occupancy scan repeated for this search, because triangle25_1 may now sit on a new
            ' snapped spot. It again skips triangle25_1 by name.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then


                                If triangle25_1.Top = ctrl4.Top And triangle25_1.Left = ctrl4.Left And ctrl4.Name <> "triangle25_1" Then
                                    triangle25_1.Enabled = True
                                    triangle25_1.Top = triangle25_2.Top
                                    triangle25_1.Left = triangle25_2.Left
                                    triangle25_1.Enabled = True
                                    Exit Sub


                                End If

                            End If

                        End If

                    Next

                Next

            Next
            'chiffres

            If trg2 = 1 Then

                ' Row 1 here pairs the right anchor's g number, chiffre2g, with this piece's d
                ' number, chiffre1d.
                Dim calcul2 As New calculseul

                calcul2.Show()

                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then

                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' With chiffre2g = 7 and chiffre1d = 4, subtraction shows 7 - 4 and division
                    ' shows 7 : 4; with the values swapped, the order stays the same.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = "-"

                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Fix((2 * Rnd()) + 1)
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

                ' Row 2 pairs chiffre3d from the left-hand neighbour with chiffre1g.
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

                    ElseIf operation = 3 Then 'multiplication

                        Randomize()
                        mul = Fix((2 * Rnd()) + 1)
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

                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If

                        calcul2.signe3.Text = "-"

                    ElseIf operation = 3 Then 'multiplication

                        Randomize()
                        mul = Fix((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If

                        calcul2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If

                        calcul2.signe3.Text = ":"

                    End If

                End If

                ' Missing neighbours are blanked with "/" and their result boxes disabled, exactly
                ' as for the first form.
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
                ' The " x" prefixes follow the same rule: always rows 1, and rows 2 and 3 only
                ' when their neighbour matched.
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

        'triangle au-dessus du triangle25_1 et qui n'est pas a gauche donc a droite

        If trg1 = 0 And trg2 = 0 Then
            ' Lower-anchor search, tried only when neither side anchor matched. triangle25_1 must
            ' lie within 10 pixels of the spot 53 pixels above a placed piece, and that piece's h
            ' edge is read.
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' An anchor at Top 300 gives a target Top of 247. A drop at Top
                                ' 250 gives 250 - 300 + 53 = 3 and passes, and the piece snaps to
                                ' Top 247 at the anchor's Left.
                                If triangle25_1.Top - ctrl.Top + 53 <= 10 And triangle25_1.Top - ctrl.Top + 53 >= -10 And triangle25_1.Left - ctrl.Left <= 10 And triangle25_1.Left - ctrl.Left >= -10 Then


                                    ' This h edge accepts couleur 1 or 4. The number goes to
                                    ' chiffre2h and is paired with chiffre1b in row 1.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        triangle25_1.Top = ctrl.Top - 53
                                        triangle25_1.Left = ctrl.Left
                                        triangle25_1.Enabled = False

                                        trg3 = 1

                                    Else
                                        triangle25_1.Top = triangle25_2.Top
                                        triangle25_1.Left = triangle25_2.Left
                                        Exit Sub


                                    End If


                                End If

                            End If

                        End If

                    Next

                Next

            Next


            If trg3 = 1 Then

                ' First side probe for the snapped piece: a neighbour exactly 30 pixels left at
                ' the same Top, read on its d edge. A match stores chiffre3d and sets trd3.
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle25_1.Left - 30 = ctrl2.Left And triangle25_1.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            triangle25_1.Top = triangle25_2.Top
                                            triangle25_1.Left = triangle25_2.Left
                                            triangle25_1.Enabled = True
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

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Second side probe: a neighbour exactly 30 pixels right, read
                                    ' on its g edge. Here couleur 1 or 4 is accepted, its number
                                    ' goes to chiffre3g, and it also sets trd3.
                                    If triangle25_1.Left + 30 = ctrl3.Left And triangle25_1.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1

                                        Else
                                            triangle25_1.Top = triangle25_2.Top
                                            triangle25_1.Left = triangle25_2.Left
                                            triangle25_1.Enabled = True
                                            Exit Sub


                                        End If

                                    End If

                                End If
                            End If


                        Next

                    Next

                Next

            End If


            ' Occupancy scan for the lower-anchor placement, with the same self-exclusion by name.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then


                                If triangle25_1.Top = ctrl4.Top And triangle25_1.Left = ctrl4.Left And ctrl4.Name <> "triangle25_1" Then
                                    triangle25_1.Enabled = True
                                    triangle25_1.Top = triangle25_2.Top
                                    triangle25_1.Left = triangle25_2.Left
                                    triangle25_1.Enabled = True
                                    Exit Sub


                                End If

                            End If

                        End If

                    Next

                Next

            Next

            'chiffres

            If trg3 = 1 Then

                ' Row 1 pairs the anchor's h number, chiffre2h, with this piece's chiffre1b.
                Dim calcul3 As New calculseul

                calcul3.Show()

                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then

                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If

                    calcul3.signe1.Text = "-"

                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Fix((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If

                    calcul3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If

                    calcul3.signe1.Text = ":"

                End If

                ' Row 2 is filled from chiffre3d and chiffre1g whenever trd3 is 1.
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

                    ElseIf operation = 3 Then 'multiplication

                        Randomize()
                        mul = Fix((2 * Rnd()) + 1)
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

                ' Row 3 follows the same pattern, pairing chiffre4h with chiffre1b when trh3 is 1.
                If trh3 = 1 Then


                    If operation = 1 Then

                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If

                        calcul3.signe3.Text = "-"

                    ElseIf operation = 3 Then 'multiplication

                        Randomize()
                        mul = Fix((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If

                        calcul3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If

                        calcul3.signe3.Text = ":"

                    End If

                End If

                ' Unused rows are blanked and disabled, and the total is blanked and disabled when
                ' neither trd3 nor trh3 is set.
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

        ' Each accepted placement adds one to compteurtriangle, and compteur shows the new count.
        ' A drop rejected by a later probe has already left through Exit Sub and is never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' With no anchor at all, triangle25_1 returns to triangle25_2's position. It was not
        ' disabled in this handler, so it can be picked up again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle25_1.Top = triangle25_2.Top
            triangle25_1.Left = triangle25_2.Left
        End If

    End Sub

End Class
