' Handles the release of one triangle piece on the form. A right release swaps it for a sibling
' picture. Other releases try to snap it to the right of, to the left of, or below an already
' placed piece. Each touching neighbour's edge code, read through couleur_triangle, must match,
' drops onto an occupied spot are refused, and a calculseul window opens with one arithmetic row
' per touching edge. The handler shares form-level state with couleur_triangle and chiffrage:
' couleur1 or chiffre is set before each call, and couleur or chiffreg, chiffred and chiffreb are
' read right after it. The flags trg1 to trh3, the chiffre values, operation, chiffremultiple,
' nombrechiffre and compteurtriangle are form fields that carry one drop's outcome into the window
' it builds.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form
    
    
    ''' <summary>
    ''' After the right-button branch it tries three placements in a fixed order and goes no further
    ''' once one snaps. Each placement looks for up to two more placed neighbours and checks that no
    ''' even-indexed piece already holds the spot. It then fills a new calculseul window. A code
    ''' mismatch or an overlap sends the piece back to where triangle38_1 is and leaves the handler
    ''' at once, so that drop is not counted.
    ''' </summary>
    Private Sub triangle38_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle38_4.MouseUpEvent


        ' The rest of the handler does not run after a right release, so a right-click does not go
        ' through the snapping checks below.
        If e.button = 2 Then
            ' This picture is hidden and triangle38_5 is shown in its place and raised above
            ' overlapping controls, so the two pictures swap on each right release.
            triangle38_4.Visible = False
            triangle38_5.Visible = True
            triangle38_5.BringToFront()
            Exit Sub
        End If

        ' _mouseDown is cleared only for button value 1. Any other value besides 2 leaves it
        ' unchanged and still runs the snapping below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are zeroed on every release, so a flag from an earlier drop cannot fill a
        ' row here. trg1, trg2 and trg3 record which placement snapped. The trd and trh flags
        ' record the second and third neighbour of that placement and decide which rows of the
        ' window are filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' Fixed numbers for this piece's edges, as the code pairs them: chiffre1g goes with a
        ' neighbour on its left, chiffre1d with one on its right, and chiffre1h with one directly
        ' above.
        chiffre1g = 4
        chiffre1d = 9
        chiffre1h = 8


        ' First placement: the piece snaps 30 to the right of a placed odd-indexed piece. Names
        ' triangle1_1 to triangle61_5 with second index 1, 3 or 5 are built and matched by name
        ' against Panel1.Controls, and a name with no control matches nothing. The scan visits
        ' every candidate and does not stop after a snap.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled piece counts as placed, because a snap disables the piece.
                        ' The height test lets a drop snap only while this piece's Top is above
                        ' socle1.Top minus triangle1_1's height. The same test guards the first
                        ' scan of each placement, so a drop at or below that line never snaps and
                        ' returns to the start position at the end.
                        If ctrl.Enabled = False And triangle38_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' "triangle12_3" gives "12_3" and couleur1 becomes "coul12_3d". The
                            ' value couleur_triangle leaves in couleur is then tested as the code
                            ' of that neighbour's d edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' Tolerance is ±10 on both axes around the point (ctrl.Top, ctrl.Left
                            ' + 30). Example: a placed piece at Top 200, Left 100 and a drop at
                            ' Top 205, Left 137 give differences 5 and 7, so the piece snaps to
                            ' Top 200, Left 130. A drop at Left 141 gives 11 and is not snapped.
                            If ((triangle38_4.Top - ctrl.Top <= 10) And (triangle38_4.Top - ctrl.Top >= -10)) And
                              ((triangle38_4.Left - (ctrl.Left + 30) <= 10) And (triangle38_4.Left - (ctrl.Left + 30) >= -10)) Then

                                ' A d edge is accepted with code 3 or 4. Code 4 is accepted for
                                ' every edge kind in this handler, while 1 is only for g edges and
                                ' 2 only for b edges.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre passes the same edge name to chiffrage. The number
                                    ' it leaves in chiffred is kept as chiffre2d for row 1 of the
                                    ' window.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle38_4.Top = ctrl.Top
                                    triangle38_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. Because of that, the
                                    ' overlap scan below has to exclude this piece by name.
                                    triangle38_4.Enabled = False
                                    trg1 = 1

                                Else

                                    ' A wrong code on a piece within reach refuses the drop at
                                    ' once. The piece jumps to triangle38_1's position and the
                                    ' later placements are never tried.
                                    triangle38_4.Top = triangle38_1.Top
                                    triangle38_4.Left = triangle38_1.Left
                                    Exit Sub
                                End If

                            End If

                        End If

                    End If
                Next

            Next
        Next


        ' Second neighbour of the first placement. After the snap, positions are exact, so a
        ' placed piece must sit exactly 30 to the right at the same Top, with no tolerance.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g edge of that piece is the one facing this piece's right
                                ' side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: with this piece snapped at Top 200, Left 130, a placed
                                ' piece at Top 200, Left 160 qualifies and one at Left 161 does
                                ' not.
                                If ((triangle38_4.Left + 30) = ctrl2.Left) And (triangle38_4.Top = ctrl2.Top) Then
                                    ' A g edge is accepted with code 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        ' This number is shown later against chiffre1d on row 2.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else

                                        ' The piece was disabled by the snap, so the refusal
                                        ' re-enables it as well as moving it back. Otherwise it
                                        ' would stay marked as placed at the start position.
                                        triangle38_4.Top = triangle38_1.Top
                                        triangle38_4.Left = triangle38_1.Left
                                        triangle38_4.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If


                    Next

                Next
            Next
        End If


        ' Third neighbour of the first placement: a placed piece exactly 53 higher, with its Top
        ' equal to this Top minus 53, at the same Left. Its b edge is tested against codes 2 or 4.
        ' Example: a piece snapped at Top 200 needs a neighbour at Top 147.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If ((triangle38_4.Top - 53) = ctrl3.Top) And (triangle38_4.Left = ctrl3.Left) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()

                                        ' chiffre4b is also written by the second placement, but
                                        ' only one of the two placements reaches this step on a
                                        ' given release.
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else

                                        ' Same refusal as for the right-hand neighbour: move back,
                                        ' re-enable, leave without counting.
                                        triangle38_4.Top = triangle38_1.Top
                                        triangle38_4.Left = triangle38_1.Left
                                        triangle38_4.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If


                    Next

                Next
            Next
        End If


        ' Overlap check on even-indexed pieces, with second index 2, 4 or 6. If another placed one
        ' sits at exactly this Top and Left, the drop is undone. It runs after the neighbour scans
        ' and before the window opens, so an overlapping drop opens no window and does not raise
        ' the counter. It runs even when nothing snapped, and then it tests the piece's release
        ' position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If (triangle38_4.Top = ctrl4.Top) And (triangle38_4.Left = ctrl4.Left) And (Not (ctrl4.Name = "triangle38_4")) Then
                                ' Enabled is set before and after the move. Either way the piece
                                ' ends enabled at the start position.
                                triangle38_4.Enabled = True
                                triangle38_4.Top = triangle38_1.Top
                                triangle38_4.Left = triangle38_1.Left
                                triangle38_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' A new calculseul window is created for each snapped release. Its fields are filled after
        ' Show, while it is already on screen.
        If trg1 = 1 Then
            Dim calculseulinst1 = New calculseul

            calculseulinst1.Show()
            ' Row 1 pairs the first neighbour's number with this piece's facing edge. operation
            ' chooses the layout: 1 keeps the order, 2 and 4 put the larger number first, and 3
            ' picks the order at random. Any other value leaves row 1 without numbers or sign.
            If operation = 1 Then

                calculseulinst1.chiffre1.Text = chiffre2d
                calculseulinst1.chiffre2.Text = chiffre1g
                calculseulinst1.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' Larger value first. With chiffre2d 3 and chiffre1g 4 the row reads 4 - 3. On a
                ' tie the else branch puts this piece's own number first.
                If chiffre2d > chiffre1g Then
                    calculseulinst1.chiffre1.Text = chiffre2d
                    calculseulinst1.chiffre2.Text = chiffre1g
                Else
                    calculseulinst1.chiffre1.Text = chiffre1g
                    calculseulinst1.chiffre2.Text = chiffre2d
                End If

                calculseulinst1.signe1.Text = "-"


            ElseIf operation = 3 Then

                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with roughly even
                ' odds. Example: Rnd 0.7 gives Int(2.4) = 2, which puts chiffre1g first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseulinst1.chiffre1.Text = chiffre2d
                    calculseulinst1.chiffre2.Text = chiffre1g
                Else
                    calculseulinst1.chiffre1.Text = chiffre1g
                    calculseulinst1.chiffre2.Text = chiffre2d
                End If
                calculseulinst1.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division follows the subtraction rule. With chiffre2d 8 and chiffre1g 4 the row
                ' reads 8 : 4.
                If chiffre2d > chiffre1g Then
                    calculseulinst1.chiffre1.Text = chiffre2d
                    calculseulinst1.chiffre2.Text = chiffre1g
                Else
                    calculseulinst1.chiffre1.Text = chiffre1g
                    calculseulinst1.chiffre2.Text = chiffre2d
                End If

                calculseulinst1.signe1.Text = ":"

            End If


            ' Row 2 is filled only when the right-hand neighbour was found. It pairs chiffre3g
            ' with chiffre1d under the same operation rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then

                    calculseulinst1.chiffre3.Text = chiffre3g
                    calculseulinst1.chiffre4.Text = chiffre1d
                    calculseulinst1.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calculseulinst1.chiffre3.Text = chiffre3g
                        calculseulinst1.chiffre4.Text = chiffre1d
                    Else
                        calculseulinst1.chiffre3.Text = chiffre1d
                        calculseulinst1.chiffre4.Text = chiffre3g
                    End If

                    calculseulinst1.signe2.Text = "-"

                ElseIf operation = 3 Then

                    ' Each row draws its own random order, so two rows of one multiplication
                    ' window can be ordered differently.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseulinst1.chiffre3.Text = chiffre3g
                        calculseulinst1.chiffre4.Text = chiffre1d
                    Else
                        calculseulinst1.chiffre3.Text = chiffre1d
                        calculseulinst1.chiffre4.Text = chiffre3g
                    End If
                    calculseulinst1.signe2.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calculseulinst1.chiffre3.Text = chiffre3g
                        calculseulinst1.chiffre4.Text = chiffre1d
                    Else
                        calculseulinst1.chiffre3.Text = chiffre1d
                        calculseulinst1.chiffre4.Text = chiffre3g
                    End If
                    calculseulinst1.signe2.Text = ":"

                End If

            End If


            ' Row 3 is filled only when the neighbour above was found. It pairs chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then


                If operation = 1 Then

                    calculseulinst1.chiffre5.Text = chiffre4b
                    calculseulinst1.chiffre6.Text = chiffre1h
                    calculseulinst1.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        calculseulinst1.chiffre5.Text = chiffre4b
                        calculseulinst1.chiffre6.Text = chiffre1h
                    Else
                        calculseulinst1.chiffre5.Text = chiffre1h
                        calculseulinst1.chiffre6.Text = chiffre4b
                    End If

                    calculseulinst1.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseulinst1.chiffre5.Text = chiffre4b
                        calculseulinst1.chiffre6.Text = chiffre1h
                    Else
                        calculseulinst1.chiffre5.Text = chiffre1h
                        calculseulinst1.chiffre6.Text = chiffre4b
                    End If
                    calculseulinst1.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        calculseulinst1.chiffre5.Text = chiffre4b
                        calculseulinst1.chiffre6.Text = chiffre1h
                    Else
                        calculseulinst1.chiffre5.Text = chiffre1h
                        calculseulinst1.chiffre6.Text = chiffre4b
                    End If
                    calculseulinst1.signe3.Text = ":"

                End If
            End If

            ' A row without a neighbour shows "/" in both numbers and the result. Its result box
            ' is disabled, so it cannot be filled in.
            If trd1 = 0 Then


                calculseulinst1.chiffre3.Text = "/"
                calculseulinst1.chiffre4.Text = "/"
                calculseulinst1.resultat2.Text = "/"
                calculseulinst1.resultat2.Enabled = False

            End If

            If trh1 = 0 Then


                calculseulinst1.chiffre5.Text = "/"
                calculseulinst1.chiffre6.Text = "/"
                calculseulinst1.resultat3.Text = "/"
                calculseulinst1.resultat3.Enabled = False

            End If

            ' total is disabled only when rows 2 and 3 are both missing, which leaves row 1 alone.
            ' With at least one extra row it stays enabled.
            If ((trd1 = 0) And (trh1 = 0)) Then
                calculseulinst1.total.Text = "/"
                calculseulinst1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row gets the prefix in its two number labels:
            ' nombrechiffre 3 gives "3 x". Labels of missing rows are not touched.
            If chiffremultiple = 1 Then

                calculseulinst1.m1.Text = nombrechiffre & " x"
                calculseulinst1.m2.Text = nombrechiffre & " x"


                If trd1 = 1 Then
                    calculseulinst1.m3.Text = nombrechiffre & " x"
                    calculseulinst1.m4.Text = nombrechiffre & " x"
                End If


                If trh1 = 1 Then
                    calculseulinst1.m5.Text = nombrechiffre & " x"
                    calculseulinst1.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If


        ' Second placement, tried only when the first did not snap. A refusal in the first scan
        ' has already left the handler, so reaching here means no candidate was in reach. The
        ' piece snaps 30 to the left of a placed odd-indexed piece, and that piece's g edge is
        ' paired with chiffre1d.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle38_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The target point is (ctrl.Top, ctrl.Left - 30), with ±10
                                ' tolerance. Example: a placed piece at Top 200, Left 100 and a
                                ' drop at Top 195, Left 75 give -5 and 5, so the piece snaps to
                                ' Top 200, Left 70.
                                If ((triangle38_4.Top - ctrl.Top <= 10) And (triangle38_4.Top - ctrl.Top >= -10)) And
                                  ((triangle38_4.Left - (ctrl.Left - 30) <= 10) And (triangle38_4.Left - (ctrl.Left - 30) >= -10)) Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle38_4.Top = ctrl.Top
                                        triangle38_4.Left = ctrl.Left - 30
                                        triangle38_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this placement and is not
                                        ' cleared anywhere in this handler.
                                        gauche = 1
                                    Else

                                        ' Same immediate refusal as in the first placement. Later
                                        ' placements are not tried.
                                        triangle38_4.Top = triangle38_1.Top
                                        triangle38_4.Left = triangle38_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If


                    Next

                Next
            Next


            ' Second neighbour here is exactly 30 to the left at the same Top. Its d edge is
            ' tested against codes 3 or 4, and its number becomes chiffre3d, paired with chiffre1g
            ' on row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: with this piece snapped at Left 70, the neighbour
                                    ' must be at Left 40 on the same Top.
                                    If ((triangle38_4.Left - 30) = ctrl2.Left) And (triangle38_4.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else

                                            ' The snap has already disabled the piece, so the
                                            ' refusal re-enables it along with moving it back.
                                            triangle38_4.Top = triangle38_1.Top
                                            triangle38_4.Left = triangle38_1.Left
                                            triangle38_4.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If


                        Next

                    Next
                Next
            End If


            ' The neighbour above is found as in the first placement, 53 higher at the same Left,
            ' and its number goes to chiffre4b for row 3.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If ((triangle38_4.Top - 53) = ctrl3.Top) And (triangle38_4.Left = ctrl3.Left) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()

                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else

                                            triangle38_4.Top = triangle38_1.Top
                                            triangle38_4.Left = triangle38_1.Left
                                            triangle38_4.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If


                        Next

                    Next
                Next
            End If


            ' The overlap check runs again because this placement may have moved the piece to a
            ' new spot. It runs even when this placement did not snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle38_4.Top = ctrl4.Top) And (triangle38_4.Left = ctrl4.Left) And (Not (ctrl4.Name = "triangle38_4")) Then
                                    triangle38_4.Enabled = True
                                    triangle38_4.Top = triangle38_1.Top
                                    triangle38_4.Left = triangle38_1.Left
                                    triangle38_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This window mirrors the first one with the sides swapped: row 1 pairs chiffre2g with
            ' chiffre1d and row 2 pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then

                Dim calculseulinst2 = New calculseul

                calculseulinst2.Show()
                If operation = 1 Then

                    calculseulinst2.chiffre1.Text = chiffre2g
                    calculseulinst2.chiffre2.Text = chiffre1d
                    calculseulinst2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Larger first. chiffre2g 2 against chiffre1d 9 reads 9 - 2.
                    If chiffre2g > chiffre1d Then
                        calculseulinst2.chiffre1.Text = chiffre2g
                        calculseulinst2.chiffre2.Text = chiffre1d
                    Else
                        calculseulinst2.chiffre1.Text = chiffre1d
                        calculseulinst2.chiffre2.Text = chiffre2g
                    End If

                    calculseulinst2.signe1.Text = "-"


                ElseIf operation = 3 Then

                    ' Same random order as in the first window: a result of 1 puts the neighbour's
                    ' number first and 2 puts this piece's number first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseulinst2.chiffre1.Text = chiffre2g
                        calculseulinst2.chiffre2.Text = chiffre1d
                    Else
                        calculseulinst2.chiffre1.Text = chiffre1d
                        calculseulinst2.chiffre2.Text = chiffre2g
                    End If
                    calculseulinst2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calculseulinst2.chiffre1.Text = chiffre2g
                        calculseulinst2.chiffre2.Text = chiffre1d
                    Else
                        calculseulinst2.chiffre1.Text = chiffre1d
                        calculseulinst2.chiffre2.Text = chiffre2g
                    End If

                    calculseulinst2.signe1.Text = ":"

                End If

                ' Row 2 comes from the left-hand neighbour found after the snap.
                If trd2 = 1 Then

                    If operation = 1 Then

                        calculseulinst2.chiffre3.Text = chiffre3d
                        calculseulinst2.chiffre4.Text = chiffre1g
                        calculseulinst2.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculseulinst2.chiffre3.Text = chiffre3d
                            calculseulinst2.chiffre4.Text = chiffre1g
                        Else
                            calculseulinst2.chiffre3.Text = chiffre1g
                            calculseulinst2.chiffre4.Text = chiffre3d
                        End If

                        calculseulinst2.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseulinst2.chiffre3.Text = chiffre3d
                            calculseulinst2.chiffre4.Text = chiffre1g
                        Else
                            calculseulinst2.chiffre3.Text = chiffre1g
                            calculseulinst2.chiffre4.Text = chiffre3d
                        End If
                        calculseulinst2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculseulinst2.chiffre3.Text = chiffre3d
                            calculseulinst2.chiffre4.Text = chiffre1g
                        Else
                            calculseulinst2.chiffre3.Text = chiffre1g
                            calculseulinst2.chiffre4.Text = chiffre3d
                        End If
                        calculseulinst2.signe2.Text = ":"

                    End If

                End If

                ' Row 3 uses chiffre4b and chiffre1h exactly as in the first window.
                If trh2 = 1 Then


                    If operation = 1 Then

                        calculseulinst2.chiffre5.Text = chiffre4b
                        calculseulinst2.chiffre6.Text = chiffre1h
                        calculseulinst2.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            calculseulinst2.chiffre5.Text = chiffre4b
                            calculseulinst2.chiffre6.Text = chiffre1h
                        Else
                            calculseulinst2.chiffre5.Text = chiffre1h
                            calculseulinst2.chiffre6.Text = chiffre4b
                        End If

                        calculseulinst2.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseulinst2.chiffre5.Text = chiffre4b
                            calculseulinst2.chiffre6.Text = chiffre1h
                        Else
                            calculseulinst2.chiffre5.Text = chiffre1h
                            calculseulinst2.chiffre6.Text = chiffre4b
                        End If
                        calculseulinst2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            calculseulinst2.chiffre5.Text = chiffre4b
                            calculseulinst2.chiffre6.Text = chiffre1h
                        Else
                            calculseulinst2.chiffre5.Text = chiffre1h
                            calculseulinst2.chiffre6.Text = chiffre4b
                        End If
                        calculseulinst2.signe3.Text = ":"

                    End If
                End If


                ' Missing rows are blanked the same way as in the first window.
                If trd2 = 0 Then


                    calculseulinst2.chiffre3.Text = "/"
                    calculseulinst2.chiffre4.Text = "/"
                    calculseulinst2.resultat2.Text = "/"
                    calculseulinst2.resultat2.Enabled = False

                End If

                If trh2 = 0 Then


                    calculseulinst2.chiffre5.Text = "/"
                    calculseulinst2.chiffre6.Text = "/"
                    calculseulinst2.resultat3.Text = "/"
                    calculseulinst2.resultat3.Enabled = False

                End If

                ' total is disabled only when both extra rows are missing.
                If (trd2 = 0) And (trh2 = 0) Then
                    calculseulinst2.total.Text = "/"
                    calculseulinst2.total.Enabled = False
                End If

                ' The prefix is written only to labels of rows that hold numbers, as in the first
                ' window.
                If chiffremultiple = 1 Then

                    calculseulinst2.m1.Text = nombrechiffre & " x"
                    calculseulinst2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calculseulinst2.m3.Text = nombrechiffre & " x"
                        calculseulinst2.m4.Text = nombrechiffre & " x"
                    End If


                    If trh2 = 1 Then
                        calculseulinst2.m5.Text = nombrechiffre & " x"
                        calculseulinst2.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If


        ' Third placement, tried only when neither side placement snapped. The piece snaps 53
        ' below a placed odd-indexed piece at the same Left, and that piece's b edge is paired
        ' with chiffre1h.
        If (trg1 = 0) And (trg2 = 0) Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle38_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The target point is (ctrl.Top + 53, ctrl.Left), tested as Top -
                                ' ctrl.Top - 53 within ±10. Example: a placed piece at Top 200,
                                ' Left 100 and a drop at Top 250, Left 104 give -3 and 4, so the
                                ' piece snaps to Top 253, Left 100.
                                If ((triangle38_4.Top - ctrl.Top - 53 <= 10) And (triangle38_4.Top - ctrl.Top - 53 >= -10)) And
                                  ((triangle38_4.Left - ctrl.Left <= 10) And (triangle38_4.Left - ctrl.Left >= -10)) Then

                                    ' A b edge is accepted with code 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle38_4.Top = ctrl.Top + 53
                                        triangle38_4.Left = ctrl.Left
                                        triangle38_4.Enabled = False
                                        trg3 = 1
                                    Else

                                        ' As in the other placements, a wrong code within reach
                                        ' refuses the drop and leaves the handler.
                                        triangle38_4.Top = triangle38_1.Top
                                        triangle38_4.Left = triangle38_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If


                    Next

                Next
            Next

            ' Side neighbours after snapping below: a piece exactly 30 to the left sets trd3. Its
            ' d edge is tested against codes 3 or 4, and its number goes to chiffre3d for row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If ((triangle38_4.Left - 30) = ctrl2.Left) And (triangle38_4.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else

                                            triangle38_4.Top = triangle38_1.Top
                                            triangle38_4.Left = triangle38_1.Left
                                            triangle38_4.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If


                        Next

                    Next
                Next
            End If

            ' A piece exactly 30 to the right sets trh3. Its g edge is tested against codes 1 or
            ' 4. Unlike the other placements, row 3 here holds the right-hand pair chiffre4g and
            ' chiffre1d, because the edge above is already used by row 1.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If ((triangle38_4.Left + 30) = ctrl3.Left) And (triangle38_4.Top = ctrl3.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()

                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else

                                            triangle38_4.Top = triangle38_1.Top
                                            triangle38_4.Left = triangle38_1.Left
                                            triangle38_4.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If


                        Next

                    Next
                Next
            End If


            ' Final overlap check for the third placement, with the same rule and exit as before.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle38_4.Top = ctrl4.Top) And (triangle38_4.Left = ctrl4.Left) And (Not (ctrl4.Name = "triangle38_4")) Then
                                    triangle38_4.Enabled = True
                                    triangle38_4.Top = triangle38_1.Top
                                    triangle38_4.Left = triangle38_1.Left
                                    triangle38_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Row 1 of this window pairs chiffre2b, from the piece above, with chiffre1h.
            If trg3 = 1 Then
                Dim calculseulinst3 = New calculseul

                calculseulinst3.Show()
                If operation = 1 Then
                    calculseulinst3.chiffre1.Text = chiffre2b
                    calculseulinst3.chiffre2.Text = chiffre1h
                    calculseulinst3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseulinst3.chiffre1.Text = chiffre2b
                        calculseulinst3.chiffre2.Text = chiffre1h
                    Else
                        calculseulinst3.chiffre1.Text = chiffre1h
                        calculseulinst3.chiffre2.Text = chiffre2b
                    End If

                    calculseulinst3.signe1.Text = "-"


                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseulinst3.chiffre1.Text = chiffre2b
                        calculseulinst3.chiffre2.Text = chiffre1h
                    Else
                        calculseulinst3.chiffre1.Text = chiffre1h
                        calculseulinst3.chiffre2.Text = chiffre2b
                    End If
                    calculseulinst3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        calculseulinst3.chiffre1.Text = chiffre2b
                        calculseulinst3.chiffre2.Text = chiffre1h
                    Else
                        calculseulinst3.chiffre1.Text = chiffre1h
                        calculseulinst3.chiffre2.Text = chiffre2b
                    End If

                    calculseulinst3.signe1.Text = ":"

                End If

                ' Row 2 holds the left-hand neighbour's chiffre3d against chiffre1g.
                If trd3 = 1 Then

                    If operation = 1 Then

                        calculseulinst3.chiffre3.Text = chiffre3d
                        calculseulinst3.chiffre4.Text = chiffre1g
                        calculseulinst3.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculseulinst3.chiffre3.Text = chiffre3d
                            calculseulinst3.chiffre4.Text = chiffre1g
                        Else
                            calculseulinst3.chiffre3.Text = chiffre1g
                            calculseulinst3.chiffre4.Text = chiffre3d
                        End If

                        calculseulinst3.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseulinst3.chiffre3.Text = chiffre3d
                            calculseulinst3.chiffre4.Text = chiffre1g
                        Else
                            calculseulinst3.chiffre3.Text = chiffre1g
                            calculseulinst3.chiffre4.Text = chiffre3d
                        End If
                        calculseulinst3.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculseulinst3.chiffre3.Text = chiffre3d
                            calculseulinst3.chiffre4.Text = chiffre1g
                        Else
                            calculseulinst3.chiffre3.Text = chiffre1g
                            calculseulinst3.chiffre4.Text = chiffre3d
                        End If
                        calculseulinst3.signe2.Text = ":"

                    End If

                End If

                ' Row 3 holds the right-hand neighbour's chiffre4g against chiffre1d.
                If trh3 = 1 Then

                    If operation = 1 Then

                        calculseulinst3.chiffre5.Text = chiffre4g
                        calculseulinst3.chiffre6.Text = chiffre1d
                        calculseulinst3.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        ' Larger first. chiffre4g 5 against chiffre1d 9 reads 9 - 5.
                        If chiffre4g > chiffre1d Then
                            calculseulinst3.chiffre5.Text = chiffre4g
                            calculseulinst3.chiffre6.Text = chiffre1d
                        Else
                            calculseulinst3.chiffre5.Text = chiffre1d
                            calculseulinst3.chiffre6.Text = chiffre4g
                        End If

                        calculseulinst3.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseulinst3.chiffre5.Text = chiffre4g
                            calculseulinst3.chiffre6.Text = chiffre1d
                        Else
                            calculseulinst3.chiffre5.Text = chiffre1d
                            calculseulinst3.chiffre6.Text = chiffre4g
                        End If
                        calculseulinst3.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            calculseulinst3.chiffre5.Text = chiffre4g
                            calculseulinst3.chiffre6.Text = chiffre1d
                        Else
                            calculseulinst3.chiffre5.Text = chiffre1d
                            calculseulinst3.chiffre6.Text = chiffre4g
                        End If
                        calculseulinst3.signe3.Text = ":"

                    End If
                End If

                ' Rows without a neighbour are blanked and their result boxes disabled, as in the
                ' other windows.
                If trd3 = 0 Then


                    calculseulinst3.chiffre3.Text = "/"
                    calculseulinst3.chiffre4.Text = "/"
                    calculseulinst3.resultat2.Text = "/"
                    calculseulinst3.resultat2.Enabled = False

                End If

                If trh3 = 0 Then


                    calculseulinst3.chiffre5.Text = "/"
                    calculseulinst3.chiffre6.Text = "/"
                    calculseulinst3.resultat3.Text = "/"
                    calculseulinst3.resultat3.Enabled = False

                End If

                ' total is disabled only when neither side neighbour was found.
                If (trd3 = 0) And (trh3 = 0) Then
                    calculseulinst3.total.Text = "/"
                    calculseulinst3.total.Enabled = False
                End If


                ' The prefix goes only to labels of filled rows.
                If chiffremultiple = 1 Then

                    calculseulinst3.m1.Text = nombrechiffre & " x"
                    calculseulinst3.m2.Text = nombrechiffre & " x"


                    If trd3 = 1 Then
                        calculseulinst3.m3.Text = nombrechiffre & " x"
                        calculseulinst3.m4.Text = nombrechiffre & " x"
                    End If


                    If trh3 = 1 Then
                        calculseulinst3.m5.Text = nombrechiffre & " x"
                        calculseulinst3.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If


        ' No placement snapped, including every drop below the height limit: the piece returns to
        ' triangle38_1's position. Enabled is not changed on this path.
        If (trg1 = 0) And (trg2 = 0) And (trg3 = 0) Then
            triangle38_4.Top = triangle38_1.Top
            triangle38_4.Left = triangle38_1.Left
        End If


        ' The counter rises only when the handler reaches its end after a snap. Every refusal and
        ' overlap exits earlier, so those drops are not counted. compteur shows the running total.
        If ((trg1 = 1) Or (trg2 = 1) Or (trg3 = 1)) Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
