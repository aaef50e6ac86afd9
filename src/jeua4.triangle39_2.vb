' Handles the drop of a draggable triangle piece on a board panel. It tries to snap the piece next
' to a triangle that is already placed, then checks that the touching sides carry compatible
' colour codes. When a snap succeeds, it opens a calculseul form filled with arithmetic rows built
' from the numbers on the touching sides. Three attachments are tried in order: to the right of a
' placed piece, to its left, then beneath it, and each later one runs only when the earlier ones
' snapped nothing. A placed piece is marked by Enabled = False, and triangle39_1's position is the
' home spot the piece returns to whenever a check fails. Codes and numbers pass through shared
' fields: couleur1 and chiffre are set just before couleur_triangle and chiffrage are called, and
' couleur, chiffreg, chiffred or chiffreb are read right after.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every Exit Sub below returns before the counter update at the end, so compteur only rises
    ''' for a drop that snaps and passes all of its side checks.
    ''' </summary>
    Private Sub triangle39_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle39_2.MouseUpEvent
        ' The right button swaps in triangle39_3 and brings it forward. The right-button branch
        ' exits, so the placement checks below do not run on triangle39_2.
        If e.button = 2 Then
            triangle39_2.Visible = False
            triangle39_3.Visible = True
            triangle39_3.BringToFront()
            Exit Sub
        End If
        ' Button 1 is the left button; only it clears _mouseDown, so any other non-right button
        ' still runs the placement checks with that flag unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Each tr flag records one accepted contact for this drop: trg* marks the snapping side,
        ' trd* and trh* the two extra sides checked after it, and the digit names the attempt (1
        ' right of an anchor, 2 left of it, 3 below it). All start at 0 so a previous drop cannot
        ' leak into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers on this piece's sides, each paired with a neighbour's number
        ' in an exercise row. chiffre1g goes against a piece on the left, chiffre1d against one on
        ' the right, and chiffre1h against one above, in every attempt.
        chiffre1g = 3
        chiffre1d = 9
        chiffre1h = 6
        'comparaison triangle avec les triangles gauche
        For a = 1 To 61
            ' Candidate names are triangle<1..61>_<1,3,5>, so only odd-suffixed pieces can act as
            ' anchors or neighbours; a name with no matching control is simply never hit.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Every candidate name is compared with every child of Panel1, so one pass costs
                ' 183 names times the number of controls.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as board pieces. The drop also counts only
                        ' if the piece's Top is above socle1.Top minus triangle1_1.Height; with
                        ' socle1.Top at 500 and a height of 53, Top must be under 447.
                        If ctrl.Enabled = False And triangle39_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 strips the leading "triangle", so
                            ' "triangle12_3" gives "12_3" and couleur1 becomes "coul12_3d". Suffix
                            ' d is used whenever the neighbour lies to the right of the piece
                            ' being read, g when it lies to the left, and b when it lies below.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window is 10 pixels on each axis around the spot 30 pixels
                            ' right of the anchor, at the anchor's Top. With the anchor at Left
                            ' 200, drops from 220 to 240 match; 236 snaps to 230, while 245 is 15
                            ' off and is ignored.
                            If triangle39_2.Top - ctrl.Top <= 10 And triangle39_2.Top - ctrl.Top >= -10 And triangle39_2.Left - (ctrl.Left + 30) <= 10 And triangle39_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d side accepts codes 2 and 4; elsewhere a b side accepts 1 or
                                ' 4 and a g side 3 or 4, so 4 passes on every side.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre is set just before the call and chiffred is read
                                    ' right after, matching the d suffix placed on chiffre.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping copies the anchor's Top and its Left plus 30,
                                    ' putting the piece exactly on the offsets the follow-up
                                    ' checks compare against.
                                    triangle39_2.Top = ctrl.Top
                                    triangle39_2.Left = ctrl.Left + 30
                                    ' Disabling is the placed marker that the searches in this
                                    ' handler rely on to recognise board pieces.
                                    triangle39_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A near anchor with an incompatible code sends the piece home
                                    ' and ends the handler, so the left and below attempts are
                                    ' never tried for this drop.
                                    triangle39_2.Top = triangle39_1.Top
                                    triangle39_2.Left = triangle39_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece snapped right of an anchor, the follow-ups test a piece exactly 30 pixels
        ' further right (trd1) and one exactly 53 pixels above (trh1). Unlike the snap, these
        ' comparisons have no tolerance, so a neighbour one pixel off is ignored.
        If trg1 = 1 Then
            'comparaison avec les en bas avec changement de couleur
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The right-hand neighbour faces this piece with its g side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle39_2.Left + 30 = ctrl2.Left And triangle39_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour does not move the piece; it only supplies
                                        ' the number for row two of the form.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' The piece was already snapped and disabled at this
                                        ' point, so a mismatch must re-enable it as well as send
                                        ' it home; otherwise it would stay disabled.
                                        triangle39_2.Top = triangle39_1.Top
                                        triangle39_2.Left = triangle39_1.Left
                                        triangle39_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        If trg1 = 1 Then
            'comparaison avec les triangles haut changement de couleurs
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' 53 pixels is the vertical step used for the neighbour above, at
                                ' the same Left.
                                If triangle39_2.Top - 53 = ctrl3.Top And triangle39_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is also written by the left attachment, which
                                        ' uses the same upper-neighbour check.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle39_2.Top = triangle39_1.Top
                                        triangle39_2.Left = triangle39_1.Left
                                        triangle39_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'reactivation du triangle s'il revient sur un triangle
        For h = 1 To 61
            ' Suffixes 2, 4 and 6 are scanned here, a separate set from the odd-suffixed anchors.
            ' This scan runs whether or not a snap happened.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' A disabled piece at exactly the same Top and Left means the drop
                            ' landed on a placed piece. The piece then goes home and the handler
                            ' exits before any form opens or the counter moves. The name check
                            ' skips triangle39_2 itself, which has suffix 2 and may have just been
                            ' disabled at this spot.
                            If triangle39_2.Top = ctrl4.Top And triangle39_2.Left = ctrl4.Left And ctrl4.Name <> "triangle39_2" Then
                                triangle39_2.Enabled = True
                                triangle39_2.Top = triangle39_1.Top
                                triangle39_2.Left = triangle39_1.Left
                                triangle39_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' One calculseul form is created and shown per successful drop, and its labels are filled
        ' after Show.
        If trg1 = 1 Then
            'génère le calc
            Dim calc As New calculseul
            calc.Show()

            ' operation picks the sign used on every row. Row one pairs the anchor's chiffre2d
            ' with this piece's chiffre1g.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction lists the larger value first so the difference is not negative. With
                ' chiffre2d 5 and chiffre1g 3 the row reads 5 - 3; on a tie the else branch lists
                ' chiffre1g first, which gives the same numbers.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds before Rnd is drawn.
                Randomize()
                ' Rnd is in [0, 1), so 2 * Rnd() + 1 is in [1, 3) and Int yields 1 or 2. Rnd 0.7
                ' gives 2.4, then 2, which lists this piece's number first; only the operand order
                ' of the product is random.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the operands larger first, the same way as subtraction.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"
            End If
            ' Row two appears only if the right-hand neighbour matched. It pairs that neighbour's
            ' chiffre3g with chiffre1d under the same sign and ordering rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ":"
                End If
            End If
            ' Row three pairs the upper neighbour's chiffre4b with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4b
                    calc.chiffre6.Text = chiffre1h
                    calc.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = ":"
                End If
            End If
            ' A side with no neighbour shows "/" in both operands and the answer box, and that
            ' answer box is disabled.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If
            ' With both extra rows absent the total box is disabled too, leaving only row one to
            ' answer.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If
            ' With chiffremultiple at 1, each filled row gets a multiplier label, so nombrechiffre
            ' 2 gives "2 x". m3 to m6 are left unset when their row is absent.
            If chiffremultiple = 1 Then
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        'fin
        If trg1 = 0 Then
            'comparaison triangle avec les triangles droit
            For a = 1 To 61
                ' This attempt runs only when no right-of-anchor snap happened. The piece is
                ' tested as sitting to the left of an anchor, whose g side is compared against
                ' codes 3 and 4.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle39_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is centred 30 pixels left of the anchor. An anchor at
                                ' Left 200 accepts drops from 160 to 180 and snaps the piece to
                                ' 170.
                                If triangle39_2.Top - ctrl.Top <= 10 And triangle39_2.Top - ctrl.Top >= -10 And triangle39_2.Left - (ctrl.Left - 30) <= 10 And triangle39_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle39_2.Top = ctrl.Top
                                        triangle39_2.Left = ctrl.Left - 30
                                        triangle39_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle39_2.Top = triangle39_1.Top
                                        ' A near anchor with a wrong code ends the handler here,
                                        ' so the below attempt is skipped.
                                        triangle39_2.Left = triangle39_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The follow-ups for the left attachment check two sides. A piece exactly 30 pixels to
            ' the left must show code 2 or 4 on its d side (trd2), and one exactly 53 pixels above
            ' must show 1 or 4 on its b side (trh2).
            If trg2 = 1 Then
                'comparaison avec les en bas avec changement de couleur
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle39_2.Left - 30 = ctrl2.Left And triangle39_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' As in the first attempt, the snapped piece is
                                            ' re-enabled before it goes home.
                                            triangle39_2.Top = triangle39_1.Top
                                            triangle39_2.Left = triangle39_1.Left
                                            triangle39_2.Enabled = True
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
                'comparaison avec les triangles haut changement de couleurs
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle39_2.Top - 53 = ctrl3.Top And triangle39_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle39_2.Top = triangle39_1.Top
                                            triangle39_2.Left = triangle39_1.Left
                                            triangle39_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'reactivation du triangle s'il revient sur un triangle
            For h = 1 To 61
                ' This is the same overlap check as in the first attempt, placed before the form
                ' is built so that a drop landing on a placed piece opens nothing.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_2.Top = ctrl4.Top And triangle39_2.Left = ctrl4.Left And ctrl4.Name <> "triangle39_2" Then
                                    triangle39_2.Enabled = True
                                    triangle39_2.Top = triangle39_1.Top
                                    triangle39_2.Left = triangle39_1.Left
                                    triangle39_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg2 = 1 Then
                'génère le calc
                Dim calc As New calculseul
                calc.Show()

                ' Row one pairs the right-hand anchor's chiffre2g with this piece's chiffre1d.
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = ":"
                End If
                ' Row two pairs the left neighbour's chiffre3d with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If
                ' Row three pairs the upper neighbour's chiffre4b with chiffre1h, the same pairing
                ' the first attempt uses.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are shown as "/" and disabled, exactly as in the first attempt.
                If trd2 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'fin
        If trg1 = 0 And trg2 = 0 Then
            'comparaison triangle avec les triangles bas
            For a = 1 To 61
                ' This attempt runs only when neither side attachment snapped. The piece is tested
                ' as hanging directly beneath an anchor, using the anchor's b side.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle39_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target is 53 pixels below the anchor at the same Left,
                                ' within 10 pixels. An anchor at Top 100 and Left 200 accepts Tops
                                ' 143 to 163 and Lefts 190 to 210, and snaps the piece to Top 153,
                                ' Left 200.
                                If triangle39_2.Top - ctrl.Top - 53 <= 10 And triangle39_2.Top - ctrl.Top - 53 >= -10 And triangle39_2.Left - ctrl.Left <= 10 And triangle39_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle39_2.Top = ctrl.Top + 53
                                        triangle39_2.Left = ctrl.Left
                                        triangle39_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A wrong code on the anchor above sends the piece home;
                                        ' since no attempt remains, nothing else runs.
                                        triangle39_2.Top = triangle39_1.Top
                                        triangle39_2.Left = triangle39_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Below an anchor, the extra sides are a piece exactly 30 pixels to the left (its d
            ' side, trd3) and one exactly 30 pixels to the right (its g side, trh3). No upper
            ' neighbour is checked, since the anchor sits directly above.
            If trg3 = 1 Then
                'comparaison avec les en bas avec changement de couleur
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle39_2.Left - 30 = ctrl2.Left And triangle39_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is shared with the left attachment, which
                                            ' writes it in the same way.
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle39_2.Top = triangle39_1.Top
                                            triangle39_2.Left = triangle39_1.Left
                                            triangle39_2.Enabled = True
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
                'comparaison avec les triangles gauche changement de couleurs
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The right-hand neighbour faces this piece with its g side,
                                    ' so codes 3 and 4 are accepted.
                                    If triangle39_2.Left + 30 = ctrl3.Left And triangle39_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' Here row three uses the right neighbour's chiffre4g
                                            ' rather than an upper neighbour's chiffre4b.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle39_2.Top = triangle39_1.Top
                                            triangle39_2.Left = triangle39_1.Left
                                            triangle39_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'reactivation du triangle s'il revient sur un triangle
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' Same overlap check as in the other attempts, with the same
                                ' self-exclusion by name.
                                If triangle39_2.Top = ctrl4.Top And triangle39_2.Left = ctrl4.Left And ctrl4.Name <> "triangle39_2" Then
                                    triangle39_2.Enabled = True
                                    triangle39_2.Top = triangle39_1.Top
                                    triangle39_2.Left = triangle39_1.Left
                                    triangle39_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                'génère le calc
                Dim calc As New calculseul
                calc.Show()

                ' Row one pairs the upper anchor's chiffre2b with this piece's chiffre1h.
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2b
                    calc.chiffre2.Text = chiffre1h
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = ":"
                End If
                ' Row two pairs the left neighbour's chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If
                ' Row three pairs the right neighbour's chiffre4g with chiffre1d, using the same
                ' larger-first and random-order rules.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4g
                        calc.chiffre6.Text = chiffre1d
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = ":"
                    End If
                End If
                ' Absent rows are filled with "/" and their answer boxes disabled; the total is
                ' disabled only when both are absent.
                If trd3 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If
                ' Multiplier labels follow the same rule: rows one and two of the display always
                ' get one, and the others only when matched.
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'fin
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            'si aucune possibilité de contrat replace la pioche
            triangle39_2.Top = triangle39_1.Top
            ' No attempt snapped, so the piece returns home. It was never disabled on this path,
            ' so Enabled needs no reset.
            triangle39_2.Left = triangle39_1.Left
        End If
        'compte le nombre de triangle posé
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' This is reached only when no exit fired, so each counted drop is one that snapped
            ' and opened a form; compteur shows the running total.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
