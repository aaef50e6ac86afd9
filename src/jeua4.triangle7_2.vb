' Handles the mouse-button release on the draggable piece triangle7_2 on Panel1. The piece is
' docked beside or below an already placed piece when the touching sides carry accepted colour
' codes. Each accepted dock opens a calculseul dialog with an arithmetic exercise built from the
' numbers on the touching sides. Placed pieces are recognised only by Enabled = False, and three
' docking attempts run in a fixed order: to the right of a neighbour, to its left, then below it,
' each running only if the earlier ones did not dock. The helpers couleur_triangle and chiffrage
' get their input through couleur1 and chiffre, and their output is read back from couleur and
' from chiffred, chiffreg or chiffreb, so each call must follow the assignment it depends on.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The scans below treat a disabled control as a placed piece. So a successful snap disables
    ''' triangle7_2, and every rejection after a snap enables it again.
    ''' </summary>
    Private Sub triangle7_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle7_2.MouseUpEvent
        ' A right click swaps in triangle7_3 at the front of the z-order. The rest of the handler
        ' does not run for triangle7_2.
        If e.button = 2 Then
            ' Because the swap exits before any reset or scan, a right click never docks, opens no
            ' dialog and leaves the counter alone. triangle7_2 is hidden at its current position.
            triangle7_2.Visible = False
            triangle7_3.Visible = True
            triangle7_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A release of any other button except the right
        ' one still runs all the docking logic, with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are reset on every release because the blocks below choose what runs from
        ' them. trg1, trg2 and trg3 record a dock to the right of, to the left of, or below a
        ' neighbour. The matching trd and trh flags record whether the second and third touching
        ' sides were found after that dock.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the numbers on triangle7_2's own three sides. Each is paired in the dialog
        ' with the number read from the side it touches; for example, after a dock to the right of
        ' a neighbour, chiffre1g (2) is paired with that neighbour's d number.
        chiffre1g = 2
        chiffre1d = 5
        chiffre1h = 3

        'definition du triangle le plus proche triangle1_1

        'initialisation de triangle sur la ligne de départ degauche à gauche
        For a = 1 To 61
            ' Step 2 limits this scan to the odd suffixes 1, 3 and 5, so with the outer loop it
            ' tries 61 x 3 = 183 names, and each name walks all of Panel1.Controls. Even-suffixed
            ' pieces, triangle7_2 among them, are never docking targets.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Only direct children of Panel1 can match, because the walk covers
                ' Panel1.Controls alone.
                For Each ctrl In Panel1.Controls
                    'recherche du triangle ou se situe la bille
                    If ctrl.Name = triangle Then

                        ' A candidate must already be placed (disabled), and triangle7_2 must sit
                        ' higher than one triangle1_1 height above socle1's top. All three
                        ' attempts use this same test, so a piece dropped lower cannot dock at
                        ' all.
                        If ctrl.Enabled = False And triangle7_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of the word triangle, so
                            ' triangle12_3 gives coul12_3d. couleur is evaluated for every
                            ' disabled candidate, whether or not it is near.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            'l'une des 4 couleur est-elle proche de la bille
                            If triangle7_2.Top - ctrl.Top <= 10 And triangle7_2.Top - ctrl.Top >= -10 And triangle7_2.Left - (ctrl.Left + 30) <= 10 And triangle7_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' The candidate's d side must show colour 1 or 4. In this handler
                                ' 4 passes every side test, while 1 passes only on d sides, 3 only
                                ' on g sides and 2 only on b sides.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage gets the same coul name through chiffre, and its
                                    ' result is read from chiffred straight after the call.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping onto the candidate's exact spot lets the follow-up
                                    ' scans use exact equality; the example above ends at Left
                                    ' 130, Top 200. The loops keep running, so later candidates
                                    ' are still checked against the snapped position.
                                    triangle7_2.Top = ctrl.Top
                                    triangle7_2.Left = ctrl.Left + 30
                                    ' Disabling marks triangle7_2 as placed for these scans. That
                                    ' is why the overlap check further down must exclude its own
                                    ' name.
                                    triangle7_2.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A touching candidate with the wrong colour ends the handler.
                                    ' The piece stays where it was dropped and stays enabled, no
                                    ' dialog opens, the counter is unchanged and the return to
                                    ' triangle7_1 is skipped.
                                    triangle7_2.Top = triangle7_2.Top
                                    triangle7_2.Left = triangle7_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This looks for the second touching side after a dock to the right: a placed piece
        ' exactly 30 pixels further right at the same Top. Finding none leaves trd1 at 0, and the
        ' dock still counts.
        If trg1 = 1 Then
            'definition du triangle le plus proche triangle1_2

            'initialisation de triangle sur la ligne de départ degauche à gauche
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        'recherche du triangle ou se situe la bille
                        If ctrl2.Name = triangle2 Then

                            ' No height test is made here; exact equality is enough because the
                            ' piece was already snapped.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                'l'une des 4 couleur est-elle proche de la bille
                                If triangle7_2.Left + 30 = ctrl2.Left And triangle7_2.Top = ctrl2.Top Then
                                    ' The right-hand piece's g side faces triangle7_2's d side and
                                    ' must show colour 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the neighbour number of row 2, paired
                                        ' with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A wrong colour rejects the whole dock. triangle7_2 is
                                        ' enabled again so it can be dragged, but it keeps its
                                        ' snapped position, and no dialog or count follows.
                                        triangle7_2.Top = triangle7_2.Top
                                        triangle7_2.Left = triangle7_2.Left
                                        triangle7_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This looks for the third touching side: a placed piece exactly 53 pixels higher at the
        ' same Left, whose b side must show colour 2 or 4. This handler uses 53 as the vertical
        ' offset for pieces above or below, and 30 as the horizontal one.
        If trg1 = 1 Then
            'definition du triangle le plus proche triangle2_1
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        'recherche du triangle ou se situe la bille
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                'l'une des 4 couleur est-elle proche de la bille
                                If triangle7_2.Top - 53 = ctrl3.Top And triangle7_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is also written by the second attempt. Only
                                        ' one attempt can dock per release, so the two never mix
                                        ' within one dialog.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle7_2.Top = triangle7_2.Top
                                        triangle7_2.Left = triangle7_2.Left
                                        ' This is the same rejection as for the right-hand side:
                                        ' the piece is enabled again and left at its snapped spot.
                                        triangle7_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'definition du triangle le plus proche triangle2_3
        'initialisation de triangle sur la ligne de départ degauche à gauche
        For h = 1 To 61
            ' This overlap check covers the even suffixes 2, 4 and 6 and runs whether or not the
            ' first attempt docked. Any placed piece at exactly triangle7_2's Top and Left refuses
            ' the drop.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    'recherche du triangle ou se situe la bille

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' triangle7_2 is itself in this name range and is disabled after a
                            ' snap. Without the name test, every successful dock would be refused
                            ' here.
                            If triangle7_2.Top = ctrl4.Top And triangle7_2.Left = ctrl4.Left And ctrl4.Name <> "triangle7_2" Then
                                ' Refusal enables the piece again where it stands. When no attempt
                                ' had docked yet, it also skips the later attempts and the return
                                ' to triangle7_1.
                                triangle7_2.Enabled = True
                                triangle7_2.Top = triangle7_2.Top
                                triangle7_2.Left = triangle7_2.Left
                                triangle7_2.Enabled = True
                                Exit Sub

                            End If
                        End If

                    End If

                Next

            Next
        Next

        ' This builds the exercise for a dock to the right of a neighbour. Row 1 is that
        ' neighbour's d number with chiffre1g, row 2 is the right-hand piece's g number with
        ' chiffre1d, and row 3 is the upper piece's b number with chiffre1h.
        If trg1 = 1 Then
            ' A new calculseul is created and shown modelessly on every accepted dock, so several
            ' exercise windows can be open at once. Show returns at once, and the fields are
            ' filled after that.
            Dim mydialog9 As New calculseul
            mydialog9.Show()

            ' operation picks the sign: 1 gives '+', 2 gives '-', 3 gives 'x' and 4 gives ':'. Any
            ' other value leaves the operands and sign of row 1 as calculseul created them.
            If operation = 1 Then
                mydialog9.chiffre1.Text = chiffre2d
                mydialog9.chiffre2.Text = chiffre1g
                mydialog9.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger operand first. For example, chiffre2d = 7 gives 7 -
                ' 2 and chiffre2d = 1 gives 2 - 1; on equal values the order makes no difference.
                If chiffre2d > chiffre1g Then
                    mydialog9.chiffre1.Text = chiffre2d
                    mydialog9.chiffre2.Text = chiffre1g
                Else
                    mydialog9.chiffre1.Text = chiffre1g
                    mydialog9.chiffre2.Text = chiffre2d
                End If

                mydialog9.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. 2 * Rnd() + 1 lies in [1, 3), so Int
                ' gives 1 or 2 with equal odds, and 2 swaps the order of the factors on screen.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    mydialog9.chiffre1.Text = chiffre2d
                    mydialog9.chiffre2.Text = chiffre1g
                Else
                    mydialog9.chiffre1.Text = chiffre1g
                    mydialog9.chiffre2.Text = chiffre2d
                End If

                mydialog9.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands like subtraction, larger first.
                If chiffre2d > chiffre1g Then
                    mydialog9.chiffre1.Text = chiffre2d
                    mydialog9.chiffre2.Text = chiffre1g
                Else
                    mydialog9.chiffre1.Text = chiffre1g
                    mydialog9.chiffre2.Text = chiffre2d
                End If
                mydialog9.signe1.Text = ":"
            End If


            ' Row 2 is filled only when the right-hand side was found. It uses the same
            ' per-operation ordering as row 1, with chiffre3g and chiffre1d (5).
            If trd1 = 1 Then

                If operation = 1 Then
                    mydialog9.chiffre3.Text = chiffre3g
                    mydialog9.chiffre4.Text = chiffre1d
                    mydialog9.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        mydialog9.chiffre3.Text = chiffre3g
                        mydialog9.chiffre4.Text = chiffre1d
                    Else
                        mydialog9.chiffre3.Text = chiffre1d
                        mydialog9.chiffre4.Text = chiffre3g
                    End If
                    mydialog9.signe2.Text = "-"

                ElseIf operation = 3 Then
                    ' Each row draws its own random order, so the rows of one exercise can differ.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        mydialog9.chiffre3.Text = chiffre3g
                        mydialog9.chiffre4.Text = chiffre1d
                    Else
                        mydialog9.chiffre3.Text = chiffre1d
                        mydialog9.chiffre4.Text = chiffre3g
                    End If

                    mydialog9.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        mydialog9.chiffre3.Text = chiffre3g
                        mydialog9.chiffre4.Text = chiffre1d
                    Else
                        mydialog9.chiffre3.Text = chiffre1d
                        mydialog9.chiffre4.Text = chiffre3g
                    End If
                    mydialog9.signe2.Text = ":"
                End If
            End If


            ' Row 3 follows the same rules, with the upper piece's chiffre4b and chiffre1h (3).
            If trh1 = 1 Then

                If operation = 1 Then
                    mydialog9.chiffre5.Text = chiffre4b
                    mydialog9.chiffre6.Text = chiffre1h
                    mydialog9.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        mydialog9.chiffre5.Text = chiffre4b
                        mydialog9.chiffre6.Text = chiffre1h
                    Else
                        mydialog9.chiffre5.Text = chiffre1h
                        mydialog9.chiffre6.Text = chiffre4b
                    End If

                    mydialog9.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        mydialog9.chiffre5.Text = chiffre4b
                        mydialog9.chiffre6.Text = chiffre1h
                    Else
                        mydialog9.chiffre5.Text = chiffre1h
                        mydialog9.chiffre6.Text = chiffre4b
                    End If


                    mydialog9.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        mydialog9.chiffre5.Text = chiffre4b
                        mydialog9.chiffre6.Text = chiffre1h
                    Else
                        mydialog9.chiffre5.Text = chiffre1h
                        mydialog9.chiffre6.Text = chiffre4b
                    End If
                    mydialog9.signe3.Text = ":"
                End If
            End If

            ' Missing rows are blanked with '/' and their result box is disabled, so only rows
            ' with a real neighbour can be answered.
            If trd1 = 0 Then
                mydialog9.chiffre3.Text = "/"
                mydialog9.chiffre4.Text = "/"
                mydialog9.resultat2.Text = "/"
                mydialog9.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                mydialog9.chiffre5.Text = "/"
                mydialog9.chiffre6.Text = "/"
                mydialog9.resultat3.Text = "/"
                mydialog9.resultat3.Enabled = False
            End If

            ' When row 1 is the only row, the total box is blanked and disabled too.
            If trd1 = 0 And trh1 = 0 Then
                mydialog9.total.Text = "/"
                mydialog9.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the number labels of each present row show nombrechiffre
            ' followed by ' x'. m1 and m2 are set every time, because row 1 exists whenever this
            ' dialog is built.
            If chiffremultiple = 1 Then
                mydialog9.m1.Text = nombrechiffre & " x"
                mydialog9.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    mydialog9.m3.Text = nombrechiffre & " x"
                    mydialog9.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    mydialog9.m5.Text = nombrechiffre & " x"
                    mydialog9.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        ' The second docking attempt runs only when the first did not dock. The piece must be
        ' within 10 pixels of the spot 30 pixels left of a placed odd-suffixed candidate, under
        ' the same height test.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        'recherche du triangle ou se situe la bille
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle7_2.Top < socle1.Top - triangle1_1.Height Then
                                ' Suffix g is used here because the candidate's g side faces
                                ' triangle7_2's d side; for example, triangle4_1 gives coul4_1g.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                'l'une des 4 couleur est-elle proche de la bille
                                If triangle7_2.Top - ctrl.Top <= 10 And triangle7_2.Top - ctrl.Top >= -10 And triangle7_2.Left - (ctrl.Left - 30) <= 10 And triangle7_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' For example, a candidate at Left 100, Top 200 and a drop at
                                    ' Left 65, Top 208 give offsets -5 and 8. The piece then snaps
                                    ' to Left 70, Top 200, and the g side must show colour 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g becomes the neighbour number of row 1, paired
                                        ' with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle7_2.Top = ctrl.Top
                                        triangle7_2.Left = ctrl.Left - 30
                                        triangle7_2.Enabled = False
                                        trg2 = 1
                                        ' This handler only ever sets gauche to 1 and never clears
                                        ' it, so after one left dock it stays 1 on later releases.
                                        gauche = 1

                                    Else
                                        ' This is the same exit as in the first attempt: the piece
                                        ' stays where it was dropped, still enabled, with no
                                        ' dialog and no count.
                                        triangle7_2.Top = triangle7_2.Top
                                        triangle7_2.Left = triangle7_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After a dock to the left of a neighbour, the other side is the placed piece exactly
            ' 30 pixels further left at the same Top. Its d side must show colour 1 or 4, and it
            ' supplies chiffre3d and trd2.
            If trg2 = 1 Then
                'definition du triangle le plus proche triangle2_2
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            'recherche du triangle ou se situe la bille
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    'l'une des 4 couleur est-elle proche de la bille
                                    If triangle7_2.Left - 30 = ctrl2.Left And triangle7_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle7_2.Top = triangle7_2.Top
                                            triangle7_2.Left = triangle7_2.Left
                                            ' A rejection here enables the piece again at its
                                            ' snapped spot and ends the handler.
                                            triangle7_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' The upper side is checked as in the first attempt: exactly 53 pixels higher, b side
            ' colour 2 or 4, giving chiffre4b and trh2.
            If trg2 = 1 Then
                'definition du triangle le plus proche triangle2_2
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            'recherche du triangle ou se situe la bille
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    'l'une des 4 couleur est-elle proche de la bille
                                    If triangle7_2.Top - 53 = ctrl3.Top And triangle7_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle7_2.Top = triangle7_2.Top
                                            triangle7_2.Left = triangle7_2.Left
                                            triangle7_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            'definition du triangle le plus proche triangle2_3
            'initialisation de triangle sur la ligne de départ degauche à gauche
            For h = 1 To 61
                ' The same overlap refusal as after the first attempt runs again, so it also
                ' covers a snap made by this attempt.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        'recherche du triangle ou se situe la bille
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle7_2.Top = ctrl4.Top And triangle7_2.Left = ctrl4.Left And ctrl4.Name <> "triangle7_2" Then
                                    triangle7_2.Enabled = True
                                    triangle7_2.Top = triangle7_2.Top
                                    triangle7_2.Left = triangle7_2.Left
                                    triangle7_2.Enabled = True
                                    ' The handler exits with triangle7_2 enabled: no dialog, no
                                    ' count and no return to triangle7_1.
                                    Exit Sub

                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' This builds the exercise for a dock to the left of a neighbour. Row 1 is that
            ' neighbour's g number with chiffre1d (5), row 2 is the left-hand piece's d number
            ' with chiffre1g (2), and row 3 is the upper piece's b number with chiffre1h (3). Sign
            ' and operand rules match the first dialog.
            If trg2 = 1 Then
                Dim mydialog11 As New calculseul
                mydialog11.Show()

                If operation = 1 Then
                    mydialog11.chiffre1.Text = chiffre2g
                    mydialog11.chiffre2.Text = chiffre1d
                    mydialog11.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        mydialog11.chiffre1.Text = chiffre2g
                        mydialog11.chiffre2.Text = chiffre1d
                    Else
                        mydialog11.chiffre1.Text = chiffre1d
                        mydialog11.chiffre2.Text = chiffre2g
                    End If

                    mydialog11.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        mydialog11.chiffre1.Text = chiffre2g
                        mydialog11.chiffre2.Text = chiffre1d
                    Else
                        mydialog11.chiffre1.Text = chiffre1d
                        mydialog11.chiffre2.Text = chiffre2g
                    End If

                    mydialog11.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        mydialog11.chiffre1.Text = chiffre2g
                        mydialog11.chiffre2.Text = chiffre1d
                    Else
                        mydialog11.chiffre1.Text = chiffre1d
                        mydialog11.chiffre2.Text = chiffre2g
                    End If
                    mydialog11.signe1.Text = ":"
                End If

                If trd2 = 1 Then

                    If operation = 1 Then
                        mydialog11.chiffre3.Text = chiffre3d
                        mydialog11.chiffre4.Text = chiffre1g
                        mydialog11.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            mydialog11.chiffre3.Text = chiffre3d
                            mydialog11.chiffre4.Text = chiffre1g
                        Else
                            mydialog11.chiffre3.Text = chiffre1g
                            mydialog11.chiffre4.Text = chiffre3d
                        End If
                        mydialog11.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            mydialog11.chiffre3.Text = chiffre3d
                            mydialog11.chiffre4.Text = chiffre1g
                        Else
                            mydialog11.chiffre3.Text = chiffre1g
                            mydialog11.chiffre4.Text = chiffre3d
                        End If


                        mydialog11.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            mydialog11.chiffre3.Text = chiffre3d
                            mydialog11.chiffre4.Text = chiffre1g
                        Else
                            mydialog11.chiffre3.Text = chiffre1g
                            mydialog11.chiffre4.Text = chiffre3d
                        End If
                        mydialog11.signe2.Text = ":"
                    End If

                End If

                If trh2 = 1 Then

                    If operation = 1 Then
                        mydialog11.chiffre5.Text = chiffre4b
                        mydialog11.chiffre6.Text = chiffre1h
                        mydialog11.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            mydialog11.chiffre5.Text = chiffre4b
                            mydialog11.chiffre6.Text = chiffre1h
                        Else
                            mydialog11.chiffre5.Text = chiffre1h
                            mydialog11.chiffre6.Text = chiffre4b
                        End If

                        mydialog11.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            mydialog11.chiffre5.Text = chiffre4b
                            mydialog11.chiffre6.Text = chiffre1h
                        Else
                            mydialog11.chiffre5.Text = chiffre1h
                            mydialog11.chiffre6.Text = chiffre4b
                        End If


                        mydialog11.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            mydialog11.chiffre5.Text = chiffre4b
                            mydialog11.chiffre6.Text = chiffre1h
                        Else
                            mydialog11.chiffre5.Text = chiffre1h
                            mydialog11.chiffre6.Text = chiffre4b
                        End If
                        mydialog11.signe3.Text = ":"
                    End If
                End If

                ' The blanking rules are the same as in the first dialog, keyed on trd2 and trh2.
                If trd2 = 0 Then
                    mydialog11.chiffre3.Text = "/"
                    mydialog11.chiffre4.Text = "/"
                    mydialog11.resultat2.Text = "/"
                    mydialog11.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    mydialog11.chiffre5.Text = "/"
                    mydialog11.chiffre6.Text = "/"
                    mydialog11.resultat3.Text = "/"
                    mydialog11.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    mydialog11.total.Text = "/"
                    mydialog11.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    mydialog11.m1.Text = nombrechiffre & " x"
                    mydialog11.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        mydialog11.m3.Text = nombrechiffre & " x"
                        mydialog11.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        mydialog11.m5.Text = nombrechiffre & " x"
                        mydialog11.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' The third docking attempt runs only when neither side attempt docked. The piece must
        ' land within 10 pixels of the spot 53 pixels below a placed candidate whose b side shows
        ' colour 2 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        'recherche du triangle ou se situe la bille
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle7_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                'l'une des 4 couleur est-elle proche de la bille
                                If triangle7_2.Top - ctrl.Top - 53 <= 10 And triangle7_2.Top - ctrl.Top - 53 >= -10 And triangle7_2.Left - ctrl.Left <= 10 And triangle7_2.Left - ctrl.Left >= -10 Then
                                    ' For example, a candidate at Left 100, Top 200 and a drop at
                                    ' Left 104, Top 250 give a vertical offset of 250 - 200 - 53 =
                                    ' -3 and a horizontal offset of 4. The piece then snaps to
                                    ' Left 100, Top 253.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b, the upper neighbour's number, is the operand
                                        ' of row 1, paired with chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle7_2.Top = ctrl.Top + 53
                                        triangle7_2.Left = ctrl.Left
                                        triangle7_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle7_2.Top = triangle7_2.Top
                                        triangle7_2.Left = triangle7_2.Left
                                        ' This is the same exit as the other attempts use for a
                                        ' wrong colour.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After docking below, the placed piece exactly 30 pixels to the left must show colour
            ' 1 or 4 on its d side. It supplies chiffre3d and trd3.
            If trg3 = 1 Then
                'definition du triangle le plus proche triangle2_2
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            'recherche du triangle ou se situe la bille
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    'l'une des 4 couleur est-elle proche de la bille
                                    If triangle7_2.Left - 30 = ctrl2.Left And triangle7_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle7_2.Top = triangle7_2.Top
                                            triangle7_2.Left = triangle7_2.Left
                                            triangle7_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' The placed piece exactly 30 pixels to the right must show colour 3 or 4 on its g
            ' side. In this attempt, row 3 therefore comes from that right-hand piece instead of a
            ' piece above, and goes into chiffre4g.
            If trg3 = 1 Then
                'definition du triangle le plus proche triangle2_2
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            'recherche du triangle ou se situe la bille
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    'l'une des 4 couleur est-elle proche de la bille
                                    If triangle7_2.Left + 30 = ctrl3.Left And triangle7_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle7_2.Top = triangle7_2.Top
                                            triangle7_2.Left = triangle7_2.Left
                                            triangle7_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'definition du triangle le plus proche triangle2_3
            'initialisation de triangle sur la ligne de départ degauche à gauche
            For h = 1 To 61
                ' The overlap refusal runs once more, now covering a snap made below a neighbour.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        'recherche du triangle ou se situe la bille
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle7_2.Top = ctrl4.Top And triangle7_2.Left = ctrl4.Left And ctrl4.Name <> "triangle7_2" Then
                                    triangle7_2.Enabled = True
                                    triangle7_2.Top = triangle7_2.Top
                                    triangle7_2.Left = triangle7_2.Left
                                    triangle7_2.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' This builds the exercise for a dock below a neighbour. Row 1 is that neighbour's b
            ' number with chiffre1h (3), row 2 is the left-hand piece's d number with chiffre1g
            ' (2), and row 3 is the right-hand piece's g number with chiffre1d (5).
            If trg3 = 1 Then
                Dim mydialog10 As New calculseul
                mydialog10.Show()

                If operation = 1 Then
                    mydialog10.chiffre1.Text = chiffre2b
                    mydialog10.chiffre2.Text = chiffre1h
                    mydialog10.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        mydialog10.chiffre1.Text = chiffre2b
                        mydialog10.chiffre2.Text = chiffre1h
                    Else
                        mydialog10.chiffre1.Text = chiffre1h
                        mydialog10.chiffre2.Text = chiffre2b
                    End If

                    mydialog10.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        mydialog10.chiffre1.Text = chiffre2b
                        mydialog10.chiffre2.Text = chiffre1h
                    Else
                        mydialog10.chiffre1.Text = chiffre1h
                        mydialog10.chiffre2.Text = chiffre2b
                    End If

                    mydialog10.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        mydialog10.chiffre1.Text = chiffre2b
                        mydialog10.chiffre2.Text = chiffre1h
                    Else
                        mydialog10.chiffre1.Text = chiffre1h
                        mydialog10.chiffre2.Text = chiffre2b
                    End If
                    mydialog10.signe1.Text = ":"
                End If


                If trd3 = 1 Then

                    If operation = 1 Then
                        mydialog10.chiffre3.Text = chiffre3d
                        mydialog10.chiffre4.Text = chiffre1g
                        mydialog10.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            mydialog10.chiffre3.Text = chiffre3d
                            mydialog10.chiffre4.Text = chiffre1g
                        Else
                            mydialog10.chiffre3.Text = chiffre1g
                            mydialog10.chiffre4.Text = chiffre3d
                        End If
                        mydialog10.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            mydialog10.chiffre3.Text = chiffre3d
                            mydialog10.chiffre4.Text = chiffre1g
                        Else
                            mydialog10.chiffre3.Text = chiffre1g
                            mydialog10.chiffre4.Text = chiffre3d
                        End If

                        mydialog10.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            mydialog10.chiffre3.Text = chiffre3d
                            mydialog10.chiffre4.Text = chiffre1g
                        Else
                            mydialog10.chiffre3.Text = chiffre1g
                            mydialog10.chiffre4.Text = chiffre3d
                        End If
                        mydialog10.signe2.Text = ":"
                    End If

                End If

                ' Row 3 here pairs chiffre4g with chiffre1d, while the other dialogs pair a b
                ' number with chiffre1h.
                If trh3 = 1 Then

                    If operation = 1 Then
                        mydialog10.chiffre5.Text = chiffre4g
                        mydialog10.chiffre6.Text = chiffre1d
                        mydialog10.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            mydialog10.chiffre5.Text = chiffre4g
                            mydialog10.chiffre6.Text = chiffre1d
                        Else
                            mydialog10.chiffre5.Text = chiffre1d
                            mydialog10.chiffre6.Text = chiffre4g
                        End If

                        mydialog10.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            mydialog10.chiffre5.Text = chiffre4g
                            mydialog10.chiffre6.Text = chiffre1d
                        Else
                            mydialog10.chiffre5.Text = chiffre1d
                            mydialog10.chiffre6.Text = chiffre4g
                        End If


                        mydialog10.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            mydialog10.chiffre5.Text = chiffre4g
                            mydialog10.chiffre6.Text = chiffre1d
                        Else
                            mydialog10.chiffre5.Text = chiffre1d
                            mydialog10.chiffre6.Text = chiffre4g
                        End If
                        mydialog10.signe3.Text = ":"
                    End If
                End If

                ' The blanking rules are the same as in the first dialog, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    mydialog10.chiffre3.Text = "/"
                    mydialog10.chiffre4.Text = "/"
                    mydialog10.resultat2.Text = "/"
                    mydialog10.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    mydialog10.chiffre5.Text = "/"
                    mydialog10.chiffre6.Text = "/"
                    mydialog10.resultat3.Text = "/"
                    mydialog10.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    mydialog10.total.Text = "/"
                    mydialog10.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    mydialog10.m1.Text = nombrechiffre & " x"
                    mydialog10.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        mydialog10.m3.Text = nombrechiffre & " x"
                        mydialog10.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        mydialog10.m5.Text = nombrechiffre & " x"
                        mydialog10.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' This point is reached without a dock only when no wrong-colour or overlap exit happened.
        ' The piece is then moved onto triangle7_1's Top and Left.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle7_2.Top = triangle7_1.Top
            triangle7_2.Left = triangle7_1.Left

        End If
        ' Each accepted dock adds one to compteurtriangle and shows it in compteur. Rejected drops
        ' exit before they reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
