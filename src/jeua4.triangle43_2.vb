' Handles the mouse release on the piece triangle43_2. A right click swaps it for triangle43_3. A
' left release tries to snap it next to a piece that is already placed, in a fixed order: right of
' an odd-indexed piece, then left of one, then below one. Each attempt scans Panel1 for disabled
' controls named triangle{1-61}_{1,3,5}, tests the touching edge through couleur_triangle and
' reads its number through chiffrage. After anchoring, the two remaining exact neighbours are
' checked the same way, and any clash or refused edge sends the piece back to triangle43_1's
' position. A successful release fills a new calculseul form with one arithmetic pair per matched
' edge and raises the shared counter compteurtriangle by one.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' e.button carries the released button as an integer. Only 2 and 1 are tested, so any other
    ''' button skips both checks and still runs the whole placement logic below.
    ''' </summary>
    Private Sub triangle43_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle43_2.MouseUpEvent
        ' Retourner les triangle en cliquant sur le clique droit de la souris !
        Dim formulaire51 As calculseul
        Dim formulaire52 As calculseul
        Dim formulaire53 As calculseul
        ' A right click hides this piece, shows triangle43_3 and raises it. It then returns before
        ' any flag is reset or any snap is tried, so the counter is left unchanged.
        If e.button = 2 Then ' triangle retourné avec clique droit de la souris
            triangle43_2.Visible = False
            triangle43_3.Visible = True
            triangle43_3.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is not declared in this handler, so clearing it on a left release changes
        ' state that the rest of the form can see.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags record what this release matched. trg1, trg2 and trg3 mark the anchor
        ' of each of the three placement searches, and each trd/trh pair marks that search's two
        ' extra neighbour checks. They must start at 0 because every later gate, the form filling
        ' and the final counter test read them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers on this piece's own edges, with suffixes g, d and h. Each is
        ' paired with the number of the neighbour edge it touches. For example, a neighbour found
        ' 30 pixels to the right has its g number set against chiffre1d, which is 4.
        chiffre1g = 3 'chiffre triangle
        chiffre1d = 4
        chiffre1h = 3
        ' Anchor search 1. b runs 1, 3, 5, so only odd-indexed pieces triangle1_1 to triangle61_5
        ' are tried. That gives 183 names, and each name is found by scanning all of
        ' Panel1.Controls; a name with no control is simply skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed piece, which is why this piece
                        ' disables itself once it snaps. The height test allows snapping only
                        ' while this piece's Top is more than one piece height above socle1. For
                        ' example, with socle1.Top 500 and a height of 53, Top must be less than
                        ' 447.
                        If ctrl.Enabled = False And triangle43_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(name, 9, 12) drops the eight letters of "triangle" and keeps the
                            ' index part, so triangle7_3 gives coul7_3d. The trailing letter names
                            ' the neighbour edge being tested. couleur_triangle is called with
                            ' that name in couleur1, and couleur is read after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            '-----------------------------------------------------------dessin triangle1--------------------------------
                            If triangle43_2.Top - ctrl.Top <= 10 And triangle43_2.Top - ctrl.Top >= -10 And triangle43_2.Left - (ctrl.Left + 30) <= 10 And triangle43_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d edge is accepted only when couleur is 1 or 4. Any other
                                ' value sends the piece back to triangle43_1 and ends the handler
                                ' before any flag is set, so the counter stays the same.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage is called with the edge name in chiffre, and
                                    ' chiffred is read afterwards. The number is kept in
                                    ' chiffre2d, which row one later pairs with chiffre1g.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping sets exact coordinates, which is what lets the
                                    ' neighbour checks below use plain equality. Disabling marks
                                    ' this piece as placed, the same state the scans look for in
                                    ' other pieces.
                                    triangle43_2.Top = ctrl.Top
                                    triangle43_2.Left = ctrl.Left + 30
                                    triangle43_2.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle43_2.Top = triangle43_1.Top
                                    triangle43_2.Left = triangle43_1.Left
                                    ' The piece was not disabled on this path, so only its
                                    ' position needs restoring.
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Neighbour check 1 for the right-of-anchor placement looks for a placed odd-indexed piece
        ' exactly 30 pixels to the right. Its g edge must have couleur 2 or 4, and its number goes
        ' to chiffre3g.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                '-----------------------------------------------------------dessin triangle1--------------------------------
                                If triangle43_2.Left + 30 = ctrl2.Left And triangle43_2.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle43_2.Top = triangle43_1.Top
                                        triangle43_2.Left = triangle43_1.Left
                                        triangle43_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Neighbour check 2 looks for a placed piece exactly 53 pixels above with the same Left,
        ' read through its b edge into chiffre4b. Any couleur from 1 to 4 is accepted, so only a
        ' value outside that range sends the piece back.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                '-----------------------------------------------------------dessin triangle1--------------------------------
                                If triangle43_2.Top - 53 = ctrl3.Top And triangle43_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle43_2.Top = triangle43_1.Top
                                        triangle43_2.Left = triangle43_1.Left
                                        triangle43_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The overlap check scans even-indexed pieces (_2, _4, _6) for a placed one at exactly
        ' this position. triangle43_2 is itself even-indexed and is disabled after snapping, hence
        ' the name exclusion. It runs even when no anchor matched; a clash re-enables the piece,
        ' sends it back and ends the handler before the other searches.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle43_2.Top = ctrl4.Top And triangle43_2.Left = ctrl4.Left And ctrl4.Name <> "triangle43_2" Then
                                triangle43_2.Enabled = True
                                triangle43_2.Top = triangle43_1.Top
                                triangle43_2.Left = triangle43_1.Left
                                triangle43_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This is the result form for the right-of-anchor placement. It is shown first and then
        ' filled with up to three pairs, one row per matched edge.
        If trg1 = 1 Then
            formulaire51 = New calculseul
            formulaire51.Show()
            ' operation picks the sign. 1 gives "+" with the neighbour's number first. 2 ("-") and
            ' 4 (":") put the larger number first, so chiffre2d 2 and chiffre1g 3 read 3 - 2. 3
            ' ("x") orders the pair at random. Any other value leaves row one as the form defines
            ' it.
            If operation = 1 Then
                formulaire51.chiffre1.Text = chiffre2d
                formulaire51.chiffre2.Text = chiffre1g
                formulaire51.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    formulaire51.chiffre1.Text = chiffre2d
                    formulaire51.chiffre2.Text = chiffre1g
                Else
                    formulaire51.chiffre1.Text = chiffre1g
                    formulaire51.chiffre2.Text = chiffre2d
                End If
                formulaire51.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so 2 *
                ' Rnd() + 1 lies in [1, 3) and Int yields 1 or 2, each choosing one order of the
                ' two factors.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    formulaire51.chiffre1.Text = chiffre2d
                    formulaire51.chiffre2.Text = chiffre1g
                Else
                    formulaire51.chiffre1.Text = chiffre1g
                    formulaire51.chiffre2.Text = chiffre2d
                End If
                formulaire51.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction. When both numbers are
                ' equal the Else branch runs, and both orders read the same.
                If chiffre2d > chiffre1g Then
                    formulaire51.chiffre1.Text = chiffre2d
                    formulaire51.chiffre2.Text = chiffre1g
                Else
                    formulaire51.chiffre1.Text = chiffre1g
                    formulaire51.chiffre2.Text = chiffre2d
                End If
                formulaire51.signe1.Text = ":"
            End If
            ' Row two pairs the right neighbour's g number with this piece's d number, 4, using
            ' the same operation rules as row one. It is filled only when that neighbour was
            ' found.
            If trd1 = 1 Then
                If operation = 1 Then
                    formulaire51.chiffre3.Text = chiffre3g
                    formulaire51.chiffre4.Text = chiffre1d
                    formulaire51.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        formulaire51.chiffre3.Text = chiffre3g
                        formulaire51.chiffre4.Text = chiffre1d
                    Else
                        formulaire51.chiffre3.Text = chiffre1d
                        formulaire51.chiffre4.Text = chiffre3g
                    End If
                    formulaire51.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        formulaire51.chiffre3.Text = chiffre3g
                        formulaire51.chiffre4.Text = chiffre1d
                    Else
                        formulaire51.chiffre3.Text = chiffre1d
                        formulaire51.chiffre4.Text = chiffre3g
                    End If
                    formulaire51.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        formulaire51.chiffre3.Text = chiffre3g
                        formulaire51.chiffre4.Text = chiffre1d
                    Else
                        formulaire51.chiffre3.Text = chiffre1d
                        formulaire51.chiffre4.Text = chiffre3g
                    End If
                    formulaire51.signe2.Text = ":"
                End If
            End If
            ' Row three pairs the upper neighbour's b number with this piece's h number, 3.
            If trh1 = 1 Then
                If operation = 1 Then
                    formulaire51.chiffre5.Text = chiffre4b
                    formulaire51.chiffre6.Text = chiffre1h
                    formulaire51.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        formulaire51.chiffre5.Text = chiffre4b
                        formulaire51.chiffre6.Text = chiffre1h
                    Else
                        formulaire51.chiffre5.Text = chiffre1h
                        formulaire51.chiffre6.Text = chiffre4b
                    End If
                    formulaire51.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Each row draws its own random order, so two rows of one form can put their
                    ' factors in different orders.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        formulaire51.chiffre5.Text = chiffre4b
                        formulaire51.chiffre6.Text = chiffre1h
                    Else
                        formulaire51.chiffre5.Text = chiffre1h
                        formulaire51.chiffre6.Text = chiffre4b
                    End If
                    formulaire51.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        formulaire51.chiffre5.Text = chiffre4b
                        formulaire51.chiffre6.Text = chiffre1h
                    Else
                        formulaire51.chiffre5.Text = chiffre1h
                        formulaire51.chiffre6.Text = chiffre4b
                    End If
                    formulaire51.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in both number boxes and in its result box. The
            ' result box is also disabled so it cannot be filled in.
            If trd1 = 0 Then
                formulaire51.chiffre3.Text = "/"
                formulaire51.chiffre4.Text = "/"
                formulaire51.resultat2.Text = "/"
                formulaire51.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                formulaire51.chiffre5.Text = "/"
                formulaire51.chiffre6.Text = "/"
                formulaire51.resultat3.Text = "/"
                formulaire51.resultat3.Enabled = False
            End If
            ' With only row one filled, the total box is also set to "/" and disabled. A single
            ' extra row is enough to keep it enabled.
            If trd1 = 0 And trh1 = 0 Then
                formulaire51.total.Text = "/"
                formulaire51.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each filled row get nombrechiffre
            ' followed by " x"; for example, nombrechiffre 5 shows "5 x". Rows blanked with "/"
            ' keep their m labels as they were.
            If chiffremultiple = 1 Then
                formulaire51.m1.Text = nombrechiffre & " x"
                formulaire51.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    formulaire51.m3.Text = nombrechiffre & " x"
                    formulaire51.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    formulaire51.m5.Text = nombrechiffre & " x"
                    formulaire51.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        '------------------------------------------------------ quand c'est le triangle du milieu ----------------------------------------------------------------------------------
        If trg1 = 0 Then
            ' Anchor search 2 runs only when search 1 found nothing. It tries to snap this piece
            ' 30 pixels left of a placed odd-indexed piece, whose g edge must have couleur 2 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle43_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                '-----------------------------------------------------------dessin triangle2--------------------------------
                                If triangle43_2.Top - ctrl.Top <= 10 And triangle43_2.Top - ctrl.Top >= -10 And triangle43_2.Left - (ctrl.Left - 30) <= 10 And triangle43_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle43_2.Top = ctrl.Top
                                        triangle43_2.Left = ctrl.Left - 30
                                        triangle43_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and this handler
                                        ' never clears it.
                                        gauche = 1
                                    Else
                                        triangle43_2.Top = triangle43_1.Top
                                        triangle43_2.Left = triangle43_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Neighbour check 1 for this placement looks for a piece exactly 30 pixels to the
            ' left. It is tested on its d edge with couleur 1 or 4, and its number is kept in
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    '-----------------------------------------------------------dessin triangle1--------------------------------
                                    If triangle43_2.Left - 30 = ctrl2.Left And triangle43_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle43_2.Top = triangle43_1.Top
                                            triangle43_2.Left = triangle43_1.Left
                                            triangle43_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Neighbour check 2 is the same upper test as in the first placement and writes the
            ' same chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    '-----------------------------------------------------------dessin triangle1--------------------------------
                                    If triangle43_2.Top - 53 = ctrl3.Top And triangle43_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle43_2.Top = triangle43_1.Top
                                            triangle43_2.Left = triangle43_1.Left
                                            triangle43_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is repeated because this placement moved the piece to a different
            ' slot than search 1 would have.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_2.Top = ctrl4.Top And triangle43_2.Left = ctrl4.Left And ctrl4.Name <> "triangle43_2" Then
                                    triangle43_2.Enabled = True
                                    triangle43_2.Top = triangle43_1.Top
                                    triangle43_2.Left = triangle43_1.Left
                                    triangle43_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs the anchor's g number with this piece's d number, 4. Row two pairs the
            ' left neighbour's d number with this piece's g number, 3. Row three pairs the upper b
            ' number with h, 3. Signs and ordering follow the same operation rules as
            ' formulaire51.
            If trg2 = 1 Then
                formulaire52 = New calculseul
                formulaire52.Show()
                If operation = 1 Then
                    formulaire52.chiffre1.Text = chiffre2g
                    formulaire52.chiffre2.Text = chiffre1d
                    formulaire52.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        formulaire52.chiffre1.Text = chiffre2g
                        formulaire52.chiffre2.Text = chiffre1d
                    Else
                        formulaire52.chiffre1.Text = chiffre1d
                        formulaire52.chiffre2.Text = chiffre2g
                    End If
                    formulaire52.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        formulaire52.chiffre1.Text = chiffre2g
                        formulaire52.chiffre2.Text = chiffre1d
                    Else
                        formulaire52.chiffre1.Text = chiffre1d
                        formulaire52.chiffre2.Text = chiffre2g
                    End If
                    formulaire52.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        formulaire52.chiffre1.Text = chiffre2g
                        formulaire52.chiffre2.Text = chiffre1d
                    Else
                        formulaire52.chiffre1.Text = chiffre1d
                        formulaire52.chiffre2.Text = chiffre2g
                    End If
                    formulaire52.signe1.Text = ":"
                End If
                ' When trd2 is 0, this row is left for the "/" blanking further down.
                If trd2 = 1 Then
                    If operation = 1 Then
                        formulaire52.chiffre3.Text = chiffre3d
                        formulaire52.chiffre4.Text = chiffre1g
                        formulaire52.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            formulaire52.chiffre3.Text = chiffre3d
                            formulaire52.chiffre4.Text = chiffre1g
                        Else
                            formulaire52.chiffre3.Text = chiffre1g
                            formulaire52.chiffre4.Text = chiffre3d
                        End If
                        formulaire52.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            formulaire52.chiffre3.Text = chiffre3d
                            formulaire52.chiffre4.Text = chiffre1g
                        Else
                            formulaire52.chiffre3.Text = chiffre1g
                            formulaire52.chiffre4.Text = chiffre3d
                        End If
                        formulaire52.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            formulaire52.chiffre3.Text = chiffre3d
                            formulaire52.chiffre4.Text = chiffre1g
                        Else
                            formulaire52.chiffre3.Text = chiffre1g
                            formulaire52.chiffre4.Text = chiffre3d
                        End If
                        formulaire52.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        formulaire52.chiffre5.Text = chiffre4b
                        formulaire52.chiffre6.Text = chiffre1h
                        formulaire52.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            formulaire52.chiffre5.Text = chiffre4b
                            formulaire52.chiffre6.Text = chiffre1h
                        Else
                            formulaire52.chiffre5.Text = chiffre1h
                            formulaire52.chiffre6.Text = chiffre4b
                        End If
                        formulaire52.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            formulaire52.chiffre5.Text = chiffre4b
                            formulaire52.chiffre6.Text = chiffre1h
                        Else
                            formulaire52.chiffre5.Text = chiffre1h
                            formulaire52.chiffre6.Text = chiffre4b
                        End If
                        formulaire52.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            formulaire52.chiffre5.Text = chiffre4b
                            formulaire52.chiffre6.Text = chiffre1h
                        Else
                            formulaire52.chiffre5.Text = chiffre1h
                            formulaire52.chiffre6.Text = chiffre4b
                        End If
                        formulaire52.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows and the total box are blanked and disabled exactly as for
                ' formulaire51.
                If trd2 = 0 Then
                    formulaire52.chiffre3.Text = "/"
                    formulaire52.chiffre4.Text = "/"
                    formulaire52.resultat2.Text = "/"
                    formulaire52.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    formulaire52.chiffre5.Text = "/"
                    formulaire52.chiffre6.Text = "/"
                    formulaire52.resultat3.Text = "/"
                    formulaire52.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    formulaire52.total.Text = "/"
                    formulaire52.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule as in the first form, keyed on trd2
                ' and trh2.
                If chiffremultiple = 1 Then
                    formulaire52.m1.Text = nombrechiffre & " x"
                    formulaire52.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        formulaire52.m3.Text = nombrechiffre & " x"
                        formulaire52.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        formulaire52.m5.Text = nombrechiffre & " x"
                        formulaire52.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Anchor search 3 runs only when neither side placement succeeded. It puts this piece
        ' directly below a placed odd-indexed piece, which is read through its b edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same height limit against socle1 applies, so a piece dropped too
                            ' low is never snapped below another.
                            If ctrl.Enabled = False And triangle43_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                '-----------------------------------------------------------dessin triangle3--------------------------------
                                If triangle43_2.Top - ctrl.Top - 53 <= 10 And triangle43_2.Top - ctrl.Top - 53 >= -10 And triangle43_2.Left - ctrl.Left <= 10 And triangle43_2.Left - ctrl.Left >= -10 Then
                                    ' Any couleur from 1 to 4 accepts the b edge; only another
                                    ' value refuses it and sends the piece back.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle43_2.Top = ctrl.Top + 53
                                        triangle43_2.Left = ctrl.Left
                                        triangle43_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle43_2.Top = triangle43_1.Top
                                        triangle43_2.Left = triangle43_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the piece below its anchor, the side neighbours are checked next. The left one,
            ' at exactly Left - 30, is read through its d edge into chiffre3d. No piece above is
            ' looked for, because the anchor holds that slot.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    '-----------------------------------------------------------dessin triangle1--------------------------------
                                    If triangle43_2.Left - 30 = ctrl2.Left And triangle43_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle43_2.Top = triangle43_1.Top
                                            triangle43_2.Left = triangle43_1.Left
                                            triangle43_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right neighbour, at exactly Left + 30, is read through its g edge with couleur 2
            ' or 4. Its number goes to chiffre4g, which only formulaire53 uses.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    '-----------------------------------------------------------dessin triangle1--------------------------------
                                    If triangle43_2.Left + 30 = ctrl3.Left And triangle43_2.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle43_2.Top = triangle43_1.Top
                                            triangle43_2.Left = triangle43_1.Left
                                            triangle43_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is repeated for the slot below the anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_2.Top = ctrl4.Top And triangle43_2.Left = ctrl4.Left And ctrl4.Name <> "triangle43_2" Then
                                    triangle43_2.Enabled = True
                                    triangle43_2.Top = triangle43_1.Top
                                    triangle43_2.Left = triangle43_1.Left
                                    triangle43_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs the anchor's b number with this piece's h number, 3. Row two pairs the
            ' left neighbour's d number with g, 3. Row three pairs the right neighbour's g number
            ' with d, 4.
            If trg3 = 1 Then
                formulaire53 = New calculseul
                formulaire53.Show()
                If operation = 1 Then
                    formulaire53.chiffre1.Text = chiffre2b
                    formulaire53.chiffre2.Text = chiffre1h
                    formulaire53.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        formulaire53.chiffre1.Text = chiffre2b
                        formulaire53.chiffre2.Text = chiffre1h
                    Else
                        formulaire53.chiffre1.Text = chiffre1h
                        formulaire53.chiffre2.Text = chiffre2b
                    End If
                    formulaire53.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        formulaire53.chiffre1.Text = chiffre2b
                        formulaire53.chiffre2.Text = chiffre1h
                    Else
                        formulaire53.chiffre1.Text = chiffre1h
                        formulaire53.chiffre2.Text = chiffre2b
                    End If
                    formulaire53.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        formulaire53.chiffre1.Text = chiffre2b
                        formulaire53.chiffre2.Text = chiffre1h
                    Else
                        formulaire53.chiffre1.Text = chiffre1h
                        formulaire53.chiffre2.Text = chiffre2b
                    End If
                    formulaire53.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        formulaire53.chiffre3.Text = chiffre3d
                        formulaire53.chiffre4.Text = chiffre1g
                        formulaire53.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            formulaire53.chiffre3.Text = chiffre3d
                            formulaire53.chiffre4.Text = chiffre1g
                        Else
                            formulaire53.chiffre3.Text = chiffre1g
                            formulaire53.chiffre4.Text = chiffre3d
                        End If
                        formulaire53.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            formulaire53.chiffre3.Text = chiffre3d
                            formulaire53.chiffre4.Text = chiffre1g
                        Else
                            formulaire53.chiffre3.Text = chiffre1g
                            formulaire53.chiffre4.Text = chiffre3d
                        End If
                        formulaire53.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            formulaire53.chiffre3.Text = chiffre3d
                            formulaire53.chiffre4.Text = chiffre1g
                        Else
                            formulaire53.chiffre3.Text = chiffre1g
                            formulaire53.chiffre4.Text = chiffre3d
                        End If
                        formulaire53.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        formulaire53.chiffre5.Text = chiffre4g
                        formulaire53.chiffre6.Text = chiffre1d
                        formulaire53.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            formulaire53.chiffre5.Text = chiffre4g
                            formulaire53.chiffre6.Text = chiffre1d
                        Else
                            formulaire53.chiffre5.Text = chiffre1d
                            formulaire53.chiffre6.Text = chiffre4g
                        End If
                        formulaire53.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            formulaire53.chiffre5.Text = chiffre4g
                            formulaire53.chiffre6.Text = chiffre1d
                        Else
                            formulaire53.chiffre5.Text = chiffre1d
                            formulaire53.chiffre6.Text = chiffre4g
                        End If
                        formulaire53.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            formulaire53.chiffre5.Text = chiffre4g
                            formulaire53.chiffre6.Text = chiffre1d
                        Else
                            formulaire53.chiffre5.Text = chiffre1d
                            formulaire53.chiffre6.Text = chiffre4g
                        End If
                        formulaire53.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows and the total box are blanked and disabled as in the other two
                ' forms.
                If trd3 = 0 Then
                    formulaire53.chiffre3.Text = "/"
                    formulaire53.chiffre4.Text = "/"
                    formulaire53.resultat2.Text = "/"
                    formulaire53.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    formulaire53.chiffre5.Text = "/"
                    formulaire53.chiffre6.Text = "/"
                    formulaire53.resultat3.Text = "/"
                    formulaire53.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    formulaire53.total.Text = "/"
                    formulaire53.total.Enabled = False
                End If
                ' The multiplier labels are set for row one and for each side neighbour that
                ' matched.
                If chiffremultiple = 1 Then
                    formulaire53.m1.Text = nombrechiffre & " x"
                    formulaire53.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        formulaire53.m3.Text = nombrechiffre & " x"
                        formulaire53.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        formulaire53.m5.Text = nombrechiffre & " x"
                        formulaire53.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'si aucun triangle voisin ne correspond, remettre le triangle à sa place de départ.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' This point is reached with all three anchors at 0 only when no search found a slot
            ' within reach, because every refused edge above has already returned. The piece goes
            ' back to triangle43_1's position.
            triangle43_2.Top = triangle43_1.Top
            triangle43_2.Left = triangle43_1.Left
        End If
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' compteurtriangle is not declared in this handler, so the count carries over between
            ' releases. It rises by one per successful release, even if an anchor scan matched
            ' more than one piece, and is mirrored into the compteur label.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
