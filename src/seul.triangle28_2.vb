' Handles the release of the draggable triangle piece triangle28_2 on Panel1. A right click swaps
' it for triangle28_3; any other release tries to snap it against an already placed (disabled)
' triangle, either to the right of that triangle, to its left or below it. After a snap it looks
' for further placed neighbours at exact offsets, checks their colour codes through
' couleur_triangle and reads their edge values through chiffrage, both of which work through
' shared form fields. If the piece fits and no other placed piece occupies the same spot, a new
' calculseul form is filled with up to three arithmetic pairs according to operation. A rejected
' drop sends the piece back to the position of triangle28_1, and a completed one raises the
' triangle counter.
Partial Public Class seul
    ''' <summary>
    ''' All checks below use Panel1 pixel coordinates: side neighbours are taken as 30 px apart
    ''' horizontally and the upper neighbour as 53 px higher, so these offsets must change together
    ''' if the layout spacing changes.
    ''' </summary>
    Private Sub triangle28_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle28_2.MouseUpEvent
        ' After a right click the placement checks below do not run on triangle28_2.
        If e.button = 2 Then
            ' triangle28_3 is shown and brought to the front so it takes this piece's place on
            ' screen; triangle28_2 stays hidden and is not moved.
            triangle28_2.Visible = False
            ' BringToFront is needed because overlapping controls in Panel1 could otherwise cover
            ' the newly shown piece.
            triangle28_3.Visible = True
            triangle28_3.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown; a release with another button (other than 2)
        ' still goes through placement with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags record what this release found: the digit is the attachment mode (1 to
        ' the right of a placed piece, 2 to its left, 3 below it) and g, d, h mark the first,
        ' second and third contact for that mode. Resetting them here keeps a previous drop from
        ' leaking into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This piece's own three edge values: chiffre1g is paired with a neighbour's d value,
        ' chiffre1d with a neighbour's g value and chiffre1h with a neighbour's b value when the
        ' calculation form is filled.
        chiffre1g = 8
        chiffre1d = 1
        chiffre1h = 7
        ' Scans names triangle1_1 to triangle61_5 with odd suffixes only (1, 3, 5); for example a
        ' = 12, b = 3 gives "triangle12_3". Each name is looked up by walking every control of
        ' Panel1, so a name with no control simply matches nothing.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Only disabled controls count as placed pieces (this handler disables
                        ' triangle28_2 once it snaps), and the piece's Top must be more than one
                        ' triangle1_1 height above socle1's Top; a lower drop is never snapped in
                        ' this pass.
                        If (ctrl.Enabled = False) And (triangle28_2.Top < socle1.Top - triangle1_1.Height) Then

                            ' Mid from position 9 keeps the text after "triangle" (up to 12
                            ' characters), so "triangle12_3" yields couleur1 = "coul12_3d".
                            ' couleur_triangle is called with that name set, and the value it
                            ' leaves in couleur is tested below.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' Accepts a drop within 10 px, in both axes, of the spot 30 px right
                            ' of the placed piece. Example: ctrl at Left 100, Top 200 and the
                            ' piece released at Left 135, Top 195 give differences 5 and -5, so it
                            ' snaps to Left 130, Top 200.
                            If ((triangle28_2.Top - ctrl.Top) <= 10) And ((triangle28_2.Top - ctrl.Top) >= -10) And ((triangle28_2.Left - (ctrl.Left + 30)) <= 10) And ((triangle28_2.Left - (ctrl.Left + 30)) >= -10) Then

                                ' Codes 1 and 4 are the ones accepted for the neighbour's d edge;
                                ' any other code puts the piece back at triangle28_1's position
                                ' and ends the handler without opening a form or counting.
                                If (couleur = 1 Or couleur = 4) Then
                                    ' chiffrage runs on the same "coul…d" name, and chiffred is
                                    ' read afterwards as the neighbour's value for this edge.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' Snapping to the exact offset matters: the later neighbour
                                    ' and overlap checks compare positions with strict equality
                                    ' and rely on these coordinates. Disabling marks the piece as
                                    ' placed.
                                    triangle28_2.Top = ctrl.Top
                                    triangle28_2.Left = ctrl.Left + 30
                                    triangle28_2.Enabled = False

                                    ' Scanning goes on after a snap; since the piece now sits
                                    ' exactly 30 px right of ctrl, the remaining names are tested
                                    ' against the new position.
                                    trg1 = 1

                                Else

                                    triangle28_2.Top = triangle28_1.Top
                                    triangle28_2.Left = triangle28_1.Left

                                    ' Leaving here also skips the overlap scan and the counter
                                    ' update at the end.
                                    Exit Sub
                                End If

                            End If

                        End If
                    End If
                Next

            Next
        Next

        ' Second contact for mode 1: a placed piece exactly 30 px to the right at the same Top,
        ' whose g edge must carry code 3 or 4.
        If (trg1 = 1) Then

            For c = 1 To 61
                For d = 1 To 5 Step 2

                    ' Same naming as the first scan, with the g suffix added below; for example
                    ' "triangle5_1" gives "coul5_1g".
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If (ctrl2.Enabled = False) Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' No tolerance is applied here; this works because the piece was
                                ' already moved onto the exact offset when it snapped.
                                If ((triangle28_2.Left + 30) = ctrl2.Left And triangle28_2.Top = ctrl2.Top) Then

                                    ' An incompatible right-hand neighbour undoes the whole drop:
                                    ' the piece goes back to triangle28_1's position and is
                                    ' re-enabled so it can be dragged again, and the handler stops
                                    ' before any form opens.
                                    If (couleur = 3 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        ' chiffre3g is paired with chiffre1d on the form's second
                                        ' row.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else

                                        triangle28_2.Top = triangle28_1.Top
                                        triangle28_2.Left = triangle28_1.Left
                                        triangle28_2.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If
                        End If

                    Next
                Next
            Next

        End If
        '--------------------------------

        If (trg1 = 1) Then

            ' Third contact for mode 1: a placed piece 53 px higher at the same Left, whose b edge
            ' must carry code 2 or 4.
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If (ctrl3.Enabled = False) Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()


                                ' Example: a piece snapped at Top 200, Left 130 matches a disabled
                                ' control at Top 147, Left 130.
                                If (triangle28_2.Top - 53) = ctrl3.Top And triangle28_2.Left = ctrl3.Left Then

                                    If (couleur = 2 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()

                                        ' chiffre4b is paired with chiffre1h on the form's third
                                        ' row.
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else

                                        triangle28_2.Top = triangle28_1.Top
                                        triangle28_2.Left = triangle28_1.Left
                                        triangle28_2.Enabled = True

                                        Exit Sub
                                    End If


                                End If


                            End If
                        End If

                    Next
                Next
            Next
        End If

        '---------------------------------

        '---------------------------------

        For h = 1 To 61
            ' Overlap scan over even-suffixed names (2, 4, 6), which include "triangle28_2"
            ' itself, hence the name exclusion below. It runs whether or not trg1 was set.
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If (ctrl4.Enabled = False) Then


                            ' A disabled even-suffixed piece at exactly the same spot means the
                            ' place is taken, so the piece returns, re-enabled, and nothing is
                            ' counted. Because this comes before the form code, an overlapping
                            ' drop never opens calculseul.
                            If (triangle28_2.Top = ctrl4.Top And triangle28_2.Left = ctrl4.Left And (ctrl4.Name <> "triangle28_2")) Then
                                triangle28_2.Enabled = True
                                triangle28_2.Top = triangle28_1.Top
                                triangle28_2.Left = triangle28_1.Left
                                triangle28_2.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If

                Next
            Next
        Next

        '     _____________________________________________________


        If trg1 = 1 Then

            ' Each completed drop opens a new calculseul instance, and this handler closes none of
            ' the earlier ones. The form is shown first and its fields are written afterwards in
            ' the same call.
            Dim page As New calculseul
            page.Show()

            ' Timer2 is started and valide set to "1" before the operands are written.
            Timer2.Enabled = True

            valide.Text = "1"
            ' operation picks the sign: 1 gives "+", 2 gives "-", 3 gives "x", 4 gives ":". Any
            ' other value leaves row one as calculseul created it.
            If (operation = 1) Then
                page.chiffre1.Text = chiffre2d
                page.chiffre2.Text = chiffre1g
                page.signe1.Text = "+"
            ElseIf (operation = 2) Then
                ' For "-" the larger value is put first. Example: chiffre2d = 3 and chiffre1g = 8
                ' give 3 > 8 false, so the row reads 8 - 3.
                If (chiffre2d > chiffre1g) Then
                    page.chiffre1.Text = chiffre2d
                    page.chiffre2.Text = chiffre1g
                Else
                    page.chiffre1.Text = chiffre1g
                    page.chiffre2.Text = chiffre2d
                End If

                page.signe1.Text = "-"

            ElseIf (operation = 3) Then

                ' Rnd() returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with equal
                ' chance and picks the order of the two factors; Randomize reseeds from the system
                ' timer first.
                Randomize()
                mul = Int(2 * Rnd() + 1)

                If (mul = 1) Then
                    page.chiffre1.Text = chiffre2d
                    page.chiffre2.Text = chiffre1g
                Else

                    page.chiffre1.Text = chiffre1g
                    page.chiffre2.Text = chiffre2d

                End If

                page.signe1.Text = "x"

            ElseIf (operation = 4) Then

                ' ":" also puts the larger value first; for example values 2 and 8 give 8 : 2.
                If (chiffre2d > chiffre1g) Then
                    page.chiffre1.Text = chiffre2d
                    page.chiffre2.Text = chiffre1g
                Else
                    page.chiffre1.Text = chiffre1g
                    page.chiffre2.Text = chiffre2d
                End If

                page.signe1.Text = ":"

            End If


            '_____________________________________________________
            If trd1 = 1 Then

                ' Row two pairs the right-hand neighbour's g value with chiffre1d, using the same
                ' ordering rules as row one.
                If (operation = 1) Then
                    page.chiffre3.Text = chiffre3g
                    page.chiffre4.Text = chiffre1d
                    page.signe2.Text = "+"
                ElseIf (operation = 2) Then
                    If (chiffre3g > chiffre1d) Then
                        page.chiffre3.Text = chiffre3g
                        page.chiffre4.Text = chiffre1d
                    Else
                        page.chiffre3.Text = chiffre1d
                        page.chiffre4.Text = chiffre3g
                    End If

                    page.signe2.Text = "-"

                ElseIf (operation = 3) Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If (mul = 1) Then
                        page.chiffre3.Text = chiffre3g
                        page.chiffre4.Text = chiffre1d
                    Else

                        page.chiffre3.Text = chiffre1d
                        page.chiffre4.Text = chiffre3g

                    End If

                    page.signe2.Text = "x"

                ElseIf (operation = 4) Then

                    If (chiffre3g > chiffre1d) Then
                        page.chiffre3.Text = chiffre3g
                        page.chiffre4.Text = chiffre1d
                    Else
                        page.chiffre3.Text = chiffre1d
                        page.chiffre4.Text = chiffre3g
                    End If

                    page.signe2.Text = ":"

                End If

            End If
            '_____________________________________________________

            If (trh1 = 1) Then

                ' Row three pairs the upper neighbour's b value with chiffre1h.
                If (operation = 1) Then
                    page.chiffre5.Text = chiffre4b
                    page.chiffre6.Text = chiffre1h
                    page.signe3.Text = "+"
                ElseIf (operation = 2) Then
                    If (chiffre4b > chiffre1h) Then
                        page.chiffre5.Text = chiffre4b
                        page.chiffre6.Text = chiffre1h
                    Else
                        page.chiffre5.Text = chiffre1h
                        page.chiffre6.Text = chiffre4b
                    End If

                    page.signe3.Text = "-"

                ElseIf (operation = 3) Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If (mul = 1) Then
                        page.chiffre5.Text = chiffre4b
                        page.chiffre6.Text = chiffre1h
                    Else

                        page.chiffre5.Text = chiffre1h
                        page.chiffre6.Text = chiffre4b

                    End If

                    page.signe3.Text = "x"

                ElseIf (operation = 4) Then

                    If (chiffre4b > chiffre1h) Then
                        page.chiffre5.Text = chiffre4b
                        page.chiffre6.Text = chiffre1h
                    Else
                        page.chiffre5.Text = chiffre1h
                        page.chiffre6.Text = chiffre4b
                    End If

                    page.signe3.Text = ":"

                End If
            End If

            ' Rows with no neighbour are filled with "/" and their result box is disabled, so the
            ' form offers only the pairs that exist.
            If (trd1 = 0) Then

                page.chiffre3.Text = "/"
                page.chiffre4.Text = "/"
                page.resultat2.Text = "/"
                page.resultat2.Enabled = False

            End If


            ' The third row is handled independently of the second, so a piece can have row three
            ' active while row two shows "/".
            If (trh1 = 0) Then

                page.chiffre5.Text = "/"
                page.chiffre6.Text = "/"
                page.resultat3.Text = "/"
                page.resultat3.Enabled = False

            End If

            ' total is disabled only when both extra rows are absent; with one extra row it stays
            ' usable.
            If (trd1 = 0 And trh1 = 0) Then

                page.total.Text = "/"
                page.total.Enabled = False

            End If

            ' When chiffremultiple is 1, m1 and m2 are set to nombrechiffre followed by " x" (for
            ' example "3 x" for 3), and m3 to m6 only for rows that have a neighbour.
            If chiffremultiple = 1 Then

                page.m1.Text = nombrechiffre & " x"
                page.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    page.m3.Text = nombrechiffre & " x"
                    page.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    page.m5.Text = nombrechiffre & " x"
                    page.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        '-----------------------------

        If (trg1 = 0) Then

            ' Mode 2, tried only when mode 1 found nothing: the piece snaps 30 px left of a placed
            ' piece whose g edge has code 3 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If (ctrl.Enabled = False) And (triangle28_2.Top < socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: ctrl at Left 100, Top 200 and a drop at Left 75, Top
                                ' 204 give 75 - 70 = 5 and 204 - 200 = 4, both inside the 10 px
                                ' window, so the piece snaps to Left 70, Top 200.
                                If ((triangle28_2.Top - ctrl.Top) <= 10) And ((triangle28_2.Top - ctrl.Top) >= -10) And ((triangle28_2.Left - (ctrl.Left - 30)) <= 10) And ((triangle28_2.Left - (ctrl.Left - 30)) >= -10) Then

                                    ' Code 3 or 4 on the placed piece's g edge is accepted;
                                    ' anything else returns the piece and ends the handler.
                                    If (couleur = 3 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        ' chiffre2g becomes row one's value and is paired with
                                        ' chiffre1d.
                                        chiffre2g = chiffreg

                                        triangle28_2.Top = ctrl.Top
                                        triangle28_2.Left = ctrl.Left - 30
                                        triangle28_2.Enabled = False

                                        trg2 = 1
                                        ' gauche is set to 1 only in this mode, and this handler
                                        ' never clears it.
                                        gauche = 1
                                    Else

                                        triangle28_2.Top = triangle28_1.Top
                                        triangle28_2.Left = triangle28_1.Left


                                        Exit Sub

                                    End If

                                End If

                            End If
                        End If
                    Next

                Next
            Next

            '-----------------

            If (trg2 = 1) Then
                ' Second contact for mode 2: a placed piece exactly 30 px further left at the same
                ' Top, whose d edge needs code 1 or 4.
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If (ctrl2.Enabled = False) Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Exact match only, relying on the snap above having placed
                                    ' the piece on the offset.
                                    If ((triangle28_2.Left - 30) = ctrl2.Left And triangle28_2.Top = ctrl2.Top) Then

                                        If (couleur = 1 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            ' chiffre3d is paired with chiffre1g on row two.
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else

                                            triangle28_2.Top = triangle28_1.Top
                                            triangle28_2.Left = triangle28_1.Left
                                            triangle28_2.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Third contact for mode 2 uses the same check as mode 1, a piece 53 px higher at the
            ' same Left with b code 2 or 4, and writes the same chiffre4b field.
            If (trg2 = 1) Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If (ctrl3.Enabled = False) Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()


                                    If (triangle28_2.Top - 53) = ctrl3.Top And triangle28_2.Left = ctrl3.Left Then

                                        If (couleur = 2 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()

                                            ' Row three here again pairs chiffre4b with chiffre1h.
                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else

                                            triangle28_2.Top = triangle28_1.Top
                                            triangle28_2.Left = triangle28_1.Left
                                            triangle28_2.Enabled = True

                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Same overlap scan as mode 1, so a left-side snap is also refused when the spot is
            ' already taken by a placed even-suffixed piece.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If (ctrl4.Enabled = False) Then

                                If (triangle28_2.Top = ctrl4.Top And triangle28_2.Left = ctrl4.Left And (ctrl4.Name <> "triangle28_2")) Then
                                    triangle28_2.Enabled = True
                                    triangle28_2.Top = triangle28_1.Top
                                    triangle28_2.Left = triangle28_1.Left
                                    triangle28_2.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If

                    Next
                Next
            Next

            If (trg2 = 1) Then

                ' Mode 2 form: row one pairs chiffre2g with chiffre1d, row two chiffre3d with
                ' chiffre1g, row three chiffre4b with chiffre1h; the ordering and random-order
                ' rules match mode 1.
                Dim page As New calculseul
                page.Show()

                Timer2.Enabled = True

                valide.Text = "1"

                If (operation = 1) Then

                    page.chiffre1.Text = chiffre2g
                    page.chiffre2.Text = chiffre1d
                    page.signe1.Text = "+"
                ElseIf (operation = 2) Then
                    ' Example: chiffre2g = 6 and chiffre1d = 1 give 6 > 1, so the row reads 6 - 1.
                    If (chiffre2g > chiffre1d) Then
                        page.chiffre1.Text = chiffre2g
                        page.chiffre2.Text = chiffre1d
                    Else
                        page.chiffre1.Text = chiffre1d
                        page.chiffre2.Text = chiffre2g
                    End If

                    page.signe1.Text = "-"

                ElseIf (operation = 3) Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If (mul = 1) Then
                        page.chiffre1.Text = chiffre2g
                        page.chiffre2.Text = chiffre1d
                    Else

                        page.chiffre1.Text = chiffre1d
                        page.chiffre2.Text = chiffre2g

                    End If

                    page.signe1.Text = "x"

                ElseIf (operation = 4) Then

                    If (chiffre2g > chiffre1d) Then
                        page.chiffre1.Text = chiffre2g
                        page.chiffre2.Text = chiffre1d
                    Else
                        page.chiffre1.Text = chiffre1d
                        page.chiffre2.Text = chiffre2g
                    End If

                    page.signe1.Text = ":"

                End If


                '---------------------

                If (trd2 = 1) Then

                    ' Row two is filled only when the left-hand neighbour was found; otherwise the
                    ' "/" block below takes over.
                    If (operation = 1) Then
                        page.chiffre3.Text = chiffre3d
                        page.chiffre4.Text = chiffre1g
                        page.signe2.Text = "+"
                    ElseIf (operation = 2) Then
                        If (chiffre3d > chiffre1g) Then
                            page.chiffre3.Text = chiffre3d
                            page.chiffre4.Text = chiffre1g
                        Else
                            page.chiffre3.Text = chiffre1g
                            page.chiffre4.Text = chiffre3d
                        End If

                        page.signe2.Text = "-"

                    ElseIf (operation = 3) Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If (mul = 1) Then
                            page.chiffre3.Text = chiffre3d
                            page.chiffre4.Text = chiffre1g
                        Else

                            page.chiffre3.Text = chiffre1g
                            page.chiffre4.Text = chiffre3d

                        End If

                        page.signe2.Text = "x"

                    ElseIf (operation = 4) Then

                        If (chiffre3d > chiffre1g) Then
                            page.chiffre3.Text = chiffre3d
                            page.chiffre4.Text = chiffre1g
                        Else
                            page.chiffre3.Text = chiffre1g
                            page.chiffre4.Text = chiffre3d
                        End If

                        page.signe2.Text = ":"

                    End If
                End If

                '-------------------------
                If (trh2 = 1) Then

                    If (operation = 1) Then
                        page.chiffre5.Text = chiffre4b
                        page.chiffre6.Text = chiffre1h
                        page.signe3.Text = "+"
                    ElseIf (operation = 2) Then
                        If (chiffre4b > chiffre1h) Then
                            page.chiffre5.Text = chiffre4b
                            page.chiffre6.Text = chiffre1h
                        Else
                            page.chiffre5.Text = chiffre1h
                            page.chiffre6.Text = chiffre4b
                        End If

                        page.signe3.Text = "-"

                    ElseIf (operation = 3) Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If (mul = 1) Then
                            page.chiffre5.Text = chiffre4b
                            page.chiffre6.Text = chiffre1h
                        Else

                            page.chiffre5.Text = chiffre1h
                            page.chiffre6.Text = chiffre4b

                        End If

                        page.signe3.Text = "x"

                    ElseIf (operation = 4) Then

                        If (chiffre4b > chiffre1h) Then
                            page.chiffre5.Text = chiffre4b
                            page.chiffre6.Text = chiffre1h
                        Else
                            page.chiffre5.Text = chiffre1h
                            page.chiffre6.Text = chiffre4b
                        End If

                        page.signe3.Text = ":"

                    End If
                End If

                ' Missing rows get the same "/" and disabled result boxes as in mode 1.
                If (trd2 = 0) Then

                    page.chiffre3.Text = "/"
                    page.chiffre4.Text = "/"
                    page.resultat2.Text = "/"
                    page.resultat2.Enabled = False

                End If

                If (trh2 = 0) Then

                    page.chiffre5.Text = "/"
                    page.chiffre6.Text = "/"
                    page.resultat3.Text = "/"
                    page.resultat3.Enabled = False

                End If

                If (trd2 = 0 And trh2 = 0) Then

                    page.total.Text = "/"
                    page.total.Enabled = False

                End If

                If chiffremultiple = 1 Then

                    page.m1.Text = nombrechiffre & " x"
                    page.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        page.m3.Text = nombrechiffre & " x"
                        page.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        page.m5.Text = nombrechiffre & " x"
                        page.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        '     _________________________________________________________________

        If (trg1 = 0 And trg2 = 0) Then

            ' Mode 3, tried only when neither side attachment worked: the piece snaps 53 px below
            ' a placed piece at the same Left, whose b edge needs code 2 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            ' Same placed-piece and height condition as the first two modes.
                            If (ctrl.Enabled = False) And (triangle28_2.Top < socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Example: ctrl at Top 147, Left 130 and a drop at Top 205, Left
                                ' 127 give 205 - 147 - 53 = 5 and -3, so the piece snaps to Top
                                ' 200, Left 130.
                                If ((triangle28_2.Top - ctrl.Top - 53) <= 10) And ((triangle28_2.Top - ctrl.Top - 53) >= -10) And ((triangle28_2.Left - ctrl.Left) <= 10) And ((triangle28_2.Left - ctrl.Left) >= -10) Then

                                    If (couleur = 2 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()

                                        ' chiffre2b is paired with chiffre1h on row one of the
                                        ' form.
                                        chiffre2b = chiffreb

                                        triangle28_2.Top = ctrl.Top + 53
                                        triangle28_2.Left = ctrl.Left
                                        triangle28_2.Enabled = False

                                        trg3 = 1
                                    Else

                                        triangle28_2.Top = triangle28_1.Top
                                        triangle28_2.Left = triangle28_1.Left

                                        Exit Sub

                                    End If

                                End If

                            End If
                        End If
                    Next

                Next
            Next


            '-----------------

            If (trg3 = 1) Then
                ' Second contact for mode 3: a placed piece 30 px to the left at the same Top,
                ' whose d edge needs code 1 or 4; its value goes to chiffre3d.
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If (ctrl2.Enabled = False) Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If ((triangle28_2.Left - 30) = ctrl2.Left And triangle28_2.Top = ctrl2.Top) Then

                                        If (couleur = 1 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else

                                            triangle28_2.Top = triangle28_1.Top
                                            triangle28_2.Left = triangle28_1.Left
                                            triangle28_2.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' The third contact for mode 3 is the right-hand neighbour rather than the upper one:
            ' 30 px to the right, g edge code 3 or 4, value stored in chiffre4g.
            If (trg3 = 1) Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If (ctrl3.Enabled = False) Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()


                                    If (triangle28_2.Left + 30) = ctrl3.Left And triangle28_2.Top = ctrl3.Top Then

                                        If (couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()

                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else

                                            triangle28_2.Top = triangle28_1.Top
                                            triangle28_2.Left = triangle28_1.Left
                                            triangle28_2.Enabled = True

                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Overlap scan again, now for the snap below a placed piece.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If (ctrl4.Enabled = False) Then

                                If (triangle28_2.Top = ctrl4.Top And triangle28_2.Left = ctrl4.Left And (ctrl4.Name <> "triangle28_2")) Then
                                    triangle28_2.Enabled = True
                                    triangle28_2.Top = triangle28_1.Top
                                    triangle28_2.Left = triangle28_1.Left
                                    triangle28_2.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If

                    Next
                Next
            Next

            If (trg3 = 1) Then

                ' Mode 3 form: row one pairs chiffre2b with chiffre1h, row two chiffre3d with
                ' chiffre1g, row three chiffre4g with chiffre1d.
                Dim page As New calculseul
                page.Show()

                Timer2.Enabled = True

                valide.Text = "1"
                If (operation = 1) Then
                    page.chiffre1.Text = chiffre2b
                    page.chiffre2.Text = chiffre1h
                    page.signe1.Text = "+"
                ElseIf (operation = 2) Then
                    If (chiffre2b > chiffre1h) Then
                        page.chiffre1.Text = chiffre2b
                        page.chiffre2.Text = chiffre1h
                    Else
                        page.chiffre1.Text = chiffre1h
                        page.chiffre2.Text = chiffre2b
                    End If

                    page.signe1.Text = "-"

                ElseIf (operation = 3) Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If (mul = 1) Then
                        page.chiffre1.Text = chiffre2b
                        page.chiffre2.Text = chiffre1h
                    Else

                        page.chiffre1.Text = chiffre1h
                        page.chiffre2.Text = chiffre2b

                    End If

                    page.signe1.Text = "x"

                ElseIf (operation = 4) Then

                    If (chiffre2b > chiffre1h) Then
                        page.chiffre1.Text = chiffre2b
                        page.chiffre2.Text = chiffre1h
                    Else
                        page.chiffre1.Text = chiffre1h
                        page.chiffre2.Text = chiffre2b
                    End If

                    page.signe1.Text = ":"

                End If

                '---------------------

                If (trd3 = 1) Then

                    If (operation = 1) Then
                        page.chiffre3.Text = chiffre3d
                        page.chiffre4.Text = chiffre1g
                        page.signe2.Text = "+"
                    ElseIf (operation = 2) Then
                        If (chiffre3d > chiffre1g) Then
                            page.chiffre3.Text = chiffre3d
                            page.chiffre4.Text = chiffre1g
                        Else
                            page.chiffre3.Text = chiffre1g
                            page.chiffre4.Text = chiffre3d
                        End If

                        page.signe2.Text = "-"

                    ElseIf (operation = 3) Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If (mul = 1) Then
                            page.chiffre3.Text = chiffre3d
                            page.chiffre4.Text = chiffre1g
                        Else

                            page.chiffre3.Text = chiffre1g
                            page.chiffre4.Text = chiffre3d

                        End If

                        page.signe2.Text = "x"

                    ElseIf (operation = 4) Then

                        If (chiffre3d > chiffre1g) Then
                            page.chiffre3.Text = chiffre3d
                            page.chiffre4.Text = chiffre1g
                        Else
                            page.chiffre3.Text = chiffre1g
                            page.chiffre4.Text = chiffre3d
                        End If

                        page.signe2.Text = ":"

                    End If

                End If

                '-------------------------------

                If (trh3 = 1) Then

                    If (operation = 1) Then
                        page.chiffre5.Text = chiffre4g
                        page.chiffre6.Text = chiffre1d
                        page.signe3.Text = "+"
                    ElseIf (operation = 2) Then
                        ' Example: chiffre4g = 5 and chiffre1d = 1 give 5 > 1, so the row reads 5
                        ' - 1.
                        If (chiffre4g > chiffre1d) Then
                            page.chiffre5.Text = chiffre4g
                            page.chiffre6.Text = chiffre1d
                        Else
                            page.chiffre5.Text = chiffre1d
                            page.chiffre6.Text = chiffre4g
                        End If

                        page.signe3.Text = "-"

                    ElseIf (operation = 3) Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If (mul = 1) Then
                            page.chiffre5.Text = chiffre4g
                            page.chiffre6.Text = chiffre1d
                        Else

                            page.chiffre5.Text = chiffre1d
                            page.chiffre6.Text = chiffre4g

                        End If

                        page.signe3.Text = "x"

                    ElseIf (operation = 4) Then

                        If (chiffre4g > chiffre1d) Then
                            page.chiffre5.Text = chiffre4g
                            page.chiffre6.Text = chiffre1d
                        Else
                            page.chiffre5.Text = chiffre1d
                            page.chiffre6.Text = chiffre4g
                        End If

                        page.signe3.Text = ":"

                    End If
                End If

                ' As in the other modes, a missing neighbour turns its row into "/" with a
                ' disabled result box.
                If (trd3 = 0) Then

                    page.chiffre3.Text = "/"
                    page.chiffre4.Text = "/"
                    page.resultat2.Text = "/"
                    page.resultat2.Enabled = False

                End If

                If (trh3 = 0) Then

                    page.chiffre5.Text = "/"
                    page.chiffre6.Text = "/"
                    page.resultat3.Text = "/"
                    page.resultat3.Enabled = False

                End If

                If (trd3 = 0 And trh3 = 0) Then

                    page.total.Text = "/"
                    page.total.Enabled = False

                End If
                If chiffremultiple = 1 Then

                    page.m1.Text = nombrechiffre & " x"
                    page.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        page.m3.Text = nombrechiffre & " x"
                        page.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        page.m5.Text = nombrechiffre & " x"
                        page.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        '   __________________________________________________________

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No mode snapped, so the piece goes back to triangle28_1's position; its Enabled
            ' state is left as it is here.
            triangle28_2.Top = triangle28_1.Top
            triangle28_2.Left = triangle28_1.Left

        End If

        ' The counter grows by one only for a drop that snapped and then passed every neighbour
        ' and overlap check, since every rejection leaves through Exit Sub before reaching this
        ' point; compteur shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1

            compteur.Text = compteurtriangle

        End If

    End Sub
End Class
