' Handles the release of the draggable piece triangle12_2 on Panel1: a right click swaps it for
' triangle12_3, and a release with any other button tries to lock it beside pieces already placed.
' The drop is tested against three anchors in a fixed order: 30 pixels right of a piece, 30 pixels
' left of a piece, then 53 pixels below a piece. The first anchor that matches snaps and disables
' the piece, then the other two neighbour spots are checked by exact position. Colour codes and
' numbers are read from couleur and chiffred/chiffreg/chiffreb right after couleur_triangle and
' chiffrage are called with couleur1 or chiffre set, so each call depends on that field being set
' first. A colour mismatch or an occupied spot sends the piece back to triangle12_1's position and
' ends the handler; otherwise a new calculseul window shows the paired numbers as one to three
' operations and compteurtriangle goes up by one.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per mouse release on triangle12_2; every rejection path returns early through Exit
    ''' Sub, so the counter at the end is reached only by drops that were not refused.
    ''' </summary>
    Private Sub triangle12_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle12_2.MouseUpEvent
        ' A right click swaps the visible piece, and the handler stops here, so none of the
        ' placement checks below run for triangle12_2.
        If e.button = 2 Then
            triangle12_2.Visible = False
            triangle12_3.Visible = True
            ' Raising triangle12_3 in the z-order keeps it drawn above any other control in Panel1
            ' that overlaps the same spot.
            triangle12_3.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown; a release of any other button except 2 still
        ' runs the placement logic without touching the flag.
        If e.button = 1 Then _mouseDown = False

        ' These flags are not declared in this handler, so they keep values from the previous
        ' drop; zeroing them makes each branch below start with no anchor (trg) and no right or
        ' below neighbour (trd, trh) found.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The piece's own three numbers, one per edge: 9 pairs with a value read from an anchor's
        ' "d" edge, 3 with a "g" edge, 1 with a "b" edge; they are reset here because the same
        ' fields are shared with other pieces' handlers.
        chiffre1g = 9
        chiffre1d = 3
        chiffre1h = 1

        ' Scans every name from triangle1_1 to triangle61_5 with odd suffixes, and for each name
        ' walks all of Panel1's controls, so about 183 names × the control count comparisons run
        ' per branch.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                ' For a = 7, b = 3 this builds "triangle7_3"; a name with no matching control is
                ' skipped silently.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls 'On cherche s'il y a des triangles initialment bleus placés à gauche
                    If ctrl.Name = triangle Then
                        ' Only pieces already fixed (Enabled = False) can serve as anchors, and
                        ' the drop must be above socle1 by at least one triangle height, which
                        ' keeps drops on the base from snapping.
                        If ctrl.Enabled = False And triangle12_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the 8-letter prefix "triangle", so
                            ' "triangle7_3" becomes "coul7_3d", the key for that piece's "d" edge
                            ' colour.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 has to be
                            ' assigned before each call.
                            couleur_triangle()

                            ' Allows a ±10-pixel slack around the spot 30 pixels right of the
                            ' anchor: anchor at Left 200, Top 100 and a drop at Left 235, Top 95
                            ' gives 5 and −5, both inside the range, so the drop is accepted.
                            If triangle12_2.Top - ctrl.Top <= 10 And triangle12_2.Top - ctrl.Top >= -10 And triangle12_2.Left - (ctrl.Left + 30) <= 10 And triangle12_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' Codes 2 and 4 are both accepted on this edge; any other code on
                                ' a close-enough anchor is a wrong match.
                                If couleur = 2 Or couleur = 4 Then '2=bleu

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads chiffre and its result is taken from
                                    ' chiffred, so chiffre must name the same "d" edge whose
                                    ' colour was just checked.
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to the exact offset matters because every later
                                    ' neighbour and overlap check compares positions with strict
                                    ' equality, not with the ±10 slack.
                                    triangle12_2.Top = ctrl.Top
                                    triangle12_2.Left = ctrl.Left + 30

                                    ' Disabling marks the piece as placed; the searches in this
                                    ' handler treat Enabled = False as "already on the board", and
                                    ' the loop keeps scanning after this match.
                                    triangle12_2.Enabled = False
                                    trg1 = 1

                                Else
                                    ' Returns the piece to triangle12_1's spot; no counter update
                                    ' or calculation window happens for a rejected drop.
                                    triangle12_2.Top = triangle12_1.Top
                                    triangle12_2.Left = triangle12_1.Left
                                    Exit Sub
                                End If

                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' Neighbour checks run only once an anchor has fixed the piece, since they need its exact
        ' snapped coordinates.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls 'On cherche s'il y a des triangles initialment verts placés à droite
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Same naming scheme as the anchor search, but this time the "g"
                                ' edge of each placed piece is looked up.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' A neighbour counts only at exactly 30 pixels to the right on the
                                ' same row; any other offset is ignored rather than rejected.
                                If triangle12_2.Left + 30 = ctrl2.Left And triangle12_2.Top = ctrl2.Top Then

                                    ' A neighbour that touches with the wrong colour rejects the
                                    ' whole drop, even though the piece has already snapped to its
                                    ' anchor.
                                    If couleur = 3 Or couleur = 4 Then '3=vert

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        ' trd1 decides whether the second line of the calculation
                                        ' window is filled or blanked with "/".
                                        trd1 = 1

                                    Else
                                        ' The piece was disabled when it snapped, so it is
                                        ' re-enabled here to make it draggable again after being
                                        ' sent back.
                                        triangle12_2.Top = triangle12_1.Top
                                        triangle12_2.Left = triangle12_1.Left
                                        triangle12_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Looks for a placed piece whose Top is exactly 53 less at the same Left, using its "b"
        ' edge value.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls 'On cherche s'il y a des triangles initialment noirs placés en dessous
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' Uses exact equality: a piece one pixel off this offset is
                                ' neither paired nor rejected.
                                If triangle12_2.Top - 53 = ctrl3.Top And triangle12_2.Left = ctrl3.Left Then

                                    ' Codes 1 and 4 pass; a mismatch here undoes the placement the
                                    ' same way as the side check.
                                    If couleur = 1 Or couleur = 4 Then '1=noir

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else
                                        triangle12_2.Top = triangle12_1.Top
                                        triangle12_2.Left = triangle12_1.Left
                                        triangle12_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Even-suffix names (_2, _4, _6) are scanned here, which includes triangle12_2 itself; the
        ' name test below keeps the piece from colliding with itself.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                ' For h = 12, i = 2 this yields "triangle12_2", which the overlap test then
                ' excludes by name.
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls 'On cherche s'il y a déjà un triangle placé au même endroit <=> la réponse fausse
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Any other placed piece at the identical Top and Left means the spot
                            ' is taken, so the drop is refused and the piece returns to
                            ' triangle12_1's position.
                            If triangle12_2.Top = ctrl4.Top And triangle12_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle12_2" Then
                                triangle12_2.Enabled = True
                                triangle12_2.Top = triangle12_1.Top
                                triangle12_2.Left = triangle12_1.Left
                                triangle12_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Reaching this point with trg1 = 1 means the anchor match, both neighbour checks and the
        ' overlap check all passed.
        If trg1 = 1 Then
            ' A new calculseul window is created for each accepted drop; nothing here closes
            ' earlier ones.
            Dim jj1 As New calculseul
            jj1.Show()
            ' operation picks the sign; for 1 the anchor's value comes first and the piece's own
            ' value second.
            If operation = 1 Then
                jj1.chiffre1.Text = chiffre2d
                jj1.chiffre2.Text = chiffre1g
                jj1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value is put first so the difference is never
                ' negative: chiffre2d = 4 and chiffre1g = 9 shows 9 - 4.
                If chiffre2d > chiffre1g Then
                    jj1.chiffre1.Text = chiffre2d
                    jj1.chiffre2.Text = chiffre1g
                Else
                    jj1.chiffre1.Text = chiffre1g
                    jj1.chiffre2.Text = chiffre2d
                End If
                jj1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) gives 1 or 2 with equal odds, so the operand order of a
                ' product is picked at random; Randomize reseeds from the timer before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    jj1.chiffre1.Text = chiffre2d
                    jj1.chiffre2.Text = chiffre1g
                Else
                    jj1.chiffre1.Text = chiffre1g
                    jj1.chiffre2.Text = chiffre2d
                End If

                jj1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first; nothing here checks that it divides
                ' evenly or that the divisor is non-zero.
                If chiffre2d > chiffre1g Then
                    jj1.chiffre1.Text = chiffre2d
                    jj1.chiffre2.Text = chiffre1g
                Else
                    jj1.chiffre1.Text = chiffre1g
                    jj1.chiffre2.Text = chiffre2d
                End If
                jj1.signe1.Text = ":"
            End If
            ' The second line pairs the right neighbour's "g" value with the piece's own "d" value
            ' 3, using the same ordering rules per operation.
            If trd1 = 1 Then
                If operation = 1 Then
                    jj1.chiffre3.Text = chiffre3g
                    jj1.chiffre4.Text = chiffre1d
                    jj1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        jj1.chiffre3.Text = chiffre3g
                        jj1.chiffre4.Text = chiffre1d
                    Else
                        jj1.chiffre3.Text = chiffre1d
                        jj1.chiffre4.Text = chiffre3g
                    End If
                    jj1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        jj1.chiffre3.Text = chiffre3g
                        jj1.chiffre4.Text = chiffre1d
                    Else
                        jj1.chiffre3.Text = chiffre1d
                        jj1.chiffre4.Text = chiffre3g
                    End If
                    jj1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        jj1.chiffre3.Text = chiffre3g
                        jj1.chiffre4.Text = chiffre1d
                    Else
                        jj1.chiffre3.Text = chiffre1d
                        jj1.chiffre4.Text = chiffre3g
                    End If
                    jj1.signe2.Text = ":"
                End If
            End If
            ' The third line pairs the value above's "b" value with the piece's own "h" value 1.
            If trh1 = 1 Then
                If operation = 1 Then
                    jj1.chiffre5.Text = chiffre4b
                    jj1.chiffre6.Text = chiffre1h
                    jj1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        jj1.chiffre5.Text = chiffre4b
                        jj1.chiffre6.Text = chiffre1h
                    Else
                        jj1.chiffre5.Text = chiffre1h
                        jj1.chiffre6.Text = chiffre4b
                    End If
                    jj1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        jj1.chiffre5.Text = chiffre4b
                        jj1.chiffre6.Text = chiffre1h
                    Else
                        jj1.chiffre5.Text = chiffre1h
                        jj1.chiffre6.Text = chiffre4b
                    End If
                    jj1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        jj1.chiffre5.Text = chiffre4b
                        jj1.chiffre6.Text = chiffre1h
                    Else
                        jj1.chiffre5.Text = chiffre1h
                        jj1.chiffre6.Text = chiffre4b
                    End If
                    jj1.signe3.Text = ":"
                End If
            End If
            ' Without a right neighbour the second line shows "/" in every field and its answer
            ' box is disabled so it cannot be filled in.
            If trd1 = 0 Then
                jj1.chiffre3.Text = "/"
                jj1.chiffre4.Text = "/"
                jj1.resultat2.Text = "/"
                jj1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                jj1.chiffre5.Text = "/"
                jj1.chiffre6.Text = "/"
                jj1.resultat3.Text = "/"
                jj1.resultat3.Enabled = False
            End If
            ' With only the anchor pair there is a single operation, so the total field is
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                jj1.total.Text = "/"
                jj1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown operand gets a "nombrechiffre x" prefix, and
            ' only for lines that have a pair.
            If chiffremultiple = 1 Then
                jj1.m1.Text = nombrechiffre & " x"
                jj1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    jj1.m3.Text = nombrechiffre & " x"
                    jj1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    jj1.m5.Text = nombrechiffre & " x"
                    jj1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' The second anchor kind is tried only if the first found nothing, so one drop fixes at
        ' most one anchor per branch order.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls 'On cherche s'il y a des triangles de la couleur correcte placés à droite
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle12_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Same ±10 slack as before but centred 30 pixels left of the
                                ' anchor, using the anchor's "g" edge colour.
                                If triangle12_2.Top - ctrl.Top <= 10 And triangle12_2.Top - ctrl.Top >= -10 And triangle12_2.Left - (ctrl.Left - 30) <= 10 And triangle12_2.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then '3=vert

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' In this branch the anchor's number pairs with the
                                        ' piece's own "d" value 3, as the window below shows.
                                        chiffre2g = chiffreg

                                        triangle12_2.Top = ctrl.Top
                                        triangle12_2.Left = ctrl.Left - 30

                                        triangle12_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only here and is not read in this handler.
                                        gauche = 1

                                    Else
                                        triangle12_2.Top = triangle12_1.Top
                                        triangle12_2.Left = triangle12_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' With the piece to the left of its anchor, its other side neighbour is the piece
            ' exactly 30 pixels further left, paired through that piece's "d" edge.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls 'On cherche s'il y a des triangles de la couleur correcte placés à gauche
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Exact match on row and column offset; the piece's Left after
                                    ' snapping is used, so the snap must have happened first.
                                    If triangle12_2.Left - 30 = ctrl2.Left And triangle12_2.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then '2=bleu

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            triangle12_2.Top = triangle12_1.Top
                                            triangle12_2.Left = triangle12_1.Left
                                            triangle12_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The value above is checked through its "b" edge, with the same 53-pixel offset as in
            ' the first branch.
            If trg2 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls 'On cherche s'il y a des triangles de la couleur correcte placés en dessous
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    ' Only a piece whose Top is exactly 53 less at the same Left
                                    ' qualifies.
                                    If triangle12_2.Top - 53 = ctrl3.Top And triangle12_2.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then '1=noir

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            triangle12_2.Top = triangle12_1.Top
                                            triangle12_2.Left = triangle12_1.Left
                                            triangle12_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap test as in the first branch, repeated because this branch may have
            ' moved the piece to a different spot.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls 'On cherche s'il y a déjà un triangle placé au même endroit <=> la réponse fausse
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle12_2.Top = ctrl4.Top And triangle12_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle12_2" Then
                                    triangle12_2.Enabled = True
                                    triangle12_2.Top = triangle12_1.Top
                                    triangle12_2.Left = triangle12_1.Left
                                    triangle12_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' In this window the anchor's "g" value pairs with the piece's own "d" value 3.
            If trg2 = 1 Then
                Dim jj2 As New calculseul
                jj2.Show()
                If operation = 1 Then
                    jj2.chiffre1.Text = chiffre2g
                    jj2.chiffre2.Text = chiffre1d
                    jj2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        jj2.chiffre1.Text = chiffre2g
                        jj2.chiffre2.Text = chiffre1d
                    Else
                        jj2.chiffre1.Text = chiffre1d
                        jj2.chiffre2.Text = chiffre2g
                    End If
                    jj2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        jj2.chiffre1.Text = chiffre2g
                        jj2.chiffre2.Text = chiffre1d
                    Else
                        jj2.chiffre1.Text = chiffre1d
                        jj2.chiffre2.Text = chiffre2g
                    End If

                    jj2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        jj2.chiffre1.Text = chiffre2g
                        jj2.chiffre2.Text = chiffre1d
                    Else
                        jj2.chiffre1.Text = chiffre1d
                        jj2.chiffre2.Text = chiffre2g
                    End If
                    jj2.signe1.Text = ":"
                End If
                ' Line two pairs the left neighbour's "d" value with the piece's own "g" value 9.
                If trd2 = 1 Then
                    If operation = 1 Then
                        jj2.chiffre3.Text = chiffre3d
                        jj2.chiffre4.Text = chiffre1g
                        jj2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            jj2.chiffre3.Text = chiffre3d
                            jj2.chiffre4.Text = chiffre1g
                        Else
                            jj2.chiffre3.Text = chiffre1g
                            jj2.chiffre4.Text = chiffre3d
                        End If
                        jj2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            jj2.chiffre3.Text = chiffre3d
                            jj2.chiffre4.Text = chiffre1g
                        Else
                            jj2.chiffre3.Text = chiffre1g
                            jj2.chiffre4.Text = chiffre3d
                        End If

                        jj2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            jj2.chiffre3.Text = chiffre3d
                            jj2.chiffre4.Text = chiffre1g
                        Else
                            jj2.chiffre3.Text = chiffre1g
                            jj2.chiffre4.Text = chiffre3d
                        End If
                        jj2.signe2.Text = ":"
                    End If
                End If
                ' Line three reuses chiffre4b, the field also used by the first branch, paired
                ' with the piece's own value 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        jj2.chiffre5.Text = chiffre4b
                        jj2.chiffre6.Text = chiffre1h
                        jj2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            jj2.chiffre5.Text = chiffre4b
                            jj2.chiffre6.Text = chiffre1h
                        Else
                            jj2.chiffre5.Text = chiffre1h
                            jj2.chiffre6.Text = chiffre4b
                        End If
                        jj2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            jj2.chiffre5.Text = chiffre4b
                            jj2.chiffre6.Text = chiffre1h
                        Else
                            jj2.chiffre5.Text = chiffre1h
                            jj2.chiffre6.Text = chiffre4b
                        End If
                        jj2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            jj2.chiffre5.Text = chiffre4b
                            jj2.chiffre6.Text = chiffre1h
                        Else
                            jj2.chiffre5.Text = chiffre1h
                            jj2.chiffre6.Text = chiffre4b
                        End If
                        jj2.signe3.Text = ":"
                    End If
                End If
                ' Same blanking rule as the first window: missing neighbours disable their line,
                ' and the total goes only when both are missing.
                If trd2 = 0 Then
                    jj2.chiffre3.Text = "/"
                    jj2.chiffre4.Text = "/"
                    jj2.resultat2.Text = "/"
                    jj2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    jj2.chiffre5.Text = "/"
                    jj2.chiffre6.Text = "/"
                    jj2.resultat3.Text = "/"
                    jj2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    jj2.total.Text = "/"
                    jj2.total.Enabled = False
                End If

                ' Prefixes follow the same rule as in the first window, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    jj2.m1.Text = nombrechiffre & " x"
                    jj2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        jj2.m3.Text = nombrechiffre & " x"
                        jj2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        jj2.m5.Text = nombrechiffre & " x"
                        jj2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        '===================================================================

        If trg1 = 0 And trg2 = 0 Then

            ' The third anchor kind is tried only when neither side anchor matched, and places the
            ' piece 53 pixels below a placed piece.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls 'On cherche s'il y a des triangles de la couleur correcte placés en dessous
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle12_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Drop at Top 160 over an anchor at Top 100 gives 160 − 100 − 53 =
                                ' 7, inside ±10; the Left values must also be within 10 pixels of
                                ' each other.
                                If triangle12_2.Top - ctrl.Top - 53 <= 10 And triangle12_2.Top - ctrl.Top - 53 >= -10 And (triangle12_2.Left - ctrl.Left <= 10 And triangle12_2.Left - ctrl.Left >= -10) Then

                                    If couleur = 1 Or couleur = 4 Then '1=noir

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        ' Snaps to exactly 53 pixels below the anchor in the same
                                        ' column, so the exact-offset checks that follow can
                                        ' match.
                                        triangle12_2.Top = ctrl.Top + 53
                                        triangle12_2.Left = ctrl.Left


                                        triangle12_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle12_2.Top = triangle12_1.Top
                                        triangle12_2.Left = triangle12_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Looks for a piece exactly 30 pixels to the left that shows blue on its "d" edge.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls 'On cherche s'il y a des triangles de la couleur correcte placés à gauche
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Strict equality again; neighbours only line up if they were
                                    ' snapped the same way.
                                    If triangle12_2.Left - 30 = ctrl2.Left And triangle12_2.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then '2=bleu

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1


                                        Else
                                            triangle12_2.Top = triangle12_1.Top
                                            triangle12_2.Left = triangle12_1.Left
                                            triangle12_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Looks for a piece exactly 30 pixels to the right, read through its "g" edge.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls 'On cherche s'il y a des triangles de la couleur correcte placés à droite
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' A match fills chiffre4g; a touching piece of the wrong
                                    ' colour rejects the drop.
                                    If triangle12_2.Left + 30 = ctrl3.Left And triangle12_2.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then '3=vert

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else
                                            triangle12_2.Top = triangle12_1.Top
                                            triangle12_2.Left = triangle12_1.Left
                                            triangle12_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Repeated overlap check for the below position just snapped to.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls 'On cherche s'il y a déjà un triangle placé au même endroit <=> la réponse fausse
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle12_2.Top = ctrl4.Top And triangle12_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle12_2" Then
                                    triangle12_2.Enabled = True
                                    triangle12_2.Top = triangle12_1.Top
                                    triangle12_2.Left = triangle12_1.Left
                                    triangle12_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The window here pairs the anchor's "b" value with the piece's own value 1.
            If trg3 = 1 Then
                Dim jj3 As New calculseul
                jj3.Show()
                If operation = 1 Then
                    ' For operation 1 the anchor value is shown first; the other operations use
                    ' the same ordering rules as the earlier windows.
                    jj3.chiffre1.Text = chiffre2b
                    jj3.chiffre2.Text = chiffre1h
                    jj3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        jj3.chiffre1.Text = chiffre2b
                        jj3.chiffre2.Text = chiffre1h
                    Else
                        jj3.chiffre1.Text = chiffre1h
                        jj3.chiffre2.Text = chiffre2b
                    End If
                    jj3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        jj3.chiffre1.Text = chiffre2b
                        jj3.chiffre2.Text = chiffre1h
                    Else
                        jj3.chiffre1.Text = chiffre1h
                        jj3.chiffre2.Text = chiffre2b
                    End If

                    jj3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        jj3.chiffre1.Text = chiffre2b
                        jj3.chiffre2.Text = chiffre1h
                    Else
                        jj3.chiffre1.Text = chiffre1h
                        jj3.chiffre2.Text = chiffre2b
                    End If
                    jj3.signe1.Text = ":"
                End If
                ' Line two pairs the left neighbour's "d" value with the piece's own "g" value 9.
                If trd3 = 1 Then
                    If operation = 1 Then
                        jj3.chiffre3.Text = chiffre3d
                        jj3.chiffre4.Text = chiffre1g
                        jj3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            jj3.chiffre3.Text = chiffre3d
                            jj3.chiffre4.Text = chiffre1g
                        Else
                            jj3.chiffre3.Text = chiffre1g
                            jj3.chiffre4.Text = chiffre3d
                        End If
                        jj3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            jj3.chiffre3.Text = chiffre3d
                            jj3.chiffre4.Text = chiffre1g
                        Else
                            jj3.chiffre3.Text = chiffre1g
                            jj3.chiffre4.Text = chiffre3d
                        End If

                        jj3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            jj3.chiffre3.Text = chiffre3d
                            jj3.chiffre4.Text = chiffre1g
                        Else
                            jj3.chiffre3.Text = chiffre1g
                            jj3.chiffre4.Text = chiffre3d
                        End If
                        jj3.signe2.Text = ":"
                    End If
                End If
                ' Line three pairs the right neighbour's "g" value with the piece's own "d" value
                ' 3.
                If trh3 = 1 Then
                    If operation = 1 Then
                        jj3.chiffre5.Text = chiffre4g
                        jj3.chiffre6.Text = chiffre1d
                        jj3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            jj3.chiffre5.Text = chiffre4g
                            jj3.chiffre6.Text = chiffre1d
                        Else
                            jj3.chiffre5.Text = chiffre1d
                            jj3.chiffre6.Text = chiffre4g
                        End If
                        jj3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            jj3.chiffre5.Text = chiffre4g
                            jj3.chiffre6.Text = chiffre1d
                        Else
                            jj3.chiffre5.Text = chiffre1d
                            jj3.chiffre6.Text = chiffre4g
                        End If
                        jj3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            jj3.chiffre5.Text = chiffre4g
                            jj3.chiffre6.Text = chiffre1d
                        Else
                            jj3.chiffre5.Text = chiffre1d
                            jj3.chiffre6.Text = chiffre4g
                        End If
                        jj3.signe3.Text = ":"
                    End If
                End If
                ' Missing neighbours blank and disable their lines exactly as in the other two
                ' windows.
                If trd3 = 0 Then
                    jj3.chiffre3.Text = "/"
                    jj3.chiffre4.Text = "/"
                    jj3.resultat2.Text = "/"
                    jj3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    jj3.chiffre5.Text = "/"
                    jj3.chiffre6.Text = "/"
                    jj3.resultat3.Text = "/"
                    jj3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    jj3.total.Text = "/"
                    jj3.total.Enabled = False
                End If

                ' Prefix labels follow the same rule, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    jj3.m1.Text = nombrechiffre & " x"
                    jj3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        jj3.m3.Text = nombrechiffre & " x"
                        jj3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        jj3.m5.Text = nombrechiffre & " x"
                        jj3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
            '=================================================================================================================================================

        End If

        ' No anchor of any kind matched, so the piece is returned to triangle12_1's spot with no
        ' window and no count.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle12_2.Top = triangle12_1.Top
            triangle12_2.Left = triangle12_1.Left
        End If
        ' Exactly one anchor flag can be 1 here, so the counter rises by one per accepted drop and
        ' the label shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
