' Handles the release of the draggable triangle piece triangle22_2 and decides whether it snaps
' beside a piece that is already placed. The right button swaps it for triangle22_3. Otherwise the
' handler tries three anchor cases in a fixed order, each guarded by the failure of the ones
' before it: a neighbour whose left edge meets it, then one whose right edge meets it, then one
' directly above. Once the piece snaps, it looks for neighbours on its other two sides and checks
' edge colours through couleur_triangle and edge numbers through chiffrage, using the shared
' fields couleur1, couleur, chiffre and chiffred/chiffreg/chiffreb. A colour mismatch or an
' overlap sends the piece back to triangle22_1's position. A successful snap opens one calculseul
' window that pairs each matched neighbour's number with this piece's number on that side, and
' increments the placement counter.
Imports System.Math

Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' All placement decisions happen here on mouse-up. Dragging itself is outside this handler,
    ''' which only reads where the piece was dropped.
    ''' </summary>
    Private Sub triangle22_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle22_2.MouseUpEvent
        ' The three anchor branches exclude each other, so at most one of these windows is created
        ' and shown on a single release.
        Dim calcul1 As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul
        ' The right button swaps which piece is visible. The handler does not go on with the
        ' placement checks below for triangle22_2.
        If e.button = 2 Then
            triangle22_2.Visible = False
            triangle22_3.Visible = True
            triangle22_3.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. Any other button except the right one still runs
        ' through the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
 
        End If
       
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge numbers: 6 on its g side, 2 on its d side, 5 on its h
        ' side. Each one is paired with the number of the neighbour edge that touches that side.
        chiffre1g = 6
        chiffre1d = 2
        chiffre1h = 5


        ' Scans the names triangle1_1 through triangle61_5 with odd suffixes only, looking each
        ' name up by walking Panel1.Controls. triangle22_2 has an even suffix, so it can never
        ' match itself in this scan.
        For a = 1 To 61
            For b = 1 To 5 Step 2
        triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a piece already placed. The piece must also
                        ' have been dropped above socle1's top minus one triangle height, so a
                        ' drop in the base area never snaps.
                        If ctrl.Enabled = False And triangle22_2.Top < socle1.Top - triangle1_1.Height Then
                            ' A ce moment le triangle que l'on déplace est contenu dans les panels qui ont un souscadre, et il ne se trouve pas dans le socle
                            ' On crée donc une variable couleur1 correspondante au souscadre dans lequel se trouve le triangle que l'on veut déplacer.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' Mid(triangle, 9, 12) drops the eight letters of "triangle", so for
                            ' triangle22_1 couleur1 becomes "coul22_1d". couleur1 must be set
                            ' before couleur_triangle is called, and the test below reads couleur
                            ' afterwards.
                            couleur_triangle()

                            ' The target spot is 30 pixels right of the neighbour, with a
                            ' tolerance of ±10 on each axis. For example, with the neighbour at
                            ' Left 100 and Top 200, a drop at Left 135 and Top 195 gives
                            ' differences of 5 and -5, so the piece snaps.
                            If triangle22_2.Top - ctrl.Top <= 10 And triangle22_2.Top - ctrl.Top >= -10 And triangle22_2.Left - (ctrl.Left + 30) <= 10 And triangle22_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 1 and 4 accept a match on this neighbour's d
                                ' edge. Any other code rejects the whole drop.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre must name the same edge before chiffrage is called.
                                    ' The result is read back from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters because the later
                                    ' neighbour and overlap checks compare positions with strict
                                    ' equality. Disabling the piece marks it as placed for the
                                    ' scans made when other pieces are dropped.
                                    triangle22_2.Top = ctrl.Top
                                    triangle22_2.Left = ctrl.Left + 30
                                    triangle22_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch returns the piece to triangle22_1's
                                    ' position and leaves at once: no window opens and the counter
                                    ' does not change. The scan does not stop at the first match,
                                    ' so a second odd-suffix piece within tolerance is also
                                    ' tested.
                                    triangle22_2.Top = triangle22_1.Top
                                    triangle22_2.Left = triangle22_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' From here on the piece sits at exact snapped coordinates, so neighbours are found only
        ' at exact offsets.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
        triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This neighbour sits exactly 30 pixels to the right at the same
                                ' Top, so its g edge touches this piece's d side.
                                If triangle22_2.Left + 30 = ctrl2.Left And triangle22_2.Top = ctrl2.Top Then
                                    ' A g edge accepts colour codes 3 and 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' The piece was disabled when it snapped, so a rejection
                                        ' must re-enable it as well as move it. trg1 is already 1,
                                        ' but Exit Sub skips both the window and the counter.
                                        triangle22_2.Top = triangle22_1.Top
                                        triangle22_2.Left = triangle22_1.Left
                                        triangle22_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This looks for a neighbour directly above and reads its b edge.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
        triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' The piece above must sit exactly 53 pixels higher at the same
                                ' Left. For example, if triangle22_2 has Top 253, the neighbour
                                ' must have Top 200.
                                If triangle22_2.Top - 53 = ctrl3.Top And triangle22_2.Left = ctrl3.Left Then
                                    ' A b edge accepts colour codes 2 and 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle22_2.Top = triangle22_1.Top
                                        triangle22_2.Left = triangle22_1.Left
                                        triangle22_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This overlap check covers placed pieces with even suffixes 2, 4 and 6. triangle22_2 is
        ' now disabled at this exact spot, so it is excluded by name to avoid rejecting itself. It
        ' runs even when nothing snapped.
        For h = 1 To 61
            For i = 2 To 6 Step 2
        triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle22_2.Top = ctrl4.Top And triangle22_2.Left = ctrl4.Left And ctrl4.Name <> "triangle22_2" Then
                                triangle22_2.Enabled = True
                                triangle22_2.Top = triangle22_1.Top
                                triangle22_2.Left = triangle22_1.Left
                                triangle22_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The window is built only after all neighbour and overlap checks pass. Row 1 always pairs
        ' the anchor neighbour with this piece's g number.
        If trg1 = 1 Then
            calcul1 = New calculseul
            calcul1.Show()
            ' The number in operation picks the sign: 1 addition, 2 subtraction, 3 multiplication,
            ' 4 division.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the difference is never
                ' negative. For example, with chiffre2d equal to 3 and chiffre1g equal to 6, the
                ' row shows 6 - 3.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. The operand
                ' order is therefore a coin toss: a Rnd of 0.7 gives Int(2.4) = 2, which puts
                ' chiffre1g first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' For division the larger number also goes first, as the dividend.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour was matched. It pairs that
            ' neighbour's g number with this piece's d number, 2.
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
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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

            ' Row 3 is filled only when the neighbour above was matched. It pairs that neighbour's
            ' b number with this piece's h number, 5.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If

                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If

                    calcul1.signe3.Text = ":"
                End If
            End If

            ' A missing neighbour leaves its row showing "/" and disables its result box, so no
            ' answer can be typed there.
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

            ' The total is disabled only when rows 2 and 3 are both empty, because a single row
            ' needs no sum.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, nombrechiffre followed by " x" labels each operand of the
            ' filled rows. Row 1's labels are always set.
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
        ' The second branch is tried only when no neighbour offered its d edge. It anchors on a
        ' neighbour to the right whose g edge meets this piece's d side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
        triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle22_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The target spot here is 30 pixels left of the neighbour, with
                                ' ±10 tolerance. For example, with the neighbour at Left 200 and a
                                ' drop at Left 165, 165 - 170 = -5, so the piece snaps to Left
                                ' 170.
                                If triangle22_2.Top - ctrl.Top <= 10 And triangle22_2.Top - ctrl.Top >= -10 And triangle22_2.Left - (ctrl.Left - 30) <= 10 And triangle22_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle22_2.Top = ctrl.Top
                                        triangle22_2.Left = ctrl.Left - 30
                                        triangle22_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this branch of the handler.
                                        gauche = 1
                                    Else
                                        triangle22_2.Top = triangle22_1.Top
                                        triangle22_2.Left = triangle22_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the anchor on the right, the neighbour to look for now sits exactly 30 pixels
            ' to the left, and it is its d edge that is read.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle22_2.Left - 30 = ctrl2.Left And triangle22_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle22_2.Top = triangle22_1.Top
                                            triangle22_2.Left = triangle22_1.Left
                                            triangle22_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The check for the piece above is the same as in the first branch and writes the same
            ' shared chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle22_2.Top - 53 = ctrl3.Top And triangle22_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle22_2.Top = triangle22_1.Top
                                            triangle22_2.Left = triangle22_1.Left
                                            triangle22_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap rule as the first branch: another placed even-suffix piece at the exact
            ' snapped spot sends this piece back.
            For h = 1 To 61
                For i = 2 To 6 Step 2
triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle22_2.Top = ctrl4.Top And triangle22_2.Left = ctrl4.Left And ctrl4.Name <> "triangle22_2" Then
                                    triangle22_2.Enabled = True
                                    triangle22_2.Top = triangle22_1.Top
                                    triangle22_2.Left = triangle22_1.Left
                                    triangle22_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In this branch row 1 pairs the right neighbour's g number with this piece's d
            ' number, 2, and row 2 pairs the left neighbour with its g number, 6.
            If trg2 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()

                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' Larger number first, as in the first branch. With chiffre2g equal to 1 and
                    ' chiffre1d equal to 2, the row shows 2 - 1.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Coin toss on operand order, as in the first branch.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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

                ' Row 2 appears only if the left-hand d edge matched.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Row 3 uses the same pairing as in the first branch: the b number of the piece
                ' above with this piece's 5.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Empty rows show "/" and lock their result boxes, as in the first branch.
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
                ' Operand labels for the filled rows only.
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


        ' The last branch runs only when neither side neighbour anchored. It snaps the piece
        ' directly below a placed piece whose b edge meets this piece's h side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle22_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The target Top is the neighbour's Top plus 53, with ±10
                                ' tolerance on both axes. For example, with the neighbour at Top
                                ' 200 and Left 100, a drop at Top 258 and Left 95 gives 5 and -5,
                                ' and the piece snaps to Top 253, Left 100.
                                If triangle22_2.Top - ctrl.Top - 53 <= 10 And triangle22_2.Top - ctrl.Top - 53 >= -10 And triangle22_2.Left - ctrl.Left <= 10 And triangle22_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The exact snap lets the side checks below use strict
                                        ' equality.
                                        triangle22_2.Top = ctrl.Top + 53
                                        triangle22_2.Left = ctrl.Left
                                        triangle22_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle22_2.Top = triangle22_1.Top
                                        triangle22_2.Left = triangle22_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This looks for a neighbour exactly 30 pixels to the left whose d edge meets this
            ' piece's g side. trd3 records a match.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle22_2.Left - 30 = ctrl2.Left And triangle22_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle22_2.Top = triangle22_1.Top
                                            triangle22_2.Left = triangle22_1.Left
                                            triangle22_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This looks for a neighbour exactly 30 pixels to the right whose g edge meets this
            ' piece's d side. In this branch trh3 records that side match, not a piece above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle22_2.Left + 30 = ctrl3.Left And triangle22_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle22_2.Top = triangle22_1.Top
                                            triangle22_2.Left = triangle22_1.Left
                                            triangle22_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check repeats before the window opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle22_2.Top = ctrl4.Top And triangle22_2.Left = ctrl4.Left And ctrl4.Name <> "triangle22_2" Then
                                    triangle22_2.Enabled = True
                                    triangle22_2.Top = triangle22_1.Top
                                    triangle22_2.Left = triangle22_1.Left

                                    triangle22_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 here pairs the upper neighbour's b number with this piece's h number, 5. Rows
            ' 2 and 3 hold the left and right neighbours respectively.
            If trg3 = 1 Then
                calcul3 = New calculseul
                calcul3.Show()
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
                    mul = Int(2 * Rnd() + 1)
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

                ' Row 2 pairs the left neighbour's d number with this piece's g number, 6.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Row 3 pairs the right neighbour's g number, read into chiffre4g, with this
                ' piece's d number, 2.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' "/" placeholders for missing rows, as in the other branches.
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

                ' Operand labels for the filled rows only.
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

        ' Nothing snapped, which includes every drop in the base area, so the piece returns to
        ' triangle22_1's position. It was never disabled, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle22_2.Top = triangle22_1.Top
            triangle22_2.Left = triangle22_1.Left
        End If
        ' Only a completed snap reaches this point with a flag set, because every rejection left
        ' earlier through Exit Sub. The count goes up by one per placed piece and is shown in
        ' compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
