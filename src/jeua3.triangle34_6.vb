' Handles the release of the draggable piece triangle34_6 on Panel1: a right click swaps it for
' triangle34_1, otherwise the piece tries to lock against an already placed, disabled piece. Three
' placements are tried in order, each only if the earlier ones locked nothing: 30 pixels right of
' a placed piece, 30 pixels left of it, or 53 pixels below it. After a lock the two other edges
' are checked for exact neighbours, an overlap test can still send the piece back, and a new
' calculseul window gets one row of numbers per touching edge.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Works entirely through shared variables rather than parameters. The tr flags and chiffre
    ''' numbers are written here. couleur is read back after each call to couleur_triangle, and
    ''' chiffred, chiffreg or chiffreb after each call to chiffrage, so the key must be assigned
    ''' before each call. Any Exit Sub skips both the calculation window and the counter update at
    ''' the end.
    ''' </summary>
    Private Sub triangle34_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle34_6.MouseUpEvent

        ' Button 2 is the right button. It hides this piece and shows triangle34_1 in its place and
        ' on top, and the snap logic below does not run.
        If e.button = 2 Then
            triangle34_6.Visible = False
            triangle34_1.Visible = True
            triangle34_1.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only the left button clears _mouseDown; any button other than 1 or 2 still falls
            ' through to the snap logic below.
            _mouseDown = False
        End If
        ' Every flag starts at 0 on each release. trgN marks that placement N locked; trdN and
        ' trhN mark that its second and third edges found a matching neighbour. The later blocks
        ' and the final counter test read only these flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own three numbers, one per edge, are fixed here. Each window row pairs one
        ' of them with the number read from the neighbour on that edge; for example, placement 1
        ' pairs chiffre2d with chiffre1g, which is 8.
        chiffre1g = 8
        chiffre1d = 2
        chiffre1h = 3
        ' Placement 1 scans the names triangle1_1 to triangle61_5 with odd suffixes only, 183
        ' names in all. For each name the whole Panel1.Controls collection is searched, so a name
        ' with no matching control is simply skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as placed. The piece's Top must be less than
                        ' socle1.Top minus the height of triangle1_1: with socle1.Top 400 and a
                        ' height of 50, Top must be under 350.
                        If ctrl.Enabled = False And triangle34_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle" and keeps
                            ' the rest, so triangle12_3 gives the key coul12_3d. couleur_triangle
                            ' is called for every candidate, including those out of range.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop counts as near when it is within 10 pixels, inclusive, of
                            ' the spot 30 pixels right of the candidate at the same Top. Example:
                            ' a candidate at Left 100, Top 200 and a drop at Left 135, Top 195
                            ' give differences of 5 and -5, so the piece locks at Left 130, Top
                            ' 200.
                            If triangle34_6.Top - ctrl.Top <= 10 And triangle34_6.Top - ctrl.Top >= -10 And triangle34_6.Left - (ctrl.Left + 30) <= 10 And triangle34_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Values 1 and 4 accept on this edge, and 4 is accepted on every
                                ' edge in this method. Any other value ends the release at once,
                                ' even if a later candidate would have matched, and placements 2
                                ' and 3 are never tried.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage runs with chiffre set to the same key, and its
                                    ' chiffred result is copied out before the next chiffrage call
                                    ' can overwrite it.
                                    chiffre2d = chiffred
                                    triangle34_6.Top = ctrl.Top
                                    triangle34_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed for the scans made by
                                    ' other pieces and for the overlap test below. That is why the
                                    ' overlap test has to exclude triangle34_6 by name.
                                    triangle34_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Moving the piece to triangle34_1's position is how every
                                    ' rejection in this method undoes a drop.
                                    triangle34_6.Top = triangle34_1.Top
                                    triangle34_6.Left = triangle34_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' After a lock, the second edge needs an exact fit with no tolerance: a placed odd-suffix
        ' piece whose Left is exactly 30 more than this piece's and whose Top is equal.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' This time the neighbour's g key is checked, and the values 2 and
                                ' 4 accept.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle34_6.Left + 30 = ctrl2.Left And triangle34_6.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was already locked and disabled in placement
                                        ' 1, so a rejection here must also re-enable it. trg1
                                        ' stays 1, but Exit Sub skips the window and the counter.
                                        triangle34_6.Top = triangle34_1.Top
                                        triangle34_6.Left = triangle34_1.Left
                                        triangle34_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third edge: a placed odd-suffix piece exactly 53 pixels above with the same Left,
        ' checked on its b key with the values 3 and 4 accepted. This block runs even when the
        ' second edge found nothing.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle34_6.Top - 53 = ctrl3.Top And triangle34_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle34_6.Top = triangle34_1.Top
                                        triangle34_6.Left = triangle34_1.Left
                                        triangle34_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap test, run whether or not placement 1 locked. If any disabled even-suffix piece
        ' other than this one sits at exactly the same Top and Left, the piece is re-enabled and
        ' sent back. Flags and numbers already set stay as they are, but the method ends before
        ' they are used.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle34_6.Top = ctrl4.Top And triangle34_6.Left = ctrl4.Left And ctrl4.Name <> "triangle34_6" Then
                                triangle34_6.Enabled = True
                                triangle34_6.Top = triangle34_1.Top
                                triangle34_6.Left = triangle34_1.Left
                                triangle34_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Only a lock in placement 1 opens a window here. A new calculseul is created on each
        ' successful release, and its fields are filled after Show returns.
        If trg1 = 1 Then
            Dim calculer4 As New calculseul
            calculer4.Show()
            ' operation chooses the sign and the order of the first row. 1 keeps the neighbour's
            ' number first. 2 and 4 put first whichever value compares greater with >, so with
            ' chiffre2d 5 and chiffre1g 8, subtraction shows 8 - 5. 3 picks the order at random.
            ' Any other value leaves the row unset.
            If operation = 1 Then
                calculer4.chiffre1.Text = chiffre2d
                calculer4.chiffre2.Text = chiffre1g
                calculer4.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculer4.chiffre1.Text = chiffre2d
                    calculer4.chiffre2.Text = chiffre1g
                Else
                    calculer4.chiffre1.Text = chiffre1g
                    calculer4.chiffre2.Text = chiffre2d
                End If
                calculer4.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is
                ' always 1 or 2. Rnd 0.7 gives 2.4, truncated to 2, which puts this piece's number
                ' first. Randomize with no argument reseeds from the system timer before each
                ' draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculer4.chiffre1.Text = chiffre2d
                    calculer4.chiffre2.Text = chiffre1g
                Else
                    calculer4.chiffre1.Text = chiffre1g
                    calculer4.chiffre2.Text = chiffre2d
                End If
                calculer4.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculer4.chiffre1.Text = chiffre2d
                    calculer4.chiffre2.Text = chiffre1g
                Else
                    calculer4.chiffre1.Text = chiffre1g
                    calculer4.chiffre2.Text = chiffre2d
                End If
                calculer4.signe1.Text = ":"
            End If
            ' The second row pairs the neighbour's g number, chiffre3g, with this piece's
            ' chiffre1d, using the same ordering rule for each operation.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculer4.chiffre3.Text = chiffre3g
                    calculer4.chiffre4.Text = chiffre1d
                    calculer4.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculer4.chiffre3.Text = chiffre3g
                        calculer4.chiffre4.Text = chiffre1d
                    Else
                        calculer4.chiffre3.Text = chiffre1d
                        calculer4.chiffre4.Text = chiffre3g
                    End If
                    calculer4.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculer4.chiffre3.Text = chiffre3g
                        calculer4.chiffre4.Text = chiffre1d
                    Else
                        calculer4.chiffre3.Text = chiffre1d
                        calculer4.chiffre4.Text = chiffre3g
                    End If
                    calculer4.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculer4.chiffre3.Text = chiffre3g
                        calculer4.chiffre4.Text = chiffre1d
                    Else
                        calculer4.chiffre3.Text = chiffre1d
                        calculer4.chiffre4.Text = chiffre3g
                    End If
                    calculer4.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the number from the piece above, chiffre4b, with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculer4.chiffre5.Text = chiffre4b
                    calculer4.chiffre6.Text = chiffre1h
                    calculer4.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculer4.chiffre5.Text = chiffre4b
                        calculer4.chiffre6.Text = chiffre1h
                    Else
                        calculer4.chiffre5.Text = chiffre1h
                        calculer4.chiffre6.Text = chiffre4b
                    End If
                    calculer4.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculer4.chiffre5.Text = chiffre4b
                        calculer4.chiffre6.Text = chiffre1h
                    Else
                        calculer4.chiffre5.Text = chiffre1h
                        calculer4.chiffre6.Text = chiffre4b
                    End If
                    calculer4.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculer4.chiffre5.Text = chiffre4b
                        calculer4.chiffre6.Text = chiffre1h
                    Else
                        calculer4.chiffre5.Text = chiffre1h
                        calculer4.chiffre6.Text = chiffre4b
                    End If
                    calculer4.signe3.Text = ":"
                End If
            End If
            ' Rows with no neighbour show "/" and their result box is disabled. When both the
            ' second and third rows are empty the total box is disabled too, so only the first row
            ' is left to answer.
            If trd1 = 0 Then
                calculer4.chiffre3.Text = "/"
                calculer4.chiffre4.Text = "/"
                calculer4.resultat2.Text = "/"
                calculer4.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculer4.chiffre5.Text = "/"
                calculer4.chiffre6.Text = "/"
                calculer4.resultat3.Text = "/"
                calculer4.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                calculer4.total.Text = "/"
                calculer4.total.Enabled = False
            End If
            ' When chiffremultiple is 1, nombrechiffre followed by " x" is written into the m
            ' label pairs, but only for rows that were filled. m1 and m2 belong to the first row,
            ' which always exists at this point.
            If chiffremultiple = 1 Then
                calculer4.m1.Text = nombrechiffre & " x"
                calculer4.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculer4.m3.Text = nombrechiffre & " x"
                    calculer4.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculer4.m5.Text = nombrechiffre & " x"
                    calculer4.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Placement 2 runs only when placement 1 locked nothing. It repeats the scan with the
        ' target spot mirrored to 30 pixels left of the candidate.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle34_6.Top < socle1.Top - triangle1_1.Height Then
                                ' Because the edge is mirrored, the candidate's g key is checked
                                ' and the values 2 and 4 accept. A mismatch within range sends the
                                ' piece back and skips placement 3.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle34_6.Top - ctrl.Top <= 10 And triangle34_6.Top - ctrl.Top >= -10 And triangle34_6.Left - (ctrl.Left - 30) <= 10 And triangle34_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' gauche is set only by this placement and is never reset
                                        ' in this method, so its value carries over from one
                                        ' release to the next.
                                        chiffre2g = chiffreg
                                        triangle34_6.Top = ctrl.Top
                                        triangle34_6.Left = ctrl.Left - 30
                                        triangle34_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle34_6.Top = triangle34_1.Top
                                        triangle34_6.Left = triangle34_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Second edge for placement 2: an exact neighbour 30 pixels to the left, checked on
            ' its d key, with 1 and 4 accepted.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle34_6.Left - 30 = ctrl2.Left And triangle34_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle34_6.Top = triangle34_1.Top
                                            triangle34_6.Left = triangle34_1.Left
                                            triangle34_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third edge is the same exact check for a piece 53 pixels above as in placement
            ' 1. It writes chiffre4b again but sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle34_6.Top - 53 = ctrl3.Top And triangle34_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle34_6.Top = triangle34_1.Top
                                            triangle34_6.Left = triangle34_1.Left
                                            triangle34_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap test as after placement 1. It runs here even if placement 2 locked
            ' nothing, and runs once more before placement 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_6.Top = ctrl4.Top And triangle34_6.Left = ctrl4.Left And ctrl4.Name <> "triangle34_6" Then
                                    triangle34_6.Enabled = True
                                    triangle34_6.Top = triangle34_1.Top
                                    triangle34_6.Left = triangle34_1.Left
                                    triangle34_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The rows mirror placement 1 with the sides swapped: chiffre2g with chiffre1d,
            ' chiffre3d with chiffre1g, and chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calculer3 As New calculseul
                calculer3.Show()
                If operation = 1 Then
                    calculer3.chiffre1.Text = chiffre2g
                    calculer3.chiffre2.Text = chiffre1d
                    calculer3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculer3.chiffre1.Text = chiffre2g
                        calculer3.chiffre2.Text = chiffre1d
                    Else
                        calculer3.chiffre1.Text = chiffre1d
                        calculer3.chiffre2.Text = chiffre2g
                    End If
                    calculer3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculer3.chiffre1.Text = chiffre2g
                        calculer3.chiffre2.Text = chiffre1d
                    Else
                        calculer3.chiffre1.Text = chiffre1d
                        calculer3.chiffre2.Text = chiffre2g
                    End If
                    calculer3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculer3.chiffre1.Text = chiffre2g
                        calculer3.chiffre2.Text = chiffre1d
                    Else
                        calculer3.chiffre1.Text = chiffre1d
                        calculer3.chiffre2.Text = chiffre2g
                    End If
                    calculer3.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculer3.chiffre3.Text = chiffre3d
                        calculer3.chiffre4.Text = chiffre1g
                        calculer3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculer3.chiffre3.Text = chiffre3d
                            calculer3.chiffre4.Text = chiffre1g
                        Else
                            calculer3.chiffre3.Text = chiffre1g
                            calculer3.chiffre4.Text = chiffre3d
                        End If
                        calculer3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculer3.chiffre3.Text = chiffre3d
                            calculer3.chiffre4.Text = chiffre1g
                        Else
                            calculer3.chiffre3.Text = chiffre1g
                            calculer3.chiffre4.Text = chiffre3d
                        End If
                        calculer3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculer3.chiffre3.Text = chiffre3d
                            calculer3.chiffre4.Text = chiffre1g
                        Else
                            calculer3.chiffre3.Text = chiffre1g
                            calculer3.chiffre4.Text = chiffre3d
                        End If
                        calculer3.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculer3.chiffre5.Text = chiffre4b
                        calculer3.chiffre6.Text = chiffre1h
                        calculer3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculer3.chiffre5.Text = chiffre4b
                            calculer3.chiffre6.Text = chiffre1h
                        Else
                            calculer3.chiffre5.Text = chiffre1h
                            calculer3.chiffre6.Text = chiffre4b
                        End If
                        calculer3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculer3.chiffre5.Text = chiffre4b
                            calculer3.chiffre6.Text = chiffre1h
                        Else
                            calculer3.chiffre5.Text = chiffre1h
                            calculer3.chiffre6.Text = chiffre4b
                        End If
                        calculer3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculer3.chiffre5.Text = chiffre4b
                            calculer3.chiffre6.Text = chiffre1h
                        Else
                            calculer3.chiffre5.Text = chiffre1h
                            calculer3.chiffre6.Text = chiffre4b
                        End If
                        calculer3.signe3.Text = ":"
                    End If
                End If
                ' Empty-row handling and the multiplier labels follow the same rules as in
                ' placement 1, driven by trd2 and trh2.
                If trd2 = 0 Then
                    calculer3.chiffre3.Text = "/"
                    calculer3.chiffre4.Text = "/"
                    calculer3.resultat2.Text = "/"
                    calculer3.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculer3.chiffre5.Text = "/"
                    calculer3.chiffre6.Text = "/"
                    calculer3.resultat3.Text = "/"
                    calculer3.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculer3.total.Text = "/"
                    calculer3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculer3.m1.Text = nombrechiffre & " x"
                    calculer3.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculer3.m3.Text = nombrechiffre & " x"
                        calculer3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculer3.m5.Text = nombrechiffre & " x"
                        calculer3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Placement 3 runs only when neither side placement locked. The target spot is 53 pixels
        ' below the candidate, so a candidate at Top 200 accepts drops with Top from 243 to 263
        ' and locks the piece at Top 253.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle34_6.Top < socle1.Top - triangle1_1.Height Then
                                ' The candidate's b key is checked. The values 3 and 4 accept; any
                                ' other value sends the piece back and ends the release.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle34_6.Top - ctrl.Top - 53 <= 10 And triangle34_6.Top - ctrl.Top - 53 >= -10 And triangle34_6.Left - ctrl.Left <= 10 And triangle34_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle34_6.Top = ctrl.Top + 53
                                        triangle34_6.Left = ctrl.Left
                                        triangle34_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle34_6.Top = triangle34_1.Top
                                        triangle34_6.Left = triangle34_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Once the piece is locked below, both remaining edges are side edges checked exactly.
            ' A piece 30 pixels to the left, checked on its d key, fills the second row.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle34_6.Left - 30 = ctrl2.Left And triangle34_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle34_6.Top = triangle34_1.Top
                                            triangle34_6.Left = triangle34_1.Left
                                            triangle34_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third row's neighbour in this placement sits 30 pixels to the right and is
            ' checked on its g key with 2 and 4 accepted. It fills chiffre4g, not a b-key number.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle34_6.Left + 30 = ctrl3.Left And triangle34_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle34_6.Top = triangle34_1.Top
                                            triangle34_6.Left = triangle34_1.Left
                                            triangle34_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Final overlap test before the window for placement 3. It can still undo the lock
            ' made above.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_6.Top = ctrl4.Top And triangle34_6.Left = ctrl4.Left And ctrl4.Name <> "triangle34_6" Then
                                    triangle34_6.Enabled = True
                                    triangle34_6.Top = triangle34_1.Top
                                    triangle34_6.Left = triangle34_1.Left
                                    triangle34_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Rows for placement 3: chiffre2b with chiffre1h, chiffre3d with chiffre1g, and
            ' chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculer2 As New calculseul
                calculer2.Show()
                If operation = 1 Then
                    calculer2.chiffre1.Text = chiffre2b
                    calculer2.chiffre2.Text = chiffre1h
                    calculer2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculer2.chiffre1.Text = chiffre2b
                        calculer2.chiffre2.Text = chiffre1h
                    Else
                        calculer2.chiffre1.Text = chiffre1h
                        calculer2.chiffre2.Text = chiffre2b
                    End If
                    calculer2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculer2.chiffre1.Text = chiffre2b
                        calculer2.chiffre2.Text = chiffre1h
                    Else
                        calculer2.chiffre1.Text = chiffre1h
                        calculer2.chiffre2.Text = chiffre2b
                    End If
                    calculer2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculer2.chiffre1.Text = chiffre2b
                        calculer2.chiffre2.Text = chiffre1h
                    Else
                        calculer2.chiffre1.Text = chiffre1h
                        calculer2.chiffre2.Text = chiffre2b
                    End If
                    calculer2.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculer2.chiffre3.Text = chiffre3d
                        calculer2.chiffre4.Text = chiffre1g
                        calculer2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculer2.chiffre3.Text = chiffre3d
                            calculer2.chiffre4.Text = chiffre1g
                        Else
                            calculer2.chiffre3.Text = chiffre1g
                            calculer2.chiffre4.Text = chiffre3d
                        End If
                        calculer2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculer2.chiffre3.Text = chiffre3d
                            calculer2.chiffre4.Text = chiffre1g
                        Else
                            calculer2.chiffre3.Text = chiffre1g
                            calculer2.chiffre4.Text = chiffre3d
                        End If
                        calculer2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculer2.chiffre3.Text = chiffre3d
                            calculer2.chiffre4.Text = chiffre1g
                        Else
                            calculer2.chiffre3.Text = chiffre1g
                            calculer2.chiffre4.Text = chiffre3d
                        End If
                        calculer2.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculer2.chiffre5.Text = chiffre4g
                        calculer2.chiffre6.Text = chiffre1d
                        calculer2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculer2.chiffre5.Text = chiffre4g
                            calculer2.chiffre6.Text = chiffre1d
                        Else
                            calculer2.chiffre5.Text = chiffre1d
                            calculer2.chiffre6.Text = chiffre4g
                        End If
                        calculer2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculer2.chiffre5.Text = chiffre4g
                            calculer2.chiffre6.Text = chiffre1d
                        Else
                            calculer2.chiffre5.Text = chiffre1d
                            calculer2.chiffre6.Text = chiffre4g
                        End If
                        calculer2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculer2.chiffre5.Text = chiffre4g
                            calculer2.chiffre6.Text = chiffre1d
                        Else
                            calculer2.chiffre5.Text = chiffre1d
                            calculer2.chiffre6.Text = chiffre4g
                        End If
                        calculer2.signe3.Text = ":"
                    End If
                End If
                ' Same empty-row and multiplier rules as the other placements, driven by trd3 and
                ' trh3.
                If trd3 = 0 Then
                    calculer2.chiffre3.Text = "/"
                    calculer2.chiffre4.Text = "/"
                    calculer2.resultat2.Text = "/"
                    calculer2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculer2.chiffre5.Text = "/"
                    calculer2.chiffre6.Text = "/"
                    calculer2.resultat3.Text = "/"
                    calculer2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculer2.total.Text = "/"
                    calculer2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculer2.m1.Text = nombrechiffre & " x"
                    calculer2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculer2.m3.Text = nombrechiffre & " x"
                        calculer2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculer2.m5.Text = nombrechiffre & " x"
                        calculer2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' A drop that locked nowhere returns to triangle34_1's position. Enabled is not changed on
        ' this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle34_6.Top = triangle34_1.Top
            triangle34_6.Left = triangle34_1.Left
        End If
        ' Each successful release adds one to compteurtriangle and shows it in compteur. Releases
        ' that ended early with Exit Sub never reach this point, even after a lock.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
