' Handles the mouse release of the draggable piece triangle12_6 inside Panel1. It decides whether
' the piece snaps beside a piece already placed and, if so, opens a calculseul form that lists the
' number pairs formed with its neighbours. Three placements are tried in turn: to the right of a
' placed piece, to its left, then below it, and a later attempt runs only when the earlier ones
' set neither trg1 nor trg2. Each check puts a coded name into couleur1 or chiffre, calls
' couleur_triangle or chiffrage, and then reads couleur, chiffred, chiffreg or chiffreb. The
' flags, the neighbour values, operation and compteurtriangle are not declared in this method, so
' they are shared with the rest of the form.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' A piece counts as placed when its control is disabled: each successful snap sets
    ''' triangle12_6.Enabled to False, and every search below looks only at disabled controls. Each
    ''' rejection moves triangle12_6 onto triangle12_1's coordinates and leaves with Exit Sub, so
    ''' for that release no calculseul form is opened and compteurtriangle is not incremented.
    ''' </summary>
    Private Sub triangle12_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle12_6.MouseUpEvent
        ' In the ActiveX mouse event, button 2 is the right button. It swaps this piece for
        ' triangle12_1, which is shown on top, and the checks below do not run.
        If e.button = 2 Then
            triangle12_6.Visible = False
            triangle12_1.Visible = True
            triangle12_1.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown; a release with any other button code except 2
        ' still runs all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are cleared on each release that gets this far, so results from the
        ' previous drop cannot carry over. trg1, trd1 and trh1 belong to the first attempt (right
        ' of a placed piece): trg1 marks the snap, trd1 a piece found 30 px further right, trh1 a
        ' piece found 53 px above.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        ' Flags of the second attempt, where the piece lands left of a placed one: trg2 marks the
        ' snap, trd2 a piece 30 px further left, trh2 a piece 53 px above.
        trg2 = 0
        trd2 = 0
        trh2 = 0

        ' Flags of the third attempt, where the piece lands 53 px below a placed one: trg3 marks
        ' the snap, trd3 a piece 30 px to the left, trh3 a piece 30 px to the right.
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed values written into calculseul next to a neighbour's value. chiffre1g is paired
        ' with a value read under suffix d, chiffre1d with suffix g, and chiffre1h with suffix b.
        ' With addition after a right-side snap, for example, the first row shows the left piece's
        ' d value, then + 1.
        chiffre1g = 1
        chiffre1d = 9
        chiffre1h = 3

        ' Scans names triangle1_1 to triangle61_5 with odd suffixes only (_1, _3, _5), which gives
        ' 61 x 3 = 183 names; names with no matching control are never matched and are skipped
        ' silently.
        For a = 1 To 61
            For b = 1 To 5 Step 2 'ième ligne de triangles.
                ' The name is built by concatenation. For a = 12 and b = 1 it gives triangle12_1,
                ' the same piece whose coordinates serve as the return position.
                triangle = "triangle" + a.ToString + "_" + b.ToString
                ' For each of the 183 names the inner loop walks every control in Panel1, so this
                ' search alone can walk the control list 183 times per release.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then 'déterminer si le triangle dont on fait un calcul est le même que celui en recherche.
                        ' Only placed (disabled) pieces are candidates, and the piece must be
                        ' released higher than socle1 by more than triangle1_1's height. With
                        ' socle1.Top = 500 and a height of 50, Top 449 qualifies and 450 does not.
                        If ctrl.Enabled = False And triangle12_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so for
                            ' triangle3_5 couleur1 becomes coul3_5d. couleur_triangle is called
                            ' with that name set, and couleur is read right after it.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' Tolerance test of ±10 px on both axes against the spot 30 px right
                            ' of ctrl. For example, with ctrl at Left 100, Top 200 and a release
                            ' at Left 135, Top 195, the offsets are 135 - 130 = 5 and 195 - 200 =
                            ' -5, both in range, so the piece snaps to Left 130, Top 200.
                            If (triangle12_6.Top - ctrl.Top <= 10 And triangle12_6.Top - ctrl.Top >= -10) And (triangle12_6.Left - (ctrl.Left + 30) <= 10 And triangle12_6.Left - (ctrl.Left + 30) >= -10) Then

                                ' Codes 1 and 4 accept this side. Any other code sends the piece
                                ' back to triangle12_1's position and ends the handler at once.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage is called with chiffre set to the same coded name,
                                    ' and its answer is taken from chiffred.
                                    chiffrage()
                                    ' The value is copied now because chiffrage runs again in the
                                    ' later searches. chiffre2d is what the first row of the form
                                    ' shows.
                                    chiffre2d = chiffred
                                    ' The snap sets exact coordinates. The neighbour and occupancy
                                    ' searches below depend on this, because they compare with =
                                    ' rather than with a tolerance.
                                    triangle12_6.Top = ctrl.Top
                                    triangle12_6.Left = ctrl.Left + 30
                                    ' Disabling marks triangle12_6 as placed. This is why the
                                    ' occupancy scan further down has to exclude triangle12_6 by
                                    ' name.
                                    triangle12_6.Enabled = False
                                    ' trg1 = 1 opens the neighbour searches and the calculseul
                                    ' form of this attempt, and it keeps the second and third
                                    ' attempts from running.
                                    trg1 = 1
                                Else
                                    ' Rejected: triangle12_6 takes triangle12_1's coordinates, and
                                    ' Exit Sub skips every later check, including the counter
                                    ' update.
                                    triangle12_6.Top = triangle12_1.Top
                                    triangle12_6.Left = triangle12_1.Left
                                    Exit Sub
                                End If


                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' Neighbour search, run only after a right-side snap. It looks for a placed odd-suffix
        ' piece whose Left is exactly 30 px more, on the same Top. With the piece at Left 130, Top
        ' 200, a match needs Left 160, Top 200.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2 'ème ligne de triangles.
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then 'déterminer si le triangle dont on fait un calcul est le même que celui en recherche.
                            If ctrl2.Enabled = False Then
                                ' For this neighbour the g-suffixed name is used, for example
                                ' coul7_3g for triangle7_3, and codes 2 or 4 accept it.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If (triangle12_6.Left + 30 = ctrl2.Left) And triangle12_6.Top = ctrl2.Top Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 = 1 adds the second row to the form, built from
                                        ' chiffre3g.
                                        trd1 = 1
                                    Else
                                        ' A conflicting neighbour undoes the snap: the piece
                                        ' returns to triangle12_1's spot and is enabled again, so
                                        ' it counts as not placed, and no form is shown.
                                        triangle12_6.Top = triangle12_1.Top
                                        triangle12_6.Left = triangle12_1.Left
                                        triangle12_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Second neighbour search: a placed piece exactly 53 px higher at the same Left, read with
        ' the b suffix and accepted for codes 3 or 4. At Top 200 a match needs Top 147.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2 'ième ligne de triangles.
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then 'déterminer si le triangle dont on fait un calcul est le même que celui en recherche.
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle12_6.Top - 53 = ctrl3.Top And triangle12_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffre4b is written by both the first and the second
                                        ' attempt; only the flag of the attempt that ran decides
                                        ' whether the value is shown.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle12_6.Top = triangle12_1.Top
                                        triangle12_6.Left = triangle12_1.Left
                                        triangle12_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Occupancy check over even suffixes _2, _4 and _6: a placed piece at exactly the same
        ' coordinates means the slot is taken, so this piece is sent back. It runs even when this
        ' attempt made no snap.
        For h = 1 To 61
            For i = 2 To 6 Step 2 'ème ligne de triangles.
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then 'déterminer si le triangle dont on fait un calcul est le même que celui en recherche.
                        If ctrl4.Enabled = False Then
                            ' triangle12_6 itself has suffix 6 and is disabled after a snap, so
                            ' without the name test it would always match its own position.
                            If triangle12_6.Top = ctrl4.Top And triangle12_6.Left = ctrl4.Left And ctrl4.Name <> "triangle12_6" Then
                                ' Enabled is restored before the move, so the returned piece no
                                ' longer counts as placed.
                                triangle12_6.Enabled = True
                                triangle12_6.Top = triangle12_1.Top
                                triangle12_6.Left = triangle12_1.Left
                                triangle12_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Result window for the right-side snap. Show is non-modal, so execution continues and
        ' fills the labels of a form that is already visible.
        If trg1 = 1 Then
            ' A new calculseul instance is created for each successful snap; this handler does not
            ' close an earlier one.
            Dim triangle_final As New calculseul
            triangle_final.Show()
            ' operation picks the symbol and the pair order. + keeps the neighbour's value first,
            ' - and : put the larger value first, and x picks the order at random. A value outside
            ' 1 to 4 leaves these labels unchanged.
            If operation = 1 Then
                triangle_final.chiffre1.Text = chiffre2d
                triangle_final.chiffre2.Text = chiffre1g
                triangle_final.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For example, chiffre2d = 4 and chiffre1g = 1 shows 4 - 1. When both values are
                ' equal the Else branch runs and shows the same two numbers.
                If chiffre2d > chiffre1g Then
                    triangle_final.chiffre1.Text = chiffre2d
                    triangle_final.chiffre2.Text = chiffre1g
                Else
                    triangle_final.chiffre1.Text = chiffre1g
                    triangle_final.chiffre2.Text = chiffre2d
                End If
                triangle_final.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize seeds Rnd from the system timer. Rnd lies in [0, 1), so 2 * Rnd() + 1
                ' lies in [1, 3), and Int gives 1 or 2 with even odds. For Rnd() = 0.7 the value
                ' 2.4 becomes 2, and the piece's own value comes first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    triangle_final.chiffre1.Text = chiffre2d
                    triangle_final.chiffre2.Text = chiffre1g
                Else
                    triangle_final.chiffre1.Text = chiffre1g
                    triangle_final.chiffre2.Text = chiffre2d
                End If
                triangle_final.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    triangle_final.chiffre1.Text = chiffre2d
                    triangle_final.chiffre2.Text = chiffre1g
                Else
                    triangle_final.chiffre1.Text = chiffre1g
                    triangle_final.chiffre2.Text = chiffre2d
                End If
                triangle_final.signe1.Text = ":"
            End If


            ' Second row, only when the right neighbour was found. It pairs that neighbour's g
            ' value with chiffre1d under the same ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    triangle_final.chiffre3.Text = chiffre3g
                    triangle_final.chiffre4.Text = chiffre1d
                    triangle_final.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        triangle_final.chiffre3.Text = chiffre3g
                        triangle_final.chiffre4.Text = chiffre1d
                    Else
                        triangle_final.chiffre3.Text = chiffre1d
                        triangle_final.chiffre4.Text = chiffre3g
                    End If
                    triangle_final.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        triangle_final.chiffre3.Text = chiffre3g
                        triangle_final.chiffre4.Text = chiffre1d
                    Else
                        triangle_final.chiffre3.Text = chiffre1d
                        triangle_final.chiffre4.Text = chiffre3g
                    End If
                    triangle_final.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        triangle_final.chiffre3.Text = chiffre3g
                        triangle_final.chiffre4.Text = chiffre1d
                    Else
                        triangle_final.chiffre3.Text = chiffre1d
                        triangle_final.chiffre4.Text = chiffre3g
                    End If
                    triangle_final.signe2.Text = ":"
                End If
            End If

            ' Third row, only when a piece was found above. It pairs its b value with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    triangle_final.chiffre5.Text = chiffre4b
                    triangle_final.chiffre6.Text = chiffre1h
                    triangle_final.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        triangle_final.chiffre5.Text = chiffre4b
                        triangle_final.chiffre6.Text = chiffre1h
                    Else
                        triangle_final.chiffre5.Text = chiffre1h
                        triangle_final.chiffre6.Text = chiffre4b
                    End If
                    triangle_final.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        triangle_final.chiffre5.Text = chiffre4b
                        triangle_final.chiffre6.Text = chiffre1h
                    Else
                        triangle_final.chiffre5.Text = chiffre1h
                        triangle_final.chiffre6.Text = chiffre4b
                    End If
                    triangle_final.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        triangle_final.chiffre5.Text = chiffre4b
                        triangle_final.chiffre6.Text = chiffre1h
                    Else
                        triangle_final.chiffre5.Text = chiffre1h
                        triangle_final.chiffre6.Text = chiffre4b
                    End If
                    triangle_final.signe3.Text = ":"
                End If
            End If

            ' Missing neighbours are shown as "/" and their result field is disabled, so nothing
            ' can be typed for a row that does not exist.
            If trd1 = 0 Then
                triangle_final.chiffre3.Text = "/"
                triangle_final.chiffre4.Text = "/"
                triangle_final.resultat2.Text = "/"
                triangle_final.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                triangle_final.chiffre5.Text = "/"
                triangle_final.chiffre6.Text = "/"
                triangle_final.resultat3.Text = "/"
                triangle_final.resultat3.Enabled = False
            End If

            ' With both extra rows missing, the total field is disabled too, leaving only the
            ' first row to fill in.
            If trd1 = 0 And trh1 = 0 Then
                triangle_final.total.Text = "/"
                triangle_final.total.Enabled = False
            End If

            ' With chiffremultiple = 1 the text nombrechiffre & " x" goes into m1 and m2. It goes
            ' into m3, m4 or m5, m6 only when the matching row exists; nombrechiffre = 3 gives "3
            ' x".
            If chiffremultiple = 1 Then
                triangle_final.m1.Text = nombrechiffre & " x"
                triangle_final.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    triangle_final.m3.Text = nombrechiffre & " x"
                    triangle_final.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    triangle_final.m5.Text = nombrechiffre & " x"
                    triangle_final.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        ' Second attempt, run only when the right-side snap did not happen. The piece is matched
        ' against the spot 30 px left of a placed odd-suffix piece, whose g-suffixed code must be
        ' 2 or 4.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2 'ième ligne de triangles.
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then 'déterminer si le triangle dont on fait un calcul est le même que celui en recherche.
                            If ctrl.Enabled = False And triangle12_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' For example, with ctrl at Left 100, Top 200 and a release at
                                ' Left 62, Top 208, the offsets are 62 - 70 = -8 and 208 - 200 =
                                ' 8, so the piece snaps to Left 70, Top 200.
                                If (triangle12_6.Top - ctrl.Top <= 10 And triangle12_6.Top - ctrl.Top >= -10) And (triangle12_6.Left - (ctrl.Left - 30) <= 10 And triangle12_6.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle12_6.Top = ctrl.Top
                                        triangle12_6.Left = ctrl.Left - 30
                                        triangle12_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only here, and this handler never resets
                                        ' it, so it stays 1 after later releases.
                                        gauche = 1
                                    Else
                                        triangle12_6.Top = triangle12_1.Top
                                        triangle12_6.Left = triangle12_1.Left
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' Neighbour exactly 30 px to the left on the same Top, read with the d suffix and
            ' accepted for codes 1 or 4. Its value goes to chiffre3d and sets trd2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2 'ième ligne de triangles.
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then 'déterminer si le triangle dont on fait un calcul est le même que celui en recherche.
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle12_6.Left - 30 = ctrl2.Left) And triangle12_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle12_6.Top = triangle12_1.Top
                                            triangle12_6.Left = triangle12_1.Left
                                            triangle12_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The same 53 px check above as in the first attempt, still using the b suffix and
            ' reusing chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2 'ième ligne de triangles.
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then 'déterminer si le triangle dont on fait un calcul est le même que celui en recherche.
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle12_6.Top - 53 = ctrl3.Top And triangle12_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle12_6.Top = triangle12_1.Top
                                            triangle12_6.Left = triangle12_1.Left
                                            triangle12_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same occupancy check as in the first attempt. It also runs when trg2 stayed 0,
            ' and in that case it can only move the piece, never open a form.
            For h = 1 To 61
                For i = 2 To 6 Step 2 'ème ligne de triangles.
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then 'déterminer si le triangle dont on fait un calcul est le même que celui en recherche.
                            If ctrl4.Enabled = False Then
                                If triangle12_6.Top = ctrl4.Top And triangle12_6.Left = ctrl4.Left And ctrl4.Name <> "triangle12_6" Then
                                    triangle12_6.Enabled = True
                                    triangle12_6.Top = triangle12_1.Top
                                    triangle12_6.Left = triangle12_1.Left
                                    triangle12_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the left-side snap. The rows follow the first attempt's rules with
            ' chiffre2g against chiffre1d, chiffre3d against chiffre1g, and chiffre4b against
            ' chiffre1h.
            If trg2 = 1 Then
                Dim triangle_final As New calculseul
                triangle_final.Show()
                If operation = 1 Then
                    triangle_final.chiffre1.Text = chiffre2g
                    triangle_final.chiffre2.Text = chiffre1d
                    triangle_final.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2g = 2 against chiffre1d = 9 takes the Else branch and
                    ' shows 9 - 2.
                    If chiffre2g > chiffre1d Then
                        triangle_final.chiffre1.Text = chiffre2g
                        triangle_final.chiffre2.Text = chiffre1d
                    Else
                        triangle_final.chiffre1.Text = chiffre1d
                        triangle_final.chiffre2.Text = chiffre2g
                    End If
                    triangle_final.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        triangle_final.chiffre1.Text = chiffre2g
                        triangle_final.chiffre2.Text = chiffre1d
                    Else
                        triangle_final.chiffre1.Text = chiffre1d
                        triangle_final.chiffre2.Text = chiffre2g
                    End If
                    triangle_final.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        triangle_final.chiffre1.Text = chiffre2g
                        triangle_final.chiffre2.Text = chiffre1d
                    Else
                        triangle_final.chiffre1.Text = chiffre1d
                        triangle_final.chiffre2.Text = chiffre2g
                    End If
                    triangle_final.signe1.Text = ":"
                End If


                ' Second row: the left neighbour's d value against chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        triangle_final.chiffre3.Text = chiffre3d
                        triangle_final.chiffre4.Text = chiffre1g
                        triangle_final.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            triangle_final.chiffre3.Text = chiffre3d
                            triangle_final.chiffre4.Text = chiffre1g
                        Else
                            triangle_final.chiffre3.Text = chiffre1g
                            triangle_final.chiffre4.Text = chiffre3d
                        End If
                        triangle_final.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            triangle_final.chiffre3.Text = chiffre3d
                            triangle_final.chiffre4.Text = chiffre1g
                        Else
                            triangle_final.chiffre3.Text = chiffre1g
                            triangle_final.chiffre4.Text = chiffre3d
                        End If
                        triangle_final.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            triangle_final.chiffre3.Text = chiffre3d
                            triangle_final.chiffre4.Text = chiffre1g
                        Else
                            triangle_final.chiffre3.Text = chiffre1g
                            triangle_final.chiffre4.Text = chiffre3d
                        End If
                        triangle_final.signe2.Text = ":"
                    End If
                End If

                ' Third row: the piece above, exactly as in the first attempt.
                If trh2 = 1 Then
                    If operation = 1 Then
                        triangle_final.chiffre5.Text = chiffre4b
                        triangle_final.chiffre6.Text = chiffre1h
                        triangle_final.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            triangle_final.chiffre5.Text = chiffre4b
                            triangle_final.chiffre6.Text = chiffre1h
                        Else
                            triangle_final.chiffre5.Text = chiffre1h
                            triangle_final.chiffre6.Text = chiffre4b
                        End If
                        triangle_final.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            triangle_final.chiffre5.Text = chiffre4b
                            triangle_final.chiffre6.Text = chiffre1h
                        Else
                            triangle_final.chiffre5.Text = chiffre1h
                            triangle_final.chiffre6.Text = chiffre4b
                        End If
                        triangle_final.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            triangle_final.chiffre5.Text = chiffre4b
                            triangle_final.chiffre6.Text = chiffre1h
                        Else
                            triangle_final.chiffre5.Text = chiffre1h
                            triangle_final.chiffre6.Text = chiffre4b
                        End If
                        triangle_final.signe3.Text = ":"
                    End If
                End If

                ' Placeholders and disabled fields for absent rows, decided by trd2 and trh2.
                If trd2 = 0 Then
                    triangle_final.chiffre3.Text = "/"
                    triangle_final.chiffre4.Text = "/"
                    triangle_final.resultat2.Text = "/"
                    triangle_final.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    triangle_final.chiffre5.Text = "/"
                    triangle_final.chiffre6.Text = "/"
                    triangle_final.resultat3.Text = "/"
                    triangle_final.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    triangle_final.total.Text = "/"
                    triangle_final.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    triangle_final.m1.Text = nombrechiffre & " x"
                    triangle_final.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        triangle_final.m3.Text = nombrechiffre & " x"
                        triangle_final.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        triangle_final.m5.Text = nombrechiffre & " x"
                        triangle_final.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If


        ' Third attempt, only when neither side snap happened. The piece must be released about 53
        ' px under a placed odd-suffix piece at the same Left, whose b code must be 3 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2 'ième ligne de triangles.
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then 'déterminer si le triangle dont on fait un calcul est le même que celui en recherche.
                            If ctrl.Enabled = False And triangle12_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' For example, with ctrl at Left 100, Top 200 and a release at
                                ' Left 96, Top 257, the offsets are 257 - 200 - 53 = 4 and 96 -
                                ' 100 = -4, so the piece snaps to Left 100, Top 253.
                                If (triangle12_6.Top - ctrl.Top - 53 <= 10 And triangle12_6.Top - ctrl.Top - 53 >= -10) And (triangle12_6.Left - ctrl.Left <= 10 And triangle12_6.Left - ctrl.Left >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle12_6.Top = ctrl.Top + 53
                                        triangle12_6.Left = ctrl.Left
                                        triangle12_6.Enabled = False
                                        ' trg3 = 1 enables the two side searches and the form of
                                        ' this attempt.
                                        trg3 = 1
                                    Else
                                        triangle12_6.Top = triangle12_1.Top
                                        triangle12_6.Left = triangle12_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next

                Next
            Next

            ' In this attempt the side pieces are searched instead of a piece above: first 30 px
            ' to the left with the d suffix (trd3), then 30 px to the right with the g suffix
            ' (trh3).
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2 'ième ligne de triangles.
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then 'déterminer si le triangle dont on fait un calcul est le même que celui en recherche.
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle12_6.Left - 30 = ctrl2.Left) And triangle12_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle12_6.Top = triangle12_1.Top
                                            triangle12_6.Left = triangle12_1.Left
                                            triangle12_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If


            ' Right neighbour of the lower piece: Left exactly 30 px more on the same Top, with a
            ' g code of 2 or 4. chiffre4g is paired with chiffre1d in the third row.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2 'ième ligne de triangles.
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then 'déterminer si le triangle dont on fait un calcul est le même que celui en recherche.
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If (triangle12_6.Left + 30 = ctrl3.Left) And triangle12_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle12_6.Top = triangle12_1.Top
                                            triangle12_6.Left = triangle12_1.Left
                                            triangle12_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The same occupancy check, run at the snapped position below the upper piece.
            For h = 1 To 61
                For i = 2 To 6 Step 2 'ème ligne de triangles.
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then 'déterminer si le triangle dont on fait un calcul est le même que celui en recherche.
                            If ctrl4.Enabled = False Then
                                If triangle12_6.Top = ctrl4.Top And triangle12_6.Left = ctrl4.Left And ctrl4.Name <> "triangle12_6" Then
                                    triangle12_6.Enabled = True
                                    triangle12_6.Top = triangle12_1.Top
                                    triangle12_6.Left = triangle12_1.Left
                                    triangle12_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the snap below. The pairs are chiffre2b against chiffre1h, chiffre3d
            ' against chiffre1g, and chiffre4g against chiffre1d.
            If trg3 = 1 Then
                Dim triangle_final As New calculseul
                triangle_final.Show()
                If operation = 1 Then
                    triangle_final.chiffre1.Text = chiffre2b
                    triangle_final.chiffre2.Text = chiffre1h
                    triangle_final.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2b = 5 against chiffre1h = 3 shows 5 - 3 or 5 : 3. A
                    ' value of 3 ties and takes the Else branch with the same numbers.
                    If chiffre2b > chiffre1h Then
                        triangle_final.chiffre1.Text = chiffre2b
                        triangle_final.chiffre2.Text = chiffre1h
                    Else
                        triangle_final.chiffre1.Text = chiffre1h
                        triangle_final.chiffre2.Text = chiffre2b
                    End If
                    triangle_final.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        triangle_final.chiffre1.Text = chiffre2b
                        triangle_final.chiffre2.Text = chiffre1h
                    Else
                        triangle_final.chiffre1.Text = chiffre1h
                        triangle_final.chiffre2.Text = chiffre2b
                    End If
                    triangle_final.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        triangle_final.chiffre1.Text = chiffre2b
                        triangle_final.chiffre2.Text = chiffre1h
                    Else
                        triangle_final.chiffre1.Text = chiffre1h
                        triangle_final.chiffre2.Text = chiffre2b
                    End If
                    triangle_final.signe1.Text = ":"
                End If


                If trd3 = 1 Then
                    If operation = 1 Then
                        triangle_final.chiffre3.Text = chiffre3d
                        triangle_final.chiffre4.Text = chiffre1g
                        triangle_final.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            triangle_final.chiffre3.Text = chiffre3d
                            triangle_final.chiffre4.Text = chiffre1g
                        Else
                            triangle_final.chiffre3.Text = chiffre1g
                            triangle_final.chiffre4.Text = chiffre3d
                        End If
                        triangle_final.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            triangle_final.chiffre3.Text = chiffre3d
                            triangle_final.chiffre4.Text = chiffre1g
                        Else
                            triangle_final.chiffre3.Text = chiffre1g
                            triangle_final.chiffre4.Text = chiffre3d
                        End If
                        triangle_final.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            triangle_final.chiffre3.Text = chiffre3d
                            triangle_final.chiffre4.Text = chiffre1g
                        Else
                            triangle_final.chiffre3.Text = chiffre1g
                            triangle_final.chiffre4.Text = chiffre3d
                        End If
                        triangle_final.signe2.Text = ":"
                    End If
                End If

                ' Third row here comes from the right neighbour, not from a piece above.
                If trh3 = 1 Then
                    If operation = 1 Then
                        triangle_final.chiffre5.Text = chiffre4g
                        triangle_final.chiffre6.Text = chiffre1d
                        triangle_final.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            triangle_final.chiffre5.Text = chiffre4g
                            triangle_final.chiffre6.Text = chiffre1d
                        Else
                            triangle_final.chiffre5.Text = chiffre1d
                            triangle_final.chiffre6.Text = chiffre4g
                        End If
                        triangle_final.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            triangle_final.chiffre5.Text = chiffre4g
                            triangle_final.chiffre6.Text = chiffre1d
                        Else
                            triangle_final.chiffre5.Text = chiffre1d
                            triangle_final.chiffre6.Text = chiffre4g
                        End If
                        triangle_final.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            triangle_final.chiffre5.Text = chiffre4g
                            triangle_final.chiffre6.Text = chiffre1d
                        Else
                            triangle_final.chiffre5.Text = chiffre1d
                            triangle_final.chiffre6.Text = chiffre4g
                        End If
                        triangle_final.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then
                    triangle_final.chiffre3.Text = "/"
                    triangle_final.chiffre4.Text = "/"
                    triangle_final.resultat2.Text = "/"
                    triangle_final.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    triangle_final.chiffre5.Text = "/"
                    triangle_final.chiffre6.Text = "/"
                    triangle_final.resultat3.Text = "/"
                    triangle_final.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    triangle_final.total.Text = "/"
                    triangle_final.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    triangle_final.m1.Text = nombrechiffre & " x"
                    triangle_final.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        triangle_final.m3.Text = nombrechiffre & " x"
                        triangle_final.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        triangle_final.m5.Text = nombrechiffre & " x"
                        triangle_final.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' No attempt snapped, so the piece goes back to triangle12_1's coordinates. Enabled is not
        ' touched, since no snap disabled it during this release.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle12_6.Top = triangle12_1.Top
            triangle12_6.Left = triangle12_1.Left
        End If

        ' Counts releases that ended in a snap and shows the total in compteur. Rejected releases
        ' left earlier through Exit Sub and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
